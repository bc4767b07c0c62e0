' Loads one execution record and fills its detail page with it. InitData is the entry point: it
' checks the execution ID, loads the Execution, and builds the transfer checklist. It then fills
' every drop-down list and hands the same Execution object to a series of section setters, each
' copying its fields into the controls. The order matters, because the setters and the warrant
' section choose values in lists that InitDropDownLists and the warrant-document fill must already
' have populated. At the end it starts the three transfer-status trackers on the execution ID and
' attaches client-side scripts to the lower-fees field.
Imports System.Collections.Generic
Imports System.Data

Imports ECRIS.Court.Controls
Imports ECRIS.Court.Entities
Imports System.Web.UI.WebControls
Imports ECRIS.Infrastructure.Business
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Infrastructure.Entities
Imports System.Linq

Partial Class Executions_Details_ncpp
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Builds a checklist from the dossier's institution history and ticks each institution that
    ''' already has a transfer for this execution. With an empty history the whole transfer area is
    ''' hidden and DestinationInstitutionsList is not set.
    ''' </summary>
    Protected Sub InitExecutionTransferControls(ByVal exec As Execution)

        Dim institutions As List(Of InstitutionDossierInfo) = Utilities.GetInstitutionsHistoryList(exec.Dossier_ID)

        If institutions.Count > 0 Then

            DestinationInstitutionsList = institutions
            Dim transfers As List(Of ExecutionTransfer) = ExecutionTransfer.GetTransfersFromExecutionID(exec.Execution_ID)

            For Each inst As InstitutionDossierInfo In institutions
                ' The item's value is the history entry's id and its text is the entry's ToString.
                Dim item As New ListItem(inst.ToString(), inst.id)
                uxSendExecution_InstitutionCheckedList.Items.Add(item)

                ' Every transfer is compared against every institution, so the cost is
                ' institutions times transfers. An item is ticked if any transfer matches, and
                ' extra matches just tick it again.
                For Each trans As ExecutionTransfer In transfers
                    ' Both fields must match. For example, institution 5 with dossier number A is
                    ' not ticked by a transfer to institution 5 with dossier number B.
                    If inst.Institution_ID = trans.dest_institution_id AndAlso inst.Dossier_National_Number = trans.dest_dossier_national_number Then
                        item.Selected = True
                    End If
                Next
            Next
        Else
            uxContainerForTransfers.Visible = False
        End If


    End Sub

    ''' <summary>
    ''' Entry point that fills the whole page from the execution named by id_execution. The steps
    ''' are ordered so that lists are populated before anything chooses a value in them.
    ''' </summary>
    Protected Sub InitData()
        ' With an invalid ID nothing is loaded, and every control keeps its markup default.
        If Not IsIDValid Then Exit Sub

        Dim exec As New Execution(id_execution.Value)
        exec.Load()

        InitExecutionTransferControls(exec)

        ' Must run before the setters below, because they set SelectedValue on lists this call
        ' fills (attack period, judgment type, responsible judge, penitentiaries).
        InitDropDownLists()

        'Load lista object - solutii
        uxJFObjectSolutionTypesList_Value.LoadListData()

        ' Warrant documents depend on both the execution and its person, and they must be present
        ' before the warrant section selects one.
        utils.FillDropDownList(uxEVDETWarantDocumentList, utils.GetListOfWarrants(exec.Execution_ID, exec.PersonDetails.Person_ID))

        InitTheSectionForWarrantTransfer(exec)

        SetQuickRefTableData(exec)
        SetPersonDetails(exec)
        SetGeneralInfo(exec)
        SetClosingInfo(exec)
        SetExecutionPunishmentDataAndState(exec)
        SetMainPunishmentDetails(exec)
        SetSecondaryPunishmentDetails(exec)
        SetPunishmentFines(exec)

        uxConvictionConfirmation_DateOfReceiving.ValueN = exec.ConfirmationOfBegining_Date
        uxConvictionConfirmation_DocumentNumber.Text = exec.ConfirmationOfBegining_Number
        ' A missing institution becomes 0 through GetValueOrDefault.
        uxConvictionConfirmation_Institution.SelectedValue = exec.ConfirmationOfBegining_Institution.GetValueOrDefault()

        uxDateOfStartOfExecution.ValueN = exec.DateOfStartOfExecution

        ' The grid reads its data by id_execution.Value rather than from the loaded exec object.
        BindJudicialFrameworkGrid()

        ' The documents link carries both the dossier ID and the execution ID in its query string.
        uxDocumentsPageLink.NavigateUrl =
            ResolveUrl(String.Format("~/dosar_documente.aspx?id_dosar={0}&id_execution={1}", exec.Dossier_ID, exec.Execution_ID))


        ' All three status controls track the same execution ID.
        TransferStatusControl1.StartTrackingOfNotificationStatus(exec.Execution_ID)
        TransferStatusExecutionSend.StartTrackingOfNotificationStatus(exec.Execution_ID)
        TransferStatusWarrant.StartTrackingOfNotificationStatus(exec.Execution_ID)

        Dim supervisionReq As New SupervisionRequest(exec.Execution_ID)
        supervisionReq.Load()

        ' The feedback label is filled only when a supervision request exists; otherwise its
        ' container is hidden.
        If supervisionReq.RequestExists Then
            uxSupervisionRequestFeedbackLabel.Text = supervisionReq.GetFullMessage()
        Else
            uxSupervisionRequestFeedback.Visible = False
        End If


        ' Builds a call to the client-side DisplaySelectConditionalSimple from the fees field's
        ' ClientID and LowerFees_Region's ClientID, so the names stay correct after ASP.NET
        ' renames controls.
        Dim fees_LowerFees_Script As String =
                    " DisplaySelectConditionalSimple('" & uxConvictionFines_LowerFees.ClientID & "'," & LowerFees_Region.ClientID & ");"

        ' Attached to both keyup and blur so the region reacts while typing and also when the
        ' field loses focus after a paste.
        uxConvictionFines_LowerFees.Attributes.Add("onkeyup", fees_LowerFees_Script)
        uxConvictionFines_LowerFees.Attributes.Add("onblur", fees_LowerFees_Script)

    End Sub


#Region " Judicial Framework "

    Private Sub BindJudicialFrameworkGrid()
        uxJFDossierObjectsGrid.DataSource = utils.GetDataSourceForExecutionObjectsGrid(id_execution.Value)
        uxJFDossierObjectsGrid.DataBind()
    End Sub

#End Region

    ''' <summary>
    ''' If a warrant transfer record loads for the execution, preselects its destination institution
    ''' and document. If Load returns False, both lists keep their current selection.
    ''' </summary>
    Private Sub InitTheSectionForWarrantTransfer(ByRef exec As Execution)
        Dim wt As New ExecutionWarrantTrasnfer
        If wt.Load(exec.Execution_ID) Then
            uxEVDETInstitutionWarrantNotifDDL.SelectedValue = wt.s_dest_institution_id
            If wt.v_document_id.HasValue Then
                uxEVDETWarantDocumentList.SelectedValue = wt.v_document_id
            Else
                ' With no stored document the selection is cleared, so the list does not show its
                ' first item as if it had been chosen.
                uxEVDETWarantDocumentList.ClearSelection()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Fills every drop-down on the page from lookup lists, and adds tooltips to the lists whose
    ''' entries are long.
    ''' </summary>
    Private Sub InitDropDownLists()

        Dim dt As DataSet

        utils.FillDropDownList(uxGeneralInfoAttackPeriodList, utils.GetListOfAttackPeriods())
        utils.FillDropDownList(uxGeneralInfoFinalJudgmentTypeList, utils.GetListOfJudgmentBecameFinalType())

        utils.FillDropDownList(uxClosingInfoResponsibleJudecatorList, utils.GetListOfJudecators())
        'foloseste parametrul configurabil pentru a selecta judecatorul care va fi prezentat ca default
        If Not IsNothing(_masterConfigController.GetParameters("Judecator_delegat_cu_executare").Valoare_int) Then
            uxClosingInfoResponsibleJudecatorList.SelectedValue = _
                _masterConfigController.GetParameters("Judecator_delegat_cu_executare").Valoare_int
        End If

        ' The currency list is fetched once and reused for all twelve currency drop-downs below.
        dt = utils.GetListOfCurrencies()

        utils.FillDropDownList(uxJFObjectPunishmentMoneyCurrency, dt, False)

        utils.FillDropDownList(uxJFObjectPunishmentMeasureType, utils.GetMeasureTypes())

        utils.FillDropDownList(uxJFPunishmentResultSporFineCurrency, dt, False)
        utils.FillDropDownList(uxJFPunishmentResultOutputFineCurrency, dt, False)
        utils.FillDropDownList(uxJFPunishmentResultToExecuteFineCurrency, dt, False)
        utils.FillDropDownList(uxJFPunishmentResultThisStageFineCurrency, dt, False)
        utils.FillDropDownList(uxJFPunishmentResultFinalFineCurrency, dt, False)

        utils.FillDropDownList(uxConvictionFines_AmendsToPayCurrency, dt, False)
        utils.FillDropDownList(uxConvictionFines_AmendsToRecieveCurrency, dt, False)
        utils.FillDropDownList(uxConvictionFines_AmendsForTheStateCurrency, dt, False)
        utils.FillDropDownList(uxConvictionFines_LowerFeesCurrency, dt, False)
        utils.FillDropDownList(uxConvictionFines_JudicialExpenciesCurrency, dt, False)

        utils.FillDropDownList(uxConvictionMainPunish_SupervisionAuthorityList, utils.GetListOfSupervisionAuthorities())
        utils.AddToolTipsAtDropDownListItems(uxConvictionMainPunish_SupervisionAuthorityList)

        utils.FillDropDownList(uxConvictionMainPunish_WayOfExecutionList, utils.GetListOfWayOfExecution())
        utils.AddToolTipsAtDropDownListItems(uxConvictionMainPunish_WayOfExecutionList)

        utils.FillDropDownList(uxConvictionMainPunish_ObligationsList, utils.GetListOfObligations())
        utils.AddToolTipsAtDropDownListItems(uxConvictionMainPunish_ObligationsList)

        utils.FillDropDownList(uxConvictionMainPunish_ReeducationCenters, utils.GetListOfReeducationCenters())

        utils.FillDropDownList(ddlJudicialExpenciesSituation, utils.GetListOfJudicialExpenciesSituation)
        utils.FillDropDownList(ddlPassPossessionToStateProperty, utils.GetListOfPassPossessionToStateProperty)

        '---------------------Capat -------------------------------
        utils.FillDropDownList(uxConvictionMainPunish_MeasuresAboutTheArestState, utils.GetListOfMeasuresAboutTheStateOfTheArest())
        utils.AddToolTipsAtDropDownListItems(uxConvictionMainPunish_MeasuresAboutTheArestState)
        '----------------------------------------------------------


        utils.FillDropDownList(uxConvictionMainPunish_RelatedMeasuresAndObligationsList, utils.GetListOfRelatedMeasuresAndObligations())
        utils.AddToolTipsAtDropDownListItems(uxConvictionMainPunish_RelatedMeasuresAndObligationsList)

        utils.FillDropDownList(uxConvictionMainPunish_ProbationService, utils.GetListOfProbationOffices())

        ' Long probation-office names are shortened for display while the full name is kept in the
        ' Title attribute and in a mouseenter alert. For example, "Serviciul de probaţiune de pe
        ' lângă Tribunalul X" is shown as "Serviciul ... lângă Tribunalul X".
        For Each item As ListItem In uxConvictionMainPunish_ProbationService.Items
            If (item.Text.Contains("Serviciul de probaţiune de pe lângă")) Then
                item.Attributes.Add("onmouseenter", "javascript:alert('" & item.Text & "');")
                item.Attributes.Add("Title", item.Text)
                ' Replace acts on every occurrence of the prefix in the text, not only the first.
                item.Text = item.Text.Replace("Serviciul de probaţiune de pe lângă", "Serviciul ... lângă")
            End If

        Next

        '-----------------------------------------------
        utils.FillDropDownList(uxConvictionSecondPunish_ComplimentaryPunishments, utils.GetListOfSecondaryPunishments("1,2"))
        utils.AddToolTipsAtDropDownListItems(uxConvictionSecondPunish_ComplimentaryPunishments)

        utils.FillDropDownList(uxConvictionSecondPunish_ParallerPunishments, utils.GetListOfSecondaryPunishments("2"))
        utils.AddToolTipsAtDropDownListItems(uxConvictionSecondPunish_ParallerPunishments)

        utils.FillDropDownList(uxConvictionSecondPunish_EducativeMeasures, utils.GetListOfEducativeMeasures())
        utils.AddToolTipsAtDropDownListItems(uxConvictionSecondPunish_EducativeMeasures)

        utils.FillDropDownList(uxConvictionSecondPunish_SafetyMeasures, utils.GetListOfSafetyEducativeMeasures())
        utils.AddToolTipsAtDropDownListItems(uxConvictionSecondPunish_SafetyMeasures)
        '----------------------------------------------------------
        utils.FillDropDownList(uxConvictionConfirmation_Institution, utils.GetListOfPenitentiaries())
        utils.AddToolTipsAtDropDownListItems(uxConvictionConfirmation_Institution)

        utils.FillDropDownList(uxEVDETInstitutionWarrantNotifDDL, utils.GetListOfPenitentiaries())
        utils.AddToolTipsAtDropDownListItems(uxEVDETInstitutionWarrantNotifDDL)
    End Sub

    ''' <summary>
    ''' Fills the summary header. One colour derived from the stage name is applied to both the
    ''' execution number and the stage label, so the two always match.
    ''' </summary>
    Protected Sub SetQuickRefTableData(ByRef exec As Execution)
        Dim mycolor = utils.GetExecutionStageColor(exec.ExecutionStage_Name)

        uxQuickRefRegistryBookValue.Text = exec.RegistryBook_Name
        uxQuickRefExecutionNumberValue.Text = exec.ExecutionNumberDisplay

        uxQuickRefExecutionNumberValue.Style.Add("color", mycolor)
        uxQuickRefExecutionNumberValue.Style.Add("font-size", "120%")

        uxQuickRefDossierNumberValue.HRef = utils.GetURLLinkOfDossier(exec.Dossier_ID)
        uxQuickRefDossierNumberValue.InnerText = exec.DossierNationalNumber

        ' The incoming indicator is only ever switched on here, so its hidden state comes from the
        ' markup.
        If (exec.IsIncoming) Then
            uxQuickRefExecutionIncomingIndicator.Visible = True
        End If

        uxQuickRefPersonValue.HRef = utils.GetURLLinkOfPerson(exec.PersonDetails.Person_ID, exec.Dossier_ID)
        uxQuickRefPersonValue.InnerText = exec.PersonDetails.Person_FullName

        uxQuickRefExecutionStageValue.Text = exec.ExecutionStage_Name
        uxQuickRefExecutionStageValue.Font.Bold = True
        uxQuickRefExecutionStageValue.Style.Add("color", mycolor)

        uxQuickRefDocumentValue.InnerHtml = exec.CommunicationInfo.SolutionDocumentFullCaption
        uxQuickRefDocumentValue.HRef = utils.GetURLLinkOfSolutionDocument(exec.CommunicationInfo.SedintaDosarDocument_ID)
        ' Both higher-court values are formatted by helper methods on DetailsFromHigherCourt that
        ' are given "-" as their argument.
        uxQuickRefHigherExecutionNumberValue.Text = exec.DetailsFromHigherCourt.ExecutionNumberAsString("-")
        uxQuickRefHigherExecutionReceivedDateValue.Text = exec.DetailsFromHigherCourt.DateRecievedAsString("-")
    End Sub

    Protected Sub SetPersonDetails(ByRef exec As Execution)
        uxPersonDetailsNameValue.Text = exec.PersonDetails.Person_FullName
        uxPersonDetailsParticipationValue.Text = exec.PersonDetails.ModeOfParticipation_Name
        uxPersonDetailsInfractionsValue.Text = exec.PersonDetails.ModeOfInfractions_Names
        uxPersonDetailsProfessionValue.Text = exec.PersonDetails.Proffesion_Name

        uxPersonDetailsAddressesValue.Text = exec.PersonDetails.Addresses

        ' IIf maps the booleans to the texts "DA" and "NU".
        uxPersonDetailsIsArestedValue.Text = IIf(exec.PersonDetails.IsArested, "DA", "NU")

        uxPersonDetailsIsInArmyValue.Text = IIf(exec.PersonDetails.IsInMilitaryService, "DA", "NU")

        ' The age is written only when present; otherwise the label keeps its markup text.
        If (exec.PersonDetails.AgeCommittedTheOffence IsNot Nothing) Then
            uxPersonDetailsAgeCommitedTheOffenceValue.Text = exec.PersonDetails.AgeCommittedTheOffence
        End If

    End Sub

    ''' <summary>
    ''' Fills the communication section. Each optional date is assigned only when it has a value, so
    ''' empty dates leave their controls untouched.
    ''' </summary>
    Protected Sub SetGeneralInfo(ByRef exec As Execution)
        uxGeneralInfoRegistrationDate.Value = exec.DateOfRegistration
        uxGeneralInfoMinutesMinutesValue.Text = exec.CommunicationInfo.Minutes

        ' The flag becomes True only when the attack period starts at the date of communication.
        ' Both the session case and the unset case leave it False.
        Dim IsStartDateTypeSet As Boolean = False

        If exec.CommunicationInfo.AttackPeriodStartType IsNot Nothing Then
            ' The nullable flag selects the radio button: True means date of communication, False
            ' means date of session.
            If exec.CommunicationInfo.AttackPeriodStartType Then
                uxGeneralInfoStartDateTypeDateOfCommunication.Checked = True
                IsStartDateTypeSet = True
            Else
                uxGeneralInfoStartDateTypeDateOfSession.Checked = True
            End If
        End If


        If Not IsStartDateTypeSet Then
            ' Registered under a fixed key, so a second registration of the same key in one
            ' request would not add the script again.
            Page.ClientScript.RegisterStartupScript(Me.GetType(), _
                "CommunicationControlState", _
                "EnableDisableControl('DateOfCommunicationPlaceHolder',true);", _
                True)
        End If


        If exec.CommunicationInfo.SessionsDate IsNot Nothing Then
            ' ToShortDateString formats the date in the server thread's current culture.
            uxGeneralInfoDateOfSessionValue.Text = exec.CommunicationInfo.SessionsDate.Value.ToShortDateString()
        End If
        If exec.CommunicationInfo.DateCommunication IsNot Nothing Then
            uxGeneralInfoDateOfCommunicationDateValue.Value = exec.CommunicationInfo.DateCommunication.Value
        End If
        uxGeneralInfoAttackPeriodList.SelectedValue = exec.CommunicationInfo.AttackPeriod_ID

        If exec.CommunicationInfo.DateOfResendingTheDecision IsNot Nothing Then
            uxGeneralInfoResedingCommuncationDateValue.Value = exec.CommunicationInfo.DateOfResendingTheDecision
        End If

        If exec.CommunicationInfo.DateWhenTheDecisionBecameFinal IsNot Nothing Then
            uxGeneralInfoFinalJudgmentDateValue.Value = exec.CommunicationInfo.DateWhenTheDecisionBecameFinal.Value
        End If

        If exec.CommunicationInfo.DateWhenTheDecisionBecameFinalOther IsNot Nothing Then
            uxGeneralInfoFinalJudgmentDateOtherValue.Value = exec.CommunicationInfo.DateWhenTheDecisionBecameFinalOther.Value
        End If

        uxGeneralInfoFinalJudgmentTypeList.SelectedValue = exec.CommunicationInfo.JudgmentBecameFinalType_ID

        If exec.CommunicationInfo.DateOfConfirmationOfDesicionCommunication IsNot Nothing Then
            uxGeneralInfoProofOfNotificationDate.Value = exec.CommunicationInfo.DateOfConfirmationOfDesicionCommunication
        End If
    End Sub

    ''' <summary>
    ''' Copies the closing data into its controls: mention, amnesty and pardon flags, responsible
    ''' judge, closed flag and comments.
    ''' </summary>
    Protected Sub SetClosingInfo(ByRef exec As Execution)
        uxClosingInfoMentionValue.Text = exec.ClosingInfo.Mention
        uxClosingInfoIsAmnesty.Checked = exec.ClosingInfo.HasAmnesty
        uxClosingInfoIsPardoned.Checked = exec.ClosingInfo.HasPardon

        ' An ID of 0 or less keeps the judge chosen from configuration in InitDropDownLists.
        If exec.ClosingInfo.ResponsiblyJudicator_ID > 0 Then
            uxClosingInfoResponsibleJudecatorList.SelectedValue = exec.ClosingInfo.ResponsiblyJudicator_ID
        End If
        uxClosingInfoIsClosedValue.Checked = exec.ClosingInfo.IsClosed
        uxClosingInfoClosingCommentsValue.Text = exec.ClosingInfo.ClosingComments
    End Sub

End Class
