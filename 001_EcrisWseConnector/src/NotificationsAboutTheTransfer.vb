Imports System.Web.HttpContext
Imports ECRIS.Court.BusinessLogic
Imports Microsoft.ApplicationBlocks.Data
Imports ECRIS.Court.Entities
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.IO
Imports System.Configuration
Imports log4net

''' <summary>
''' Shared handlers that receive a transfer's unpacked body, its metadata and a status code, and
''' record the outcome.
''' </summary>
Public Class NotificationsAboutTheTransfer
  Shared ReadOnly log As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

  ''' <summary>
  ''' Updates the request identified by MetaData.LogUniqueStamp through the EvaluationRequestUpdate
  ''' procedure, with a null response date. A non-zero return value becomes an exception. Every
  ''' failure is logged and rethrown to the caller.
  ''' </summary>
  Public Shared Sub CourtProb_EvaluationRequest(ByVal BodyData As DataTransferUtilities.clBodyData, ByVal MetaData As DataTransferUtilities.clMetaData, ByVal status As Integer)
    Dim connStr As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString

    Dim ds As DataSet = BodyData.UnpackedDataSet
    Try
      ' Parameters(3) declares four slots, indexes 0 to 3.
      Dim Parameters(3) As SqlParameter
      ' Slot 0 receives the procedure's return value, which is read after the call.
      Parameters(0) = New SqlParameter("@return_value", SqlDbType.Int, 4, ParameterDirection.ReturnValue, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Default, 0)
      Parameters(1) = New SqlParameter("@RequestGUID", SqlDbType.UniqueIdentifier)
      Parameters(2) = New SqlParameter("@DateOfResponse", SqlDbType.DateTime)   'data
      Parameters(3) = New SqlParameter("@Status", SqlDbType.Int)      'stare
      With Parameters
        Parameters(1).Value = MetaData.LogUniqueStamp
        Parameters(2).Value = DBNull.Value
        Parameters(3).Value = status
      End With
      SqlHelper.ExecuteNonQuery(connStr, CommandType.StoredProcedure, "EvaluationRequestUpdate", Parameters)
      Dim iValue As Integer = Convert.ToInt32(Parameters(0).Value)
      If iValue <> 0 Then
        Throw New Exception("!error!::EvaluationRequestUpdate::")
      End If
    Catch ex As Exception
      log.Error(String.Format("Error in method CourtProb_EvaluationRequest. Details: {0}", ex.Message), ex)
      Throw
    End Try


  End Sub

  Public Shared Sub CourtProb_Subpoena(ByVal BodyData As DataTransferUtilities.clBodyData, ByVal MetaData As DataTransferUtilities.clMetaData, ByVal status As Integer)
    ' Appends a marker with the status to a text file. No line break is added, so successive calls
    ' run together on one line.
    System.IO.File.AppendAllText("c:\inetpub\TestNotification.txt", ">Court->Probation:Subpoena:>" & status.ToString & "<")
  End Sub

  Public Shared Sub CourtEvdet_RequestInfoAboutParty(ByVal BodyData As DataTransferUtilities.clBodyData, ByVal MetaData As DataTransferUtilities.clMetaData, ByVal status As Integer)
    System.IO.File.AppendAllText("c:\inetpub\TestNotification.txt", ">Court->EVDET:RequestInfoAboutParty:>" & status.ToString & "<")
  End Sub
  ''' <summary>
  ''' There is an error in communication between Parquet/Court
  ''' </summary>
  Public Shared Sub ProsecutorToCourtErrorInCommunication(ByVal BodyData As DataTransferUtilities.clBodyData, ByVal MetaData As DataTransferUtilities.clMetaData, ByVal status As Integer)
    ' Only status 3 is handled; any other status does nothing.
    If status = 3 Then
      'ECRIS Transfer Web
      Dim ds As DataSet
      Dim Row As DataRow

      ds = BodyData.UnpackedDataSet
      ' The transfer id comes from the first row of the Settings table. This read sits outside the
      ' Try, so a missing table or row raises to the caller.
      Row = ds.Tables("Settings").Rows(0)
      Dim WebECRIScon As String = ConfigurationManager.ConnectionStrings("ConnectionWebTransaction").ConnectionString

      Dim connection As New SqlConnection(WebECRIScon)
      ' Marks the transfer as state 2 with the server's current time and a fixed message.
      Dim TransferWebQuery As String = "UPDATE Dosar_Transfer SET stare = 2, data_finalizare_transfer = GetDate(), mesaj = 'Error in communication' WHERE id_dosar_transfer = @id_dosar_transfer"
      Try
        SqlHelper.ExecuteNonQuery(connection, CommandType.Text, TransferWebQuery, New SqlParameter("@id_dosar_transfer", Row("id_dosar_transfer").ToString))
      Catch ex As Exception
        log.Error(String.Format("Error in method ProsecutorToCourtErrorInCommunication. Details: {0}", ex.Message), ex)
      End Try
    End If

  End Sub

End Class
