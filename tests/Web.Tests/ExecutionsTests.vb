Imports System.Data
Imports System.Text.RegularExpressions
Imports Xunit

' The data the executions' tests start from: penal dossiers numbered 1600-1699 of the
' first department, each with a party and a solution given in a hearing, and the executions made
' of them; Clean removes them all.
Public Module ExecutionsData
    Public Const P As String = "ctl00$ContentPlaceHolder1$"

    ' A browser logged in as user (his password is his name) at the log-in page given; every test's.
    Public Function LogIn(Optional ByVal user As String = "admin", Optional ByVal page As String = "index.aspx") As Browser
        Dim b As New Browser()
        b.Get(page)
        b.Post("btnLogin", "utilizator", user, "parola", user)
        Return b
    End Function

    ' A dossier numar/2/2024 of the matter (1 penal) with the party "Popescu Ion" and a decision
    ' (Hotărâre nr. 55 of 05/03/2024) given in its hearing; returns its id.
    Public Function Dossier(ByVal numar As Integer, Optional ByVal matter As Integer = 1) As Long
        Return CLng(Db.Scalar(
            "DECLARE @d bigint, @s bigint, @doc bigint " &
            "INSERT INTO Dosar (numar, numar_national, data, data_initiala, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, obiectdosar, creator) " &
            "VALUES (" & numar & ", '" & numar & "/2/2024', '2024-01-10', '2024-01-10', 1, " & matter & ", 1, 2, N'furt calificat', 1) " &
            "SET @d = SCOPE_IDENTITY() " &
            "INSERT INTO Parte (id_dosar, nume) VALUES (@d, N'Popescu Ion') " &
            "INSERT INTO Sedinta (data, id_complet, id_departament) VALUES ('2024-03-05', 1, 1) " &
            "SET @s = SCOPE_IDENTITY() " &
            "INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar) VALUES (@s, @d) " &
            "INSERT INTO Document (id_dosar, id_departament, id_tipdocument, numar, data) VALUES (@d, 1, 1, '55', '2024-03-05') " &
            "SET @doc = SCOPE_IDENTITY() " &
            "INSERT INTO Sedinta_Dosar_Document (id_sedinta, id_dosar, id_document) VALUES (@s, @d, @doc) " &
            "SELECT @d"))
    End Function

    ' An execution numbered number of the dossier's decision, made as the creation page makes it.
    Public Function Execution(ByVal id_dosar As Long, ByVal number As Integer) As Long
        Return CLng(Db.Scalar(
            "DECLARE @id bigint, @sdd bigint, @p bigint " &
            "SELECT @sdd = id_sedinta_dosar_document FROM Sedinta_Dosar_Document WHERE id_dosar = " & id_dosar & " " &
            "SELECT @p = id_parte FROM Parte WHERE id_dosar = " & id_dosar & " " &
            "EXEC Executions_Penal_Create " & id_dosar & ", " & number & ", 1, @sdd, @p, '', 1, 1, @id OUTPUT " &
            "SELECT @id"))
    End Function

    ' The packages put into the transfer log after the one numbered since (not the confirmations
    ' that earlier packages, delivered meanwhile, bring back).
    Public Function Packages(ByVal since As Long) As DataTable
        Return Db.Table("SELECT DataIdentity, SourceIP, TargetIP FROM WebTransactionLog WHERE LogType = 'Output' AND DataIdentity NOT LIKE '%Confirmation:' AND id > " & since & " ORDER BY id")
    End Function

    Public Function LastPackage() As Long
        Return CLng(Db.Scalar("SELECT ISNULL(MAX(id), 0) FROM WebTransactionLog"))
    End Function

    ' An alert of the type for the execution (0: none), started yesterday; returns its id.
    Public Function Alert(ByVal execution As Long, ByVal type As Integer, ByVal message As String, Optional ByVal systemData As String = Nothing) As Long
        Return CLng(Db.Scalar("INSERT INTO Executions_Penal_Alerts (ExecutionID, Message, IsInternal, AlertStartDate, AlertType, SystemData) VALUES (" &
                              If(execution = 0, "NULL", execution.ToString()) & ", N'" & message & "', 0, DATEADD(day, -1, GETDATE()), " & type & ", " &
                              If(systemData Is Nothing, "NULL", "N'" & systemData & "'") & ") SELECT SCOPE_IDENTITY()"))
    End Function

    Public Sub Clean()
        Db.Exec("DELETE FROM Executions_Penal_Alerts WHERE Message LIKE N'alerta 16%'")
        Const dossiers As String = "(SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1600 AND 1699)"
        ' An execution the transfer service delivers after its dossier was removed keeps the dossier's number.
        Const executions As String = "(SELECT id_execution FROM Executions_Penal WHERE Dossier_ID IN " & dossiers & " OR DossierNumarNational LIKE '16__/%')"
        Db.Exec("DELETE FROM Executions_Penal_PreviousObjectsUnmerged WHERE PreviousObjectID IN (SELECT id FROM Executions_Penal_PreviousObjects WHERE Execution_ID IN " & executions & ") " &
                "DELETE FROM Executions_Penal_PreviousObjects WHERE Execution_ID IN " & executions & " " &
                "DELETE FROM Executions_Penal_Alerts WHERE ExecutionID IN " & executions & " " &
                "DELETE FROM Executions_Penal_Actions WHERE ExecutionID IN " & executions & " " &
                "DELETE FROM Executions_Penal_Transfers WHERE id_execution IN " & executions & " " &
                "DELETE FROM Executions_Penal_Evdet_Transfer WHERE ID IN " & executions & " " &
                "DELETE FROM Dosar_Circuit_Extern WHERE id_dosar IN " & dossiers & " " &
                "DELETE FROM Executare_Civila_Plata WHERE id_executare_civila_titlu IN (SELECT id_executare_civila_titlu FROM v_Executare_Civila_Titlu WHERE id_dosar IN " & dossiers & ") " &
                "DELETE FROM Executare_Civila_Titlu WHERE id_executare_civila IN (SELECT id_executare_civila FROM Executare_Civila WHERE id_dosar IN " & dossiers & ") " &
                "DELETE FROM Executare_Civila_Cale_Atac WHERE id_executare_civila IN (SELECT id_executare_civila FROM Executare_Civila WHERE id_dosar IN " & dossiers & ") " &
                "DELETE FROM Executare_Civila WHERE id_dosar IN " & dossiers & " " &
                "DELETE FROM N_Executions_Offices WHERE Name LIKE N'%test 16' DELETE FROM N_Executions_TitleName WHERE Name LIKE N'%test 16' " &
                "DELETE FROM Document_Flux_Extern WHERE id_document IN (SELECT id_document FROM Document WHERE id_dosar IN " & dossiers & ") " &
                "DELETE FROM Dosar_ObiectDetails WHERE id_dosar_obiect IN (SELECT id_dosar_obiect FROM Dosar_Obiect WHERE id_dosar IN " & dossiers & ") " &
                "DELETE FROM Dosar_Obiect WHERE id_dosar IN " & dossiers & " " &
                "DELETE FROM SecondaryObjectsDeletionLog WHERE DossierId IN " & dossiers & " " &
                "DELETE FROM N_ObjectAttributes WHERE Name LIKE N'atribut 16%' " &
                "DELETE FROM Executions_Penal_SupervisionRequest WHERE ID IN " & executions & " " &
                "DELETE FROM Executions_Penal_ObjectDetails WHERE ExecutionObjectID IN (SELECT id FROM Executions_Penal_Objects WHERE Execution_ID IN " & executions & ") " &
                "DELETE FROM Executions_Penal_Objects WHERE Execution_ID IN " & executions & " " &
                "DELETE FROM Executions_Penal WHERE id_execution IN " & executions & " " &
                "DELETE FROM Sedinta_Dosar_Document WHERE id_dosar IN " & dossiers & " " &
                "DELETE FROM Document WHERE id_dosar IN " & dossiers & " " &
                "DELETE FROM Sedinta WHERE id_sedinta IN (SELECT id_sedinta FROM Sedinta_Dosar WHERE id_dosar IN " & dossiers & ") " &
                "DELETE FROM Sedinta_Dosar WHERE id_dosar IN " & dossiers & " " &
                "DELETE FROM Adresa_Detalii WHERE id_adresa IN (SELECT id_adresa FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & dossiers & ")) " &
                "DELETE FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & dossiers & ") " &
                "DELETE FROM Parte_Detalii WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & dossiers & ") " &
                "DELETE FROM Parte WHERE id_dosar IN " & dossiers & " " &
                "DELETE FROM Dosar WHERE numar BETWEEN 1600 AND 1699")
    End Sub
End Module

' Page 123 (Executions_CreateSearch.aspx): an execution created from a dossier's decision, the
' number it is given, and the search of the executions.
Public Class ExecutionsCreateSearchTests
    Implements IDisposable

    Public Sub New()
        Clean()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clean()
    End Sub

    ' The dossier's data loaded by its number, the decision chosen, the execution created.
    Private Shared Function Prepare(ByVal b As Browser, ByVal number As String) As Browser
        b.Get("Executions_CreateSearch.aspx")
        b.Post(P & "uxGetDossierData", P & "uxDossierNumber", number)
        b.PostBack(P & "uxDocumentsList", "", P & "uxDocumentsList", Regex.Match(b.Html, "<option value=""(\d+)"">Hotăr").Groups(1).Value)
        Return b
    End Function

    <Fact>
    Public Sub ExecutionIsCreatedFromTheDecisionOfADossier()
        Dim id_dosar As Long = Dossier(1601)
        Dim b As Browser = Prepare(LogIn(), "1601/2/2024")
        Assert.Contains(">Popescu Ion</option>", b.Html)
        Assert.Matches("uxExecutionNumberAutoValueLabel"">1<", b.Html)
        b.Post(P & "uxCreateButton", "actiune", "adauga", P & "uxPersonList", Regex.Match(b.Html, "<option value=""(\d+)"">Popescu Ion").Groups(1).Value)
        Dim row As DataRow = Db.Table("SELECT id_execution, ExecutionNumber, ExecutionNumberYear, RegistryBook_ID, Person_FullName, DocumentNumber, IsNCPP FROM Executions_Penal WHERE Dossier_ID = " & id_dosar).Rows(0)
        Assert.EndsWith("/Executions_Details_ncpp.aspx?id_execution=" & row("id_execution").ToString(), b.Url)
        Assert.Equal("1|2024|1|Popescu Ion|55|True", String.Join("|", row("ExecutionNumber"), row("ExecutionNumberYear"), row("RegistryBook_ID"), row("Person_FullName"), row("DocumentNumber"), row("IsNCPP")))
        ' The dossier's object is the execution's main object.
        Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM Executions_Penal_Objects WHERE IsMainDossierObject = 1 AND TipObject_ID = 2 AND Execution_ID = " & row("id_execution").ToString())))
    End Sub

    <Fact>
    Public Sub TheNextNumberFillsAGapAndAUsedNumberIsRefused()
        Dim id_dosar As Long = Dossier(1602)
        Execution(id_dosar, 1) : Execution(id_dosar, 2) : Execution(id_dosar, 4)
        Dim b As Browser = Prepare(LogIn(), "1602/2/2024")
        Assert.Matches("uxExecutionNumberAutoValueLabel"">3<", b.Html)
        b.Post(P & "uxCreateButton", "actiune", "adauga", P & "uxPersonList", Regex.Match(b.Html, "<option value=""(\d+)"">Popescu Ion").Groups(1).Value,
               P & "ExecutionNumber", "uxExecutionNumberManualRadio", P & "uxExecutionNumberManualValueTextBox", "2")
        Assert.Contains("Numărul executării este incorect.", b.Html)
        Assert.Equal(3, CInt(Db.Scalar("SELECT COUNT(*) FROM Executions_Penal WHERE Dossier_ID = " & id_dosar)))
    End Sub

    <Fact>
    Public Sub OnlyAPenalDossierOfTheDepartmentIsLoaded()
        Dossier(1603, matter:=2)
        Dim b As Browser = LogIn()
        b.Get("Executions_CreateSearch.aspx")
        b.Post(P & "uxGetDossierData", P & "uxDossierNumber", "1603/2/2024")
        Assert.Contains("Numărul dosarului este incorect.", b.Html)
        Assert.DoesNotContain(">Popescu Ion</option>", b.Html)
    End Sub

    <Fact>
    Public Sub ExecutionsAreFoundByDossierAndByNumber()
        Execution(Dossier(1604), 7)
        Execution(Dossier(1605), 8)
        Dim b As Browser = LogIn()
        b.Get("Executions_CreateSearch.aspx")
        b.Post(P & "uxSearchButton", "actiune", "cauta", P & "uxSearchDossierNumber", "1604/2/2024")
        Assert.Contains(">1604/2/2024</a>", b.Html)
        Assert.DoesNotContain(">1605/2/2024</a>", b.Html)
        b.Post(P & "uxSearchButton", "actiune", "cauta", P & "uxSearchDossierNumber", "", P & "uxSearchExecutionNumber", "8/2024")
        Assert.Contains(">1605/2/2024</a>", b.Html)
        Assert.DoesNotContain(">1604/2/2024</a>", b.Html)
        b.Post(P & "uxDisplayFullListButton")
        Assert.Contains(">1604/2/2024</a>", b.Html)
        Assert.Contains(">1605/2/2024</a>", b.Html)
    End Sub

    <Fact>
    Public Sub ExecutionsAreFoundByTheirRegistrationPeriod()
        ' Days after the 12th, as typed (day first): this year's executions up to 31/12, none from
        ' 13/01 of the next year.
        Execution(Dossier(1606), 9)
        Dim y As Integer = Date.Today.Year
        Dim b As Browser = LogIn()
        b.Get("Executions_CreateSearch.aspx")
        b.Post(P & "uxSearchButton", "actiune", "cauta", P & "uxSearchDossierNumber", "1606/2/2024",
               P & "uxSearchPeriodCreatedEnd$date_z", "31", P & "uxSearchPeriodCreatedEnd$date_l", "12", P & "uxSearchPeriodCreatedEnd$date_a", CStr(y))
        Assert.Contains(">1606/2/2024</a>", b.Html)
        b.Post(P & "uxSearchButton", "actiune", "cauta", P & "uxSearchDossierNumber", "1606/2/2024",
               P & "uxSearchPeriodCreatedStart$date_z", "13", P & "uxSearchPeriodCreatedStart$date_l", "1", P & "uxSearchPeriodCreatedStart$date_a", CStr(y + 1))
        Assert.DoesNotContain(">1606/2/2024</a>", b.Html)
    End Sub
End Class

' Page 104 (Executions_Details_ncpp.aspx): an execution's details shown, saved with the rules of
' its form, its objects' qualification and solution, its deletion and the pages it leads to.
Public Class ExecutionDetailsNcppTests
    Implements IDisposable

    Public Sub New()
        Clean()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clean()
    End Sub

    Private Shared Function Open(ByVal id As Long) As Browser
        Dim b As Browser = LogIn()
        b.Get("Executions_Details_ncpp.aspx?id_execution=" & id)
        Return b
    End Function

    <Fact>
    Public Sub ExecutionIsShownAndSavedWithItsAttackPeriodAlert()
        Dim id As Long = Execution(Dossier(1611), 5)
        Dim b As Browser = Open(id)
        Assert.Contains(">5/2024<", b.Html)
        Assert.Contains(">1611/2/2024</a>", b.Html)
        Assert.Contains(">Popescu Ion</a>", b.Html)
        b.Post(P & "uxButtonModify", "actiune", "modifica", P & "uxGeneralInfoStartDateTypeDateOfCommunication", "on",
               P & "uxGeneralInfoDateOfCommunicationDateValue$date_z", "10", P & "uxGeneralInfoDateOfCommunicationDateValue$date_l", "3",
               P & "uxGeneralInfoDateOfCommunicationDateValue$date_a", "2024", P & "uxGeneralInfoAttackPeriodList", "1",
               P & "uxClosingInfoMentionValue", "mentiune 1611")
        Assert.Contains("Executarea a fost salvată.", b.Html)
        Dim row As DataRow = Db.Table("SELECT CONVERT(varchar(10), CommunicationDate, 103) AS d, N_AttackPeriod_ID, Mention FROM Executions_Penal WHERE id_execution = " & id).Rows(0)
        Assert.Equal("10/03/2024|1|mentiune 1611", String.Join("|", row("d"), row("N_AttackPeriod_ID"), row("Mention")))
        ' The attack period (10 days) runs from the communication.
        Assert.Equal("20/03/2024", Db.Scalar("SELECT CONVERT(varchar(10), AlertStartDate, 103) FROM Executions_Penal_Alerts WHERE AlertType = 1 AND ExecutionID = " & id))
    End Sub

    <Fact>
    Public Sub AFinalPunishmentNeedsItsWayOfExecution()
        Dim id As Long = Execution(Dossier(1612), 1)
        Dim b As Browser = Open(id)
        b.PostBack(P & "butLeft1", "")
        b.Post(P & "uxButtonModify", "actiune", "modifica", P & "uxJFPunishmentResultFinalValueYears", "2")
        Assert.Contains("Deoarece aţi introdus perioada detenţiei la pedeapsa finală", b.Html)
        Assert.True(IsDBNull(Db.Scalar("SELECT FinalPunishents_Years FROM Executions_Penal WHERE id_execution = " & id)))
        ' Detention (7) takes the period; a fine without the fine's way (8) is refused.
        b.PostBack(P & "uxConvictionMainPunish_WayOfExecutionList", "", P & "uxConvictionMainPunish_WayOfExecutionList", "7")
        b.Post(P & "uxButtonModify", "actiune", "modifica", P & "uxJFPunishmentResultFinalValueYears", "2", P & "uxJFPunishmentResultFinalFineValue", "100")
        Assert.Contains("Deoarece aţi introdus amenda penală la pedeapsa finală", b.Html)
        b.Post(P & "uxButtonModify", "actiune", "modifica", P & "uxJFPunishmentResultFinalValueYears", "2", P & "uxJFPunishmentResultFinalFineValue", "",
               P & "ddlPenitentiary", "1602")
        Assert.Contains("Executarea a fost salvată.", b.Html)
        Assert.Equal("7|2|1602", String.Join("|", Db.Table("SELECT N_WayOfExecution_ID, FinalPunishents_Years, PenitentiaryID FROM Executions_Penal WHERE id_execution = " & id).Rows(0).ItemArray))
    End Sub

    <Fact>
    Public Sub TheWayOfExecutionShowsItsSectionsAndTheServiceItsCounsellors()
        Dim b As Browser = Open(Execution(Dossier(1613), 1))
        b.PostBack(P & "butLeft1", "")
        Assert.DoesNotContain(P & "ddlSupervisionMeasure", b.Html)
        b.PostBack(P & "uxConvictionMainPunish_WayOfExecutionList", "", P & "uxConvictionMainPunish_WayOfExecutionList", "6")
        Assert.Contains(">să anunţe schimbarea locuinţei</option>", b.Html)
        Assert.Contains(">să presteze o muncă neremunerată în folosul comunităţii</label>", b.Html)
        Assert.DoesNotContain(">Georgescu Ana</option>", b.Html)
        b.PostBack(P & "uxConvictionMainPunish_ProbationService", "", P & "uxConvictionMainPunish_ProbationService", "1603")
        Assert.Contains(">Georgescu Ana</option>", b.Html)
        Assert.DoesNotContain(P & "ddlPenitentiary", b.Html)
    End Sub

    <Fact>
    Public Sub AnObjectGetsItsQualificationAndSolution()
        Dim id As Long = Execution(Dossier(1614), 1)
        Dim b As Browser = Open(id)
        b.PostBack(P & "butLeft1", "")
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*uxJFDossierObjectsGridLinkButton)&#39;").Groups(1).Value, "")
        Dim row As String = P & "uxJFObjectFrameworkDetails$RepeaterAttributeRows$ctl00$row$"
        b.Post(P & "uxJFSaveObjectDetailsButton", row & "uxArticleTextBox", "229", row & "uxAlineatTextBox", "2", row & "uxActNormativList", "1",
               P & "uxJFObjectPunishmentPrisonYears", "3", P & "uxJFObjectSolutionTypeFreeTxt_Value", "condamnare")
        Assert.Contains("Detaliile obiectului au fost salvate.", b.Html)
        Dim objectId As String = Db.Scalar("SELECT id FROM Executions_Penal_Objects WHERE Execution_ID = " & id).ToString()
        Assert.Equal("condamnare|3", String.Join("|", Db.Table("SELECT SolutionText, ImprisonmentYears FROM Executions_Penal_Objects WHERE id = " & objectId).Rows(0).ItemArray))
        Assert.Equal("229|2|1", String.Join("|", Db.Table("SELECT Articol, Alineat, N_ActNormativID FROM Executions_Penal_ObjectDetails WHERE ExecutionObjectID = " & objectId).Rows(0).ItemArray))
    End Sub

    <Fact>
    Public Sub TheButtonsLeadToTheActionsAndPreviousConvictions()
        Dim id As Long = Execution(Dossier(1615), 1)
        Dim b As Browser = Open(id)
        b.PostBack(P & "butLeft1", "")
        b.Post(P & "uxJFMergingButton")
        Assert.Contains("/Executions_PreviousObjects.aspx?id_execution=" & id, b.Url)
        b = Open(id)
        b.Post(P & "uxButtonActionsOutgoing")
        Assert.Contains("/Executions_Actions.aspx?id_execution=" & id, b.Url)
    End Sub

    <Fact>
    Public Sub ExecutionIsDeletedOnlyInItsDepartment()
        Dim id As Long = Execution(Dossier(1616), 1)
        Db.Exec("UPDATE Executions_Penal SET Department_ID = 2 WHERE id_execution = " & id)
        Assert.Contains("Execution does not exist!", Open(id).Html)
        Db.Exec("UPDATE Executions_Penal SET Department_ID = 1 WHERE id_execution = " & id)
        Dim b As Browser = Open(id)
        b.Post(P & "uxButtonDelete", "actiune", "sterge")
        Assert.EndsWith("/Executions_CreateSearch.aspx", b.Url)
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Executions_Penal WHERE id_execution = " & id)))
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Executions_Penal_Objects WHERE Execution_ID = " & id)))
    End Sub
End Class

' The transfers of page 104: the supervision request to the probation service, the execution
' sent to the courts the dossier came from and the warrant to a penitentiary, up to the package
' put into the transfer log.
Public Class ExecutionTransfersTests
    Implements IDisposable

    Private ReadOnly since As Long = LastPackage()

    Public Sub New()
        Clean()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clean()
        Db.Exec("DELETE FROM WebTransactionLog WHERE id > " & since)
    End Sub

    <Fact>
    Public Sub SupervisionRequestGoesToTheExecutionsProbationService()
        Dim id As Long = Execution(Dossier(1621), 1)
        Db.Exec("UPDATE Executions_Penal SET N_WayOfExecution_ID = 6 WHERE id_execution = " & id)
        Dim b As Browser = LogIn()
        b.Get("Executions_Details_ncpp.aspx?id_execution=" & id)
        b.PostBack(P & "butLeft1", "")
        b.Post(P & "TransferStatusControl1$uxSendBTN")
        Assert.Contains("Specificaţi destinaţia şi salvaţi executarea.", b.Html)
        Assert.Equal(0, Packages(since).Rows.Count)
        Db.Exec("UPDATE Executions_Penal SET N_ProbationService_ID = 1603 WHERE id_execution = " & id)
        b.Post(P & "TransferStatusControl1$uxSendBTN")
        Assert.Contains("Transfer în curs către instituţia destinaţie.", b.Html)
        Assert.Equal("1603|1", String.Join("|", Db.Table("SELECT ProbationOfficeID, s_NotificationStatus FROM Executions_Penal_SupervisionRequest WHERE ID = " & id).Rows(0).ItemArray))
        Assert.Equal("Court->Probation:SupervisionRequest:|127.0.0.1:8093|127.0.0.1:8093", String.Join("|", Packages(since).Rows(0).ItemArray))
    End Sub

    <Fact>
    Public Sub TheWarrantGoesToThePenitentiaryHoldingTheMappedPrisoner()
        Dim since As Long = LastPackage()
        Dim id As Long = Execution(Dossier(1623), 1)
        Dim person As Long = CLng(Db.Scalar("SELECT Person_ID FROM Executions_Penal WHERE id_execution = " & id))
        Db.Exec("UPDATE Executions_Penal SET DateOfStartOfExecution = '2024-04-01' WHERE id_execution = " & id & " " &
                "INSERT INTO Parte_Detalii (id_parte, pf_nume, pf_prenume) VALUES (" & person & ", N'Popescu', N'Ion') " &
                "INSERT INTO Adresa (id_parte, adresa) VALUES (" & person & ", N'Penitenciarul Exemplu') " &
                "INSERT INTO Adresa_Detalii (id_adresa, tip_adresa, id_institutie_penitenciar) VALUES (SCOPE_IDENTITY(), 1, 1602)")
        Dim b As Browser = LogIn()
        b.Get("Executions_Details_ncpp.aspx?id_execution=" & id)
        b.Post(P & "TransferStatusWarrant$uxSendBTN")
        Assert.Contains("Selectaţi penitenciarul.", b.Html)
        b.Post(P & "TransferStatusWarrant$uxSendBTN", P & "uxEVDETInstitutionWarrantNotifDDL", "1602")
        Assert.Contains("Persoana nu este asociată unui deţinut din sistemul penitenciarelor.", b.Html)
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Executions_Penal_Evdet_Transfer WHERE ID = " & id)))
        ' Prisoner 7001 is held at that penitentiary, as its register answers.
        Db.Exec("UPDATE Parte_Detalii SET EvdetPrisonerId = 7001 WHERE id_parte = " & person)
        b.Post(P & "TransferStatusWarrant$uxSendBTN", P & "uxEVDETInstitutionWarrantNotifDDL", "1602")
        Assert.Contains("Transfer în curs către instituţia destinaţie.", b.Html)
        Assert.Equal("1602|1", String.Join("|", Db.Table("SELECT s_dest_institution_id, s_NotificationStatus FROM Executions_Penal_Evdet_Transfer WHERE ID = " & id).Rows(0).ItemArray))
        Assert.Equal("Court->EVDET:WarrantNotification:|127.0.0.1:8093|127.0.0.1:8093", String.Join("|", Packages(since).Rows(0).ItemArray))
    End Sub
End Class

' Page 059 (Executions_Details.aspx): an execution kept under the former penal code, with the
' supervision of its way of execution, its objects' solution with the administrative fine, its
' transfer buttons and its deletion.
Public Class ExecutionDetailsTests
    Implements IDisposable

    Public Sub New()
        Clean()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clean()
    End Sub

    Private Shared Function Open(ByVal id As Long, Optional ByVal tab As Boolean = True) As Browser
        Db.Exec("UPDATE Executions_Penal SET IsNCPP = 0 WHERE id_execution = " & id)
        Dim b As Browser = LogIn()
        b.Get("Executions_Details.aspx?id_execution=" & id)
        If tab Then b.PostBack(P & "butLeft1", "")
        Return b
    End Function

    <Fact>
    Public Sub TheSupervisionIsKeptOnlyWithTheSupervisedWay()
        Dim id As Long = Execution(Dossier(1631), 1)
        Dim b As Browser = Open(id)
        b.Post(P & "uxButtonModify", "actiune", "modifica", P & "uxConvictionMainPunish_WayOfExecutionList", "3")
        Assert.Contains("Pedeapsa rezultantă este obligatorie.", b.Html)
        b.Post(P & "uxButtonModify", "actiune", "modifica", P & "uxConvictionMainPunish_WayOfExecutionList", "3", P & "uxJFPunishmentResultFinalValueYears", "1",
               P & "uxConvictionMainPunish_SupervisionAuthorityList", "1", P & "uxConvictionMainPunish_ObligationsList", "6")
        Assert.Contains("Executarea a fost salvată.", b.Html)
        Const columns As String = "SELECT N_WayOfExecution_ID, FinalPunishents_Years, N_supervisionAuthority_ID, ObligationsIDs FROM Executions_Penal WHERE id_execution = "
        Assert.Equal("3|1|1||6|", String.Join("|", Db.Table(columns & id).Rows(0).ItemArray))
        b.Post(P & "uxButtonModify", "actiune", "modifica", P & "uxConvictionMainPunish_WayOfExecutionList", "1")
        Assert.Equal("1|1||", String.Join("|", Db.Table(columns & id).Rows(0).ItemArray))
    End Sub

    <Fact>
    Public Sub TheCommunicationCannotPrecedeTheHearing()
        Dim id As Long = Execution(Dossier(1632), 1)
        Dim b As Browser = Open(id, False)
        b.Post(P & "uxButtonModify", "actiune", "modifica", P & "uxGeneralInfoStartDateTypeDateOfCommunication", "on",
               P & "uxGeneralInfoDateOfCommunicationDateValue$date_z", "1", P & "uxGeneralInfoDateOfCommunicationDateValue$date_l", "3",
               P & "uxGeneralInfoDateOfCommunicationDateValue$date_a", "2024")
        Assert.Contains("Data comunicării hotărârii este prea veche.", Net.WebUtility.HtmlDecode(b.Html))
        Assert.True(IsDBNull(Db.Scalar("SELECT CommunicationDate FROM Executions_Penal WHERE id_execution = " & id)))
    End Sub

    <Fact>
    Public Sub AnObjectGetsItsSolutionAndAdministrativeFine()
        Dim id As Long = Execution(Dossier(1633), 1)
        Dim b As Browser = Open(id)
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*uxJFDossierObjectsGridLinkButton)&#39;").Groups(1).Value, "")
        Dim row As String = P & "uxJFObjectFrameworkDetails$RepeaterAttributeRows$ctl00$row$"
        b.Post(P & "uxJFSaveObjectDetailsButton", row & "uxArticleTextBox", "228", row & "uxAlineatTextBox", "1", row & "uxActNormativList", "1",
               P & "uxJFObjectPunishmentAdminFineAmmount", "abc")
        Assert.Contains("Valoare incorectă pentru amenda administrativă.", b.Html)
        b.Post(P & "uxJFSaveObjectDetailsButton", P & "uxJFObjectPunishmentAdminFineAmmount", "500", P & "uxJFObjectPunishmentAdminFineCurrency", "2")
        Assert.Contains("Detaliile obiectului au fost salvate.", b.Html)
        Assert.Equal("500.0000|2|True", String.Join("|", Db.Table("SELECT AdministrativeFine, AdministrativeFineCurrency_ID, IsAdministrativeFineEnabled FROM Executions_Penal_Objects WHERE Execution_ID = " & id).Rows(0).ItemArray))
    End Sub

    <Fact>
    Public Sub ItsTransferButtonsSendTheExecutionAndAskForTheirDestinations()
        Dim since As Long = LastPackage()
        Dim id_dosar As Long = Dossier(1635)
        Dim id As Long = Execution(id_dosar, 1)
        Db.Exec("INSERT INTO Dosar_Circuit_Extern (id_dosar, id_institutie_sursa, data_intrare) VALUES (" & id_dosar & ", 1601, GETDATE())")
        Dim b As Browser = Open(id, False)
        b.Post(P & "TransferStatusExecutionSend$uxSendBTN", P & "uxSendExecution_InstitutionCheckedList$0", "1")
        Assert.Contains("INST.: Curtea de Apel Exemplu", b.Html)
        Assert.Equal("Court->Court:ExecutionTransfer:", Packages(since).Rows(0)(0))
        b.Post(P & "TransferStatusWarrant$uxSendBTN")
        Assert.Contains("Selectaţi penitenciarul.", b.Html)
        b.PostBack(P & "butLeft1", "")
        b.Post(P & "TransferStatusControl1$uxSendBTN")
        Assert.Contains("Specificaţi destinaţia şi salvaţi executarea.", b.Html)
    End Sub

    <Fact>
    Public Sub ExecutionIsDeleted()
        Dim id As Long = Execution(Dossier(1634), 1)
        Dim b As Browser = Open(id, False)
        b.Post(P & "uxButtonDelete", "actiune", "sterge")
        Assert.EndsWith("/Executions_CreateSearch.aspx", b.Url)
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Executions_Penal WHERE id_execution = " & id)))
    End Sub
End Class

' Page 068 (Executions_Alerts.aspx): the alerts of the department's executions (and those of no
' execution), unread first; an alert opened is read and leads to its execution, to its action, or
' shows the data it came with.
Public Class ExecutionAlertsTests
    Implements IDisposable

    Public Sub New()
        Clean()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clean()
    End Sub

    <Fact>
    Public Sub AnAlertOpensItsExecutionAndIsRead()
        Dim id As Long = Execution(Dossier(1641), 1)
        Dim other As Long = Execution(Dossier(1642), 1)
        Db.Exec("UPDATE Executions_Penal SET Department_ID = 2 WHERE id_execution = " & other)
        Dim alertId As Long = Alert(id, 1, "alerta 1641")
        Alert(other, 1, "alerta 1642")
        Dim b As Browser = LogIn()
        b.Get("Executions_CreateSearch.aspx")
        Assert.Matches("uxAlertsCount""[^>]*>[1-9]", b.Html)
        b.Get("Executions_Alerts.aspx")
        Assert.Contains("alerta 1641", b.Html)
        Assert.DoesNotContain("alerta 1642", b.Html)
        b.Post(Button(b.Html, "alerta 1641"))
        Assert.EndsWith("/Executions_Details_ncpp.aspx?id_execution=" & id, b.Url)
        Assert.Equal("True|1", String.Join("|", Db.Table("SELECT IsReaded, ReadedByUserID FROM Executions_Penal_Alerts WHERE id = " & alertId).Rows(0).ItemArray))
    End Sub

    <Fact>
    Public Sub AProcedureAlertOpensItsAction()
        Dim id As Long = Execution(Dossier(1643), 1)
        Alert(id, 12, "alerta 1643", "77")
        Dim b As Browser = LogIn()
        b.Get("Executions_Alerts.aspx")
        b.Post(Button(b.Html, "alerta 1643"))
        Assert.EndsWith("/Executions_Actions.aspx?id_execution=" & id & "&id_action=77", b.Url)
    End Sub

    <Fact>
    Public Sub AnAlertOfNoExecutionShowsItsData()
        Alert(0, 13, "alerta 16 persoana identificata", "person_name=Ion|person_surname=Popescu|person_cnp=1700101400011|cod=x")
        Dim b As Browser = LogIn()
        b.Get("Executions_Alerts.aspx")
        b.Post(Button(b.Html, "alerta 16 persoana identificata"))
        Assert.Contains("alerta 16 persoana identificata", b.Html)
        Assert.Contains("Prenume: Ion<br />Nume: Popescu<br />CNP: 1700101400011<br />", b.Html)
        Assert.DoesNotContain("cod", b.Html.Substring(b.Html.IndexOf("Prenume: Ion")))
        b.Post(P & "uxReturnBtn")
        Assert.EndsWith("/Executions_CreateSearch.aspx", b.Url)
    End Sub

    ' The open button of the row of the alert with the message.
    Private Shared Function Button(ByVal html As String, ByVal message As String) As String
        Dim row As String = Regex.Match(html, "<tr((?!</tr>)[\s\S])*?" & message & "((?!</tr>)[\s\S])*?</tr>").Value
        Return Regex.Match(row, "name=""([^""]*GridDetailsBtn)""").Groups(1).Value
    End Function
End Class

' Page 090 (Executions_Actions.aspx) with the execution's header (131): the actions sent to
' another court (saved, loaded, modified, deleted, sent into the transfer log) and those received
' from one (accepted, a postponement taking the next number of its register, or rejected).
Public Class ExecutionActionsTests
    Implements IDisposable

    Private ReadOnly since As Long = LastPackage()

    Public Sub New()
        Clean()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clean()
        Db.Exec("DELETE FROM WebTransactionLog WHERE id > " & since)
    End Sub

    ' The actions page as the execution's details page opens it: sent (outgoing) or received ones.
    Private Shared Function Actions(ByVal id As Long, ByVal button As String) As Browser
        Dim b As Browser = LogIn()
        b.Get("Executions_Details_ncpp.aspx?id_execution=" & id)
        b.Post(P & button)
        Return b
    End Function

    <Fact>
    Public Sub AnActionIsSentToAnotherCourt()
        Dim id As Long = Execution(Dossier(1651), 3)
        Dim b As Browser = Actions(id, "uxButtonActionsOutgoing")
        Assert.Contains(">3/2024<", b.Html)
        Dim fields() As String = {"actiune", "adauga", P & "uxInstitutionDDL", "1601", P & "uxDosarIDTXT", "900/1601/2024", P & "uxExecutionNoTXT", "12",
            P & "uxNumarTXT", "45", P & "uxSolutionDateTXT$date_z", "2", P & "uxSolutionDateTXT$date_l", "4", P & "uxSolutionDateTXT$date_a", "2024",
            P & "uxSolutionInstitutionDDL", "1601", P & "uxActionTypeDDL", "2", P & "uxObservationsTXT", "prima"}
        b.Post(P & "uxSaveBTN", fields.Concat({P & "uxDosarIDTXT", "900/2024"}).ToArray())
        Assert.Contains("Numărul dosarului este incorect.", b.Html)
        b.Post(P & "uxSaveBTN", fields)
        Assert.Equal("1601|900/1601/2024|12|2|prima|False", String.Join("|", Db.Table("SELECT Dest_Institution_ID, Dest_DossierNumber, Dest_ExecutionNumber, N_ActionTypeID, Observations, s_IsIncoming FROM Executions_Penal_Actions WHERE ExecutionID = " & id).Rows(0).ItemArray))
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*uxGridLink)&#39;").Groups(1).Value, "")
        Assert.Contains("value=""900/1601/2024""", b.Html)
        b.Post(P & "uxModifyBTN", "actiune", "modifica", P & "uxObservationsTXT", "a doua")
        Assert.Equal("a doua", Db.Scalar("SELECT Observations FROM Executions_Penal_Actions WHERE ExecutionID = " & id))
        b.Post(P & "TransferStatusControl1$uxSendBTN")
        Assert.Contains("Transfer în curs către instituţia destinaţie.", b.Html)
        Assert.Equal("Court->Court:ExecutionAction:|127.0.0.1:8093|127.0.0.1:8093", String.Join("|", Packages(since).Rows(0).ItemArray))
        b.Post(P & "uxDeleteBTN", "actiune", "sterge")
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Executions_Penal_Actions WHERE ExecutionID = " & id)))
    End Sub

    <Fact>
    Public Sub AReceivedPostponementIsAcceptedWithItsRegisterNumberAndAnotherRejected()
        Dim id As Long = Execution(Dossier(1652), 4)
        Dim incoming As String = "DECLARE @a bigint EXEC Executions_Penal_Actions_Create_Incoming NULL, '', NULL, '1652/2/2024', 4, " & id & ", {0}, " &
            "NULL, 6, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, N'{1}', 1601, 7, '77/1601/2024', 70, 1601, '2024-04-01', '9', 2, @a OUTPUT SELECT @a"
        Dim postponed As Long = CLng(Db.Scalar(String.Format(incoming, 1, "amanare")))
        Dim year As Integer = Date.Today.Year
        Dim b As Browser = Actions(id, "uxButtonActionsIncomming")
        Assert.Contains("77/1601/2024", b.Html)
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*uxGridLink)&#39;").Groups(1).Value, "")
        Assert.Contains("value=""amanare""", b.Html)
        ' Modified, its sender's side shown takes the change, this court's side stays.
        b.Post(P & "uxModifyBTN", "actiune", "modifica", P & "uxNumarTXT", "10", P & "uxObservationsTXT", "amanare 2")
        Assert.Equal("1652/2/2024|10|amanare 2", String.Join("|", Db.Table("SELECT Dest_DossierNumber, Source_SolutionsNumber, Observations FROM Executions_Penal_Actions WHERE id = " & postponed).Rows(0).ItemArray))
        b.Post(P & "uxAcceptBtn", "actiune", "modifica")
        Assert.Equal("False|1|" & year, String.Join("|", Db.Table("SELECT s_PendingAccept, Amanare_registry_number, Amanare_Year FROM Executions_Penal_Actions WHERE id = " & postponed).Rows(0).ItemArray))
        Dim rejected As Long = CLng(Db.Scalar(String.Format(incoming, 2, "intrerupere")))
        b = Actions(id, "uxButtonActionsIncomming")
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*uxGridLink)&#39;").Groups(1).Value, "")
        Assert.Contains("value=""intrerupere""", b.Html)
        b.Post(P & "uxRejectBtn", "actiune", "sterge")
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Executions_Penal_Actions WHERE id = " & rejected)))
        Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM Executions_Penal_Actions WHERE id = " & postponed)))
    End Sub
End Class

' Pages 100 (Executions_PreviousObjects.aspx) and 093 (Executions_PreviousObjectsUnmerged.aspx):
' the previous convictions of an execution's person, added, modified and deleted, and one split
' into the parts merged into the punishment.
Public Class ExecutionPreviousObjectsTests
    Implements IDisposable

    Public Sub New()
        Clean()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clean()
    End Sub

    Private Shared Function Previous(ByVal id As Long) As Browser
        Dim b As Browser = LogIn()
        b.Cookie("URLReferer", b.Url)
        b.Get("Executions_Details_ncpp.aspx?id_execution=" & id)
        b.PostBack(P & "butLeft1", "")
        b.Post(P & "uxJFMergingButton")
        Return b
    End Function

    Private Shared Sub Load(ByVal b As Browser)
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*uxGridLink)&#39;").Groups(1).Value, "")
    End Sub

    <Fact>
    Public Sub APreviousConvictionIsAddedModifiedAndDeleted()
        Dim id As Long = Execution(Dossier(1661), 1)
        Dim b As Browser = Previous(id)
        Dim fields() As String = {"actiune", "adauga", P & "uxtxtDossierID", "50/1601/2019", P & "uxddlCourtsSelect", "1601", P & "uxtxtHotarareID", "8",
            P & "uxtxtDateHotararii$date_z", "3", P & "uxtxtDateHotararii$date_l", "2", P & "uxtxtDateHotararii$date_a", "2020", P & "uxtxtPedeapsa1", "2"}
        b.Post(P & "uxbtnSave", fields)
        Assert.Contains("Completaţi faptele.", b.Html)
        b.Post(P & "uxbtnSave", fields.Concat({P & "uxtxtFapte", "furt 2019"}).ToArray())
        Assert.Contains("Adăugare efectuată.", Net.WebUtility.HtmlDecode(b.Html))
        Assert.Equal("furt 2019|50/1601/2019|1601|2|03/02/2020", String.Join("|", Db.Table("SELECT Fapte, Dossier_Number, Court_ID, Imprisonment_Years, CONVERT(varchar(10), SolutionDate, 103) FROM Executions_Penal_PreviousObjects WHERE Execution_ID = " & id).Rows(0).ItemArray))
        ' A loaded conviction offers Modify and Delete, not Save.
        Assert.DoesNotContain(P & "uxbtnModify", b.Html)
        Load(b)
        Assert.Contains("value=""furt 2019""", b.Html)
        Assert.DoesNotContain(P & "uxbtnSave", b.Html)
        b.Post(P & "uxbtnModify", "actiune", "modifica", P & "uxtxtFapte", "furt calificat 2019")
        Assert.Contains("Modificare reuşită.", b.Html)
        Assert.Equal("furt calificat 2019", Db.Scalar("SELECT Fapte FROM Executions_Penal_PreviousObjects WHERE Execution_ID = " & id))
        b.Post(P & "uxbtnDelete", "actiune", "sterge")
        Assert.Contains("Obiectul a fost şters.", b.Html)
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Executions_Penal_PreviousObjects WHERE Execution_ID = " & id)))
    End Sub

    <Fact>
    Public Sub AConvictionIsSplitIntoItsMergedParts()
        Dim id As Long = Execution(Dossier(1662), 1)
        Dim conviction As Long = CLng(Db.Scalar("EXEC Executions_Penal_PreviousObjects_Create N'doua furturi', '51/1601/2019', 1601, '9', NULL, NULL, NULL, 3, NULL, NULL, NULL, NULL, 1, " & id &
                                                " SELECT MAX(id) FROM Executions_Penal_PreviousObjects WHERE Execution_ID = " & id))
        Dim b As Browser = Previous(id)
        Load(b)
        b.Post(P & "uxbtnDescontopeste")
        Assert.EndsWith("/Executions_PreviousObjectsUnmerged.aspx?id_execution=" & id & "&id_previousObject=" & conviction, b.Url)
        b.Post(P & "uxbtnSave", "actiune", "adauga", P & "uxtxtFapte", "primul furt", P & "uxtxtPedeapsa1", "1", P & "uxtxtPedeapsa2", "6")
        Assert.Contains("Înregistrarea a fost adăugată.", Net.WebUtility.HtmlDecode(b.Html))
        Assert.Equal("primul furt|1|6|True", String.Join("|", Db.Table("SELECT Fapte, PunishmentInchisoare_Years, PunishmentInchisoare_Months, IsMerged FROM Executions_Penal_PreviousObjectsUnmerged WHERE PreviousObjectID = " & conviction).Rows(0).ItemArray))
        Load(b)
        b.Post(P & "uxbtnModify", "actiune", "modifica", P & "uxtxtFapte", "primul furt simplu")
        Assert.Equal("primul furt simplu", Db.Scalar("SELECT Fapte FROM Executions_Penal_PreviousObjectsUnmerged WHERE PreviousObjectID = " & conviction))
        b.Post(P & "uxReturnBtn")
        Assert.EndsWith("/Executions_PreviousObjects.aspx?id_execution=" & id & "&id=" & conviction, b.Url)
        Assert.Contains("value=""doua furturi""", b.Html)
        Assert.Equal("True|True", String.Join("|", Db.Table("SELECT HasUnmergedObjects, IsMerged FROM v_Executions_Penal_PreviousObjects WHERE id = " & conviction).Rows(0).ItemArray))
    End Sub
End Class

' The pages of the group that hold no data of their own: the template (036) answers its two
' buttons, the merging page (114) and the penal executions report (058) open from the menus.
Public Class ExecutionShellPagesTests
    <Fact>
    Public Sub TheTemplateSearchesAndRefusesItsAdd()
        Dim b As Browser = LogIn()
        b.Get("execution_template.aspx")
        b.Post(P & "Button1", "actiune", "cauta")
        Assert.Contains("cauta succeded!!", b.Html)
        b.Post(P & "Button2", "actiune", "adauga")
        Assert.Contains("Control mycontrol is empty. You must select a value.", b.Html)
        Assert.Contains("adauga failed!!", b.Html)
    End Sub

    <Fact>
    Public Sub TheMergingPageAndThePenalReportOpenFromTheMenus()
        Dim b As Browser = LogIn()
        Dim menu As String = b.Get("Executions_CreateSearch.aspx")
        Assert.Contains("Executions_Penal_Merging.aspx", menu)
        Assert.Contains("rap_executari_penale_view.aspx", menu)
        Assert.Contains("name=""" & P & "uxbtnRevoAnu""", b.Get("Executions_Penal_Merging.aspx"))
        Assert.Contains("<h1>Raport executări penale</h1>", b.Get("rap_executari_penale_view.aspx"))
    End Sub
End Class
