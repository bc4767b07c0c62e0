' Runs the automatic distribution of a department's pending dossiers to hearings and shows the
' results. On first load and after each action, the page refreshes two views, both filtered by the
' department id held in session. One is a summary of dossiers still waiting for automatic
' distribution, grouped by procedural stage and then by term type in nested repeaters. The other
' is a grid of per-dossier distribution outcomes. The distribute button calls
' DistributionController.AutomaticDistribution; when a hearing's complexity limit would be
' exceeded, the normal buttons give way to a prompt that either forces the placement or postpones
' by seven days, and both choices resume distribution. A print mode swaps the normal panel for a
' plain grid filled by the same query.
Imports Microsoft.ApplicationBlocks.Data
Imports Microsoft.ApplicationBlocks.Data.SqlHelperParameterCache
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Imports ECRIS.Court.BusinessLogic


Public Class RepartizareDosare
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents uxMainMenu As _controls_TopMenu
    Protected WithEvents mpMessage As _controls_wcMessagePlaceholder
    Protected WithEvents ltrCounter As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents rptTipStadiuMaster As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents ltrPrompt As Global.System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' CommandName and CommandArgument on btnOverload and btnPostPone carry the values set by
    ''' Distribute across the postback, so the click handlers need no other state.
    ''' </summary>
    Protected WithEvents btnOverload As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnPostPone As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Visible only while an overload decision is pending: Distribute shows it and hides trButtons,
    ''' and both decision handlers reverse that first.
    ''' </summary>
    Protected WithEvents phOverloadPanels As Global.System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents btnRepartizare As Global.ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnPrint As Global.ECRIS.Court.Controls.CourtButton
    Protected WithEvents trButtons As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents gvRepartizareDosare As Global.EcrisControl.CourtsGridView
    Protected WithEvents pnlNormal As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btnBack As Global.System.Web.UI.WebControls.Button
    Protected WithEvents gvPrint As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents pnlPrint As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents frmRepartizareDosare As Global.System.Web.UI.HtmlControls.HtmlForm

#Region "Proprietati"
    ''' <summary>
    ''' Shadows the inherited member with a cast to the concrete profile and application types.
    ''' </summary>
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Binds the outcome grid for the session's department; the DataSource is not kept between
    ''' requests, so every rebind reruns this query.
    ''' </summary>
    Private Sub GridDatabind()

        Dim sSQL As New System.Text.StringBuilder
        sSQL.Append("SELECT drs.numar_national, drs.nume_complet as complet, drs.data_sedinta as sedinta_data, ")
        sSQL.Append("drs.mesaj, drs.succes, drs.id_dosar, drs.tipstadiuprocesual, drs.tipobiectdosar ")
        ' Splits numar_national on its slashes, so it assumes at least one '/' (with none,
        ' SUBSTRING gets a negative length and SQL Server raises an error). For "1234/3/2021",
        ' numcrt is "1234", monthcrt is "3" and yearcrt is "2021".
        sSQL.Append(", SUBSTRING(drs.numar_national,1, charindex('/',drs.numar_national)-1) numcrt, SUBSTRING(drs.numar_national, charindex('/', drs.numar_national) + 1, charindex('/', drs.numar_national, charindex('/', drs.numar_national))+1  - charindex('/', drs.numar_national)) monthcrt, SUBSTRING(drs.numar_national, charindex('/', drs.numar_national, charindex('/', drs.numar_national,charindex('/', drs.numar_national))+1) + 1,len (drs.numar_national) - charindex('/', drs.numar_national, charindex('/', drs.numar_national,charindex('/', drs.numar_national)))) yearcrt ")
        ' motiv is the most recent non-null reason (highest history id) recorded for this dossier
        ' where the earlier hearing was this row's hearing.
        sSQL.Append(",(SELECT TOP 1 motiv FROM v_Dosar_Repartizare_Sedinta_Istoric ")
        sSQL.Append("WHERE(drs.id_dosar = id_dosar) ")
        sSQL.Append("AND (previoushearing = drs.id_sedinta) ")
        sSQL.Append("AND motiv is not null ")
        sSQL.Append("ORDER BY id_dosar_repartizare_sedinta_istoric DESC) as motiv ")
        sSQL.Append("FROM v_Dosar_Repartizare_Sedinta As drs ")
        sSQL.Append("WHERE id_departament = @id_departament ")
        ' All three sort keys are substrings, so they compare as text; within a number, successful
        ' rows come first.
        sSQL.Append("ORDER BY yearcrt, numcrt, monthcrt, drs.succes DESC")

        gvRepartizareDosare.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sSQL.ToString, New SqlParameter("@id_departament", Session("id_departament")))
        gvRepartizareDosare.DataBind()
    End Sub
    ''' <summary>
    ''' Same query as GridDatabind but bound to gvPrint; an edit to one query must be copied to the
    ''' other for the printout to match the screen.
    ''' </summary>
    Private Sub PrintGridDatabind()
        Dim sSQL As New System.Text.StringBuilder
        sSQL.Append("SELECT drs.numar_national, drs.nume_complet as complet, drs.data_sedinta as sedinta_data, ")
        sSQL.Append("drs.mesaj, drs.succes, drs.id_dosar, drs.tipstadiuprocesual, drs.tipobiectdosar ")
        sSQL.Append(", SUBSTRING(drs.numar_national,1, charindex('/',drs.numar_national)-1) numcrt, SUBSTRING(drs.numar_national, charindex('/', drs.numar_national) + 1, charindex('/', drs.numar_national, charindex('/', drs.numar_national))+1  - charindex('/', drs.numar_national)) monthcrt, SUBSTRING(drs.numar_national, charindex('/', drs.numar_national, charindex('/', drs.numar_national,charindex('/', drs.numar_national))+1) + 1,len (drs.numar_national) - charindex('/', drs.numar_national, charindex('/', drs.numar_national,charindex('/', drs.numar_national)))) yearcrt ")
        sSQL.Append(",(SELECT TOP 1 motiv FROM v_Dosar_Repartizare_Sedinta_Istoric ")
        sSQL.Append("WHERE(drs.id_dosar = id_dosar) ")
        sSQL.Append("AND (previoushearing = drs.id_sedinta) ")
        sSQL.Append("AND motiv is not null ")
        sSQL.Append("ORDER BY id_dosar_repartizare_sedinta_istoric DESC) as motiv ")
        sSQL.Append("FROM v_Dosar_Repartizare_Sedinta As drs ")
        sSQL.Append("WHERE id_departament = @id_departament ")
        sSQL.Append("ORDER BY yearcrt, numcrt, monthcrt, drs.succes DESC")

        gvPrint.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sSQL.ToString, New SqlParameter("@id_departament", Session("id_departament")))
        gvPrint.DataBind()
    End Sub
    ''' <summary>
    ''' Fills the pending-distribution summary: the total, a master table per procedural stage, and
    ''' a detail table per stage and term type, all limited to rows with automat=1.
    ''' </summary>
    Private Sub ShowDistributionDetails()
        Dim ds As New DataSet
        Dim dsDetail As New DataSet
        Dim counter As Integer
        ' ExecuteScalar's result is converted implicitly to Integer; it drives whether the grouped
        ' queries run at all.
        counter = SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, "SELECT COUNT(*) as Counter FROM v_Dosar_Lista_Repartizare WHERE id_departament = @id_departament AND automat=1", New SqlParameter("@id_departament", Session("id_departament")))
        If counter > 0 Then
            ltrCounter.Text = String.Format("<b>{0}</b>", counter)
            ds = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, "SELECT COUNT(*) as Counter, id_tipstadiuprocesual, tipstadiuprocesual FROM v_Dosar_Lista_Repartizare WHERE id_departament = @id_departament AND automat=1 GROUP BY id_tipstadiuprocesual, tipstadiuprocesual ORDER BY id_tipstadiuprocesual ASC", New SqlParameter("@id_departament", Session("id_departament")))
            ' Table names matter: Merge adds the detail table beside this one, and the relation
            ' and the repeater look tables up by these names.
            ds.Tables(0).TableName = "TipStadiuMaster"
            dsDetail = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, "SELECT COUNT(*) as Counter, id_tipstadiuprocesual, tipstadiuprocesual, tiptermen FROM v_Dosar_Lista_Repartizare WHERE id_departament = @id_departament AND automat=1 GROUP BY id_tipstadiuprocesual, tipstadiuprocesual, tiptermen ORDER BY id_tipstadiuprocesual ASC", New SqlParameter("@id_departament", Session("id_departament")))
            dsDetail.Tables(0).TableName = "TipStadiuDetail"
            ' After the merge a relation named TipStadiuDetail links the tables on
            ' id_tipstadiuprocesual; rptTipStadiuMaster_ItemDataBound asks for child rows by that
            ' same name.
            ds.Merge(dsDetail)
            ' create relation
            ds.Relations.Add("TipStadiuDetail", ds.Tables("TipStadiuMaster").Columns("id_tipstadiuprocesual"), ds.Tables("TipStadiuDetail").Columns("id_tipstadiuprocesual"))
            rptTipStadiuMaster.DataSource = ds.Tables("TipStadiuMaster")
            rptTipStadiuMaster.DataBind()
        Else
            ' With nothing pending, the repeater is bound to Nothing so no stale groups from an
            ' earlier bind remain.
            ltrCounter.Text = "0"
            rptTipStadiuMaster.DataSource = Nothing
            rptTipStadiuMaster.DataBind()
        End If
    End Sub
    ''' <summary>
    ''' Stored in btnPostPone.CommandArgument and read back as the day count passed to
    ''' PostponeDistribution.
    ''' </summary>
    Private Const POSTPONE_DAYS As Integer = 7
    ''' <summary>
    ''' Builds the overload prompt. The overshoot is (currentSedintaComplx +
    ''' problematicDossierComplx) - maxCompletComplx, e.g. 8 + 3.5 - 10 = 1.5. "URGENT" is added in
    ''' red when GetPostponeDetails reports an urgent dossier.
    ''' </summary>
    Private Sub CreatePostPoneMessage(ByVal problematicDossierID As Long, ByVal suggestedSedintaID As Long, ByVal currentSedintaComplx As Integer, ByVal maxCompletComplx As Integer, ByVal problematicDossierComplx As Single)
        Dim oDist As DistributionController
        Dim fullname As String = String.Empty
        Dim numardosar As String = String.Empty
        Dim currentSedintaDate As String
        Dim postponedSedintaDate As String = String.Empty
        currentSedintaDate = String.Empty
        Dim isDosarUrgent As Boolean
        isDosarUrgent = False
        oDist = New DistributionController
        oDist.GetPostponeDetails(problematicDossierID, suggestedSedintaID, fullname, numardosar, postponedSedintaDate, currentSedintaDate, isDosarUrgent)
        ltrPrompt.Text = String.Format("Complexitatea maximă va fi depăşită cu {0}. <font color='red'>{1}</font><br />Doriţi să continuaţi?", (currentSedintaComplx + problematicDossierComplx) - maxCompletComplx, IIf(isDosarUrgent, "URGENT", String.Empty))
    End Sub
    ''' <summary>
    ''' Runs one automatic distribution pass. It returns True when no overload decision is pending;
    ''' the callers ignore the result.
    ''' </summary>
    Private Function Distribute(ByVal init As Boolean) As Boolean
        Dim _failedDossiers As Integer
        Dim oDist As New DistributionController
        Dim noOfCompletsPerSedinta As Int32?
        Dim maxCompletComplx As Int32?
        Dim currentSedintaID As Int64?
        Dim problematicDossierComplx As Single?
        Dim suggestedSedintaID As Int64?
        Dim returnValue As Int32
        ' The nullable locals go in empty; the branches below test currentSedintaID and
        ' _failedDossiers after the call.
        returnValue = oDist.AutomaticDistribution(Session("id_departament"), Session("id_user"), init, _failedDossiers, currentSedintaID, suggestedSedintaID, noOfCompletsPerSedinta, maxCompletComplx, problematicDossierComplx)
        ' A return value of 1 is treated as failure; any other value falls through to the overload
        ' and count checks.
        If returnValue = 1 Then
            mpMessage.ErrorMessage = "Eroare la repartizarea dosarelor.<br />" & Err.Description
        ElseIf currentSedintaID Is Nothing = False Then
            ' A non-null currentSedintaID means a pending overload. Its value goes into both
            ' buttons' CommandName, and the click handlers pass it as the first argument of the
            ' follow-up call.
            btnOverload.CommandName = currentSedintaID.ToString
            btnOverload.CommandArgument = suggestedSedintaID.ToString
            btnPostPone.CommandName = currentSedintaID.ToString
            btnPostPone.CommandArgument = POSTPONE_DAYS
            CreatePostPoneMessage(currentSedintaID, suggestedSedintaID, noOfCompletsPerSedinta, maxCompletComplx, problematicDossierComplx)
            phOverloadPanels.Visible = True
            trButtons.Visible = False
        ElseIf _failedDossiers > 0 Then
            ' _failedDossiers is shown to the user as the number distributed, with singular and
            ' plural wording.
            If _failedDossiers = 1 Then
                mpMessage.SuccesfulMessage = "Repartizarea a fost efectuată. S-a repartizat un dosar.<br/> Consultaţi lista din partea de jos a paginii pentru verificarea repartizării dosarelor.<br/>Pentru consultarea dosarelor repartizate fara prim termen accesati acest <a href='repartizare_dosar_complet.aspx'>link</a>."
            Else
                mpMessage.SuccesfulMessage = "Repartizarea a fost efectuată. S-au repartizat " & _failedDossiers & " dosare.<br/> Consultaţi lista din partea de jos a paginii pentru verificarea repartizării dosarelor.<br/>Pentru consultarea dosarelor repartizate fara prim termen accesati acest <a href='repartizare_dosar_complet.aspx'>link</a>."
            End If
        Else
            ' Reached when there was no error, no pending overload and a zero count.
            mpMessage.ErrorMessage = "Nici un dosar nu a fost repartizat.<br/> Consultaţi lista din partea de jos a paginii pentru detalii."
        End If
        ' Checked after the messages are set, so an overload run shows no success or error text.
        Return currentSedintaID Is Nothing
    End Function
    ''' <summary>
    ''' Forces the placement through DistributeDossier, ignoring its return value, then calls
    ''' Distribute(False), which may raise the next overload prompt.
    ''' </summary>
    Protected Sub OverLoadDistribution(ByVal dosarID As Long, ByVal sedintaID As Long)
        Dim oDist As New DistributionController
        Dim returnValue As Int32
        returnValue = oDist.DistributeDossier(dosarID, sedintaID, Convert.ToInt32(Session("id_departament")), Session("id_user"))
        Distribute(False)
    End Sub
    ''' <summary>
    ''' Postpones via PostponeDistribution, ignoring its return value, then resumes with
    ''' Distribute(False) the same way as OverLoadDistribution.
    ''' </summary>
    Protected Sub PostPoneDistribution(ByVal dosarID As Long, ByVal numberOfDayes As Int32)
        Dim oDist As New DistributionController
        Dim returnValue As Int32
        returnValue = oDist.PostponeDistribution(dosarID, numberOfDayes)
        Distribute(False)
    End Sub
    ''' <summary>
    ''' Set by the print and back handlers; as an ordinary field it starts False on every request.
    ''' </summary>
    Protected _PrintMode As Boolean = False

#End Region

#Region "Events"
    ''' <summary>
    ''' Errors from permission checking or binding are shown in mpMessage instead of failing the
    ''' page.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Runs on every request, postbacks included, so btnRepartizare's enabled state always
            ' reflects the current check.
            CheckPermission()
            ' Only the first load binds data; postbacks rely on view state unless a handler
            ' rebinds.
            If IsPostBack = False Then
                phOverloadPanels.Visible = False
                ShowDistributionDetails()
                GridDatabind()
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub
    Private Sub CheckPermission()
        Dim htPermission As Hashtable

        htPermission = PermissionController.CheckPermission("repartizare_dosare.aspx", "A", Session("id_user"), Convert.ToInt32(Session("id_departament")))
        ' A missing UserIsAuthorised key yields Nothing, which Convert.ToBoolean turns into False,
        ' leaving the button disabled.
        btnRepartizare.Enabled = Convert.ToBoolean(htPermission("UserIsAuthorised"))
    End Sub
    Protected Sub rptTipStadiuMaster_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs)
        ' Header, footer and separator items have no DataItem, so only data rows bind a child
        ' repeater.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' Create the filtered view of the child records
            Dim dv As DataRowView = CType(e.Item.DataItem, DataRowView)
            Dim rptChild As Repeater = CType(e.Item.FindControl("rptTipStadiuDetail"), Repeater)
            If Not rptChild Is Nothing Then
                rptChild.DataSource = dv.CreateChildView("TipStadiuDetail")
                rptChild.DataBind()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only rebinds the data source; paging behaviour is left to the grid control.
    ''' </summary>
    Protected Sub gvRepartizareDosare_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try

    End Sub
    Protected Sub gvRepartizareDosare_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' The panel is hidden before acting so that Distribute can show it again if the resumed run
    ''' finds another overload.
    ''' </summary>
    Protected Sub btnOverload_Click(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        trButtons.Visible = True
        phOverloadPanels.Visible = False
        Try
            OverLoadDistribution(Convert.ToInt64(e.CommandName), Convert.ToInt64(e.CommandArgument))
            ShowDistributionDetails()
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub
    Protected Sub btnPostPone_Click(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        trButtons.Visible = True
        phOverloadPanels.Visible = False
        Try
            ' CommandArgument holds POSTPONE_DAYS as text ("7"), read through Int64 and narrowed
            ' to Int32.
            PostPoneDistribution(Convert.ToInt64(e.CommandName), CInt(Convert.ToInt64(e.CommandArgument)))
            ShowDistributionDetails()
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Order matters: distribute first, then refresh the summary and the grid so they show the new
    ''' state.
    ''' </summary>
    Protected Sub btnRepartizare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRepartizare.Click
        Try
            Distribute(True)
            ShowDistributionDetails()
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Print mode hides the menu and normal panel and fills gvPrint, which is bound only here.
    ''' </summary>
    Protected Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            _PrintMode = True
            uxMainMenu.Visible = False
            pnlNormal.Visible = False
            pnlPrint.Visible = True
            PrintGridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Restores the normal layout without rebinding; the normal grid keeps its view state contents.
    ''' </summary>
    Protected Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        _PrintMode = False
        uxMainMenu.Visible = True
        pnlNormal.Visible = True
        pnlPrint.Visible = False
    End Sub

#End Region

End Class
