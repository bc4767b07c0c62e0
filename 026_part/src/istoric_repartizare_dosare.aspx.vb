' Shows a filterable history of case assignments to hearings, read from the view
' v_Dosar_Repartizare_Sedinta_Istoric. GenerateSQL builds the query text from the search controls.
' The on-screen grid, the print grid and the report export each call it again with the current
' control values, so all three apply the same filters. The department list is loaded on the first
' request from the departments linked to the session user. Print mode hides the menu and the
' search panel and shows pnlPrint, and Back restores them.
Imports Microsoft.ApplicationBlocks.Data
Imports System.Text
Imports System.Web.UI

Public Class IstoricRepartizareDosare

    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents uxMainMenu As _controls_TopMenu
    Protected WithEvents mpMessage As _controls_wcMessagePlaceholder
    Protected WithEvents ddlDepartement As System.Web.UI.WebControls.DropDownList
    Protected WithEvents dpRepartizareDateFrom As _controls_wcDateInput
    Protected WithEvents dpRepartizareDateTo As _controls_wcDateInput
    Protected WithEvents txbNumarNational As System.Web.UI.WebControls.TextBox
    Protected WithEvents txbNumarDosar As System.Web.UI.WebControls.TextBox
    Protected WithEvents dpSedintaDateFrom As _controls_wcDateInput
    Protected WithEvents dpSedintaDateTo As _controls_wcDateInput
    Protected WithEvents rblModRepartizare As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents btnReset As System.Web.UI.WebControls.Button
    Protected WithEvents btnPrint As ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnFilter As ECRIS.Court.Controls.CourtButton
    Protected WithEvents wcReportExport As _controls_wcRaportExport
    Protected WithEvents gvIstoricRepartizareDosare As EcrisControl.CourtsGridView
    Protected WithEvents pnlSearch As System.Web.UI.WebControls.Panel
    Protected WithEvents btnBack As System.Web.UI.WebControls.Button
    Protected WithEvents gvPrint As System.Web.UI.WebControls.GridView
    Protected WithEvents pnlPrint As System.Web.UI.WebControls.Panel
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Set by btnPrint_Click and cleared by btnBack_Click. Page instance fields are rebuilt on each
    ''' request, so it starts as False on every postback. Being Protected, the page markup can read
    ''' it.
    ''' </summary>
    Protected _PrintMode As Boolean = False

#Region " Page loading "

    ''' <summary>
    ''' The WHERE 1=1 seed lets every filter be added as an " AND ..." clause without tracking which
    ''' clause comes first. A filter control left at its neutral state adds no clause at all.
    ''' </summary>
    Private Function GenerateSQL() As String
        Dim sqlQuery As New StringBuilder

        sqlQuery.Append("SELECT numar_national, ")
        sqlQuery.Append("numar_dosar, ")
        sqlQuery.Append("data_sedinta, ")
        sqlQuery.Append("nume_complet, ")
        sqlQuery.Append("departament, ")
        sqlQuery.Append("mod_repartizare, ")
        ' isnull turns a missing surname or first name into an empty string. Without it, under the
        ' default null-concatenation setting, one NULL part would make the whole personal column
        ' NULL.
        sqlQuery.Append("isnull(nume,'') + ' ' + isnull(prenume,'') AS personal, ")
        sqlQuery.Append("data_repartizare, ")
        sqlQuery.Append("motiv, ")
        sqlQuery.Append("detalii, ")
        sqlQuery.Append("previousDateHearing, ")
        sqlQuery.Append("dbo.GetModifiedFlag(id_dosar_repartizare_sedinta_istoric) AS simba, ")
        sqlQuery.Append("actiune ")
        sqlQuery.Append("FROM v_Dosar_Repartizare_Sedinta_Istoric NOLOCK WHERE 1=1 ")

        ' A selected value of 0 means no department filter. This is the value ClearFields
        ' restores. Any other value is converted with CInt before it is appended.
        If ddlDepartement.SelectedValue <> 0 Then
            sqlQuery.Append(" AND id_departament = " & CInt(ddlDepartement.SelectedValue))
        End If

        ' A date bound is used only when its control is both valid and non-empty. Otherwise the
        ' control is blanked, so an invalid entry is dropped from the search and also cleared on
        ' screen.
        If dpRepartizareDateFrom.isValid And Not dpRepartizareDateFrom.isEmpty Then
            ' Style 103 makes SQL Server read the text as day/month/year. Doubling the quotes
            ' keeps the input inside one string literal. The from-bound starts at midnight.
            sqlQuery.Append(String.Format("AND data_repartizare  >= CONVERT(DATETIME, '{0} 00:00:00.000', 103) ", Replace(dpRepartizareDateFrom.sDate, "'", "''")))
        Else
            dpRepartizareDateFrom.sDate = ""
        End If

        If dpRepartizareDateTo.isValid And Not dpRepartizareDateTo.isEmpty Then
            ' 23:59:59.997 is the last instant a SQL datetime can hold within that day. Because of
            ' this, rows from the whole "to" day match, and nothing from the next day rolls in.
            sqlQuery.Append(String.Format("AND data_repartizare  <= CONVERT(DATETIME, '{0} 23:59:59.997', 103) ", Replace(dpRepartizareDateTo.sDate, "'", "''")))
        Else
            dpRepartizareDateTo.sDate = ""
        End If

        If dpSedintaDateFrom.isValid And Not dpSedintaDateFrom.isEmpty Then
            sqlQuery.Append(String.Format("AND data_sedinta  >= CONVERT(DATETIME, '{0} 00:00:00.000', 103) ", Replace(dpSedintaDateFrom.sDate, "'", "''")))
        Else
            dpSedintaDateFrom.sDate = ""
        End If

        If dpSedintaDateTo.isValid And Not dpSedintaDateTo.isEmpty Then
            sqlQuery.Append(String.Format("AND data_sedinta  <= CONVERT(DATETIME, '{0} 23:59:59.997', 103) ", Replace(dpSedintaDateTo.sDate, "'", "''")))
        Else
            dpSedintaDateTo.sDate = ""
        End If

        ' Case number and national number are matched exactly against the trimmed text. A field
        ' holding only spaces adds no filter.
        If txbNumarDosar.Text.Trim.Length > 0 Then
            sqlQuery.Append(" AND numar_dosar = '" & Replace(txbNumarDosar.Text.Trim, "'", "''") & "' ")
        End If

        If txbNumarNational.Text.Trim.Length > 0 Then
            sqlQuery.Append(" AND numar_national = '" & Replace(txbNumarNational.Text.Trim, "'", "''") & "' ")
        End If

        ' "2" means all assignment modes. Any other selected value becomes an equality filter on
        ' mod_repartizare.
        If rblModRepartizare.SelectedValue <> "2" Then
            sqlQuery.Append(" AND mod_repartizare = " & CInt(rblModRepartizare.SelectedValue))
        End If

        Return sqlQuery.ToString()
    End Function

    Private Sub GridDatabind()
        Dim sqlQuery As String = GenerateSQL()
        gvIstoricRepartizareDosare.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sqlQuery)
        gvIstoricRepartizareDosare.DataBind()
    End Sub

    Private Sub PrintGridDatabind()
        Dim sqlQuery As String = GenerateSQL()
        gvPrint.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sqlQuery)
        gvPrint.DataBind()
    End Sub

    ''' <summary>
    ''' Fills the department list with the departments the view v_Personal_Securitate links to the
    ''' logged-in user's Session("id_user"), sorted by name, using id_departament as the value.
    ''' Utilities.SetItemAlegati then runs on the bound list.
    ''' </summary>
    Private Sub BindData()
        ddlDepartement.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, _
                                    "SELECT id_departament, " & _
                                    "departament " & _
                                    "FROM v_Personal_Securitate NOLOCK " & _
                                    "WHERE id_personal = " & Session("id_user") & _
                                    " ORDER BY departament")
        ddlDepartement.DataTextField = "departament"
        ddlDepartement.DataValueField = "id_departament"
        ddlDepartement.DataBind()

        Utilities.SetItemAlegati(ddlDepartement)
    End Sub

#End Region

#Region " Page control handling "

    Private Sub ClearFields()
        ddlDepartement.SelectedValue = "0"
        dpRepartizareDateFrom.sDate = ""
        dpRepartizareDateTo.sDate = ""
        dpSedintaDateFrom.sDate = ""
        dpSedintaDateTo.sDate = ""
        txbNumarDosar.Text = ""
        txbNumarNational.Text = ""
    End Sub

#End Region

#Region " Validations "

#End Region

#Region " Menu processing "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The rights check its lost markup ran, as the menu's other pages make it.
        libSecurity_load() : libSecurity_check()
        Try
            ' Binding only on the first request means a postback does not rebind the list and
            ' reset the user's department choice.
            If Not IsPostBack Then
                BindData()
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Runs a fresh query from the current filter controls and rebinds. The event arguments are not
    ''' read here.
    ''' </summary>
    Protected Sub gvIstoricRepartizareDosare_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Like the paging handler, this re-queries from the current filters and does not read the sort
    ''' arguments.
    ''' </summary>
    Protected Sub gvIstoricRepartizareDosare_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Print, reset and export become visible only once a search has been run.
            btnPrint.Visible = True
            btnReset.Visible = True
            wcReportExport.Visible = True

            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Clears the filter fields first, so the rebind that follows runs without the cleared
            ' filters.
            btnPrint.Visible = False
            btnReset.Visible = False

            ClearFields()
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Switches to the print layout and fills gvPrint rather than the paged grid, using the
            ' same query as the screen.
            _PrintMode = True

            uxMainMenu.Visible = False
            pnlSearch.Visible = False

            pnlPrint.Visible = True

            PrintGridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        _PrintMode = False

        uxMainMenu.Visible = True
        pnlSearch.Visible = True

        pnlPrint.Visible = False
    End Sub

    ''' <summary>
    ''' maxRows is the row limit passed in by the export control. A positive value inserts TOP into
    ''' the leading SELECT; for example, 500 turns "SELECT numar_national" into "SELECT TOP 500
    ''' numar_national". Zero or less exports every matching row. The data goes through gvPrint so
    ''' the export uses the print grid's columns.
    ''' </summary>
    Protected Sub wcReportExport_ReportGenerationRequested(ByRef maxRows As Integer)
        Try
            Dim sqlQuery As String = GenerateSQL()

            If maxRows > 0 Then
                sqlQuery = sqlQuery.Replace("SELECT", "SELECT TOP " & maxRows)
            End If

            gvPrint.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sqlQuery)
            gvPrint.DataBind()
            wcReportExport.GenerateReportContentFromGridView(gvPrint)
        Catch threadAbortException As Threading.ThreadAbortException
            Throw threadAbortException
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Left empty on purpose. The base Page method throws when a grid is rendered outside the
    ''' server form, as happens when the export renders gvPrint on its own.
    ''' </summary>
    Public Overrides Sub VerifyRenderingInServerForm(ByVal control As Control)
    End Sub
End Class
