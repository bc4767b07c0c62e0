Imports System.Text.RegularExpressions
Imports System.Net
Imports Xunit

' The pages of a dossier's parties, panels, components, documents, attachments and movements,
' run as a user does them over HTTP. Each test makes its own dossier (numbers 9100 to
' 9199 of this group) through the database and removes what it made.
Public Class PartiDocumenteTests

    ' A dossier numbered numar/court/year of the department, civil (matter 2) or penal (1); its id.
    Private Shared Function NewDossier(ByVal numar As Integer, Optional ByVal departament As Integer = 1, Optional ByVal materie As Integer = 2) As Long
        Return CLng(Db.Scalar(
            "INSERT INTO Dosar (numar, numar_national, data, data_initiala, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, obiect, creator) " &
            "SELECT " & numar & ", '" & numar & "/' + CAST(id AS varchar) + '/' + CAST(YEAR(GETDATE()) AS varchar), GETDATE(), GETDATE(), " & departament & ", " & materie & ", 1, " & (3 - materie) & ", N'obiect " & numar & "', 1 " &
            "FROM Institutie WHERE curenta = 1 SELECT SCOPE_IDENTITY()"))
    End Function

    Private Shared Function NationalNumber(ByVal id As Long) As String
        Return CStr(Db.Scalar("SELECT numar_national FROM Dosar WHERE id_dosar = " & id))
    End Function

    ' Everything the tests of this group made, by dossier number.
    Private Shared Sub Clean(ByVal numar As Integer)
        Dim d As String = "(SELECT id_dosar FROM Dosar WHERE numar = " & numar & ")"
        Db.Exec("DELETE FROM Adresa_Detalii WHERE id_adresa IN (SELECT id_adresa FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & d & "))" &
                " DELETE FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & d & ")" &
                " DELETE FROM Parte_Cetatenie WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & d & ")" &
                " DELETE FROM Parte_Detalii WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & d & ")" &
                " DELETE FROM Parte WHERE id_dosar IN " & d &
                " DELETE FROM Department_Movement WHERE id_dosar IN " & d &
                " DELETE FROM Dosar_Circuit_Extern WHERE id_dosar IN " & d &
                " DELETE FROM DocumentReopeningHistory WHERE id_document IN (SELECT id_document FROM Document WHERE id_dosar IN " & d & ")" &
                " DELETE FROM Sedinta_Dosar_Document WHERE id_dosar IN " & d &
                " DELETE FROM Sedinta WHERE id_sedinta IN (SELECT id_sedinta FROM Sedinta_Dosar WHERE id_dosar IN " & d & ")" &
                " DELETE FROM Sedinta_Dosar WHERE id_dosar IN " & d &
                " DELETE FROM Attachment WHERE DocumentId IN (SELECT id_document FROM Document WHERE id_dosar IN " & d & ")" &
                " DELETE FROM MailSendingDetail WHERE id_mailsending IN (SELECT id_mailsending FROM MailSending WHERE id_dosar IN " & d & ")" &
                " DELETE FROM MailSending WHERE id_dosar IN " & d &
                " DELETE FROM Document_Flux_Extern WHERE id_document IN (SELECT id_document FROM Document WHERE id_dosar IN " & d & ")" &
                " DELETE FROM Document WHERE id_dosar IN " & d & " DELETE FROM Dosar WHERE numar = " & numar)
    End Sub

    <Fact>
    Public Sub MovementsAreListedAndFiltered()
        ' The movements log (dosar_movements.aspx) shows the moves touching the user's departments,
        ' filtered by national number and period.
        Dim d As Long = NewDossier(9101)
        Dim nr As String = NationalNumber(d)
        Try
            Db.Exec("INSERT INTO Department_Movement (id_dosar, numar_national, id_departament_sursa, id_departament_destinatie, id_institutie, data, id_personal) " &
                    "SELECT " & d & ", '" & nr & "', 2, 1, id, '2024-03-05', 1 FROM Institutie WHERE curenta = 1 " &
                    "INSERT INTO Department_Movement (id_dosar, numar_national, id_departament_sursa, id_departament_destinatie, id_institutie, data, id_personal) " &
                    "SELECT " & d & ", '" & nr & "', 2, 2, id, '2024-03-06', 1 FROM Institutie WHERE curenta = 1")
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_movements.aspx")
            Dim dates As String = "ctl00$ContentPlaceHolder1$WcDate"
            b.Post("ctl00$ContentPlaceHolder1$btnFiltreaza", "ctl00$ContentPlaceHolder1$txtNumarNational", nr)
            Assert.Contains("<td>05/03/2024</td><td>Tribunalul Exemplu</td><td>Secţia penală</td><td>Tribunalul Exemplu</td><td>Secţia I civilă</td>", b.Html)
            Assert.Contains("<td>06/03/2024</td>", b.Html)
            b.Post("ctl00$ContentPlaceHolder1$btnFiltreaza", dates & "From$date_z", "06", dates & "From$date_l", "03", dates & "From$date_a", "2024")
            Assert.Contains("<td>06/03/2024</td>", b.Html)
            Assert.DoesNotContain("<td>05/03/2024</td>", b.Html)
            b.Post("ctl00$ContentPlaceHolder1$btnFiltreaza", dates & "To$date_z", "01", dates & "To$date_l", "03", dates & "To$date_a", "2024")
            Assert.Contains("Data de început trebuie să fie înaintea datei de sfârşit", WebUtility.HtmlDecode(b.Html))
            ' The clerk works in the civil department only: the move within the penal one is not his.
            b = LogIn("grefier")
            b.Get("dosar_movements.aspx")
            b.Post("ctl00$ContentPlaceHolder1$btnFiltreaza", "ctl00$ContentPlaceHolder1$txtNumarNational", nr)
            Assert.Contains("<td>05/03/2024</td>", b.Html)
            Assert.DoesNotContain("<td>06/03/2024</td>", b.Html)
            ' A period the wrong way round is refused and still lists none of the other departments.
            b.Post("ctl00$ContentPlaceHolder1$btnFiltreaza", dates & "From$date_z", "06", dates & "From$date_l", "03", dates & "From$date_a", "2024",
                   dates & "To$date_z", "01", dates & "To$date_l", "03", dates & "To$date_a", "2024")
            Assert.Contains("Data de început trebuie să fie înaintea datei de sfârşit", WebUtility.HtmlDecode(b.Html))
            Assert.DoesNotContain("<td>06/03/2024</td>", b.Html)
        Finally
            Clean(9101)
        End Try
    End Sub

    ' A document of the dossier, of type 3 (an incoming claim) unless told; its id.
    Private Shared Function NewDocument(ByVal dosar As Long, Optional ByVal tip As Integer = 3) As Long
        Return CLng(Db.Scalar("INSERT INTO Document (id_dosar, id_departament, id_tipdocument, numar, data) VALUES (" & dosar & ", 1, " & tip & ", '1', GETDATE()) SELECT SCOPE_IDENTITY()"))
    End Function

    <Fact>
    Public Sub AttachmentIsUploadedDownloadedAndDeleted()
        ' attachments.aspx (032): only the file types of the AllowFileType setting are taken; the file
        ' comes back whole from its link, and the delete button removes it.
        Dim d As Long = NewDossier(9102)
        Dim doc As Long = NewDocument(d)
        Try
            Dim b As Browser = LogIn("admin")
            ' Opened from a bookmark, with no page before it.
            b.Url = Nothing
            b.Get("attachments.aspx?did=" & doc & "&id_dosar=" & d)
            Dim p As String = "ctl00$ContentPlaceHolder1$"
            Assert.Contains("name=""" & p & "btnUpload""", b.Html)
            b.Upload(p & "btnUpload", p & "uxFileUpload", "nota.exe", {1, 2, 3}, p & "txtDescription", "program")
            Assert.Contains("Tipuri de fişiere permise: pdf, doc, docx, rtf, txt, jpg, tif", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Attachment WHERE DocumentId = " & doc)))
            b.Upload(p & "btnUpload", p & "uxFileUpload", "nota.txt", System.Text.Encoding.UTF8.GetBytes("nota de şedinţă"), p & "txtDescription", "nota grefierului")
            Dim link As String = WebUtility.HtmlDecode(Regex.Match(b.Html, "href=""(attachments\.aspx\?did=\d+&amp;aid=\d+)"">nota\.txt</a>").Groups(1).Value)
            Assert.Contains("<td>nota grefierului</td>", b.Html)
            ' A second file is listed beside the first; a delete leaves the other listed.
            b.Upload(p & "btnUpload", p & "uxFileUpload", "dovada.pdf", {4, 5}, p & "txtDescription", "dovada")
            Assert.Contains(">dovada.pdf</a>", b.Html)
            Assert.Contains(">nota.txt</a>", b.Html)
            Dim page As String = b.Url
            b.Get(link)
            Assert.Equal("nota de şedinţă", System.Text.Encoding.UTF8.GetString(b.Bytes))
            b.Get(page)
            b.Post(p & "CourtsGridView1$ctl02$btnDelete")
            Assert.Equal(200, b.Status)
            Assert.DoesNotContain("nota.txt", b.Html)
            Assert.Contains(">dovada.pdf</a>", b.Html)
            b.Post(p & "CourtsGridView1$ctl02$btnDelete")
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Attachment WHERE DocumentId = " & doc)))
            ' Opened without a document, the page sends the user back where he came from.
            b = LogIn("admin")
            b.Get("dosar_info_generale.aspx?id_dosar=" & d)
            b.Get("attachments.aspx?did=x")
            Assert.Contains("dosar_info_generale.aspx?id_dosar=" & d, b.Url)
        Finally
            Clean(9102)
        End Try
    End Sub

    <Fact>
    Public Sub MailHistoryShowsTheBatchesAndTheirRecipients()
        ' dosar_istoric_mail.aspx (124): a document's e-mail batches, filtered by day; a chosen
        ' batch shows its recipients and is bolded.
        Dim d As Long = NewDossier(9103)
        Dim doc As Long = NewDocument(d, 1)
        Try
            Db.Exec("INSERT INTO MailSending (id_dosar, id_document, id_utilizator, data_creare) VALUES (" & d & ", " & doc & ", 1, '2024-03-05 10:00') " &
                    "INSERT INTO MailSending (id_dosar, id_document, id_utilizator, data_creare) VALUES (" & d & ", " & doc & ", 2, '2024-03-07 11:00') " &
                    "INSERT INTO MailSendingDetail (id_mailsending, adrese_email, data_trimitere, status) SELECT id_mailsending, CASE id_utilizator WHEN 1 THEN 'parte@exemplu.ro' ELSE 'avocat@exemplu.ro' END, data_creare, N'trimis' FROM MailSending WHERE id_document = " & doc)
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_istoric_mail.aspx?id_dosar=" & d & "&id_document=" & doc)
            Assert.Contains("<td>Ionescu Maria</td><td>07.03.2024 11:00</td>", b.Html)
            Assert.Contains("<td>Administrator Sistem</td><td>05.03.2024 10:00</td>", b.Html)
            b.Post("ctl00$ContentPlaceHolder1$btnSearch", "dt_z", "05", "dt_l", "03", "dt_a", "2024")
            Assert.DoesNotContain("Ionescu Maria", b.Html)
            b.PostBack("ctl00$ContentPlaceHolder1$grdMail$ctl02$lnkSelect", "")
            Assert.Contains("<td><b>Administrator Sistem</b></td>", b.Html)
            Assert.Contains("<td>parte@exemplu.ro</td><td>05.03.2024 10:00</td><td>trimis</td>", b.Html)
            Assert.DoesNotContain("avocat@exemplu.ro", b.Html)
        Finally
            Clean(9103)
        End Try
    End Sub

    Private Const P As String = "ctl00$ContentPlaceHolder1$"

    <Fact>
    Public Sub DocumentIsAddedModifiedAndDeleted()
        ' dosar_documente.aspx (074), reached from the dossier's menu: an incoming document with its
        ' issuer is added, listed, loaded by its link, given a description, then deleted.
        Dim d As Long = NewDossier(9104)
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_documente.aspx?id_dosar=" & d)
            Assert.Contains("class=""FMenuSel"" href=""dosar_documente.aspx?id_dosar=" & d & """>Documente în dosar</a>", b.Html)
            b.Post(P & "btnAddDocument", P & "lbTipDocumente", "4", P & "txtNumar", "17", P & "ddlInstitution", "4")
            Assert.Contains("Documentul a fost adăugat.", b.Html)
            Dim doc As Long = CLng(Db.Scalar("SELECT id_document FROM Document WHERE id_dosar = " & d))
            Assert.Equal("17", CStr(Db.Scalar("SELECT numar_full FROM Document WHERE id_document = " & doc)))
            Assert.Contains(">Judecătoria Exemplu</a>", b.Html)
            b.Get(WebUtility.HtmlDecode(Regex.Match(b.Html, "href='(dosar_documente\.aspx\?id_dosar=\d+&amp;id_document=\d+)'>Întâmpinare</a>").Groups(1).Value))
            Assert.Contains("value=""17""", b.Html)
            Assert.Contains("<a href=""attachments.aspx?did=" & doc & "&amp;id_dosar=" & d & """>Ataşamente</a>", b.Html)
            b.Post(P & "btnEditDocument", P & "txtDescriere", "depusă la termen")
            Assert.Contains("Documentul a fost modificat.", b.Html)
            Assert.Equal("depusă la termen", CStr(Db.Scalar("SELECT descriere FROM Document WHERE id_document = " & doc)))
            b.Get("dosar_documente.aspx?id_dosar=" & d & "&id_document=" & doc)
            b.Post(P & "btnDeleteDocument")
            Assert.Contains("Documentul a fost şters.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Document WHERE id_dosar = " & d)))
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Document_Flux_Extern WHERE id_document = " & doc)))
        Finally
            Clean(9104)
        End Try
    End Sub

    <Fact>
    Public Sub OutgoingDocumentLinksItsMail()
        ' An outgoing document of a type the seed lists for the dossier's object links the mail
        ' page (082).
        Dim d As Long = NewDossier(9117)
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_documente.aspx?id_dosar=" & d)
            b.PostBack(P & "rblDocument$1", "", P & "rblDocument", "1")
            b.Post(P & "btnAddDocument", P & "lbTipDocumente", "5", P & "txtNumar", "18")
            Dim doc As Long = CLng(Db.Scalar("SELECT id_document FROM Document WHERE id_dosar = " & d))
            b.Get("dosar_documente.aspx?id_dosar=" & d & "&id_document=" & doc)
            Dim mail As String = "SendMail.aspx?id_dosar=" & d & "&id_document=" & doc
            Assert.Contains("<a href=""" & mail.Replace("&", "&amp;") & """>Trimite e-mail</a>", b.Html)
            Assert.Contains("btnSend", b.Get(mail))
        Finally
            Clean(9117)
        End Try
    End Sub

    <Fact>
    Public Sub DocumentRulesOfWarrantsAndSolutions()
        ' A warrant is added only to a penal dossier, where its register numbers it; a solution that
        ' closes the dossier is added only from the hearings.
        Dim civil As Long = NewDossier(9105)
        Dim penal As Long = NewDossier(9106, materie:=1)
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_documente.aspx?id_dosar=" & civil)
            b.PostBack(P & "rblDocument$1", "", P & "rblDocument", "1")
            Assert.Matches("value=""6""[^>]*>\s*Mandat de executare a pedepsei</option>", b.Html)
            b.Post(P & "btnAddDocument", P & "lbTipDocumente", "6")
            Assert.Contains("Documentele de tip mandat se adaugă doar în materia penală.", b.Html)
            b.Post(P & "btnAddDocument", P & "lbTipDocumente", "1")
            Assert.Contains("Va rugam sa il adaugati din pagina de sedinte pe dosar.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Document WHERE id_dosar = " & civil)))
            ' Without a register of the department for penal warrants of the stage, the warrant has no number.
            b.Get("dosar_documente.aspx?id_dosar=" & penal)
            b.PostBack(P & "rblDocument$1", "", P & "rblDocument", "1")
            b.Post(P & "btnAddDocument", P & "lbTipDocumente", "6", P & "txtNumar", "5")
            Assert.Contains("Documentul de tip mandat a fost adăugat, dar nu are mandat asociat.", b.Html)
            Dim r As Integer = CInt(Db.Scalar("INSERT INTO L_Redactors (name, departmentid) VALUES (N'Registrul mandatelor 9106', 1) SELECT SCOPE_IDENTITY()"))
            Db.Exec("INSERT INTO RedactorXSolutionDocument VALUES (" & r & ", 6) INSERT INTO RedactorsJuridicalMatters VALUES (" & r & ", 1) INSERT INTO RedactorXStadiuProcesual VALUES (" & r & ", 1)")
            b.Get("dosar_documente.aspx?id_dosar=" & penal)
            b.PostBack(P & "rblDocument$1", "", P & "rblDocument", "1")
            b.Post(P & "btnAddDocument", P & "lbTipDocumente", "6", P & "txtNumar", "5")
            b.PostBack(P & "rblDocument$1", "", P & "rblDocument", "1")
            b.Post(P & "btnAddDocument", P & "lbTipDocumente", "6")
            Dim numbers As DataTable = Db.Table("SELECT numar_full FROM Document WHERE RedactorID = " & r & " ORDER BY id_document")
            Assert.Equal({"1/" & Date.Today.Year, "2/" & Date.Today.Year}, numbers.Rows.Cast(Of DataRow)().Select(Function(x) CStr(x(0))).ToArray())
            Assert.Equal("5", CStr(Db.Scalar("SELECT numar_full FROM Document WHERE id_dosar = " & penal & " AND RedactorID IS NULL")))
        Finally
            Db.Exec("DELETE FROM RedactorXSolutionDocument WHERE redactorid IN (SELECT id FROM L_Redactors WHERE name = N'Registrul mandatelor 9106') " &
                    "DELETE FROM RedactorsJuridicalMatters WHERE reactorid IN (SELECT id FROM L_Redactors WHERE name = N'Registrul mandatelor 9106') " &
                    "DELETE FROM RedactorXStadiuProcesual WHERE redactorid IN (SELECT id FROM L_Redactors WHERE name = N'Registrul mandatelor 9106') " &
                    "DELETE FROM L_Redactors WHERE name = N'Registrul mandatelor 9106'")
            Clean(9105)
            Clean(9106)
        End Try
    End Sub

    <Fact>
    Public Sub TypeFiltersOfConclusionsAndExecutions()
        ' The conclusions button (btnIncheiere) narrows the list of types to the conclusions, and
        ' gives back every type when pressed again.
        Dim d As Long = NewDossier(9107)
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_documente.aspx?id_dosar=" & d)
            Assert.Contains(">Cerere de chemare în judecată</option>", WebUtility.HtmlDecode(b.Html))
            b.Post(P & "btnIncheiere")
            Dim html As String = WebUtility.HtmlDecode(b.Html)
            Assert.Contains(">Încheiere de admitere în principiu</option>", html)
            Assert.Contains(">Cerere de reexaminare</option>", html)
            Assert.DoesNotContain(">Cerere de chemare în judecată</option>", html)
            Assert.Contains("name=""" & P & "btnIncheiere"" value=""Toate""", b.Html)
            b.Post(P & "btnIncheiere")
            Assert.Contains(">Cerere de chemare în judecată</option>", WebUtility.HtmlDecode(b.Html))
            ' The executions button adds their types and the list of the dossier's executions.
            Assert.DoesNotContain("Adresă de la penitenciar", WebUtility.HtmlDecode(b.Html))
            b.Post(P & "btnTypeDocument")
            Assert.Contains(">Adresă de la penitenciar</option>", WebUtility.HtmlDecode(b.Html))
            Assert.Contains("name=""" & P & "ddlExecutionObjects""", b.Html)
        Finally
            Clean(9107)
        End Try
    End Sub

    <Fact>
    Public Sub ClosedSolutionIsSentToTheCourtsOfTheCircuitAndReopened()
        ' A solution of a hearing, closed from its document at a secondary seat, is queued for the
        ' court the dossier came from and its closing recorded; reopening it with a reason opens it
        ' again and keeps its seat.
        Dim d As Long = NewDossier(9108)
        Dim doc As Long = NewDocument(d, 1)
        Try
            Db.Exec("DECLARE @s bigint INSERT INTO Sedinta (data, id_complet, id_departament, ora) VALUES ('2024-03-05', 1, 1, '09:00') SET @s = SCOPE_IDENTITY() " &
                    "INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar, data_pronuntare) VALUES (@s, " & d & ", '2024-03-05') " &
                    "INSERT INTO Sedinta_Dosar_Document (id_sedinta, id_dosar, id_document) VALUES (@s, " & d & ", " & doc & ") " &
                    "UPDATE Document SET tip = 1 WHERE id_document = " & doc & " " &
                    "INSERT INTO Dosar_Circuit_Extern (id_dosar, id_institutie_sursa, data_intrare) VALUES (" & d & ", 4, '2024-01-10') " &
                    "UPDATE Institutie SET ECRIS_appserver = '127.0.0.4' WHERE id = 4 " &
                    "INSERT INTO N_SediuSecundar (nume, id_institutie) SELECT N'Sediul secundar', id FROM Institutie WHERE curenta = 1")
            Dim sediu As Integer = CInt(Db.Scalar("SELECT MAX(id_sediusecundar) FROM N_SediuSecundar"))
            Dim before As Integer = CInt(Db.Scalar("SELECT COUNT(*) FROM WebTransactionLog WHERE LogType = 'Output' AND TargetIP = '127.0.0.4'"))
            Dim b As Browser = LogIn("admin")
            ' Its recipient is added, then the document is opened from the recipient's link.
            b.Get("dosar_documente.aspx?id_dosar=" & d & "&id_document=" & doc)
            b.Post(P & "btnAddIesire", P & "ddlInstitution", "4")
            b.Get("dosar_documente.aspx" & WebUtility.HtmlDecode(Regex.Match(b.Html, "href=""(\?id_document_flux_extern=\d+&amp;id_document=" & doc & "&amp;id_dosar=\d+)""").Groups(1).Value))
            b.Post(P & "btnEditDocument", P & "chkInchis", "on", P & "ddlSediu", CStr(sediu))
            Assert.Contains("Documentul a fost modificat.", b.Html)
            Assert.Equal(before + 1, CInt(Db.Scalar("SELECT COUNT(*) FROM WebTransactionLog WHERE LogType = 'Output' AND TargetIP = '127.0.0.4'")))
            Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM DocumentReopeningHistory WHERE id_document = " & doc & " AND is_reopening = 0 AND data_inchidere IS NOT NULL")))
            b.Get("dosar_documente.aspx?id_dosar=" & d & "&id_document=" & doc)
            Assert.DoesNotContain(P & "btnEditDocument", b.Html)
            b.Post(P & "btnReOpen", P & "txtReason", "eroare materială")
            Assert.Contains("Documentul este redeschis.", b.Html)
            Assert.False(CBool(Db.Scalar("SELECT inchis FROM Document WHERE id_document = " & doc)))
            Assert.Equal("eroare materială", CStr(Db.Scalar("SELECT motiv_redeschidere FROM DocumentReopeningHistory WHERE id_document = " & doc & " AND is_reopening = 1")))
            Assert.Equal(sediu, CInt(Db.Scalar("SELECT id_sediu FROM Document WHERE id_document = " & doc)))
        Finally
            Db.Exec("UPDATE Institutie SET ECRIS_appserver = NULL WHERE id = 4 DELETE FROM WebTransactionLog WHERE TargetIP = '127.0.0.4' " &
                    "DELETE FROM N_SediuSecundar WHERE nume = N'Sediul secundar'")
            Clean(9108)
        End Try
    End Sub

    <Fact>
    Public Sub RecipientOfAnOutgoingDocumentIsAddedModifiedAndDeleted()
        ' The outside flow of an outgoing document (its recipients): added to the loaded document,
        ' loaded from the list's link, given another number, and deleted.
        Dim d As Long = NewDossier(9109)
        Dim doc As Long = NewDocument(d, 5)
        Try
            Db.Exec("UPDATE Document SET tip = 1 WHERE id_document = " & doc)
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_documente.aspx?id_dosar=" & d & "&id_document=" & doc)
            b.Post(P & "btnAddIesire", P & "ddlInstitution", "3")
            Assert.Contains("Documentul ieşit a fost adăugat.", b.Html)
            Dim link As Match = Regex.Match(b.Html, "Destinatar: <a href=""([^""]*)"">Parchetul de pe lângă Tribunalul Exemplu</a>")
            Assert.True(link.Success)
            b.Get("dosar_documente.aspx" & WebUtility.HtmlDecode(link.Groups(1).Value))
            b.Post(P & "btnEditIesire", P & "emitent", "rbEmitent2", P & "txtSau", "Poliţia Sector 1", P & "ddlInstitution", "0")
            Assert.Contains("Documentul ieşit a fost modificat.", b.Html)
            Assert.Equal("Poliţia Sector 1", CStr(Db.Scalar("SELECT institutie FROM v_Document_Flux_Extern_Informatii_Complete WHERE id_document = " & doc)))
            b.Get("dosar_documente.aspx" & WebUtility.HtmlDecode(Regex.Match(b.Html, "Destinatar: <a href=""([^""]*)"">").Groups(1).Value))
            b.Post(P & "btnDeleteIesire")
            Assert.Contains("Documentul ieşit a fost şters.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Document_Flux_Extern WHERE id_document = " & doc)))
        Finally
            Clean(9109)
        End Try
    End Sub

    ' A party of the dossier on its side (ordine) with its role, class (009's Classa) and kind of
    ' person (1 natural, 2 company), its statistical details row and a domicile address; its id.
    Private Shared Function NewParty(ByVal dosar As Long, ByVal nume As String, ByVal rol As Integer, ByVal ordine As Integer, Optional ByVal clasa As Integer = 4, Optional ByVal tip As Integer = 1) As Long
        Dim p As Long = CLng(Db.Scalar("INSERT INTO Parte (id_dosar, nume, id_tipcalitateparte, id_tipclass_fond, ordine) VALUES (" & dosar & ", N'" & nume & "', " & rol & ", " & clasa & ", " & ordine & ") SELECT SCOPE_IDENTITY()"))
        Db.Exec("INSERT INTO Parte_Detalii (id_parte, id_tiporganizatieparte) VALUES (" & p & ", " & tip & ")")
        NewAddress(p, "Str. Lungă nr. 1", True, 0)
        Return p
    End Function

    Private Shared Sub NewAddress(ByVal parte As Long, ByVal adresa As String, ByVal domiciliu As Boolean, ByVal tip As Integer)
        Db.Exec("DECLARE @a bigint INSERT INTO Adresa (id_parte, adresa, este_domiciliu) VALUES (" & parte & ", N'" & adresa & "', " & If(domiciliu, 1, 0) & ") SET @a = SCOPE_IDENTITY() " &
                "INSERT INTO Adresa_Detalii (id_adresa, tip_adresa, strada) VALUES (@a, " & tip & ", N'" & adresa & "')")
    End Sub

    <Fact>
    Public Sub PartiesOfASideAreListedWithAddressesAndStatisticsAndSearched()
        ' pop_dosar_parti.aspx (012): the parties of one side of the dossier, each with its address
        ' links (the domicile marked) and, for the roles that keep statistics, the link to its form;
        ' the search keeps the parties whose name holds the text.
        Dim d As Long = NewDossier(9110)
        Try
            Dim pop As Long = NewParty(d, "Popescu Ion", 1, 1)
            NewAddress(pop, "Penitenciarul Jilava", False, 1)
            Dim ion As Long = NewParty(d, "Ionescu Dan", 1, 1)
            NewParty(d, "Vasilescu Ana", 2, 2)
            Db.Exec("UPDATE Parte_Detalii SET IsCompleted = 1 WHERE id_parte = " & ion)
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_documente.aspx?id_dosar=" & d)
            b.Cookie("URLReferer", b.Url)
            b.Get("pop_dosar_parti.aspx?id_dosar=" & d & "&ordine=1")
            Assert.Contains("Popescu Ion", b.Html)
            Assert.Contains("Ionescu Dan", b.Html)
            Assert.DoesNotContain("Vasilescu Ana", b.Html)
            Assert.Matches("href=""dosar_parti\.aspx\?id_dosar=" & d & "&amp;id_parte=" & pop & "&amp;id_adresa=\d+"" target=""_top"" style=""font-weight:bold;"">Adresa poştală&nbsp;</a><img src=""[^""]*images/romb_verde\.gif""", b.Html)
            Assert.Contains(">Penitenciar&nbsp;</a>", b.Html)
            Assert.Contains("href=""dosar_parte_statistica.aspx?id_dosar=" & d & "&amp;id_parte=" & pop & """", b.Html)
            Assert.Matches("id_parte=" & pop & """[^>]*><img[^>]*src=""images/red_doc\.gif""", b.Html)
            Assert.Matches("id_parte=" & ion & """[^>]*><img[^>]*src=""images/green_doc\.gif""", b.Html)
            b.Get("pop_dosar_parti.aspx?id_dosar=" & d & "&ordine=1&action=c&srch=pesc")
            Assert.Contains("Popescu Ion", b.Html)
            Assert.DoesNotContain("Ionescu Dan", b.Html)
        Finally
            Clean(9110)
        End Try
    End Sub

    <Fact>
    Public Sub PartiesOfASideArePagedAndTheListKeepsItsPage()
        ' pop_dosar_parti.aspx (012): ten parties a page; the page chosen is kept for the side's
        ' list when it is opened again.
        Dim d As Long = NewDossier(9115)
        Try
            For i As Integer = 1 To 12
                NewParty(d, "Parte" & i.ToString("00"), 1, 1)
            Next
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_parti.aspx?id_dosar=" & d)
            b.Cookie("URLReferer", b.Url)
            b.Get("pop_dosar_parti.aspx?id_dosar=" & d & "&ordine=1")
            Assert.Equal(10, Regex.Matches(b.Html, "Parte\d\d").Count)
            b.PostBack("CourtsGridView1", "Page$2")
            Assert.Equal(2, Regex.Matches(b.Html, "Parte\d\d").Count)
            b.Get("pop_dosar_parti.aspx?id_dosar=" & d & "&ordine=1")
            Assert.Equal(2, Regex.Matches(b.Html, "Parte\d\d").Count)
        Finally
            Clean(9115)
        End Try
    End Sub

    <Fact>
    Public Sub StatisticalFormOfAnAccusedIsCheckedAndSaved()
        ' dosar_parte_statistica.aspx (009), from the parties' list: an accused of a penal dossier
        ' must give every mandatory answer; asking for an interpreter asks for the language too;
        ' the saved form is completed and not closed, with the chosen citizenship.
        Dim d As Long = NewDossier(9111, materie:=1)
        Try
            Dim parte As Long = NewParty(d, "Popescu Ion", 5, 1, clasa:=1)
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_parte_statistica.aspx?id_dosar=" & d & "&id_parte=" & parte)
            Assert.Contains("Minor la data săvârşirii faptei", b.Html)
            Assert.DoesNotContain(P & "ddlLimba", b.Html)
            b.Post(P & "btnModifica")
            Assert.Contains("Alegeţi sexul.<br />", b.Html)
            Assert.Contains("Alegeţi antecedentele.<br />", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Parte_Detalii WHERE id_parte = " & parte & " AND IsCompleted = 1")))
            b.PostBack(P & "rblInterpret$0", "", P & "rblInterpret", "1")
            Assert.Contains("name=""" & P & "ddlLimba""", b.Html)
            Dim answers() As String = {P & "rblSex", "1", P & "rblMinor", "0", P & "rblAsistentaJuridica", "0", P & "rblJudecatAltaCauza", "0",
                P & "rblJudecatCauzaCurenta", "1", P & "ddlOcupatieMandatory", "2", P & "ddlStudiiMandatory", "2", P & "ddlAntecedente", "1", P & "lbCetatenie", "109",
                P & "wcDataNasterii$date_z", "25", P & "wcDataNasterii$date_l", "12", P & "wcDataNasterii$date_a", "1980"}
            b.Post(P & "btnModifica", answers)
            Assert.Contains("Alegeţi limba.", b.Html)
            b.Post(P & "btnModifica", answers.Concat({P & "ddlLimba", "1"}).ToArray())
            Assert.Contains("Datele statistice ale părţii au fost salvate.", b.Html)
            Dim r As DataRow = Db.Table("SELECT sex, judecat_in_arest, Interpret, Limba, Professions, StudiesId, id_tipantecedente, IsCompleted, Closed FROM Parte_Detalii WHERE id_parte = " & parte).Rows(0)
            Assert.Equal({"True", "True", "True", "1", "2", "2", "1", "True", "False"}, r.ItemArray.Select(Function(x) CStr(x)).ToArray())
            Assert.Equal(109, CInt(Db.Scalar("SELECT id_tipcetatenie FROM Parte_Cetatenie WHERE id_parte = " & parte)))
            Assert.Equal(New Date(1980, 12, 25), CDate(Db.Scalar("SELECT data_nastere FROM Parte_Detalii WHERE id_parte = " & parte)))
            b.Cookie("URLReferer", b.Url)
            b.Get("pop_dosar_parti.aspx?id_dosar=" & d & "&ordine=1")
            Assert.Contains("images/green_doc.gif", b.Html)
        Finally
            Clean(9111)
        End Try
    End Sub

    <Fact>
    Public Sub StatisticalPartiesAreListedAndTheirFormClosesTheStatistics()
        ' StatisticalParte.aspx (010): the dossier's parties that keep statistics (not the
        ' participants); a party's form, saved, closes its statistics; a company answers for its
        ' nationality.
        Dim d As Long = NewDossier(9112)
        Try
            Dim reclamant As Long = NewParty(d, "Georgescu Vlad", 1, 1)
            Dim firma As Long = NewParty(d, "SC Exemplu SRL", 2, 2, clasa:=5, tip:=2)
            NewParty(d, "Martorescu Ion", 8, 1)
            Db.Exec("UPDATE Parte_Detalii SET data_nastere = '1975-11-23' WHERE id_parte = " & reclamant)
            Dim b As Browser = LogIn("admin")
            b.Get("StatisticalParte.aspx?id_dosar=" & d)
            Assert.Contains(">Georgescu Vlad</a>", b.Html)
            Assert.Contains(">SC Exemplu SRL</a>", b.Html)
            Assert.DoesNotContain("Martorescu Ion", b.Html)
            Assert.DoesNotContain(P & "btnModifica", b.Html)
            b.Get("StatisticalParte.aspx?id_dosar=" & d & "&id_parte=" & firma)
            Assert.Contains(">Naţionalitate</span>", b.Html)
            Assert.DoesNotContain(P & "rblSex", b.Html)
            b.Get("StatisticalParte.aspx?id_dosar=" & d & "&id_parte=" & reclamant)
            b.Post(P & "btnModifica", P & "rblSex", "0", P & "rblMinor", "0", P & "rblAsistentaJuridica", "1", P & "rblInterpret", "0", P & "lbCetatenie", "2")
            Assert.Contains("Datele statistice ale părţii au fost salvate.", b.Html)
            Dim r As DataRow = Db.Table("SELECT sex, AssistentaJuridicaDinOficiu, IsCompleted, Closed, data_nastere FROM Parte_Detalii WHERE id_parte = " & reclamant).Rows(0)
            Assert.Equal({"False", "True", "True", "True", CStr(New Date(1975, 11, 23))}, r.ItemArray.Select(Function(x) CStr(x)).ToArray())
            Assert.Equal(2, CInt(Db.Scalar("SELECT id_tipcetatenie FROM Parte_Cetatenie WHERE id_parte = " & reclamant)))
        Finally
            Clean(9112)
        End Try
    End Sub

    <Fact>
    Public Sub DossierIsMovedToAnotherDepartment()
        ' departament_movements.aspx (111): a dossier moves to another department, not to its own
        ' nor while it is being transferred to another court; the move is logged and shown in the
        ' movements log it leads to.
        Dim d As Long = NewDossier(9113)
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("departament_movements.aspx?id_dosar=" & d)
            Dim combo As String = P & "WcComboDepartaments$DropDownList1"
            b.Post(P & "btnAdauga", combo, "1")
            Assert.Contains("Selectaţi secţia destinaţie.", b.Html)
            Db.Exec("UPDATE Dosar SET TransferStatusID = 1 WHERE id_dosar = " & d)
            b.Post(P & "btnAdauga", combo, "2")
            Assert.Contains("Dosarul a fost transferat, mutarea nu este permisă.", b.Html)
            Db.Exec("UPDATE Dosar SET TransferStatusID = 0 WHERE id_dosar = " & d)
            b.Post(P & "btnAdauga", combo, "2", P & "txtNote", "la cererea preşedintelui")
            Assert.EndsWith("/dosar_movements.aspx", b.Url)
            Assert.Equal(2, CInt(Db.Scalar("SELECT id_departament FROM Dosar WHERE id_dosar = " & d)))
            Assert.Equal("la cererea preşedintelui", CStr(Db.Scalar("SELECT note FROM Department_Movement WHERE id_dosar = " & d & " AND id_departament_sursa = 1 AND id_departament_destinatie = 2")))
            b.Post(P & "btnFiltreaza", P & "txtNumarNational", NationalNumber(d))
            Assert.Contains("<td>Secţia I civilă</td><td>Tribunalul Exemplu</td><td>Secţia penală</td>", b.Html)
        Finally
            Clean(9113)
        End Try
    End Sub

    <Fact>
    Public Sub ComponentsAreAddedListedModifiedForwardedAndDeleted()
        ' dosar_componente.aspx (006): a component is added (the dossier's complexity recalculated),
        ' listed by creaza_tabel.aspx, loaded from the list, modified, its decision forwarded to the
        ' solutions page and deleted; one dated after the dossier is added with a warning.
        Dim d As Long = NewDossier(9114)
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_componente.aspx?id_dosar=" & d)
            b.Post("btn_adauga", "actiune", "adauga", "numar", "10/4/2023", "data_z", "05", "data_l", "01", "data_a", "2023", "id_institutie", "4", "id_tipstadiuprocesual", "1", "numar_volume", "2")
            Assert.Contains("Adăugarea dosarului component a fost efectuată.", b.Html)
            Assert.Contains("Recalcularea complexităţii a fost efectuată.", b.Html)
            Dim comp As Long = CLng(Db.Scalar("SELECT id_dosar_inclus FROM Dosar_Inclus WHERE id_dosar = " & d))
            Assert.Contains("SetCookie('URLReferer', parent.window.location);", b.Html)
            b.Cookie("URLReferer", b.Url)
            b.Get("creaza_tabel.aspx?cmd=init&name=dosar_componente")
            Assert.Contains("dosar_componente.aspx?id_dosar=" & d & "&id_comp=" & comp & "');"">10/4/2023</a>", b.Html)
            Assert.Contains("<td>Judecătoria Exemplu</td><td>Fond</td>", b.Html)
            b.Get("dosar_componente.aspx?id_dosar=" & d & "&id_comp=" & comp)
            Assert.Contains("name=""numar"" value=""10/4/2023""", b.Html)
            b.Post("btn_modifica", "actiune", "modifica", "numar", "11/4/2023")
            Assert.Contains("Modificarea dosarului component a fost efectuată.", b.Html)
            Assert.Equal("11/4/2023", CStr(Db.Scalar("SELECT numar FROM Dosar_Inclus WHERE id_dosar_inclus = " & comp)))
            b.Get("dosar_componente.aspx?id_dosar=" & d & "&id_comp=" & comp)
            b.Post("btn_actualizeaza", "actiune", "actualizeaza")
            Assert.Contains("Nu aţi specificat tipul deciziei.", b.Html)
            b.Post("btn_actualizeaza", "actiune", "actualizeaza", "id_tip_decizie", "2", "data_decizie_z", "10", "data_decizie_l", "02", "data_decizie_a", "2023",
                   "data_ordonata_z", "12", "data_ordonata_l", "02", "data_ordonata_a", "2023")
            Assert.Contains("<form action=""dosar_solutii.aspx"" method=""POST"" name=""form1"">", b.Html)
            Assert.Contains("name=""decizie"" value=""Admite""", b.Html)
            Assert.Contains("name=""id_dosar_inclus"" value=""" & comp & """", b.Html)
            b.Get("dosar_componente.aspx?id_dosar=" & d & "&id_comp=" & comp)
            b.Post("btn_sterge", "actiune", "sterge")
            Assert.Contains("Ştergerea dosarului component a fost efectuată.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Dosar_Inclus WHERE id_dosar = " & d)))
            b.Post("btn_adauga", "actiune", "adauga", "numar", "12/4/2030", "data_z", "05", "data_l", "01", "data_a", "2030")
            Assert.Contains("Data dosarului component este ulterioara datei dosarului parinte.", b.Html)
        Finally
            Db.Exec("DELETE FROM Dosar_Inclus WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar = 9114)")
            Clean(9114)
        End Try
    End Sub

    <Fact>
    Public Sub PanelsAreAddedListedModifiedGivenVacationsAndStatusAndDeleted()
        ' complete2.aspx (003): a panel of the department is added with what it takes (checked for
        ' its name and hour, refused under a name the department has), listed (creaza_tabel.aspx),
        ' loaded and modified; its vacation periods are added (checked) and deleted, its availability
        ' refreshed past the vacation and reset; it is deleted once it has no hearings.
        Dim nume As String = "Complet T9115"
        Dim id = Function() CLng(Db.Scalar("SELECT id_complet FROM Complet WHERE nume LIKE N'" & nume & "%'"))
        Dim zi = Function(z As Integer) DateTime.Today.AddDays(z).ToString("dd/MM/yyyy")
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("complete2.aspx")
            Assert.DoesNotContain("<option value=""2"">furt", b.Html)
            b.Post("btn_adauga", "actiune", "adauga", "nume", "", "ora", "")
            Assert.Contains("<span style=""color:red;"">Numele completului</span>", b.Html)
            Assert.Contains("<span style=""color:red;"">Ora</span>", b.Html)
            b.Post("btn_adauga", "actiune", "adauga", "nume", nume, "ora", "09:30", "numar_dosare", "7", "complexitate_cumulata", "40", "urgenta", "1",
                   "minori_arestati", "1" & Browser.Many & "2", "comboOperator", "0", "id_tipstadiuprocesual", "1", "id_tipobiectdosar", "1" & Browser.Many & "5", "id_personal", "1")
            Assert.Contains("Adăugare efectuată.", b.Html)
            Dim c As Long = id()
            Assert.Equal("09:30|7|40|True|1|2|False", CStr(Db.Scalar("SELECT ora + '|' + CAST(numar_dosare AS varchar) + '|' + CAST(complexitate_cumulata AS varchar) + '|' + " &
                "CASE WHEN urgenta = 1 THEN 'True' ELSE 'False' END + minori_arestati + CASE WHEN minori_arestatiOROperator = 1 THEN 'True' ELSE 'False' END FROM Complet WHERE id_complet = " & c)))
            Assert.Equal(2, CInt(Db.Scalar("SELECT COUNT(*) FROM Complet_TipObiectDosar WHERE id_complet = " & c)))
            Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM Complet_PersoaneAlertabile WHERE CompletId = " & c & " AND PersoanaId = 1")))
            b.Post("btn_adauga", "actiune", "adauga", "nume", nume, "ora", "10:00")
            Assert.Contains("Adăugare eşuată.<br/>Există deja un complet cu acest nume în secţie.", b.Html)
            b.Cookie("URLReferer", b.Url)
            b.Get("creaza_tabel.aspx?cmd=init&name=complete")
            Assert.Contains("complete2.aspx?id_complet=" & c & "&amp;refresh=true');"">" & nume & "</a>", b.Html)
            Assert.DoesNotContain("Secţia penală", b.Html)
            b.Get("complete2.aspx?id_complet=" & c & "&refresh=true")
            Assert.Contains("name=""nume"" value=""" & nume & """", b.Html)
            Assert.Matches("<option selected value=""1"">minori\s*<option selected value=""2"">arestaţi", b.Html)
            Assert.Contains("<option selected value=""5"">divorţ", b.Html)
            b.Post("btn_modifica", "actiune", "modifica", "nume", nume & "b", "activ", "0")
            Assert.Contains("Modificare efectuată.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT CAST(activ AS int) FROM Complet WHERE id_complet = " & c)))
            Assert.Equal(2, CInt(Db.Scalar("SELECT COUNT(*) FROM Complet_TipObiectDosar WHERE id_complet = " & c)))

            b.Get("complete2.aspx?id_complet=" & c & "&refresh=true")
            Dim de = DateTime.Today.AddDays(-1)
            Dim la = DateTime.Today.AddDays(2)
            b.Post("btn_adaugaPerioada", "actiune", "adaugaPerioada", "startDate1_z", la.Day.ToString(), "startDate1_l", la.Month.ToString(), "startDate1_a", la.Year.ToString(),
                   "endDate1_z", de.Day.ToString(), "endDate1_l", de.Month.ToString(), "endDate1_a", de.Year.ToString())
            Assert.Contains("Data de final a perioadei exceptate trebuie să fie mai mare decât data de început", b.Html)
            b.Post("btn_adaugaPerioada", "actiune", "adaugaPerioada", "startDate1_z", de.Day.ToString(), "startDate1_l", de.Month.ToString(), "startDate1_a", de.Year.ToString(),
                   "endDate1_z", la.Day.ToString(), "endDate1_l", la.Month.ToString(), "endDate1_a", la.Year.ToString())
            Assert.Contains(">" & zi(-1) & " - " & zi(2), b.Html)
            b.Post("btn_adaugaPerioada", "actiune", "adaugaPerioada", "startDate1_z", la.Day.ToString(), "startDate1_l", la.Month.ToString(), "startDate1_a", la.Year.ToString(),
                   "endDate1_z", la.Day.ToString(), "endDate1_l", la.Month.ToString(), "endDate1_a", la.Year.ToString())
            Assert.Contains("Adaugare perioadă vacanţă eşuată.", b.Html)
            b.Post("btn_refreshStatus", "actiune", "refreshStatus")
            Assert.Contains("Disponibil de la: " & zi(3), b.Html)
            Assert.Equal(DateTime.Today.AddDays(3), CDate(Db.Scalar("SELECT data_disponibil FROM Complet WHERE id_complet = " & c)))
            Assert.Contains("Perioade de pauză: " & zi(-1) & " - " & zi(2), b.Html)
            b.Post("btn_resetDataDisponibila", "actiune", "resetDataDisponibila")
            Assert.Contains("Status actualizat.", b.Html)
            Assert.Equal(DBNull.Value, Db.Scalar("SELECT data_disponibil FROM Complet WHERE id_complet = " & c))
            b.Get("complete2.aspx?id_complet=" & c & "&refresh=true")
            b.Post("btn_stergePerioada", "actiune", "stergePerioada")
            Assert.Contains("Trebuie selectată o perioadă de şters", b.Html)
            b.Post("btn_stergePerioada", "actiune", "stergePerioada", "CompletVacantaId", CStr(Db.Scalar("SELECT id_complet_vacanta FROM Complet_Vacanta WHERE id_complet = " & c)))
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Complet_Vacanta WHERE id_complet = " & c)))

            Db.Exec("INSERT INTO Sedinta (data, id_complet, id_departament, ora) VALUES ('2030-01-10', " & c & ", 1, '09:00')")
            b.Get("complete2.aspx?id_complet=" & c & "&refresh=true")
            b.Post("btn_sterge", "actiune", "sterge")
            Assert.Contains("Ştergere eşuată.", b.Html)
            Db.Exec("DELETE FROM Sedinta WHERE id_complet = " & c)
            b.Get("complete2.aspx?id_complet=" & c & "&refresh=true")
            b.Post("btn_sterge", "actiune", "sterge")
            Assert.Contains("Ştergere efectuată.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Complet WHERE id_complet = " & c)))
        Finally
            Db.Exec("DELETE FROM Sedinta WHERE id_complet IN (SELECT id_complet FROM Complet WHERE nume LIKE N'" & nume & "%')" &
                    " DELETE FROM Complet_Vacanta WHERE id_complet IN (SELECT id_complet FROM Complet WHERE nume LIKE N'" & nume & "%')" &
                    " DELETE FROM Complet_TipStadiuProcesual WHERE id_complet IN (SELECT id_complet FROM Complet WHERE nume LIKE N'" & nume & "%')" &
                    " DELETE FROM Complet_TipObiectDosar WHERE id_complet IN (SELECT id_complet FROM Complet WHERE nume LIKE N'" & nume & "%')" &
                    " DELETE FROM Complet_PersoaneAlertabile WHERE CompletId IN (SELECT id_complet FROM Complet WHERE nume LIKE N'" & nume & "%')" &
                    " DELETE FROM Complet WHERE nume LIKE N'" & nume & "%'")
        End Try
    End Sub

    <Fact>
    Public Sub PanelsAreKeptFromAUserWithoutTheRight()
        ' The clerk has no right on the panels: complete2.aspx says so and adds nothing.
        Dim b As Browser = LogIn("grefier")
        b.Get("complete2.aspx?actiune=adauga&nume=Complet%20T9116&ora=09:00")
        Assert.Contains("Nu aveţi permisiunea de a accesa această interfaţă", b.Html)
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Complet WHERE nume = N'Complet T9116'")))
    End Sub

    <Fact>
    Public Sub BulkImportOffersItsTemplateChecksTheFileAndSaysWhyItCannotReadIt()
        ' bulkparte.aspx (110): the Excel template is downloaded (its two sheets); an import needs an
        ' .xls file, and under Mono, which has no OleDb to read it, says so; the clerk may not import.
        Dim d As Long = NewDossier(9116)
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("bulkparte.aspx?id_dosar=" & d)
            Dim form As String = b.Html
            b.PostBack("btnDownloadFile", "")
            Assert.Equal("attachment; filename=ImportParti.xls", b.Headers("Content-Disposition"))
            Assert.Equal({&HD0, &HCF, &H11, &HE0}, b.Bytes.Take(4).Select(Function(x) CInt(x)).ToArray())
            Dim text As String = System.Text.Encoding.ASCII.GetString(b.Bytes)
            Assert.Contains("parte fizica", text)
            Assert.Contains("parte juridica", text)
            b.Html = form
            b.Post("btnImport")
            Assert.Contains("Selectaţi fişierul.", b.Html)
            b.Upload("btnImport", "fuImport", "parti.txt", System.Text.Encoding.UTF8.GetBytes("Nume"))
            Assert.Contains("Formatul fişierului nu este valid.", b.Html)
            b.Upload("btnImport", "fuImport", "parti.xls", {&HD0, &HCF, &H11, &HE0})
            Assert.Contains("Fişierul Excel nu poate fi citit: serverul nu are OleDb (Microsoft.Jet.OLEDB.4.0).", b.Html)
            Assert.DoesNotContain("btnErrorListHTML", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Parte WHERE id_dosar = " & d)))
            b = LogIn("grefier")
            b.Get("bulkparte.aspx?id_dosar=" & d)
            b.Upload("btnImport", "fuImport", "parti.xls", {&HD0, &HCF, &H11, &HE0})
            Assert.Contains("Nu aveţi permisiunea de a accesa această interfaţă", b.Html)
        Finally
            Clean(9116)
        End Try
    End Sub
End Class
