Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Partial Public Class rap_circuit
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Lists the internal-circuit movements of case files (national number, operation date, source
    ''' and destination location), filtered by location, direction, date and case number. Page_Load
    ''' runs the rights checks on every request and fills the location list only on the first load.
    ''' FilterData, paging and sorting all rerun GridDatabind, which reads the current control
    ''' values each time. GridDatabind builds the SQL text and its parameter list together: each
    ''' active filter appends one condition and one matching parameter.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The rights check its lost markup ran, as the menu's other pages make it.
        libSecurity_load() : libSecurity_check()
        ' Binding only on the first load keeps the user's chosen location across postbacks;
        ' rebinding here would reset the list to its first entry.
        If Not IsPostBack Then
            'populam dropdown-ul cu locatiile instantei pe baza contextului utilizatorului
            Dim sqlQueryLocatii As String = "SELECT 0 as id_locatie_intern, ' Toate locatiile' as nume UNION SELECT id_locatie_intern, nume FROM v_Locatie_Intern NOLOCK ORDER BY nume"

            Dim dsLocations As DataSet = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sqlQueryLocatii)

            ddlLocatie.DataSource = dsLocations.Tables(0)
            ddlLocatie.DataTextField = "nume"
            ddlLocatie.DataValueField = "id_locatie_intern"
            ddlLocatie.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Search handler: the filters are read inside GridDatabind, so this only triggers the rebind.
    ''' </summary>
    Protected Sub FilterData(ByVal sender As Object, ByVal e As System.EventArgs)
        'Atentie la filtrul pentru constrangerile de securitate: trebuie sa vedem DOAR dosarele care au fost inregistrate in locatiile instantei la care are acces userul
        GridDatabind()
    End Sub

    Public Sub GridDatabind()
        Dim listaParameteriSql As New ArrayList

        ' WHERE 1=1 lets every optional filter below be appended with a leading "and", whether or
        ' not an earlier one was added.
        Dim sqlQuery As String = ("SELECT     d.numar_national AS NumarDosar, d.id_dosar AS IdDosar,dci.data_operatie AS DataInregistrarii , vl.nume AS LocatieIntrare, vl1.nume AS LocatieIesire " & _
                                  "FROM         Dosar d INNER JOIN Dosar_Circuit_Intern dci ON d.id_dosar = dci.id_dosar INNER JOIN " & _
                                  "v_Locatie_Intern vl ON dci.id_locatie_intern_sursa = vl.id_locatie_intern INNER JOIN " & _
                                  "v_Locatie_Intern vl1 ON dci.id_locatie_intern_destinatie = vl1.id_locatie_intern WHERE 1=1 ")

        Dim curentLocationFilter As Object = ddlLocatie.SelectedValue
        If curentLocationFilter <> "0" Then
            ' Direction "1" matches movements leaving the chosen location; any other value,
            ' including none selected, matches movements arriving there.
            Select Case Me.rbDirectie.SelectedValue
                Case "1"
                    sqlQuery += "and dci.id_locatie_intern_sursa=@filtruLocatie "
                Case Else
                    sqlQuery += "and dci.id_locatie_intern_destinatie=@filtruLocatie "
            End Select

            Dim paramFiltruLocatie As New SqlParameter("@filtruLocatie", SqlDbType.Int)
            paramFiltruLocatie.Value = curentLocationFilter

            listaParameteriSql.Add(paramFiltruLocatie)
        End If

        Dim currentDateFilter As DateTime = WcDateOfRecord.dDate
        ' Dates not later than 1/1/1900 are taken as no date chosen, so no date condition is
        ' added; a real date must equal data_operatie exactly.
        If currentDateFilter > CDate("1/1/1900") Then
            sqlQuery += "and dci.data_operatie=@data_inregistrarii "

            Dim paramFiltruData As New SqlParameter("@data_inregistrarii", SqlDbType.DateTime)
            paramFiltruData.Value = currentDateFilter

            listaParameteriSql.Add(paramFiltruData)
        End If

        Dim currentNrDosarFilter As Object = Me.tbxNrDosar.Text
        ' An empty case-number box adds no condition; otherwise the number must match
        ' numar_national exactly.
        If Not String.IsNullOrEmpty(CStr(currentNrDosarFilter)) Then
            sqlQuery += "and d.numar_national=@numar_dosar "

            Dim paramNrDosar As New SqlParameter("@numar_dosar", SqlDbType.VarChar, 25)
            paramNrDosar.Value = currentNrDosarFilter

            listaParameteriSql.Add(paramNrDosar)
        End If

        Dim resultDs As New DataSet
        Dim resultDsTableNames() As String = {"dsRequests"}
        ' With no active filters this yields an empty array, and the query runs unfiltered.
        Dim listaParametri() As SqlParameter = DirectCast(listaParameteriSql.ToArray(GetType(SqlParameter)), SqlParameter())
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sqlQuery, resultDs, resultDsTableNames, listaParametri)
        Me.CourtsGridView1.DataSource = resultDs
        Me.CourtsGridView1.DataBind()
    End Sub

    ''' <summary>
    ''' Rebinds with the current filters; a failure shows its message in mpMessage instead of an
    ''' error page.
    ''' </summary>
    Protected Sub gvSearchResults_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            Me.GridDatabind()
        Catch ex As Exception
            Me.mpMessage.ErrorMessage = ex.Message
        End Try

    End Sub

    Protected Sub gvSearchResults_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            Me.GridDatabind()
        Catch ex As Exception
            Me.mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

End Class
