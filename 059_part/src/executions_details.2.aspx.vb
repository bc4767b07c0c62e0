' Code-behind for a page that shows and edits the details of one execution record, loaded by the
' ID in id_execution. On every request OnLoad runs InitPage, which sets up the three transfer
' status controls, creates utils, sets the titles and checks the ID. Only on the first request
' does it run InitControls and InitData, which fill the lists and sections from one loaded
' Execution and attach client scripts. After that, on every request, it sets the display style of
' the conditional regions from the current selections so server-rendered visibility matches what
' those client scripts toggle.
Imports ECRIS.Court.BusinessLogic
Imports System.Web.UI.WebControls

Partial Public Class Executions_Details
    Inherits PageBase

#Region "Constants"
#End Region

#Region "Objects"
#End Region

#Region "Page Events"
    ''' <summary>
    ''' Order matters here: InitPage creates utils, which InitData and BindJudicialFrameworkGrid
    ''' use, so it must run before the first-request block.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            MyBase.OnLoad(e)
        Catch ex As Exception
            ' A failure in the base page load sends the user to the index page through
            ' IndexRedirect.
            IndexRedirect()
        End Try

        ' Runs on postbacks too, so the transfer controls' settings and utils are rebuilt on each
        ' request rather than kept in view state.
        InitPage()

        If Master.ScriptManager.IsInAsyncPostBack Then

        End If

        ' Lists and field values are filled only on the first request; on postbacks the controls
        ' keep their values through view state.
        If Not IsPostBack Then
            InitControls()
            InitData()
        End If

        ' The regions' style is touched only when the hidden field holds a positive number. For
        ' example, if it holds 5 and the way-of-execution list has 5 selected, both regions are
        ' shown; any other selection hides them.
        If Utilities.GetValueAsLong(id_Suspendarea_executarii_pedepsei_sub_supraveghere.Value) > 0 Then
            If uxConvictionMainPunish_WayOfExecutionList.SelectedValue = id_Suspendarea_executarii_pedepsei_sub_supraveghere.Value Then
                Supervision_Authority_Region.Style.Add("display", "block")
                Obligations_Region.Style.Add("display", "block")

            Else
                Supervision_Authority_Region.Style.Add("display", "none")
                Obligations_Region.Style.Add("display", "none")
            End If
        End If

        ' The action region is shown only when a safety measure with a value above 0 is selected.
        ' The string SelectedValue is compared with 0 through VB's implicit conversion.
        If Utilities.HasValue(uxConvictionSecondPunish_SafetyMeasures.SelectedValue, True) AndAlso uxConvictionSecondPunish_SafetyMeasures.SelectedValue > 0 Then
            uxConvictionSecondPunish_SafetyMeasuresAction.Style.Add("display", "block")

        Else
            uxConvictionSecondPunish_SafetyMeasuresAction.Style.Add("display", "none")
        End If

        ' Any text in the lower-fees box shows its region, matching the onkeyup and onblur script
        ' set in InitData.
        If Utilities.HasValue(uxConvictionFines_LowerFees.Text) Then
            LowerFees_Region.Style.Add("display", "block")
        Else
            LowerFees_Region.Style.Add("display", "none")
        End If


        uxQuickRefExecutionNumberValue.Style.Add("display", "block")

        ApplyTabVisibility()
    End Sub
    ''' <summary>
    ''' Exactly one of the two panels is visible. A missing ViewState "tab" or the value "G" selects
    ''' the general panel, and any other value selects the details panel.
    ''' </summary>
    Private Sub ApplyTabVisibility()
        If (Me.ViewState("tab") Is Nothing) OrElse (Me.ViewState("tab") = "G") Then
            divGeneral.Visible = True
            divDetalii.Visible = False
        Else
            divGeneral.Visible = False
            divDetalii.Visible = True
        End If
    End Sub
#End Region

#Region "Init Page"
    ''' <summary>
    ''' Makes two checkbox pairs act like radio buttons through ExclusiveCheckBoxes. Client IDs are
    ''' used because the rendered IDs differ from the server IDs. The start-date pair also calls
    ''' EnableDisableControl on DateOfCommunicationPlaceHolder, passing false for date of
    ''' communication and true for date of session.
    ''' </summary>
    Protected Sub InitControls()

        uxGeneralInfoStartDateTypeDateOfCommunication.Attributes.Add("OnClick", "javascript:ExclusiveCheckBoxes('" & uxGeneralInfoStartDateTypeDateOfCommunication.ClientID & "','" & uxGeneralInfoStartDateTypeDateOfSession.ClientID & "'); EnableDisableControl('DateOfCommunicationPlaceHolder',false);")
        uxGeneralInfoStartDateTypeDateOfSession.Attributes.Add("OnClick", "javascript:ExclusiveCheckBoxes('" & uxGeneralInfoStartDateTypeDateOfSession.ClientID & "','" & uxGeneralInfoStartDateTypeDateOfCommunication.ClientID & "'); EnableDisableControl('DateOfCommunicationPlaceHolder',true);")

        '------------------ Set property to exclusive checboexes
        uxConvictionFines_LowerFeesPayableByDefendant.Attributes.Add("OnClick", "javascript:ExclusiveCheckBoxes('" & uxConvictionFines_LowerFeesPayableByDefendant.ClientID & "','" & uxConvictionFines_LowerFeesPayableByTheState.ClientID & "');")
        uxConvictionFines_LowerFeesPayableByTheState.Attributes.Add("OnClick", "javascript:ExclusiveCheckBoxes('" & uxConvictionFines_LowerFeesPayableByTheState.ClientID & "','" & uxConvictionFines_LowerFeesPayableByDefendant.ClientID & "');")

    End Sub
    ''' <summary>
    ''' Gives each of the three transfer status controls its notification type, button text and
    ''' width before InitData starts their tracking.
    ''' </summary>
    Protected Sub InitPage()

        TransferStatusControl1.NotificationType = NotificationTypes.SupervisionRequest
        TransferStatusControl1._ButtonText = Resources.GlobalResources.Request_for_Supervision
        TransferStatusControl1._ButtonWidth = New Unit(60, UnitType.Percentage)

        TransferStatusExecutionSend.NotificationType = NotificationTypes.ExecutionNotification
        TransferStatusExecutionSend._ButtonText = "Trimite poziţie de executare"
        TransferStatusExecutionSend._ButtonWidth = New Unit(100, UnitType.Percentage)


        TransferStatusWarrant.NotificationType = NotificationTypes.WarrantTransfer
        TransferStatusWarrant._ButtonText = "Trimite mandatul"
        TransferStatusWarrant._ButtonWidth = New Unit(100, UnitType.Percentage)

        Me.MaintainScrollPositionOnPostBack = True
        ' utils is created from this page and is needed by InitData and BindJudicialFrameworkGrid.
        utils = New ExecutionsUtils(Me)

        '------------------ Initialize Expand Collapse of areas
        InitSectionExpandCollapseObjects()

        '------------------ Set Page Titles
        SetPageTitle(Me.GetLocalResourceObject("PageTitle_Text").ToString)
        ' The same local resource string is used for both the page title and the browser title.
        SetBrowserTitle(Me.GetLocalResourceObject("PageTitle_Text").ToString)

        '------------------ Check ID Validity
        CheckExecutionIDExistance()

    End Sub
    Private Sub InitSectionExpandCollapseObjects()

    End Sub
    ''' <summary>
    ''' Adds one checklist item per institution in the dossier's history. An item is pre-checked
    ''' only when an existing transfer matches both its institution ID and its dossier national
    ''' number. For example, a transfer to institution 7 under a different national number leaves
    ''' institution 7 unchecked. With no history, the whole transfer container is hidden.
    ''' </summary>
    Protected Sub InitExecutionTransferControls(exec As Execution)
        Dim institutions = Utilities.GetInstitutionsHistoryList(exec.Dossier_ID)
        If institutions.Count > 0 Then
            DestinationInstitutionsList = institutions
            Dim transfers = ExecutionTransfer.GetTransfersFromExecutionID(exec.Execution_ID)
            For Each t As InstitutionDossierInfo In institutions
                Dim listItem = New ListItem(t.ToString, t.id)
                uxSendExecution_InstitutionCheckedList.Items.Add(listItem)

                For Each tr As ExecutionTransfer In transfers
                    If t.Institution_ID = tr.dest_institution_id AndAlso t.Dossier_National_Number = tr.dest_dossier_national_number Then
                        listItem.Selected = True
                    End If
                Next
            Next
        Else
            uxContainerForTransfers.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Does nothing unless IsIDValid. Otherwise it loads the execution once and passes the same
    ''' object to every section setter.
    ''' </summary>
    Protected Sub InitData()
        If IsIDValid Then
            ' CLng raises an exception if the hidden field's value cannot be converted to a
            ' number.
            Dim execution As New Execution(CLng(id_execution.Value))
            execution.Load()

            InitExecutionTransferControls(execution)
            ' The lists are filled before the section methods below assign selected values into
            ' them.
            InitDropDownLists()

            uxJFObjectSolutionTypesList_Value.LoadListData()

            ' The warrant list is filled here so InitTheSectionForWarrantTransfer can select a
            ' document in it.
            utils.FillDropDownList(uxEVDETWarantDocumentList, utils.GetListOfWarrants(execution.Execution_ID, execution.PersonDetails.Person_ID))

            '-------------------------------------------------- Warrant Transfer Section -----------------
            InitTheSectionForWarrantTransfer(execution)

            SetQuickRefTableData(execution)

            '-------------------- Person Details -------------------------------------
            SetPersonDetails(execution)

            '------------------- Set info on the General Section      
            SetGeneralInfo(execution)

            '------------------- Close Section info
            SetClosingInfo(execution)

            '--------------------- Punishment Execution State ------------------------
            SetExecutionPunishmentDataAndState(execution)

            '-------------------- Main Punishment
            SetMainPunishmentDetails(execution)

            '------------------ Secondary Plunishment
            SetSecondaryPunishmentDetails(execution)

            '------------------- Fines Info
            SetPunishmentFines(execution)

            '-------------------- Confirmation Info
            uxConvictionConfirmation_DateOfReceiving.ValueN = execution.ConfirmationOfBegining_Date
            uxConvictionConfirmation_DocumentNumber.Text = execution.ConfirmationOfBegining_Number
            ' With no stored institution, GetValueOrDefault gives 0.
            uxConvictionConfirmation_Institution.SelectedValue = execution.ConfirmationOfBegining_Institution.GetValueOrDefault()

            '----------------- Date of Start of Execution
            uxDateOfStartOfExecution.ValueN = execution.DateOfStartOfExecution

            '------------- Judicial Framework
            BindJudicialFrameworkGrid()

            ' The documents link carries both the dossier ID and the execution ID in its query
            ' string.
            uxDocumentsPageLink.NavigateUrl = ResolveUrl(String.Format("~/dosar_documente.aspx?id_dosar={0}&id_execution={1}", execution.Dossier_ID, execution.Execution_ID))

            '-------------- Initialize Tracking in execution transfer controls
            TransferStatusControl1.StartTrackingOfNotificationStatus(execution.Execution_ID)
            ' Each status control tracks its own notification type for this execution.
            TransferStatusExecutionSend.StartTrackingOfNotificationStatus(execution.Execution_ID)
            TransferStatusWarrant.StartTrackingOfNotificationStatus(execution.Execution_ID)


            Dim req As New SupervisionRequest(execution.Execution_ID)
            req.Load()

            ' The label text comes from the request only when a request exists. Otherwise the
            ' whole feedback container is hidden.
            If req.RequestExists Then
                uxSupervisionRequestFeedbackLabel.Text = req.GetFullMessage
            Else
                uxSupervisionRequestFeedback.Visible = False
            End If


            ' Builds one onchange script that calls DisplaySelectConditional twice, once for the
            ' supervision authority region and once for the obligations region. Only the first
            ' argument is quoted; the hidden value and client IDs are inserted unquoted, giving
            ' for example DisplaySelectConditional('listId',5,regionId,listId2);
            Dim scr As String = "javascript:DisplaySelectConditional('"
            scr &= uxConvictionMainPunish_WayOfExecutionList.ClientID
            scr &= "',"
            scr &= id_Suspendarea_executarii_pedepsei_sub_supraveghere.Value
            scr &= ","
            scr &= Supervision_Authority_Region.ClientID
            scr &= ","
            scr &= uxConvictionMainPunish_SupervisionAuthorityList.ClientID
            scr &= ");"

            scr &= " DisplaySelectConditional('"
            scr &= uxConvictionMainPunish_WayOfExecutionList.ClientID
            scr &= "',"
            scr &= id_Suspendarea_executarii_pedepsei_sub_supraveghere.Value
            scr &= ","
            scr &= Obligations_Region.ClientID
            scr &= ","
            scr &= uxConvictionMainPunish_ObligationsList.ClientID
            scr &= ");"

            uxConvictionMainPunish_WayOfExecutionList.Attributes.Add("onchange", scr)

            ' The action region's client ID is passed as both the second and the third argument.
            Dim scr2 As String = " DisplaySelectConditionalNoValue('"
            scr2 &= uxConvictionSecondPunish_SafetyMeasures.ClientID
            scr2 &= "',"
            scr2 &= uxConvictionSecondPunish_SafetyMeasuresAction.ClientID
            scr2 &= ","
            scr2 &= uxConvictionSecondPunish_SafetyMeasuresAction.ClientID
            scr2 &= ");"
            uxConvictionSecondPunish_SafetyMeasures.Attributes.Add("onchange", scr2)



            Dim scr3 As String = " DisplaySelectConditionalSimple('"
            scr3 &= uxConvictionFines_LowerFees.ClientID
            scr3 &= "',"
            scr3 &= LowerFees_Region.ClientID
            scr3 &= ");"
            ' The script is attached to both keyup and blur, so the region updates while typing
            ' and when leaving the box.
            uxConvictionFines_LowerFees.Attributes.Add("onkeyup", scr3)
            uxConvictionFines_LowerFees.Attributes.Add("onblur", scr3)
        End If
    End Sub
    Private Sub BindJudicialFrameworkGrid()
        ' The grid is rebound from the raw hidden id_execution value through utils.
        uxJFDossierObjectsGrid.DataSource = utils.GetDataSourceForExecutionObjectsGrid(id_execution.Value)
        uxJFDossierObjectsGrid.DataBind()
    End Sub
    ''' <summary>
    ''' Selections change only when a stored warrant transfer loads. A stored transfer without a
    ''' document clears the document selection instead of leaving the list's default item.
    ''' </summary>
    Private Sub InitTheSectionForWarrantTransfer(ByRef exec As Execution)

        Dim winfo As New ExecutionWarrantTrasnfer
        If winfo.Load(exec.Execution_ID) Then
            uxEVDETInstitutionWarrantNotifDDL.SelectedValue = winfo.s_dest_institution_id

            If winfo.v_document_id.HasValue Then
                uxEVDETWarantDocumentList.SelectedValue = winfo.v_document_id
            Else
                uxEVDETWarantDocumentList.ClearSelection()
            End If
        End If

    End Sub
#End Region

End Class
