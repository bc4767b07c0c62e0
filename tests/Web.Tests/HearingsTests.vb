Imports System.Text.RegularExpressions
Imports System.Net
Imports Xunit

' The hearing pages, run as a user does them over HTTP: a hearing's summary and
' result, the court fees, the hearing list print, the document editor, the summons print, the
' solutions from other courts, the alerts, the mail queue, the forgotten dossiers and the
' evaluation reports. Each test brings its own dossier (numbers 1100..1199) and cleans up.
Public Class HearingsTests

    <Fact>
    Public Sub EvaluationReportIsStreamedByItsRequest()
        ' The report a probation service answered with, as InteractionProbation links it.
        Dim guid As Guid = System.Guid.NewGuid()
        Db.Exec("INSERT INTO EvaluationRequests (RequestGUID, DosarID, SolutionID, Report, Status) VALUES ('" & guid.ToString() & "', 0, 42, 0x0102FF, 4)")
        Try
            Dim b As New Browser()
            b.Get("lib/GetEvaluationReport.aspx?RequestGUID=" & guid.ToString())
            Assert.Equal(New Byte() {1, 2, 255}, b.Bytes)
            Assert.Contains("filename=ReferatDeEvaluare_000042.doc", b.Headers("content-disposition"))
            Assert.Contains("File not found!", b.Get("lib/GetEvaluationReport.aspx?RequestGUID=" & System.Guid.NewGuid().ToString()))
        Finally
            Db.Exec("DELETE FROM EvaluationRequests WHERE RequestGUID = '" & guid.ToString() & "'")
        End Try
    End Sub

    ' A dossier of the first department (number numar/2/year), heard daysAgo days ago by panel C1;
    ' returns its id and the hearing's.
    Private Shared Function NewHearing(ByVal numar As Integer, ByVal daysAgo As Integer) As Long()
        Dim t As System.Data.DataTable = Db.Table(
            "DECLARE @d bigint, @s bigint " &
            "INSERT INTO Dosar (numar, numar_national, data, data_initiala, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, obiectdosar, creator) " &
            "VALUES (" & numar & ", '" & numar & "/2/' + CAST(YEAR(GETDATE()) AS varchar), GETDATE(), GETDATE(), 1, 2, 1, 1, N'pretenţii', 1) " &
            "SET @d = SCOPE_IDENTITY() " &
            "INSERT INTO Sedinta (data, id_complet, id_departament, ora) VALUES (DATEADD(d, -" & daysAgo & ", CONVERT(datetime, CONVERT(varchar(10), GETDATE(), 120), 120)), 1, 1, '09:00') " &
            "SET @s = SCOPE_IDENTITY() " &
            "INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar) VALUES (@s, @d) " &
            "SELECT @d AS d, @s AS s")
        Return New Long() {CLng(t.Rows(0)("d")), CLng(t.Rows(0)("s"))}
    End Function

    ' Removes the dossiers numbered from..to, their hearings and what hangs on them.
    Private Shared Sub DropDossiers(ByVal from As Integer, ByVal [to] As Integer)
        Dim ids As String = "(SELECT id_dosar FROM Dosar WHERE numar BETWEEN " & from & " AND " & [to] & ")"
        Db.Exec("DELETE FROM Sedinta_Dosar WHERE id_dosar IN " & ids & " " &
                "DELETE FROM Sedinta WHERE id_sedinta NOT IN (SELECT id_sedinta FROM Sedinta_Dosar) " &
                "DELETE FROM Document WHERE id_dosar IN " & ids & " DELETE FROM Dosar WHERE numar BETWEEN " & from & " AND " & [to])
    End Sub

    <Fact>
    Public Sub AlertsListHearingsWithoutSolutionSuspendedDossiersAndPrisonerMovements()
        ' Heard five days ago with no decision: listed; heard today: not yet. Suspended five months
        ' ago: about a month left. A prisoner moved an hour ago: listed; four days ago: not.
        NewHearing(1101, 5)
        NewHearing(1102, 0)
        Dim suspended As Long() = NewHearing(1103, 150)
        Db.Exec("UPDATE Sedinta_Dosar SET id_tipdecizie = 5, data_pronuntare = DATEADD(m, -5, GETDATE()) WHERE id_sedinta = " & suspended(1))
        Db.Exec("INSERT INTO NotificationAboutPrisonerMovement (LastName, FirstName, SourcePenitentiary, DestPenitentiary, dtTransferDate) VALUES " &
                "(N'Deţinut1104', N'Ion', N'Jilava', N'Rahova', DATEADD(hh, -1, GETDATE())), (N'Deţinut1105', N'Ion', N'Jilava', N'Rahova', DATEADD(d, -4, GETDATE()))")
        Try
            Dim html As String = LogIn("admin").Get("Alerts.aspx")
            Assert.Matches(">1101/2/\d+</a></td><td>[^<]+</td><td>Fond</td><td>pretenţii</td><td>5</td>", html)
            Assert.DoesNotContain(">1102/2/", html)
            Assert.Matches(">1103/2/\d+</a></td><td>[^<]+</td><td>(2[89]|3[0-3])</td>", html)
            Assert.Contains("Deţinut1104", html)
            Assert.DoesNotContain("Deţinut1105", html)
        Finally
            DropDossiers(1101, 1103)
            Db.Exec("DELETE FROM NotificationAboutPrisonerMovement WHERE LastName LIKE N'Deţinut110%'")
        End Try
    End Sub

    ' The name a server control posts under (inside the master page's naming containers).
    Private Shared Function FieldName(ByVal html As String, ByVal id As String) As String
        Return Regex.Match(html, "name=""([^""]*\$" & id & ")""").Groups(1).Value
    End Function

    <Fact>
    Public Sub SolutionsFromOtherCourtsAreListedAndSearched()
        ' Two solutions another court sent: the list shows both, the search by the session date,
        ' the decision type, the court and the number keeps one.
        Db.Exec("INSERT INTO Institutie (id, nume) VALUES (9111, N'Judecătoria Test 1111')")
        Db.Exec("INSERT INTO SolutionsFromOtherCourts (source_numar_national, source_institute_id, source_session_date, source_solution_type_id, source_solution_document_number, d_numar_national) VALUES " &
                "('1111/9111/2024', 9111, '20240305', 2, 'H-1111', '1111/2/2024'), ('1112/9111/2024', 9111, '20240306', 3, 'H-1112', '1112/2/2024')")
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("solutionsfromothercourts.aspx")
            Assert.Contains("Judecătoria Test 1111", b.Html)
            Assert.Contains("H-1111", b.Html)
            Assert.Contains("H-1112", b.Html)
            b.Post(FieldName(b.Html, "butCauta"), FieldName(b.Html, "numar_national"), "1112/9111/2024", "data_dosar_ziua", "6", "data_dosar_luna", "3", "data_dosar_anul", "2024", "id_tip_decizie", "3", "id_inst_sursa", "9111")
            Assert.Contains("H-1112", b.Html)
            Assert.DoesNotContain("H-1111", b.Html)
            ' Another decision type finds nothing.
            b.Post(FieldName(b.Html, "butCauta"), "id_tip_decizie", "2")
            Assert.DoesNotContain("H-1112", b.Html)
        Finally
            Db.Exec("DELETE FROM SolutionsFromOtherCourts WHERE source_institute_id = 9111 DELETE FROM Institutie WHERE id = 9111")
        End Try
    End Sub

    <Fact>
    Public Sub CourtFeesAndTheirPaymentsAreAddedModifiedAndDeleted()
        ' A fee of the dossier, as the dossier's menu opens the page: added, loaded and changed;
        ' a payment against it shows in the fee's summary; the fee goes with its payments.
        Dim ids As Long() = NewHearing(1110, 0)
        Dim d As String = ids(0).ToString()
        Try
            Dim b As Browser = LogIn("grefier")
            b.Get("dosar_taxe_edit.aspx?id_dosar=" & d)
            b.Post("btn_adauga", "actiune", "adauga", "id_taxa", "1", "id_sedinta", ids(1).ToString(), "data_ziua", "10", "data_luna", "3", "data_anul", "2025", "valoare", "150,50", "nume", "Popescu Ion")
            Assert.Contains("Adăugarea a fost efectuată cu succes.", b.Html)
            Dim fee As String = Db.Scalar("SELECT id_sedinta_dosar_taxa FROM Sedinta_Dosar_Taxa WHERE id_dosar = " & d).ToString()
            Assert.Equal("150.50|10/03/2025|" & ids(1), Db.Scalar("SELECT CAST(valoare AS varchar) + '|' + CONVERT(varchar(10), data, 103) + '|' + CAST(id_sedinta AS varchar) FROM Sedinta_Dosar_Taxa WHERE id_sedinta_dosar_taxa = " & fee))
            ' The list of the dossier's fees (the page's frame), and its link that loads the fee
            ' into the form; it is modified.
            b.Cookie("URLReferer", b.Url)
            b.Get("creaza_tabel.aspx?cmd=init&name=dosar_taxe")
            Assert.Contains("dosar_taxe_edit.aspx?id_dosar=" & d & "&id_sedinta_dosar_taxa=" & fee & "');""><b>Popescu Ion</b></a>", b.Html)
            Assert.Contains("<TD> Taxă judiciară de timbru</TD>", b.Html)
            b.Get("dosar_taxe_edit.aspx?id_dosar=" & d & "&id_sedinta_dosar_taxa=" & fee)
            Assert.Contains("name=""nume"" value=""Popescu Ion""", b.Html)
            b.Post("btn_modifica", "actiune", "modifica", "valoare", "200")
            Assert.Contains("Modificarea a fost efectuată cu succes.", b.Html)
            Assert.Equal(200D, CDec(Db.Scalar("SELECT valoare FROM Sedinta_Dosar_Taxa WHERE id_sedinta_dosar_taxa = " & fee)))
            ' A payment of 50 against the fee.
            b.Get("dosar_taxe_edit.aspx?id_dosar=" & d & "&id_sedinta_dosar_taxa=" & fee)
            b.Get("dosar_taxe_edit.aspx?id_dosar=" & d & "&id_parinte=" & fee)
            b.Post("btn_adauga", "actiune", "adauga", "data_ziua", "11", "data_luna", "3", "data_anul", "2025", "valoare", "50", "nume", "Popescu Ion")
            Assert.Contains("Adăugarea a fost efectuată cu succes.", b.Html)
            Assert.Contains("din care plătiţi <i>50", b.Html)
            Assert.Contains("(rest de plată <i>150", b.Html)
            ' A date that is no date is refused.
            b.Post("btn_adauga", "actiune", "adauga", "data_ziua", "31", "data_luna", "2", "data_anul", "2025", "valoare", "5")
            Assert.Contains("Eroare la adăugare!", b.Html)
            ' The clerk may not delete (no S right); the administrator deletes.
            b.Get("dosar_taxe_edit.aspx?id_dosar=" & d)
            b.Post("btn_sterge", "actiune", "sterge", "id_sedinta_dosar_taxa", fee)
            Assert.DoesNotContain("Ştergerea a fost efectuată cu succes.", b.Html)
            b = LogIn("admin")
            b.Get("dosar_taxe_edit.aspx?id_dosar=" & d)
            b.Post("btn_sterge", "actiune", "sterge", "id_sedinta_dosar_taxa", fee)
            Assert.Contains("Ştergerea a fost efectuată cu succes.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Sedinta_Dosar_Taxa WHERE id_dosar = " & d)))
        Finally
            Db.Exec("DELETE FROM Sedinta_Dosar_Taxa WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar = 1110)")
            DropDossiers(1110, 1110)
        End Try
    End Sub

    <Fact>
    Public Sub SummonsListPrintsTheDossierTheHearingAndThePanel()
        ' A summons list with the panel and the matter, in a department that prints the panel: the
        ' president is left out of the members listed; the parties in their order, then the
        ' participants.
        Dim ids As Long() = NewHearing(1120, 0)
        Dim d As String = ids(0).ToString(), s As String = ids(1).ToString()
        Db.Exec("UPDATE Dosar SET numar_chr = '55/2001', obiectdosar = N'contract' WHERE id_dosar = " & d &
                " UPDATE Sedinta SET ora = '10:30' WHERE id_sedinta = " & s & " UPDATE Sedinta_Dosar SET obiect_sedinta = N'fond' WHERE id_sedinta = " & s &
                " INSERT INTO Citativ (id_dosar, id_sedinta, data, cu_complet, IncludeMatter) VALUES (" & d & ", " & s & ", '20260301', 1, 1)" &
                " INSERT INTO Sedinta_Dosar_Componenta (id_sedinta, id_dosar, id_personal, presedinte, ordine) SELECT " & s & ", " & d & ", id_personal, CASE utilizator WHEN 'admin' THEN 1 ELSE 0 END, id_personal FROM Personal WHERE utilizator IN ('admin', 'grefier')" &
                " UPDATE Departament SET cu_nr_complet = 1 WHERE id_departament = 1")
        ' Summoned: the defendant (second in the dossier) at his address, the claimant, and the
        ' claimant's lawyer.
        Db.Exec("INSERT INTO Parte (id_dosar, nume, id_tipcalitateparte, ordine) VALUES (" & d & ", N'Pârât1120', 2, 2), (" & d & ", N'Reclamant1120', 1, 1) " &
                "INSERT INTO Participant (id_dosar, id_parte, nume, id_tipparticipant) SELECT " & d & ", id_parte, N'Avocat1120', 7 FROM Parte WHERE nume = N'Reclamant1120' " &
                "INSERT INTO Adresa (id_parte, adresa, id_judet) SELECT id_parte, N'Str. Lungă nr. 3', NULL FROM Parte WHERE nume = N'Pârât1120' " &
                "INSERT INTO Citatie (id_citativ, id_parte, id_adresa, numar) SELECT c.id_citativ, p.id_parte, a.id_adresa, 1 FROM Citativ c, Parte p LEFT OUTER JOIN Adresa a ON a.id_parte = p.id_parte WHERE c.id_dosar = " & d & " AND p.id_dosar = " & d & " " &
                "INSERT INTO Citatie (id_citativ, id_participant, numar) SELECT c.id_citativ, r.id_participant, 2 FROM Citativ c, Participant r WHERE c.id_dosar = " & d & " AND r.id_dosar = " & d)
        Try
            Dim c As String = Db.Scalar("SELECT id_citativ FROM Citativ WHERE id_dosar = " & d).ToString()
            Dim html As String = LogIn("admin").Get("dosar_citativ_tiparire2.aspx?id_dosar=" & d & "&id_sedinta=" & s & "&id_citativ=" & c)
            Assert.Matches("Dosarul nr\. 1120/2/\d+ \(Număr (î|&#238;)n format vechi 55/2001\)<br />FOND Civil<br />Obiect: pretenţii - contract<br />Complet: C1<br />", html)
            Assert.Contains(" ora 10:30", html)
            Assert.Contains("Data: ", html)
            Assert.Contains("<td>Grefier</td><td>Ionescu Maria</td>", html)
            Assert.DoesNotContain("Administrator Sistem", html)
            Assert.Matches("<tr><td>Reclamant1120</td><td>Reclamant </td><td></td><td></td></tr><tr><td>Pârât1120</td><td>Pârât </td><td>Str. Lungă nr. 3</td><td></td></tr><tr><td>Avocat1120</td><td>Avocat </td>", html)
        Finally
            Db.Exec("UPDATE Departament SET cu_nr_complet = 0 WHERE id_departament = 1 DELETE FROM Sedinta_Dosar_Componenta WHERE id_dosar = " & d &
                    " DELETE FROM Citatie WHERE id_citativ IN (SELECT id_citativ FROM Citativ WHERE id_dosar = " & d & ") DELETE FROM Citativ WHERE id_dosar = " & d &
                    " DELETE FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar = " & d & ") DELETE FROM Participant WHERE id_dosar = " & d & " DELETE FROM Parte WHERE id_dosar = " & d)
            DropDossiers(1120, 1120)
        End Try
    End Sub

    <Fact>
    Public Sub ForgottenDossiersAreFilteredAndPrinted()
        ' Allocated to panel C1 with a recommended first-hearing date: 10 days ago (no hearing), in
        ' five days (not yet forgotten), 20 days ago (heard since).
        Db.Exec("INSERT INTO Personal (nume, prenume, id_departament, utilizator, parola, id_functie) VALUES (N'Judecător', N'T1130', 1, 'j1130', 'x', 2)")
        Dim d1 As Long = NewHearing(1130, 0)(0), d2 As Long = NewHearing(1131, 0)(0), d3 As Long = NewHearing(1132, 30)(0)
        Db.Exec("DELETE FROM Sedinta_Dosar WHERE id_dosar IN (" & d1 & ", " & d2 & ")")
        Dim judge As String = Db.Scalar("SELECT id_personal FROM Personal WHERE utilizator = 'j1130'").ToString()
        For Each a As Object() In {New Object() {d1, -10}, New Object() {d2, 5}, New Object() {d3, -20}}
            Db.Exec("UPDATE Dosar SET data_recomandata = DATEADD(d, " & a(1) & ", GETDATE()) WHERE id_dosar = " & a(0) &
                    " INSERT INTO DosareAlocateComplet (DosarId, CompletId, JudgeId, RecommendedDate) VALUES (" & a(0) & ", 1, " & judge & ", DATEADD(d, " & a(1) & ", CONVERT(datetime, CONVERT(varchar(10), GETDATE(), 120), 120)))")
        Next
        ' The heard dossier is heard a second time.
        Db.Exec("INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar) SELECT id_sedinta, " & d3 & " FROM Sedinta_Dosar WHERE id_dosar = " & NewHearing(1133, 25)(0))
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("RaportDosareUitate.aspx")
            Assert.Contains(">1130/2/", b.Html)
            Assert.Single(Regex.Matches(b.Html, ">1132/2/"))
            Assert.DoesNotContain(">1131/2/", b.Html)
            ' No hearing yet: the heard dossier goes.
            b.Post("btnSearch", "chkLipsaTermen", "on")
            Assert.Contains(">1130/2/", b.Html)
            Assert.DoesNotContain(">1132/2/", b.Html)
            ' A recommended date from 12 to 8 days ago, after the department's condition.
            Dim from As Date = Date.Today.AddDays(-12), [to] As Date = Date.Today.AddDays(-8)
            b.Post("btnSearch", "chkLipsaTermen", Nothing, "dpRepartizareDateFrom$date_z", from.Day.ToString(), "dpRepartizareDateFrom$date_l", from.Month.ToString(), "dpRepartizareDateFrom$date_a", from.Year.ToString(),
                   "dpRepartizareDateTo$date_z", [to].Day.ToString(), "dpRepartizareDateTo$date_l", [to].Month.ToString(), "dpRepartizareDateTo$date_a", [to].Year.ToString())
            Assert.Contains(">1130/2/", b.Html)
            Assert.DoesNotContain(">1132/2/", b.Html)
            ' The judge's dossiers only, and the print view of the last search.
            b.Post("btnSearch", "id_presedinte", judge, "dpRepartizareDateFrom$date_z", "", "dpRepartizareDateFrom$date_l", "", "dpRepartizareDateFrom$date_a", "", "dpRepartizareDateTo$date_z", "", "dpRepartizareDateTo$date_l", "", "dpRepartizareDateTo$date_a", "")
            Assert.Contains(">1132/2/", b.Html)
            b.Post("btnPrint")
            Assert.Matches("<td>1130/2/\d+</td><td>Secţia I civilă</td><td>C1</td><td>Judecător Judecător T1130</td>", b.Html)
            Assert.DoesNotContain("name=""btnSearch""", b.Html)
        Finally
            Db.Exec("DELETE FROM DosareAlocateComplet WHERE DosarId IN (" & d1 & ", " & d2 & ", " & d3 & ") DELETE FROM Personal WHERE utilizator = 'j1130'")
            DropDossiers(1130, 1133)
        End Try
    End Sub

    <Fact>
    Public Sub HearingSummaryShowsThePanelAttendanceAndSolutionAndChangesTheProsecutor()
        ' Two parties (one came), a prosecutor and a lawyer (who came), the administrator presiding
        ' with the clerk, the decision and a solution document; a document sent on is left out.
        Dim ids As Long() = NewHearing(1140, 3)
        Dim d As String = ids(0).ToString(), s As String = ids(1).ToString()
        Db.Exec("INSERT INTO Parte (id_dosar, nume, id_tipcalitateparte) VALUES (" & d & ", N'Reclamant1140', 1), (" & d & ", N'Pârât1140', 2) " &
                "INSERT INTO Participant (id_dosar, nume, id_tipparticipant) VALUES (" & d & ", N'Procuror1140', 6), (" & d & ", N'Avocat1140', 7) " &
                "INSERT INTO Prezenta (id_sedinta, id_dosar, id_parte, fizic_prezent) SELECT " & s & ", " & d & ", id_parte, 1 FROM Parte WHERE nume = N'Reclamant1140' " &
                "INSERT INTO Prezenta (id_sedinta, id_dosar, id_participant, fizic_prezent) SELECT " & s & ", " & d & ", id_participant, 1 FROM Participant WHERE nume = N'Avocat1140' " &
                "INSERT INTO Sedinta_Dosar_Componenta (id_sedinta, id_dosar, id_personal, presedinte, ordine) SELECT " & s & ", " & d & ", id_personal, CASE utilizator WHEN 'admin' THEN 1 ELSE 0 END, id_personal FROM Personal WHERE utilizator IN ('admin', 'grefier') " &
                "UPDATE Sedinta_Dosar SET id_tipdecizie = 2, solutie_sumar = N'Admite acţiunea', data_pronuntare = '20260105' WHERE id_sedinta = " & s & " " &
                "INSERT INTO Document (id_dosar, id_tipdocument, numar_full, data, id_personal_redactare, IsDocumentTransferred) SELECT " & d & ", 1, 'H-1140', '20260106', id_personal, 0 FROM Personal WHERE utilizator = 'grefier' " &
                "INSERT INTO Document (id_dosar, id_tipdocument, numar_full, IsDocumentTransferred) VALUES (" & d & ", 1, 'H-1141', 1) " &
                "INSERT INTO Sedinta_Dosar_Document (id_sedinta, id_dosar, id_document) SELECT " & s & ", " & d & ", id_document FROM Document WHERE id_dosar = " & d)
        Try
            Dim b As Browser = LogIn("grefier")
            b.Get("dosar_sedinta.aspx?id_dosar=" & d & "&id_sedinta=" & s)
            Assert.Matches("<tr><td>Preşedinte</td><td>Administrator Sistem</td><td>Administrator</td></tr><tr><td></td><td>Ionescu Maria</td><td>Grefier</td></tr>", b.Html)
            Assert.Matches("tdCountPartiInDosar"">2</td>\s*<td>prezente</td><td id=""[^""]*tdCountCarePrezente"">1</td>", b.Html)
            Assert.Matches("tdCountParticipantiInDosar"">2</td>\s*<td>prezenţi</td><td id=""[^""]*tdCountCarePrezenti"">1</td>", b.Html)
            Assert.Contains("tdSolutiaField"">Admite</td>", b.Html)
            Assert.Contains("tdSolutiaPeScurt"">Admite acţiunea</td>", b.Html)
            Assert.Contains("tdSolutieDataPronuntarii"">05/01/2026</td>", b.Html)
            Assert.Contains("<td>Hotărâre</td><td>H-1140</td><td>06/01/2026</td><td>Ionescu Maria</td>", b.Html)
            Assert.DoesNotContain("H-1141", b.Html)
            ' A solution document is given: the panel can no longer be changed.
            Assert.DoesNotContain("btnModificaComponentaCompletuluiDJ", b.Html)
            ' The prosecutor of the dossier is chosen for the hearing.
            Dim prosecutor As String = Db.Scalar("SELECT id_participant FROM Participant WHERE nume = N'Procuror1140'").ToString()
            Assert.DoesNotContain(">Avocat1140<", b.Html)
            b.Post(FieldName(b.Html, "btnModificaProcuror"), FieldName(b.Html, "cmbProcuror"), prosecutor)
            Assert.Contains("Alocarea procurorului efectuată cu succes.", b.Html)
            Assert.Equal(prosecutor, Db.Scalar("SELECT id_procuror FROM Sedinta_Dosar WHERE id_sedinta = " & s).ToString())
            Assert.Contains("<option selected=""selected"" value=""" & prosecutor & """>", b.Get("dosar_sedinta.aspx?id_dosar=" & d & "&id_sedinta=" & s))
            ' A hearing the dossier is not judged in is said so.
            Assert.Contains("Pentru acest dosar şi pentru această şedinţă de judecată nu există o înregistrare", b.Get("dosar_sedinta.aspx?id_dosar=" & d & "&id_sedinta=0"))
        Finally
            Db.Exec("DELETE FROM Sedinta_Dosar_Document WHERE id_dosar = " & d & " DELETE FROM Prezenta WHERE id_dosar = " & d & " DELETE FROM Participant WHERE id_dosar = " & d &
                    " DELETE FROM Parte WHERE id_dosar = " & d & " DELETE FROM Sedinta_Dosar_Componenta WHERE id_dosar = " & d)
            DropDossiers(1140, 1140)
        End Try
    End Sub

    <Fact>
    Public Sub MailOfADocumentIsQueuedForTheChosenRecipients()
        ' Two parties with an address and one without, a lawyer with an address; a document whose
        ' file Word saved and one without.
        Dim d As String = NewHearing(1150, 0)(0).ToString()
        Db.Exec("INSERT INTO Parte (id_dosar, nume, email_address) VALUES (" & d & ", N'Parte1150A', 'a1150@exemplu.ro'), (" & d & ", N'Parte1150B', 'b1150@exemplu.ro'), (" & d & ", N'Parte1150C', NULL) " &
                "INSERT INTO Participant (id_dosar, nume, id_tipparticipant, email_address) VALUES (" & d & ", N'Avocat1150', 7, 'c1150@exemplu.ro') " &
                "INSERT INTO Document (id_dosar, id_tipdocument, numar_full) VALUES (" & d & ", 1, 'M-1150'), (" & d & ", 1, 'M-1151')")
        Dim withFile As String = Db.Scalar("SELECT id_document FROM Document WHERE numar_full = 'M-1150'").ToString()
        Dim noFile As String = Db.Scalar("SELECT id_document FROM Document WHERE numar_full = 'M-1151'").ToString()
        Try
            Dim b As Browser = LogIn("admin")
            StoreFromWord(b, withFile, New Byte() {1})
            b.Get("SendMail.aspx?id_dosar=" & d & "&id_document=" & withFile)
            Assert.DoesNotContain("Parte1150C", b.Html)
            ' A box of the list, ticked: its field and value.
            Dim box = Function(name As String) Regex.Match(b.Html, "name=""([^""]+)""[^>]* value=""([^""]+)"" />\s*<label[^>]*>" & name & "<").Groups.Cast(Of Group)().Skip(1).Select(Function(g) g.Value).ToArray()
            Dim list As String = FieldName(b.Html, "ddlSendToType"), send As String = FieldName(b.Html, "btnSend")
            ' Nobody chosen for the chosen recipients: refused.
            b.Post(send, list, "1")
            Assert.Contains("Selectati cel putin o parte / participant.", b.Html)
            b.Post(send, {list, "1"}.Concat(box("Parte1150A")).Concat(box("Avocat1150")).ToArray())
            Assert.Contains("Trimiterea s-a efectuat cu succes.", b.Html)
            Dim queued As String = "SELECT adrese_email FROM MailSendingDetail m INNER JOIN MailSending s ON s.id_mailsending = m.id_mailsending WHERE s.id_dosar = " & d
            Assert.Equal({"a1150@exemplu.ro", "c1150@exemplu.ro"}, Db.Table(queued & " ORDER BY adrese_email").Rows.Cast(Of System.Data.DataRow)().Select(Function(r) r(0).ToString()))
            Assert.Equal("Administrator", Db.Scalar("SELECT p.nume FROM MailSending s INNER JOIN Personal p ON p.id_personal = s.id_utilizator WHERE s.id_dosar = " & d).ToString())
            ' Everyone with an address, and a document with no file.
            b.Post(send, list, "0", box("Parte1150A")(0), Nothing, box("Avocat1150")(0), Nothing)
            Assert.Equal(5, Db.Table(queued).Rows.Count)
            b.Get("SendMail.aspx?id_dosar=" & d & "&id_document=" & noFile)
            b.Post(send, FieldName(b.Html, "ddlSendToType"), "0")
            Assert.Contains("Nu exista un fisier in sistem pentru document.", b.Html)
        Finally
            Db.Exec("DELETE FROM MailSendingDetail WHERE id_mailsending IN (SELECT id_mailsending FROM MailSending WHERE id_dosar = " & d & ") DELETE FROM MailSending WHERE id_dosar = " & d &
                    " DELETE FROM Participant WHERE id_dosar = " & d & " DELETE FROM Parte WHERE id_dosar = " & d)
            DropDossiers(1150, 1150)
        End Try
    End Sub

    <Fact>
    Public Sub DocumentOpensFromItsFileOrItsTypesTemplate()
        ' A drafted document comes back as stored; one not drafted yet starts from its type's
        ' template. The clerk drafts the first: another user may preview it, not edit it.
        Dim d As String = NewHearing(1160, 0)(0).ToString()
        Db.Exec("INSERT INTO Document (id_dosar, id_tipdocument, numar_full, DocumentContent, id_personal_redactare) SELECT " & d & ", 1, 'E-1160', 0x0102030405, id_personal FROM Personal WHERE utilizator = 'grefier' " &
                "INSERT INTO Document (id_dosar, id_tipdocument, numar_full) VALUES (" & d & ", 2, 'E-1161')")
        Dim drafted As String = Db.Scalar("SELECT id_document FROM Document WHERE numar_full = 'E-1160'").ToString()
        Dim blank As String = Db.Scalar("SELECT id_document FROM Document WHERE numar_full = 'E-1161'").ToString()
        Try
            Dim b As Browser = LogIn("grefier")
            Dim url As String = "DocumentEditView.aspx?id_dosar=" & d & "&id_user=" & Db.Scalar("SELECT id_personal FROM Personal WHERE utilizator = 'grefier'").ToString() & "&id_document="
            b.Get(url & drafted)
            Assert.Equal(New Byte() {1, 2, 3, 4, 5}, b.Bytes)
            Assert.Equal("application/msword", b.Headers("Content-Type"))
            b.Get(url & blank)
            Assert.StartsWith("{\rtf1", b.Html)
            b = LogIn("admin")
            b.Get(url & drafted)
            Assert.Contains("Nu aveţi permisiuni de acces în interfaţa curentă", b.Html)
            b.Get(url & drafted & "&preview=1")
            Assert.Equal(New Byte() {1, 2, 3, 4, 5}, b.Bytes)
        Finally
            DropDossiers(1160, 1160)
        End Try
    End Sub

    <Fact>
    Public Sub HearingListPrintsTheDossiersInOrderAndExportsThemToWord()
        ' Two dossiers on a hearing of panel C1: the first with its parties (in their order in the
        ' dossier, grouped by role, or in the order written), a secondary object, an earlier term and a document; the second, later
        ' on the list, has a party under arrest.
        Dim a As Long() = NewHearing(1171, 0)
        Dim s As String = a(1).ToString()
        Dim b2 As String = NewHearing(1172, 0)(0).ToString()
        Db.Exec("UPDATE Sedinta SET ora = '10:30' WHERE id_sedinta = " & s & " UPDATE Sedinta_Dosar SET ordine = 1 WHERE id_dosar = " & a(0) &
                " UPDATE Sedinta_Dosar SET id_sedinta = " & s & ", ordine = 2 WHERE id_dosar = " & b2 &
                " INSERT INTO Parte (id_dosar, nume, id_tipcalitateparte, ordine_in_dosar) VALUES (" & a(0) & ", N'Ion1171', 1, 3), (" & a(0) & ", N'Ana1171', 2, 2), (" & a(0) & ", N'Vasile1171', 2, 1)" &
                " INSERT INTO Parte (id_dosar, nume, id_tipcalitateparte, JudecatInStareDeArestInAceastaCauza) VALUES (" & b2 & ", N'Arestat1172', 5, 1)" &
                " INSERT INTO Dosar_Obiect (id_dosar, id_tipobiectdosar, principal) VALUES (" & a(0) & ", 2, 0)" &
                " INSERT INTO Sedinta (data, id_complet, id_departament, ora) VALUES (DATEADD(d, -30, CONVERT(datetime, CONVERT(varchar(10), GETDATE(), 120), 120)), 1, 1, '07:11')" &
                " INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar) SELECT MAX(id_sedinta), " & a(0) & " FROM Sedinta WHERE ora = '07:11'" &
                " INSERT INTO Document (id_dosar, id_tipdocument, numar_full, data) VALUES (" & a(0) & ", 3, 'C-1171', '20260101')")
        Try
            Dim b As Browser = LogIn("admin")
            Dim url As String = "sedinta_lista_print2.aspx?id_sedinta=" & s & "&id_complet=1&date=" & Date.Today.ToString("dd/MM/yyyy")
            b.Get(url)
            Assert.Contains("LISTA CAUZELOR AFLATE PE ROL LA DATA DE " & Date.Today.ToString("dd/MM/yyyy") & "<br /> C1 ORA 10:30", b.Html)
            Assert.Matches("1\.</span></td>\s*<td>1171/2/\d+<br />Fond</td>\s*<td>pretenţii<br />furt</td>\s*<td>Pârât: Vasile1171\|Ana1171<br />Reclamant: Ion1171<br /></td>\s*<td>" &
                           Regex.Escape(Date.Today.AddDays(-30).ToString("dd.MM.yyyy")) & "<br /></td>\s*<td><table id=""table4NestedDocuments"" style=""WIDTH:100%;""><tr><td>Cerere de chemare în judecată</td><td>C-1171</td>", b.Html)
            Assert.Matches("2\.</span></td>\s*<td>1172/2/", b.Html)
            ' The Word export holds the list.
            Dim doc As String = Regex.Match(b.Html, "hypDownloadDocument"" href=""([^""]+)""").Groups(1).Value.Replace("\", "/")
            Dim word As New Browser()
            Assert.Contains("1171/2/", word.Get(doc.TrimStart("/"c)))
            Assert.Contains("LISTA CAUZELOR AFLATE PE ROL", word.Html)
            ' The parties in the order they were written in.
            b.PostBack(FieldName(b.Html, "RadioButton2"), "", FieldName(b.Html, "ordonare"), "RadioButton2")
            Assert.Contains("<td>Reclamant: Ion1171<br />Pârât: Ana1171|Vasile1171<br /></td>", b.Html)
            ' The arrested first; only the dossiers chosen.
            b.Get(url & "&chk_Arestati=on")
            Assert.Matches("1\.</span></td>\s*<td>1172/2/", b.Html)
            b.Get(url & "&dosare=" & b2)
            Assert.DoesNotContain("1171/2/", b.Html)
        Finally
            Db.Exec("DELETE FROM Dosar_Obiect WHERE id_dosar = " & a(0) & " DELETE FROM Parte WHERE id_dosar IN (" & a(0) & ", " & b2 & ")")
            DropDossiers(1171, 1172)
        End Try
    End Sub

    <Fact>
    Public Sub HearingResultSolutionMinutesAndDocumentsAreRecordedAndTheDocumentSentOn()
        ' A civil dossier heard two days ago; a register numbers the civil first-instance decisions
        ' of the department.
        Dim ids As Long() = NewHearing(1180, 2)
        Dim d As String = ids(0).ToString(), s As String = ids(1).ToString()
        Db.Exec("INSERT INTO L_Redactors (name, departmentid) VALUES (N'Registru1180', 1) " &
                "INSERT INTO RedactorXSolutionDocument (redactorid, tipdocumentid) SELECT id, 1 FROM L_Redactors WHERE name = N'Registru1180' " &
                "INSERT INTO RedactorsJuridicalMatters (reactorid, id_tipcategoriecaz) SELECT id, 2 FROM L_Redactors WHERE name = N'Registru1180' " &
                "INSERT INTO RedactorXStadiuProcesual (redactorid, tipstadiuprocesualid) SELECT id, 1 FROM L_Redactors WHERE name = N'Registru1180'")
        Dim clerk As String = Db.Scalar("SELECT id_personal FROM Personal WHERE utilizator = 'grefier'").ToString()
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_sedinta_rezultat.aspx?id_dosar=" & d & "&id_sedinta=" & s)
            ' No decision yet: no documents.
            Assert.Matches("name=""[^""]*btn_adauga""[^>]*disabled", b.Html)
            Dim f = Function(id As String) FieldName(b.Html, id)
            Dim dateFields = Function(box As String, day As String) {f(box & "\$date_z"), day, f(box & "\$date_l"), "3", f(box & "\$date_a"), "2026"}
            b.Post(f("btn_modifica"), "id_tipdecizie", "0")
            Assert.Contains("Nu aţi specificat tipul deciziei.", b.Html)
            b.Post(f("btn_modifica"), {"id_tipdecizie", "2", f("tbxInformatii"), "Admite acţiunea", f("tbxMinutes"), "Minuta 1180"}.Concat(dateFields("WcDateInput1", "5")).ToArray())
            Assert.Contains("Rezultatul şedinţei de judecată a fost stabilit cu succes.", b.Html)
            Dim result As String = "SELECT CAST(id_tipdecizie AS varchar) + '|' + CONVERT(varchar(10), data_pronuntare, 103) + '|' + solutie_sumar + '|' + minutes FROM Sedinta_Dosar WHERE id_sedinta = " & s
            Assert.Equal("2|05/03/2026|Admite acţiunea|Minuta 1180", Db.Scalar(result))
            ' The minutes alone: the pronouncement date stays.
            b.Post(f("btn_modifica_minutes"), f("tbxMinutes"), "Minuta nouă")
            Assert.Contains("Minuta a fost completată cu succes.", b.Html)
            Assert.Equal("2|05/03/2026|Admite acţiunea|Minuta nouă", Db.Scalar(result))
            ' A decision drafted by the clerk, numbered by the register.
            b.Post(f("btn_adauga"), f("WcComboTipdocument\$DropDownList1"), "0")
            Assert.Contains("Nu aţi specificat tipul documentului.", b.Html)
            b.Post(f("btn_adauga"), {f("WcComboTipdocument\$DropDownList1"), "1", f("WcComboDactilograf\$DropDownList1"), clerk}.Concat(dateFields("WcDateInput3", "6")).ToArray())
            Assert.Contains("Documentul a fost adăugat cu succes.", b.Html)
            Dim doc As String = Db.Scalar("SELECT id_document FROM Sedinta_Dosar_Document WHERE id_sedinta = " & s).ToString()
            Assert.Equal("1/2026|06/03/2026|" & clerk, Db.Scalar("SELECT numar + '|' + CONVERT(varchar(10), data, 103) + '|' + CAST(id_personal_redactare AS varchar) FROM Document WHERE id_document = " & doc))
            Assert.Contains(">Hotărâre</a></td><td>1/2026</td><td>6/3/2026</td><td>Ionescu Maria</td>", b.Html.Replace(vbCrLf, "").Replace(vbLf, ""))
            ' Loaded from the list, the decision gets its drafting date.
            b.Get(WebUtility.HtmlDecode(Regex.Match(b.Html, "href=""(dosar_sedinta_rezultat\.aspx\?[^""]*id_document=" & doc & "[^""]*)""").Groups(1).Value))
            b.Post(f("btn_adauga"), dateFields("WcDateInput2", "9"))
            Assert.Contains("Documentul a fost modificat cu succes.", b.Html)
            Assert.Equal("09/03/2026", Db.Scalar("SELECT CONVERT(varchar(10), data_redactare, 103) FROM Document WHERE id_document = " & doc))
            ' Once Word has saved its file, it is sent to the prosecutor's office: a package in the
            ' transfer log.
            StoreFromWord(b, doc, New Byte() {1, 2})
            b.Get("dosar_sedinta_rezultat.aspx?id_dosar=" & d & "&id_sedinta=" & s)
            Dim before As Integer = CInt(Db.Scalar("SELECT COUNT(*) FROM WebTransactionLog WHERE DataIdentity = 'Court->Prosecutor:DocumentFromCourts'"))
            b.Post(f("btnSend"), f("ddlParchet"), Regex.Match(b.Html, "ddlParchet""[^>]*>\s*<option value=""(\d+)"">Parchetul").Groups(1).Value)
            Assert.Contains("Documentul a fost expediat.", b.Html)
            Assert.Equal(before + 1, CInt(Db.Scalar("SELECT COUNT(*) FROM WebTransactionLog WHERE DataIdentity = 'Court->Prosecutor:DocumentFromCourts'")))
            ' Only its typist may delete it; a conclusion typed by nobody, with no register for its
            ' type, may be deleted by anyone with the right.
            Assert.DoesNotContain("btnDelete", b.Html)
            b.Post(f("btn_adauga"), {f("WcComboTipdocument\$DropDownList1"), "2", f("WcComboDactilograf\$DropDownList1"), "0"}.Concat(dateFields("WcDateInput3", "7")).ToArray())
            Assert.Contains("Documentul a fost adăugat cu succes. ( Nu există redactor desemnat pentru acest document!)", b.Html)
            b.Post(f("btnDelete"))
            Assert.Contains("Ştergere efectuată.", b.Html)
            Assert.Equal(doc, Db.Scalar("SELECT id_document FROM Document WHERE id_dosar = " & d).ToString())
        Finally
            Db.Exec("DELETE FROM Sedinta_Dosar_Document WHERE id_sedinta = " & s & " DELETE FROM RedactorXSolutionDocument WHERE redactorid IN (SELECT id FROM L_Redactors WHERE name = N'Registru1180') " &
                    "DELETE FROM RedactorsJuridicalMatters WHERE reactorid IN (SELECT id FROM L_Redactors WHERE name = N'Registru1180') " &
                    "DELETE FROM RedactorXStadiuProcesual WHERE redactorid IN (SELECT id FROM L_Redactors WHERE name = N'Registru1180') DELETE FROM L_Redactors WHERE name = N'Registru1180'")
            DropDossiers(1180, 1180)
        End Try
    End Sub
End Class
