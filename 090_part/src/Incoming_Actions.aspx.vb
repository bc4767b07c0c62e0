' Lists and edits the penal actions linked to one execution record, in one of two views picked by
' a mode read from session. In EDIT mode it shows and stores the Dest_ side of outgoing actions;
' in any other mode it shows the Source_ side of incoming ones. On first load OnLoad copies the
' execution and action IDs from the query string into ViewState-backed properties, fills the
' drop-downs, binds the grid and loads the chosen action into the form, and later postbacks rely
' on those stored values. The buttons validate the form, copy it into an ExecutionAction and call
' Create, Modify, Delete or AcceptIncoming, each only after the rights check and a matching
' actiune value. Other handlers send the loaded action to another court or a warrant action to a
' penitentiary.
Option Explicit On
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ECRIS.Court.BusinessLogic
Imports System.Data
Imports ECRIS.Court.Controls
Imports ECRIS.Court.Entities
Imports Microsoft.ApplicationBlocks.Data
Imports System.Configuration.ConfigurationManager

Partial Class Executions_Actions
    Inherits PageBase

    ''' <summary>
    ''' Helper for list filling and validation. It is built anew in OnLoad on every request because
    ''' plain fields don't survive a postback, and SetDefaults needs it to exist first.
    ''' </summary>
    Private utils As ExecutionsUtils
    Private selectCommand As String

#Region " Override methods "
    ''' <summary>
    ''' Page_Load is handled on the Load event, which MyBase.OnLoad raises, so the button visibility
    ''' there is set before utils exists. If the base load throws, the user is sent through
    ''' IndexRedirect.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Try
            MyBase.OnLoad(e)
        Catch ex As Exception
            Me.IndexRedirect()
        End Try

        utils = New ExecutionsUtils(Me)

        ' Has to come after utils is created, since it reads the mandatory CSS class from it.
        SetDefaults()
        TransferStatusControl1.NotificationType = NotificationTypes.ActionRequest
        TransferStatusControl1._ButtonText = "Trimite actiune la alta instanta"
        ' The query string is read only on the first request. Later requests use the IDs and mode
        ' kept in ViewState.
        If Not IsPostBack Then
            GetParams()

            ' PartyWithPenitenciaryAddress later reads the execution details from this label
            ' through its _ExecutionInfo.
            ExecutionInfoLabel1._ExecutionRecordID = _ExecutionID

            ' Lists are filled before the action is loaded, so that setting SelectedValue in
            ' LoadValuesFromDBToGui finds the stored items.
            Me.FillDropDowns()

            Me.InitGrid()
            If _ActionIDIsValid Then
                LoadValuesFromDBToGui(_ActionID)
            End If

            ' The background colour of the institution block tells the two modes apart.
            If _IsInEdit Then
                Institution_Data_Region.Style.Add("background-color", "#dadde9")
            Else
                Institution_Data_Region.Style.Add("background-color", "#dae7df")
            End If
        End If

        ' The title is set on every request from the mode kept in ViewState, not only on the first
        ' load.
        If _IsInEdit Then
            SetPageTitle(Resources.GlobalResources.Outgoing_Execution_Actions)
            SetBrowserTitle(Resources.GlobalResources.Outgoing_Execution_Actions)
        Else
            SetPageTitle(Resources.GlobalResources.Incoming_Execution_Actions)
            SetBrowserTitle(Resources.GlobalResources.Incoming_Execution_Actions)
        End If
    End Sub
#End Region

#Region "Private methods"
    ''' <summary>
    ''' With no session value the mode becomes "NOEDIT". Only the exact string "EDIT" turns on the
    ''' outgoing view through _IsInEdit.
    ''' </summary>
    Private Sub GetParams()
        If (String.IsNullOrEmpty(Session("ExecutionsActionPageMode"))) Then
            _Mode = "NOEDIT"
        Else
            _Mode = Session("ExecutionsActionPageMode")
        End If


        If Not String.IsNullOrEmpty(Request.QueryString("id_action")) Then
            ' The query-string text is converted implicitly to the Long property, so a non-numeric
            ' id_action makes the conversion throw.
            _ActionID = Request.QueryString("id_action")
        End If

        If Not String.IsNullOrEmpty(Request.QueryString("id_execution")) Then
            _ExecutionID = Request.QueryString("id_execution")
        End If
    End Sub

    Private Function ValidateGui() As Boolean
        ' Validates every field, including the destination or source institution data.
        Return ValidateGui(True)
    End Function

    ''' <summary>
    ''' Passing False skips the institution, dossier, number, date and execution-number checks and
    ''' keeps only the two selection lists. Accept uses this. No check short-circuits, so every
    ''' failing field gets its own message.
    ''' </summary>
    Private Function ValidateGui(ByVal ValidateInstitutionData As Boolean) As Boolean
        Dim bSuccess As Boolean = True
        If ValidateInstitutionData Then
            utils.ValidateGuiMandatorySelectionList(bSuccess, uxInstitutionDDL, uxInstitutionLBL, "Trebuie să specificaţi numele instituţiei destinaţie.")
            ' The dossier number must split on "/" into exactly three parts: "12/3/45" passes,
            ' while "12/45" (two parts) and "1/2/3/4" (four parts) fail. Empty parts aren't
            ' checked, so "//" passes.
            If String.IsNullOrEmpty(uxDosarIDTXT.Text) OrElse uxDosarIDTXT.Text.Split(CType("/", Char)).Length <> 3 Then
                utils.AddGuiValidationError(bSuccess, uxDosarIDLBL, GetLocalResourceObject("DossierNumber_validation_error"))
            End If
            If String.IsNullOrEmpty(uxNumarTXT.Text) Then
                utils.AddGuiValidationError(bSuccess, uxNumarLBL, GetLocalResourceObject("SolutionNumber_validation_error"))
            End If
            If Not IsDate(uxSolutionDateTXT.sDate) Then
                utils.AddGuiValidationError(bSuccess, uxSolutionDateLBL, GetLocalResourceObject("SolutionDate_validation_error"))
            End If
            Dim iExecutionNoTMP As Integer
            ' The execution number must parse as Int32: "007" passes, while "12a" and any value
            ' above 2147483647 fail.
            If String.IsNullOrEmpty(uxExecutionNoTXT.Text) OrElse Int32.TryParse(uxExecutionNoTXT.Text, iExecutionNoTMP) = False Then
                utils.AddGuiValidationError(bSuccess, uxExecutionNoLBL, GetLocalResourceObject("ExecutionNumber_validation_error"))
            End If
        End If
        ' These two lists are always required, whatever the argument.
        utils.ValidateGuiMandatorySelectionList(bSuccess, uxSolutionInstitutionDDL, uxSolutionInstitutionLBL, GetLocalResourceObject("Institution_validation_error"))
        utils.ValidateGuiMandatorySelectionList(bSuccess, uxActionTypeDDL, uxActionTypeLBL, GetLocalResourceObject("ActionType_validation_error"))

        Return bSuccess
    End Function

    ''' <summary>
    ''' Gives each mandatory label its CSS class. It runs on every request and again after a
    ''' successful save, delete or reject.
    ''' </summary>
    Private Sub SetDefaults()
        uxSolutionInstitutionLBL.CssClass = utils.MANDATORY_FIELD_CSSCLASS
        uxActionTypeLBL.CssClass = utils.MANDATORY_FIELD_CSSCLASS
        uxInstitutionLBL.CssClass = utils.MANDATORY_FIELD_CSSCLASS
        uxNumarLBL.CssClass = utils.MANDATORY_FIELD_CSSCLASS
        uxSolutionDateLBL.CssClass = utils.MANDATORY_FIELD_CSSCLASS
        uxDosarIDLBL.CssClass = utils.MANDATORY_FIELD_CSSCLASS
        uxExecutionNoLBL.CssClass = utils.MANDATORY_FIELD_CSSCLASS
    End Sub
#End Region

#Region "Grid methods"
    ''' <summary>
    ''' Builds the grid query from the mode. Outgoing rows (s_IsIncoming=0) take their Dest_ columns
    ''' and incoming rows take their Source_ columns, and both are aliased to the same names so one
    ''' grid layout fits both views. Style 103 formats the solution date as dd/mm/yyyy. Only the
    ''' incoming query is ordered, by s_DateReceived newest first.
    ''' </summary>
    Protected Sub InitGrid()
        Dim selectCommand As String = ""

        If _IsInEdit Then
            selectCommand = String.Format("SELECT id, ExecutionID, N_ActionTypeName,  Dest_Institution_Name as Institution_Name, Dest_SolutionsNumber as SolutionsNumber, convert(varchar,Dest_SolutionsDate,103) as SolutionsDate, Dest_DossierNumber as DossierNumber FROM v_Executions_Penal_Actions where ExecutionID={0}", _ExecutionID)
            selectCommand = selectCommand & " AND s_IsIncoming=0"
        Else
            selectCommand = String.Format("SELECT id, ExecutionID, N_ActionTypeName,  Source_Institution_Name as Institution_Name, Source_SolutionsNumber as SolutionsNumber, convert(varchar,Source_SolutionsDate,103) as SolutionsDate, Source_DossierNumber  as DossierNumber FROM v_Executions_Penal_Actions where ExecutionID={0}", _ExecutionID)
            selectCommand = selectCommand & " AND s_IsIncoming=1 ORDER BY s_DateReceived DESC"

        End If
        ' The full result set is fetched and bound on every call. Paging and sorting both run
        ' through here again.
        Dim resultedDataSet As DataSet = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, selectCommand)

        CourtsGridView1.DataSource = resultedDataSet

        CourtsGridView1.DataBind()
    End Sub


    ''' <summary>
    ''' Rebinds from the database. Any exception is shown as a page message instead of being raised.
    ''' </summary>
    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
        Try
            Me.InitGrid()
        Catch ex As Exception
            WriteErrorMessage(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sorting also rebinds from the database, using the fixed order of the query.
    ''' </summary>
    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles CourtsGridView1.Sorting
        Try
            Me.InitGrid()
        Catch ex As Exception
            WriteErrorMessage(ex.Message)
        End Try
    End Sub

    Protected Sub CourtsGridView1_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles CourtsGridView1.RowCommand
        'Code should load the info from the selected row into the Gui Controls
        If TypeOf e.CommandSource Is System.Web.UI.WebControls.LinkButton Then
            Dim lb As System.Web.UI.WebControls.LinkButton
            lb = e.CommandSource

            ' The action id comes from a hidden field in the same container as the clicked link.
            ' If that field is missing, the command is ignored.
            Dim IDHF As HiddenField = lb.Parent.FindControl("uxGridCurrentObjectValue")
            If IDHF Is Nothing Then
                Exit Sub
            End If

            Dim CurrentID As Long = Utilities.GetValueAsLong(IDHF.Value)

            ' Only a positive id replaces the current action. Zero or negative values leave the
            ' form as it is.
            If CurrentID > 0 Then
                _ActionID = CurrentID
                ' Clears any transfer feedback left over from the previously shown action before
                ' the new one is loaded.
                TransferStatusControl1.ResetGuiTransferFeedback()
                LoadValuesFromDBToGui(_ActionID)
            End If
        End If

    End Sub

#End Region


#Region "Entyties methods"

    ''' <summary>
    ''' The institution fields go into the side of the action that the form shows: the Source_
    ''' fields of an incoming action, the Dest_ fields otherwise.
    ''' </summary>
    Private Sub GetValuesFromGUI(ByVal action As ExecutionAction)
        action.N_ActionTypeID = uxActionTypeDDL.SelectedValue
        ' The side is chosen from the flag already on the object, not from the page mode. Modify
        ' loads the stored action first so the flag and the other side are kept.
        If action.s_IsIncoming Then
            action.Source_Institution_ID = uxInstitutionDDL.SelectedValue
            action.Source_SolutionsNumber = uxNumarTXT.Text
            action.Source_SolutionsDate = uxSolutionDateTXT.ValueN
            action.Source_DossierNumber = uxDosarIDTXT.Text
            action.Source_ExecutionNumber = uxExecutionNoTXT.Text
        Else
            action.Dest_Institution_ID = uxInstitutionDDL.SelectedValue
            action.Dest_SolutionsNumber = uxNumarTXT.Text
            action.Dest_SolutionsDate = uxSolutionDateTXT.ValueN
            action.Dest_DossierNumber = uxDosarIDTXT.Text
            action.Dest_ExecutionNumber = uxExecutionNoTXT.Text
        End If

        ' Periods are read from separate year, month and day boxes, and the fine from an amount
        ' box and a currency list.
        action.SuspensionPeriod.GetValuesFromControls(uxTermenAniTXT, uxTermenLuniTXT, uxTermenZileTXT)

        action.ActionDate = uxActionDateTXT.ValueN


        action.ActionEndDate = uxEndActionDateTXT.ValueN

        action.Imprisonment_Period.GetValuesFromControls(uxImprisonmentAniTXT, uxImprisonmentLuniTXT, uxImprisonmentZileTXT)

        action.PenalFine.GetValuesFromControls(uxPenalFineTXT, uxCurrencyDDL)

        action.WarrantNumber = uxWarantNumberTXT.Text

        action.PreviousSolution = uxPreviousSolutionTXT.Text

        action.DeductionPeriod = uxDeductionStartTXT.Text

        action.Observations = uxObservationsTXT.Text

        action.SolutionInstitution_ID = uxSolutionInstitutionDDL.SelectedValue
    End Sub

    ''' <summary>
    ''' Populate the dropDownLists
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillDropDowns()
        utils.FillActionTypesDropDownList(uxActionTypeDDL)

        ' The destination or source institution list comes from the courts and penitentiaries
        ' helper, while the solution institution list holds all institutions.
        utils.FillCourtsPenitentiariesDropDownList(uxInstitutionDDL)
        utils.FillDropDownList(uxSolutionInstitutionDDL, utils.GetListOfInstitutions)

        utils.FillCurrenciesDropDownList(uxCurrencyDDL)
    End Sub

    ''' <summary>
    ''' Callers pass the Long _ActionID, which becomes a string here and is converted back to Long
    ''' for Load. On success the form is filled and True is returned. On failure an error message is
    ''' written, the controls are left unchanged and False is returned.
    ''' </summary>
    Private Function LoadValuesFromDBToGui(ByVal actionid As String) As Boolean
        Dim objAction As ExecutionAction = New ExecutionAction
        Dim Result As Boolean = False
        If objAction.Load(CType(actionid, Long)) Then
            ' The side mirrors InitGrid: Dest_ fields in EDIT mode, Source_ fields otherwise.
            If _IsInEdit Then
                uxInstitutionDDL.SelectedValue = objAction.Dest_Institution_ID
                uxNumarTXT.Text = objAction.Dest_SolutionsNumber
                uxSolutionDateTXT.ValueN = objAction.Dest_SolutionsDate
                uxDosarIDTXT.Text = objAction.Dest_DossierNumber
                uxExecutionNoTXT.Text = objAction.Dest_ExecutionNumber

                Dim ActionStatusId As NotificationStatus = NotificationStatus.NotProccessed
                If objAction.s_NotificationStatus IsNot Nothing Then
                    ActionStatusId = objAction.s_NotificationStatus.Value
                End If

                ' Only outgoing actions start status tracking on the transfer control.
                TransferStatusControl1.StartTrackingOfNotificationStatus(objAction.id)

            Else
                uxInstitutionDDL.SelectedValue = objAction.Source_Institution_ID
                uxNumarTXT.Text = objAction.Source_SolutionsNumber
                uxSolutionDateTXT.ValueN = objAction.Source_SolutionsDate
                uxDosarIDTXT.Text = objAction.Source_DossierNumber
                uxExecutionNoTXT.Text = objAction.Source_ExecutionNumber
            End If

            uxActionTypeDDL.SelectedValue = objAction.N_ActionTypeID
            objAction.SuspensionPeriod.SetValuesToControls(uxTermenAniTXT, uxTermenLuniTXT, uxTermenZileTXT)
            uxActionDateTXT.ValueN = objAction.ActionDate
            uxEndActionDateTXT.ValueN = objAction.ActionEndDate

            uxSolutionInstitutionDDL.SelectedValue = objAction.SolutionInstitution_ID

            objAction.Imprisonment_Period.SetValuesToControls(uxImprisonmentAniTXT, uxImprisonmentLuniTXT, uxImprisonmentZileTXT)

            objAction.PenalFine.SetValuesToControls(uxPenalFineTXT, uxCurrencyDDL)


            uxWarantNumberTXT.Text = objAction.WarrantNumber
            uxPreviousSolutionTXT.Text = objAction.PreviousSolution
            uxDeductionStartTXT.Text = objAction.DeductionPeriod
            uxObservationsTXT.Text = objAction.Observations

            ' Whether the action still waits for acceptance is kept in ViewState for the Accept
            ' and Reject handlers.
            If objAction.s_PendingAccept = True Then
                _PendingAccept = True
            Else
                _PendingAccept = False
            End If

            ' The action type is kept so _WarrantActionAllowed can check it on later postbacks
            ' without reloading the action.
            ViewState("_N_ActionTypeID") = objAction.N_ActionTypeID
            Result = True
        Else
            WriteErrorMessage(Resources.GlobalResources.Error_while_loading_Action_object)
            Result = False
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Empties the form and selects the first entry of each reset list. The grid and the stored IDs
    ''' are left alone.
    ''' </summary>
    Private Sub ResetPageControls()
        uxActionTypeDDL.SelectedIndex = 0
        uxInstitutionDDL.SelectedIndex = 0
        uxNumarTXT.Text = ""
        uxSolutionDateTXT.Clear()
        uxDosarIDTXT.Text = ""
        uxExecutionNoTXT.Text = ""
        uxTermenAniTXT.Text = ""
        uxTermenLuniTXT.Text = ""
        uxTermenZileTXT.Text = ""

        uxActionDateTXT.Clear()
        uxEndActionDateTXT.Clear()

        uxImprisonmentAniTXT.Text = ""
        uxImprisonmentLuniTXT.Text = ""
        uxImprisonmentZileTXT.Text = ""
        uxPenalFineTXT.Text = ""

        uxCurrencyDDL.SelectedIndex = 0

        uxWarantNumberTXT.Text = ""
        uxPreviousSolutionTXT.Text = ""
        uxDeductionStartTXT.Text = ""
        uxObservationsTXT.Text = ""
    End Sub
#End Region

#Region "Button methods"
    Protected Sub uxSaveBTN_Click(ByVal sender As Object, ByVal e As EventArgs) Handles uxSaveBTN.Click
        'Code should validate GUI and save the current action in the db

        'check for rights
        If security_user_is_authorised = False Then
            Exit Sub
        End If

        If actiune <> "adauga" Then
            Exit Sub
        End If

        If Me.ValidateGui() Then

            Dim objAction As ExecutionAction = New ExecutionAction()
            GetValuesFromGUI(objAction)
            ' The execution id is set after the form values are copied, linking the new action to
            ' the current execution.
            objAction.Execution_ID = _ExecutionID

            ' A Create result of 0 counts as success. The form is then cleared, _ActionID is reset
            ' to 0 so later buttons don't target the previous action, and the grid is rebound to
            ' show the new row.
            If (objAction.Create() = 0) Then
                WriteInfoMessage(Resources.GlobalResources.Record_inserted_successfully)
                SetDefaults()
                _ActionID = 0
                ResetPageControls()
                InitGrid()
            Else
                WriteErrorMessage(Resources.GlobalResources.Records_not_inserted)
            End If
        Else
            WriteErrorMessage(Resources.GlobalResources.Please_fill_the_mandatory_fields)
        End If
    End Sub

    Protected Sub uxDeleteBTN_Click(ByVal sender As Object, ByVal e As EventArgs) Handles uxDeleteBTN.Click
        'check for rights
        If security_user_is_authorised = False Then
            Exit Sub
        End If

        If actiune <> "sterge" Then
            Exit Sub
        End If

        Dim objAction As ExecutionAction = New ExecutionAction()
        ' A Delete result of 0 counts as success, and the page is then reset just as after a save.
        If (objAction.Delete(_ActionID, _ExecutionID) = 0) Then
            SetDefaults()
            WriteInfoMessage(Resources.GlobalResources.Record_Deleted_successfully)
            _ActionID = 0
            ResetPageControls()
            InitGrid()
        Else
            WriteErrorMessage(Resources.GlobalResources.Record_not_Deleted_successfully)
        End If
    End Sub

    Protected Sub uxModifyBTN_Click(ByVal sender As Object, ByVal e As EventArgs) Handles uxModifyBTN.Click
        'check for rights
        If security_user_is_authorised = False Then
            Exit Sub
        End If

        If actiune <> "modifica" Then
            Exit Sub
        End If

        If Me.ValidateGui Then
            Dim objAction As ExecutionAction = New ExecutionAction()
            ' The stored action says which side the form shows and keeps the other side.
            objAction.Load(_ActionID)
            GetValuesFromGUI(objAction)
            objAction.Execution_ID = _ExecutionID
            ' The id held in ViewState is set after the form values are copied, so Modify updates
            ' the action currently shown.
            objAction.id = _ActionID
            ' The form and grid are not refreshed here, so the list shows the change on its next
            ' bind.
            If (objAction.Modify() = 0) Then
                WriteInfoMessage(Resources.GlobalResources.Records_Updated_successfully)
            Else
                WriteErrorMessage(Resources.GlobalResources.Records_not_updated_successfully)
            End If
        Else
            WriteErrorMessage(Resources.GlobalResources.Please_fill_the_mandatory_fields)
        End If

    End Sub

    Protected Sub uxReturnBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxReturnBtn.Click
        Dim sql_temp As New CSQL(Me)
        Dim isNcpp As Boolean = False
        ' Reads the IsNCPP flag of the execution to choose which details page to return to.
        sql_temp.Open("select IsNCPP from v_Executions_Penal_FlatData (nolock) where id_execution = " & _ExecutionID)
        If Not (sql_temp.EOF) Then
            isNcpp = IIf(sql_temp.Da("IsNCPP") = 0, False, True)
        End If
        ' A nonzero flag adds "_ncpp" to the page name. For example, IsNCPP=1 and execution 42
        ' give "~/Executions_Details_ncpp.aspx?id_execution=42". With no row, the plain details
        ' page is used.
        Response.Redirect("~/Executions_Details" + IIf(isNcpp, "_ncpp", "") + ".aspx?id_execution=" + _ExecutionID.ToString)
    End Sub

    ''' <summary>
    ''' Starts a blank entry. Only the action id and the form are cleared; the grid and transfer
    ''' feedback stay as they are.
    ''' </summary>
    Protected Sub uxNewBTN_Click(ByVal sender As Object, ByVal e As EventArgs) Handles uxNewBTN.Click
        _ActionID = 0
        ResetPageControls()
    End Sub


#End Region

#Region "Transfer actions Button methods"

    ''' <summary>
    ''' Raised by the transfer control's own button. It sends the currently loaded action.
    ''' </summary>
    Protected Sub TransferStatusControl1_TranferButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TransferStatusControl1.TranferButton_Click
        SendActionNotification()
    End Sub
    Protected Sub uxRejectBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles uxRejectBtn.Click
        'check for rights
        If security_user_is_authorised = False Then
            Exit Sub
        End If

        If actiune <> "sterge" Then
            Exit Sub
        End If

        Dim objAction As ExecutionAction = New ExecutionAction()
        If (objAction.Delete(_ActionID, _ExecutionID) = 0) Then
            ' After discarding, the pending flag and the action id are cleared so no later click
            ' acts on the removed record.
            _PendingAccept = False
            _ActionID = 0
            SetDefaults()
            ResetPageControls()
            InitGrid()
            WriteInfoMessage(Resources.GlobalResources.Record_discarded)

        Else
            WriteErrorMessage(Resources.GlobalResources.Record_not_discarded_Error_occured)
        End If
    End Sub
    Protected Sub uxAcceptBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles uxAcceptBtn.Click
        'check for rights
        If security_user_is_authorised = False Then
            Exit Sub
        End If

        If actiune <> "modifica" Then
            Exit Sub
        End If

        ' Only the two selection lists are validated. The form values are not copied into the
        ' action, so AcceptIncoming works on the record as it was loaded.
        If Me.ValidateGui(False) Then
            Dim objAction As New ExecutionAction()
            objAction.Load(_ActionID)
            If objAction.AcceptIncoming Then
                WriteInfoMessage(Resources.GlobalResources.Record_accepted)
                _PendingAccept = False
            Else
                WriteErrorMessage(Resources.GlobalResources.Record_not_accepted_Error_occured)
            End If
        Else
            WriteErrorMessage(Resources.GlobalResources.Please_fill_the_mandatory_fields)
        End If

    End Sub


    Protected Sub btnSendAction_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSendAction.Click
        SendWarrantAction()
    End Sub



#End Region

#Region "Properties"

    Protected Property _PendingAccept() As Boolean
        Get
            ' Defaults to False when ViewState holds no value.
            Return (IIf(IsNothing(ViewState("_PendingAccept")), False, CBool(ViewState("_PendingAccept"))))
        End Get

        Set(ByVal Value As Boolean)
            ViewState("_PendingAccept") = Value
        End Set
    End Property

    ''' <summary>
    ''' True only for an id above 0. After New, save, delete or reject the id is 0, so this reads
    ''' False.
    ''' </summary>
    Protected ReadOnly Property _ActionIDIsValid()
        Get
            Return (IIf(_ActionID > 0, True, False))
        End Get
    End Property


    Protected ReadOnly Property _ExecutionIDIsValid()
        Get
            Return (IIf(_ExecutionID > 0, True, False))
        End Get
    End Property

    ''' <summary>
    ''' Reads 0 when ViewState holds no value. Every handler here acts on the action this property
    ''' names.
    ''' </summary>
    Protected Property _ActionID() As Long
        Get
            Return (IIf(IsNothing(ViewState("_ActionID")), 0, CLng(ViewState("_ActionID"))))
        End Get
        Set(ByVal Value As Long)
            ViewState("_ActionID") = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads 0 when ViewState holds no value, which is the case when the query string had no
    ''' id_execution.
    ''' </summary>
    Protected Property _ExecutionID() As Long
        Get
            If IsNothing(ViewState("_ExecutionID")) Then
                Return 0
            End If
            Return ViewState("_ExecutionID")
        End Get
        Set(ByVal Value As Long)
            ViewState("_ExecutionID") = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads an empty string when unset. GetParams always sets it on first load.
    ''' </summary>
    Protected Property _Mode() As String
        Get
            If IsNothing(ViewState("_Mode")) Then
                Return (String.Empty)
            End If
            Return ViewState("_Mode")
        End Get
        Set(ByVal Value As String)
            ViewState("_Mode") = Value
        End Set
    End Property

    ''' <summary>
    ''' The comparison is exact, so any mode other than "EDIT" gives the incoming view.
    ''' </summary>
    Protected ReadOnly Property _IsInEdit()
        Get
            Return IIf(_Mode = "EDIT", True, False)
        End Get
    End Property

    ''' <summary>
    ''' All of these must hold: a positive action id, an action type accepted by
    ''' isWarrantActionPossible, a penitentiary address among the person's addresses, and an EVDET
    ''' transfer row for the execution. If no type was stored in ViewState, the empty value converts
    ''' to 0 and the check fails.
    ''' </summary>
    Protected ReadOnly Property _WarrantActionAllowed() As Boolean
        Get
            If _ActionIDIsValid = False OrElse Not isWarrantActionPossible(ViewState("_N_ActionTypeID")) Then
                Return False
            End If

            Return PartyWithPenitenciaryAddress()
        End Get
    End Property

#End Region

#Region " EVDET warrants "

    ''' <summary>
    ''' Verifica tipul de actiune daca se permite trimitere comunicarii catre EVDET
    ''' </summary>
    ''' <remarks></remarks>
    Private Function isWarrantActionPossible(ByVal actionTypeId As Integer) As Boolean
        ' Only type ids 2, 3 and 4 allow the warrant action; every other id returns False.
        Select Case actionTypeId
            Case 2, 3, 4
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Verifica daca in cadrul partilor exista o adresa de tip penitenciar
    ''' </summary>
    ''' <remarks></remarks>
    Private Function PartyWithPenitenciaryAddress() As Boolean
        Dim executionInfo As Execution = ExecutionInfoLabel1._ExecutionInfo
        Dim result As Boolean = False

        ' Without execution info or person details the result stays False, so the EVDET lookup
        ' below is never reached with a missing execution.
        If Not (IsNothing(executionInfo)) AndAlso executionInfo.PersonDetails IsNot Nothing Then
            Dim personId As Long = executionInfo.PersonDetails.Person_ID
            Dim ab As New ECRIS.Court.BusinessLogic.AddressController
            ' caut in adresele persoanei
            Dim listaAdrese As List(Of Address) = ab.GetAddressObjectsWithDetails(personId)

            If listaAdrese.Count <> 0 Then
                ' verific daca este penitenciara
                For Each adresa As Address In listaAdrese
                    If adresa.AdresaDetalii.Tip_adresa = PersonController.TypeOfAdress.Penitenciar Then
                        result = True
                        Exit For
                    End If
                Next
            End If
        End If

        ' A penitentiary address alone is not enough: the execution must also have at least one
        ' row in the first table of its EVDET transfer data.
        If (result) Then
            Dim executionDb As DataSet = ECRIS.Court.BusinessLogic.EvdetTransferController.GetExecutionPenalEvdetTransferById(executionInfo.Execution_ID)

            If (executionDb.Tables.Count = 0) OrElse (executionDb.Tables(0).Rows.Count = 0) Then
                result = False
            End If
        End If

        Return result
    End Function

#End Region

#Region "Transfers"

    ''' <summary>
    ''' If the action can't be loaded, nothing is sent and no message is shown. Tracking starts only
    ''' after the send call returns.
    ''' </summary>
    Private Sub SendActionNotification()
        Dim objAction As ExecutionAction = New ExecutionAction()
        If (objAction.Load(_ActionID)) Then
            objAction.SendActionToAnotherCourt()
            TransferStatusControl1.StartTrackingOfNotificationStatus(objAction.id)
        End If
    End Sub

    ''' <summary>
    ''' The stored procedure records the EVDET transfer date for the action. It runs only when Load
    ''' succeeds, once the send call has returned.
    ''' </summary>
    Private Sub SendWarrantAction()
        Dim objAction As New ExecutionAction()
        If (objAction.Load(_ActionID)) Then
            objAction.SendWarrantActionToPenitenciary()
            SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "Executions_Penal_Actions_UpdateEVDETTransferDate", New SqlClient.SqlParameter("@ActionID", _ActionID))
        End If
    End Sub

#End Region

#Region "Page methods"
    ''' <summary>
    ''' Runs during MyBase.OnLoad. Each of the three buttons is shown only if the rights check for
    ''' the current page passes with that button's own code.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'controleaza butoanele ce apar pe pagina web daca userul are drepturi pe pagina curenta
        uxModifyBTN.Visible = ControlVisibility(GetCurrentPageName, "M")
        uxDeleteBTN.Visible = ControlVisibility(GetCurrentPageName, "S")
        uxSaveBTN.Visible = ControlVisibility(GetCurrentPageName, "A")
    End Sub
#End Region

End Class
