' Searches the history of case allocations to panels and shows the results in a grid, a print view
' or an exported report. GenerateSQL turns the panel list, the two date fields and three
' checkboxes into one query and fills a parameter list. GridDatabind, PrintGridDatabind and the
' export handler each run that query. The panel list is loaded from the same history table for the
' chosen date range, so the dates decide which panels can be picked. Print mode hides the menu and
' search panel until the back button brings them back.
Imports ECRIS.Court.Controls
Imports System.Data.SqlClient
Imports System.Text


Public Class IstoricRepartizareFaraPrimComplet
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents uxMainMenu As Global._controls_TopMenu
    Protected WithEvents mpMessage As Global._controls_wcMessagePlaceholder
    Protected WithEvents dpRepartizareDateFrom As Global._controls_wcDateInput
    Protected WithEvents dpRepartizareDateTo As Global._controls_wcDateInput
    Protected WithEvents btnAlege As Global.System.Web.UI.WebControls.Button
    Protected WithEvents ddlComplet As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents acte_prealabile As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents procedura_filtru As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents camera_preliminara As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnReset As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnPrint As CourtButton
    Protected WithEvents btnFilter As CourtButton
    Protected WithEvents gvIstoricRepartizareDosare As Global.EcrisControl.CourtsGridView
    Protected WithEvents pnlSearch As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btnBack As Global.System.Web.UI.WebControls.Button
    Protected WithEvents gvPrint As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents pnlPrint As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents wcReportExport As Global._controls_wcRaportExport

    ''' <summary>
    ''' Set to True by the print handler and False by the back handler; as an instance field it
    ''' lasts only for the current request.
    ''' </summary>
    Protected _PrintMode As Boolean = False

    ''' <summary>
    ''' Exposes the current request's profile with the DefaultProfile type.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property

    ''' <summary>
    ''' Exposes the current request's application object with the global.asax type.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

    ''' <summary>
    ''' Builds the filter query and adds a SqlParameter for each placeholder it uses to the list the
    ''' caller passes in, so the caller must run the query with that same list. Only the panel and
    ''' valid, non-empty dates add parameters.
    ''' </summary>
    Private Function GenerateSQL(ByVal parametri As List(Of SqlParameter)) As String
        Dim sbSQL As New StringBuilder()
        sbSQL.Append("SELECT d.numar_national, ")
        sbSQL.Append("d.numar_dosar, ")
        sbSQL.Append("d.nume_complet, ")
        sbSQL.Append("ds.complexitate, ")
        sbSQL.Append("d.data As data_repartizare, ")
        sbSQL.Append("isnull(tod.denumire,'') As obiect_dosar, ")
        sbSQL.Append("isnull(Ds.complexitate,'') As complexitate, ")
        sbSQL.Append("dac.RecommendedDate As recommended_date, ")
        sbSQL.Append("[dbo].[fn_HearingScoreCalculation](d.id_dosar) calculDistributie , ")
        ' Gives '-' when the case has no responsible panel, 'A' when tip_repartizare is 1 and 'M'
        ' for any other value, including NULL.
        sbSQL.Append("CASE WHEN (ds.complet_responsabil is NULL) THEN '-' ELSE CASE WHEN (ds.tip_repartizare=1) then 'A' else 'M' end END automat, ")
        sbSQL.Append("ds.data As data_dosar ")
        ' The inner joins keep only history rows whose case exists in Dosar and also has a row in
        ' DosareAlocateComplet, while the left join keeps cases with no object type and lets
        ' isnull turn the missing name into an empty string. WHERE 1=1 lets every filter below
        ' start with AND.
        sbSQL.Append("FROM DosareAlocateCompletIstoric d inner join Dosar ds On d.id_dosar=ds.id_dosar left outer join N_TipObiectDosar tod on tod.id_tipobiectdosar = ds.id_tipobiectdosar inner join DosareAlocateComplet dac WITH (NOLOCK)  on d.id_dosar = dac.dosarid  WHERE 1=1 ")

        ' A value of 0 is the placeholder row of the panel list, so the panel filter is added only
        ' when a real panel is chosen.
        If (CDbl(ddlComplet.SelectedValue) <> 0) Then
            sbSQL.Append(" AND d.id_complet = @id_complet ")
            parametri.Add(New SqlParameter("@id_complet", ddlComplet.SelectedValue))
        End If

        If (dpRepartizareDateFrom.isValid() And Not dpRepartizareDateFrom.isEmpty()) Then
            ' Style 103 reads the text as day/month/year. Midnight on the start day and
            ' 23:59:59.997 on the end day make both days fully included, so the same day in both
            ' fields returns that whole day.
            sbSQL.Append("AND d.data  >= CONVERT(DATETIME, @data_de_la + ' 00:00:00.000', 103) ")
            parametri.Add(New SqlParameter("@data_de_la", dpRepartizareDateFrom.sDate & ""))
        Else
            ' An invalid or empty date is cleared on screen and gives no bound, so that side of
            ' the range is open.
            dpRepartizareDateFrom.sDate = ""
        End If

        If (dpRepartizareDateTo.isValid() And Not dpRepartizareDateTo.isEmpty()) Then
            sbSQL.Append("AND d.data  <= CONVERT(DATETIME, @data_pana_la + ' 23:59:59.997', 103) ")
            parametri.Add(New SqlParameter("@data_pana_la", dpRepartizareDateTo.sDate & ""))
        Else
            dpRepartizareDateTo.sDate = ""
        End If

        ' Checked.ToString gives "True" or "False", which the If turns back into a Boolean. A
        ' ticked box requires the flag to be 1, and an unticked box adds no condition, not a
        ' condition for 0.
        If (acte_prealabile.Checked.ToString) Then
            sbSQL.Append(" AND ds.acte_prealabile_finalizate = 1")
        End If

        If (procedura_filtru.Checked.ToString) Then
            sbSQL.Append(" AND ds.procedura_filtru_finalizate = 1")
        End If

        If (camera_preliminara.Checked.ToString) Then
            sbSQL.Append(" AND ds.camera_preliminara_finalizate = 1")
        End If

        ' Sorts by the history date first and then by panel name within the same date.
        sbSQL.Append(" ORDER BY data_repartizare, nume_complet")

        Return sbSQL.ToString

    End Function

    ''' <summary>
    ''' Runs the current filter on the screen grid and rebinds it on every call, since nothing else
    ''' refills it on postback.
    ''' </summary>
    Private Sub GridDatabind()
        Dim parametri As New List(Of SqlParameter)()
        Dim sbSQL As String = GenerateSQL(parametri)

        gvIstoricRepartizareDosare.DataSource = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sbSQL, parametri.ToArray())
        gvIstoricRepartizareDosare.DataBind()
    End Sub

    ''' <summary>
    ''' Runs the same filter as the screen grid but fills the print grid.
    ''' </summary>
    Private Sub PrintGridDatabind()

        Dim parametri As New List(Of SqlParameter)()
        Dim sbSQL As String = GenerateSQL(parametri)

        gvPrint.DataSource = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sbSQL, parametri.ToArray())
        gvPrint.DataBind()

    End Sub

    ''' <summary>
    ''' Unlike CompletBind, sets both dates to today even when they are valid and clears all three
    ''' checkboxes.
    ''' </summary>
    Private Sub ClearFields()
        dpRepartizareDateFrom.dDate = DateTime.Now
        dpRepartizareDateTo.dDate = DateTime.Now
        acte_prealabile.Checked = False
        procedura_filtru.Checked = False
        camera_preliminara.Checked = False

        ' The panel list uses the dates after they are reset to today above.
        ddlComplet.DataSource = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, "SELECT 0 As id_complet, '-- Alegeţi din listă --' As nume_complet UNION SELECT DISTINCT id_complet, nume_complet FROM DosareAlocatecompletIstoric WHERE data >= convert(datetime, @data_de_la + ' 00:00:00.000', 103) AND data <= convert(datetime, @data_pana_la + ' 23:59:59.997', 103) ORDER BY nume_complet", New SqlParameter("@data_de_la", dpRepartizareDateFrom.sDate & ""), New SqlParameter("@data_pana_la", dpRepartizareDateTo.sDate & ""))
        ddlComplet.DataTextField = "nume_complet"
        ddlComplet.DataValueField = "id_complet"
        ddlComplet.DataBind()
    End Sub

    Private Sub CompletBind()

        ' Keeps dates the user entered and replaces only invalid or empty ones with today.
        If Not dpRepartizareDateFrom.isValid() Or dpRepartizareDateFrom.isEmpty() Then
            dpRepartizareDateFrom.dDate = DateTime.Now
        End If

        If Not dpRepartizareDateTo.isValid() Or dpRepartizareDateTo.isEmpty() Then
            dpRepartizareDateTo.dDate = DateTime.Now
        End If

        ' Lists the placeholder row with value 0 plus each panel that has history rows in the date
        ' range; UNION also removes repeated panels.
        ddlComplet.DataSource = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, "SELECT 0 As id_complet, '-- Alegeţi din listă --' As nume_complet UNION SELECT DISTINCT id_complet, nume_complet FROM DosareAlocatecompletIstoric WHERE data >= convert(datetime, @data_de_la + ' 00:00:00.000', 103) AND data <= convert(datetime, @data_pana_la + ' 23:59:59.997', 103) ORDER BY nume_complet", New SqlParameter("@data_de_la", dpRepartizareDateFrom.sDate & ""), New SqlParameter("@data_pana_la", dpRepartizareDateTo.sDate & ""))
        ddlComplet.DataTextField = "nume_complet"
        ddlComplet.DataValueField = "id_complet"
        ddlComplet.DataBind()

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The rights check its lost markup ran, as the menu's other pages make it.
        libSecurity_load() : libSecurity_check()
        Try
            ' The panel list is loaded only on the first request; later requests keep it from view
            ' state until the choose or reset buttons reload it.
            If Not Me.IsPostBack Then

                CompletBind()

            End If
        Catch ex As System.Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Reruns the query with the current filter.
    ''' </summary>
    Protected Sub gvIstoricRepartizareDosare_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try

            GridDatabind()

        Catch ex As System.Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Reruns the query with the current filter; the query's own ORDER BY decides the row order.
    ''' </summary>
    Protected Sub gvIstoricRepartizareDosare_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try

            GridDatabind()

        Catch ex As System.Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Print and reset are shown only after a search has been run.
            btnPrint.Visible = True
            btnReset.Visible = True

            GridDatabind()
        Catch ex As System.Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnReset_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Hides print and reset again until the next search.
            btnPrint.Visible = False
            btnReset.Visible = False

            ClearFields()

            ' Shows today's allocations with no panel or checkbox filters.
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnPrint_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Swaps the page to the print view, which holds only the print grid filled with the
            ' current filter.
            _PrintMode = True

            uxMainMenu.Visible = False
            pnlSearch.Visible = False
            pnlPrint.Visible = True
            PrintGridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnBack_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' Restores the search view; the screen grid is not rebound here.
        _PrintMode = False

        uxMainMenu.Visible = True
        pnlSearch.Visible = True
        pnlPrint.Visible = False

    End Sub

    Protected Sub btnAlege_Click(sender As Object, e As EventArgs)
        ' Reloads the panel list for the dates now entered, so the panel choice matches the range.
        CompletBind()
    End Sub

    ''' <summary>
    ''' Handle the report generation request from the report export page
    ''' </summary>
    ''' <param name="maxRows">Maximum number of row return by the report. If 0 then no limit</param>
    Protected Sub wcReportExport_ReportGenerationRequested(ByRef maxRows As Integer)
        Try

            Dim parametri As New List(Of SqlParameter)()
            Dim sbSQL As String = GenerateSQL(parametri)

            ' Replace is case-sensitive and the query holds "SELECT" once, at its start, so
            ' maxRows 50 gives "SELECT TOP 50 d.numar_national, ..."; a value of 0 or less keeps
            ' every row.
            If maxRows > 0 Then sbSQL = sbSQL.Replace("SELECT", "SELECT TOP " & CStr(maxRows))

            gvPrint.DataSource = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sbSQL, parametri.ToArray())
            gvPrint.DataBind()
            wcReportExport.GenerateReportContentFromGridView(gvPrint)
        Catch tex As Threading.ThreadAbortException
            Throw tex
        Catch ex As System.Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' The empty override turns off the check that server controls render inside the form, so a
    ''' grid can be rendered on its own without an exception.
    ''' </summary>
    Public Overrides Sub VerifyRenderingInServerForm(control As System.Web.UI.Control)

    End Sub

End Class
