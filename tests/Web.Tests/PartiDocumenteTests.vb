Imports System.Text.RegularExpressions
Imports System.Net
Imports Xunit

' The pages of a dossier's parties, panels, components, documents, attachments and movements
' (issue 10), run as a user does them over HTTP. Each test makes its own dossier (numbers 9100 to
' 9199 of this group) through the database and removes what it made.
Public Class PartiDocumenteTests

    Private Shared Function LogIn(ByVal user As String) As Browser
        Dim b As New Browser()
        b.Get("index.aspx")
        b.Post("btnLogin", "utilizator", user, "parola", user)
        Return b
    End Function

    ' A dossier numbered numar/court/year of the department, civil (matter 1) or penal (2); its id.
    Private Shared Function NewDossier(ByVal numar As Integer, Optional ByVal departament As Integer = 1, Optional ByVal materie As Integer = 1) As Long
        Return CLng(Db.Scalar(
            "INSERT INTO Dosar (numar, numar_national, data, data_initiala, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, obiect, creator) " &
            "SELECT " & numar & ", '" & numar & "/' + CAST(id AS varchar) + '/' + CAST(YEAR(GETDATE()) AS varchar), GETDATE(), GETDATE(), " & departament & ", " & materie & ", 1, " & materie & ", N'obiect " & numar & "', 1 " &
            "FROM Institutie WHERE curenta = 1 SELECT SCOPE_IDENTITY()"))
    End Function

    Private Shared Function NationalNumber(ByVal id As Long) As String
        Return CStr(Db.Scalar("SELECT numar_national FROM Dosar WHERE id_dosar = " & id))
    End Function

    ' Everything the tests of this group made, by dossier number.
    Private Shared Sub Clean(ByVal numar As Integer)
        Dim d As String = "(SELECT id_dosar FROM Dosar WHERE numar = " & numar & ")"
        Db.Exec("DELETE FROM Department_Movement WHERE id_dosar IN " & d &
                " DELETE FROM Attachment WHERE DocumentId IN (SELECT id_document FROM Document WHERE id_dosar IN " & d & ")" &
                " DELETE FROM MailSendingDetail WHERE id_mailsending IN (SELECT id_mailsending FROM MailSending WHERE id_dosar IN " & d & ")" &
                " DELETE FROM MailSending WHERE id_dosar IN " & d & " DELETE FROM Document WHERE id_dosar IN " & d & " DELETE FROM Dosar WHERE numar = " & numar)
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
            b.Get("attachments.aspx?did=" & doc & "&id_dosar=" & d)
            Dim p As String = "ctl00$ContentPlaceHolder1$"
            b.Upload(p & "btnUpload", p & "uxFileUpload", "nota.exe", {1, 2, 3}, p & "txtDescription", "program")
            Assert.Contains("Tipuri de fişiere permise: pdf, doc, docx, rtf, txt, jpg, tif", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Attachment WHERE DocumentId = " & doc)))
            b.Upload(p & "btnUpload", p & "uxFileUpload", "nota.txt", System.Text.Encoding.UTF8.GetBytes("nota de şedinţă"), p & "txtDescription", "nota grefierului")
            Dim link As String = WebUtility.HtmlDecode(Regex.Match(b.Html, "href=""(attachments\.aspx\?did=\d+&amp;aid=\d+)"">nota\.txt</a>").Groups(1).Value)
            Assert.Contains("<td>nota grefierului</td>", b.Html)
            Dim page As String = b.Url
            b.Get(link)
            Assert.Equal("nota de şedinţă", System.Text.Encoding.UTF8.GetString(b.Bytes))
            b.Get(page)
            b.Post(p & "CourtsGridView1$ctl02$btnDelete")
            Assert.Equal(200, b.Status)
            Assert.DoesNotContain("nota.txt", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Attachment WHERE DocumentId = " & doc)))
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
            Assert.Contains("<td>Ionescu Maria</td><td>07/03/2024 11:00</td>", b.Html)
            Assert.Contains("<td>Administrator Sistem</td><td>05/03/2024 10:00</td>", b.Html)
            b.Post("ctl00$ContentPlaceHolder1$btnSearch", "dt_z", "05", "dt_l", "03", "dt_a", "2024")
            Assert.DoesNotContain("Ionescu Maria", b.Html)
            b.PostBack("ctl00$ContentPlaceHolder1$grdMail$ctl02$lnkSelect", "")
            Assert.Contains("<td><b>Administrator Sistem</b></td>", b.Html)
            Assert.Contains("<td>parte@exemplu.ro</td><td>05/03/2024 10:00</td><td>trimis</td>", b.Html)
            Assert.DoesNotContain("avocat@exemplu.ro", b.Html)
        Finally
            Clean(9103)
        End Try
    End Sub
End Class
