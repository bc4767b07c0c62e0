Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Public Class DataTransporter

    ''' <summary>
    ''' Connection string handed to SqlHelper by every method; it is set once in the constructor and
    ''' not changed afterwards.
    ''' </summary>
    Private ConnectionString As String = String.Empty

    ''' <summary>
    ''' Only stores the connection string; each method below passes it to SqlHelper together with
    ''' the procedure name, so no connection is held between calls.
    ''' </summary>
    Public Sub New(ByVal connection_string As String)
        ConnectionString = connection_string
    End Sub

    ''' <summary>
    ''' Gets Transfer Package At Specific State
    ''' </summary>
    ''' <param name="Status">Transfer Status</param>
    ''' <returns>Picked Package</returns>
    Public Function GetPackageFromInputLog(ByVal Status As TransferStatus) As clPackageSet
        ' The TransferStatus value is widened to Int32 to fit the private GetPackageFromLog, and
        ' FailedCount takes its default of 0, so the procedure receives ("Input", Status, 0).
        Return GetPackageFromLog("Input", Status)
    End Function

    ''' <summary>
    ''' Gets One Transfer Package that has specific State
    ''' from output log table
    ''' </summary>
    ''' <returns>Package to get a package from</returns>
    Public Function GetPackageFromOutputLog(ByVal Status As TransferStatus) As clPackageSet
        Return GetPackageFromLog("Output", Status)
    End Function

    ''' <summary>
    ''' Gets one package which has processing status to be processed
    ''' </summary>
    ''' <returns>Package to be processed</returns>
    Public Function GetNewPackageFromInputLog() As clPackageSet
        ' Passes the literal status 1 rather than a TransferStatus member, with FailedCount 0;
        ' GetTransferedFromOutputLog sends the same code against the Output log.
        Return GetPackageFromLog("Input", 1)
    End Function

    ''' <summary>
    ''' Gets first data transfer that has not been 
    ''' successfully transfered (reached default DataTransferServer)
    ''' and was not transfered less than 'FailedCount'.
    ''' </summary>
    ''' <param name="FailedCount">amount of failed transfers</param>
    ''' <returns>First package pending to be transfered</returns>
    Public Function GetPendingFromOutputLog(ByVal FailedCount As Int32) As clPackageSet
        ' Sends ("Output", 0, FailedCount) to WebTransaction_GetPackageFromLog; how FailedCount
        ' limits the selection is decided inside that procedure.
        Return GetPackageFromLog("Output", 0, FailedCount)
    End Function

    ''' <summary>
    ''' Gets transfered package from Output Log
    ''' </summary>
    ''' <returns>first package with transfered status in output log</returns>
    Public Function GetTransferedFromOutputLog() As clPackageSet
        Return GetPackageFromLog("Output", 1)
    End Function

    ''' <summary>
    ''' Uses the two-argument overload, which calls WebTransaction_GetFailedToTransfer with no log
    ''' type or status; the row is mapped by the same PackLogToPackage, so Nothing comes back when
    ''' no row matches.
    ''' </summary>
    Public Function GetFailedToTransfer(ByVal FailedCount As Int32, ByVal DelayedMinutes As Int32) As clPackageSet
        Return GetPackageFromLog(FailedCount, DelayedMinutes)
    End Function

    ''' <summary>
    ''' Updates Status field for specified record of Incoming data log
    ''' with particular LogUniqueStamp field (i.e. - record PK-key)
    ''' </summary>
    ''' <param name="LogUniqueStamp">Unique Key</param>
    ''' <param name="Status">Transfer Status to be set</param>
    Public Sub UpdateStatusAtInputLog(ByVal LogUniqueStamp As Guid, ByVal Status As TransferStatus)
        ' All status and counter writes go through UpdateTransactionLog, which names the target
        ' column as a string; here "Status" is set to the enum converted to Int32.
        UpdateTransactionLog("Input", LogUniqueStamp, "Status", Status)
    End Sub

    ''' <summary>
    ''' Sets Transfer Status for Transaction Log record in Output Log
    ''' </summary>
    ''' <param name="LogUniqueStamp">Unique Key to lookup record in log</param>
    ''' <param name="Status">Status to be set on Log Record</param>
    Public Sub UpdateStatusAtOutputLog(ByVal LogUniqueStamp As Guid, ByVal Status As TransferStatus)
        UpdateTransactionLog("Output", LogUniqueStamp, "Status", Status)
    End Sub

    ''' <summary>
    ''' Writes Count into the ConfirmCount column of the Input log row whose key is LogUniqueStamp.
    ''' </summary>
    Public Sub ConfirmInputLog(ByVal LogUniqueStamp As Guid, ByVal Count As Int32)
        UpdateTransactionLog("Input", LogUniqueStamp, "ConfirmCount", Count)
    End Sub

    Public Sub ConfirmOutputLog(ByVal LogUniqueStamp As Guid, ByVal Count As Int32)
        UpdateTransactionLog("Output", LogUniqueStamp, "ConfirmCount", Count)
    End Sub

    ''' <summary>
    ''' Sends -1 as the value for the FailedCount column of the Output log row; how that value is
    ''' applied is left to WebTransaction_UpdateLog.
    ''' </summary>
    Public Sub LogTransferFailure(ByVal LogUniqueStamp As Guid)
        UpdateTransactionLog("Output", LogUniqueStamp, "FailedCount", -1)
    End Sub

    ''' <summary>
    ''' Package must have MetaData and BodyData set, since PutPackageIntoLog reads fields from both.
    ''' </summary>
    Public Sub PutPackageToOutputLog(ByVal Package As clPackageSet)
        PutPackageIntoLog("Output", Package)
    End Sub

    Public Sub PutPackageToInputLog(ByVal Package As clPackageSet)
        PutPackageIntoLog("Input", Package)
    End Sub

    Public Sub CreateNewStateValue(ByVal StateKey As Guid, ByVal StateValue As String, ByVal StateDurationSeconds As Int32)
        ' Upper bound 3 gives four parameters; slot 0 receives the procedure's return value and is
        ' read only after the call completes.
        Dim arParams(3) As SqlParameter
        arParams(0) = New SqlParameter("@return_value", SqlDbType.Int, 4, ParameterDirection.ReturnValue, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
        arParams(1) = New SqlParameter("@StateKey", SqlDbType.UniqueIdentifier)
        arParams(2) = New SqlParameter("@StateValue", SqlDbType.NText)
        arParams(3) = New SqlParameter("@StateDurationSeconds", SqlDbType.Int)
        arParams(1).Value = StateKey
        arParams(2).Value = StateValue
        arParams(3).Value = StateDurationSeconds
        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "WebTransaction_StateCreate", arParams)
        Dim retVal As Int32 = Convert.ToInt32(arParams(0).Value)
        ' Any nonzero return code becomes a plain Exception carrying the procedure name; 0 is the
        ' only value treated as success.
        If retVal <> 0 Then Throw New Exception("!error!::WebTransaction_StateCreate::")
    End Sub

    Public Function GetStateValue(ByVal StateKey As Guid) As String
        Dim arParams(1) As SqlParameter
        arParams(0) = New SqlParameter("@return_value", SqlDbType.Int, 4, ParameterDirection.ReturnValue, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
        arParams(1) = New SqlParameter("@StateKey", SqlDbType.UniqueIdentifier)
        arParams(1).Value = StateKey
        Dim ds As DataSet = New DataSet
        ' The table mapping names the first result table "ds", which is then read back as
        ' Tables(0).
        SqlHelper.FillDataset(ConnectionString, CommandType.StoredProcedure, "WebTransaction_StateGet", ds, New String() {"ds"}, arParams)
        Dim retVal As Int32 = Convert.ToInt32(arParams(0).Value)
        If retVal <> 0 Then Throw New Exception("!error!::WebTransaction_StateGet::")
        ' Only the first row's StateValue is returned, converted implicitly from Object; a key
        ' with no row yields Nothing, so callers must handle that case.
        If (ds.Tables(0).Rows.Count > 0) Then Return ds.Tables(0).Rows(0)("StateValue") Else Return Nothing
    End Function

    ''' <summary>
    ''' Takes no input; which rows are removed is decided entirely inside the procedure.
    ''' </summary>
    Public Sub DeleteExpiredStateValues()
        Dim arParams(0) As SqlParameter
        arParams(0) = New SqlParameter("@return_value", SqlDbType.Int, 4, ParameterDirection.ReturnValue, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "WebTransaction_DeleteExpiredStateValues", arParams)
    End Sub

    Public Function GetEncryptionKey() As String
        Dim arParams(1) As SqlParameter
        arParams(0) = New SqlParameter("@return_value", SqlDbType.Int, 4, ParameterDirection.ReturnValue, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
        ' The key is returned through an output parameter declared as VarChar of size 8, so at
        ' most 8 characters come back.
        arParams(1) = New SqlParameter("@key", SqlDbType.VarChar, 8, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "WebCrypto_GetKey", arParams)
        Return Convert.ToString(arParams(1).Value)
    End Function

    Public Sub EventLogWriteEntry(ByVal LogMessage As String)
        Dim arParams(1) As SqlParameter
        arParams(0) = New SqlParameter("@return_value", SqlDbType.Int, 4, ParameterDirection.ReturnValue, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
        ' The message is bound as Text, so it is not cut to a fixed column length by the parameter
        ' declaration.
        arParams(1) = New SqlParameter("@Message", SqlDbType.Text)
        arParams(1).Value = LogMessage
        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "WebTransactionEventLog_WriteEntry", arParams)
    End Sub

    Private Sub PutPackageIntoLog(ByVal LogType As String, ByVal Package As clPackageSet)
        ' Nine parameters: slot 0 for the return value plus eight values; the 6-character LogType
        ' fits both "Input" and "Output", which selects the log the procedure writes to.
        Dim arParams(8) As SqlParameter
        arParams(0) = New SqlParameter("@return_value", SqlDbType.Int, 4, ParameterDirection.ReturnValue, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
        arParams(1) = New SqlParameter("@LogType", SqlDbType.VarChar, 6)
        arParams(2) = New SqlParameter("@LogUniqueStamp", SqlDbType.UniqueIdentifier)
        arParams(3) = New SqlParameter("@LogTimeStamp", SqlDbType.DateTime)
        arParams(4) = New SqlParameter("@SourceIP", SqlDbType.VarChar, 15)
        arParams(5) = New SqlParameter("@TargetIP", SqlDbType.VarChar, 15)
        arParams(6) = New SqlParameter("@DataIdentity", SqlDbType.VarChar, 50)
        arParams(7) = New SqlParameter("@DataImage", SqlDbType.Image)
        arParams(8) = New SqlParameter("@DataXMLSerialized", SqlDbType.Text)
        arParams(1).Value = LogType
        ' Metadata fields map one-to-one onto procedure parameters; DataImage is sent as binary
        ' Image and XMLSerializedData as Text.
        arParams(2).Value = Package.MetaData.LogUniqueStamp
        arParams(3).Value = Package.MetaData.LogTimeStamp
        arParams(4).Value = Package.MetaData.SourceIP
        arParams(5).Value = Package.MetaData.TargetIP
        arParams(6).Value = Package.MetaData.DataIdentity
        arParams(7).Value = Package.BodyData.DataImage
        arParams(8).Value = Package.BodyData.XMLSerializedData
        ' The return value is not read here, so only an exception thrown by the call stops the
        ' caller.
        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "WebTransaction_PutPackageIntoLog", arParams)
    End Sub

    ''' <summary>
    ''' Shared by every public getter that names a log type; FailedCount defaults to 0, so for
    ''' example GetTransferedFromOutputLog sends ("Output", 1, 0).
    ''' </summary>
    Private Function GetPackageFromLog(ByVal LogType As String, ByVal Status As Int32, Optional ByVal FailedCount As Int32 = 0) As clPackageSet
        Dim arParams(3) As SqlParameter
        arParams(0) = New SqlParameter("@return_value", SqlDbType.Int, 4, ParameterDirection.ReturnValue, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
        arParams(1) = New SqlParameter("@LogType", SqlDbType.VarChar, 6)
        arParams(2) = New SqlParameter("@Status", SqlDbType.Int)
        arParams(3) = New SqlParameter("@FailedCount", SqlDbType.Int)
        arParams(1).Value = LogType
        arParams(2).Value = Status
        arParams(3).Value = FailedCount
        Dim ds As DataSet = New DataSet
        ' The result set is filled into the DataSet before the return value is read, so a failing
        ' code still throws even if rows were returned.
        SqlHelper.FillDataset(ConnectionString, CommandType.StoredProcedure, "WebTransaction_GetPackageFromLog", ds, New String() {"ds"}, arParams)
        Dim retVal As Int32 = Convert.ToInt32(arParams(0).Value)
        If retVal <> 0 Then Throw New Exception("!error!::WebTransaction_GetPackageFromLog::")
        Return PackLogToPackage(ds)
    End Function

    ''' <summary>
    ''' A separate overload chosen by its two Int32 arguments; it targets
    ''' WebTransaction_GetFailedToTransfer and sends no log type or status.
    ''' </summary>
    Private Function GetPackageFromLog(ByVal FailedCount As Int32, ByVal DelayedMinutes As Int32) As clPackageSet
        Dim arParams(2) As SqlParameter
        arParams(0) = New SqlParameter("@return_value", SqlDbType.Int, 4, ParameterDirection.ReturnValue, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
        arParams(1) = New SqlParameter("@FailedCount", SqlDbType.VarChar, 6)
        arParams(2) = New SqlParameter("@DelayedMinutes", SqlDbType.Int)
        arParams(1).Value = FailedCount
        arParams(2).Value = DelayedMinutes
        Dim ds As DataSet = New DataSet
        ' FailedCount and DelayedMinutes are both passed straight through; the selection of rows
        ' to retry happens in the procedure.
        SqlHelper.FillDataset(ConnectionString, CommandType.StoredProcedure, "WebTransaction_GetFailedToTransfer", ds, New String() {"ds"}, arParams)
        Dim retVal As Int32 = Convert.ToInt32(arParams(0).Value)

        If retVal <> 0 Then Throw New Exception("!error!::WebTransaction_GetFailedToTransfer::")
        Return PackLogToPackage(ds)
    End Function

    ''' <summary>
    ''' Single-column update: FieldName names the column ("Status", "ConfirmCount" or "FailedCount"
    ''' in the callers above) and the new value is always an Int32.
    ''' </summary>
    Private Sub UpdateTransactionLog(ByVal LogType As String, ByVal LogUniqueStamp As Guid, ByVal FieldName As String, ByVal value As Int32)
        Dim arParams(4) As SqlParameter
        arParams(0) = New SqlParameter("@return_value", SqlDbType.Int, 4, ParameterDirection.ReturnValue, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
        arParams(1) = New SqlParameter("@LogType", SqlDbType.VarChar, 6)
        arParams(2) = New SqlParameter("@LogUniqueStamp", SqlDbType.UniqueIdentifier)
        arParams(3) = New SqlParameter("@FieldName", SqlDbType.VarChar, 50)
        arParams(4) = New SqlParameter("@value", SqlDbType.Int)
        arParams(1).Value = LogType
        arParams(2).Value = LogUniqueStamp
        arParams(3).Value = FieldName
        arParams(4).Value = value
        ' No return code is checked, unlike the getters, so a procedure that reports failure only
        ' through its return value goes unnoticed here.
        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "WebTransaction_UpdateLog", arParams)
    End Sub

    ''' <summary>
    ''' Maps only the first row of the first table; any further rows in the result are ignored.
    ''' </summary>
    Private Function PackLogToPackage(ByVal ds As DataSet) As clPackageSet

        If ds.Tables(0).Rows.Count > 0 Then
            ' Column values arrive as Object and are converted implicitly to the declared types.
            Dim DataId As String = ds.Tables(0).Rows(0)("DataIdentity")
            Dim targetIP As String = ds.Tables(0).Rows(0)("TargetIP")
            Dim sourceIP As String = ds.Tables(0).Rows(0)("SourceIP")
            Dim logTimeStamp As DateTime = ds.Tables(0).Rows(0)("LogTimeStamp")
            Dim logUniqueStamp As Guid = ds.Tables(0).Rows(0)("LogUniqueStamp")
            ' The last metadata argument is passed as Nothing, so that field is not restored from
            ' the log row.
            Dim clMeta As clMetaData = New clMetaData(DataId, targetIP, sourceIP, logTimeStamp, logUniqueStamp, Nothing)
            ' Only DataImage is read back, after passing through
            ' DataEncryptionUtilities.CreateImage; the second body argument is Nothing even though
            ' PutPackageIntoLog stores XMLSerializedData.
            Dim clData As clBodyData = New clBodyData(DataEncryptionUtilities.CreateImage(ds.Tables(0).Rows(0)("DataImage")), Nothing)
            Dim clPackage As clPackageSet = New clPackageSet(clData, clMeta)
            Return clPackage
        Else
            ' No matching row yields Nothing, which every public getter returns unchanged to its
            ' caller.
            Return Nothing
        End If

    End Function

End Class
