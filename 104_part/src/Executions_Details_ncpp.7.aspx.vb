' Handles postback events on an execution details page. Three transfer-status controls each run a
' send (a warrant notification, a supervision request, or the execution to the checked
' institutions) and then start tracking its notification status. Selection-change handlers refill
' dependent dropdowns and show or hide placeholder sections keyed by the way-of-execution id. The
' measure-type handler binds a repeater whose rows SaveObjectMeasures later writes through a
' stored procedure, and both use the same selected value to decide whether years or weeks apply.
Imports ECRIS.Court.Controls

Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class Executions_Details_ncpp
    Inherits PageBase


    Protected Sub uxJFMergingButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles uxJFMergingButton.Click
        ' Response.Redirect ends the current response, so nothing runs after this line in the
        ' handler.
        Response.Redirect("Executions_PreviousObjects.aspx" & "?id_execution=" & id_execution.Value)
    End Sub

    Protected Sub TransferStatusWarrant_TranferButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TransferStatusWarrant.TranferButton_Click
        Try

            ' Index 0 is treated as the unselected entry, so the handler stops with a message
            ' before any transfer record is created.
            If uxEVDETInstitutionWarrantNotifDDL.SelectedIndex = 0 Then
                Me.TransferStatusWarrant._SetErrorMessage = "Selectaţi penitenciarul."
                Exit Sub
            End If

            'add transfer record first to have ExecutionTransfer_ID
            Dim exectransfer As New ExecutionWarrantTrasnfer

            ' Tracking uses the ID that this send fills in, so it must follow the send and only
            ' runs when the send returns True.
            If exectransfer.SendWarrantNotification(id_execution.Value, uxEVDETInstitutionWarrantNotifDDL.SelectedValue, uxEVDETWarantDocumentList.SelectedValue) Then
                Me.TransferStatusWarrant.StartTrackingOfNotificationStatus(exectransfer.ID)
            End If

        Catch ex As Exception
            ' Any exception from the send is shown in the control's error message instead of
            ' propagating.
            Me.TransferStatusWarrant._SetErrorMessage = ex.Message
        End Try


    End Sub

    Protected Sub TransferStatusControl1_TranferButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TransferStatusControl1.TranferButton_Click
        Try

            ' The request is built from the execution id and loaded, so the probation office saved
            ' for this execution can be checked before sending.
            Dim myrequest As New SupervisionRequest(Me.id_execution.Value)
            myrequest.Load()

            ' An office id below 1 means no destination has been saved yet, so the user is told to
            ' specify and save it instead of sending.
            If myrequest.ProbationOfficeID < 1 Then
                Me.TransferStatusControl1._SetCustomMessage = Resources.GlobalResources.Specify_destination_save_execution
                Exit Sub
            End If

            If myrequest.SendSupervisionRequest() Then
                Me.TransferStatusControl1.StartTrackingOfNotificationStatus(myrequest.ID)
            End If

        Catch ex As Exception
            Me.TransferStatusControl1._SetCustomMessage = ex.Message
        End Try
    End Sub

    Protected Sub TransferStatusExecutionSend_TranferButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TransferStatusExecutionSend.TranferButton_Click
        Dim mylist As List(Of Integer)
        Dim item As ListItem
        ' SelectedIndex is -1 when no box is checked, so the whole send is skipped without any
        ' message.
        If uxSendExecution_InstitutionCheckedList.SelectedIndex > -1 Then
            mylist = New List(Of Integer)
            For Each item In uxSendExecution_InstitutionCheckedList.Items
                If (item.Selected) Then
                    ' The string value is converted implicitly to Integer when added to the list.
                    mylist.Add(item.Value)
                End If
            Next

            Dim mytrf As List(Of ExecutionTransfer) = New List(Of ExecutionTransfer)
            Dim mytrfIds As New List(Of Long)
            Dim inst As InstitutionDossierInfo
            Dim inst_id As Integer
            Dim tr As ExecutionTransfer
            For Each inst_id In mylist
                tr = New ExecutionTransfer
                ' An id with no entry in the session list is reported and skipped, so the
                ' remaining checked institutions are still processed.
                inst = GetInstitutionDossierInfoByID(inst_id)
                If inst Is Nothing Then
                    WriteErrorMessage("Institution does not exist!")
                    Continue For
                End If
                tr.dest_dossier_national_number = inst.Dossier_National_Number
                tr.dest_institution_id = inst.Institution_ID
                tr.dest_institution_name = inst.Institution_name
                tr.id_execution = Me.id_execution.Value
                mytrf.Add(tr)
                ' There is no Try here, so an exception from one send stops the loop and later
                ' institutions are not sent.
                tr.SendExecution()
                mytrfIds.Add(tr.id)
            Next

            ' Tracking runs once after the loop and is keyed by the execution id, not by the
            ' individual transfer ids.
            Me.TransferStatusExecutionSend.StartTrackingOfNotificationStatus(Me.id_execution.Value)
        End If
    End Sub

    ''' <summary>
    ''' Performs a linear search of the session list; when no id matches, the function ends without
    ''' a Return and yields Nothing, which the caller checks.
    ''' </summary>
    Protected Function GetInstitutionDossierInfoByID(ByVal id As Integer) As InstitutionDossierInfo
        For Each inst As InstitutionDossierInfo In Me.DestinationInstitutionsList
            If inst.id = id Then
                Return inst
            End If
        Next
    End Function

    ''' <summary>
    ''' This is backed by session state. When the key is absent, the getter returns a fresh empty
    ''' list without storing it, so items added to that list are lost; assign a list through the
    ''' setter to keep it.
    ''' </summary>
    Protected Property DestinationInstitutionsList() As List(Of InstitutionDossierInfo)
        Get
            If IsNothing(Session("ExecutionsDestinationInstitutionsList")) Then
                Return New List(Of InstitutionDossierInfo)
            Else
                Return CType(Session("ExecutionsDestinationInstitutionsList"), List(Of InstitutionDossierInfo))
            End If
        End Get
        Set(ByVal value As List(Of InstitutionDossierInfo))
            Session("ExecutionsDestinationInstitutionsList") = value
        End Set
    End Property



    Protected Sub butRight1_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles butRight1.ServerClick
        ' The letter stored in ViewState survives postbacks and records which of the two divs is
        ' currently shown.
        ViewState("tab") = "G"
        Me.divGeneral.Visible = True
        Me.divDetalii.Visible = False
    End Sub

    Protected Sub butLeft1_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles butLeft1.ServerClick
        ViewState("tab") = "D"
        Me.divGeneral.Visible = False
        Me.divDetalii.Visible = True
    End Sub


    Protected Sub uxJFObjectPunishmentMeasureType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxJFObjectPunishmentMeasureType.SelectedIndexChanged
        ' Rebinding with the detail types for the chosen measure type and the current parent
        ' object raises ItemDataBound for each row.
        Me.rptObjectmeasureTypes.DataSource = utils.GetListOfObjectsMeasureDetailTypes(Me.uxJFObjectPunishmentMeasureType.SelectedValue, Me.uxJFObjectFrameworkDetails.ExecutionParentObject_ID)
        Me.rptObjectmeasureTypes.DataBind()
    End Sub

    Protected Sub rptObjectmeasureTypes_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptObjectmeasureTypes.ItemDataBound
        If (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.AlternatingItem) Then
            Dim mycolm As HtmlTableCell = CType(e.Item.FindControl("colYear"), HtmlTableCell)
            Dim mycolw As HtmlTableCell = CType(e.Item.FindControl("colWeek"), HtmlTableCell)

            ' At most one column shows: "2" shows years, "1" shows weeks, and any other value
            ' hides both. This matches how SaveObjectMeasures fills Years and Weeks.
            mycolm.Visible = (Me.uxJFObjectPunishmentMeasureType.SelectedValue = "2")
            mycolw.Visible = (Me.uxJFObjectPunishmentMeasureType.SelectedValue = "1")
        End If
    End Sub
    ''' <summary>
    ''' Returns 0 when every row succeeds or no measure type is selected, and 1 at the first
    ''' stored-procedure result that is not 0. Rows saved before that point stay saved, and later
    ''' rows are not attempted.
    ''' </summary>
    Protected Function SaveObjectMeasures() As Integer
        ' The string SelectedValue is compared numerically with 0 through implicit conversion, so
        ' a value of 0 skips saving entirely.
        If Me.uxJFObjectPunishmentMeasureType.SelectedValue > 0 Then
            Dim item As RepeaterItem

            Dim myid As Label
            Dim mydays As TextBoxForNumerics
            Dim mymonths As TextBoxForNumerics
            Dim myyears As TextBoxForNumerics
            Dim myweeks As TextBoxForNumerics

            For Each item In Me.rptObjectmeasureTypes.Items
                myid = CType(item.FindControl("lblID"), Label)
                myyears = CType(item.FindControl("txtYear"), TextBoxForNumerics)
                myweeks = CType(item.FindControl("txtWeek"), TextBoxForNumerics)
                mymonths = CType(item.FindControl("txtMonth"), TextBoxForNumerics)
                mydays = CType(item.FindControl("txtDay"), TextBoxForNumerics)
                'if at least on field has data then save data

                If mydays.Text.Length > 0 Or mymonths.Text.Length > 0 Or (Not myyears Is Nothing AndAlso myyears.Text.Length > 0) Or (Not myweeks Is Nothing AndAlso myweeks.Text.Length > 0) Then
                    ' Rows run only if at least one box has text, and the year and week boxes may
                    ' be absent. For example, days "" and months "3" still save a row, with both
                    ' values passed through GetValidPeriodValue.
                    Dim mystoredproc As New CStoredProcSQL(Me, "Executions_Penal_ObjectMeasure_Create")
                    mystoredproc.AddRetVal()
                    mystoredproc.AddBigIntAsID("ExecutionObjectID", Me.uxJFObjectFrameworkDetails.ExecutionParentObject_ID)
                    mystoredproc.AddIntAsID("MeasureDetailTypeID", myid.Text)

                    mystoredproc.AddSmallInt("Days", utils.GetValidPeriodValue(mydays.Text))
                    mystoredproc.AddSmallInt("Months", utils.GetValidPeriodValue(mymonths.Text))
                    ' IIf evaluates both branches, so the years text is read even for type 1. Type
                    ' 1 sends DBNull for Years, and type 2 sends DBNull for Weeks.
                    mystoredproc.AddSmallInt("Years", IIf(Me.uxJFObjectPunishmentMeasureType.SelectedValue = 2, utils.GetValidPeriodValue(myyears.Text), DBNull.Value))
                    mystoredproc.AddSmallInt("Weeks", IIf(Me.uxJFObjectPunishmentMeasureType.SelectedValue = 1, utils.GetValidPeriodValue(myweeks.Text), DBNull.Value))

                    Dim resultno As Integer = mystoredproc.Run()
                    ' A non-zero result stops the loop immediately.
                    If resultno <> 0 Then Return 1
                End If

            Next
        End If

        Return (0)
    End Function

    Protected Sub uxConvictionMainPunish_WayOfExecutionList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxConvictionMainPunish_WayOfExecutionList.SelectedIndexChanged
        Dim mywayofexecutionID As Integer = Me.uxConvictionMainPunish_WayOfExecutionList.SelectedValue
        ' Visibility is set first. Each If below refills only the lists whose sections
        ' SetSectionsVisibility shows for the same ids; for example, id 6 fills both the
        ' supervision-measure list and the obligations list.
        SetSectionsVisibility(mywayofexecutionID)

        'pedeapsa inchisoare cu suspendare
        If (mywayofexecutionID = 5 OrElse mywayofexecutionID = 6) Then
            utils.FillDropDownList(Me.ddlSupervisionMeasure, utils.GetListOfSupervisionMeasures(mywayofexecutionID))
        End If

        'in supraveghere
        If (mywayofexecutionID = 5 OrElse mywayofexecutionID = 6 OrElse mywayofexecutionID = 9) Then
            utils.FillDropDownList(Me.chkObligationsList, utils.GetListOfObligations(mywayofexecutionID), False)
        End If

        'privare de libertate
        If mywayofexecutionID = 7 Then
            utils.FillDropDownList(Me.ddlPenitentiary, utils.GetListOfPenitentiaries)
        End If

        'sanctiuni penale
        If mywayofexecutionID = 8 Then
            utils.FillDropDownList(Me.ddlExecutionMode, utils.GetListOfExecutionMode)
        End If

        'masura educativa cu privarea de libertate
        If (mywayofexecutionID = 10 OrElse mywayofexecutionID = 9) Then
            utils.FillDropDownList(Me.ddlPunishmentMeasureType, utils.GetListOfPunishmentMeasureTypes(mywayofexecutionID))
        End If

        'masura educativa cu privarea de libertate
        If (mywayofexecutionID = 10) Then
            utils.FillDropDownList(Me.ddlEducationalCenter, utils.GetListOfEducationalCenters)
        End If

    End Sub

    ''' <summary>
    ''' Every placeholder's visibility is recomputed on each call, so switching ids hides sections
    ''' from the previous choice. Label texts are changed only for ids 7, 9 and 10 and otherwise
    ''' keep their earlier text. For example, id 8 leaves phPenalExecutionFine as the only one of
    ''' these sections visible.
    ''' </summary>
    Protected Sub SetSectionsVisibility(ByRef wayofexecutionid As Integer)

        Me.phSupervisionMeasure.Visible = IIf(wayofexecutionid = 5 OrElse wayofexecutionid = 6, True, False)
        Me.phAttemptPeriod.Visible = IIf(wayofexecutionid = 5 OrElse wayofexecutionid = 6, True, False)
        Me.phCommunityServiceDays.Visible = IIf(wayofexecutionid = 6, True, False)
        Me.phObligations.Visible = IIf(wayofexecutionid = 5 OrElse wayofexecutionid = 6 OrElse wayofexecutionid = 9, True, False)
        Me.phProbation.Visible = IIf(wayofexecutionid = 5 OrElse wayofexecutionid = 6 OrElse wayofexecutionid = 9, True, False)

        ' le am pus pe arest la domiciliu fara purtator de cuvant
        Me.phArestStateMeasures.Visible = IIf(wayofexecutionid = 5 OrElse wayofexecutionid = 6 OrElse wayofexecutionid = 7 OrElse wayofexecutionid = 10, True, False)
        ' Dates are shown for ids 5, 6, 7, 9 and 10. Ids 5 and 6 keep whatever label text was set
        ' before, whether from markup or an earlier selection.
        Me.phDates.Visible = IIf(wayofexecutionid = 5 OrElse wayofexecutionid = 6 OrElse wayofexecutionid = 7 OrElse wayofexecutionid = 9 OrElse wayofexecutionid = 10, True, False)
        If (wayofexecutionid = 7) Then
            Me.lblStartDate.Text = "Dată început executare pedeapsă"
            Me.lblEndDate.Text = "Data expirării pedepsei"
        End If
        If (wayofexecutionid = 9 OrElse wayofexecutionid = 10) Then
            Me.lblStartDate.Text = "Data începerii executării măsurii"
            Me.lblEndDate.Text = "Data expirării măsurii"

        End If

        Me.phPenitentiary.Visible = IIf(wayofexecutionid = 7, True, False)
        Me.phAddressNoConfirmation.Visible = IIf(wayofexecutionid = 7 OrElse wayofexecutionid = 10 OrElse wayofexecutionid = 9, True, False)
        Me.phLeftToExecute.Visible = IIf(wayofexecutionid = 7 OrElse wayofexecutionid = 10, True, False)
        Me.phPenalExecutionFine.Visible = IIf(wayofexecutionid = 8, True, False)

        Me.phPunishmentMeasureType.Visible = IIf(wayofexecutionid = 9 OrElse wayofexecutionid = 10, True, False)
        Me.phPersonResponsable.Visible = IIf(wayofexecutionid = 9, True, False)

        Me.phPunishmentMeasureDetails.Visible = IIf(wayofexecutionid = 9 OrElse wayofexecutionid = 10, True, False)
        ' Only id 10 relabels the details and left-to-execute sections. Id 9 shows the details
        ' section with its previous label text.
        If (wayofexecutionid = 10) Then

            Me.lblPunishmentMeasureDetails.Text = "Schimbări privind măsurile educative neprivative"
            Me.lblLeftToExecute.Text = "Rest rămas de executat din măsura neprivativă"


        End If

        Me.phEducationalCenter.Visible = IIf(wayofexecutionid = 10, True, False)

    End Sub

    ''' <summary>
    ''' The counsellor list is filled from the selected probation service value each time the
    ''' selection changes.
    ''' </summary>
    Protected Sub uxConvictionMainPunish_ProbationService_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxConvictionMainPunish_ProbationService.SelectedIndexChanged
        'get list of probation officers
        utils.FillDropDownList(Me.ddlProbationCounsellor, utils.GetListOfProbationCouncellors(Me.uxConvictionMainPunish_ProbationService.SelectedValue))
    End Sub


End Class
