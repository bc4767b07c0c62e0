Imports System.Data
Imports System.Threading
Imports Xunit

' The transfers between institutions (issue 17): what the pages put into the transfer log reaches
' the institution it is for through the transfer service (stubs/transferservice), and its answer
' comes back to the court's handlers. The dossiers here are numbered 1700-1799.
Public Module TransferData
    ' Waits (up to a minute) until the query gives a value, the transfer service working meanwhile.
    Public Function WaitFor(ByVal sql As String) As Object
        For i As Integer = 1 To 240
            Dim v As Object = Db.Scalar(sql)
            If v IsNot Nothing AndAlso v IsNot DBNull.Value Then Return v
            Thread.Sleep(250)
        Next
        Throw New TimeoutException(sql)
    End Function

    ' Removes the dossiers 1700-1799 and what was made of them (as the executions' Clean does).
    Public Sub CleanTransfers()
        Const dossiers As String = "(SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1700 AND 1799)"
        Const executions As String = "(SELECT id_execution FROM Executions_Penal WHERE Dossier_ID IN " & dossiers & ")"
        Db.Exec("DELETE FROM Executions_Penal_Alerts WHERE ExecutionID IN " & executions & " " &
                "DELETE FROM Executions_Penal_Transfers WHERE id_execution IN " & executions & " " &
                "DELETE FROM Executions_Penal_Evdet_Transfer WHERE ID IN " & executions & " " &
                "DELETE FROM Dosar_Circuit_Extern WHERE id_dosar IN " & dossiers & " " &
                "DELETE FROM Executions_Penal_SupervisionRequest WHERE ID IN " & executions & " " &
                "DELETE FROM Executions_Penal_ObjectDetails WHERE ExecutionObjectID IN (SELECT id FROM Executions_Penal_Objects WHERE Execution_ID IN " & executions & ") " &
                "DELETE FROM Executions_Penal_Objects WHERE Execution_ID IN " & executions & " " &
                "DELETE FROM Executions_Penal WHERE id_execution IN " & executions & " " &
                "DELETE FROM Sedinta_Dosar_Document WHERE id_dosar IN " & dossiers & " " &
                "DELETE FROM Document WHERE id_dosar IN " & dossiers & " " &
                "DELETE FROM Sedinta WHERE id_sedinta IN (SELECT id_sedinta FROM Sedinta_Dosar WHERE id_dosar IN " & dossiers & ") " &
                "DELETE FROM Sedinta_Dosar WHERE id_dosar IN " & dossiers & " " &
                "DELETE FROM Parte WHERE id_dosar IN " & dossiers & " " &
                "DELETE FROM Dosar WHERE numar BETWEEN 1700 AND 1799 " &
                "DELETE FROM Institutie WHERE id BETWEEN 1700 AND 1799")
    End Sub
End Module

' The executions' packages (page 104, issue 16) delivered and answered.
Public Class ExecutionPackagesTests
    Implements IDisposable

    Public Sub New()
        CleanTransfers()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CleanTransfers()
        Db.Exec("DELETE FROM WebTransactionLog WHERE TargetIP = '127.0.0.1:1'")
    End Sub

    <Fact>
    Public Sub SupervisionRequestIsRegisteredAndConfirmedByTheProbationService()
        Dim id As Long = Execution(Dossier(1701), 1)
        Db.Exec("UPDATE Executions_Penal SET N_WayOfExecution_ID = 6, N_ProbationService_ID = 1603 WHERE id_execution = " & id)
        Dim b As Browser = LogIn()
        b.Get("Executions_Details_ncpp.aspx?id_execution=" & id)
        b.PostBack(P & "butLeft1", "")
        b.Post(P & "TransferStatusControl1$uxSendBTN")
        Dim record As Object = WaitFor("SELECT v_ProbationRecordID FROM Executions_Penal_SupervisionRequest WHERE s_NotificationStatus = 4 AND ID = " & id)
        Assert.True(CInt(record) > 0)
        b.Get("Executions_Details_ncpp.aspx?id_execution=" & id)
        b.PostBack(P & "butLeft1", "")
        Assert.Contains("Date transferate şi acceptate de sistemul destinaţie.", b.Html)
    End Sub

    ' A probation service whose address does not answer: the delivery tries again, then gives up
    ' and the court notes the failure.
    <Fact>
    Public Sub PackageThatCannotBeDeliveredIsNotedAsFailed()
        Db.Exec("INSERT INTO Institutie (id, nume, ECRIS_appserver, id_tipentitatejudiciara, curenta) VALUES (1701, N'Serviciul de probaţiune nelegat', '127.0.0.1:1', 5, 0)")
        Dim id As Long = Execution(Dossier(1702), 1)
        Db.Exec("UPDATE Executions_Penal SET N_WayOfExecution_ID = 6, N_ProbationService_ID = 1701 WHERE id_execution = " & id)
        Dim b As Browser = LogIn()
        b.Get("Executions_Details_ncpp.aspx?id_execution=" & id)
        b.PostBack(P & "butLeft1", "")
        b.Post(P & "TransferStatusControl1$uxSendBTN")
        WaitFor("SELECT ID FROM Executions_Penal_SupervisionRequest WHERE s_NotificationStatus = 3 AND ID = " & id)
        Assert.Equal(3, CInt(Db.Scalar("SELECT FailedCount FROM WebTransactionLog WHERE Status = 3 AND TargetIP = '127.0.0.1:1'")))
        b.Get("Executions_Details_ncpp.aspx?id_execution=" & id)
        b.PostBack(P & "butLeft1", "")
        Assert.Contains("Transferul datelor către instituţia destinaţie a eşuat.", b.Html)
    End Sub
End Class
