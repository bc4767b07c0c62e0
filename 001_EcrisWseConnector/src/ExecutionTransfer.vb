' Records penal execution transfers between institutions and exchanges them through the
' notification service. On the sending side, SendExecution checks the required fields and looks
' for an earlier Transfered row to flag a second notification. It then builds the dataset from the
' Execution, creates the transfer row through a stored procedure and sends the dataset carrying
' the new row id. On the receiving side, ReceiveExecution updates or creates the local execution
' and always answers through SendExecutionConfirmation. ReceiveExecutionConfirmation and
' UpdateExecutionOutgoingTransferStatus then write the returned status back to the sender's row.
Imports ECRIS.Court.Entities
Imports ECRIS.Court.BusinessLogic
Imports DataTransferUtilities
Imports System.Data.SqlClient

Public Class ExecutionTransfer
    Public id As Long
    Public id_execution As Long
    Public dest_institution_id As Integer
    Public dest_institution_name As String
    Public dest_dossier_national_number As String
    Public s_DateSend As DateTime
    ''' <summary>
    ''' Starts as the current User_ID; SendExecution refuses to send when this is below 1.
    ''' </summary>
    Public s_CourtsUserID As Integer = User_ID
    Public s_NotificationStatus As NotificationStatus
    ''' <summary>
    ''' Shared column list that callers extend with a WHERE clause; the selected columns must match
    ''' what FillCommonProperties reads.
    ''' </summary>
    Public Shared query As String = _
"SELECT id, id_execution, dest_institution_id, dest_institution_name, dest_dossier_national_number, " & _
"s_DateSend, s_CourtsUserID, s_NotificationStatus " & _
"FROM v_Executions_penal_Transfers "

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Sets only the key, which is all UpdateOutgoingTransferStatus needs.
    ''' </summary>
    Public Sub New(ByVal id As Long)
        Me.id = id
    End Sub
    Public Function Load(ByVal transfer_id As Long) As Boolean
        Me.id = transfer_id
        Return Me.Load()
    End Function

    ''' <summary>
    ''' Returns False without querying for ids of 0 or less; on a match, every column, id included,
    ''' is copied into this object.
    ''' </summary>
    Public Function Load() As Boolean
        If id <= 0 Then
            Return False
        End If
        Dim sql As New CSQL_sql
        sql.AddBigInt("id", id)
        sql.Open(query & " WHERE id=@id")
        If sql.EOF() = False Then
            ExecutionTransfer.FillCommonProperties(Me, sql)
            Return True
        End If
        Return False

    End Function


    ''' <summary>
    ''' Any failed check returns False before a row is written or a message sent.
    ''' </summary>
    Public Overloads Function SendExecution() As Boolean

        If Me.id_execution < 1 Then Return False
        If Me.dest_institution_id < 1 Then Return False
        If Me.s_CourtsUserID < 1 Then Return False
        If String.IsNullOrEmpty(Me.dest_dossier_national_number) Then Return False

        ' Initial status stored in the new transfer row; the confirmation from the receiver later
        ' replaces it.
        Me.s_NotificationStatus = NotificationStatus.Transfering ' default 

        ' If a row for the same execution, destination and dossier already reached Transfered,
        ' this send is a second notification; the receiver then updates its existing execution
        ' instead of creating one.
        Dim IsSeccondNotification As Boolean = False
        ' vezi daca am mai reminder pentru a seta flag-ul IsSeccondNotification	
        Dim v = Utilities.GetScalarValue("SELECT id FROM v_Executions_Penal_Transfers WHERE id_execution=" & Me.id_execution & " AND dest_institution_id=" & Me.dest_institution_id & " AND dest_dossier_national_number=@dest_dossier_national_number AND s_NotificationStatus=" & NotificationStatus.Transfered, New SqlParameter("@dest_dossier_national_number", Me.dest_dossier_national_number))
        If Utilities.HasValue(v, True) Then
            IsSeccondNotification = True
        End If

        ' Built before the transfer row exists, so the id cell starts as Nothing and gets the new
        ' row id only after CreateTransferRecord succeeds; id_execution was checked above, so this
        ' is never Nothing here.
        Dim ds As DataSet = Me.GetDataToSend(IsSeccondNotification)


        'pregatesc obiectul pentru a fi salvat
        If Not Me.CreateTransferRecord() Then Return False

        'setez ID-ul obiectului
        ds.Tables("ExecutionTransferObjectInfo").Rows(0).Item("id") = id
        ds.Tables("ExecutionTransferObjectInfo").Rows(0).Item("IsSeccondNotification") = IsSeccondNotification
        'trimit notificarea
        Utilities.SendNotification(NotificationTypeLiterals.ExecutionTransfer, ds, Me.dest_institution_id)


        ' True means the message was handed to SendNotification; its return value does not change
        ' this result.
        Return True
    End Function

    ''' <summary>
    ''' Inserts the transfer row with the current time and status. Only a Run result of 0 stores
    ''' new_id in Me.id; any other result returns False and leaves id unchanged.
    ''' </summary>
    Protected Function CreateTransferRecord() As Boolean

        Dim sql As New CStoredProcSQL("Executions_Penal_Transfer_Create")
        sql.AddBigIntAsID("id_execution", Me.id_execution)
        sql.AddIntAsID("dest_institution_id", Me.dest_institution_id)
        sql.AddIntAsID("s_CourtsUserID", Me.s_CourtsUserID)
        sql.AddSmallInt("s_NotificationStatus ", Me.s_NotificationStatus)
        sql.AddSmallDateTime("s_DateSend", DateTime.Now())
        ' The dossier number is sent as varchar with a length of 25.
        sql.AddVarChar("dest_dossier_national_number", Me.dest_dossier_national_number, 25)
        sql.AddBigIntOut("new_id")

        If sql.Run = 0 Then
            Me.id = sql.ParamAsID("new_id")
            Return True
        Else : Return False
        End If


    End Function

    ''' <summary>
    ''' Extends the execution's own dataset with a one-row ExecutionTransferObjectInfo table. The
    ''' table holds id (filled later by SendExecution), the execution id, this institution's id and
    ''' the second-notification flag. The receiver uses institution_id as the address for its
    ''' confirmation.
    ''' </summary>
    Protected Function GetDataToSend(ByVal IsSeccondNotification As Boolean) As DataSet
        If Me.id_execution < 1 Then Return Nothing
        Dim exec As New Execution(Me.id_execution)
        ' Sets the flag on DetailsFromHigherCourt as well as passing it in, before the dataset is
        ' built.
        exec.DetailsFromHigherCourt.IsSecondNotification = IsSeccondNotification
        Dim ds = exec.GetDataToSend(IsSeccondNotification)
        ds.Tables.Add("ExecutionTransferObjectInfo")
        ds.Tables("ExecutionTransferObjectInfo").Columns.Add("id")
        ds.Tables("ExecutionTransferObjectInfo").Columns.Add("execution_id")
        ds.Tables("ExecutionTransferObjectInfo").Columns.Add("institution_id")
        ds.Tables("ExecutionTransferObjectInfo").Columns.Add("IsSeccondNotification")
        '1 row
        ds.Tables("ExecutionTransferObjectInfo").Rows.Add(New Object() {Nothing, _
                                                                         Me.id_execution, _
                                                                         Utilities.GetCurrentInstitutionID(), _
                                                                         IsSeccondNotification})
        Return ds
    End Function

    ''' <summary>
    ''' Throws instead of returning False when no record id is set; True only when the stored
    ''' procedure's Run returns 0.
    ''' </summary>
    Protected Function UpdateOutgoingTransferStatus(ByVal NewStatus As NotificationStatus) As Boolean
        If Me.id < 1 Then
            Throw New ApplicationException("Execution Transfer Record ID not specified!")
        End If

        Dim sql As New CStoredProcSQL("Executions_Penal_Transfer_UpdateNotificationStatus")
        sql.AddBigIntAsID("ID", Me.id)
        sql.AddIntAsID("@NewStatus", CInt(NewStatus))
        Dim ResultValue
        ResultValue = sql.Run()
        Return IIf(ResultValue = 0, True, False)

    End Function

    ''' <summary>
    ''' Reads back the transfer id that SendExecution placed in ExecutionTransferObjectInfo and maps
    ''' the mechanism status before storing it; returns 0 on success and 1 on failure.
    ''' </summary>
    Public Shared Function UpdateExecutionOutgoingTransferStatus(ByVal BodyData As clBodyData, ByVal MetaData As clMetaData, ByVal status As Integer) As Integer
        Dim obj_id As Long = BodyData.UnpackedDataSet.Tables("ExecutionTransferObjectInfo").Rows(0).Item(("id"))
        Dim obj As New ExecutionTransfer(obj_id)
        Return If(obj.UpdateOutgoingTransferStatus(GetNotificationStatusFromTransferMechanism(status)), 0, 1)
    End Function

    ''' <summary>
    ''' Returns 0 only when the execution was updated or created. The id and institution_id are read
    ''' before the Try, so a failure there propagates without sending a confirmation.
    ''' </summary>
    Public Shared Function ReceiveExecution(ByVal ds As DataSet) As Integer

        Dim RetVal As Integer = 1
        Dim IncomingExecutionObjectID As Long = ds.Tables("ExecutionTransferObjectInfo").Rows(0).Item("id")
        Dim institutionID As Integer = ds.Tables("ExecutionTransferObjectInfo").Rows(0).Item("institution_id")

        ' Reported back unless one of the branches below succeeds.
        Dim myNewExecutionStatus As NotificationStatus = NotificationStatus.ConfirmedButNOTProcessed
        Dim myExecutionID As Long = 0
        Try

            Dim lexecution As New Execution
            lexecution.ReadValues(ds)

            ' Matches a local execution on the higher court's institution, execution number and
            ' year, national dossier number, person id and full name. A Nothing dossier number or
            ' name is compared as an empty string. Only a result above 0 counts as an existing
            ' execution below.
            myExecutionID = GetValueAsLong(GetScalarValue("SELECT id_execution FROM v_Executions_Penal_FlatData_Ext " & _
                                                              "WHERE HigherCourtInstitution_ID=" & lexecution.DetailsFromHigherCourt.Institution_ID & _
                                                              " AND HigherCourtExecutionNumber=" & lexecution.DetailsFromHigherCourt.ExecutionNumber & _
                                                              " AND HigherCourtExecutionNumberYear=" & lexecution.DetailsFromHigherCourt.ExecutionNumberYear & _
                                                              " AND HigherCourtDossierNumarNational=@DossierNumarNational" & _
                                                              " AND Person_ID=" & lexecution.PersonDetails.Person_ID & _
                                                              " AND Person_FullName=@Person_FullName", _
                                                              New SqlParameter("@DossierNumarNational", If(lexecution.DetailsFromHigherCourt.DossierNumarNational, String.Empty)), _
                                                              New SqlParameter("@Person_FullName", If(lexecution.PersonDetails.Person_FullName, String.Empty))))

            'daca exista deje transferul in baza de date si se trimite a doua notificare
            lexecution.Execution_ID = myExecutionID

            ' Updates only when the sender flagged a second notification and a match was found.
            ' Any other case, such as a second notification with no match, goes to
            ' CreateIncomingExecution with the found id, which may be 0.
            If (lexecution.DetailsFromHigherCourt.IsSecondNotification AndAlso myExecutionID > 0) Then
                'urmeaza un update

                Dim conn As New SqlConnection(Utilities.ConnectionString)
                conn.Open()
                ' The update runs in its own transaction and is committed only when Update returns
                ' 0; any other result is rolled back.
                Dim trans As SqlTransaction = conn.BeginTransaction("MyTrans")
                Try

                    RetVal = lexecution.Update(trans)
                    If RetVal = 0 Then
                        'commit the transaction
                        trans.Commit()
                        conn.Close()
                        myNewExecutionStatus = NotificationStatus.ConfirmedAndProcessed
                        ' The alert is raised after the commit and after the connection is closed.
                        lexecution.CreateAlertForIncomingExecution()
                        RetVal = 0

                    Else
                        trans.Rollback()
                        conn.Close()
                    End If
                Catch ex As Exception
                    Try
                        trans.Rollback()
                        conn.Close()
                    Catch ex2 As Exception
                    End Try
                End Try

            ElseIf (lexecution.CreateIncomingExecution(myExecutionID)) Then
                myNewExecutionStatus = NotificationStatus.ConfirmedAndProcessed
                lexecution.CreateAlertForIncomingExecution()
                RetVal = 0
            End If

        Catch ex As Exception
            ' Lookup or create errors are logged, and the method returns 1 unless a branch had
            ' already succeeded.
            PageBase.Log_Generic_Error("Incoming Execution Notification", ex.ToString, -1)
        Finally
            ' Runs on success and on failure, so the sender always gets its own transfer id back
            ' with a status to store.
            SendExecutionConfirmation(IncomingExecutionObjectID, myNewExecutionStatus, institutionID, myExecutionID)
        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' Sender-side handler: reads SourceID and Status from the first table, as laid out by
    ''' SendExecutionConfirmation, and writes that status to the matching transfer row; returns 0 or
    ''' 1.
    ''' </summary>
    Public Shared Function ReceiveExecutionConfirmation(ByVal ds As DataSet) As Integer
        Dim SourceObjectID As Long = ds.Tables(0).Rows(0).Item("SourceID")
        Dim answer = CType(ds.Tables(0).Rows(0).Item("Status"), NotificationStatus)
        Dim obj As New ExecutionTransfer(SourceObjectID)
        Return If(obj.UpdateOutgoingTransferStatus(answer), 0, 1)
    End Function

    ''' <summary>
    ''' Builds a one-table, one-row message holding the sender's transfer id and the status as an
    ''' Integer; newgeneratedExecutionID is not put into the message. Returns whatever
    ''' SendNotification returns.
    ''' </summary>
    Public Shared Function SendExecutionConfirmation(ByVal SourceObjectID As Long, ByVal answer As NotificationStatus, ByVal destinationID As Integer, ByVal newgeneratedExecutionID As Long) As Integer

        Dim msg As New DataSet
        msg.Tables.Add()
        msg.Tables(0).Columns.Add("SourceID")
        msg.Tables(0).Columns.Add("Status")
        msg.Tables(0).Rows.Add(New Object() {SourceObjectID, CInt(answer)})
        Dim retValue As Integer = Utilities.SendNotification(NotificationTypeLiterals.ExecutionTransferConfirmation, msg, destinationID)
        Return retValue

    End Function

    ''' <summary>
    ''' Returns an empty list for ids below 1; otherwise lists every transfer of the execution,
    ''' newest first by id.
    ''' </summary>
    Shared Function GetTransfersFromExecutionID(ByVal execution_id As Long) As List(Of ExecutionTransfer)
        Dim l As New List(Of ExecutionTransfer)
        If execution_id < 1 Then Return l
        Dim sql As New CSQL_sql
        sql.AddBigInt("exec_id", execution_id)
        sql.Open(query & " WHERE id_execution=@exec_id ORDER BY id DESC")
        While sql.EOF() = False
            Dim obj As New ExecutionTransfer
            obj.id = sql.DaAsLong("id")
            ExecutionTransfer.FillCommonProperties(obj, sql)
            l.Add(obj)
            sql.MoveNext()
        End While
        Return l
    End Function

    ''' <summary>
    ''' Copies the current row only and does not advance the reader, so loops must call MoveNext
    ''' themselves. At EOF it returns False and leaves obj unchanged.
    ''' </summary>
    Public Shared Function FillCommonProperties(ByRef obj As ExecutionTransfer, ByRef sql As CSQL_sql) As Boolean
        If sql.EOF() = False Then
            obj.id = sql.DaAsLong("id")
            obj.id_execution = sql.DaAsLong("id_execution")
            obj.dest_dossier_national_number = sql.Da("dest_dossier_national_number")
            obj.dest_institution_id = sql.DaAsInt("dest_institution_id")
            obj.dest_institution_name = sql.Da("dest_institution_name")
            obj.s_CourtsUserID = sql.DaAsInt("s_CourtsUserID")
            obj.s_DateSend = sql.DaAsDate("s_DateSend")
            obj.s_NotificationStatus = sql.DaAsInt("s_NotificationStatus")
            Return True
        Else : Return False
        End If
    End Function

    ''' <summary>
    ''' Returns an empty string when the status is None. Otherwise it returns an HTML fragment of
    ''' institution, dossier, date and status lines separated by &lt;br /&gt;, ending with a dashed
    ''' line so several transfers can be stacked.
    ''' </summary>
    Public Function GetMessage() As String
        Dim msg As String = String.Empty
        If s_NotificationStatus <> NotificationStatus.None Then
            msg += "INST.: " & dest_institution_name
            msg += "<br />"
            msg += "DOSARE: " & dest_dossier_national_number
            msg += "<br />"
            msg += "DATA: " & s_DateSend.ToShortDateString()
            msg += "<br />"
            msg += "STATUS: " & NotificationStatusUtils.GetMessage(s_NotificationStatus)
            msg += "<br />------------------"
        End If
        Return msg
    End Function
End Class
