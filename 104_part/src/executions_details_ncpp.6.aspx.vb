' Handles editing of one penal execution record on a web page. The modify button runs ValidateGUI,
' reloads the stored execution, copies each form tab into it through the Get* helpers and saves it
' in one SQL transaction, then recalculates alerts. The object-details button validates the
' selected legal-framework object through its user control and IsObjectSolutionValid, saves the
' control, calls a stored procedure and then SaveObjectMeasures. CheckExecutionIDExistance checks
' the requested id against the current department and sets both IsIDValid and the hidden
' id_execution field, which the modify handler later reads. The validation methods report each
' failure through utils helpers that are given a shared result flag, and the method results depend
' on those flags.
Imports System.Data.SqlClient
Imports Resources
Imports ECRIS.Court.Entities
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities.Executions
Imports ECRIS.Court.BusinessLogic.Executions


Partial Class Executions_Details_ncpp
    Inherits PageBase

#Region "EVENTS"

    ''' <summary>
    ''' The method updates the execution
    ''' </summary>
    Protected Sub uxButtonModify_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxButtonModify.Click


        ' Saving needs both an authorised user and the page action "modifica"; otherwise the
        ' handler returns without any message.
        If Not security_user_is_authorised OrElse Not actiune = "modifica" Then
            Return
        End If

        ' Scroll restoration is turned off before validation, so it is already off on the postback
        ' when validation fails.
        MaintainScrollPositionOnPostBack = False

        ' ValidateGUI runs every check and shows its errors; when it returns False nothing is
        ' loaded or saved.
        Dim IsValid As Boolean = ValidateGUI()

        If IsValid Then
            MaintainScrollPositionOnPostBack = False

            Dim connection As SqlConnection
            Dim transaction As SqlTransaction

            'INSERT SI UPDATE
            Dim currentExecution As New Execution(CLng(id_execution.Value))
            ' The hidden id_execution field must hold a numeric id, which
            ' CheckExecutionIDExistance stores there. The record is loaded first so that fields
            ' the form helpers do not set keep their stored values.
            currentExecution.Load()

            ' Each helper copies one tab of the form into the loaded execution before anything is
            ' written.
            GetPersonDetails(currentExecution)
            GetGeneralInfo(currentExecution)
            GetClosingInfo(currentExecution)
            GetExecutionPunishmentDataAndState(currentExecution)
            GetMainPunishmentDetails(currentExecution)
            GetSecondaryPunishmentDetails(currentExecution)
            GetPunishmentFines(currentExecution)

            ' The confirmation-of-beginning fields and the start-of-execution date are copied
            ' directly here instead of through a helper.
            currentExecution.ConfirmationOfBegining_Date = uxConvictionConfirmation_DateOfReceiving.ValueN
            currentExecution.ConfirmationOfBegining_Number = uxConvictionConfirmation_DocumentNumber.Text
            currentExecution.ConfirmationOfBegining_Institution = Utilities.GetValueAsInt(uxConvictionConfirmation_Institution.SelectedValue)

            'tab data inceperii executarii
            currentExecution.DateOfStartOfExecution = uxDateOfStartOfExecution.ValueN

            ' The connection is opened only after validation and form copying, so failures in
            ' those steps never leave a transaction open.
            connection = New SqlConnection(CStr(Utilities.ConnectionString))
            connection.Open()
            transaction = connection.BeginTransaction("MyTrans")

            Try
                ' Update reports success with 0. Any other value is treated as a failure and
                ' rolled back in the Else branch.
                Dim outcome As Integer = currentExecution.Update(transaction)

                If outcome = 0 Then
                    ' The transaction is committed and the connection closed before alerts are
                    ' recalculated. An alert failure therefore cannot undo the saved execution; it
                    ' only adds an error message next to the success message.
                    transaction.Commit()
                    connection.Close()
                    WriteInfoMessage(Resources.GlobalResources.The_execution_is_saved_successfully)

                    'recalculate all the little alerts:
                    Try
                        ' Runs after the connection is closed, so it is not part of the saved
                        ' transaction.
                        currentExecution.CalculateAlerts()

                    Catch ex As Exception
                        WriteErrorMessage(Resources.GlobalResources.Error_While_calculating_alesrts)
                    End Try


                Else
                    WriteErrorMessage(Resources.GlobalResources.The_execution_is_not_saved)
                    transaction.Rollback()
                    connection.Close()
                End If

            Catch ex As Exception

                ' The exception text is appended to the user-facing message.
                WriteErrorMessage(Resources.GlobalResources.The_execution_is_not_saved & "ERROARE:" & ex.Message)
                ' Rollback and close have their own Try because they can throw themselves, for
                ' example if the exception was raised after the commit. Such errors are swallowed
                ' so the first message stays the one shown.
                Try
                    transaction.Rollback()
                    connection.Close()
                Catch ex1 As Exception

                End Try

            End Try

        End If
    End Sub


    ''' <summary>
    ''' Saves the details of the legal-framework object selected in uxJFObjectFrameworkDetails, then
    ''' its solution and measures.
    ''' </summary>
    Protected Sub uxJFSaveObjectDetailsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxJFSaveObjectDetailsButton.Click

        MaintainScrollPositionOnPostBack = False

        ' Unlike the modify handler, this handler checks only authorisation and not the page
        ' action.
        If Not security_user_is_authorised Then Return

        ' An object id below 1 means no object is selected in the legal framework list.
        If uxJFObjectFrameworkDetails.ExecutionParentObject_ID < 1 Then
            WriteErrorMessage("Selectaţi întâi un obiect din lista încadrărilor juridice")
            Return
        End If

        Dim IsValid As Boolean

        ' AndAlso short-circuits, so IsObjectSolutionValid runs, and shows its messages, only when
        ' the control's own validation passes.
        If uxJFObjectFrameworkDetails.IsValid() AndAlso Me.IsObjectSolutionValid() Then
            IsValid = True
        Else
            IsValid = False
        End If

        ' The control saves its data before the stored procedure runs, and that save has no result
        ' checked here. If the procedure then fails, the control's data remains saved.
        If IsValid Then
            'save the data
            uxJFObjectFrameworkDetails.SaveData()

            'save object solutions
            Dim cc As New CStoredProcSQL(Me, "Executions_Penal_ObjectSolution_Modify")
            ' Registers the return value so that Run can hand it back as retval.
            cc.AddRetVal()

            cc.AddBigIntAsID("object_id", uxJFObjectFrameworkDetails.ExecutionParentObject_ID)
            cc.AddVarCharNotEmpty("SolutionText", uxJFObjectSolutionTypeFreeTxt_Value.Text, 255)
            cc.AddIntAsID("N_TypeOfSolution_ID", uxJFObjectSolutionTypesList_Value.SelectedValue)

            ' The period texts were already checked by IsObjectSolutionValid; GetValidPeriodValue
            ' converts them for the SmallInt parameters.
            cc.AddSmallInt("ImprisonmentDays", utils.GetValidPeriodValue(uxJFObjectPunishmentPrisonDays.Text))

            cc.AddSmallInt("ImprisonmentMonths", utils.GetValidPeriodValue(uxJFObjectPunishmentPrisonMonths.Text))

            cc.AddSmallInt("ImprisonmentYears", utils.GetValidPeriodValue(uxJFObjectPunishmentPrisonYears.Text))

            cc.AddMoney("Fine", utils.GetMoneyValueAsDecimal(uxJFObjectPunishmentMoneyAmmount.Text))
            cc.AddIntAsID("FineCurrency_ID", uxJFObjectPunishmentMoneyCurrency.SelectedValue)
            ' The three enable flags are always sent as False, and the administrative fine and its
            ' currency are always sent as DBNull.
            cc.AddBoolean("IsImprisonmentEnabled", False)
            cc.AddBoolean("IsFineEnabled", False)

            cc.AddBoolean("IsAdministrativeFineEnabled", False)
            cc.AddMoney("AdministrativeFine", System.DBNull.Value)
            cc.AddIntAsID("AdministrativeFineCurrency_ID", System.DBNull.Value)

            cc.AddVarCharNotEmpty("ChangeComments", uxJFObjectChangeCommentsTxt.Text, 255)

            ' FineDays is sent as Int, while the prison periods above are sent as SmallInt.
            cc.AddInt("FineDays", utils.GetValidPeriodValue(uxJFObjectPunishmentDays.Text))

            cc.AddDecimal("FineFactor", utils.GetMoneyValueAsDecimal(uxJFObjectPunishmentFactor.Text))

            'Measurements types
            cc.AddIntAsID("EducationalMeasureTypeID", uxJFObjectPunishmentMeasureType.SelectedValue)

            Dim retval As Integer
            retval = cc.Run()

            ' Measures are saved only when the procedure returns 0. The success message needs both
            ' the procedure and SaveObjectMeasures to return 0.
            If retval = 0 Then
                retval = SaveObjectMeasures()

                If retval = 0 Then
                    WriteInfoMessage(GlobalResources.execution_object_saved_succesfully)
                Else
                    WriteErrorMessage(GlobalResources.execution_object_details_not_saved)
                End If

            Else
                WriteErrorMessage(GlobalResources.execution_object_details_not_saved)
            End If

        End If

    End Sub


#End Region

#Region "METHODS"

    ''' <summary>
    ''' Checks the id_execution request value, which Request.Params looks up across the query
    ''' string, form, cookies and server variables. Three cases fail: the value is missing, it is
    ''' not a Long, or no row in v_Executions_Penal_FlatData matches both the id and the current
    ''' department. For example "abc" fails TryParse, so IsIDValid becomes False and the hidden
    ''' field is cleared. A valid value is copied into the hidden field for later postbacks.
    ''' </summary>
    Private Function CheckExecutionIDExistance() As Boolean

        Dim execution_number As String = Request.Params("id_execution")
        Dim executionId As Long = 0

        ' OrElse short-circuits, so the database is queried only for a value that parses as a
        ' Long. The query parameter is given the raw request string, not the parsed number.
        If String.IsNullOrEmpty(execution_number) OrElse Not Long.TryParse(execution_number, executionId) OrElse Utilities.IsNullValue(GetScalarValue("SELECT TOP 1 ExecutionNumber FROM v_Executions_Penal_FlatData WHERE id_execution=@id AND Department_ID=@department_id", New SqlParameter("id", execution_number), New SqlParameter("department_id", Utilities.Department_id)), True) Then

            WriteErrorMessage("Execution does not exist!")
            Me.IsIDValid = False
            id_execution.Value = ""
        Else
            Me.IsIDValid = True
            id_execution.Value = execution_number
        End If
        Return Me.IsIDValid

    End Function

    ''' <summary>
    ''' Runs every form check without stopping at the first error, so all messages are shown
    ''' together. The result is False if the main flag or any of the four separate date-format flags
    ''' is False.
    ''' </summary>
    Private Function ValidateGUI() As Boolean

        Dim bResult As Boolean = True

        'convert the session date for when the session had place into
        Dim dtDateOfSessionValue As Date
        ' An empty session date becomes Date.MinValue, so the later "earlier than the session"
        ' comparisons can never fail. Non-empty text must be parseable by Convert.ToDateTime in
        ' the current culture, otherwise it throws.
        If uxGeneralInfoDateOfSessionValue.Text.Length = 0 Then
            dtDateOfSessionValue = Date.MinValue
        Else
            dtDateOfSessionValue = Convert.ToDateTime(uxGeneralInfoDateOfSessionValue.Text)
        End If


        ' These format checks write to the main flag bResult directly, unlike the later date
        ' checks.
        utils.ValidateGuiDateTime(bResult, uxConvictionMainPunish_DateStartOfSupervision, uxConvictionMainPunish_DateStartOfSupervisionLabel, Resources.GlobalResources.The_date_for_the_start_of_the_supervision_period_is_invalid)
        utils.ValidateGuiDateTime(bResult, uxConvictionMainPunish_DateEndOfSupervision, uxConvictionMainPunish_DateEndOfSupervisionLabel, Resources.GlobalResources.The_date_for_the_end_of_the_supervision_period_is_invalid)
        utils.ValidateGuiDateTime(bResult, uxGeneralInfoRegistrationDate, uxGeneralInfoRegistrationDateLabel, Resources.GlobalResources.The_date_of_the_registration_of_the_dossier_is_invalid)
        'convert date
        If uxGeneralInfoRegistrationDate.isEmptyStrict Then
            ' The registration date is mandatory in addition to being well formed.
            utils.AddGuiValidationError(bResult, uxGeneralInfoRegistrationDateLabel, Resources.GlobalResources.The_registration_date_is_mandatory_field)
        End If


        'include confirmation date if null
        utils.ValidateGuiDateTime(bResult, uxConvictionConfirmation_DateOfReceiving, uxConvictionConfirmation_DateOfReceivingLabel, "Data 'Confirmarea începerii executării...' este invalidă ")

        'Validate the dates fro thegeneral info tab
        If uxGeneralInfoStartDateTypeDateOfCommunication.Checked Then
            ' The communication date is required only when the communication date is chosen as the
            ' start-date type.
            If uxGeneralInfoDateOfCommunicationDateValue.isEmptyStrict() Then
                utils.AddGuiValidationError(bResult, uxGeneralInfoDateOfCommunicationDateLabel, Resources.GlobalResources.No_empty_communication_date)
            Else
                utils.ValidateGuiDateTime(bResult, uxGeneralInfoDateOfCommunicationDateValue, uxGeneralInfoDateOfCommunicationDateLabel, Resources.GlobalResources.The_date_of_communication_of_the_solution_is_invalid)
                ' And does not short-circuit, and bResult may already be False from any earlier
                ' unrelated check. In that case the too-early comparison is skipped, so this error
                ' appears only while no earlier error exists.
                If bResult And uxGeneralInfoDateOfCommunicationDateValue.dDate < dtDateOfSessionValue Then
                    utils.AddGuiValidationError(bResult, uxGeneralInfoDateOfCommunicationDateLabel, Resources.GlobalResources.The_date_of_communication_of_the_solution_is_to_early)
                End If
            End If

        End If

        ' When the session date is chosen as the start-date type, the session date text must not
        ' be empty. This reuses the communication-date message.
        If uxGeneralInfoStartDateTypeDateOfSession.Checked AndAlso String.IsNullOrEmpty(uxGeneralInfoDateOfSessionValue.Text) Then
            utils.AddGuiValidationError(bResult, uxGeneralInfoDateOfSessionLabel, Resources.GlobalResources.No_empty_communication_date)

        End If

        ' A separate flag per date means a badly formed date skips its comparison with the session
        ' date. That flag still makes the method return False on its last line.
        Dim bResendIsValid As Boolean = True 'if false do not check if the  date fits the session interval...
        utils.ValidateGuiDateTime(bResendIsValid, uxGeneralInfoResedingCommuncationDateValue, uxGeneralInfoResedingCommuncationDateLabel, Resources.GlobalResources.The_date_of_reseding_the_decision_is_invlaid)
        ' Only a present, well-formed resend date is compared. For example, with a session on 10
        ' March, a resend date of 5 March adds the too-early error.
        If Not uxGeneralInfoResedingCommuncationDateValue.isEmptyStrict And bResendIsValid And uxGeneralInfoResedingCommuncationDateValue.dDate < dtDateOfSessionValue Then
            utils.AddGuiValidationError(bResult, uxGeneralInfoResedingCommuncationDateLabel, Resources.GlobalResources.The_date_of_reseding_the_decision_is_to_early)
        End If

        Dim bProofOfNotificationIsValid As Boolean = True 'if false do not check if the  date fits the session interval...
        utils.ValidateGuiDateTime(bProofOfNotificationIsValid, uxGeneralInfoProofOfNotificationDate, uxGeneralInfoProofOfNotificationDateLabel, Resources.GlobalResources.The_date_for_the_proof_invalid)
        If Not uxGeneralInfoProofOfNotificationDate.isEmptyStrict And bProofOfNotificationIsValid And uxGeneralInfoProofOfNotificationDate.dDate < dtDateOfSessionValue Then
            utils.AddGuiValidationError(bResult, uxGeneralInfoProofOfNotificationDateLabel, Resources.GlobalResources.The_date_for_the_proof_is_to_early)
        End If

        'validates date of the final judgment
        Dim bFinalIsValid As Boolean = True 'if false do not check if the  date fits the session interval...
        utils.ValidateGuiDateTime(bFinalIsValid, uxGeneralInfoFinalJudgmentDateValue, uxGeneralInfoFinalJudgmentDateLabel, Resources.GlobalResources.The_date_final_invalid)
        If Not uxGeneralInfoFinalJudgmentDateValue.isEmptyStrict And bFinalIsValid And uxGeneralInfoFinalJudgmentDateValue.dDate < dtDateOfSessionValue Then
            utils.AddGuiValidationError(bResult, uxGeneralInfoFinalJudgmentDateLabel, Resources.GlobalResources.The_date_final_invalid_is_to_early)
        End If

        ' The second final-judgment date reuses bFinalIsValid. If the first date is malformed, the
        ' comparison for this one is skipped too; either format error makes the result False.
        utils.ValidateGuiDateTime(bFinalIsValid, uxGeneralInfoFinalJudgmentDateOtherValue, uxGeneralInfoFinalJudgmentDateOtherLabel, Resources.GlobalResources.The_date_final_invalid)
        If Not uxGeneralInfoFinalJudgmentDateOtherValue.isEmptyStrict And bFinalIsValid And uxGeneralInfoFinalJudgmentDateOtherValue.dDate < dtDateOfSessionValue Then
            utils.AddGuiValidationError(bResult, uxGeneralInfoFinalJudgmentDateOtherLabel, Resources.GlobalResources.The_date_final_invalid_is_to_early)
        End If

        'validates the Date of the start of the Execution
        Dim bExecutionIsValid As Boolean = True 'if false do not check if the  date fits the session interval...
        ' The start of execution follows the same rule: it is optional, but if present it must be
        ' well formed and not earlier than the session date.
        utils.ValidateGuiDateTime(bExecutionIsValid, uxDateOfStartOfExecution, uxDateOfStartOfExecutionLabel, Resources.GlobalResources.The_date_execution_invalid)
        If Not uxDateOfStartOfExecution.isEmptyStrict And bExecutionIsValid And uxDateOfStartOfExecution.dDate < dtDateOfSessionValue Then
            utils.AddGuiValidationError(bResult, uxDateOfStartOfExecutionLabel, Resources.GlobalResources.The_date_execution_is_to_early)
        End If

        'validates the punishment deduction
        If dtPunishmentResultDeductionStartDate.dDate > Date.MinValue AndAlso dtPunishmentResultDeductionEndDate.dDate > Date.MinValue _
            AndAlso dtPunishmentResultDeductionEndDate.dDate < dtPunishmentResultDeductionStartDate.dDate Then

            ' The deduction interval is checked only when both dates are set (later than
            ' Date.MinValue). Only an end date before the start date is flagged.
            utils.AddGuiValidationError(bResult, lblPunishmentResultDeductionTitle, ("Intervalul de deducere din pedeapsă nu este definit cronologic."))
        End If

        ' Text limits here mirror the lengths the form accepts. Exceeding one adds an error but
        ' does not stop the remaining checks.
        If uxJFPunishmentResultDeductionInfo.Text.Length > 200 Then
            utils.AddGuiValidationError(bResult, lblPunishmentResultDeductionTitle, "Informațiile despre deducerea din pedeapsă nu pot depăși 200 caractere.")
        End If

        'for conditional measures:
        Dim iTypeOfPunishmentExecution As Integer = CInt(uxConvictionMainPunish_WayOfExecutionList.SelectedValue)

        ' CInt needs a numeric selected value. A value of 0 or below means no way of execution is
        ' chosen, which sends control to the Else branch.
        If iTypeOfPunishmentExecution > 0 Then 'something is chosen
            If iTypeOfPunishmentExecution = 5 Or iTypeOfPunishmentExecution = 6 Or iTypeOfPunishmentExecution = 9 Then
                If txtObligationsModifications.Text.Length > 200 Then
                    utils.AddGuiValidationError(bResult, lblObligationsModifications, "Modificări/încetare obligații nu pot depăși 200 caractere.")
                End If
            End If

            ' AndAlso binds tighter than Or, so this reads (5 or 6 with more than 400 chars) or (9
            ' with more than 300). For example, code 9 with 350 chars gives the 300-char error,
            ' while code 6 with 350 chars passes.
            If (iTypeOfPunishmentExecution = 5 Or iTypeOfPunishmentExecution = 6) AndAlso txtObligationsDetail.Text.Length > 400 Or _
               iTypeOfPunishmentExecution = 9 AndAlso txtObligationsDetail.Text.Length > 300 Then
                utils.AddGuiValidationError(bResult, lblObligationsDetail, "Detalii obligații nu pot depăși " & If(iTypeOfPunishmentExecution = 9, "300", "400") & " caractere.")
            End If

            If iTypeOfPunishmentExecution = 5 Or iTypeOfPunishmentExecution = 6 Or iTypeOfPunishmentExecution = 7 Or iTypeOfPunishmentExecution = 9 Or iTypeOfPunishmentExecution = 10 Then
                ' Start after end is flagged only when both dates are set and the code is 5, 6, 7,
                ' 9 or 10.
                If dtStartDate.dDate > Date.MinValue AndAlso dtEndDate.dDate > Date.MinValue AndAlso dtStartDate.dDate > dtEndDate.dDate Then
                    utils.AddGuiValidationError(bResult, lblStartDate, "Data începerii nu poate fi mai mare decât data încheierii (expirării).")
                End If
            End If

            If iTypeOfPunishmentExecution = 7 Or iTypeOfPunishmentExecution = 10 Or iTypeOfPunishmentExecution = 9 Then
                If txtAddressNoConfirmation.Text.Length > 50 Then
                    utils.AddGuiValidationError(bResult, lblAddressNoConfirmation, "Număr adresă confirmare nu poate depăși 50 caractere.")
                End If
            End If
            If iTypeOfPunishmentExecution = 8 Then
                If txtExecutionModeDetails.Text.Length > 300 Then
                    utils.AddGuiValidationError(bResult, lblExecutionModeDetails, "Detalii nu poate depăși 300 caractere.")
                End If
            End If
            If iTypeOfPunishmentExecution = 9 Then
                If txtPersonResponsable.Text.Length > 100 Then
                    utils.AddGuiValidationError(bResult, lblPersonResponsable, "Părinte/Persoană responsabilă nu poate depăși 100 caractere.")
                End If
            End If
            ' The same measure-details text box is limited to 500 chars under code 9 and to 400
            ' under code 10 below.
            If iTypeOfPunishmentExecution = 9 Then
                If txtPunishmentMeasureDetails.Text.Length > 500 Then
                    utils.AddGuiValidationError(bResult, lblPunishmentMeasureDetails, "Prelungire/Înlocuire măsură educativă nu poate depăși 500 caractere.")
                End If
            End If
            If iTypeOfPunishmentExecution = 10 Then
                If txtPunishmentMeasureDetails.Text.Length > 400 Then
                    utils.AddGuiValidationError(bResult, lblPunishmentMeasureDetails, "Schimbări privind măsurile educative neprivative nu poate depăși 400 caractere.")
                End If
            End If
            ' Code 8 requires the final fine to be filled in.
            If iTypeOfPunishmentExecution = 8 AndAlso uxJFPunishmentResultFinalFineValue.Text.Trim.Length = 0 Then
                utils.AddGuiValidationError(bResult, lbJFPunishmentResultFinalFine, "Pentru alegerea individualizării pedepsei 'executarea amenzii penale' introduceţi amenda penală la pedeapsa finală.")
            End If

            ' Codes 6 and 7 require at least one of years, months or days of the final detention
            ' period.
            If (iTypeOfPunishmentExecution = 7 Or iTypeOfPunishmentExecution = 6) AndAlso _
                uxJFPunishmentResultFinalValueYears.Text.Trim.Length = 0 AndAlso uxJFPunishmentResultFinalValueMonths.Text.Trim.Length = 0 AndAlso uxJFPunishmentResultFinalValueDays.Text.Trim.Length = 0 Then
                utils.AddGuiValidationError(bResult, lbJFPunishmentResultFinalValue, "Pentru alegerea individualizării pedepsei 'executarea pedepsei cu închisoarea în regim de detenţie' sau 'suspendarea sub supraveghere' introduceţi perioada detenţiei la pedeapsa finală.")
            End If

        Else 'nothing is chosen
            ' With no way of execution chosen, a valid final judgment date that is not before the
            ' session date requires a choice. An empty session date is MinValue, so any valid
            ' final date triggers this check.
            If (bFinalIsValid AndAlso Not uxGeneralInfoFinalJudgmentDateValue.isEmptyStrict) And uxGeneralInfoFinalJudgmentDateValue.dDate >= dtDateOfSessionValue Then
                utils.AddGuiValidationError(bResult, lblConvictionMainPunish_WayOfExecutionList, "Selectaţi tipul individualizării pedepsei, deoarece aţi introdus data rămânerii definitive.")
            End If
        End If

        ' This runs for every code, including none chosen: any detention-period text is allowed
        ' only with codes 5, 6 or 7. For example, code 8 with months "3" adds this error.
        If iTypeOfPunishmentExecution <> 7 AndAlso iTypeOfPunishmentExecution <> 6 AndAlso iTypeOfPunishmentExecution <> 5 AndAlso (uxJFPunishmentResultFinalValueYears.Text.Trim.Length > 0 Or uxJFPunishmentResultFinalValueMonths.Text.Trim.Length > 0 Or uxJFPunishmentResultFinalValueDays.Text.Trim.Length > 0) Then
            utils.AddGuiValidationError(bResult, lblConvictionMainPunish_WayOfExecutionList, "Deoarece aţi introdus perioada detenţiei la pedeapsa finală selectaţi la individualizarea pedepsei 'executarea pedepsei cu închisoarea în regim de detenţie', 'suspendarea sub supraveghere' sau 'amânarea aplicării pedepsei'.")
        End If

        ' A final fine is allowed only with code 8 or 5; with no type chosen (0) it is also
        ' flagged.
        If uxJFPunishmentResultFinalFineValue.Text.Trim.Length > 0 AndAlso iTypeOfPunishmentExecution <> 8 AndAlso iTypeOfPunishmentExecution <> 5 Then
            utils.AddGuiValidationError(bResult, lblConvictionMainPunish_WayOfExecutionList, "Deoarece aţi introdus amenda penală la pedeapsa finală selectaţi la individualizarea pedepsei 'executarea amenzii penale' sau 'amânarea aplicării pedepsei'.")
        End If

        'validates the length of texts 'Detaliile despre pedeapsa complementara'
        If txtComplementaryPunishmentDetails.Text.Length > 400 Then
            ' Limits on the complementary, accessory and safety-measure detail texts.
            utils.AddGuiValidationError(bResult, lblComplementaryPunishmentDetails, "Detaliile despre pedeapsele complementare nu pot depăși 400 caractere.")
        End If

        If txtParallerPunishmentsDetails.Text.Length > 200 Then
            utils.AddGuiValidationError(bResult, lblParallerPunishmentsDetails, "Detaliile despre pedeapsele accesorii nu pot depăși 200 caractere.")
        End If

        If txtSafetyMeasuresDetails.Text.Length > 1000 Then
            utils.AddGuiValidationError(bResult, lblSafetyMeasuresDetails, "Detaliile despre măsură nu pot depăși 1000 caractere.")
        End If

        If txtSuppressedSafetyMeasuresAmount.Text.Length > 200 Then
            utils.AddGuiValidationError(bResult, lblSuppressedSafetyMeasures, "Sumele de bani nu pot depăși 200 caractere.")
        End If

        If txtSuppressedSafetyMeasuresPossessions.Text.Length > 800 Then
            utils.AddGuiValidationError(bResult, lblSuppressedSafetyMeasures, "Bunurile confiscate nu pot depăși 800 caractere.")
        End If

        If txtSafetyMeasuresModifications.Text.Length > 800 Then
            utils.AddGuiValidationError(bResult, lblSafetyMeasuresModifications, "Modificările la măsura de siguranţă nu pot depăși 800 caractere.")
        End If

        'validates the amount of text in text fields 
        If uxConvictionFines_AnulareActe.Text.Length > 1000 Then
            ' Limits on the civil-amends, fees and possessions detail texts. Each one adds its own
            ' message next to its label.
            utils.AddGuiValidationError(bResult, lblAnulareActe, "Detaliile despre anulare acte art 348CPP/580NCPP nu pot depăși 1000 caractere.")
        End If
        If txtAmendsToPayDetails.Text.Length > 400 Then
            utils.AddGuiValidationError(bResult, lblAmendsToPay, "Detaliile despre despăgubiri civile de încasat nu pot depăși 400 caractere.")
        End If
        If txtAmendsToRecieveDetails.Text.Length > 400 Then
            utils.AddGuiValidationError(bResult, lblAmendsToRecieve, "Detaliile despre despăgubiri civile de achitat nu pot depăși 400 caractere.")
        End If

        If txtAmendsForTheStateDetails.Text.Length > 400 Then
            utils.AddGuiValidationError(bResult, lblAmendsForTheState, "Detaliile despre despăgubiri civile către stat nu pot depăși 400 caractere.")
        End If

        If txtLawyerFeesDetails.Text.Length > 400 Then
            utils.AddGuiValidationError(bResult, lblLawyerFees, "Detaliile despre onorarii de avocat nu pot depăși 400 caractere.")
        End If

        If txtReturningPossessions.Text.Length > 400 Then
            utils.AddGuiValidationError(bResult, lblReturningPossessions, "Detaliile despre restituire bunuri nu pot depăși 400 caractere.")
        End If

        If txtJudicialExpenciesDetails.Text.Length > 300 Then
            utils.AddGuiValidationError(bResult, lblJudicialExpenciesDetails, "Detaliile despre trecerea bunului în proprietatea statului nu pot depăși 300 caractere.")
        End If

        ' The main flag is combined with the four date-format flags, which were kept separate only
        ' to control the session-date comparisons.
        Return bResult And bResendIsValid And bProofOfNotificationIsValid And bFinalIsValid And bExecutionIsValid

    End Function

    ''' <summary>
    ''' Checks the object-solution inputs that the save handler converts: prison days, months and
    ''' years must be valid periods, and the fine must be a valid money value. Errors are added
    ''' without a label control, and all four checks run before the combined result is returned.
    ''' </summary>
    Private Function IsObjectSolutionValid() As Boolean

        Dim bResult As Boolean = True

        If Not utils.IsValidPeriodValue(uxJFObjectPunishmentPrisonDays.Text) Then
            utils.AddGuiValidationError(bResult, Resources.GlobalResources.Invalid_Value_for_Object_solution_Days_field)
        End If

        If Not utils.IsValidPeriodValue(uxJFObjectPunishmentPrisonMonths.Text) Then
            utils.AddGuiValidationError(bResult, Resources.GlobalResources.Invalid_Value_for_Object_solution_Months_field)
        End If

        If Not utils.IsValidPeriodValue(uxJFObjectPunishmentPrisonYears.Text) Then
            utils.AddGuiValidationError(bResult, Resources.GlobalResources.Invalid_Value_for_Object_solution_Years_field)
        End If

        If Not utils.IsValidMoneyValue(uxJFObjectPunishmentMoneyAmmount.Text) Then
            utils.AddGuiValidationError(bResult, Resources.GlobalResources.Invalid_Value_for_Object_solution_Fine_field)
        End If

        Return bResult

    End Function

#End Region

End Class
