Imports System.Data
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Xunit

' The transfers between institutions: what the pages put into the transfer log reaches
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
    ' The first column of the rows, joined with "|".
    Public Function Names(ByVal sql As String) As String
        Return String.Join("|", Db.Table(sql).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))))
    End Function

    Public Sub CleanTransfers()
        Const dossiers As String = "(SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1700 AND 1799)"
        Const executions As String = "(SELECT id_execution FROM Executions_Penal WHERE Dossier_ID IN " & dossiers & ")"
        Db.Exec("DELETE FROM Executions_Penal_Alerts WHERE ExecutionID IN " & executions & " " &
                "DELETE FROM Document_Executions_Penal WHERE id_execution IN " & executions & " " &
                "DELETE FROM Adresa_Detalii WHERE id_adresa IN (SELECT id_adresa FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & dossiers & ")) " &
                "DELETE FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & dossiers & ") " &
                "DELETE FROM Parte_Detalii WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & dossiers & ") " &
                "DELETE FROM Executions_Penal_Actions WHERE ExecutionID IN " & executions & " " &
                "DELETE FROM Executions_Penal_Transfers WHERE id_execution IN " & executions & " " &
                "DELETE FROM Executions_Penal_Evdet_Transfer WHERE ID IN " & executions & " " &
                "DELETE FROM Dosar_Circuit_Extern WHERE id_dosar IN " & dossiers & " " &
                "DELETE FROM Executions_Penal_SupervisionRequest WHERE ID IN " & executions & " " &
                "DELETE FROM Executions_Penal_ObjectDetails WHERE ExecutionObjectID IN (SELECT id FROM Executions_Penal_Objects WHERE Execution_ID IN " & executions & ") " &
                "DELETE FROM Executions_Penal_Objects WHERE Execution_ID IN " & executions & " " &
                "DELETE FROM Executions_Penal WHERE id_execution IN " & executions & " " &
                "DELETE FROM Sedinta_Dosar_Document WHERE id_dosar IN " & dossiers & " " &
                "DELETE FROM EVDETAttachment WHERE id_sedinta IN (SELECT id_sedinta FROM Sedinta_Dosar WHERE id_dosar IN " & dossiers & ") " &
                "DELETE FROM SolutionsFromOtherCourts WHERE source_dosar_id IN " & dossiers & " " &
                "DELETE FROM DocumentReopeningHistory WHERE id_document IN (SELECT id_document FROM Document WHERE id_dosar IN " & dossiers & ") " &
                "DELETE FROM Document WHERE id_dosar IN " & dossiers & " " &
                "DELETE FROM Sedinta WHERE id_sedinta IN (SELECT id_sedinta FROM Sedinta_Dosar WHERE id_dosar IN " & dossiers & ") " &
                "DELETE FROM Sedinta_Dosar WHERE id_dosar IN " & dossiers & " " &
                "DELETE FROM Parte WHERE id_dosar IN " & dossiers & " " &
                "DELETE FROM Dosar WHERE numar BETWEEN 1700 AND 1799 " &
                "DELETE FROM Institutie WHERE id BETWEEN 1700 AND 1799")
    End Sub
End Module

' The executions' packages (page 104) delivered and answered.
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
    ' An execution sent to the court the dossier came from (a court of this installation): it is
    ' registered there as incoming, with the court and execution it came from, and the sender is
    ' told it was processed.
    <Fact>
    Public Sub ExecutionSentToTheLowerCourtIsRegisteredThereAndConfirmed()
        Dim since As Long = LastPackage()
        Dim id_dosar As Long = Dossier(1741)
        Dim id As Long = Execution(id_dosar, 7)
        Db.Exec("INSERT INTO Dosar_Circuit_Extern (id_dosar, id_institutie_sursa, data_intrare) VALUES (" & id_dosar & ", 1601, GETDATE())")
        Dim b As Browser = LogIn()
        b.Get("Executions_Details_ncpp.aspx?id_execution=" & id)
        Assert.Contains(">Curtea de Apel Exemplu - 1741/2/2024</label>", b.Html)
        b.Post(P & "TransferStatusExecutionSend$uxSendBTN", P & "uxSendExecution_InstitutionCheckedList$0", "1")
        Assert.Contains("INST.: Curtea de Apel Exemplu", b.Html)
        Assert.Equal("1601|1741/2/2024|1", String.Join("|", Db.Table("SELECT dest_institution_id, dest_dossier_national_number, s_NotificationStatus FROM Executions_Penal_Transfers WHERE id_execution = " & id).Rows(0).ItemArray))
        Assert.Equal("Court->Court:ExecutionTransfer:|127.0.0.1:8093|127.0.0.1:8093", String.Join("|", Packages(since).Rows(0).ItemArray))
        WaitFor("SELECT id FROM Executions_Penal_Transfers WHERE s_NotificationStatus = 4 AND id_execution = " & id)
        Assert.Equal("True|2|" & id & "|7", String.Join("|", Db.Table("SELECT IsIncoming, HigherCourtInstitution_ID, HigherCourt_Execution_ID, HigherCourtExecutionNumber " &
            "FROM Executions_Penal WHERE id_execution <> " & id & " AND Dossier_ID = " & id_dosar).Rows(0).ItemArray))
    End Sub

    ' The warrant of a prisoner the penitentiary holds (its register's 7001, at 1602): the court
    ' checks him with the penitentiary (a synchronous call), sends the warrant, and the
    ' penitentiary confirms it with its record and puts it into execution.
    <Fact>
    Public Sub WarrantOfAPrisonerIsConfirmedByThePenitentiary()
        Dim id_dosar As Long = Dossier(1751)
        Dim id As Long = Execution(id_dosar, 8)
        Db.Exec("UPDATE Executions_Penal SET DateOfStartOfExecution = '2024-04-10' WHERE id_execution = " & id)
        Dim party As Long = CLng(Db.Scalar("SELECT id_parte FROM Parte WHERE id_dosar = " & id_dosar))
        Dim warrant As Long = CLng(Db.Scalar(
            "INSERT INTO Parte_Detalii (id_parte, pf_nume, pf_prenume, EvdetPrisonerId) VALUES (" & party & ", N'Popescu', N'Ion', 7001) " &
            "INSERT INTO Adresa (id_parte, adresa) VALUES (" & party & ", N'Penitenciarul Exemplu') " &
            "INSERT INTO Adresa_Detalii (id_adresa, tip_adresa, id_institutie_penitenciar) VALUES (SCOPE_IDENTITY(), 1, 1602) " &
            "INSERT INTO Document (id_dosar, id_departament, id_tipdocument, numar, numar_full, data, id_parte) VALUES (" & id_dosar & ", 1, 6, '12', '12/2024', '2024-04-02', '|" & party & "|') " &
            "DECLARE @d bigint SET @d = SCOPE_IDENTITY() " &
            "INSERT INTO Document_Executions_Penal (id_execution, id_document) VALUES (" & id & ", @d) SELECT @d"))
        Dim b As Browser = LogIn()
        b.Get("Executions_Details_ncpp.aspx?id_execution=" & id)
        b.Post(P & "TransferStatusWarrant$uxSendBTN", P & "uxEVDETInstitutionWarrantNotifDDL", "1602", P & "uxEVDETWarantDocumentList", CStr(warrant))
        Dim record As Object = WaitFor("SELECT v_evdet_Record_ID FROM Executions_Penal_Evdet_Transfer WHERE s_NotificationStatus = 4 AND ID = " & id)
        Assert.True(CInt(record) > 0)
        ' The prisoner being held there, the penitentiary puts the warrant into execution that day.
        WaitFor("SELECT id FROM Executions_Penal_Alerts WHERE AlertType = 9 AND ExecutionID = " & id)
        Assert.Equal(Date.Today, CDate(Db.Scalar("SELECT DateOfStartOfExecution FROM Executions_Penal WHERE id_execution = " & id)))
    End Sub

    ' An action sent to the court of another execution (here a court of this installation): it is
    ' received there on the execution of the dossier and number it names, and the sender is told.
    <Fact>
    Public Sub ActionSentToAnotherCourtIsReceivedOnItsExecutionAndConfirmed()
        Dim id As Long = Execution(Dossier(1731), 3)
        Dim target As Long = Execution(Dossier(1732), 5)
        Dim b As Browser = LogIn()
        b.Get("Executions_Details_ncpp.aspx?id_execution=" & id)
        b.Post(P & "uxButtonActionsOutgoing")
        b.Post(P & "uxSaveBTN", "actiune", "adauga", P & "uxInstitutionDDL", "1601", P & "uxDosarIDTXT", "1732/2/2024", P & "uxExecutionNoTXT", "5",
            P & "uxNumarTXT", "45", P & "uxSolutionDateTXT$date_z", "2", P & "uxSolutionDateTXT$date_l", "4", P & "uxSolutionDateTXT$date_a", "2024",
            P & "uxSolutionInstitutionDDL", "1601", P & "uxActionTypeDDL", "2", P & "uxObservationsTXT", "trimisă")
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*uxGridLink)&#39;").Groups(1).Value, "")
        b.Post(P & "TransferStatusControl1$uxSendBTN")
        WaitFor("SELECT id FROM Executions_Penal_Actions WHERE s_NotificationStatus = 7 AND ExecutionID = " & id)
        Assert.Equal("True|trimisă|1731/2/2024", String.Join("|", Db.Table("SELECT s_IsIncoming, Observations, Source_DossierNumber FROM Executions_Penal_Actions WHERE ExecutionID = " & target).Rows(0).ItemArray))
    End Sub

    ' An action received on an execution whose person is held in a penitentiary (Executions_Actions.aspx,
    ' 090) is sent on to that penitentiary, which receives it; the action notes when it was sent.
    <Fact>
    Public Sub ReceivedActionIsSentOnToThePenitentiaryHoldingThePerson()
        Dim id_dosar As Long = Dossier(1733)
        Dim id As Long = Execution(id_dosar, 6)
        Dim since As Long = LastPackage()
        Dim action As Long = CLng(Db.Scalar(
            "INSERT INTO Adresa (id_parte, adresa) SELECT id_parte, N'Penitenciarul Exemplu' FROM Parte WHERE id_dosar = " & id_dosar & " " &
            "INSERT INTO Adresa_Detalii (id_adresa, tip_adresa, id_institutie_penitenciar) VALUES (SCOPE_IDENTITY(), 1, 1602) " &
            "DECLARE @a bigint EXEC Executions_Penal_Actions_Create_Incoming 1601, '45', '2024-04-02', '1733/2/2024', 6, " & id & ", 2, NULL, 6, NULL, NULL, NULL, NULL, NULL, " &
            "NULL, NULL, NULL, NULL, NULL, NULL, N'intrerupere', 1601, 7, '77/1601/2024', 70, 1601, '2024-04-01', '9', 2, @a OUTPUT SELECT @a"))
        Dim b As Browser = LogIn()
        b.Get("Executions_Details_ncpp.aspx?id_execution=" & id)
        b.Post(P & "uxButtonActionsIncomming")
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*uxGridLink)&#39;").Groups(1).Value, "")
        b.Post(P & "btnSendAction")
        WaitFor("SELECT id FROM WebTransactionLog WHERE LogType = 'Output' AND Status = 1 AND DataIdentity = 'Court->EVDET:WarrantAction:' AND id > " & since)
        Assert.False(Db.Scalar("SELECT EVDETTransferDate FROM Executions_Penal_Actions WHERE id = " & action) Is DBNull.Value)
    End Sub
End Class

' A solution closed from its document (dosar_documente.aspx, 074) goes to the courts the dossier
' came through; the court it came from (one of this installation) keeps it among the solutions
' from other courts, on its dossier of that number.
Public Class SolutionNotificationTests
    Implements IDisposable

    Public Sub New()
        CleanTransfers()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CleanTransfers()
    End Sub

    <Fact>
    Public Sub ClosedSolutionIsKeptByTheCourtTheDossierCameFrom()
        Dim id_dosar As Long = Dossier(1761)
        Dim doc As Long = CLng(Db.Scalar("SELECT id_document FROM Document WHERE id_dosar = " & id_dosar))
        Db.Exec("UPDATE Document SET tip = 1 WHERE id_document = " & doc & " " &
                "INSERT INTO Dosar_Circuit_Extern (id_dosar, id_institutie_sursa, data_intrare) VALUES (" & id_dosar & ", 1601, '2024-01-10')")
        Dim b As Browser = LogIn()
        b.Get("dosar_documente.aspx?id_dosar=" & id_dosar & "&id_document=" & doc)
        b.Post(P & "btnEditDocument", P & "chkInchis", "on")
        Assert.Contains("Documentul a fost modificat.", b.Html)
        WaitFor("SELECT id FROM SolutionsFromOtherCourts WHERE source_document_id = " & doc)
        Assert.Equal("1761/2/2024|" & id_dosar & "|1761/2/2024|2024-03-05", String.Join("|", Db.Table(
            "SELECT source_numar_national, d_dosar_id, d_numar_national, CONVERT(varchar(10), source_session_date, 120) FROM SolutionsFromOtherCourts WHERE source_document_id = " & doc).Rows(0).ItemArray))
    End Sub
End Class

' A hearing's decision sent for its party to the penitentiary holding him (dosar_sedinta_rezultat.aspx,
' 121): the court checks the prisoner with the penitentiary (a synchronous call) and sends the
' document, which the penitentiary receives.
Public Class DocumentToThePenitentiaryTests
    Implements IDisposable

    Public Sub New()
        CleanTransfers()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CleanTransfers()
    End Sub

    ' The decision of dossier numar, its file saved by Word, whose party is the prisoner numbered prisoner
    ' in the penitentiary's register, with his address at that penitentiary (1602): the page opened
    ' on the decision, the party chosen and the penitentiary asked for.
    Private Shared Function Send(ByVal numar As Integer, ByVal prisoner As Integer, ByRef party As Long) As Browser
        Dim id_dosar As Long = Dossier(numar)
        party = CLng(Db.Scalar("SELECT id_parte FROM Parte WHERE id_dosar = " & id_dosar))
        Db.Exec("UPDATE Parte SET ordine = 1 WHERE id_parte = " & party & " " &
                "INSERT INTO Parte_Detalii (id_parte, pf_nume, pf_prenume, EvdetPrisonerId, IsCompleted) VALUES (" & party & ", N'Popescu', N'Ion', " & prisoner & ", 1) " &
                "INSERT INTO Adresa (id_parte, adresa) VALUES (" & party & ", N'Penitenciarul Exemplu') " &
                "INSERT INTO Adresa_Detalii (id_adresa, tip_adresa, id_institutie_penitenciar) VALUES (SCOPE_IDENTITY(), 1, 1602)")
        Dim row As DataRow = Db.Table("SELECT id_sedinta, id_document FROM Sedinta_Dosar_Document WHERE id_dosar = " & id_dosar).Rows(0)
        Dim b As Browser = LogIn()
        StoreFromWord(b, row(1), New Byte() {1, 2})
        b.Get("dosar_sedinta_rezultat.aspx?id_dosar=" & id_dosar & "&id_sedinta=" & CStr(row(0)) & "&id_document=" & CStr(row(1)) & "&id_tipdocument=1")
        Dim combo As String = Regex.Match(b.Html, "name=""([^""]*WcComboParte\$DropDownList1)""").Groups(1).Value
        b.PostBack(combo, "", combo, CStr(party))
        Assert.Contains("<option selected=""selected"" value=""1602"">", b.Html)
        b.Post(Regex.Match(b.Html, "name=""([^""]*btn_SendDocToEVDET)""").Groups(1).Value)
        Return b
    End Function

    <Fact>
    Public Sub DecisionIsSentToThePenitentiaryHoldingThePrisoner()
        Dim since As Long = LastPackage()
        Dim party As Long
        Dim b As Browser = Send(1771, 7001, party)
        Assert.Contains("Documentul a fost expediat!", b.Html)
        Assert.Equal("1602|2", String.Join("|", Db.Table("SELECT TargetInstitutieID, DATALENGTH(DocumentImage) FROM EVDETAttachment WHERE id_parte = " & party).Rows(0).ItemArray))
        WaitFor("SELECT id FROM WebTransactionLog WHERE LogType = 'Output' AND Status = 1 AND DataIdentity = 'Court->EVDET:Attachment:' AND id > " & since)
    End Sub

    ' A prisoner the penitentiary has released: the party is no longer linked to him and nothing
    ' is sent.
    <Fact>
    Public Sub DecisionForAReleasedPrisonerIsNotSentAndThePartyUnlinked()
        Dim since As Long = LastPackage()
        Dim party As Long
        Dim b As Browser = Send(1772, 7002, party)
        Assert.Contains("Persoana nu este asociată unui deţinut din sistemul penitenciarelor.", b.Html)
        Assert.True(Db.Scalar("SELECT EvdetPrisonerId FROM Parte_Detalii WHERE id_parte = " & party) Is DBNull.Value)
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM EVDETAttachment WHERE id_parte = " & party)))
        Assert.Equal(0, Packages(since).Rows.Count)
    End Sub
End Class

' A dossier of another court or of a prosecutor's office asked for and received into this court
' (contents/dossiers/dosar_transfer.aspx, 098).
Public Class DossierTransferTests
    Implements IDisposable

    Private Const Page As String = "contents/dossiers/dosar_transfer.aspx"
    Private Const F As String = "ctl00$ContentPlaceHolder1$"

    Public Sub New()
        Clean()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clean()
    End Sub

    ' The requests of the numbers 17xx and the dossiers they brought.
    Private Shared Sub Clean()
        Const requested As String = "(SELECT numar_national FROM Dosar_Transfer WHERE numar_national LIKE '17%')"
        Const received As String = "(SELECT id_dosar FROM Dosar WHERE numar_national LIKE '17%' OR id_dosar IN (SELECT id_dosar FROM ProsecutorDossiers WHERE ProsecutorNumarNational IN " & requested & "))"
        Db.Exec("DELETE FROM Attachment WHERE DocumentId IN (SELECT id_document FROM Document WHERE id_dosar IN " & received & ") " &
                "DELETE FROM Parte_Cetatenie WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & received & ") " &
                "DELETE FROM Adresa_Detalii WHERE id_adresa IN (SELECT id_adresa FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & received & ")) " &
                "DELETE FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & received & ") " &
                "DELETE FROM Parte_Detalii WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & received & ") " &
                "DELETE FROM Parte WHERE id_dosar IN " & received & " " &
                "DELETE FROM Document_Flux_Extern WHERE id_document IN (SELECT id_document FROM Document WHERE id_dosar IN " & received & ") " &
                "DELETE FROM Document WHERE id_dosar IN " & received & " " &
                "DELETE FROM Dosar_Inclus WHERE id_dosar IN " & received & " " &
                "DELETE FROM Dosar_Obiect WHERE id_dosar IN " & received & " " &
                "DELETE FROM Dosar_Circuit_Extern WHERE id_dosar IN " & received & " " &
                "DELETE FROM Dosar_Registru_Unic WHERE id_dosar IN " & received & " " &
                "DELETE FROM Dosar WHERE id_dosar IN " & received & " " &
                "DELETE FROM ProsecutorDossiers WHERE ProsecutorNumarNational IN " & requested & " " &
                "DELETE FROM Dosar_Transfer_Obiect WHERE id_dosar_transfer IN (SELECT id_dosar_transfer FROM Dosar_Transfer WHERE numar_national LIKE '17%') " &
                "DELETE FROM Dosar_Transfer WHERE numar_national LIKE '17%'")
        CleanTransfers()
    End Sub

    ' The request form filled for a source institution, a penal dossier of the number given.
    Private Shared Function Request(ByVal institution As String, ByVal number As String) As Browser
        Dim b As Browser = LogIn()
        b.Get(Page)
        b.PostBack(F & "ddlInstanta", "", F & "ddlInstanta", institution)
        b.PostBack(F & "ddlMateriaJuridica", "", F & "ddlMateriaJuridica", "1")
        b.Post(F & "btnTransfer", F & "txtNumarNational", number, F & "ddlStadiuProcesual", "1", F & "ddlObiectDosar", "6")
        Return b
    End Function

    <Fact>
    Public Sub DossierOfTheProsecutorsOfficeIsReceivedWithItsPartiesAndIndictment()
        Dim b As Browser = Request("3", "1700/P/2026")
        Dim message As String = CStr(WaitFor("SELECT mesaj FROM Dosar_Transfer WHERE stare = 1 AND numar_national = '1700/P/2026'"))
        Dim id As Long = CLng(Db.Scalar("SELECT id_dosar FROM ProsecutorDossiers WHERE ProsecutorNumarNational = '1700/P/2026'"))
        Dim dossier As DataRow = Db.Table("SELECT numar_national, id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, id_departament FROM Dosar WHERE id_dosar = " & id).Rows(0)
        Assert.Equal("Succes => " & CStr(dossier("numar_national")), message)
        Assert.Equal("1|1|6|1", String.Join("|", dossier("id_tipcategoriecaz"), dossier("id_tipstadiuprocesual"), dossier("id_tipobiectdosar"), dossier("id_departament")))
        Assert.Equal("Pavel Sorin Inculpat română|Stan Elena Parte vătămată română", Names("SELECT p.nume + N' ' + t.nume + N' ' + c.nume FROM Parte p " &
            "INNER JOIN N_TipParteInDosar t ON t.id = p.id_tipcalitateparte INNER JOIN Parte_Cetatenie pc ON pc.id_parte = p.id_parte " &
            "INNER JOIN N_TipCetatenie c ON c.id = pc.id_tipcetatenie WHERE p.id_dosar = " & id & " ORDER BY p.nume"))
        ' The party's statistical form (010) opens.
        b.Get("StatisticalParte.aspx?id_dosar=" & id & "&id_parte=" & CStr(Db.Scalar("SELECT id_parte FROM Parte WHERE nume = N'Stan Elena' AND id_dosar = " & id)))
        Assert.Contains("<p>Stan Elena</p>", b.Html)
        Assert.Equal("1985-01-01|True|Lalelelor|7", String.Join("|", Db.Table("SELECT CONVERT(varchar(10), d.data_nastere, 120), d.sex, ad.strada, ad.numar FROM Parte p " &
            "INNER JOIN Parte_Detalii d ON d.id_parte = p.id_parte INNER JOIN Adresa a ON a.id_parte = p.id_parte INNER JOIN Adresa_Detalii ad ON ad.id_adresa = a.id_adresa " &
            "WHERE p.nume = N'Pavel Sorin' AND p.id_dosar = " & id).Rows(0).ItemArray))
        Assert.Equal("3|1700/P/2026", String.Join("|", Db.Table("SELECT id_institutie, numar FROM Dosar_Inclus WHERE id_dosar = " & id).Rows(0).ItemArray))
        Assert.Equal("Rechizitoru", Db.Scalar("SELECT a.AttachmentName FROM Attachment a INNER JOIN Document d ON d.id_document = a.DocumentId WHERE d.id_tipdocument = 3012 AND d.id_dosar = " & id))
        ' The prosecutor's office is told the number the dossier got here.
        WaitFor("SELECT 1 FROM WebTransactionLog WHERE LogType = 'Output' AND Status = 1 AND DataIdentity = 'Court->Prosecutor:Acknowledgement'")
        b.Get(Page)
        Assert.Contains("Dosarul a fost repartizat la Secţia I civilă", b.Html)
    End Sub

    <Fact>
    Public Sub DossierTheProsecutorsOfficeDoesNotHoldFailsWithItsReasonAndCanBeAskedForAgainOrDeleted()
        Dim b As Browser = Request("3", "1799/P/2026")
        Assert.Equal("Dosarul 1799/P/2026 nu este înregistrat la parchet.", WaitFor("SELECT mesaj FROM Dosar_Transfer WHERE stare = 2 AND numar_national = '1799/P/2026'"))
        b.Get(Page)
        Assert.Contains("Dosarul 1799/P/2026 nu este înregistrat la parchet.", b.Html)
        ' A request of the last ten minutes is not made again.
        b = Request("3", "1799/P/2026")
        Assert.Contains("Un dosar cu acest număr a fost transferat de cel putin 10 minute.", b.Html)
        Dim id As String = CStr(Db.Scalar("SELECT id_dosar_transfer FROM Dosar_Transfer WHERE numar_national = '1799/P/2026'"))
        b.Get(Page)
        Dim button As String = Regex.Match(b.Html, "name=""([^""]*btnDelete)""[^>]*>").Groups(1).Value
        Assert.NotEqual("", button)
        b.Post(button)
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Dosar_Transfer WHERE id_dosar_transfer = " & id)))
    End Sub

    ' A prosecutor's office whose address does not answer: once the delivery gives up, the request
    ' fails.
    <Fact>
    Public Sub RequestToAProsecutorsOfficeOutOfReachFails()
        Db.Exec("INSERT INTO Institutie (id, nume, ECRIS_appserver, id_tipentitatejudiciara, curenta) VALUES (1702, N'Parchetul nelegat', '127.0.0.1:1', 1, 0)")
        Try
            Request("1702", "1798/P/2026")
            Assert.Equal("Error in communication", WaitFor("SELECT mesaj FROM Dosar_Transfer WHERE stare = 2 AND numar_national = '1798/P/2026'"))
        Finally
            Db.Exec("DELETE FROM WebTransactionLog WHERE TargetIP = '127.0.0.1:1'")
        End Try
    End Sub

    <Fact>
    Public Sub DossierOfAnotherCourtIsReceivedUnderItsNumberWithAStarWhenTheCourtHoldsIt()
        ' The dossier the Court of Appeal sent to this court (its external circuit), with a party.
        Dim source As Long = Dossier(1711)
        Db.Exec("INSERT INTO Dosar_Circuit_Extern (id_dosar, id_institutie_destinatie, data_iesire) VALUES (" & source & ", 2, GETDATE()) " &
                "INSERT INTO Parte_Detalii (id_parte, pf_nume, pf_prenume, data_nastere) SELECT id_parte, N'Popescu', N'Ion', '1970-05-06' FROM Parte WHERE id_dosar = " & source & " " &
                "INSERT INTO Adresa (id_parte, adresa, este_domiciliu) SELECT id_parte, N'Str. Florilor 2', 1 FROM Parte WHERE id_dosar = " & source & " " &
                "INSERT INTO Adresa_Detalii (id_adresa, localitate) SELECT id_adresa, N'Braşov' FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar = " & source & ")")
        Dim b As Browser = Request("1601", "1711/2/2024")
        Assert.Contains("Un dosar cu acest număr există înregistrat în sistem sau in Arhiva; Acesta va fi generat ca dosar nou !", b.Html)
        b.Post(F & "btnTransfer", F & "ddlStadiuProcesual", "2", F & "ddlObiectDosar", "6")
        Assert.Equal("Succes => 1711/2/2024*", WaitFor("SELECT mesaj FROM Dosar_Transfer WHERE stare = 1 AND numar_national = '1711/2/2024'"))
        Dim id As Long = CLng(Db.Scalar("SELECT id_dosar FROM Dosar WHERE numar_national = '1711/2/2024*'"))
        Assert.Equal("1|2|6|1", String.Join("|", Db.Table("SELECT id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, id_departament FROM Dosar WHERE id_dosar = " & id).Rows(0).ItemArray))
        Assert.Equal("Popescu Ion|Popescu|1970-05-06|Str. Florilor 2|Braşov", String.Join("|", Db.Table(
            "SELECT p.nume, d.pf_nume, CONVERT(varchar(10), d.data_nastere, 120), a.adresa, ad.localitate FROM Parte p INNER JOIN Parte_Detalii d ON d.id_parte = p.id_parte " &
            "INNER JOIN Adresa a ON a.id_parte = p.id_parte INNER JOIN Adresa_Detalii ad ON ad.id_adresa = a.id_adresa WHERE p.id_dosar = " & id).Rows(0).ItemArray))
        Assert.Equal("6|True", String.Join("|", Db.Table("SELECT id_tipobiectdosar, principal FROM Dosar_Obiect WHERE id_dosar = " & id).Rows(0).ItemArray))
        Assert.Equal(1601, CInt(Db.Scalar("SELECT id_institutie_sursa FROM Dosar_Circuit_Extern WHERE id_dosar = " & id)))
    End Sub

    ' The main object found by its code among the objects of the matter chosen, or an error.
    <Fact>
    Public Sub MainObjectIsFoundByItsCodeInTheMatter()
        Dim b As Browser = LogIn()
        b.Get(Page)
        b.PostBack(F & "ddlMateriaJuridica", "", F & "ddlMateriaJuridica", "1")
        Assert.DoesNotContain("Obiectul cu acest cod nu există în lista materiei.", b.Html)
        b.Post(F & "btnObjectCauta", F & "txtObjectId", "6")
        Assert.Matches("ddlObiectDosar""[^>]*>(\s*<option[^>]*>[^<]*</option>)*\s*<option selected=""selected"" value=""6"">", b.Html)
        b.Post(F & "btnObjectCauta", F & "txtObjectId", "1")
        Assert.Contains("Obiectul cu acest cod nu există în lista materiei.", b.Html)
    End Sub

    ' The secondary objects added to the request (less the one removed again), with their text
    ' and article 13, come with the dossier received.
    <Fact>
    Public Sub DossierIsReceivedWithTheSecondaryObjectsOfTheRequest()
        Dim source As Long = Dossier(1714)
        Db.Exec("INSERT INTO Dosar_Circuit_Extern (id_dosar, id_institutie_destinatie, data_iesire) VALUES (" & source & ", 2, GETDATE())")
        Dim b As Browser = LogIn()
        b.Get(Page)
        b.PostBack(F & "ddlInstanta", "", F & "ddlInstanta", "1601")
        b.PostBack(F & "ddlMateriaJuridica", "", F & "ddlMateriaJuridica", "1")
        b.Post(F & "btnAddSecObj", F & "lbSecondaryObject", "2")
        b.Post(F & "btnAddSecObj", F & "lbSecondaryObject", "6")
        Dim rows As MatchCollection = Regex.Matches(b.Html, "name=""([^""]*secTxt\d+)""")
        Assert.Equal(2, rows.Count)
        b.Post(rows(1).Groups(1).Value.Replace("secTxt", "secBtn"))
        Assert.DoesNotContain(rows(1).Groups(1).Value, b.Html)
        Dim row As String = rows(0).Groups(1).Value
        b.Post(F & "btnTransfer", F & "txtNumarNational", "1714/2/2024", F & "ddlStadiuProcesual", "2", F & "ddlObiectDosar", "6",
               row, "de bunuri", row.Replace("secTxt", "secChk"), "on")
        b.Post(F & "btnTransfer", F & "ddlStadiuProcesual", "2", F & "ddlObiectDosar", "6", row, "de bunuri", row.Replace("secTxt", "secChk"), "on")
        WaitFor("SELECT id_dosar_transfer FROM Dosar_Transfer WHERE stare = 1 AND numar_national = '1714/2/2024'")
        Assert.Equal("2|0|de bunuri|1|6|1||0", Names(
            "SELECT CAST(id_tipobiectdosar AS varchar) + '|' + CAST(CAST(principal AS int) AS varchar) + '|' + ISNULL(obiectdosar, '') + '|' + CAST(CAST(ISNULL(obiectdosarart13cp, 0) AS int) AS varchar) " &
            "FROM Dosar_Obiect WHERE id_dosar = (SELECT id_dosar FROM Dosar WHERE numar_national = '1714/2/2024*') ORDER BY principal, id_tipobiectdosar"))
    End Sub

    ' A secondary object that asks about family violence keeps the answer given with the request.
    <Fact>
    Public Sub FamilyViolenceAnswerOfASecondaryObjectIsKeptWithTheRequest()
        Dim b As Browser = LogIn()
        b.Get(Page)
        b.PostBack(F & "ddlInstanta", "", F & "ddlInstanta", "1601")
        b.PostBack(F & "ddlMateriaJuridica", "", F & "ddlMateriaJuridica", "2")
        b.Post(F & "btnAddSecObj", F & "lbSecondaryObject", "4")
        ' The user answers Yes.
        Dim yes As Match = Regex.Match(b.Html, "name=""([^""]*secRbl\d+)"" value=""(\d)"" />\s*<label[^>]*>Yes</label>")
        b.Post(F & "btnTransfer", F & "txtNumarNational", "1716/2/2024", F & "ddlStadiuProcesual", "1", F & "ddlObiectDosar", "5", yes.Groups(1).Value, yes.Groups(2).Value)
        Assert.True(CBool(Db.Scalar("SELECT family_violence FROM Dosar_Transfer_Obiect WHERE id_tipobiectdosar = 4 AND id_dosar_transfer IN " &
                                    "(SELECT id_dosar_transfer FROM Dosar_Transfer WHERE numar_national = '1716/2/2024')")))
    End Sub

    ' The source court did not send the dossier to this court: the request fails with the reason;
    ' asked for again once it did, it is received.
    <Fact>
    Public Sub DossierTheSourceCourtDidNotSendFailsAndIsAskedForAgain()
        Dim source As Long = Dossier(1713)
        Dim b As Browser = Request("1601", "1713/2/2024")
        b.Post(F & "btnTransfer", F & "ddlStadiuProcesual", "2", F & "ddlObiectDosar", "6")
        Assert.Equal("Dosarul 1713/2/2024 nu a fost trimis instanţei de instanţa sursă.", WaitFor("SELECT mesaj FROM Dosar_Transfer WHERE stare = 2 AND numar_national = '1713/2/2024'"))
        Db.Exec("INSERT INTO Dosar_Circuit_Extern (id_dosar, id_institutie_destinatie, data_iesire) VALUES (" & source & ", 2, GETDATE())")
        b.Get(Page)
        b.Post(Regex.Match(b.Html, "name=""([^""]*btnRequest)""").Groups(1).Value)
        Assert.Equal("Succes => 1713/2/2024*", WaitFor("SELECT mesaj FROM Dosar_Transfer WHERE stare = 1 AND numar_national = '1713/2/2024'"))
    End Sub

    ' The number the dossier would get here ("*" added) must be free and short enough.
    <Fact>
    Public Sub TransferIsBlockedWhenTheNumberWithAStarIsTakenOrTooLong()
        Dosar("1712/2/2024")
        Dosar("1712/2/2024*")
        Dim b As Browser = Request("1601", "1712/2/2024")
        Assert.Contains("Viitorul numar national('1712/2/2024*') setat, exista deja in baza de date.Transferul este blocat.", b.Html)
        Dosar("17123456789012345678/2024")
        b = Request("1601", "17123456789012345678/2024")
        Assert.Contains("depaseste 25 de caractere.Transferul este blocat.", b.Html)
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Dosar_Transfer WHERE numar_national LIKE '17%'")))
    End Sub

    Private Shared Sub Dosar(ByVal number As String)
        Db.Exec("INSERT INTO Dosar (numar, numar_national, data, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual, creator) VALUES (1799, '" & number & "', GETDATE(), 1, 2, 1, 1)")
    End Sub
End Class

' A dossier registered under the national number another court gave it (dosar_creare.aspx): the
' court asks that court (a synchronous call) how many dossiers it made of the number.
Public Class CreatedDossiersNumberTests
    Implements IDisposable

    Public Sub New()
        CleanTransfers()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db.Exec("DELETE FROM Dosar_Registru_Unic WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar_national LIKE '1761/1601/2024%') " &
                "DELETE FROM Dosar_Obiect WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar_national LIKE '1761/1601/2024%') " &
                "DELETE FROM Dosar_Inclus WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar_national LIKE '1761/1601/2024%') " &
                "DELETE FROM Document_Flux_Extern WHERE id_document IN (SELECT id_document FROM Document WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar_national LIKE '1761/1601/2024%')) " &
                "DELETE FROM Document WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar_national LIKE '1761/1601/2024%') " &
                "DELETE FROM Dosar WHERE numar_national LIKE '1761/1601/2024%'")
        CleanTransfers()
    End Sub

    <Fact>
    Public Sub DossierUnderTheNumberOfAnotherCourtNotesHowManyItMadeOfIt()
        Dim b As Browser = LogIn()
        b.Get("dosar_creare.aspx")
        b.PostBack("id_tipcategoriecaz_cnt", "", "id_tipcategoriecaz_cnt", "2", "uiSecondaryObjectsList", Nothing)
        b.Post("btnSalveaza", "actiune", "adauga", "id_stadiuprocesual", "2", "id_tipobiect_cnt", "1", "completare_obiect", "T17 apel", "uiSecondaryObjectsList", Nothing,
               "id_tipdocument", "3", "tip_sursa", "0", "id_institutie_src", "1601", "nr_dosar_src", "1761/1601/2024", "genereaza_numar_unic", "2", "numar_unic_caz", "1761/1601/2024")
        ' The court answered (none made by it: it is this installation, which holds the new one only).
        Assert.Equal(0, CInt(Db.Scalar("SELECT CreatedDossiersNumber FROM Dosar WHERE numar_national = '1761/1601/2024'")))
    End Sub
End Class

' Evaluation requests to the probation services (InteractionProbation.aspx, 083): sent, renewed
' while the report is written (the renewal answered with where it stands), and answered with the
' report.
Public Class ProbationRequestTests
    Implements IDisposable

    Private Const F As String = "ctl00$ContentPlaceHolder1$"

    Public Sub New()
        Clean()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clean()
    End Sub

    Private Shared Sub Clean()
        Db.Exec("DELETE FROM EvaluationRequests WHERE DosarID IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1700 AND 1799) " &
                "DELETE FROM Adresa_Detalii WHERE id_adresa IN (SELECT id_adresa FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1700 AND 1799))) " &
                "DELETE FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1700 AND 1799)) " &
                "DELETE FROM Parte_Detalii WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1700 AND 1799))")
        CleanTransfers()
    End Sub

    ' A penal dossier whose accused has his details and address; returns the page opened on it.
    Private Shared Function Open(ByRef id As Long, ByRef party As Long) As Browser
        id = Dossier(1721)
        party = CLng(Db.Scalar("SELECT id_parte FROM Parte WHERE id_dosar = " & id))
        Db.Exec("UPDATE Parte SET id_tipcalitateparte = 5, id_tiporganizatieparte = 1, id_tipnumaridentificare = 1, numar_identificare = '1700101400015' WHERE id_parte = " & party & " " &
                "INSERT INTO Parte_Detalii (id_parte, pf_nume, pf_prenume, data_nastere, loc_nastere, sex) VALUES (" & party & ", N'Popescu', N'Ion', '1970-01-01', N'Iaşi', 1) " &
                "INSERT INTO Adresa (id_parte, adresa, este_domiciliu) VALUES (" & party & ", N'Str. Mare 1', 1)")
        Dim b As Browser = LogIn()
        b.Get("InteractionProbation.aspx?id_dosar=" & id)
        Return b
    End Function

    <Fact>
    Public Sub RequestIsSentRenewedAndAnsweredWithTheReport()
        Dim dossier, party As Long
        Dim b As Browser = Open(dossier, party)
        b.PostBack(F & "WcComboParte$DropDownList1", "", F & "WcComboParte$DropDownList1", CStr(party))
        Assert.Contains(">1700101400015<", b.Html)
        b.Post(F & "btnFiltreaza", F & "WcComboProbationOffice$DropDownList1", "1603|127.0.0.1:8093", F & "ddlTemeiulCererii", "1", F & "txtObiectulCererii", "evaluarea inculpatului")
        Dim request As String = Db.Scalar("SELECT RequestGUID FROM EvaluationRequests WHERE DosarID = " & dossier).ToString()
        ' Delivered to the probation service, which takes a while to write its report: renewed meanwhile.
        WaitFor("SELECT Status FROM EvaluationRequests WHERE Status = 1 AND RequestGUID = '" & request & "'")
        b.Get("InteractionProbation.aspx?id_dosar=" & dossier)
        Assert.Contains(">Transfered<", b.Html)
        b.PostBack(F & "CourtsGridView1", "RenewRequest$0")
        Assert.Contains("Cererea de evaluare a fost reînnoită.", b.Html)
        Assert.Equal(1, CInt(Db.Scalar("SELECT RenewalCount FROM EvaluationRequests WHERE RenewalState = 1 AND RequestGUID = '" & request & "'")))
        ' The probation service answers the renewal with where its report stands.
        Assert.Contains("în curs de întocmire (cererea reînnoită de 1 ori", CStr(WaitFor("SELECT IntermediateSolution FROM EvaluationRequests WHERE RenewalState = 0 AND RequestGUID = '" & request & "'")))
        ' The report comes.
        Dim solution As Long = CLng(WaitFor("SELECT SolutionID FROM EvaluationRequests WHERE Status = 4 AND RequestGUID = '" & request & "'"))
        b.Get("InteractionProbation.aspx?id_dosar=" & dossier)
        Assert.Contains(">Processed<", b.Html)
        b.PostBack(F & "CourtsGridView1", "Details$0")
        Assert.Contains("ReferatDeEvaluare_" & solution.ToString("000000") & ".doc", b.Html)
        Assert.Contains("Referat de evaluare întocmit", Net.WebUtility.HtmlDecode(b.Html))
        Assert.Contains("în curs de întocmire (cererea reînnoită de 1 ori", Net.WebUtility.HtmlDecode(b.Html))
        b.Get("lib/GetEvaluationReport.aspx?RequestGUID=" & request)
        Dim report As String = Text.Encoding.UTF8.GetString(b.Bytes)
        Assert.Contains("Persoana evaluată: Popescu Ion", report)
        Assert.Contains("Obiectul cererii: evaluarea inculpatului", report)
    End Sub

    <Fact>
    Public Sub RequestNeedsAProbationServiceAndARenewalThePartnerDoesNotKnowFails()
        Dim dossier, party As Long
        Dim b As Browser = Open(dossier, party)
        b.PostBack(F & "WcComboParte$DropDownList1", "", F & "WcComboParte$DropDownList1", CStr(party))
        b.Post(F & "btnFiltreaza", F & "ddlTemeiulCererii", "1", F & "txtObiectulCererii", "evaluare")
        Assert.Contains("Vă rugăm să specificaţi Biroul de Probaţiune destinaţie!", b.Html)
        Db.Exec("INSERT INTO EvaluationRequests (RequestGUID, ProbationOfficeID, ProbationOfficeNume, ParteID, DosarID, DateOfRequest, Status) " &
                "VALUES (NEWID(), 1603, N'Serviciul de probaţiune', " & party & ", " & dossier & ", GETDATE(), 1)")
        b.Get("InteractionProbation.aspx?id_dosar=" & dossier)
        b.PostBack(F & "CourtsGridView1", "RenewRequest$0")
        Assert.Contains("Eroare în comunicare. Cererea de evaluare nu a putut fi reînnoită!", b.Html)
    End Sub
End Class
