' Keeps the court-side record of an execution warrant sent to a penitentiary and handles the
' notifications that come back about it. On the way out, SendWarrantNotification replaces the
' transfer row keyed by the execution id (Delete, Create, Load), builds a one-row WarrantData
' dataset from the execution, the party and the warrant document, and hands it to
' Utilities.SendNotification. Each shared Receive method reads the first row of the first table of
' an incoming dataset and runs the shared Validate checks. It then updates the execution or the
' transfer row through stored procedures, and four of the five record an ExecutionAlert. Instance
' Boolean members report success as True, while the shared Receive and Update methods return 0 for
' success and 1 otherwise; most failures are logged and rethrown.
Imports System.Data.SqlClient
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities
Imports DataTransferUtilities
Imports System.Text

Public Class ExecutionWarrantTrasnfer

    ''' <summary>
    ''' Set only by Load: True after a row was read, False when ID is below 1; a lookup that finds
    ''' no row leaves it as it was.
    ''' </summary>
    Public _IsLoaded As Boolean = False
    ''' <summary>
    ''' Transfer row key; every path here sets it from an execution id, so the transfer row of an
    ''' execution is addressed by that execution's id.
    ''' </summary>
    Public ID As Long
    'Proxy data for transfer mechanism
    Public s_Initiated_from_evdet As Boolean
    Public s_Initiated_date As Date
    Public s_Initiated_from_evdet_Date_Reply As Date?
    Public s_PedingAnswer As Boolean
    Public s_dest_institution_id As Integer
    Public v_evdet_Record_ID As Integer?
    Public v_ConfirmingTheReception_Received As Boolean
    Public v_ConfirmingTheReception_Received_Date As Date?
    Public v_WarrantIsEnforced_Received As Boolean
    Public v_WarrantIsEnforced_Received_Date As Date?
    Public v_PersonReleased_Received As Boolean
    Public v_PersonReleased_Received_Date As Date?
    ''' <summary>
    ''' Nothing when the stored value is 0 (see Load), otherwise the id of the warrant document.
    ''' </summary>
    Public v_document_id As Long?
    Public s_NotificationStatus As Integer
    Public s_CourtsUserID As Integer?
    Public s_Action_was_send As Boolean

    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Reads the transfer row for ID from the view and copies each column into its field, then
    ''' returns the _IsLoaded flag boxed as Object; an ID below 1 skips the query and returns False.
    ''' </summary>
    Public Function Load() As Object
        If ID < 1 Then
            _IsLoaded = False
        Else
            Dim s As New CSQL_sql
            s.AddBigIntAsID("@record_ID", ID)
            ' The select list comes from GetColumns, so a field added here must be added there
            ' too.
            s.Open("SELECT Top 1 " & GetColumns() & " FROM dbo.v_Executions_Penal_Evdet_Transfer WHERE id=@record_ID")
            If Not s.EOF() Then

                ID = s.DaAsLong("id")
                s_Initiated_from_evdet = s.DaBitAsBoolean("s_Initiated_from_evdet")
                s_Initiated_date = s.DaAsDate("s_Initiated_date")
                s_Initiated_from_evdet_Date_Reply = s.DaAsDateNullable("s_Initiated_from_evdet_Date_Reply")
                s_PedingAnswer = s.DaBitAsBoolean("s_PedingAnswer")
                s_dest_institution_id = s.DaAsLong("s_dest_institution_id")
                v_evdet_Record_ID = s.DaAsInt("v_evdet_Record_ID")
                v_ConfirmingTheReception_Received = s.DaBitAsBoolean("v_ConfirmingTheReception_Received")
                v_ConfirmingTheReception_Received_Date = s.DaAsDateNullable("v_ConfirmingTheReception_Received_Date")
                v_WarrantIsEnforced_Received = s.DaBitAsBoolean("v_WarrantIsEnforced_Received")
                v_WarrantIsEnforced_Received_Date = s.DaAsDateNullable("v_WarrantIsEnforced_Received_Date")
                v_PersonReleased_Received = s.DaBitAsBoolean("v_PersonReleased_Received")
                v_PersonReleased_Received_Date = s.DaAsDateNullable("v_PersonReleased_Received_Date")
                s_NotificationStatus = s.DaAsInt("s_NotificationStatus")
                s_CourtsUserID = s.DaAsInt("s_CourtsUserID")
                s_Action_was_send = s.DaBitAsBoolean("s_Action_was_send")
                ' A stored 0 is read as no document: 0 gives Nothing, while 42 gives 42.
                If s.DaAsLong("v_document_id") = 0 Then
                    v_document_id = Nothing
                Else
                    v_document_id = s.DaAsLong("v_document_id")
                End If

                _IsLoaded = True
            End If
        End If
        Return _IsLoaded
    End Function

    ''' <summary>
    ''' Sets ID first so the parameterless Load queries that row; the previous ID is overwritten
    ''' even when no row is found.
    ''' </summary>
    Public Function Load(ByVal record_id As Long) As Boolean
        Me.ID = record_id
        Return Load()
    End Function

    ''' <summary>
    ''' Inserts the transfer row through a stored procedure, tagged with the current user from
    ''' Utilities.User_ID and the given start status; an id or destination of 0 returns False
    ''' without touching the database. It does not fill this object's fields, which is why
    ''' SendWarrantNotification calls Load afterwards.
    ''' </summary>
    Public Function Create(ByVal id As Long, ByVal destination_Institution As Integer, ByVal document_id As Long, ByVal status As NotificationStatus) As Boolean
        If id = 0 OrElse destination_Institution = 0 Then
            Return False
        End If
        Dim s As New CStoredProcSQL("Executions_Penal_Evdet_Transfer_Create")
        s.AddBigIntAsID("ID", id)
        s.AddBigIntAsID("s_CourtsUserID", Utilities.User_ID)
        s.AddIntAsID("s_dest_institution_id ", destination_Institution)
        s.AddInt("s_NotificationStatus", status)
        s.AddBigIntAsID("v_document_id", document_id)
        Return s.Run = 0
    End Function

    ''' <summary>
    ''' Builds the select list used by Load; the last entry has no comma so FROM can follow it
    ''' directly.
    ''' </summary>
    Private Function GetColumns() As String
        Dim s As New StringBuilder
        s.Append("ID, ")
        s.Append("s_Initiated_from_evdet, ")
        s.Append("s_Initiated_date, ")
        s.Append("s_Initiated_from_evdet_Date_Reply, ")
        s.Append("s_PedingAnswer, ")
        s.Append("s_dest_institution_id, ")
        s.Append("v_evdet_Record_ID, ")
        s.Append("v_ConfirmingTheReception_Received, ")
        s.Append("v_ConfirmingTheReception_Received_Date, ")
        s.Append("v_WarrantIsEnforced_Received, ")
        s.Append("v_WarrantIsEnforced_Received_Date, ")
        s.Append("v_PersonReleased_Received, ")
        s.Append("v_PersonReleased_Received_Date, ")
        s.Append("v_document_id, ")
        s.Append("s_NotificationStatus, ")
        s.Append("s_CourtsUserID, ")
        s.Append("s_Action_was_send ")
        Return s.ToString
    End Function

    ''' <summary>
    ''' Removes the transfer row for Me.ID, so ID must be set beforehand; SendWarrantNotification
    ''' uses it both to clear an older row before Create and to remove the new row when sending
    ''' throws.
    ''' </summary>
    Private Function Delete() As Boolean
        Dim s As New CStoredProcSQL("Executions_Penal_Evdet_Transfer_Delete")
        s.AddBigIntAsID("ID", Me.ID)
        Return s.Run = 0
    End Function

    ''' <summary>
    ''' Changes only the notification status of row Me.ID; used for FailedToTransfer in
    ''' SendWarrantNotification and by the shared UpdateWarrantOutgoingTransferStatus after a Load.
    ''' </summary>
    Protected Function UpdateOutgoingTransferStatus(ByVal NewStatus As NotificationStatus) As Boolean
        Dim s As New CStoredProcSQL("Executions_Penal_Evdet_Transfer_UpdateNotificationStatus")
        s.AddRetVal()
        s.AddBigIntAsID("RecordID", Me.ID)
        s.AddIntAsID("NewStatus", NewStatus)
        Return 0 = s.Run
    End Function

    ''' <summary>
    ''' Sends the status together with the remote record id, so v_evdet_Record_ID must be set before
    ''' the call, as ReceiveWarrantConfirmation does.
    ''' </summary>
    Protected Function UpdateOutgoingTransferStatusAndDestRecordID(ByVal NewStatus As NotificationStatus) As Boolean
        Dim s As New CStoredProcSQL("Executions_Penal_Evdet_Transfer_UpdateStatus")
        s.AddRetVal()
        s.AddBigIntAsID("RecordID", Me.ID)
        s.AddIntAsID("v_evdet_Record_ID", Me.v_evdet_Record_ID)
        s.AddIntAsID("NewStatus", NewStatus)
        Return 0 = s.Run
    End Function

    ''' <summary>
    ''' Handles the penitentiary's answer to a sent warrant: reads ExecutionId,
    ''' N_Institution_PrisonId, NotificationStatus and PrisonerWarrantId from the first row, checks
    ''' each, requires a pending transfer row for that execution and institution, then stores the
    ''' remote record id and the new status. Returns 0 on success.
    ''' </summary>
    Public Shared Function ReceiveWarrantConfirmation(ByVal ds As DataSet) As Integer

        Dim p_ExecutionID As Long '-- This is the court id     (court executionn id)
        Dim p_N_Institution_PrisonId As Integer '-- This is the penitentiary evdet id
        Dim s_NotificationStatus As NotificationStatus
        ' Declared as Object, so it is converted at run time when passed to
        ' ValidatePrisonerWarrantId (Long) and when assigned to v_evdet_Record_ID (Integer?).
        Dim s_PrisonerWarrantId As Object

        Dim exec_utils As New ExecutionsUtils
        Dim ReturnValue As Integer = 1
        Dim data_transfer_object As ExecutionWarrantTrasnfer = Nothing

        Try

            ' Only row 0 of table 0 is read; a dataset without a table or a row makes this line
            ' throw, which is logged and rethrown.
            p_ExecutionID = Utilities.GetValueAsLong(ds.Tables(0).Rows(0)("ExecutionId"))
            p_N_Institution_PrisonId = Utilities.GetValueAsInt(ds.Tables(0).Rows(0)("N_Institution_PrisonId"))
            s_NotificationStatus = Utilities.GetValueAsInt(ds.Tables(0).Rows(0)("NotificationStatus"))
            s_PrisonerWarrantId = Utilities.GetValueAsInt(ds.Tables(0).Rows(0)("PrisonerWarrantId"))

            ' The checks run in this order and each throws InvalidOperationException, so the first
            ' failing check decides the message; the database lookup for a pending row runs last.
            ValidateExecutionID(p_ExecutionID, "ReceiveWarrantConfirmation")

            ValidatePrisonerWarrantId(s_PrisonerWarrantId, "ReceiveWarrantConfirmation")

            ValidateNewNotificationStatus(s_NotificationStatus, "ReceiveWarrantConfirmation")

            ValidateEvdetInstitution(p_N_Institution_PrisonId, "ReceiveWarrantConfirmation")

            ValidateTransferWithIDInstitutionPeddingConfirm(p_ExecutionID, p_N_Institution_PrisonId)

            data_transfer_object = New ExecutionWarrantTrasnfer()

            ' Only ID and v_evdet_Record_ID are set and the row is not loaded, because the update
            ' procedure needs only these two values and the status.
            data_transfer_object.ID = p_ExecutionID
            data_transfer_object.v_evdet_Record_ID = s_PrisonerWarrantId

            If data_transfer_object.UpdateOutgoingTransferStatusAndDestRecordID(s_NotificationStatus) Then
                ReturnValue = 0
            End If

            ' Turns a non-zero procedure result into an exception, so the row is marked in the
            ' catch block and the caller sees an error rather than a return of 1.
            If ReturnValue <> 0 Then
                Throw New InvalidOperationException()
            End If

        Catch ex As Exception
            log.Error("Error while recieving warrant confirmation", ex)
            ' Any failure after the transfer row was found pending confirmation for this institution
            ' marks it as "confirmed but undefined error" before rethrowing. A failure before that
            ' point leaves every row untouched.
            If data_transfer_object IsNot Nothing Then
                UpdateWarrantOutgoingTransferStatus(p_ExecutionID, NotificationStatus.ConfirmedButUndefinedErrorOccured)
            End If
            Throw
        End Try

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Records that the penitentiary received the paper copy of the warrant. It stores the
    ''' hard-copy date and number on the execution, flags the transfer row as confirmed with status
    ''' ConfirmedAndProcessed, then raises a WarrantHardCopyConfirmation alert. Each step runs only
    ''' when the previous one returned 0, and this method does not reverse earlier steps when a
    ''' later one fails.
    ''' </summary>
    Public Shared Function ReceiveConfirmingTheReceptionOfHardCopy(ByVal ds As DataSet)
        Dim p_ExecutionID As Long '-- This is the court execution id
        Dim p_N_Institution_PrisonId As Integer '-- This is the penitentiary evdet id
        Dim p_HardCopyDate As Date?
        Dim p_HardCopyDocNo As String

        Dim s_PrisonerWarrantId As Integer

        Dim ReturnValue As Integer = 1

        Try

            ' Column presence is checked first because reading a missing column from a DataRow
            ' throws ArgumentException, whose message would not name this request.
            If Not ds.Tables(0).Columns.Contains("HardCopyDate") Then
                Throw New InvalidOperationException(String.Format("No HardCopyDate column provided in {0} request!", "ReceiveConfirmingTheReceptionOfHardCopy"))
            End If

            If Not ds.Tables(0).Columns.Contains("HardCopyDocNo") Then
                Throw New InvalidOperationException(String.Format("No HardCopyDocNo column provided in {0} request!", "ReceiveConfirmingTheReceptionOfHardCopy"))
            End If

            ' DataTable column lookup ignores case when no other column differs only by case, so
            ' Executionid here matches an ExecutionId column.
            p_ExecutionID = Utilities.GetValueAsLong(ds.Tables(0).Rows(0)("Executionid"))
            p_N_Institution_PrisonId = Utilities.GetValueAsInt(ds.Tables(0).Rows(0)("N_Institution_PrisonId"))
            p_HardCopyDate = Utilities.GetValueAsNDate(ds.Tables(0).Rows(0)("HardCopyDate"))
            ' GetSafeValue turns DBNull into Nothing, so an empty document number reaches the
            ' procedure call as Nothing.
            p_HardCopyDocNo = GetSafeValue(ds.Tables(0).Rows(0)("HardCopyDocNo"))
            s_PrisonerWarrantId = Utilities.GetValueAsInt(ds.Tables(0).Rows(0)("PrisonerWarrantId"))

            ValidateExecutionID(p_ExecutionID, "ReceiveConfirmingTheReceptionOfHardCopy")

            ValidatePrisonerWarrantId(s_PrisonerWarrantId, "ReceiveConfirmingTheReceptionOfHardCopy")

            ValidateEvdetInstitution(p_N_Institution_PrisonId, "ReceiveConfirmingTheReceptionOfHardCopy")
            ' Unlike ReceiveWarrantConfirmation, this check does not require the row to be
            ' pending, so a row that already holds a remote record id passes.
            ValidateTransferRecord(p_ExecutionID, p_N_Institution_PrisonId, s_PrisonerWarrantId, "ReceiveConfirmingTheReceptionOfHardCopy")

            Dim sp_ReceptionOfHardCopy As New CStoredProcSQL("Executions_Penal_Update_WarrantHardCopyReveived")
            sp_ReceptionOfHardCopy.AddBigIntAsID("execution_id", p_ExecutionID)
            sp_ReceptionOfHardCopy.AddIntAsID("ConfirmationOfBegining_Institution", p_N_Institution_PrisonId)
            sp_ReceptionOfHardCopy.AddSmallDateTime("ConfirmationOfBegining_Date", p_HardCopyDate)
            sp_ReceptionOfHardCopy.AddVarCharNotEmpty("ConfirmationOfBegining_Number", p_HardCopyDocNo, 50)

            If sp_ReceptionOfHardCopy.Run() = 0 Then
                ' Now update the notification status
                Dim s As New CStoredProcSQL("Executions_Penal_Evdet_Transfer_UpdateHardCopyConfirmation")
                s.AddBigIntAsID("RecordID", p_ExecutionID)
                s.AddBoolean("v_ConfirmingTheReception_Received", True)
                ' The reception date is the server's time of processing; the HardCopyDate from the
                ' request went to the execution in the call above.
                s.AddSmallDateTime("v_ConfirmingTheReception_Received_Date", DateTime.Now)
                s.AddInt("Evdet_Record_ID ", s_PrisonerWarrantId)
                s.AddInt("NotificationStatus ", NotificationStatus.ConfirmedAndProcessed)

                If s.Run() = 0 Then
                    ' Sucess 
                    Dim p As New ExecutionAlert()
                    ' The alert is marked external and carries the penitentiary as its
                    ' institution; its text comes from SetMessageFromAlertType, so the type must
                    ' be set before that call.
                    p.AlertStartDate = Date.Now
                    p.DateReceived = DateTime.Now
                    p.Institution = p_N_Institution_PrisonId
                    p.IsInternal = False
                    p.Execution_ID = p_ExecutionID
                    p.AlertType = ExecutionAlertType.WarrantHardCopyConfirmation
                    p.SetMessageFromAlertType()

                    If p.CreateNew() = 0 Then
                        ReturnValue = 0
                    End If
                End If

            End If

            ' A non-zero value here means one of the three calls did not return 0; throwing means
            ' this method returns only 0 or throws.
            If ReturnValue <> 0 Then
                Throw New InvalidOperationException("Failed to receive ReceptionOfHardCopy notification")
            End If


        Catch ex As Exception
            log.Error("Error while receiving warrant hard copy confirmation", ex)
            Throw
        End Try

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Records that the penitentiary started executing the warrant: stores StartDate as the
    ''' execution's start date, flags the transfer row as enforced with the processing time, and
    ''' raises a WarrantIsEnforced alert. Unlike the other handlers, the institution is read from a
    ''' PenitentiaryId column, and only StartDate is checked for presence up front.
    ''' </summary>
    Public Shared Function ReceiveWarrantIsEnforced(ByVal ds As DataSet)

        Dim p_ExecutionID As Long
        Dim p_N_Institution_PrisonId As Integer
        Dim p_DateOfStartOfExecution As Date?

        Dim s_PrisonerWarrantId As Integer

        Dim ReturnValue As Integer = 1

        Try

            If Not ds.Tables(0).Columns.Contains("StartDate") Then
                Throw New InvalidOperationException("ReceiveWarrantIsEnforced Notification: No 'StartDate' column in the received dataset")
            End If

            p_ExecutionID = Utilities.GetValueAsLong(ds.Tables(0).Rows(0)("ExecutionId"))
            p_N_Institution_PrisonId = Utilities.GetValueAsInt(ds.Tables(0).Rows(0)("PenitentiaryId"))
            p_DateOfStartOfExecution = Utilities.GetValueAsNDate(ds.Tables(0).Rows(0)("StartDate"))
            s_PrisonerWarrantId = Utilities.GetValueAsInt(ds.Tables(0).Rows(0)("PrisonerWarrantId"))

            ValidateExecutionID(p_ExecutionID, "ReceiveConfirmingTheReceptionOfHardCopy")

            ValidatePrisonerWarrantId(s_PrisonerWarrantId, "ReceiveConfirmingTheReceptionOfHardCopy")

            ValidateEvdetInstitution(p_N_Institution_PrisonId, "ReceiveConfirmingTheReceptionOfHardCopy")
            ValidateTransferRecord(p_ExecutionID, p_N_Institution_PrisonId, s_PrisonerWarrantId, "ReceiveWarrantIsEnforced")

            Dim sp_UpdateWarrantStartDate As New CStoredProcSQL("Executions_Penal_Update_WarrantStart")
            sp_UpdateWarrantStartDate.AddBigIntAsID("execution_id", p_ExecutionID)
            sp_UpdateWarrantStartDate.AddSmallDateTime("DateOfStartOfExecution", p_DateOfStartOfExecution)

            If sp_UpdateWarrantStartDate.Run() = 0 Then
                ' Now update the notification status
                Dim wie As New CStoredProcSQL("Executions_Penal_Evdet_Transfer_WarrantIsEnforced")
                ' Only the received flag and date are sent, so the row's notification status is
                ' not changed by this step.
                wie.AddBigIntAsID("RecordID", p_ExecutionID)
                wie.AddBoolean("v_WarrantIsEnforced_Received", True)
                wie.AddSmallDateTime("v_WarrantIsEnforced_Received_Date", DateTime.Now)

                If wie.Run() = 0 Then
                    ' Sucess 
                    Dim p As New ExecutionAlert
                    p.AlertStartDate = Date.Now
                    p.DateReceived = DateTime.Now
                    p.Institution = p_N_Institution_PrisonId
                    p.IsInternal = False
                    p.Execution_ID = p_ExecutionID
                    p.AlertType = ExecutionAlertType.WarrantIsEnforced
                    p.SetMessageFromAlertType()

                    If p.CreateNew() = 0 Then
                        ReturnValue = 0
                    End If
                End If
            End If

            ' As in the hard-copy handler, reaching the return requires ReturnValue to be 0, so
            ' the method returns 0 or throws.
            If ReturnValue <> 0 Then
                Throw New InvalidOperationException()
            End If


        Catch ex As Exception
            log.Error("Error while receiving warrant is enforced notification", ex)
            Throw
        End Try
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Builds an alert from the person and institution data in the request and saves it as
    ''' WarrantPersonReleased; no execution or transfer row is read or updated. A non-zero CreateNew
    ''' result is returned as 1 without throwing.
    ''' </summary>
    Public Shared Function ReceiveWarrantPersonReleased(ByVal ds As DataSet)
        Dim ReturnValue As Integer = 1
        Try

            Dim Evdet_institution_name As String = ""
            Dim nAlert As ExecutionAlert = GetAlertFromWarrantInfo(ds, Evdet_institution_name)

            If nAlert IsNot Nothing Then
                nAlert.AlertType = ExecutionAlertType.WarrantPersonReleased
                ' The message is built after the type is set because it is derived from the type;
                ' the SystemData text prepared by GetAlertFromWarrantInfo stays on the alert.
                nAlert.SetMessageFromAlertType()

                If nAlert.CreateNew = 0 Then
                    ReturnValue = 0
                End If
            Else
                Throw New InvalidOperationException("Cannot generate alert for warrant person released")
            End If

        Catch ex As Exception
            log.Error("Error while receiving warrant person released notification", ex)
            Throw
        End Try
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Follows the same path as ReceiveWarrantPersonReleased and differs only in the alert type,
    ''' WarrantRequest; no transfer row is involved.
    ''' </summary>
    Public Shared Function ReceiveWarrantRequest(ByVal ds As DataSet)
        Dim ReturnValue As Integer = 1
        Try
            '' Generate Evdet Alert 
            Dim Evdet_institution_name As String = ""
            Dim nAlert As ExecutionAlert = GetAlertFromWarrantInfo(ds, Evdet_institution_name)

            If nAlert IsNot Nothing Then
                nAlert.AlertType = ExecutionAlertType.WarrantRequest
                nAlert.SetMessageFromAlertType()

                If nAlert.CreateNew = 0 Then
                    ReturnValue = 0
                End If
            Else
                Throw New InvalidOperationException("Cannot generated alert for Warrant request. Cannot Parse the incomming data for request ReceiveWarrantRequest")
            End If

        Catch ex As Exception
            log.Error("Error while receiving warrant request", ex)
            Throw
        End Try
        Return ReturnValue
    End Function


    ''' <summary>
    ''' Sends one warrant to a destination institution. The old transfer row for the execution is
    ''' deleted, a new one is created with status Transfering, and Load reads it back, so the
    ''' destination used for sending is the one stored in the row. Returns False for a zero id or
    ''' destination, or when Delete or Create does not report success.
    ''' </summary>
    Public Function SendWarrantNotification(ByVal execution_id As Long, ByVal dest_institution_id As Integer, ByVal document_id As Long) As Boolean
        If execution_id = 0 OrElse dest_institution_id = 0 Then
            Return False
        End If
        Me.ID = execution_id
        Try
            ' Create runs only when Delete's procedure returned 0; otherwise the method falls
            ' through to return False without creating a row.
            If Delete() Then
                If Create(execution_id, dest_institution_id, document_id, NotificationStatus.Transfering) Then
                    If Load() Then
                        Dim ds As New DataSet
                        ' GetDataToSendForWarrantTransfer either returns True with the dataset
                        ' filled or throws, for instance for an unmapped prisoner or missing
                        ' dates; a throw goes to the catch below.
                        If GetDataToSendForWarrantTransfer(execution_id, document_id, ds) Then
                            ' The WarrantData table sent here is where the clBodyData overload of
                            ' UpdateWarrantOutgoingTransferStatus later reads ExecutionID from.
                            Utilities.SendNotification(NotificationTypeLiterals.ExecutionWarrantNotification, ds, Me.s_dest_institution_id)
                            Return True
                        End If
                        Return False
                    Else
                        ' Reached when the row just created cannot be read back; the status update
                        ' targets Me.ID, which already holds the execution id.
                        UpdateOutgoingTransferStatus(NotificationStatus.FailedToTransfer)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception, from building the dataset or from sending, tries to remove the newly
            ' created row before rethrowing.
            Me.Delete()
            log.Error("Error while sending warrant notification", ex)
            Throw
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Validates an incoming person dataset and builds an unsaved ExecutionAlert from it; callers
    ''' set the alert type, build the message and save it. Each check throws
    ''' InvalidOperationException naming what is missing, and the catch logs and rethrows, so a
    ''' returned alert is never Nothing.
    ''' </summary>
    Protected Shared Function GetAlertFromWarrantInfo(ByRef ds As DataSet, ByRef evdet_institution_name As String) As ExecutionAlert
        Dim nAlert As ExecutionAlert = Nothing
        Try

            If ds Is Nothing Then
                Throw New InvalidOperationException("Dataset cannot be empty")
            End If

            If ds.Tables.Count = 0 Then
                Throw New InvalidOperationException("Dataset cannot be empty")
            End If

            If Not ds.Tables(0).Columns.Contains("N_Institution_PrisonId") Then
                Throw New InvalidOperationException("N_Institution_PrisonId is missing")
            End If

            ' Kept as Object; it is converted when passed to ValidateEvdetInstitution and
            ' GetInstitutionName, and joined into SystemData as text.
            Dim institutionID As Object = Utilities.GetValueAsInt(ds.Tables(0).Rows(0)("N_Institution_PrisonId"))   ' Evdet ID

            ValidateEvdetInstitution(institutionID, "GetAlertFromWarrantInfo") ' Validate the institution ID

            If Not ds.Tables(0).Columns.Contains("FirstName") Then
                Throw New InvalidOperationException("FirstName is missing")
            End If

            If Not ds.Tables(0).Columns.Contains("LastName") Then
                Throw New InvalidOperationException("LastName is missing")
            End If

            If Not ds.Tables(0).Columns.Contains("FatherName") Then
                Throw New InvalidOperationException("FatherName is missing")
            End If

            If Not ds.Tables(0).Columns.Contains("MotherName") Then
                Throw New InvalidOperationException("MotherName is missing")
            End If

            If Not ds.Tables(0).Columns.Contains("CNP") Then
                Throw New InvalidOperationException("CNP is missing")
            End If

            If Not ds.Tables(0).Columns.Contains("BornDate") Then
                Throw New InvalidOperationException("BornDate is missing")
            End If

            Dim data_transfer_file As String = ""
            evdet_institution_name = ""
            Dim user_First_Name As String = GetSafeValue(ds.Tables(0).Rows(0)("FirstName"))
            Dim user_Last_Name As String = GetSafeValue(ds.Tables(0).Rows(0)("LastName"))
            Dim user_Father_name As String = GetSafeValue(ds.Tables(0).Rows(0)("FatherName"))
            Dim user_Mother_name As String = GetSafeValue(ds.Tables(0).Rows(0)("MotherName"))
            Dim user_CNP As String = GetSafeValue(ds.Tables(0).Rows(0)("CNP"))
            Dim user_BornDate As String

            ' DBNull and Date.MinValue both give an empty string; any other value is formatted
            ' with ToShortDateString, which follows the current culture, and a value CDate cannot
            ' convert throws.
            If GetSafeValue(ds.Tables(0).Rows(0)("BornDate")) IsNot Nothing AndAlso CDate(ds.Tables(0).Rows(0)("BornDate")) <> Date.MinValue Then
                user_BornDate = CDate(ds.Tables(0).Rows(0)("BornDate")).ToShortDateString
            Else
                user_BornDate = String.Empty
            End If

            ' The name is looked up before the text is built because both the ByRef output and
            ' SystemData use it. SystemData is a pipe-separated list of key=value pairs in fixed
            ' order; for institution 7 named X it starts
            ' evdet_institution_id=7|evdet_institution_name=X|person_name= and ends with
            ' person_borndate=, which is empty when no birth date was given.
            evdet_institution_name = Utilities.GetInstitutionName(institutionID)

            '' Generate info text
            data_transfer_file = "evdet_institution_id=" & institutionID & "|" & _
                                 "evdet_institution_name=" & evdet_institution_name & "|" & _
                                 "person_name=" & user_First_Name & "|" & _
                                 "person_surname=" & user_Last_Name & "|" & _
                                 "person_fathersname=" & user_Father_name & "|" & _
                                 "person_mothersName=" & user_Mother_name & "|" & _
                                 "person_cnp=" & user_CNP & "|" & _
                                 "person_borndate=" & user_BornDate

            '' Create the alert
            nAlert = New ExecutionAlert()

            nAlert.AlertStartDate = DateTime.Now         ' Alert intra in viegi din momentul generarii
            nAlert.DateReceived = DateTime.Now           ' Date comunicarii
            nAlert.Institution = institutionID
            nAlert.IsInternal = False                    ' Nu e alerta interna 
            nAlert.SystemData = data_transfer_file       ' Continutul notificarii 

        Catch ex As Exception
            log.Error("Cannot generate alert for warrant notification", ex)
            Throw
        End Try
        Return nAlert
    End Function

    ''' <summary>
    ''' Maps DBNull.Value to Nothing and returns any other value unchanged; with no return type
    ''' declared the result is Object, so callers assigning it to String rely on run-time
    ''' conversion.
    ''' </summary>
    Protected Shared Function GetSafeValue(ByVal value As Object)

        If value Is DBNull.Value Then
            Return Nothing
        Else
            Return value
        End If

    End Function

    ''' <summary>
    ''' Loads the transfer row and sets its status; returns 0 on success and 1 when the id is below
    ''' 1, no row is found, or the update does not report 0.
    ''' </summary>
    Public Shared Function UpdateWarrantOutgoingTransferStatus(ByVal row_id As Long, ByVal status As NotificationStatus) As Integer
        Dim ReturnValue As Integer = 1
        Dim ewt As New ExecutionWarrantTrasnfer()
        If ewt.Load(row_id) Then
            If ewt.UpdateOutgoingTransferStatus(status) Then
                ReturnValue = 0
            End If
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Takes the package that was sent and a transfer-mechanism status, which
    ''' Utilities.GetNotificationStatusFromTransferMechanism maps to a NotificationStatus. A package
    ''' without a WarrantData table or without rows throws here, since the lookup is not guarded.
    ''' </summary>
    Public Shared Function UpdateWarrantOutgoingTransferStatus(ByVal BodyData As clBodyData, ByVal MetaData As clMetaData, ByVal TransferMechanismStatus As Integer) As Integer
        Dim LocalID As Long
        Dim ReturnValue As Integer = 1

        ' The transfer row id is the execution's, from the warrant table of the package sent.
        LocalID = CLng(BodyData.UnpackedDataSet.Tables("WarrantData").Rows(0)("ExecutionID"))

        ReturnValue = UpdateWarrantOutgoingTransferStatus(LocalID, Utilities.GetNotificationStatusFromTransferMechanism(TransferMechanismStatus))
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Only 0 is rejected; a negative id passes this check.
    ''' </summary>
    Public Shared Sub ValidateExecutionID(ByVal exec_id As Long, ByVal methodcall As String)
        If exec_id = 0 Then
            Throw New InvalidOperationException(String.Format("No execution id provided for {0} request!", methodcall))
        End If
    End Sub

    ''' <summary>
    ''' Takes a Long, so the Object value from ReceiveWarrantConfirmation and the Integer ids of the
    ''' other handlers are converted on the way in; only 0 is rejected.
    ''' </summary>
    Public Shared Sub ValidatePrisonerWarrantId(ByVal PrisonerWarrantId As Long, ByVal methodcall As String)
        If PrisonerWarrantId = 0 Then
            Throw New InvalidOperationException(String.Format("Source evdet record id (PrisonerWarrantId) no provided for {0} request!", methodcall))
        End If
    End Sub

    ''' <summary>
    ''' A confirmation may carry only ConfirmedAndProcessed or ConfirmedButNOTProcessed; any other
    ''' status, such as Transfering or FailedToTransfer, throws.
    ''' </summary>
    Public Shared Sub ValidateNewNotificationStatus(ByVal status As NotificationStatus, ByVal methodcall As String)
        Select Case status
            Case NotificationStatus.ConfirmedAndProcessed, NotificationStatus.ConfirmedButNOTProcessed
                ' do nothing 
            Case Else
                Throw New InvalidOperationException(String.Format("Notification status is invalid for {0} request!", methodcall))
        End Select
    End Sub

    ''' <summary>
    ''' OrElse rejects 0 before ExecutionsUtils.ValidateEvdetInstitutionID is called, so the
    ''' institution check runs only for non-zero ids.
    ''' </summary>
    Public Shared Sub ValidateEvdetInstitution(ByVal source_institution As Integer, ByVal methodcall As String)
        Dim utils As New ExecutionsUtils
        If source_institution = 0 OrElse Not utils.ValidateEvdetInstitutionID(source_institution) Then
            Throw New InvalidOperationException(String.Format("source_institution is invalid for {0} request!", methodcall))
        End If
    End Sub

    Public Shared Sub ValidateTransferWithIDInstitutionPeddingConfirm(ByVal id As Long, ByVal source_institution As Integer)
        ' Pending means the row exists for this execution and destination and its
        ' v_evdet_Record_ID is still null or 0; a row whose stored id is 55 does not match, so a
        ' repeated confirmation for it fails here.
        Dim sql = "SELECT TOP 1 ID FROM v_Executions_Penal_Evdet_Transfer WHERE ID=@ID AND s_dest_institution_id=@institution AND ISNULL(v_evdet_Record_ID,0)=0"
        Dim _args(1) As SqlClient.SqlParameter
        _args(0) = New SqlClient.SqlParameter("ID", id)
        _args(1) = New SqlClient.SqlParameter("institution", source_institution)
        ' A matching row yields its ID as the scalar; no row yields a null scalar and the
        ' exception.
        If Utilities.IsNullValue(Utilities.GetScalarValue(sql, _args), True) Then
            Throw New InvalidOperationException("No corespodent record with pedding confirmation for warrant notification!")
        End If
    End Sub

    ''' <summary>
    ''' Same lookup without the pending condition: any transfer row for this execution and
    ''' destination passes.
    ''' </summary>
    Public Shared Sub ValidateTransferRecord(ByVal id As Long, ByVal source_institution As Integer, ByVal PrisonerWarrantId As Integer, ByVal methodCall As String)
        Dim sql = "SELECT TOP 1 ID FROM v_Executions_Penal_Evdet_Transfer WHERE ID=@ID AND s_dest_institution_id=@institution"
        Dim _args(1) As SqlClient.SqlParameter
        _args(0) = New SqlClient.SqlParameter("ID", id)
        _args(1) = New SqlClient.SqlParameter("institution", source_institution)
        If Utilities.IsNullValue(Utilities.GetScalarValue(sql, _args), True) Then
            Throw New InvalidOperationException(String.Format("No corespodent warrant transfer record in request method {0}", methodCall))
        End If
    End Sub

    ''' <summary>
    ''' Defines the single table sent with a warrant; its name WarrantData and its ExecutionID
    ''' column are what the clBodyData overload of UpdateWarrantOutgoingTransferStatus reads back.
    ''' Columns left unset in a new row hold DBNull.
    ''' </summary>
    Private Function GetWarrantNotificationTableSchema() As DataTable
        Dim ResultTable As New DataTable("WarrantData")

        ResultTable.Columns.Add("PrisonerWarrantId", GetType(Integer))
        ResultTable.Columns.Add("PrisonerId", GetType(Integer))
        ResultTable.Columns.Add("N_InstitutieId", GetType(Integer))
        ResultTable.Columns.Add("PenitentiaryId", GetType(Integer))
        ResultTable.Columns.Add("FileNo", GetType(String))
        ResultTable.Columns.Add("FileDate", GetType(Date))
        ResultTable.Columns.Add("WarrantTypeId", GetType(Integer))
        ResultTable.Columns.Add("RecordPenitentiaryId", GetType(Integer))

        ResultTable.Columns.Add("FirstName", GetType(String))
        ResultTable.Columns.Add("LastName", GetType(String))
        ResultTable.Columns.Add("FathersName", GetType(String))
        ResultTable.Columns.Add("MothersName", GetType(String))
        ResultTable.Columns.Add("CNP", GetType(String))
        ResultTable.Columns.Add("ArrivalDate", GetType(Date))
        ResultTable.Columns.Add("ExecutionID", GetType(Long))
        ' Holds the raw document content, not an id; GetDataToSendForWarrantTransfer stores the
        ' DocumentContent bytes here.
        ResultTable.Columns.Add("AttachmentId", GetType(Byte()))

        ResultTable.Columns.Add("SentenceNo", GetType(String))
        ResultTable.Columns.Add("WarrantIssueDate", GetType(Date))
        ResultTable.Columns.Add("WarrantNo", GetType(String))
        ResultTable.Columns.Add("WarrantDate", GetType(Date))

        ResultTable.Columns.Add("ConvictionYears", GetType(Short))
        ResultTable.Columns.Add("ConvictionMonths", GetType(Short))
        ResultTable.Columns.Add("ConvictionDays", GetType(Short))

        ResultTable.Columns.Add("StartDate", GetType(Date))
        ResultTable.Columns.Add("DeedType", GetType(String))
        ResultTable.Columns.Add("DeedParticipationId", GetType(Integer))
        ResultTable.Columns.Add("WasDeedDone", GetType(Boolean))
        ResultTable.Columns.Add("MinorsConvictionTypeId", GetType(Integer))
        ResultTable.Columns.Add("ExecutionNo", GetType(Integer))
        ResultTable.Columns.Add("ExecutionYear", GetType(Int16))

        ResultTable.Columns.Add("IndictmentDocNo", GetType(String))
        ResultTable.Columns.Add("IndictmentDocDate", GetType(Date))

        Return ResultTable
    End Function


    ''' <summary>
    ''' Finds the document with genereaza_dosar=0 for a dossier, trying the current, version and
    ''' archive views in that order; the first view with a row wins and its first row is used.
    ''' Returns False with both ByRef values unchanged when no view has one.
    ''' </summary>
    Private Function GetCreatorDocumentInfo(ByRef actNumber As String, ByRef actDate As Date?, ByVal Dossier_ID As Long) As Boolean
        Dim sqlDocument As New CSQL_sql
        sqlDocument.AddBigIntAsID("id_dosar", Dossier_ID)
        sqlDocument.Open("SELECT id_document, numar_full, data FROM v_Document WHERE id_dosar=@id_dosar AND genereaza_dosar=0")

        If Not sqlDocument.EOF Then
            actNumber = sqlDocument.DaAsString("numar_full")
            actDate = sqlDocument.DaAsDateNullable("data")
            Return True
        End If

        sqlDocument = New CSQL_sql
        sqlDocument.AddBigIntAsID("id_dosar", Dossier_ID)
        sqlDocument.Open("SELECT id_document, numar_full, data FROM v_Version_Document WHERE id_dosar=@id_dosar AND genereaza_dosar=0")
        If Not sqlDocument.EOF Then
            actNumber = sqlDocument.DaAsString("numar_full")
            actDate = sqlDocument.DaAsDateNullable("data")
            Return True
        End If

        sqlDocument = New CSQL_sql
        sqlDocument.AddBigIntAsID("id_dosar", Dossier_ID)
        sqlDocument.Open("SELECT id_document, numar_full, data FROM v_Arhiva_Document WHERE id_dosar=@id_dosar AND genereaza_dosar=0")
        If Not sqlDocument.EOF Then
            actNumber = sqlDocument.DaAsString("numar_full")
            actDate = sqlDocument.DaAsDateNullable("data")
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Builds the one-row WarrantData dataset for an execution. It gathers party data, requires the
    ''' prisoner to be confirmed against the penitentiary and reads the warrant document. It then
    ''' decides the warrant type and fills the remaining columns. Missing inputs throw
    ''' ApplicationException or Exception instead of returning False, and DataSetResult is assigned
    ''' only when the end is reached.
    ''' </summary>
    Public Function GetDataToSendForWarrantTransfer(ByVal execution_id As Long, ByVal document_id As Long, ByRef DataSetResult As DataSet) As Boolean
        Dim DataSetToSend As New DataSet("WarrantNotification")
        Dim WarrantDataTable As DataTable = GetWarrantNotificationTableSchema()
        DataSetToSend.Tables.Add(WarrantDataTable)
        Dim exc As Execution = New Execution(execution_id)
        exc.Load()

        Dim dossier As Dossier = Nothing
        ' The dossier is looked up only when the execution has a national number; without one
        ' FileDate stays DBNull.
        If Not String.IsNullOrEmpty(exc.DossierNationalNumber) Then
            dossier = Utilities.GetDossieByNumarNational(exc.DossierNationalNumber)
        End If

        ' Initialize all data to default values 
        Dim indictmentDocNo As String
        Dim indictmentDocDate As Date?
        Dim warrantTypeString As String
        Dim PersonFirstName As String = String.Empty
        Dim PersonLastName As String = String.Empty
        Dim PersonFatherName As String = String.Empty
        Dim PersonMotherName As String = String.Empty
        Dim PersonCNP As String = String.Empty
        ' These start as Date.MinValue, not Nothing, so they keep HasValue True when
        ' GetPersonDetailsForWarrants does not overwrite them.
        Dim PersonIssueDate As Date? = Date.MinValue
        Dim PersonExparationDate As Date? = Date.MinValue
        Dim PrisonerId As Integer? = Nothing
        Dim DeedParticipationId As Integer? = Nothing
        Dim PersonDeedType As String = ""

        ' Get Person Details
        GetPersonDetailsForWarrants(exc, PersonFirstName, PersonLastName, PersonFatherName, PersonMotherName, PersonCNP, PersonIssueDate, PersonExparationDate, DeedParticipationId, PersonDeedType, PrisonerId)

        Dim prisonerAddress As Address = Nothing
        Dim controllerAddress As New AddressController

        '' verify if prisoner exists in evdet application and it has the same penitentiary according with the address added in ecris 
        Dim _isverifiedOnEvdet As Boolean = PrisonerId.HasValue
        ' PrisonerId is set only from a non-empty EvdetPrisonerId, which the version and archive
        ' party queries select as NULL; without it the method throws below.
        If _isverifiedOnEvdet Then
            Dim addresses As List(Of Address) = controllerAddress.GetAddressObjectsWithDetails(exc.PersonDetails.Person_ID)
            If addresses.Count <> 0 Then
                For Each address As Address In addresses
                    ' The first address whose type is 1 is taken as the prisoner's address; its
                    ' penitentiary id is both checked here and sent as PenitentiaryId.
                    If CInt(address.AdresaDetalii.Tip_adresa) = 1 Then
                        prisonerAddress = address
                        Exit For
                    End If
                Next
            End If

            ' All three must hold: an address was found, it names a penitentiary, and
            ' InitiateDataTransfer.CourtEVDET_VerifyPrisonerInfo accepts the person, prisoner id
            ' and penitentiary; AndAlso keeps .Value from being read on an empty value.
            _isverifiedOnEvdet = prisonerAddress IsNot Nothing AndAlso prisonerAddress.AdresaDetalii.Id_institutie_penitenciar.HasValue AndAlso _
                InitiateDataTransfer.CourtEVDET_VerifyPrisonerInfo(exc.PersonDetails.Person_ID.Value, PrisonerId.Value, prisonerAddress.AdresaDetalii.Id_institutie_penitenciar.Value)
        End If

        If Not _isverifiedOnEvdet Then
            Throw New ApplicationException(NotificationStatusUtils.Message_PrisonerNotMapped)
        End If

        ' Initialize File content and other values 
        Dim DocumentNo As String = String.Empty
        ' Nothing for a Date is Date.MinValue; the check below and the WarrantDate fallback
        ' compare against that value.
        Dim DocumentDate As Date = Nothing
        Dim Document_TipDocument_ID As Integer
        Dim DocumentData() As Byte = Nothing

        ' With a document id of 0 or less, the number stays empty, the date stays MinValue and the
        ' document type stays 0, so the type string below becomes |0|.
        If document_id > 0 Then
            Dim sqlDocument As New CSQL_sql
            sqlDocument.AddBigIntAsID("@id", document_id)
            sqlDocument.Open("SELECT numar_full,Data,DocumentContent,id_tipdocument FROM v_Document WHERE id_document=@id")
            If Not sqlDocument.EOF() Then
                DocumentNo = sqlDocument.DaAsString("numar_full")
                DocumentDate = sqlDocument.DaAsDate("data")
                DocumentData = CType(sqlDocument.Da("DocumentContent"), Byte())
                Document_TipDocument_ID = sqlDocument.DaAsInt("id_tipdocument")
            End If

            ' Also throws when an id was given but no document row exists, since both values then
            ' keep their defaults.
            If String.IsNullOrEmpty(DocumentNo) OrElse DocumentDate = Nothing Then
                Throw New ApplicationException("Data şi numărul mandatului sunt obligatorii pentru ca acesta să poată fi expediat către penitenciar.")
            End If
        End If

        ' Add record
        Dim drWarrant As DataRow = WarrantDataTable.NewRow()
        ' The row joins the table before it is filled; the later assignments write straight into
        ' the table's row.
        WarrantDataTable.Rows.Add(drWarrant)
        drWarrant.Item("N_InstitutieId") = Utilities.GetCurrentInstitutionID
        If Not prisonerAddress Is Nothing Then
            drWarrant.Item("PenitentiaryId") = prisonerAddress.AdresaDetalii.Id_institutie_penitenciar
        End If

        drWarrant.Item("FileNo") = exc.DossierNationalNumber
        If Not dossier Is Nothing Then
            drWarrant.Item("FileDate") = dossier.Data
        End If

        Dim controller As New MasterConfigController
        ' Both parameters hold document type ids as text; the match below wraps the type in pipes,
        ' so each id in a parameter must have | on both sides to be found.
        Dim param_arest_preventiv As String = controller.GetParameters("id_warrant_document_types_for_executions_arest_preventiv").Valoare_str
        Dim param_pedeapsa_definitiva As String = controller.GetParameters("id_warrant_document_types_for_executions_condamnari_definitive").Valoare_str

        ' Type 12 becomes |12|, which is found in |5|12|, while type 2 becomes |2|, which is not,
        ' so one id cannot match inside another.
        warrantTypeString = "|" & Document_TipDocument_ID.ToString() & "|"


        ' Warrant type
        drWarrant.Item("WarrantTypeId") = ExecutionWarrantSection.CondamnariDefinitive
        ' CondamnariDefinitive is the default; a document type in neither list keeps it when the
        ' decision has a final date.
        drWarrant.Item("WarrantNo") = DocumentNo
        drWarrant.Item("WarrantDate") = DocumentDate

        ' The first list is checked first, so a type listed in both parameters is sent as
        ' Arestpreventiv.
        If param_arest_preventiv.Contains(warrantTypeString) Then
            ' Warrant type 1 = Execution warrant for arest_preventiv, 3 = Execution WarrantComunicationOfSentence, 2 = Execution Warrant for pedeapsa definitiva
            drWarrant.Item("WarrantTypeId") = ExecutionWarrantSection.Arestpreventiv

        ElseIf param_pedeapsa_definitiva.Contains(warrantTypeString) Then
            ' Warrant type 1 = Execution warrant for arest_preventiv, 3 = Execution WarrantComunicationOfSentence, 2 = Execution Warrant for pedeapsa definitiva
            drWarrant.Item("WarrantTypeId") = ExecutionWarrantSection.CondamnariDefinitive


        Else
            ' Reached for a type in neither list: without the date the decision became final, the
            ' type becomes CondamnariInPrimaInstanta, and a missing warrant number or date falls
            ' back to the execution number or registration date.
            If Not exc.CommunicationInfo.DateWhenTheDecisionBecameFinal.HasValue Then
                drWarrant.Item("WarrantTypeId") = ExecutionWarrantSection.CondamnariInPrimaInstanta

                If String.IsNullOrEmpty(CStr(drWarrant.Item("WarrantNo"))) Then

                    drWarrant.Item("WarrantNo") = exc.ExecutionNumber
                End If

                ' Date.MinValue is what WarrantDate holds when no document supplied a date.
                If drWarrant.Item("WarrantDate") = Date.MinValue Then
                    drWarrant.Item("WarrantDate") = exc.DateOfRegistration
                End If
            End If
        End If


        ' Initialize this entities from person details 
        drWarrant.Item("FirstName") = PersonFirstName
        drWarrant.Item("LastName") = PersonLastName
        drWarrant.Item("FathersName") = PersonFatherName
        drWarrant.Item("MothersName") = PersonMotherName
        drWarrant.Item("CNP") = PersonCNP
        drWarrant.Item("PrisonerId") = PrisonerId
        drWarrant.Item("ExecutionID") = exc.Execution_ID
        drWarrant.Item("AttachmentId") = DocumentData
        drWarrant.Item("SentenceNo") = exc.CommunicationInfo.SolutionDocumentNumber

        ' For Arestpreventiv the issue date comes from the party row; a prisoner id was found, so
        ' that row was read, and an empty value means its issue date column was empty, which
        ' throws. Other types use the execution's hearing date.
        If drWarrant.Item("WarrantTypeId") = ExecutionWarrantSection.Arestpreventiv Then
            If PersonIssueDate.HasValue Then
                drWarrant.Item("WarrantIssueDate") = PersonIssueDate
            Else
                Throw New Exception("Data emiterii mandatului nu a fost introdusa pentru partea")
            End If
        Else

            drWarrant.Item("WarrantIssueDate") = exc.GetHearingDate()
        End If


        ' Missing imprisonment parts are sent as 0; 2 years with no months or days gives 2, 0, 0.
        drWarrant.Item("ConvictionYears") = exc.PunishmentFinal.Imprisonment.Years.GetValueOrDefault()
        drWarrant.Item("ConvictionMonths") = exc.PunishmentFinal.Imprisonment.Months.GetValueOrDefault()
        drWarrant.Item("ConvictionDays") = exc.PunishmentFinal.Imprisonment.Days.GetValueOrDefault()

        ' A start date is required; without one the method throws before the object data is
        ' loaded.
        If exc.DateOfStartOfExecution.HasValue Then
            drWarrant.Item("StartDate") = exc.DateOfStartOfExecution
        Else
            Throw New Exception("Data punerii în executare a hotărârii nu a fost introdusa pentru partea")
        End If

        ' Get object details
        exc.LoadObjectsData(True)
        ' Objects are loaded on the line above because GetExecutionObjectDetail reads only
        ' exc.Objects.
        drWarrant.Item("DeedType") = GetExecutionObjectDetail(execution_id, exc)

        If DeedParticipationId.HasValue Then
            drWarrant.Item("DeedParticipationId") = DeedParticipationId
        End If

        If Not String.IsNullOrEmpty(PersonDeedType) Then
            ' consumat is tested first, so text containing both words gives True; text containing
            ' neither leaves WasDeedDone as DBNull.
            If PersonDeedType.Contains("consumat") Then
                drWarrant.Item("WasDeedDone") = True
            ElseIf PersonDeedType.Contains("tentativa") Then
                drWarrant.Item("WasDeedDone") = False
            End If
        End If

        ' Stores whether the main punishment has a reeducation center id, as True or False, in
        ' this integer column.
        If Not IsNothing(exc.PunishmentMainDetails.ReeducationCenter_ID) Then
            drWarrant.Item("MinorsConvictionTypeId") = True
        Else
            drWarrant.Item("MinorsConvictionTypeId") = False
        End If

        drWarrant.Item("ExecutionNo") = exc.ExecutionNumber
        drWarrant.Item("ExecutionYear") = exc.ExecutionNumberYear

        indictmentDocNo = ""
        indictmentDocDate = Nothing

        ' Dossier_ID.Value throws when the execution has no dossier id. When no creator document
        ' is found, both indictment columns stay DBNull, and a document without a date leaves only
        ' the date empty.
        If GetCreatorDocumentInfo(indictmentDocNo, indictmentDocDate, exc.Dossier_ID.Value) Then
            drWarrant.Item("IndictmentDocNo") = indictmentDocNo

            If indictmentDocDate.HasValue Then
                drWarrant.Item("IndictmentDocDate") = indictmentDocDate.Value
            End If
        End If

        DataSetResult = DataSetToSend
        Return True
    End Function

    ''' <summary>
    ''' Fills the ByRef outputs from the execution's party, trying the current, version and archive
    ''' party views in that order. A missing or 0 person id returns at once and leaves every output
    ''' as the caller set it. When no view has the party, only the names are filled, split from the
    ''' full name.
    ''' </summary>
    Public Sub GetPersonDetailsForWarrants(ByRef exec As Execution, ByRef person_FirstName As String, ByRef person_LastName As String, ByRef person_FathersName As String, ByRef person_MothersName As String, ByRef person_CNP As String, ByRef person_IssueDate As Date?, ByRef person_ExparationDate As Date?, ByRef person_TipParticipari As Integer?, ByRef person_TipInfractiuni As String, ByRef person_PrisonerId As Integer?)
        If exec.PersonDetails.Person_ID.GetValueOrDefault() = 0 Then
            Return
        Else
            Dim PersonFound As Boolean = True
            ' Reset so that a row without EvdetPrisonerId, including every version or archive row,
            ' leaves no prisoner id.
            person_PrisonerId = Nothing
            Dim sqlPerson As New CSQL_sql
            sqlPerson.AddBigIntAsID("id", exec.PersonDetails.Person_ID)
            sqlPerson.Open(query_normal)

            If sqlPerson.EOF() Then
                sqlPerson = New CSQL_sql
                sqlPerson.AddBigIntAsID("id", exec.PersonDetails.Person_ID)
                sqlPerson.Open(query_Versions)

                If sqlPerson.EOF() Then
                    sqlPerson = New CSQL_sql
                    sqlPerson.AddBigIntAsID("id", exec.PersonDetails.Person_ID)
                    sqlPerson.Open(query_Archive)

                    If sqlPerson.EOF() Then
                        PersonFound = False
                    End If
                End If
            End If

            If PersonFound Then
                person_FirstName = sqlPerson.DaAsString("pf_prenume")
                person_LastName = sqlPerson.DaAsString("pf_nume")
                person_FathersName = sqlPerson.DaAsString("nume_tata")
                person_MothersName = sqlPerson.DaAsString("nume_mama")


                person_ExparationDate = sqlPerson.DaAsDateNullable("DataExpirariiMandatulu")
                person_IssueDate = sqlPerson.DaAsDateNullable("DataEmiteriiMandatulu")


                person_TipInfractiuni = CStr(sqlPerson.Da("ModeOfInfractions"))
                person_TipParticipari = CType(sqlPerson.Da("ModeOfParticipation"), Integer?)

                If sqlPerson.Da("EvdetPrisonerId") <> Nothing Then
                    person_PrisonerId = sqlPerson.DaAsInt("EvdetPrisonerId")
                End If

                ' The identification number is used as CNP only when the identification type
                ' column is 1; otherwise person_CNP keeps the value passed in.
                If sqlPerson.DaAsInt("id_tipnumaridentificare") = 1 Then
                    person_CNP = sqlPerson.DaAsString("numar_identificare")
                End If
            Else
                Dim sTemp As String = exec.PersonDetails.Person_FullName
                ' Split on single spaces after trimming: A B C gives first name A and last name C,
                ' dropping the middle part; a single word goes entirely into the first name and
                ' leaves the last name as passed in.
                Dim Elements As String() = sTemp.Trim().Split(New Char() {" "c})
                If Elements.Length > 1 Then
                    person_FirstName = Elements(0).Trim()
                    person_LastName = Elements(Elements.Length - 1).Trim()
                Else
                    person_FirstName = exec.PersonDetails.Person_FullName
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The three party queries select the same columns in the same order, so the reading code works
    ''' with whichever one matched; only the current view supplies EvdetPrisonerId. As instance
    ''' fields they are set when the object is constructed.
    ''' </summary>
    Dim query_normal As String = "SELECT pf_nume, pf_prenume, nume_tata, nume_mama, id_tipnumaridentificare, numar_identificare, DataEmiteriiMandatulu, DataExpirariiMandatulu, ModeOfParticipation, ModeOfInfractions,EvdetPrisonerId FROM v_Parte_Parte_Detalii WHERE id_parte=@id"
    Dim query_Versions As String = "SELECT pf_nume, pf_prenume, nume_tata, nume_mama, id_tipnumaridentificare, numar_identificare, DataEmiteriiMandatulu, DataExpirariiMandatulu, ModeOfParticipation, ModeOfInfractions,NULL as EvdetPrisonerId FROM v_Version_Parte_Parte_Detalii WHERE id_parte=@id"
    Dim query_Archive As String = "SELECT pf_nume, pf_prenume, nume_tata, nume_mama, id_tipnumaridentificare, numar_identificare, DataEmiteriiMandatulu, DataExpirariiMandatulu, ModeOfParticipation, ModeOfInfractions,NULL as EvdetPrisonerId FROM v_Arhiva_Parte_Parte_Detalii WHERE id_parte=@id"

    ''' <summary>
    ''' Joins the legal references of every object detail as Articol,Alineat,Punct,Teza,Litera, one
    ''' per line, capped at 1000 characters. Appending stops once the text reaches the cap, and the
    ''' last appended line may overshoot it, which the truncation below removes.
    ''' </summary>
    Protected Function GetExecutionObjectDetail(ByVal executionId As Long, ByVal exec As Execution) As String
        Dim nRetStr As New StringBuilder
        Dim maxFields As Integer = 1000
        For Each nObj As ExecutionObject In exec.Objects
            For Each det As ExecutionObjectDetails In nObj.ObjectDetails
                If nRetStr.Length >= maxFields Then
                    Exit For
                End If

                If nRetStr.Length > 0 Then
                    nRetStr.AppendLine()
                End If

                nRetStr.Append(det.Articol).Append(",").Append(det.Alineat).Append(",").Append(det.Punct).Append(",").Append(det.Teza).Append(",").Append(det.Litera)
            Next
            If nRetStr.Length >= maxFields Then
                Exit For
            End If
        Next
        ' At 990 characters, a two-character Windows line break plus a 25-character entry gives
        ' 1017, so the last 17 characters are removed to leave exactly 1000.
        If nRetStr.Length > maxFields Then
            nRetStr.Remove(maxFields, nRetStr.Length - maxFields)
        End If
        Return nRetStr.ToString
    End Function

    ''' <summary>
    ''' Creates a transfer row through EvdetTransferController rather than the stored procedure used
    ''' by Create; a document id of 0 or less is passed as Nothing. dt_transfer and institution_ID
    ''' are not assigned here, so every position that takes them receives Nothing.
    ''' </summary>
    Protected Sub CreateWarrantNotificationEvdetTransfer(ByVal executionId As Long, ByVal document_id As Long, ByVal destinationId As Integer)
        Dim idDocument As System.Nullable(Of Long) = Nothing

        If document_id > 0 Then
            idDocument = document_id
        End If

        Dim dt_transfer As Date?
        Dim institution_ID As Integer?
        EvdetTransferController.CreateExecutionPenalEvdetTransfer(executionId, 1, False, DateTime.Now, _
                           dt_transfer, True, destinationId, institution_ID, False, dt_transfer, False, dt_transfer, False, dt_transfer, idDocument, institution_ID, False)
    End Sub
End Class
