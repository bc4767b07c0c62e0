' Backs an execution details page: it confirms that the requested execution exists in the user's
' department, validates the form's dates and punishment values, starts transfers to other bodies
' and switches between two panels. CheckExecutionIDExistance writes the checked id into
' id_execution.Value. The merge redirect and every transfer handler then read it back from there.
' Destination institutions for sending an execution come from a list kept in session, which the
' send handler searches by the values of the checked items. The validation methods pass a running
' Boolean to utils helpers, so every check still runs after an earlier failure.
Imports System.Web.UI.WebControls
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities

Partial Public Class Executions_Details
    Inherits PageBase

    ''' <summary>
    ''' Accepts the id from Request.Params only if it parses as a Long and the flat view holds a row
    ''' with that id for the current department. Otherwise it reports an error, sets IsIDValid to
    ''' False and clears id_execution.Value. For example, "abc" fails the parse, and "42" with no
    ''' row in this department fails the lookup.
    ''' </summary>
    Private Function CheckExecutionIDExistance() As Boolean

        Dim requestParamsValText As String = Request.Params("id_execution")
        Dim requestParamsValInt As Long = 0

        If Not String.IsNullOrEmpty(requestParamsValText) AndAlso Long.TryParse(requestParamsValText, requestParamsValInt) Then
            ' The Department_ID filter makes an execution that belongs to another department look
            ' the same as one that does not exist.
            If Utilities.IsNullValue(GetScalarValue("SELECT TOP 1 ExecutionNumber FROM v_Executions_Penal_FlatData WHERE id_execution=@id AND Department_ID=@department_id", New SqlClient.SqlParameter("id", requestParamsValText), New SqlClient.SqlParameter("department_id", Utilities.Department_id)), True) Then
                GoTo L_failure
            End If
            ' The raw request text is kept, because later handlers build redirects and transfers
            ' from id_execution.Value.
            IsIDValid = True
            id_execution.Value = requestParamsValText
            Return IsIDValid

        End If
' Reached both by falling through on a missing or non-numeric id and by the jump from a failed
' lookup.
L_failure:
        WriteErrorMessage("Execution does not exist!")
        IsIDValid = False
        id_execution.Value = ""
        Return IsIDValid
    End Function

    ''' <summary>
    ''' Runs every check and collects errors rather than stopping at the first one. Several optional
    ''' dates must not be earlier than the session date, and each is format-checked with its own
    ''' flag so its result can be told apart.
    ''' </summary>
    Private Function ValidateGUI() As Boolean
        Dim validationResult As Boolean = True
        Dim _dateofsession As Date

        If uxGeneralInfoDateOfSessionValue.Text.Length = 0 Then
            ' Nothing for a Date is 01/01/0001. No valid date is earlier than that, so with no
            ' session date every "too early" check below passes.
            _dateofsession = Nothing
        Else
            ' Convert.ToDateTime uses the current culture and throws on text it cannot parse, so a
            ' malformed session date aborts validation before any error is shown.
            _dateofsession = Convert.ToDateTime(uxGeneralInfoDateOfSessionValue.Text)
        End If



        ' The supervision start and end dates are only format-checked. Neither is required, and
        ' they are not compared with each other.
        utils.ValidateGuiDateTime(validationResult, uxConvictionMainPunish_DateStartOfSupervision, uxConvictionMainPunish_DateStartOfSupervisionLabel,
                   Resources.GlobalResources.The_date_for_the_start_of_the_supervision_period_is_invalid)

        utils.ValidateGuiDateTime(validationResult, uxConvictionMainPunish_DateEndOfSupervision, uxConvictionMainPunish_DateEndOfSupervisionLabel,
                   Resources.GlobalResources.The_date_for_the_end_of_the_supervision_period_is_invalid)


        'Start, OLD
        utils.ValidateGuiDateTime(validationResult, uxGeneralInfoRegistrationDate, uxGeneralInfoRegistrationDateLabel,
                                   Resources.GlobalResources.The_date_of_the_registration_of_the_dossier_is_invalid)

        ' Adds a mandatory-field error on top of the format check above, so a blank registration
        ' date is always rejected.
        If uxGeneralInfoRegistrationDate.isEmptyStrict Then _
                utils.AddGuiValidationError(validationResult, uxGeneralInfoRegistrationDateLabel, Resources.GlobalResources.The_registration_date_is_mandatory_field)


        utils.ValidateGuiDateTime(validationResult, uxConvictionConfirmation_DateOfReceiving, uxConvictionConfirmation_DateOfReceivingLabel,
                           "Data 'Confirmarea începerii executării...' este invalidă ")

        '******* Obligatoriu ^n RO trebuie completat una din valorile finale 

        If uxConvictionMainPunish_WayOfExecutionList.SelectedIndex > 0 And
            String.IsNullOrEmpty(uxJFPunishmentResultFinalValueYears.Text) And
            String.IsNullOrEmpty(uxJFPunishmentResultFinalValueMonths.Text) And
            String.IsNullOrEmpty(uxJFPunishmentResultFinalValueDays.Text) And
            String.IsNullOrEmpty(uxJFPunishmentResultFinalFineValue.Text) Then
            ' When any way of execution other than the first list entry is chosen, at least one
            ' final value (years, months, days or fine) must be filled in. The error is attached
            ' to the registration date label.
            utils.AddGuiValidationError(validationResult, uxGeneralInfoRegistrationDateLabel, Resources.GlobalResources.PunishmentResultFinalValue_Mandatory)
        End If
        'initial context OLD
        If uxGeneralInfoStartDateTypeDateOfCommunication.Checked Then
            ' A communication date is required only when the start-date type is the date of
            ' communication.
            If uxGeneralInfoDateOfCommunicationDateValue.isEmptyStrict Then
                utils.AddGuiValidationError(validationResult, uxGeneralInfoDateOfCommunicationDateLabel, Resources.GlobalResources.No_empty_communication_date)
            Else
                utils.ValidateGuiDateTime(validationResult, uxGeneralInfoDateOfCommunicationDateValue, uxGeneralInfoDateOfCommunicationDateLabel,
                     Resources.GlobalResources.The_date_of_communication_of_the_solution_is_invalid)
                ' This comparison runs only while validationResult is still True. For example, a
                ' missing registration date earlier in the method means a communication date
                ' before the session is not reported as too early.
                If validationResult And uxGeneralInfoDateOfCommunicationDateValue.dDate < _dateofsession Then
                    utils.AddGuiValidationError(validationResult, uxGeneralInfoDateOfCommunicationDateLabel,
                                                Resources.GlobalResources.The_date_of_communication_of_the_solution_is_to_early)
                End If
            End If
        End If

        If uxGeneralInfoStartDateTypeDateOfSession.Checked Then
            If String.IsNullOrEmpty(uxGeneralInfoDateOfSessionValue.Text) Then
                ' The session date must be present when the start-date type is the session date.
                ' Its format is already covered by the Convert.ToDateTime call at the top.
                utils.AddGuiValidationError(validationResult, uxGeneralInfoDateOfSessionLabel, Resources.GlobalResources.No_empty_communication_date)
            End If
        End If

        'end initial context

        Dim validationResultPart2 As Boolean


        ' The resending date is optional. Its own flag ensures the "too early" test runs only when
        ' that date is present and well formed, while the too-early error itself goes into
        ' validationResult.
        validationResultPart2 = True
        utils.ValidateGuiDateTime(validationResultPart2, uxGeneralInfoResedingCommuncationDateValue, uxGeneralInfoResedingCommuncationDateLabel,
                                        Resources.GlobalResources.The_date_of_reseding_the_decision_is_invlaid)
        If Not uxGeneralInfoResedingCommuncationDateValue.isEmptyStrict And
            validationResultPart2 And uxGeneralInfoResedingCommuncationDateValue.dDate < _dateofsession Then
            utils.AddGuiValidationError(validationResult, uxGeneralInfoResedingCommuncationDateLabel, Resources.GlobalResources.The_date_of_reseding_the_decision_is_to_early)
        End If
        Dim validationResultPart3 As Boolean
        validationResultPart3 = True
        ' Follows the same pattern for the proof of notification date: an empty value skips both
        ' the comparison and any earlier-than-session error.
        utils.ValidateGuiDateTime(validationResultPart3, uxGeneralInfoProofOfNotificationDate, uxGeneralInfoProofOfNotificationDateLabel,
                                Resources.GlobalResources.The_date_for_the_proof_invalid)
        If Not uxGeneralInfoProofOfNotificationDate.isEmptyStrict And
            validationResultPart3 And uxGeneralInfoProofOfNotificationDate.dDate < _dateofsession Then
            utils.AddGuiValidationError(validationResult, uxGeneralInfoProofOfNotificationDateLabel, Resources.GlobalResources.The_date_for_the_proof_is_to_early)
        End If
        Dim validationResultPart4 As Boolean
        validationResultPart4 = True
        utils.ValidateGuiDateTime(validationResultPart4, uxGeneralInfoFinalJudgmentDateValue, uxGeneralInfoFinalJudgmentDateLabel,
                           Resources.GlobalResources.The_date_final_invalid)
        If Not uxGeneralInfoFinalJudgmentDateValue.isEmptyStrict And
            validationResultPart4 And uxGeneralInfoFinalJudgmentDateValue.dDate < _dateofsession Then
            utils.AddGuiValidationError(validationResult, uxGeneralInfoFinalJudgmentDateLabel, Resources.GlobalResources.The_date_final_invalid_is_to_early)
        End If
        ' The second final judgment date shares validationResultPart4. If the first final date is
        ' malformed, the too-early check for this one is skipped as well.
        utils.ValidateGuiDateTime(validationResultPart4, uxGeneralInfoFinalJudgmentDateOtherValue, uxGeneralInfoFinalJudgmentDateOtherLabel,
                           Resources.GlobalResources.The_date_final_invalid)
        If Not uxGeneralInfoFinalJudgmentDateOtherValue.isEmptyStrict And
            validationResultPart4 And uxGeneralInfoFinalJudgmentDateOtherValue.dDate < _dateofsession Then
            utils.AddGuiValidationError(validationResult, uxGeneralInfoFinalJudgmentDateOtherLabel, Resources.GlobalResources.The_date_final_invalid_is_to_early)
        End If

        ' Validare Data si ora incaperii executarii 
        Dim executionDate_valid As Boolean = True
        ' The start-of-execution date has its own flag and is compared with the session date in
        ' the same way as the dates above.
        utils.ValidateGuiDateTime(executionDate_valid, uxDateOfStartOfExecution, uxDateOfStartOfExecutionLabel, _
                                    Resources.GlobalResources.The_date_execution_invalid)

        If uxDateOfStartOfExecution.isEmptyStrict = False And executionDate_valid And _
            uxDateOfStartOfExecution.dDate < _dateofsession Then
            utils.AddGuiValidationError(validationResult, uxDateOfStartOfExecutionLabel, _
                                   Resources.GlobalResources.The_date_execution_is_to_early)
        End If

        ' A single False flag fails the whole form. For example, a malformed proof date leaves
        ' validationResultPart3 False even when every other check passed.
        ValidateGUI = validationResult And validationResultPart2 And validationResultPart3 And
                        validationResultPart4 And executionDate_valid
    End Function

    ''' <summary>
    ''' Checks the object-solution prison period fields and the two money fields through utils.
    ''' Every field is checked, so all relevant messages are added before the result is returned.
    ''' </summary>
    Private Function IsObjectSolutionValid() As Boolean
        Dim result As Boolean = True

        If Not utils.IsValidPeriodValue(uxJFObjectPunishmentPrisonDays.Text) Then
            utils.AddGuiValidationError(result, Resources.GlobalResources.Invalid_Value_for_Object_solution_Days_field)
        End If
        If Not utils.IsValidPeriodValue(uxJFObjectPunishmentPrisonMonths.Text) Then
            utils.AddGuiValidationError(result, Resources.GlobalResources.Invalid_Value_for_Object_solution_Months_field)
        End If
        If Not utils.IsValidPeriodValue(uxJFObjectPunishmentPrisonYears.Text) Then
            utils.AddGuiValidationError(result, Resources.GlobalResources.Invalid_Value_for_Object_solution_Years_field)
        End If
        If Not utils.IsValidMoneyValue(uxJFObjectPunishmentMoneyAmmount.Text) Then
            utils.AddGuiValidationError(result, Resources.GlobalResources.Invalid_Value_for_Object_solution_Fine_field)
        End If
        If Not utils.IsValidMoneyValue(uxJFObjectPunishmentAdminFineAmmount.Text) Then
            utils.AddGuiValidationError(result, Resources.GlobalResources.Invalid_Value_for_Object_solution_Admin_Fine_field)
        End If


        Return result
    End Function

    Protected Sub uxJFMergingButton_Click(sender As Object, e As EventArgs) Handles uxJFMergingButton.Click
        ' Response.Redirect ends the current response by default. If id_execution is empty, the
        ' target page receives an empty id.
        Response.Redirect("Executions_PreviousObjects.aspx?id_execution=" & id_execution.Value)
    End Sub

    ''' <summary>
    ''' Sends a warrant notification for this execution to the chosen prison with the selected
    ''' document. Tracking starts only when sending reports success, and any exception message is
    ''' shown on the status control.
    ''' </summary>
    Protected Sub TransferStatusWarrant_TranferButton_Click(sender As Object, e As EventArgs) Handles TransferStatusWarrant.TranferButton_Click

        Try
            ' Index 0 is the list's prompt entry, so nothing is sent until a real prison is
            ' chosen.
            If uxEVDETInstitutionWarrantNotifDDL.SelectedIndex = 0 Then
                TransferStatusWarrant._SetErrorMessage = "Selectaţi penitenciarul."
                Return
            End If

            Dim warrantSend As New ExecutionWarrantTrasnfer
            If warrantSend.SendWarrantNotification(id_execution.Value, uxEVDETInstitutionWarrantNotifDDL.SelectedValue, uxEVDETWarantDocumentList.SelectedValue) Then
                TransferStatusWarrant.StartTrackingOfNotificationStatus(warrantSend.ID)
            End If
        Catch ex As Exception
            TransferStatusWarrant._SetErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Loads the saved supervision request for this execution and sends it. A ProbationOfficeID
    ''' below 1 means no destination office has been saved, so the user is asked to set one and save
    ''' first.
    ''' </summary>
    Protected Sub TransferStatusControl1_TranferButton_Click(sender As Object, e As EventArgs) Handles TransferStatusControl1.TranferButton_Click

        Try
            Dim sentSupRequest As New SupervisionRequest(id_execution.Value)
            sentSupRequest.Load()

            If sentSupRequest.ProbationOfficeID < 1 Then
                TransferStatusControl1._SetCustomMessage = Resources.GlobalResources.Specify_destination_save_execution
                Return
            End If

            If sentSupRequest.SendSupervisionRequest() Then
                TransferStatusControl1.StartTrackingOfNotificationStatus(sentSupRequest.ID)
            End If
        Catch ex As Exception
            TransferStatusControl1._SetCustomMessage = ex.Message
        End Try
    End Sub

    Protected Sub TransferStatusExecutionSend_TranferButton_Click(sender As Object, e As EventArgs) Handles TransferStatusExecutionSend.TranferButton_Click

        ' SelectedIndex is -1 when nothing is checked, in which case the handler does nothing.
        If (uxSendExecution_InstitutionCheckedList.SelectedIndex > -1) Then
            Dim indexesNew As New List(Of Integer)
            For Each listItem As ListItem In uxSendExecution_InstitutionCheckedList.Items
                If listItem.Selected Then
                    ' The item's string Value is converted implicitly to Integer, which is the id
                    ' matched against DestinationInstitutionsList.
                    indexesNew.Add(listItem.Value)
                End If
            Next
            Dim _transferList As New List(Of ExecutionTransfer)
            Dim _idList As New List(Of Long)
            For Each index As Integer In indexesNew
                Dim transfer As New ExecutionTransfer
                ' Every checked value must match an id in DestinationInstitutionsList. If none
                ' matches, this returns Nothing and that institution is skipped with an error.
                Dim inst As InstitutionDossierInfo = GetInstitutionDossierInfoByID(index)
                If inst Is Nothing Then
                    WriteErrorMessage("Institution does not exist!")
                    Continue For
                End If
                transfer.dest_dossier_national_number = inst.Dossier_National_Number
                transfer.dest_institution_id = inst.Institution_ID
                transfer.dest_institution_name = inst.Institution_name
                transfer.id_execution = id_execution.Value
                _transferList.Add(transfer)
                ' Each transfer is sent as soon as it is built. There is no Try here, so an
                ' exception stops the loop and skips the institutions that remain.
                transfer.SendExecution()
                _idList.Add(transfer.id)
            Next
            ' Tracking is keyed on the execution id rather than the transfer ids, and it starts
            ' even when every checked institution was skipped.
            TransferStatusExecutionSend.StartTrackingOfNotificationStatus(id_execution.Value)


        End If
    End Sub

    ''' <summary>
    ''' Searches linearly and returns the first item with a matching id. It returns Nothing when
    ''' there is no match or the session list is absent.
    ''' </summary>
    Protected Function GetInstitutionDossierInfoByID(ByVal id As Integer) As InstitutionDossierInfo
        For Each item As InstitutionDossierInfo In DestinationInstitutionsList
            If item.id = id Then
                Return item
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The list is kept in session under a fixed key. When the key is absent, the getter returns a
    ''' new empty list that is not stored, so items added to it are lost unless the setter is
    ''' called.
    ''' </summary>
    Protected Property DestinationInstitutionsList() As List(Of InstitutionDossierInfo)
        Get
            If IsNothing(Session.Item("ExecutionsDestinationInstitutionsList")) Then
                Return New List(Of InstitutionDossierInfo)
            Else
                Return CType(Session.Item("ExecutionsDestinationInstitutionsList"), List(Of InstitutionDossierInfo))
            End If
        End Get
        Set(ByVal value As List(Of InstitutionDossierInfo))
            Session.Item("ExecutionsDestinationInstitutionsList") = value
        End Set
    End Property

    Protected Sub butRight1_ServerClick(sender As Object, e As EventArgs) Handles butRight1.ServerClick
        ' The "tab" value in ViewState records that the general panel is showing; the details
        ' panel is hidden.
        ViewState.Item("tab") = "G"
        divGeneral.Visible = True
        divDetalii.Visible = False
    End Sub

    Protected Sub butLeft1_ServerClick(sender As Object, e As EventArgs) Handles butLeft1.ServerClick
        ' Records "D" in ViewState and shows the details panel in place of the general one.
        ViewState.Item("tab") = "D"
        divGeneral.Visible = False
        divDetalii.Visible = True
    End Sub
End Class
