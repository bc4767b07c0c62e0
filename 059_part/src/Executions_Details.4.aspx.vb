' Backs an execution details page by copying values between its controls and an Execution entity,
' saving that entity, deleting it and editing the solution of each legal-framework object. The Get
' methods each read one section of the form into the entity, and SetPunishmentFines pushes the
' fines section the other way. The modify handler loads the stored execution, runs the Get methods
' in sequence, adds the confirmation fields and saves inside a SQL transaction, computing alerts
' only after a commit. The object grid's select command fills the object editor from the database,
' and the object save button writes it back through a stored procedure.
Imports System.Web.UI.WebControls
Imports ECRIS.Court.Controls.WebControls
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities
Imports Resources
Imports System.Data.SqlClient

Partial Class Executions_Details
    Inherits PageBase

    '10.06.2009
    Protected Sub SetPunishmentFines(ByRef exec As Execution)
        'some sort of hack
        'problems with Punishments autopostbacks and controls states from view state versus public properties set by asycn postback

        exec.PunishmentFines.AmendsForTheState.SetValuesToControls(uxConvictionFines_AmendsForTheState, uxConvictionFines_AmendsForTheStateCurrency)
        ' Each amount object writes its value and currency into its own pair of text and currency
        ' controls, the reverse of the matching GetValuesFromControls calls in GetPunishmentFines.
        exec.PunishmentFines.AmendsToPay.SetValuesToControls(uxConvictionFines_AmendsToPay, uxConvictionFines_AmendsToPayCurrency)
        exec.PunishmentFines.AmendsToReceive.SetValuesToControls(uxConvictionFines_AmendsToRecieve, uxConvictionFines_AmendsToRecieveCurrency)
        uxConvictionFines_AnulareActe.Text = exec.PunishmentFines.CancelationAct
        exec.PunishmentFines.JudicialExpensies.SetValuesToControls(uxConvictionFines_JudicialExpencies, uxConvictionFines_JudicialExpenciesCurrency)
        exec.PunishmentFines.LowerFees.SetValuesToControls(uxConvictionFines_LowerFees, uxConvictionFines_LowerFeesCurrency)

        'vezi ca e eronat modelul -= in carcasa de prim nivel - sume modelate ca treiple
        If exec.PunishmentFines.LowerFees.HasValue Then

            ' The payer is read as three states: True ticks the state radio, False ticks the
            ' defendant radio, and a missing value leaves both radios as they already were. The
            ' radios are not cleared in that case.
            If exec.PunishmentFines.LowerFees_PayableBy.HasValue Then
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


    Protected Sub GetPersonDetails(ByRef exec As Execution)
        ' The age at the time of the offence is the only person field read back from the form.
        exec.PersonDetails.AgeCommittedTheOffence = uxPersonDetailsAgeCommitedTheOffenceValue.ValueAsSortN


    End Sub

    Protected Sub GetGeneralInfo(ByRef exec As Execution)
        exec.DateOfRegistration = uxGeneralInfoRegistrationDate.Value
        exec.CommunicationInfo.Minutes = uxGeneralInfoMinutesMinutesValue.Text

        ' The two start-type radios map to True for the communication date, to False for the
        ' session date, and to Nothing when neither is checked. The same pattern is used for the
        ' lower-fees payer.
        If (uxGeneralInfoStartDateTypeDateOfCommunication.Checked) Then
            exec.CommunicationInfo.AttackPeriodStartType = True
        ElseIf (uxGeneralInfoStartDateTypeDateOfSession.Checked) Then
            exec.CommunicationInfo.AttackPeriodStartType = False
        Else
            exec.CommunicationInfo.AttackPeriodStartType = Nothing
        End If

        ' Each ValueN date control supplies its value for the communication dates, so a blank date
        ' control gives an empty date rather than a fixed default.
        exec.CommunicationInfo.DateCommunication = uxGeneralInfoDateOfCommunicationDateValue.ValueN
        exec.CommunicationInfo.AttackPeriod_ID = uxGeneralInfoAttackPeriodList.SelectedValue
        exec.CommunicationInfo.DateOfResendingTheDecision = uxGeneralInfoResedingCommuncationDateValue.ValueN
        exec.CommunicationInfo.DateWhenTheDecisionBecameFinal = uxGeneralInfoFinalJudgmentDateValue.ValueN
        exec.CommunicationInfo.DateWhenTheDecisionBecameFinalOther = uxGeneralInfoFinalJudgmentDateOtherValue.ValueN
        ' Both list IDs come straight from the selected value of their drop-downs.
        exec.CommunicationInfo.JudgmentBecameFinalType_ID = uxGeneralInfoFinalJudgmentTypeList.SelectedValue
        exec.CommunicationInfo.DateOfConfirmationOfDesicionCommunication = uxGeneralInfoProofOfNotificationDate.ValueN

    End Sub

    Protected Sub GetClosingInfo(ByRef exec As Execution)

        ' The closing section is overwritten entirely from the form, including the closed flag, so
        ' unticking the box reopens the record on save.
        exec.ClosingInfo.Mention = uxClosingInfoMentionValue.Text
        exec.ClosingInfo.HasAmnesty = uxClosingInfoIsAmnesty.Checked
        exec.ClosingInfo.HasPardon = uxClosingInfoIsPardoned.Checked
        exec.ClosingInfo.ResponsiblyJudicator_ID = uxClosingInfoResponsibleJudecatorList.SelectedValue
        exec.ClosingInfo.IsClosed = uxClosingInfoIsClosedValue.Checked
        exec.ClosingInfo.ClosingComments = uxClosingInfoClosingCommentsValue.Text

    End Sub

    Protected Sub GetExecutionPunishmentDataAndState(ByRef exec As Execution)

        ' The surcharge panel is made visible every time this runs, whatever values it holds.
        Me.uxJFPunishmentResultSpor.Visible = True

        ' Each of the four result stages (surcharge, deduction, this stage and final) reads years,
        ' months, days, a fine amount and its currency from its own group of five controls.
        exec.PunishmentFinal_Spor.GetValuesFromControls(uxJFPunishmentResultSporValueYears, uxJFPunishmentResultSporValueMonths, uxJFPunishmentResultSporValueDays, uxJFPunishmentResultSporFineValue, uxJFPunishmentResultSporFineCurrency)
        exec.PunishmentFinal_Deduction.GetValuesFromControls(uxJFPunishmentResultDeductionValueYears, uxJFPunishmentResultDeductionValueMonths, uxJFPunishmentResultDeductionValueDays, uxJFPunishmentResultDeductionFineValue, uxJFPunishmentResultDeductionFineCurrency)
        exec.PunishmentFinal_ThisStage.GetValuesFromControls(uxJFPunishmentResultThisStageValueYears, uxJFPunishmentResultThisStageValueMonths, uxJFPunishmentResultThisStageValueDays, uxJFPunishmentResultThisStageFineValue, uxJFPunishmentResultThisStageFineCurrency)
        exec.PunishmentFinal.GetValuesFromControls(uxJFPunishmentResultFinalValueYears, uxJFPunishmentResultFinalValueMonths, uxJFPunishmentResultFinalValueDays, uxJFPunishmentResultFinalFineValue, uxJFPunishmentResultFinalFineCurrency)

    End Sub

    Protected Sub GetMainPunishmentDetails(ByRef exec As Execution)
        exec.PunishmentMainDetails.DateWhenTheSupervisionEnds = uxConvictionMainPunish_DateEndOfSupervision.ValueN
        exec.PunishmentMainDetails.DateWhenTheSupervisionBegins = uxConvictionMainPunish_DateStartOfSupervision.ValueN
        exec.PunishmentMainDetails.MeasuresAboutTheStateOfTheArest_ID = uxConvictionMainPunish_MeasuresAboutTheArestState.SelectedValue
        ' The probation period is read as separate years, months and days controls, with no fine
        ' part.
        exec.PunishmentMainDetails.AttempPeriod.GetValuesFromControls(uxConvictionMainPunish_PeriodOfAttemp_Years, uxConvictionMainPunish_PeriodOfAttemp_Months, uxConvictionMainPunish_PeriodOfAttemp_Days)
        exec.PunishmentMainDetails.WorkPlace = uxConvictionMainPunish_PlaceOfWork.Text
        exec.PunishmentMainDetails.ProbationService_ID = uxConvictionMainPunish_ProbationService.SelectedValue
        exec.PunishmentMainDetails.ReeducationCenter_ID = uxConvictionMainPunish_ReeducationCenters.SelectedValue
        exec.PunishmentMainDetails.RelatedMeasuresAndObligations_IDs = uxConvictionMainPunish_RelatedMeasuresAndObligationsList.SelectedValues
        exec.PunishmentMainDetails.WayOfExecution_ID = uxConvictionMainPunish_WayOfExecutionList.SelectedValue
        ' The way-of-execution ID is compared as text with the hidden field's value. Only for that
        ' one way are the supervision authority and obligations kept. For any other way they are
        ' set to Nothing, so selections left over from an earlier choice are not saved.
        If CStr(exec.PunishmentMainDetails.WayOfExecution_ID) = id_Suspendarea_executarii_pedepsei_sub_supraveghere.Value Then
            exec.PunishmentMainDetails.SupervisionAuthority_ID = uxConvictionMainPunish_SupervisionAuthorityList.SelectedValue
            exec.PunishmentMainDetails.Obligations_IDs = uxConvictionMainPunish_ObligationsList.SelectedValues

        Else
            exec.PunishmentMainDetails.SupervisionAuthority_ID = Nothing
            exec.PunishmentMainDetails.Obligations_IDs = Nothing
        End If

    End Sub

    Protected Sub GetSecondaryPunishmentDetails(ByRef exec As Execution)

        exec.PunishmentSecondaryDetails.EducativeMeasures_ID = uxConvictionSecondPunish_EducativeMeasures.SelectedValue

        ' An empty multi-select is stored as an empty string, not as Nothing.
        If uxConvictionSecondPunish_ComplimentaryPunishments.HasValues Then
            exec.PunishmentSecondaryDetails.ComplimentaryPunishments_IDs = uxConvictionSecondPunish_ComplimentaryPunishments.SelectedValues
        Else
            exec.PunishmentSecondaryDetails.ComplimentaryPunishments_IDs = ""
        End If

        If uxConvictionSecondPunish_ParallerPunishments.HasValues Then
            exec.PunishmentSecondaryDetails.ParallerPunishments_IDs = uxConvictionSecondPunish_ParallerPunishments.SelectedValues
        Else
            exec.PunishmentSecondaryDetails.ParallerPunishments_IDs = ""
        End If


        ' The safety measure action is kept only together with safety measures. When no measure is
        ' selected, the action is cleared even if one is still picked in its list.
        If uxConvictionSecondPunish_SafetyMeasures.HasValues Then
            exec.PunishmentSecondaryDetails.SafetyMeasures_IDs = uxConvictionSecondPunish_SafetyMeasures.SelectedValues
            exec.PunishmentSecondaryDetails.SafetyMeasuresAction_ID = uxConvictionSecondPunish_SafetyMeasuresAction.SelectedValue

        Else
            exec.PunishmentSecondaryDetails.SafetyMeasures_IDs = ""
            exec.PunishmentSecondaryDetails.SafetyMeasuresAction_ID = Nothing
        End If

    End Sub


    Protected Sub GetPunishmentFines(ByRef exec As Execution)

        ' This is the reverse of SetPunishmentFines: each amount object reads its value and
        ' currency from the same control pairs.
        exec.PunishmentFines.AmendsForTheState.GetValuesFromControls(uxConvictionFines_AmendsForTheState, uxConvictionFines_AmendsForTheStateCurrency)
        exec.PunishmentFines.AmendsToPay.GetValuesFromControls(uxConvictionFines_AmendsToPay, uxConvictionFines_AmendsToPayCurrency)
        exec.PunishmentFines.AmendsToReceive.GetValuesFromControls(uxConvictionFines_AmendsToRecieve, uxConvictionFines_AmendsToRecieveCurrency)
        exec.PunishmentFines.CancelationAct = uxConvictionFines_AnulareActe.Text
        exec.PunishmentFines.JudicialExpensies.GetValuesFromControls(uxConvictionFines_JudicialExpencies, uxConvictionFines_JudicialExpenciesCurrency)
        exec.PunishmentFines.LowerFees.GetValuesFromControls(uxConvictionFines_LowerFees, uxConvictionFines_LowerFeesCurrency)


        ' The payer is saved only when a lower-fees amount exists. Otherwise it is forced to
        ' Nothing, so a radio ticked without an amount is ignored.
        If exec.PunishmentFines.LowerFees.HasValue Then
            If uxConvictionFines_LowerFeesPayableByTheState.Checked Then
                exec.PunishmentFines.LowerFees_PayableBy = True
            ElseIf uxConvictionFines_LowerFeesPayableByDefendant.Checked Then
                exec.PunishmentFines.LowerFees_PayableBy = False
            Else
                exec.PunishmentFines.LowerFees_PayableBy = Nothing
            End If
        Else
            exec.PunishmentFines.LowerFees_PayableBy = Nothing
        End If

    End Sub

    Protected Sub uxJFDossierObjectsGrid_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles uxJFDossierObjectsGrid.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            If Not e.Row.DataItem Is Nothing Then
                Dim dr As System.Data.DataRow = DirectCast(e.Row.DataItem, System.Data.DataRowView).Row
            End If

        End If

    End Sub

    Protected Sub uxJFDossierObjectsGrid_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles uxJFDossierObjectsGrid.RowCommand
        ' Paging commands are left to the grid itself.
        If e.CommandName.ToLower = "page" Then Exit Sub

        ' Only link buttons carry an object selection. The hidden ID and name fields are looked up
        ' in the button's parent, which is the same grid row.
        If Not TypeOf (e.CommandSource) Is LinkButton Then Exit Sub

        Dim lbtn As Web.UI.WebControls.LinkButton = TryCast(e.CommandSource, Web.UI.WebControls.LinkButton)

        Dim txtObjectID As Web.UI.WebControls.HiddenField = DirectCast(lbtn.Parent.FindControl("uxJFDossierObjectsGridID"), Web.UI.WebControls.HiddenField)
        Dim txtObjectSimpleName As Web.UI.WebControls.HiddenField = DirectCast(lbtn.Parent.FindControl("uxJFDossierObjectsGridSimpleName"), Web.UI.WebControls.HiddenField)

        If e.CommandName.ToLower = "fsselect" Then

            ' A hidden ID that converts to zero or a negative number loads nothing, and the editor
            ' keeps its previous contents.
            Dim objectID As Long = Utilities.GetValueAsLong(txtObjectID.Value)

            If objectID > 0 Then
                ' The framework details control loads its own data for the object first. The
                ' solution fields are then read from the flat view, filtered by the object ID as a
                ' parameter.
                Me.uxJFObjectFrameworkDetails.SetDataSourceFromDB(objectID)

                Dim sdr As New CSQL_sql(Me)
                sdr.AddBigIntAsID("objectID", objectID)
                sdr.Open("SELECT SolutionText, N_TypeOfSolution_ID, IsImprisonmentEnabled, ImprisonmentDays, ImprisonmentMonths, ImprisonmentYears, IsFineEnabled, Fine, FineCurrency_ID, IsAdministrativeFineEnabled, AdministrativeFine, AdministrativeFineCurrency_ID, ChangeComments FROM v_Executions_Penal_Objects_FlatData WHERE id=@objectID")
                uxJFObjectSolutionTypeFreeTxt_Value.Text = sdr.DaAsString("SolutionText")
                uxJFObjectSolutionTypesList_Value.SelectedValue = sdr.DaAsInt("N_TypeOfSolution_ID")

                ' Prison periods and money amounts go through the utils helpers, which take the
                ' raw database value. Currencies use a currency-specific integer read.
                utils.SetPeriodValueFromDB(sdr.Da("ImprisonmentDays"), uxJFObjectPunishmentPrisonDays)
                utils.SetPeriodValueFromDB(sdr.Da("ImprisonmentMonths"), uxJFObjectPunishmentPrisonMonths)
                utils.SetPeriodValueFromDB(sdr.Da("ImprisonmentYears"), uxJFObjectPunishmentPrisonYears)

                utils.SetMoneyValueFromDB(sdr.Da("Fine"), uxJFObjectPunishmentMoneyAmmount)
                uxJFObjectPunishmentMoneyCurrency.SelectedValue = sdr.DaAsIntAsCurrency("FineCurrency_ID")

                utils.SetMoneyValueFromDB(sdr.Da("AdministrativeFine"), uxJFObjectPunishmentAdminFineAmmount)
                uxJFObjectPunishmentAdminFineCurrency.SelectedValue = sdr.DaAsIntAsCurrency("AdministrativeFineCurrency_ID")

                uxJFObjectChangeCommentsTxt.Text = sdr.DaAsString("ChangeComments")
            End If
        End If
    End Sub

    Protected Sub uxButtonActionsOutgoing_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxButtonActionsOutgoing.Click
        ' Both action buttons open the same actions page for this execution. They differ only in
        ' the mode stored in the session just before the redirect: EDIT here, NOEDIT for incoming.
        Session("ExecutionsActionPageMode") = "EDIT"
        Response.Redirect(String.Format("Executions_Actions.aspx?id_execution={0}", Me.id_execution.Value))
    End Sub

    Protected Sub uxButtonActionsIncomming_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxButtonActionsIncomming.Click
        Session("ExecutionsActionPageMode") = "NOEDIT"
        Response.Redirect(String.Format("Executions_Actions.aspx?id_execution={0}", Me.id_execution.Value))
    End Sub

    Protected Sub uxButtonDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxButtonDelete.Click
        ' Deletion needs an authorised user and the page action "sterge". The stored procedure's
        ' return value of 0 means success, after which the user is sent to the search page.
        If security_user_is_authorised = False Then Exit Sub

        If (actiune = "sterge") Then
            Dim spExecutionDelete As New CStoredProcSQL(Me, "Executions_Penal_Delete")
            spExecutionDelete.AddRetVal()
            spExecutionDelete.AddBigInt("execution_id", id_execution.Value)
            spExecutionDelete.Run()

            If spExecutionDelete.GetRetVal = 0 Then
                WriteInfoMessage(Resources.GlobalResources.Execution_Record_Deleted)
                Response.Redirect("Executions_CreateSearch.aspx", True)
            Else
                WriteErrorMessage(GlobalResources.Failed_to_delete_the_execution_record)
            End If
        End If
    End Sub

    Protected Sub uxButtonModify_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxButtonModify.Click    'save button logic
        If security_user_is_authorised = False Then Exit Sub

        ' Saving needs an authorised user and the page action "modifica", and it runs only when
        ' the whole form validates.
        If (actiune = "modifica") Then

            MaintainScrollPositionOnPostBack = False

            If Me.ValidateGUI() Then

                MaintainScrollPositionOnPostBack = False

                ' The stored execution is loaded first, so any fields not read from this form keep
                ' their stored values. Each Get method then overwrites its own section.
                Dim exec As New Execution(CType(id_execution.Value, Long))

                exec.Load()

                GetPersonDetails(exec)

                GetGeneralInfo(exec)

                GetClosingInfo(exec)

                GetExecutionPunishmentDataAndState(exec)

                GetMainPunishmentDetails(exec)

                GetSecondaryPunishmentDetails(exec)

                GetPunishmentFines(exec)

                ' The confirmation-of-start fields and the start date are copied here directly
                ' rather than through a section method. The institution is converted to an integer
                ' by the utility helper.
                exec.ConfirmationOfBegining_Date = uxConvictionConfirmation_DateOfReceiving.ValueN
                exec.ConfirmationOfBegining_Number = uxConvictionConfirmation_DocumentNumber.Text
                exec.ConfirmationOfBegining_Institution = Utilities.GetValueAsInt(uxConvictionConfirmation_Institution.SelectedValue)
                exec.DateOfStartOfExecution = uxDateOfStartOfExecution.ValueN

                Dim dc As New System.Data.SqlClient.SqlConnection(Utilities.ConnectionString)
                dc.Open()

                ' The update runs in its own connection and transaction. Update returning 0 means
                ' success.
                Dim tr As SqlTransaction = dc.BeginTransaction("MyTrans")
                Try

                    Dim iResult As Integer = exec.Update(tr)

                    If iResult = 0 Then

                        ' On success the transaction is committed and the connection closed before
                        ' any message is written.
                        tr.Commit()
                        dc.Close()

                        WriteInfoMessage(GlobalResources.The_execution_is_saved_successfully)


                        ' Alerts are computed only after the commit. A failure here shows its own
                        ' error message, and the saved execution stays saved.
                        Try
                            'calculeaza alerte numai daca salvarea a fost cu succes
                            exec.CalculateAlerts()
                        Catch ex As Exception
                            WriteErrorMessage(GlobalResources.Error_While_calculating_alesrts)
                        End Try
                    Else
                        ' A nonzero result rolls back everything the update wrote in this
                        ' transaction.
                        tr.Rollback()
                        dc.Close()
                        WriteErrorMessage(Resources.GlobalResources.The_execution_is_not_saved)

                    End If

                Catch ex As Exception
                    ' The exception text is added to the error message. Rollback and close are
                    ' wrapped so that a failure there, for example on a transaction that was
                    ' already committed, is swallowed.
                    WriteErrorMessage(GlobalResources.The_execution_is_not_saved & "ERROARE:" & ex.Message)
                    Try
                        tr.Rollback()
                        dc.Close()
                    Catch e1 As Exception
                    End Try
                End Try

            End If

        End If
    End Sub


    ' rollback doar unde creeaza inregistrari

    Protected Sub uxJFSaveObjectDetailsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxJFSaveObjectDetailsButton.Click
        ' Scroll position is reset for every postback from this button, even an unauthorised one.
        MaintainScrollPositionOnPostBack = False
        If security_user_is_authorised = False Then Exit Sub

        ''''vezi daca totul e selectat
        If uxJFObjectFrameworkDetails.ExecutionParentObject_ID < 1 Then
            WriteErrorMessage("Selectaţi întâi un obiect din lista încadrărilor juridice")
            Exit Sub
        End If

        Dim isValid

        ' The framework control and the solution fields must both be valid. AndAlso skips the
        ' solution check when the control is already invalid.
        If uxJFObjectFrameworkDetails.IsValid AndAlso IsObjectSolutionValid() Then
            isValid = True

        Else
            isValid = False

        End If

        If isValid Then
            ' The framework details are saved by the control on its own, before and separately
            ' from the solution procedure. They therefore remain saved even if that procedure then
            ' fails.
            uxJFObjectFrameworkDetails.SaveData()

            Dim sp As New CStoredProcSQL(Me, "Executions_Penal_ObjectSolution_Modify")
            sp.AddRetVal()
            sp.AddBigIntAsID("object_id", uxJFObjectFrameworkDetails.ExecutionParentObject_ID)


            ' Both text values are limited to 255 characters by the parameter helper, and the same
            ' limit is applied to the change comments.
            sp.AddVarCharNotEmpty("SolutionText", uxJFObjectSolutionTypeFreeTxt_Value.Text, 255)
            sp.AddIntAsID("N_TypeOfSolution_ID", uxJFObjectSolutionTypesList_Value.SelectedValue)

            ' Period text is passed through GetValidPeriodValue before it is sent as a small
            ' integer.
            sp.AddSmallInt("ImprisonmentDays", utils.GetValidPeriodValue(uxJFObjectPunishmentPrisonDays.Text))
            sp.AddSmallInt("ImprisonmentMonths", utils.GetValidPeriodValue(uxJFObjectPunishmentPrisonMonths.Text))
            sp.AddSmallInt("ImprisonmentYears", utils.GetValidPeriodValue(uxJFObjectPunishmentPrisonYears.Text))

            sp.AddMoney("Fine", utils.GetMoneyValueAsDecimal(uxJFObjectPunishmentMoneyAmmount.Text))
            sp.AddIntAsID("FineCurrency_ID", uxJFObjectPunishmentMoneyCurrency.SelectedValue)

            ' All three enabled flags are always sent as True, whatever the form shows.
            sp.AddBoolean("IsImprisonmentEnabled", True)
            sp.AddBoolean("IsFineEnabled", True)
            sp.AddBoolean("IsAdministrativeFineEnabled", True)


            sp.AddMoney("AdministrativeFine", utils.GetMoneyValueAsDecimal(uxJFObjectPunishmentAdminFineAmmount.Text))
            sp.AddIntAsID("AdministrativeFineCurrency_ID", uxJFObjectPunishmentAdminFineCurrency.SelectedValue)

            sp.AddVarCharNotEmpty("ChangeComments", uxJFObjectChangeCommentsTxt.Text, 255)


            ' Run returns the procedure's return value, and any nonzero value is reported as not
            ' saved.
            If sp.Run <> 0 Then
                WriteErrorMessage(Global.Resources.GlobalResources.execution_object_details_not_saved)

            Else
                WriteInfoMessage(Global.Resources.GlobalResources.execution_object_saved_succesfully)
            End If

        End If

    End Sub

End Class
