' Fills the execution detail page's lookup drop-down lists and copies one Execution entity's data
' into the page's controls. InitDropDownLists loads every list from utils and applies a configured
' default judge. Each Set... method then reads one part of the Execution (quick reference, person,
' communication, closing, punishment results, main and secondary punishment) and writes it to the
' matching controls. Many Set methods assign SelectedValue or SelectedValues, which match only
' items InitDropDownLists has already loaded, so it should run first. Both InitDropDownLists and
' SetMainPunishmentDetails read settings through _masterConfigController.GetParameters.
Imports System.Web.UI.WebControls
Imports ECRIS.Court.Entities
Imports ECRIS.Court.BusinessLogic


Partial Public Class Executions_Details
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Initialization"

    ''' <summary>
    ''' Initializes drop-down lists with data, for controls defined in the user control where we need
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitDropDownLists()

        utils.FillDropDownList(uxGeneralInfoAttackPeriodList, utils.GetListOfAttackPeriods)

        utils.FillDropDownList(uxGeneralInfoFinalJudgmentTypeList, utils.GetListOfJudgmentBecameFinalType)


        ' This list receives a configured default right after it is filled, and SetClosingInfo
        ' replaces that default only when the execution carries a positive judge ID.
        utils.FillDropDownList(uxClosingInfoResponsibleJudecatorList, utils.GetListOfJudecators)

        ' The parameter is fetched twice, once to test and once to assign. When Valoare_int is
        ' Nothing, the list keeps whatever selection filling gave it.
        If Not IsNothing(_masterConfigController.GetParameters("Judecator_delegat_cu_executare").Valoare_int) Then
            uxClosingInfoResponsibleJudecatorList.SelectedValue = _masterConfigController.GetParameters("Judecator_delegat_cu_executare").Valoare_int
        End If

        ' The currency DataSet is loaded once and reused for all eleven currency lists below, each
        ' filled with False as the third argument.
        Dim currency As DataSet = utils.GetListOfCurrencies
        utils.FillDropDownList(uxJFObjectPunishmentAdminFineCurrency, currency, False)
        utils.FillDropDownList(uxJFObjectPunishmentMoneyCurrency, currency, False)

        utils.FillDropDownList(uxJFPunishmentResultSporFineCurrency, currency, False)
        utils.FillDropDownList(uxJFPunishmentResultDeductionFineCurrency, currency, False)
        utils.FillDropDownList(uxJFPunishmentResultThisStageFineCurrency, currency, False)
        utils.FillDropDownList(uxJFPunishmentResultFinalFineCurrency, currency, False)

        utils.FillDropDownList(uxConvictionFines_AmendsToPayCurrency, currency, False)
        utils.FillDropDownList(uxConvictionFines_AmendsToRecieveCurrency, currency, False)
        utils.FillDropDownList(uxConvictionFines_AmendsForTheStateCurrency, currency, False)
        utils.FillDropDownList(uxConvictionFines_LowerFeesCurrency, currency, False)
        utils.FillDropDownList(uxConvictionFines_JudicialExpenciesCurrency, currency, False)

        utils.FillDropDownList(uxConvictionMainPunish_SupervisionAuthorityList, utils.GetListOfSupervisionAuthorities)
        ' Tooltips are added after filling because AddToolTipsAtDropDownListItems works on the
        ' items already in the list. The same fill-then-tooltip order repeats for the lists below.
        utils.AddToolTipsAtDropDownListItems(uxConvictionMainPunish_SupervisionAuthorityList)

        utils.FillDropDownList(uxConvictionMainPunish_WayOfExecutionList, utils.GetListOfInactiveWayOfExecution)
        utils.AddToolTipsAtDropDownListItems(uxConvictionMainPunish_WayOfExecutionList)

        utils.FillDropDownList(uxConvictionMainPunish_ObligationsList, utils.GetListOfOldObligations)
        utils.AddToolTipsAtDropDownListItems(uxConvictionMainPunish_ObligationsList)

        utils.FillDropDownList(uxConvictionMainPunish_ReeducationCenters, utils.GetListOfReeducationCenters)


        utils.FillDropDownList(uxConvictionMainPunish_MeasuresAboutTheArestState, utils.GetListOfMeasuresAboutTheStateOfTheArest)
        utils.AddToolTipsAtDropDownListItems(uxConvictionMainPunish_MeasuresAboutTheArestState)

        utils.FillDropDownList(uxConvictionMainPunish_RelatedMeasuresAndObligationsList, utils.GetListOfRelatedMeasuresAndObligations)
        utils.AddToolTipsAtDropDownListItems(uxConvictionMainPunish_RelatedMeasuresAndObligationsList)

        utils.FillDropDownList(uxConvictionMainPunish_ProbationService, utils.GetListOfProbationOffices)

        ' Shortens long probation office names. Only items whose text contains the full prefix are
        ' changed.
        Dim detail As ListItem

        For Each detail In uxConvictionMainPunish_ProbationService.Items

            If detail.Text.Contains("Serviciul de probaţiune de pe lângă") Then
                detail.Attributes.Add("onmouseenter", "javascript:alert(this.title);")
                ' The title must be set from the full text before the text is shortened, or the
                ' tooltip and the mouseenter alert would show the shortened name. For example
                ' "Serviciul de probaţiune de pe lângă X" keeps that full string as its title and
                ' displays "Serviciul ... lângă X".
                detail.Attributes.Add("Title", detail.Text)
                detail.Text = detail.Text.Replace("Serviciul de probaţiune de pe lângă", "Serviciul ... lângă")
            End If

        Next

        ' One source, GetListOfSecondaryPunishments, fills both the complimentary and the parallel
        ' punishment lists, so both offer the same items.
        utils.FillDropDownList(uxConvictionSecondPunish_ComplimentaryPunishments, utils.GetListOfSecondaryPunishments)
        utils.AddToolTipsAtDropDownListItems(uxConvictionSecondPunish_ComplimentaryPunishments)

        utils.FillDropDownList(uxConvictionSecondPunish_ParallerPunishments, utils.GetListOfSecondaryPunishments)
        utils.AddToolTipsAtDropDownListItems(uxConvictionSecondPunish_ParallerPunishments)

        utils.FillDropDownList(uxConvictionSecondPunish_EducativeMeasures, utils.GetListOfEducativeMeasures)
        utils.AddToolTipsAtDropDownListItems(uxConvictionSecondPunish_EducativeMeasures)

        utils.FillDropDownList(uxConvictionSecondPunish_SafetyMeasures, utils.GetListOfOldSafetyEducativeMeasures)
        utils.AddToolTipsAtDropDownListItems(uxConvictionSecondPunish_SafetyMeasures)

        utils.FillDropDownList(uxConvictionSecondPunish_SafetyMeasuresAction, utils.GetListOfActionsForSafetyMeasures)

        utils.FillDropDownList(uxConvictionConfirmation_Institution, utils.GetListOfPenitentiaries)
        utils.AddToolTipsAtDropDownListItems(uxConvictionConfirmation_Institution)

        ' The penitentiary list is loaded a second time, for the warrant notification institution
        ' control.
        utils.FillDropDownList(uxEVDETInstitutionWarrantNotifDDL, utils.GetListOfPenitentiaries)
        utils.AddToolTipsAtDropDownListItems(uxEVDETInstitutionWarrantNotifDDL)
    End Sub




#End Region


#Region "Show Data Methods"


    ''' <summary>
    ''' Fills the quick reference header. The stage color is computed once from the stage name and
    ''' applied to both the execution number and the stage label, so the two always match.
    ''' </summary>
    Protected Sub SetQuickRefTableData(ByRef exec As Execution)
        Dim stageColor As String = utils.GetExecutionStageColor(exec.ExecutionStage_Name)

        uxQuickRefRegistryBookValue.Text = exec.RegistryBook_Name
        uxQuickRefExecutionNumberValue.Text = exec.ExecutionNumberDisplay
        uxQuickRefExecutionNumberValue.Style.Add("color", stageColor)
        uxQuickRefExecutionNumberValue.Style.Add("font-size", "120%")

        uxQuickRefDossierNumberValue.HRef = utils.GetURLLinkOfDossier(exec.Dossier_ID)
        uxQuickRefDossierNumberValue.InnerText = exec.DossierNationalNumber

        ' The incoming indicator is only ever switched on here and never hidden, so a non-incoming
        ' execution keeps the visibility the control already had.
        If exec.IsIncoming Then
            uxQuickRefExecutionIncomingIndicator.Visible = True
        End If

        ' The person link is built from both the person ID and the dossier ID.
        uxQuickRefPersonValue.HRef = utils.GetURLLinkOfPerson(exec.PersonDetails.Person_ID, exec.Dossier_ID)
        uxQuickRefPersonValue.InnerText = exec.PersonDetails.Person_FullName

        uxQuickRefExecutionStageValue.Text = exec.ExecutionStage_Name
        uxQuickRefExecutionStageValue.Font.Bold = True
        uxQuickRefExecutionStageValue.Style.Add("color", stageColor)


        ' The caption is assigned through InnerHtml, so it is rendered as markup rather than
        ' encoded text.
        uxQuickRefDocumentValue.InnerHtml = exec.CommunicationInfo.SolutionDocumentFullCaption
        uxQuickRefDocumentValue.HRef = utils.GetURLLinkOfSolutionDocument(exec.CommunicationInfo.SedintaDosarDocument_ID)

        uxQuickRefHigherExecutionNumberValue.Text = exec.DetailsFromHigherCourt.ExecutionNumberAsString("-")
        uxQuickRefHigherExecutionReceivedDateValue.Text = exec.DetailsFromHigherCourt.DateRecievedAsString("-")
    End Sub


    ''' <summary>
    ''' Copies the person's descriptive fields into read-only labels.
    ''' </summary>
    Protected Sub SetPersonDetails(ByRef exec As Execution)
        uxPersonDetailsNameValue.Text = exec.PersonDetails.Person_FullName
        uxPersonDetailsParticipationValue.Text = exec.PersonDetails.ModeOfParticipation_Name
        uxPersonDetailsInfractionsValue.Text = exec.PersonDetails.ModeOfInfractions_Names

        uxPersonDetailsProfessionValue.Text = exec.PersonDetails.Proffesion_Name
        uxPersonDetailsAddressesValue.Text = exec.PersonDetails.Addresses
        ' Boolean flags are shown as "DA" for true and "NU" for false.
        uxPersonDetailsIsArestedValue.Text = IIf(exec.PersonDetails.IsArested, "DA", "NU")
        uxPersonDetailsIsInArmyValue.Text = IIf(exec.PersonDetails.IsInMilitaryService, "DA", "NU")

        If Not IsNothing(exec.PersonDetails.AgeCommittedTheOffence) Then
            ' The age control is cast to TextBox before assignment. When the age is Nothing the
            ' field is left untouched.
            CType(uxPersonDetailsAgeCommitedTheOffenceValue, TextBox).Text = exec.PersonDetails.AgeCommittedTheOffence.Value
        End If
    End Sub


    ''' <summary>
    ''' Fills the communication and finality section. Nullable dates are written only when present,
    ''' so missing dates leave the controls as they were.
    ''' </summary>
    Protected Sub SetGeneralInfo(ByRef exec As Execution)

        uxGeneralInfoRegistrationDate.Value = exec.DateOfRegistration
        uxGeneralInfoMinutesMinutesValue.Text = exec.CommunicationInfo.Minutes

        ' isSet becomes True only when AttackPeriodStartType is True (date of communication). A
        ' False value (date of session) or a missing value leaves it False.
        Dim isSet As Boolean = False
        If Not IsNothing(exec.CommunicationInfo.AttackPeriodStartType) Then

            If exec.CommunicationInfo.AttackPeriodStartType Then
                uxGeneralInfoStartDateTypeDateOfCommunication.Checked = True
                isSet = True
            Else
                uxGeneralInfoStartDateTypeDateOfSession.Checked = True
            End If
        End If

        If Not isSet Then
            ' Runs when the start type is not date of communication. It registers client script
            ' that calls EnableDisableControl on the date of communication placeholder. The key
            ' "CommunicationControlState" keeps the script from being registered twice for this
            ' page type.
            ClientScript.RegisterStartupScript(Me.GetType(), "CommunicationControlState", "EnableDisableControl('DateOfCommunicationPlaceHolder',true);", True)
        End If

        If Not IsNothing(exec.CommunicationInfo.SessionsDate) Then
            ' The session date is shown as text in the current culture's short date format.
            uxGeneralInfoDateOfSessionValue.Text = exec.CommunicationInfo.SessionsDate.Value.ToShortDateString()
        End If

        If Not IsNothing(exec.CommunicationInfo.DateCommunication) Then
            uxGeneralInfoDateOfCommunicationDateValue.Value = exec.CommunicationInfo.DateCommunication.Value
        End If


        ' Assigned without a null check. The value must match an item loaded into the attack
        ' period list in InitDropDownLists.
        uxGeneralInfoAttackPeriodList.SelectedValue = exec.CommunicationInfo.AttackPeriod_ID

        If Not IsNothing(exec.CommunicationInfo.DateOfResendingTheDecision) Then
            uxGeneralInfoResedingCommuncationDateValue.Value = CDate(exec.CommunicationInfo.DateOfResendingTheDecision)
        End If

        If Not IsNothing(exec.CommunicationInfo.DateWhenTheDecisionBecameFinal) Then
            uxGeneralInfoFinalJudgmentDateValue.Value = exec.CommunicationInfo.DateWhenTheDecisionBecameFinal.Value
        End If

        If Not IsNothing(exec.CommunicationInfo.DateWhenTheDecisionBecameFinalOther) Then
            uxGeneralInfoFinalJudgmentDateOtherValue.Value = exec.CommunicationInfo.DateWhenTheDecisionBecameFinalOther.Value
        End If

        uxGeneralInfoFinalJudgmentTypeList.SelectedValue = exec.CommunicationInfo.JudgmentBecameFinalType_ID

        If Not IsNothing(exec.CommunicationInfo.DateOfConfirmationOfDesicionCommunication) Then
            uxGeneralInfoProofOfNotificationDate.Value = CDate(exec.CommunicationInfo.DateOfConfirmationOfDesicionCommunication)
        End If

    End Sub

    ''' <summary>
    ''' Copies the closing section: mention, amnesty and pardon flags, closed state and comments.
    ''' </summary>
    Protected Sub SetClosingInfo(ByRef exec As Execution)

        uxClosingInfoMentionValue.Text = exec.ClosingInfo.Mention

        uxClosingInfoIsAmnesty.Checked = exec.ClosingInfo.HasAmnesty
        uxClosingInfoIsPardoned.Checked = exec.ClosingInfo.HasPardon

        ' Zero or a negative judge ID leaves the configured default chosen in InitDropDownLists in
        ' place.
        If exec.ClosingInfo.ResponsiblyJudicator_ID > 0 Then
            uxClosingInfoResponsibleJudecatorList.SelectedValue = exec.ClosingInfo.ResponsiblyJudicator_ID
        End If

        uxClosingInfoIsClosedValue.Checked = exec.ClosingInfo.IsClosed

        uxClosingInfoClosingCommentsValue.Text = exec.ClosingInfo.ClosingComments

    End Sub

    ''' <summary>
    ''' Shows the punishment result rows. The merged row is hidden but its text is still filled, and
    ''' the spor row is made visible.
    ''' </summary>
    Protected Sub SetExecutionPunishmentDataAndState(ByRef exec As Execution)

        uxJFPunishmentResultMerged.Visible = False
        uxJFPunishmentResultMergedValue.Text = exec.PunishmentFinal_Merged.Imprisonment.ToString
        uxJFPunishmentResultMergedFineValue.Text = exec.PunishmentFinal_Merged.MoneyFine.ToString

        uxJFPunishmentResultSpor.Visible = True
        ' Each period object writes its years, months, days, fine amount and currency into the
        ' five controls passed to SetValuesToControls.
        exec.PunishmentFinal_Spor.SetValuesToControls(uxJFPunishmentResultSporValueYears, uxJFPunishmentResultSporValueMonths, uxJFPunishmentResultSporValueDays, uxJFPunishmentResultSporFineValue, uxJFPunishmentResultSporFineCurrency)
        exec.PunishmentFinal_Deduction.SetValuesToControls(uxJFPunishmentResultDeductionValueYears, uxJFPunishmentResultDeductionValueMonths, uxJFPunishmentResultDeductionValueDays, uxJFPunishmentResultDeductionFineValue, uxJFPunishmentResultDeductionFineCurrency)
        exec.PunishmentFinal_ThisStage.SetValuesToControls(uxJFPunishmentResultThisStageValueYears, uxJFPunishmentResultThisStageValueMonths, uxJFPunishmentResultThisStageValueDays, uxJFPunishmentResultThisStageFineValue, uxJFPunishmentResultThisStageFineCurrency)
        exec.PunishmentFinal.SetValuesToControls(uxJFPunishmentResultFinalValueYears, uxJFPunishmentResultFinalValueMonths, uxJFPunishmentResultFinalValueDays, uxJFPunishmentResultFinalFineValue, uxJFPunishmentResultFinalFineCurrency)

    End Sub

    ''' <summary>
    ''' Fills the main punishment section. GetValueOrDefault turns missing IDs into 0 and missing
    ''' dates into DateTime.MinValue, so a null never reaches a control.
    ''' </summary>
    Protected Sub SetMainPunishmentDetails(ByRef exec As Execution)

        uxConvictionMainPunish_DateEndOfSupervision.Value = exec.PunishmentMainDetails.DateWhenTheSupervisionEnds.GetValueOrDefault()
        uxConvictionMainPunish_DateStartOfSupervision.Value = exec.PunishmentMainDetails.DateWhenTheSupervisionBegins.GetValueOrDefault()
        uxConvictionMainPunish_MeasuresAboutTheArestState.SelectedValue = exec.PunishmentMainDetails.MeasuresAboutTheStateOfTheArest_ID.GetValueOrDefault()

        exec.PunishmentMainDetails.AttempPeriod.SetValuesToControls(uxConvictionMainPunish_PeriodOfAttemp_Years, uxConvictionMainPunish_PeriodOfAttemp_Months, uxConvictionMainPunish_PeriodOfAttemp_Days)

        uxConvictionMainPunish_PlaceOfWork.Text = exec.PunishmentMainDetails.WorkPlace
        uxConvictionMainPunish_ProbationService.SelectedValue = exec.PunishmentMainDetails.ProbationService_ID.GetValueOrDefault()
        uxConvictionMainPunish_ReeducationCenters.SelectedValue = exec.PunishmentMainDetails.ReeducationCenter_ID.GetValueOrDefault()
        uxConvictionMainPunish_RelatedMeasuresAndObligationsList.SelectedValues = exec.PunishmentMainDetails.RelatedMeasuresAndObligations_IDs
        uxConvictionMainPunish_WayOfExecutionList.SelectedValue = exec.PunishmentMainDetails.WayOfExecution_ID.GetValueOrDefault()

        ' The configured ID for suspended execution under supervision is copied into a page field,
        ' where the client side can also read it.
        id_Suspendarea_executarii_pedepsei_sub_supraveghere.Value = _masterConfigController.GetParameters("id_Suspendarea_executarii_pedepsei_sub_supraveghere").Valoare_int.ToString()

        ' The supervision authority and obligations are filled only when the configured ID is
        ' non-empty, positive and equal to the way of execution just selected above, so this line
        ' must stay after that assignment. For example, with a configured 5 and a selected "5"
        ' both are filled. With a selected "3" they are left as loaded.
        If Not String.IsNullOrEmpty(id_Suspendarea_executarii_pedepsei_sub_supraveghere.Value) AndAlso id_Suspendarea_executarii_pedepsei_sub_supraveghere.Value > 0 AndAlso uxConvictionMainPunish_WayOfExecutionList.SelectedValue = id_Suspendarea_executarii_pedepsei_sub_supraveghere.Value Then
            uxConvictionMainPunish_SupervisionAuthorityList.SelectedValue = exec.PunishmentMainDetails.SupervisionAuthority_ID.GetValueOrDefault()
            uxConvictionMainPunish_ObligationsList.SelectedValues = exec.PunishmentMainDetails.Obligations_IDs
        End If
    End Sub

    ''' <summary>
    ''' Fills the secondary punishment section.
    ''' </summary>
    Protected Sub SetSecondaryPunishmentDetails(ByRef exec As Execution)
        If Not IsNothing(exec.PunishmentSecondaryDetails.EducativeMeasures_ID) Then
            uxConvictionSecondPunish_EducativeMeasures.SelectedValue = exec.PunishmentSecondaryDetails.EducativeMeasures_ID
        End If

        ' The value "|0|" is treated as no selection, so assignment is skipped and the list keeps
        ' its loaded state. The parallel punishments below get no such check.
        If exec.PunishmentSecondaryDetails.ComplimentaryPunishments_IDs <> "|0|" Then
            uxConvictionSecondPunish_ComplimentaryPunishments.SelectedValues = exec.PunishmentSecondaryDetails.ComplimentaryPunishments_IDs
        End If

        uxConvictionSecondPunish_ParallerPunishments.SelectedValues = exec.PunishmentSecondaryDetails.ParallerPunishments_IDs

        If exec.PunishmentSecondaryDetails.SafetyMeasures_IDs <> "|0|" Then
            uxConvictionSecondPunish_SafetyMeasures.SelectedValues = exec.PunishmentSecondaryDetails.SafetyMeasures_IDs
        End If

        ' The safety measure action is selected only when the safety measures control reports
        ' values, which depends on the assignment just above.
        If uxConvictionSecondPunish_SafetyMeasures.HasValues Then
            uxConvictionSecondPunish_SafetyMeasuresAction.SelectedValue = exec.PunishmentSecondaryDetails.SafetyMeasuresAction_ID.GetValueOrDefault()
        End If

    End Sub

#End Region

End Class
