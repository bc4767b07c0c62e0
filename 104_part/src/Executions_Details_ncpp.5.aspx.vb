' Copies execution data from this page's controls into an Execution entity, and handles the
' dossier-objects grid, the two action buttons and deletion. Each Get routine fills one part of
' the passed Execution (final punishment periods, main punishment details, secondary punishment
' details, fines) through GetValuesFromControls on its sub-objects or by copying control text and
' selected values. None of these routines saves anything, so the caller must run them and then
' persist exec itself. The main-details routine first blanks every conditional field and then
' refills only those that the selected way of execution uses. A grid row command loads one penal
' object by ID from a database view into the object detail controls, and delete runs a stored
' procedure and branches on its return value.
Imports System.Web.UI.WebControls
Imports ECRIS.Court.Entities

Partial Class Executions_Details_ncpp
    Inherits PageBase

#Region "Get punishment from UI to Object"

    ''' <summary>
    ''' Get details for main punishment.
    ''' </summary>
    ''' <param name="exec"></param>
    ''' <remarks></remarks>
    Protected Sub GetExecutionPunishmentDataAndState(ByRef exec As Execution)
        ' Making this control visible happens on every call, whatever the controls hold. The six
        ' result sub-objects below are filled independently from their own year, month and day
        ' controls plus a fine amount and currency. The deduction part differs: it takes start and
        ' end date controls and an info control instead of a fine.
        uxJFPunishmentResultSpor.Visible = True

        ' spor
        exec.PunishmentFinal_Spor.GetValuesFromControls(uxJFPunishmentResultSporValueYears, _
                                                        uxJFPunishmentResultSporValueMonths, _
                                                        uxJFPunishmentResultSporValueDays, _
                                                        uxJFPunishmentResultSporFineValue, _
                                                        uxJFPunishmentResultSporFineCurrency)

        ' de ispolnenie
        exec.PunishmentFinal_Output.GetValuesFromControls(uxJFPunishmentResultOutputValueYears, _
                                                          uxJFPunishmentResultOutputValueMonths, _
                                                          uxJFPunishmentResultOutputValueDays, _
                                                          uxJFPunishmentResultOutputFineValue, _
                                                          uxJFPunishmentResultOutputFineCurrency)

        ' da izpylnqvat
        exec.PunishmentFinal_ToExecute.GetValuesFromControls(uxJFPunishmentResultToExecuteValueYears, _
                                                             uxJFPunishmentResultToExecuteValueMonths, _
                                                             uxJFPunishmentResultToExecuteValueDays, _
                                                             uxJFPunishmentResultToExecuteFineValue, _
                                                             uxJFPunishmentResultToExecuteFineCurrency)

        ' durjava (obrazova) 
        exec.PunishmentFinal_Deduction.GetValuesFromControls(uxJFPunishmentResultDeductionValueYears, _
                                                             uxJFPunishmentResultDeductionValueMonths, _
                                                             uxJFPunishmentResultDeductionValueDays, _
                                                             dtPunishmentResultDeductionStartDate, _
                                                             dtPunishmentResultDeductionEndDate, _
                                                             uxJFPunishmentResultDeductionInfo)

        ' this stage 
        exec.PunishmentFinal_ThisStage.GetValuesFromControls(uxJFPunishmentResultThisStageValueYears, _
                                                             uxJFPunishmentResultThisStageValueMonths, _
                                                             uxJFPunishmentResultThisStageValueDays, _
                                                             uxJFPunishmentResultThisStageFineValue, _
                                                             uxJFPunishmentResultThisStageFineCurrency)


        ' final 
        exec.PunishmentFinal.GetValuesFromControls(uxJFPunishmentResultFinalValueYears, _
                                                        uxJFPunishmentResultFinalValueMonths, _
                                                        uxJFPunishmentResultFinalValueDays, _
                                                        uxJFPunishmentResultFinalFineValue, _
                                                        uxJFPunishmentResultFinalFineCurrency)
    End Sub

    ''' <summary>
    ''' Get details for main punishment.
    ''' </summary>
    ''' <param name="exec"></param>
    ''' <remarks></remarks>
    Protected Sub GetMainPunishmentDetails(ByRef exec As Execution)
        ' Every conditional field is reset to Nothing or an empty string before anything is read.
        ' Only the branches that match the selected ID refill them, so values left from an earlier
        ' way of execution are dropped. Without this reset, switching from ID 7 to ID 8 would keep
        ' the old PenitentiaryID.
        exec.PunishmentMainDetails.SupervisionMeasureID = Nothing
        exec.PunishmentMainDetails.Obligations_IDs = ""
        exec.PunishmentMainDetails.ObligationDetails = ""
        exec.PunishmentMainDetails.ObligationModifications = ""
        exec.PunishmentMainDetails.AttempPeriod.Years = Nothing
        exec.PunishmentMainDetails.AttempPeriod.Months = Nothing
        exec.PunishmentMainDetails.AttempPeriod.Days = Nothing
        exec.PunishmentMainDetails.ProbationService_ID = Nothing
        exec.PunishmentMainDetails.ProbationCounsellorID = Nothing
        exec.PunishmentMainDetails.StartDate = Nothing
        exec.PunishmentMainDetails.EndDate = Nothing
        exec.PunishmentMainDetails.CommunityServiceDays = Nothing
        exec.PunishmentMainDetails.PenitentiaryID = Nothing
        exec.PunishmentMainDetails.AddressNoConfirmation = ""
        exec.PunishmentMainDetails.LeftToExecute.Years = Nothing
        exec.PunishmentMainDetails.LeftToExecute.Months = Nothing
        exec.PunishmentMainDetails.LeftToExecute.Days = Nothing
        exec.PunishmentMainDetails.ExecutionModeID = Nothing
        exec.PunishmentMainDetails.ExecutionModeDetails = ""
        exec.PunishmentMainDetails.PunishmentMeasureTypeID = Nothing
        exec.PunishmentMainDetails.PersonResponsable = ""
        exec.PunishmentMainDetails.MeasureDetails = ""
        exec.PunishmentMainDetails.EducationalCenterID = Nothing
        exec.PunishmentMainDetails.MeasuresAboutTheStateOfTheArest_ID = Nothing

        '1. Вид изпълнение (ComplimentaryPunishment - Parent_TypeID = 2            
        exec.PunishmentMainDetails.WayOfExecution_ID = uxConvictionMainPunish_WayOfExecutionList.SelectedValue

        ' With no ID value, the method ends with every detail field at its reset value. The
        ' branches below are not exclusive: one ID can fill several groups. For example, ID 6
        ' passes the first, second, third and community-service blocks.
        If exec.PunishmentMainDetails.WayOfExecution_ID.HasValue Then

            '[O] Надзорен орган и  МО
            If exec.PunishmentMainDetails.WayOfExecution_ID = 5 Or exec.PunishmentMainDetails.WayOfExecution_ID = 6 Then
                ' IDs 5 and 6 take the supervision measure and the attempt period. No other ID
                ' sets these fields, so they stay Nothing for every other ID.
                exec.PunishmentMainDetails.SupervisionMeasureID = ddlSupervisionMeasure.SelectedValue
                exec.PunishmentMainDetails.AttempPeriod.GetValuesFromControls(uxConvictionMainPunish_PeriodOfAttemp_Years, _
                                                                               uxConvictionMainPunish_PeriodOfAttemp_Months, _
                                                                               uxConvictionMainPunish_PeriodOfAttemp_Days)
            End If

            '[O1] Задължения (при Съдебно наказателен надзор и Съдебно възпитателна мярка)
            If exec.PunishmentMainDetails.WayOfExecution_ID = 5 Or _
               exec.PunishmentMainDetails.WayOfExecution_ID = 6 Or _
               exec.PunishmentMainDetails.WayOfExecution_ID = 9 Then

                ' Obligations are only collected for IDs 5, 6 and 9, and the string is rebuilt
                ' from scratch here.
                exec.PunishmentMainDetails.Obligations_IDs = ""
                Dim Item As ListItem
                ' Each selected item adds its value followed by a pipe. Selecting values 3 and 8
                ' gives "3|8|".
                For Each Item In chkObligationsList.Items
                    If Item.Selected Then
                        exec.PunishmentMainDetails.Obligations_IDs &= Item.Value & "|"
                    End If
                Next
                ' A leading pipe is added only when something was selected, so "3|8|" becomes
                ' "|3|8|" and every ID is enclosed by pipes. When nothing is selected the field
                ' stays an empty string, not "|".
                If Not String.IsNullOrEmpty(exec.PunishmentMainDetails.Obligations_IDs) Then _
                exec.PunishmentMainDetails.Obligations_IDs = "|" & exec.PunishmentMainDetails.Obligations_IDs

                exec.PunishmentMainDetails.ObligationDetails = txtObligationsDetail.Text
                exec.PunishmentMainDetails.ObligationModifications = txtObligationsModifications.Text

                exec.PunishmentMainDetails.ProbationService_ID = uxConvictionMainPunish_ProbationService.SelectedValue
                ' The probation service is copied unconditionally for these IDs. The counsellor is
                ' set only when the list has a non-empty selection; otherwise it keeps the Nothing
                ' from the reset.
                If ddlProbationCounsellor.SelectedValue.Length > 0 Then
                    exec.PunishmentMainDetails.ProbationCounsellorID = ddlProbationCounsellor.SelectedValue
                End If
            End If

            '[O 3]
            '1. Съдебно наказателен надзор	 
            '2. Съдебно възпитателна мярка
            '3. Лишаване от свобода
            '4. Възпитателно-поправителен дом (ВПД)
            '5. Друг вид - 10

            If exec.PunishmentMainDetails.WayOfExecution_ID = 5 Or _
               exec.PunishmentMainDetails.WayOfExecution_ID = 6 Or _
               exec.PunishmentMainDetails.WayOfExecution_ID = 7 Or _
               exec.PunishmentMainDetails.WayOfExecution_ID = 9 Or _
               exec.PunishmentMainDetails.WayOfExecution_ID = 10 Then

                exec.PunishmentMainDetails.StartDate = dtStartDate.ValueN
                exec.PunishmentMainDetails.EndDate = dtEndDate.ValueN

                ' IDs 5, 6, 7, 9 and 10 take start and end dates. Within that group, ID 9 skips
                ' the arrest-state measure, so for ID 9 it stays Nothing.
                If exec.PunishmentMainDetails.WayOfExecution_ID <> 9 Then
                    exec.PunishmentMainDetails.MeasuresAboutTheStateOfTheArest_ID = uxConvictionMainPunish_MeasuresAboutTheArestState.SelectedValue
                End If
            End If

            '[O9]...
            '1. Съдебно наказателен надзор	 
            '2. Съдебно възпитателна мярка
            '3. Лишаване от свобода
            '4. Възпитателно-поправителен дом (ВПД)
            '5. Друг вид - 10
            If exec.PunishmentMainDetails.WayOfExecution_ID = 6 Then
                ' Blank or whitespace-only text leaves the days as Nothing. Any other text goes to
                ' Convert.ToInt32, and text that is not an integer throws FormatException out of
                ' this method.
                If txtCommunityServiceDays.Text.Trim.Length = 0 Then
                    exec.PunishmentMainDetails.CommunityServiceDays = Nothing
                Else
                    exec.PunishmentMainDetails.CommunityServiceDays = Convert.ToInt32(txtCommunityServiceDays.Text)
                End If
            End If

            '[O10]... !!!! не е задължително

            '[O7a]Лишаване от свобода 
            If exec.PunishmentMainDetails.WayOfExecution_ID = 7 Then
                ' Only ID 7 reads the penitentiary.
                exec.PunishmentMainDetails.PenitentiaryID = ddlPenitentiary.SelectedValue
            End If

            '[O7c]Адрес, при който ще се изпълнява
            '1. Лишаване от свобода      
            '2. Възпитателно-поправителен дом (ВПД)
            '3. Друг вид - 10.
            If exec.PunishmentMainDetails.WayOfExecution_ID = 7 Or _
               exec.PunishmentMainDetails.WayOfExecution_ID = 9 Or _
               exec.PunishmentMainDetails.WayOfExecution_ID = 10 Then
                ' IDs 7, 9 and 10 take the address text as typed, with no trimming.
                exec.PunishmentMainDetails.AddressNoConfirmation = txtAddressNoConfirmation.Text
            End If

            '[O7d]
            '1. Лишаване от свобода	 
            '2. Друг вид 
            If exec.PunishmentMainDetails.WayOfExecution_ID = 7 Or exec.PunishmentMainDetails.WayOfExecution_ID = 10 Then
                ' IDs 7 and 10 read the remaining period from three controls only, with no fine or
                ' currency part.
                exec.PunishmentMainDetails.LeftToExecute.GetValuesFromControls(txtLeftToExecuteYears, txtLeftToExecuteMonths, txtLeftToExecuteDays)
            End If

            '[OA] Изпълнение чрез заместен родител	 
            '6. Изпълнение чрез заместен родител 
            If exec.PunishmentMainDetails.WayOfExecution_ID = 8 Then
                ' ID 8 fills only these two fields. Every other field stays at its reset value for
                ' that ID.
                exec.PunishmentMainDetails.ExecutionModeID = ddlExecutionMode.SelectedValue
                exec.PunishmentMainDetails.ExecutionModeDetails = txtExecutionModeDetails.Text
            End If

            '7. Домашен арест под електронен контрол
            If exec.PunishmentMainDetails.WayOfExecution_ID = 9 Then
                ' Only ID 9 copies the responsible person.
                exec.PunishmentMainDetails.PersonResponsable = txtPersonResponsable.Text
            End If

            '8. Принудителни мерки с медицински характер или психиатрично лечение
            '9. Друг вид
            If exec.PunishmentMainDetails.WayOfExecution_ID = 9 Or exec.PunishmentMainDetails.WayOfExecution_ID = 10 Then
                ' IDs 9 and 10 take the measure type and its details.
                exec.PunishmentMainDetails.PunishmentMeasureTypeID = ddlPunishmentMeasureType.SelectedValue
                exec.PunishmentMainDetails.MeasureDetails = txtPunishmentMeasureDetails.Text
            End If

            '10. Друг вид - Учебно-възпитателни заведения
            If exec.PunishmentMainDetails.WayOfExecution_ID = 10 Then
                ' Only ID 10 reads the educational center. With this, ID 10 has also filled the
                ' dates, arrest-state measure, address, remaining period and measure type.
                exec.PunishmentMainDetails.EducationalCenterID = ddlEducationalCenter.SelectedValue
            End If
        End If
    End Sub

    ''' <summary>
    ''' Get details for secondary punishment.
    ''' </summary>
    ''' <param name="exec"></param>
    ''' <remarks></remarks>
    Protected Sub GetSecondaryPunishmentDetails(ByRef exec As Execution)

        ''[P2] Вид възпитателна мярка - Educational measure, Public Order                      
        exec.PunishmentSecondaryDetails.EducativeMeasures_ID = uxConvictionSecondPunish_EducativeMeasures.SelectedValue

        ''[P1] Допълнително наказание      - параметрите са от тип IsBlend
        If uxConvictionSecondPunish_ComplimentaryPunishments.HasValues Then
            ' HasValues chooses between the selected values and an empty string, so the IDs field
            ' is always overwritten on each call.
            exec.PunishmentSecondaryDetails.ComplimentaryPunishments_IDs = uxConvictionSecondPunish_ComplimentaryPunishments.SelectedValues
        Else
            exec.PunishmentSecondaryDetails.ComplimentaryPunishments_IDs = ""
        End If

        exec.PunishmentSecondaryDetails.ComplimentaryPunishmentsDetails = txtComplementaryPunishmentDetails.Text
        ' The details text and the period are read whether or not any complementary punishment is
        ' selected.
        exec.PunishmentSecondaryDetails.ComplimentaryPunishmentsPeriod.GetValuesFromControls(txtComplementaryPunishmentYears, txtComplementaryPunishmentMonths, txtComplementaryPunishmentDays)

        ''[P3] Заменено наказание - Parallel punishments
        exec.PunishmentSecondaryDetails.ParallerPunishmentsDetails = txtParallerPunishmentsDetails.Text

        ' This follows the same pattern as the complementary punishments: selected values when
        ' present, otherwise an empty string.
        If uxConvictionSecondPunish_ParallerPunishments.HasValues Then
            exec.PunishmentSecondaryDetails.ParallerPunishments_IDs = uxConvictionSecondPunish_ParallerPunishments.SelectedValues
        Else
            exec.PunishmentSecondaryDetails.ParallerPunishments_IDs = ""
        End If

        ''[P4] МЕРКИ ЗА НЕОТКЛОНЕНИЕ - Safety measures
        exec.PunishmentSecondaryDetails.SafetyMeasuresDetails = txtSafetyMeasuresDetails.Text
        exec.PunishmentSecondaryDetails.SafetyMeasuresModifications = txtSafetyMeasuresModifications.Text

        ''[P6] Задържани и отнети вещи
        exec.PunishmentSecondaryDetails.SuppressedSafetyMeasuresAmount = txtSuppressedSafetyMeasuresAmount.Text
        exec.PunishmentSecondaryDetails.SuppressedSafetyMeasuresPossessions = txtSuppressedSafetyMeasuresPossessions.Text

        ' In both branches SafetyMeasuresAction_ID is set to Nothing. After this method it is
        ' therefore always cleared, and only the IDs field depends on the selection.
        If uxConvictionSecondPunish_SafetyMeasures.HasValues Then
            exec.PunishmentSecondaryDetails.SafetyMeasures_IDs = uxConvictionSecondPunish_SafetyMeasures.SelectedValues
            exec.PunishmentSecondaryDetails.SafetyMeasuresAction_ID = Nothing
        Else
            exec.PunishmentSecondaryDetails.SafetyMeasures_IDs = ""
            exec.PunishmentSecondaryDetails.SafetyMeasuresAction_ID = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Get details for punishment fines.
    ''' </summary>
    ''' <param name="exec"></param>
    ''' <remarks></remarks>
    Protected Sub GetPunishmentFines(ByRef exec As Execution)

        '[F1] В полза на държавата
        exec.PunishmentFines.AmendsForTheState.GetValuesFromControls(uxConvictionFines_AmendsForTheState, _
                                                                     uxConvictionFines_AmendsForTheStateCurrency)

        '[F2]В полза на пострадалия, увреденото предприятие, учреждение, организация
        exec.PunishmentFines.AmendsToPay.GetValuesFromControls(uxConvictionFines_AmendsToPay, _
                                                             uxConvictionFines_AmendsToPayCurrency)

        ''[F3]В полза на конфискационна сметка
        exec.PunishmentFines.AmendsToReceive.GetValuesFromControls(uxConvictionFines_AmendsToRecieve, _
                                                               uxConvictionFines_AmendsToRecieveCurrency)
        ''Обезщетения за пострадали 

        ''[F4]Анулиране
        exec.PunishmentFines.CancelationAct = uxConvictionFines_AnulareActe.Text

        ''[F5]Внасяне по сметка на ВСС държавна такса за обжалване
        '**от ТД-То на ЕДИЦ 

        ''[F6]Съдебни разноски
        exec.PunishmentFines.JudicialExpensies.GetValuesFromControls(uxConvictionFines_JudicialExpencies, _
                                                          uxConvictionFines_JudicialExpenciesCurrency)

        ''[F7] Начин на плащане
        '[F8] Разсрочване от 

        ''[F9]Адвокатско възнаграждение
        exec.PunishmentFines.LowerFees.GetValuesFromControls(uxConvictionFines_LowerFees, _
                                                             uxConvictionFines_LowerFeesCurrency)
        ''[F10]
        exec.PunishmentFines.AmendsToPayDetails = txtAmendsToPayDetails.Text
        ''[F11]
        exec.PunishmentFines.AmendsToRecieveDetails = txtAmendsToRecieveDetails.Text
        ''[F12]
        exec.PunishmentFines.AmendsForTheStateDetails = txtAmendsForTheStateDetails.Text

        ''[F13]Адвокатско възнаграждение
        exec.PunishmentFines.LawyerFeesDetails = txtLawyerFeesDetails.Text

        ''[F14]Връщане на отнети вещи -  ще бъдат върнати (ПРЕПИС ОТ ТД-ТО)
        exec.PunishmentFines.ReturningPossessions = txtReturningPossessions.Text
        ''[F15]Предаване на веществ. доказателства - В полза на държавата
        exec.PunishmentFines.PassPossessionToStatePropertyID = ddlPassPossessionToStateProperty.SelectedValue

        ''[F16]Съдебни разноски - относно
        exec.PunishmentFines.JudicialExpenciesDetails = txtJudicialExpenciesDetails.Text
        ' The dropdown selections are copied without checking whether an item is selected.
        exec.PunishmentFines.JudicialExpenciesSituationID = ddlJudicialExpenciesSituation.SelectedValue

#Region "Адвокатско възнаграждение - Платима от (да/не)"
        ' The payer flag is only kept when a lawyer fee amount is present. If both boxes are
        ' ticked, the state box wins because it is tested first. With a fee present and neither
        ' box ticked, the flag is Nothing. With no fee, it is Nothing even if a box is ticked.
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
#End Region

    End Sub

#End Region

    Protected Sub uxJFDossierObjectsGrid_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles uxJFDossierObjectsGrid.RowDataBound
        ' Header, footer, pager and other non-data rows are ignored.
        If (e.Row.RowType <> DataControlRowType.DataRow) Then Exit Sub

        ' Data rows that have no bound item are ignored as well.
        If e.Row.DataItem Is Nothing Then Exit Sub

        ' The cast requires the grid to be bound to a DataView-based source; any other item type
        ' makes CType throw InvalidCastException.
        Dim dr As DataRow = CType(e.Row.DataItem, System.Data.DataRowView).Row
    End Sub

    ''' <summary>
    ''' Loads the penal object behind the clicked row into the object detail controls. Paging
    ''' commands are left to the grid.
    ''' </summary>
    Protected Sub uxJFDossierObjectsGrid_RowCommand(ByVal sender As Object, ByVal e As GridViewCommandEventArgs) Handles uxJFDossierObjectsGrid.RowCommand
        'Write the userclick as a message to the framework
        If e.CommandName.ToLower = "page" Then Exit Sub

        ' Only commands raised by a LinkButton continue. Other sources end the handler without
        ' changes.
        If e.CommandSource Is Nothing OrElse TypeOf (e.CommandSource) IsNot LinkButton Then Exit Sub
        Dim but As LinkButton = CType(e.CommandSource, LinkButton)

        ' The hidden fields are found through the link's parent container, so they must sit in the
        ' same row template as the link.
        Dim hdnObjectID As HiddenField = CType(but.Parent.FindControl("uxJFDossierObjectsGridID"), HiddenField)
        Dim hdnObjectSN As HiddenField = CType(but.Parent.FindControl("uxJFDossierObjectsGridSimpleName"), HiddenField)
        ' Without the ID field nothing is loaded.
        If hdnObjectID Is Nothing Then Exit Sub

        Dim objectID As Long
        objectID = Utilities.GetValueAsLong(hdnObjectID.Value)

        ' Only a positive ID loads data. Zero or a negative result from the conversion leaves
        ' every detail control unchanged.
        If objectID > 0 Then
            ' The detail control loads its own data for the object first. The query below then
            ' fills the solution and punishment controls from the flat view.
            uxJFObjectFrameworkDetails.SetDataSourceFromDB(objectID)

            Dim q As New CSQL_sql(Me)

            ' The object ID is passed as the @objectID parameter rather than being concatenated
            ' into the SQL text.
            q.AddBigIntAsID("objectID", objectID)

            q.Open("SELECT SolutionText, N_TypeOfSolution_ID, IsImprisonmentEnabled, ImprisonmentDays, ImprisonmentMonths, " & _
                "ImprisonmentYears, IsFineEnabled, Fine, FineCurrency_ID, IsAdministrativeFineEnabled, AdministrativeFine, " & _
                "AdministrativeFineCurrency_ID, ChangeComments, FineDays, FineFactor, EducationalMeasureTypeID " & _
                "FROM v_Executions_Penal_Objects_FlatData WHERE id=@objectID")

            uxJFObjectSolutionTypeFreeTxt_Value.Text = q.DaAsString("SolutionText")

            ' The solution type list is set directly from the integer column of the returned row.
            uxJFObjectSolutionTypesList_Value.SelectedValue = q.DaAsInt("N_TypeOfSolution_ID")

            ' Days, months, years, fine and fine days each go through the helpers. Those helpers
            ' receive the raw column value, which may be a database null.
            utils.SetPeriodValueFromDB(q.Da("ImprisonmentDays"), uxJFObjectPunishmentPrisonDays)
            utils.SetPeriodValueFromDB(q.Da("ImprisonmentMonths"), uxJFObjectPunishmentPrisonMonths)
            utils.SetPeriodValueFromDB(q.Da("ImprisonmentYears"), uxJFObjectPunishmentPrisonYears)
            utils.SetMoneyValueFromDB(q.Da("Fine"), uxJFObjectPunishmentMoneyAmmount)
            utils.SetPeriodValueFromDB(q.Da("FineDays"), uxJFObjectPunishmentDays)

            ' The factor text is written only when the column is not null. With a null column, the
            ' text box keeps whatever it showed for the previously selected object.
            If Not Utilities.IsNullValue(q.Da("FineFactor")) Then
                uxJFObjectPunishmentFactor.Text = q.DaAsString("FineFactor")
            End If

            ' The measure type and repeater are updated only for a non-null column. Otherwise the
            ' earlier selection and repeater rows remain on screen.
            If Not Utilities.IsNullValue(q.Da("EducationalMeasureTypeID")) Then
                uxJFObjectPunishmentMeasureType.SelectedValue = q.DaAsInt("EducationalMeasureTypeID")
                ' The repeater's data depends on the measure type selected on the line above, so
                ' that assignment must come first.
                rptObjectmeasureTypes.DataSource = utils.GetListOfObjectsMeasureDetailTypes(uxJFObjectPunishmentMeasureType.SelectedValue, objectID)
                rptObjectmeasureTypes.DataBind()
            End If

            uxJFObjectPunishmentMoneyCurrency.SelectedValue = q.DaAsIntAsCurrency("FineCurrency_ID")

            uxJFObjectChangeCommentsTxt.Text = q.DaAsString("ChangeComments")

        End If
    End Sub

    ''' <summary>
    ''' The session mode is written before Response.Redirect. The redirect ends the response, so
    ''' nothing placed after it would run.
    ''' </summary>
    Protected Sub uxButtonActionsOutgoing_Click(ByVal sender As Object, ByVal e As EventArgs) Handles uxButtonActionsOutgoing.Click
        Session("ExecutionsActionPageMode") = "EDIT"
        ' Both action buttons open the same page with the same execution ID. Only the session mode
        ' value differs between them.
        Response.Redirect(String.Format("Executions_Actions.aspx?id_execution={0}", id_execution.Value))
    End Sub

    Protected Sub uxButtonActionsIncomming_Click(ByVal sender As Object, ByVal e As EventArgs) Handles uxButtonActionsIncomming.Click
        ' "NOEDIT" is stored here where the outgoing button stores "EDIT".
        Session("ExecutionsActionPageMode") = "NOEDIT"
        Response.Redirect(String.Format("Executions_Actions.aspx?id_execution={0}", id_execution.Value))
    End Sub

    Protected Sub uxButtonDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles uxButtonDelete.Click
        ' Deletion runs only for an authorised user and when actiune equals "sterge". Otherwise
        ' the click does nothing.
        If Not security_user_is_authorised OrElse actiune <> "sterge" Then Exit Sub

        Dim CommandDelete As New CStoredProcSQL(Me, "Executions_Penal_Delete")
        ' The return value is registered before the execution ID parameter is added. After Run,
        ' GetRetVal reads the procedure's result from it.
        CommandDelete.AddRetVal()

        CommandDelete.AddBigInt("execution_id", id_execution.Value)

        CommandDelete.Run()

        ' A return value of 0 writes the info message and redirects to the search page with the
        ' response ended. Any other value writes the error message and the user stays on this
        ' page.
        Select Case CommandDelete.GetRetVal
            Case 0
                WriteInfoMessage(Resources.GlobalResources.Execution_Record_Deleted)
                Response.Redirect("Executions_CreateSearch.aspx", True)
            Case Else
                WriteErrorMessage(Resources.GlobalResources.Failed_to_delete_the_execution_record)
        End Select
    End Sub
End Class
