' Shows a searchable history of case allocations. The filter controls are turned into a
' parameterized query over the allocation history table, and the result is bound to the on-screen
' grid, the print grid or an export. GenerateSQL is the single place the query is built: it
' returns the SQL text and also fills the caller's parameter list, so both must go to the same
' execution call. The print button swaps the search panel for a print panel bound with the same
' filters, and the export handler reuses gvPrint with an optional row cap.
#Region "Imports"

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data
Imports System.Data.SqlTypes
Imports EcrisControl

Imports ECRIS.Court.Controls

Imports System.Text

Imports System.Data.SqlClient

#End Region

Partial Class IstoricRepartizareFaraPrim

    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Declaration"

    ''' <summary>
    ''' True while the print panel is shown: btnPrint_Click sets it and btnBack_Click clears it.
    ''' </summary>
    Protected _PrintMode As Boolean = False
    Protected WithEvents wcReportExport As Global._controls_wcRaportExport

#End Region

#Region "Properties"

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return DirectCast(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return DirectCast(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

#End Region

    'FRM-332
#Region "Grid binding"

    ''' <summary>
    ''' Adds one SqlParameter to the supplied list for each value filter in use, while the checkbox
    ''' filters add fixed clauses with no parameter. A date picker that is invalid or empty is
    ''' blanked, so the page never shows a date that was not applied to the query.
    ''' </summary>
    Private Function GenerateSQL(ByVal parameters As List(Of SqlParameter)) As String
        Dim sb As New System.Text.StringBuilder

        sb.Append("SELECT d.numar_national, ")
        sb.Append("d.numar_dosar, ")
        sb.Append("d.nume_complet, ")
        ' Wrapping each part in isnull keeps a row whose person is missing from the left join from
        ' producing a null name.
        sb.Append("isnull(nume,'') + ' ' + isnull(prenume,'') AS personal, ")
        sb.Append("d.data As data_repartizare, ")
        sb.Append("isnull(tod.denumire,'') As obiect_dosar, ")
        sb.Append("isnull(Do.complexitate,'') As complexitate, ")
        sb.Append("dac.RecommendedDate As recommended_date, ")
        sb.Append("[dbo].[fn_HearingScoreCalculation](d.id_dosar) calculDistributie, ")
        ' Shows '-' when the case has no responsible panel, 'A' when tip_repartizare is 1, and 'M'
        ' for any other value.
        sb.Append("CASE WHEN (do.complet_responsabil is NULL) THEN '-' ELSE CASE WHEN (do.tip_repartizare=1) then 'A' else 'M' end END automat, ")
        sb.Append("do.data As data_dosar ")

        ' The inner join to DosareAlocateComplet limits the rows to cases that have a current
        ' allocation. WHERE 1=1 lets every optional filter below begin with AND.
        sb.Append("FROM DosareAlocateCompletIstoric d WITH (NOLOCK) inner join dosar do on do.id_dosar=d.id_dosar  left outer join Personal p on d.id_personal=p.id_personal  left outer join N_TipObiectDosar tod on tod.id_tipobiectdosar = do.id_tipobiectdosar inner join DosareAlocateComplet dac WITH (NOLOCK)  on d.id_dosar = dac.dosarid WHERE 1=1 ")

        ' A value of "0" means every department, and ClearFields resets the list to it.
        If ddlDepartement.SelectedValue <> 0 Then
            sb.Append(" AND d.id_departament = @id_departament ")
            parameters.Add(New SqlParameter("@id_departament", ddlDepartement.SelectedValue))
        End If
        If (dpRepartizareDateFrom.isValid() And Not dpRepartizareDateFrom.isEmpty()) Then
            ' Style 103 reads the text as day/month/year. Adding midnight makes the lower bound
            ' include the whole first day.
            sb.Append("AND d.data  >= CONVERT(DATETIME, @data_de + ' 00:00:00.000', 103) ")
            parameters.Add(New SqlParameter("@data_de", dpRepartizareDateFrom.sDate))
        Else
            dpRepartizareDateFrom.sDate = ""
        End If
        If (dpRepartizareDateTo.isValid() And Not dpRepartizareDateTo.isEmpty()) Then
            ' 23:59:59.997 is the last value a SQL datetime can hold before midnight, so the whole
            ' last day is included.
            sb.Append("AND d.data  <= CONVERT(DATETIME, @data_pana + ' 23:59:59.997', 103) ")
            parameters.Add(New SqlParameter("@data_pana", dpRepartizareDateTo.sDate))
        Else
            dpRepartizareDateTo.sDate = ""
        End If
        If txbNumarDosar.Text.Trim().Length > 0 Then
            sb.Append(" AND d.numar_dosar = @numar_dosar ")
            parameters.Add(New SqlParameter("@numar_dosar", txbNumarDosar.Text.Trim()))
        End If
        If txbNumarNational.Text.Trim().Length > 0 Then
            sb.Append(" AND d.numar_national = @numar_national ")
            parameters.Add(New SqlParameter("@numar_national", txbNumarNational.Text.Trim()))
        End If
        ' The Boolean goes to its text and back to a Boolean, so the clause is added only when the
        ' box is checked.
        If acte_prealabile.Checked.ToString Then
            sb.Append(" AND do.acte_prealabile_finalizate = 1")
        End If
        If procedura_filtru.Checked.ToString Then
            sb.Append(" AND do.procedura_filtru_finalizate = 1")
        End If
        If camera_preliminara.Checked.ToString Then
            sb.Append(" AND do.camera_preliminara_finalizate = 1")
        End If

        Return sb.ToString()

    End Function

    ''' <summary>
    ''' Rebuilds and reruns the query on every call, because no result set is kept between requests.
    ''' </summary>
    Private Sub GridDatabind()

        Dim parameters As New List(Of SqlParameter)
        Dim sSql As String = GenerateSQL(parameters)
        Dim MyData As DataSet

        MyData = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sSql, parameters.ToArray())

        gvIstoricRepartizareDosare.DataSource = MyData
        gvIstoricRepartizareDosare.DataBind()
    End Sub

    Private Sub PrintGridDatabind()

        Dim parameters As New List(Of SqlParameter)
        Dim sSql As String = GenerateSQL(parameters)
        Dim MyData As DataSet

        MyData = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sSql, parameters.ToArray())

        gvPrint.DataSource = MyData
        gvPrint.DataBind()

    End Sub

#End Region

#Region "Get Data"

    ''' <summary>
    ''' Fills the department list, leaving out the administration department and sorting by name.
    ''' </summary>
    Private Sub BindData()

        ' Departament
        Dim sQuery As String = "SELECT id_departament, nume as departament FROM Departament NOLOCK where nume <> 'Administrare ECRIS' ORDER BY departament"
        ddlDepartement.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sQuery)
        ddlDepartement.DataTextField = "departament"
        ddlDepartement.DataValueField = "id_departament"
        ddlDepartement.DataBind()

        Utilities.SetItemAlegati(ddlDepartement)

    End Sub

#End Region

#Region "Clear Data"

    Private Sub ClearFields()
        ddlDepartement.SelectedValue = "0"
        dpRepartizareDateFrom.sDate = ""
        dpRepartizareDateTo.sDate = ""
        txbNumarDosar.Text = ""
        txbNumarNational.Text = ""
        acte_prealabile.Checked = False
        procedura_filtru.Checked = False
        camera_preliminara.Checked = False
    End Sub

#End Region

#Region "Load page"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The rights check its lost markup ran, as the menu's other pages make it.
        libSecurity_load() : libSecurity_check()
        Try
            ' Loading only on the first request means a postback does not rebind the list and lose
            ' the user's selection.
            If Not IsPostBack Then
                BindData()
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try

    End Sub

#End Region

#Region "Grid Controls"

    ''' <summary>
    ''' Paging and sorting both rerun the query from the current filter values.
    ''' </summary>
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

#End Region

    'FRM-332
#Region "Filter Button Controls"

    Protected Sub btnFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            btnPrint.Visible = True
            btnReset.Visible = True
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' After ClearFields the query has no filters, so the grid shows every history row that passes
    ''' the joins.
    ''' </summary>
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

#End Region

#Region "Print Button Controls"

    'FRM-332
    Protected Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Hides the menu and search panel and binds gvPrint with the same filters the screen
            ' grid uses.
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
        _PrintMode = False
        uxMainMenu.Visible = True
        pnlSearch.Visible = True
        pnlPrint.Visible = False
    End Sub

#End Region

#Region "Export"

    Protected Sub wcReportExport_ReportGenerationRequested(ByRef maxRows As Integer)
        Try
            Dim parameters As New List(Of SqlParameter)
            Dim sSql As String = GenerateSQL(parameters)
            ' Only the single leading SELECT appears in the generated text. For example, a maxRows
            ' of 500 turns it into "SELECT TOP 500 d.numar_national, ...", and a value of 0 or
            ' less leaves it uncapped.
            If maxRows > 0 Then
                sSql = sSql.Replace("SELECT", "SELECT TOP " & maxRows)
            End If

            Dim MyData As DataSet
            MyData = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sSql, parameters.ToArray())

            gvPrint.DataSource = MyData
            gvPrint.DataBind()
            wcReportExport.GenerateReportContentFromGridView(gvPrint)
        Catch tae As Threading.ThreadAbortException
            Throw tae
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

#End Region

#Region "Override functions"

    ''' <summary>
    ''' Left empty so the base check, which throws when a control such as a GridView is rendered
    ''' outside a server form, does not run when the grid is rendered on its own.
    ''' </summary>
    Public Overrides Sub VerifyRenderingInServerForm(ByVal control As Control)

    End Sub

#End Region

End Class
