' Copies an Execution's data into the controls of the execution details page, and reads some of it
' back from the page. The Set methods fill the punishment tabs: projected punishments, main
' punishment details, secondary punishments and fines. The Get methods copy person, general and
' closing information from the controls back into the same Execution. All of them share the page's
' controls as state. Inside SetMainPunishmentDetails, each dependent list is filled before its
' SelectedValue is assigned, because a selection can only match an item the list already holds.
#Region "Imports"

Imports System.Collections.Generic
Imports System.Web.UI.WebControls
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities
Imports ECRIS.Court.Utils

#End Region

Partial Class Executions_Details_ncpp
    Inherits PageBase

#Region "Procedures"

#Region "Punishments"

    ' Сетва данни за проекция на мярка - само за присъди
    Protected Sub SetExecutionPunishmentDataAndState(ByRef exec As Execution)

        ' Обединено Наказание от Първа и Втора Инстанция
        uxJFPunishmentResultMerged.Visible = False
        ' The merged panel is hidden, but its labels are still filled. Imprisonment and MoneyFine
        ' are written through ToString with no formatting.
        uxJFPunishmentResultMergedValue.Text = exec.PunishmentFinal_Merged.Imprisonment.ToString()
        uxJFPunishmentResultMergedFineValue.Text = exec.PunishmentFinal_Merged.MoneyFine.ToString()

        ' Наказание ПСС
        uxJFPunishmentResultSpor.Visible = True
        ' Each punishment stage object writes its own parts into the set of controls passed to it:
        ' years, months, days, a fine value and a currency. The deduction stage gets two date
        ' pickers and an info control in place of the fine and currency pair.
        exec.PunishmentFinal_Spor.SetValuesToControls(uxJFPunishmentResultSporValueYears,
                                                      uxJFPunishmentResultSporValueMonths,
                                                      uxJFPunishmentResultSporValueDays,
                                                      uxJFPunishmentResultSporFineValue,
                                                      uxJFPunishmentResultSporFineCurrency)

        ' Наказание за Изпълнение
        exec.PunishmentFinal_Output.SetValuesToControls(uxJFPunishmentResultOutputValueYears,
                                                        uxJFPunishmentResultOutputValueMonths,
                                                        uxJFPunishmentResultOutputValueDays,
                                                        uxJFPunishmentResultOutputFineValue,
                                                        uxJFPunishmentResultOutputFineCurrency)

        ' Наказание За Изтърпяване в затвора
        exec.PunishmentFinal_ToExecute.SetValuesToControls(uxJFPunishmentResultToExecuteValueYears,
                                                           uxJFPunishmentResultToExecuteValueMonths,
                                                           uxJFPunishmentResultToExecuteValueDays,
                                                           uxJFPunishmentResultToExecuteFineValue,
                                                           uxJFPunishmentResultToExecuteFineCurrency)

        ' Приспадане на предварително задържане
        exec.PunishmentFinal_Deduction.SetValuesToControls(uxJFPunishmentResultDeductionValueYears,
                                                           uxJFPunishmentResultDeductionValueMonths,
                                                           uxJFPunishmentResultDeductionValueDays,
                                                           dtPunishmentResultDeductionStartDate,
                                                           dtPunishmentResultDeductionEndDate,
                                                           uxJFPunishmentResultDeductionInfo)

        ' Наказание за Настоящ етап
        exec.PunishmentFinal_ThisStage.SetValuesToControls(uxJFPunishmentResultThisStageValueYears,
                                                           uxJFPunishmentResultThisStageValueMonths,
                                                           uxJFPunishmentResultThisStageValueDays,
                                                           uxJFPunishmentResultThisStageFineValue,
                                                           uxJFPunishmentResultThisStageFineCurrency)

        ' Наказание за Изтърпяване в затвора
        exec.PunishmentFinal.SetValuesToControls(uxJFPunishmentResultFinalValueYears,
                                                 uxJFPunishmentResultFinalValueMonths,
                                                 uxJFPunishmentResultFinalValueDays,
                                                 uxJFPunishmentResultFinalFineValue,
                                                 uxJFPunishmentResultFinalFineCurrency)
    End Sub

    ''' <summary>
    ''' Selects the way of execution and then fills only the lists that this way uses. Afterwards it
    ''' restores the stored selections and texts of the main punishment.
    ''' </summary>
    Protected Sub SetMainPunishmentDetails(ByRef exec As Execution)
        ' A missing way of execution is sent to the list as "0" through GetValueOrDefault.
        uxConvictionMainPunish_WayOfExecutionList.SelectedValue = CStr(exec.PunishmentMainDetails.WayOfExecution_ID.GetValueOrDefault())

        ' With no way of execution, everything below is skipped and the detail controls keep
        ' whatever they held before.
        If exec.PunishmentMainDetails.WayOfExecution_ID.HasValue Then
            ' Supervision measures are loaded only for IDs 5 and 6, filtered by that same ID.
            If exec.PunishmentMainDetails.WayOfExecution_ID.Value = 5 _
                Or exec.PunishmentMainDetails.WayOfExecution_ID.Value = 6 Then
                utils.FillDropDownList(ddlSupervisionMeasure, utils.GetListOfSupervisionMeasures(exec.PunishmentMainDetails.WayOfExecution_ID.Value))
            End If

            ' Obligations are loaded for IDs 5, 6 and 9, again filtered by the ID. The checkbox
            ' list must be filled here before the pipe-string matching further down, or no item
            ' could be marked.
            If exec.PunishmentMainDetails.WayOfExecution_ID.Value = 5 _
                Or exec.PunishmentMainDetails.WayOfExecution_ID.Value = 6 _
                Or exec.PunishmentMainDetails.WayOfExecution_ID.Value = 9 Then
                utils.FillDropDownList(chkObligationsList, utils.GetListOfObligations(exec.PunishmentMainDetails.WayOfExecution_ID.Value), False)
            End If

            ' The penitentiary list is loaded only for ID 7. It is not filtered by the ID.
            If exec.PunishmentMainDetails.WayOfExecution_ID.Value = 7 Then
                utils.FillDropDownList(ddlPenitentiary, utils.GetListOfPenitentiaries())
            End If

            ' The execution mode list is loaded only for ID 8.
            If exec.PunishmentMainDetails.WayOfExecution_ID.Value = 8 Then
                utils.FillDropDownList(ddlExecutionMode, utils.GetListOfExecutionMode())
            End If

            ' The educational center list is loaded only for ID 10.
            If exec.PunishmentMainDetails.WayOfExecution_ID.Value = 10 Then
                utils.FillDropDownList(ddlEducationalCenter, utils.GetListOfEducationalCenters())
            End If

            ' Assigned inside the HasValue block. A missing arrest-state ID becomes "0".
            uxConvictionMainPunish_MeasuresAboutTheArestState.SelectedValue = CStr(exec.PunishmentMainDetails.MeasuresAboutTheStateOfTheArest_ID.GetValueOrDefault())

            ' The attempt period writes its own years, months and days into the three controls.
            exec.PunishmentMainDetails.AttempPeriod.SetValuesToControls(uxConvictionMainPunish_PeriodOfAttemp_Years,
                                                                        uxConvictionMainPunish_PeriodOfAttemp_Months,
                                                                        uxConvictionMainPunish_PeriodOfAttemp_Days)
            ' Assigned for every way of execution. For IDs other than 5 and 6, the list was not
            ' refilled above and holds whatever items it already had.
            ddlSupervisionMeasure.SelectedValue = CStr(exec.PunishmentMainDetails.SupervisionMeasureID.GetValueOrDefault())

            ' SelectedValues could not be assigned on client side, so the best way of selecting is to find them in the string
            If Not String.IsNullOrEmpty(exec.PunishmentMainDetails.Obligations_IDs) Then
                ' Obligations_IDs is a pipe-delimited string with a pipe on both ends, such as
                ' "|1|12|". Searching for "|" + value + "|" matches whole IDs only. With "|1|12|",
                ' item "12" matches through "|12|", but item "2" does not, because "|2|" is
                ' absent.
                For Each li As ListItem In chkObligationsList.Items
                    If exec.PunishmentMainDetails.Obligations_IDs.Contains("|" + li.Value + "|") Then
                        ' Items are only ever selected here, never cleared. A selection left from
                        ' an earlier state stays in place.
                        li.Selected = True
                    End If
                Next
            End If

            txtObligationsDetail.Text = exec.PunishmentMainDetails.ObligationDetails
            txtObligationsModifications.Text = exec.PunishmentMainDetails.ObligationModifications

            ' The probation service selection must be set before the counsellor list below,
            ' because that list is filled from this control's SelectedValue.
            uxConvictionMainPunish_ProbationService.SelectedValue = CStr(exec.PunishmentMainDetails.ProbationService_ID.GetValueOrDefault())

            If exec.PunishmentMainDetails.ProbationService_ID.HasValue Then
                ' Reads the value just assigned on the line above. The conversion succeeds because
                ' HasValue guarantees a real ID was written.
                utils.FillDropDownList(ddlProbationCounsellor, utils.GetListOfProbationCouncellors(CInt(uxConvictionMainPunish_ProbationService.SelectedValue)))
            End If
            ' Runs even when the counsellor list was not refilled. A missing counsellor ID becomes
            ' "0".
            ddlProbationCounsellor.SelectedValue = CStr(exec.PunishmentMainDetails.ProbationCounsellorID.GetValueOrDefault())
            ' A missing start or end date becomes the default DateTime value and not an empty
            ' picker.
            dtStartDate.Value = exec.PunishmentMainDetails.StartDate.GetValueOrDefault()
            dtEndDate.Value = exec.PunishmentMainDetails.EndDate.GetValueOrDefault()
            ' Without a value, the text box keeps its prior text and is not cleared.
            If exec.PunishmentMainDetails.CommunityServiceDays.HasValue Then
                txtCommunityServiceDays.Text = CStr(exec.PunishmentMainDetails.CommunityServiceDays.Value)
            End If

            ' The selection is made only when an ID exists, so the list's current selection is not
            ' overwritten with "0".
            If exec.PunishmentMainDetails.PenitentiaryID.HasValue Then
                ddlPenitentiary.SelectedValue = CStr(exec.PunishmentMainDetails.PenitentiaryID.Value)
            End If
            txtAddressNoConfirmation.Text = exec.PunishmentMainDetails.AddressNoConfirmation

            ' The remaining term is split into years, months and days by the period object itself.
            exec.PunishmentMainDetails.LeftToExecute.SetValuesToControls(txtLeftToExecuteYears, txtLeftToExecuteMonths, txtLeftToExecuteDays)

            ' Same guard as the penitentiary: the mode is selected only when stored.
            If exec.PunishmentMainDetails.ExecutionModeID.HasValue Then
                ddlExecutionMode.SelectedValue = CStr(exec.PunishmentMainDetails.ExecutionModeID.Value)
            End If
            txtExecutionModeDetails.Text = exec.PunishmentMainDetails.ExecutionModeDetails
            txtPersonResponsable.Text = exec.PunishmentMainDetails.PersonResponsable

            If exec.PunishmentMainDetails.PunishmentMeasureTypeID.HasValue Then
                utils.FillDropDownList(ddlPunishmentMeasureType, utils.GetListOfPunishmentMeasureTypes(exec.PunishmentMainDetails.WayOfExecution_ID.Value))
                ddlPunishmentMeasureType.SelectedValue = CStr(exec.PunishmentMainDetails.PunishmentMeasureTypeID.Value)
            End If
            txtPunishmentMeasureDetails.Text = exec.PunishmentMainDetails.MeasureDetails

            ' The educational center is selected only when stored, in the list filled for ID 10.
            If exec.PunishmentMainDetails.EducationalCenterID.HasValue Then
                ddlEducationalCenter.SelectedValue = CStr(exec.PunishmentMainDetails.EducationalCenterID.Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the secondary punishments. Multi-select controls take pipe-delimited ID strings
    ''' through SelectedValues.
    ''' </summary>
    Protected Sub SetSecondaryPunishmentDetails(ByRef exec As Execution)

        If exec.PunishmentSecondaryDetails.EducativeMeasures_ID.HasValue Then
            ' CStr on the nullable converts its value, which exists because HasValue was checked.
            uxConvictionSecondPunish_EducativeMeasures.SelectedValue = CStr(exec.PunishmentSecondaryDetails.EducativeMeasures_ID)
        End If

        ' "|0|" is treated as no selection and leaves the control unchanged. Any other string,
        ' including Nothing, is passed on, because VB compares Nothing as an empty string.
        If exec.PunishmentSecondaryDetails.ComplimentaryPunishments_IDs <> "|0|" Then
            uxConvictionSecondPunish_ComplimentaryPunishments.SelectedValues = exec.PunishmentSecondaryDetails.ComplimentaryPunishments_IDs
        End If

        txtComplementaryPunishmentDetails.Text = exec.PunishmentSecondaryDetails.ComplimentaryPunishmentsDetails
        exec.PunishmentSecondaryDetails.ComplimentaryPunishmentsPeriod.SetValuesToControls(txtComplementaryPunishmentYears, txtComplementaryPunishmentMonths, txtComplementaryPunishmentDays)

        ' Parallel punishments are assigned without the "|0|" check used for the other two lists.
        uxConvictionSecondPunish_ParallerPunishments.SelectedValues = exec.PunishmentSecondaryDetails.ParallerPunishments_IDs
        txtParallerPunishmentsDetails.Text = exec.PunishmentSecondaryDetails.ParallerPunishmentsDetails

        If exec.PunishmentSecondaryDetails.SafetyMeasures_IDs <> "|0|" Then
            uxConvictionSecondPunish_SafetyMeasures.SelectedValues = exec.PunishmentSecondaryDetails.SafetyMeasures_IDs
        End If

        txtSafetyMeasuresDetails.Text = exec.PunishmentSecondaryDetails.SafetyMeasuresDetails
        txtSafetyMeasuresModifications.Text = exec.PunishmentSecondaryDetails.SafetyMeasuresModifications
        txtSuppressedSafetyMeasuresAmount.Text = exec.PunishmentSecondaryDetails.SuppressedSafetyMeasuresAmount
        txtSuppressedSafetyMeasuresPossessions.Text = exec.PunishmentSecondaryDetails.SuppressedSafetyMeasuresPossessions
        ' The amount box is enabled only when the safety measure IDs contain "|6|" or "|9|". For
        ' example, "|2|6|" enables it, while "|0|" or Nothing disables it. The IIf result is an
        ' Object converted to Boolean.
        txtSuppressedSafetyMeasuresAmount.Enabled = IIf(exec.PunishmentSecondaryDetails.SafetyMeasures_IDs Is Nothing OrElse Not (exec.PunishmentSecondaryDetails.SafetyMeasures_IDs.Contains("|6|") Or exec.PunishmentSecondaryDetails.SafetyMeasures_IDs.Contains("|9|")), False, True)
        ' Uses the same rule as the amount box, so both suppressed-measure boxes are always
        ' enabled or disabled together.
        txtSuppressedSafetyMeasuresPossessions.Enabled = IIf(exec.PunishmentSecondaryDetails.SafetyMeasures_IDs Is Nothing OrElse Not (exec.PunishmentSecondaryDetails.SafetyMeasures_IDs.Contains("|6|") Or exec.PunishmentSecondaryDetails.SafetyMeasures_IDs.Contains("|9|")), False, True)

    End Sub
    'tab8
    Protected Sub SetPunishmentFines(ByRef exec As Execution)
        ' Each money amount writes its value and currency into its control pair.
        exec.PunishmentFines.AmendsForTheState.SetValuesToControls(uxConvictionFines_AmendsForTheState,
                                                                   uxConvictionFines_AmendsForTheStateCurrency)

        exec.PunishmentFines.AmendsToPay.SetValuesToControls(uxConvictionFines_AmendsToPay, uxConvictionFines_AmendsToPayCurrency)

        exec.PunishmentFines.AmendsToReceive.SetValuesToControls(uxConvictionFines_AmendsToRecieve,
                                                       uxConvictionFines_AmendsToRecieveCurrency)

        uxConvictionFines_AnulareActe.Text = exec.PunishmentFines.CancelationAct

        exec.PunishmentFines.JudicialExpensies.SetValuesToControls(uxConvictionFines_JudicialExpencies,
                                                                   uxConvictionFines_JudicialExpenciesCurrency)

        exec.PunishmentFines.LowerFees.SetValuesToControls(uxConvictionFines_LowerFees, uxConvictionFines_LowerFeesCurrency)

        txtAmendsToPayDetails.Text = exec.PunishmentFines.AmendsToPayDetails
        txtAmendsToRecieveDetails.Text = exec.PunishmentFines.AmendsToRecieveDetails
        txtAmendsForTheStateDetails.Text = exec.PunishmentFines.AmendsForTheStateDetails
        txtLawyerFeesDetails.Text = exec.PunishmentFines.LawyerFeesDetails
        txtReturningPossessions.Text = exec.PunishmentFines.ReturningPossessions
        ' Selected only when an ID is stored, so a missing ID never reaches the list.
        If exec.PunishmentFines.PassPossessionToStatePropertyID.HasValue Then
            ddlPassPossessionToStateProperty.SelectedValue = CStr(exec.PunishmentFines.PassPossessionToStatePropertyID)
        End If
        txtJudicialExpenciesDetails.Text = exec.PunishmentFines.JudicialExpenciesDetails
        If exec.PunishmentFines.JudicialExpenciesSituationID.HasValue Then
            ddlJudicialExpenciesSituation.SelectedValue = CStr(exec.PunishmentFines.JudicialExpenciesSituationID)
        End If
        ' The payer is shown only when both the lower fees amount and its payer flag exist. If
        ' either is missing, both checkboxes keep their previous state.
        If exec.PunishmentFines.LowerFees.HasValue Then
            If exec.PunishmentFines.LowerFees_PayableBy.HasValue Then
                ' True means the state pays and False means the defendant pays. Each branch sets
                ' both checkboxes, so exactly one ends up checked.
                If exec.PunishmentFines.LowerFees_PayableBy Then
                    uxConvictionFines_LowerFeesPayableByTheState.Checked = True
                    uxConvictionFines_LowerFeesPayableByDefendant.Checked = False
                Else
                    uxConvictionFines_LowerFeesPayableByDefendant.Checked = True
                    uxConvictionFines_LowerFeesPayableByTheState.Checked = False
                End If
            End If
        End If
    End Sub


#End Region 'Punishments

#Region "Get<> Methods"

    ''' <summary>
    ''' The Get methods reverse the Set direction and copy control values into the Execution passed
    ''' by reference.
    ''' </summary>
    Protected Sub GetPersonDetails(ByRef exec As Execution)
        exec.PersonDetails.AgeCommittedTheOffence = uxPersonDetailsAgeCommitedTheOffenceValue.ValueAsSortN
    End Sub

    Protected Sub GetGeneralInfo(ByRef exec As Execution)

        exec.DateOfRegistration = uxGeneralInfoRegistrationDate.Value
        exec.CommunicationInfo.Minutes = uxGeneralInfoMinutesMinutesValue.Text

        ' Builds a three-state value from the radio buttons: True for the communication date,
        ' False for the session date, and Nothing when neither is checked.
        If uxGeneralInfoStartDateTypeDateOfCommunication.Checked Then
            exec.CommunicationInfo.AttackPeriodStartType = True
        ElseIf uxGeneralInfoStartDateTypeDateOfSession.Checked Then
            exec.CommunicationInfo.AttackPeriodStartType = False
        Else
            exec.CommunicationInfo.AttackPeriodStartType = Nothing
        End If
        exec.CommunicationInfo.DateCommunication = uxGeneralInfoDateOfCommunicationDateValue.ValueN
        ' CInt requires a numeric selection. An empty or non-numeric SelectedValue raises an
        ' InvalidCastException.
        exec.CommunicationInfo.AttackPeriod_ID = CInt(uxGeneralInfoAttackPeriodList.SelectedValue)
        exec.CommunicationInfo.DateOfResendingTheDecision = uxGeneralInfoResedingCommuncationDateValue.ValueN
        exec.CommunicationInfo.DateWhenTheDecisionBecameFinal = uxGeneralInfoFinalJudgmentDateValue.ValueN
        exec.CommunicationInfo.DateWhenTheDecisionBecameFinalOther = uxGeneralInfoFinalJudgmentDateOtherValue.ValueN
        ' Has the same numeric-selection requirement as the attack period list.
        exec.CommunicationInfo.JudgmentBecameFinalType_ID = CInt(uxGeneralInfoFinalJudgmentTypeList.SelectedValue)
        exec.CommunicationInfo.DateOfConfirmationOfDesicionCommunication = uxGeneralInfoProofOfNotificationDate.ValueN
    End Sub

    ''' <summary>
    ''' Copies the closing tab into ClosingInfo. The checkbox values are stored as plain Booleans.
    ''' </summary>
    Protected Sub GetClosingInfo(ByRef exec As Execution)

        exec.ClosingInfo.Mention = uxClosingInfoMentionValue.Text
        exec.ClosingInfo.HasAmnesty = uxClosingInfoIsAmnesty.Checked
        exec.ClosingInfo.HasPardon = uxClosingInfoIsPardoned.Checked
        ' The responsible judicator list must hold a numeric selection for CInt to succeed.
        exec.ClosingInfo.ResponsiblyJudicator_ID = CInt(uxClosingInfoResponsibleJudecatorList.SelectedValue)
        exec.ClosingInfo.IsClosed = uxClosingInfoIsClosedValue.Checked
        exec.ClosingInfo.ClosingComments = uxClosingInfoClosingCommentsValue.Text
    End Sub

#End Region 'Get<> Methods

#End Region 'Procedures

End Class
