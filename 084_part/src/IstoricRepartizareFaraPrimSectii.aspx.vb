' Search page for the allocation history of case files. GenerateSQL turns the filter controls into
' one SQL query, and that same query feeds the on-screen grid, the print grid and the export
' control. On first load only the department list is filled. The results grid is bound only when a
' filter, reset, paging or sorting event fires. Printing hides the menu and the search panel and
' shows the print panel until Back restores them, and _PrintMode records which of the two views is
' active.
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Data
Imports System.Text
Imports System.Threading
Imports EcrisControl

Partial Public Class IstoricRepartizareFaraPrimSectii

    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected _PrintMode As Boolean = False 'declarare variable folosite in controale
    Protected WithEvents wcReportExport As Global._controls_wcRaportExport

#Region "UX GENERATION"

    ''' <summary>
    ''' Builds the query text from the current control values. It starts with WHERE 1=1 so each
    ''' optional filter can be appended with AND whatever others are present. Unset filters add
    ''' nothing, so an empty form returns every history row that has a matching department, case and
    ''' current allocation row through the inner joins.
    ''' </summary>
    Private Function GenerateSQL() As String
        Dim sbSQL As New System.Text.StringBuilder
        sbSQL.Append("SELECT d.numar_national, ")
        sbSQL.Append("d.numar_dosar, ")
        sbSQL.Append("dpt.nume as departament, ")
        sbSQL.Append("ds.data as data_dosar, ")
        sbSQL.Append("d.nume_complet, ")
        sbSQL.Append("isnull(p.nume,'') + ' ' + isnull(p.prenume,'') AS personal, ")
        sbSQL.Append("d.data As data_repartizare, ")
        sbSQL.Append("isnull(tod.denumire,'') As obiect_dosar, ")
        sbSQL.Append("isnull(ds.complexitate,'') As complexitate, ")
        sbSQL.Append("dac.RecommendedDate As recommended_date, ")
        ' The score comes from a database function that runs once for every returned row.
        sbSQL.Append("[dbo].[fn_HearingScoreCalculation](d.id_dosar) calculDistributie , ")
        ' The mode column is '-' when the case has no responsible panel. Otherwise it is 'A' when
        ' tip_repartizare is 1 and 'M' for any other value, including NULL.
        sbSQL.Append("CASE WHEN (ds.complet_responsabil is NULL) THEN '-' ELSE CASE WHEN (ds.tip_repartizare=1) then 'A' else 'M' end END automat, ")
        sbSQL.Append("ds.data As data_dosar ")
        sbSQL.Append("FROM DosareAlocateCompletIstoric d WITH (NOLOCK) " & _
                            " inner join departament dpt on d.id_departament = dpt.id_departament ")
        sbSQL.Append("inner join DosareAlocateComplet dac WITH (NOLOCK) " & _
                            " on d.id_dosar = dac.dosarid ")
        sbSQL.Append("inner join Dosar ds on d.id_dosar = ds.id_dosar " & _
                        "left outer join Personal p on d.id_personal = p.id_personal " & _
                            " left outer join N_TipObiectDosar tod on tod.id_tipobiectdosar = ds.id_tipobiectdosar" & _
                      " WHERE 1=1 ")

        Dim sCond As String = ""
        ' Only selected items with an integer value go into the IN list. For selected values 3 and
        ' 7, sCond becomes "3,7,", and once the trailing comma is removed the clause reads IN
        ' (3,7).
        For Each it As System.Web.UI.WebControls.ListItem In selDepartament.Items
            Dim idDepartament As Integer
            If it.Selected AndAlso Integer.TryParse(it.Value, idDepartament) Then sCond &= idDepartament.ToString & ","
        Next
        If Not String.IsNullOrEmpty(sCond) Then
            sCond = sCond.Remove(sCond.Length - 1) 'sterge ultima ,
            sbSQL.Append(" AND d.id_departament IN (" & sCond & ")")
        End If


        ' The upper bound is midnight of the day after the chosen end date, so rows stamped at any
        ' hour of the end date still fall inside BETWEEN. Style 103 makes SQL Server read the
        ' strings as dd/mm/yyyy. An invalid or empty range is cleared in the control so the form
        ' does not show a value that was not applied.
        If dpRepartizareDate.isValid And Not dpRepartizareDate.isEmpty Then
            sbSQL.Append(String.Format("AND d.data  between  CONVERT(DATETIME, '{0} 00:00:00.000', 103) AND CONVERT(DATETIME, '{1}', 103)", dpRepartizareDate.sDate, dpRepartizareDate.dDate.AddDays(1).ToString("dd/MM/yyyy")))
        Else
            dpRepartizareDate.sDate = ""
        End If

        ' Compares against midnight of the chosen day, so only cases whose date has no time part
        ' match.
        If dataDosar.isValid And Not dataDosar.isEmpty Then
            sbSQL.Append(String.Format("AND ds.data  = CONVERT(DATETIME, '{0} 00:00:00.000', 103) ", dataDosar.sDate))
        Else
            dataDosar.sDate = ""
        End If

        ' Single quotes are doubled so the entered national number stays inside one string
        ' literal.
        If txbNumarNational.Text.Trim.Length > 0 Then sbSQL.Append(" AND d.numar_national = '" & Replace(txbNumarNational.Text.Trim, "'", "''") & "' ")


        ' Checked becomes the text "True" or "False", which the If converts back to Boolean. Each
        ' of these three filters is therefore added only while its box is ticked, and an unticked
        ' box leaves the rows unfiltered rather than excluding finished cases.
        If acte_prealabile.Checked.ToString Then sbSQL.Append(" AND ds.acte_prealabile_finalizate = 1")

        If procedura_filtru.Checked.ToString Then sbSQL.Append(" AND ds.procedura_filtru_finalizate = 1")

        If camera_preliminara.Checked.ToString Then sbSQL.Append(" AND ds.camera_preliminara_finalizate = 1")

        Dim Sql As String = sbSQL.ToString


        Return Sql
    End Function

    Private Sub GridDatabind()

        Dim Sql As String = GenerateSQL()
        ' Every rebind reruns the whole query with the filters as they stand in the posted form.
        gvIstoricRepartizareDosare.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, Sql)
        gvIstoricRepartizareDosare.DataBind()
    End Sub

    Private Sub PrintGridDatabind()

        Dim Sql As String = GenerateSQL()
        gvPrint.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, Sql)
        gvPrint.DataBind()
    End Sub

    Private Sub BindData()

        ' Filled once, on the first request. The department named in the WHERE clause is kept out
        ' of the list.
        selDepartament.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, "SELECT id_departament, nume as departament FROM departament where nume <> 'Administrare ECRIS' ORDER BY departament")
        selDepartament.DataTextField = "departament"
        selDepartament.DataValueField = "id_departament"
        selDepartament.DataBind()


    End Sub

    ''' <summary>
    ''' Returns every filter to its unset state, so the GridDatabind that follows a reset runs the
    ''' query with no conditions.
    ''' </summary>
    Private Sub ClearFields()
        selDepartament.ClearSelection()
        dpRepartizareDate.sDate = ""
        dataDosar.sDate = ""
        txbNumarNational.Text = ""
        acte_prealabile.Checked = False
        procedura_filtru.Checked = False
        camera_preliminara.Checked = False
    End Sub


#End Region

#Region "Form Events"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The rights check its lost markup ran, as the menu's other pages make it.
        libSecurity_load() : libSecurity_check()
        ' Errors go to the page message control instead of propagating, as in the other data
        ' handlers.
        Try
            If Not IsPostBack Then
                BindData()
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub gvIstoricRepartizareDosare_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            GridDatabind()

        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub
    Protected Sub gvIstoricRepartizareDosare_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            GridDatabind()

        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub
    Protected Sub btnFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The print and reset buttons appear only after a search has been run.
            btnPrint.Visible = True
            btnReset.Visible = True
            GridDatabind()

        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            btnPrint.Visible = False
            btnReset.Visible = False
            ClearFields()
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub
    Protected Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The print view binds its own grid with the same filters, independently of the paging
            ' of the main grid.
            _PrintMode = True
            uxMainMenu.Visible = False
            pnlSearch.Visible = False
            pnlPrint.Visible = True
            PrintGridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub
    Protected Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Restores the search layout. The main grid is not rebound here.
        _PrintMode = False
        uxMainMenu.Visible = True
        pnlSearch.Visible = True
        pnlPrint.Visible = False
    End Sub

#End Region

#Region "FUNCTIONS/PROCEDURES"

#End Region

#Region "Export"

    ''' <summary>
    ''' maxRows is ByRef. A positive value turns the query into SELECT TOP n, so 500 gives "SELECT
    ''' TOP 500 d.numar_national, ...", while zero or less exports every row. The rows are bound
    ''' into gvPrint, and the export control builds its content from that grid.
    ''' </summary>
    Protected Sub wcReportExport_ReportGenerationRequested(ByRef maxRows As Integer)
        Try
            Dim Sql As String
            Sql = GenerateSQL()

            If maxRows > 0 Then
                Sql = Sql.Replace("SELECT", "SELECT TOP " & maxRows)
            End If

            gvPrint.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, Sql)
            gvPrint.DataBind()
            wcReportExport.GenerateReportContentFromGridView(gvPrint)
        Catch threadEx As System.Threading.ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' The empty override lets a GridView be rendered outside the runat=server form without ASP.NET
    ''' throwing, as rendering a grid on its own for export needs.
    ''' </summary>
    Public Overrides Sub VerifyRenderingInServerForm(ByVal control As System.Web.UI.Control)
    End Sub


End Class
