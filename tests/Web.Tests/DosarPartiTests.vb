Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

' A dossier's parties (dosar_parti.aspx) and participants (dosar_participanti.aspx), as a user
' reaches them from the dossier's menu. Every dossier a test makes has the completion of object
' "T9 ..." and is removed after, with its parties and participants.
Public Class DosarPartiTests

    Private Shared Sub Sterge()
        Const parti As String = "(SELECT id_parte FROM Parte WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE obiectdosar LIKE N'T9%'))"
        Const participanti As String = "(SELECT id_participant FROM Participant WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE obiectdosar LIKE N'T9%'))"
        Db.Exec("DELETE FROM Adresa_Detalii WHERE id_adresa IN (SELECT id_adresa FROM Adresa WHERE id_parte IN " & parti & " OR id_participant IN " & participanti & ") " &
                "DELETE FROM Adresa WHERE id_parte IN " & parti & " OR id_participant IN " & participanti & " " &
                "DELETE FROM Participant_Detalii WHERE id_participant IN " & participanti & " DELETE FROM Parte_Cetatenie WHERE id_parte IN " & parti & " " &
                "DELETE FROM Participant WHERE id_participant IN " & participanti)
        DosarTests.Sterge()
    End Sub

    ' A civil dossier registered from the menu's creation page (054); its id.
    Friend Shared Function Inregistreaza(ByVal b As Browser, ByVal obiect As String) As Long
        b.Get(Regex.Match(b.Get("Default.aspx"), "href=""([^""]*dosar_creare.aspx)""").Groups(1).Value)
        b.PostBack("id_tipcategoriecaz_cnt", "", "id_tipcategoriecaz_cnt", "2", "uiSecondaryObjectsList", Nothing)
        b.Post("btnSalveaza", "actiune", "adauga", "id_stadiuprocesual", "1", "id_tipobiect_cnt", "1", "completare_obiect", obiect,
               "id_tipdocument", "3", "tip_sursa", "1", "text_src", "Ion Popescu", "uiSecondaryObjectsList", Nothing)
        Return CLng(Db.Scalar("SELECT id_dosar FROM Dosar WHERE obiectdosar = N'" & obiect & "'"))
    End Function

    ' A list framed by the page last read (creaza_tabel.aspx), as its frame loads it: the page's
    ' script names the page to the frame.
    Friend Shared Function Lista(ByVal b As Browser, ByVal name As String) As String
        If Not b.Url.Contains("creaza_tabel.aspx") Then b.Cookie("URLReferer", b.Url)
        Return b.Get("creaza_tabel.aspx?cmd=init&name=" & name)
    End Function

    <Fact>
    Public Sub PartiesAndParticipantsAreKeptFromTheDossierMenu()
        ' A dossier registered (054) and opened (008): two parties on each side, one with an
        ' address, listed by side, one modified, each one's statistics open (009); a participant
        ' standing for a party is added, listed, modified and deleted.
        Try
            Dim b As Browser = LogIn("admin")
            Dim d As Long = Inregistreaza(b, "T9 parti")
            Dim meniu As String = b.Get("dosar_info_generale.aspx?id_dosar=" & d)
            b.Get(Regex.Match(meniu, "href=""([^""]*dosar_parti\.aspx\?id_dosar=" & d & ")""").Groups(1).Value)
            Assert.Contains("<option value=""2"">Pârât", b.Html)
            Assert.DoesNotContain("value=""5"">Inculpat", b.Html)
            For Each p As String() In {New String() {"1", "1", "Popescu Ion", "Bucureşti", "Str. Lungă", "7", "1"}, New String() {"1", "1", "Ionescu Ana", "", "", "", Nothing},
                                       New String() {"2", "2", "Vasilescu Dan", "", "", "", Nothing}, New String() {"2", "2", "SC Exemplu SRL", "", "", "", Nothing}}
                b.Post("btn_adauga", "actiune", "adauga", "ordine", p(0), "id_tipcalitateparte", p(1), "nume", p(2), "localitate", p(3), "strada", p(4), "numar", p(5), "este_domiciliu", p(6))
                Assert.Contains("Partea a fost adăugată.", b.Html)
            Next
            Dim popescu As Long = CLng(Db.Scalar("SELECT id_parte FROM Parte WHERE id_dosar = " & d & " AND nume = N'Popescu Ion'"))
            Assert.Equal("Bucureşti|Str. Lungă|7|True", CStr(Db.Scalar("SELECT d.localitate + '|' + d.strada + '|' + d.numar + '|' + CASE WHEN a.este_domiciliu = 1 THEN 'True' ELSE 'False' END " &
                "FROM Adresa a INNER JOIN Adresa_Detalii d ON d.id_adresa = a.id_adresa WHERE a.id_parte = " & popescu)))
            Dim stanga As String = Lista(b, "dosar_parti_stanga"), dreapta As String = Lista(b, "dosar_parti_dreapta")
            Assert.Contains(">Ionescu Ana</a>", stanga)
            Assert.DoesNotContain("Vasilescu Dan", stanga)
            Assert.Contains(">Vasilescu Dan</a>", dreapta)
            Assert.Contains(">SC Exemplu SRL</a>", dreapta)
            Dim rand As String = Regex.Match(stanga, "dosar_parti\.aspx\?id_dosar=" & d & "&id_parte=" & popescu & "&id_adresa=\d+").Value
            Assert.Contains("Reclamant</a></TD><TD><a href=""javascript:window.parent.afisare_pagina('" & rand & "');"">Popescu Ion</a>&nbsp;<IMG src='images/romb_verde.gif'", stanga)
            b.Get(rand)
            Assert.Contains("name=""strada"" value=""Str. Lungă""", b.Html)
            b.Post("btn_modifica", "actiune", "modifica", "nume", "Popescu Ion Vasile", "ordine", "2", "id_tipcalitateparte", "2")
            Assert.Contains("Partea a fost modificată.", b.Html)
            Assert.Equal("Popescu Ion Vasile|2|2|Str. Lungă", CStr(Db.Scalar("SELECT p.nume + '|' + CAST(p.ordine AS varchar) + '|' + CAST(p.id_tipcalitateparte AS varchar) + '|' + d.strada " &
                "FROM Parte p INNER JOIN Adresa a ON a.id_parte = p.id_parte INNER JOIN Adresa_Detalii d ON d.id_adresa = a.id_adresa WHERE p.id_parte = " & popescu)))
            stanga = Lista(b, "dosar_parti_stanga") : dreapta = Lista(b, "dosar_parti_dreapta")
            Assert.DoesNotContain("Popescu", stanga)
            Dim statistici As MatchCollection = Regex.Matches(stanga & dreapta, "afisare_pagina\('(dosar_parte_statistica\.aspx\?id_dosar=" & d & "&id_parte=(\d+)&id_adresa=\d+)'\)")
            Assert.Equal(4, statistici.Count)
            For Each m As Match In statistici
                b.Get(m.Groups(1).Value)
                Assert.Contains(CStr(Db.Scalar("SELECT nume FROM Parte WHERE id_parte = " & m.Groups(2).Value)), b.Html)
            Next

            b.Get(Regex.Match(meniu, "href=""([^""]*dosar_participanti\.aspx\?id_dosar=" & d & ")""").Groups(1).Value)
            b.Post("btn_adauga", "actiune", "adauga", "id_tipparticipant", "7", "nume", "Georgescu Mihai", "nume_institutie_src", "Baroul Exemplu", "id_parte", CStr(popescu), "localitate", "Cluj")
            Assert.Contains("Participantul a fost adăugat.", b.Html)
            Dim participant As Long = CLng(Db.Scalar("SELECT id_participant FROM Participant WHERE id_dosar = " & d))
            Assert.Equal(popescu, CLng(Db.Scalar("SELECT id_parte FROM Participant WHERE id_participant = " & participant)))
            Dim participanti As String = Lista(b, "dosar_participanti")
            rand = Regex.Match(participanti, "dosar_participanti\.aspx\?id_dosar=" & d & "&id_participant=" & participant & "&id_adresa=\d+").Value
            Assert.Contains(rand & "');"">Georgescu Mihai</a></TD><TD nowrap>Avocat</TD><TD>Baroul Exemplu</TD>", participanti)
            b.Get(rand)
            Assert.Contains("name=""localitate"" value=""Cluj""", b.Html)
            b.Post("btn_modifica", "actiune", "modifica", "nume", "Georgescu Mihai Ion", "este_domiciliu", "1")
            Assert.Contains("Participantul a fost modificat.", b.Html)
            Assert.Equal("Georgescu Mihai Ion|Cluj|True", CStr(Db.Scalar("SELECT p.nume + '|' + d.localitate + '|' + CASE WHEN a.este_domiciliu = 1 THEN 'True' ELSE 'False' END " &
                "FROM Participant p INNER JOIN Adresa a ON a.id_participant = p.id_participant INNER JOIN Adresa_Detalii d ON d.id_adresa = a.id_adresa WHERE p.id_participant = " & participant)))
            b.Post("btn_sterge", "actiune", "sterge")
            Assert.Contains("Participantul a fost şters.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Participant WHERE id_dosar = " & d)))
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Adresa WHERE id_participant = " & participant)))
        Finally
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub APartyAddedHereIsSentToAProbationServiceForEvaluation()
        ' A natural person's surname and first name, and his address kept as text, changed here,
        ' which the request to the probation service (083) and its report carry.
        Try
            Dim b As Browser = LogIn("admin")
            Dim d As Long = Inregistreaza(b, "T9 parte probatiune")
            b.Get("dosar_parti.aspx?id_dosar=" & d)
            b.Post("btn_adauga", "actiune", "adauga", "ordine", "2", "id_tipcalitateparte", "2", "nume", "Popescu", "pf_prenume", "Iosif", "localitate", "Bucureşti", "strada", "Str. Lungă", "numar", "9")
            b.Get(Regex.Match(Lista(b, "dosar_parti_dreapta"), "dosar_parti\.aspx\?id_dosar=" & d & "&id_parte=\d+&id_adresa=\d+").Value)
            b.Post("btn_modifica", "actiune", "modifica", "localitate", "Iaşi", "strada", "Str. Mare", "numar", "1")
            Dim parte As String = CStr(Db.Scalar("SELECT id_parte FROM Parte WHERE id_dosar = " & d))
            Const F As String = "ctl00$ContentPlaceHolder1$"
            b.Get("InteractionProbation.aspx?id_dosar=" & d)
            b.PostBack(F & "WcComboParte$DropDownList1", "", F & "WcComboParte$DropDownList1", parte)
            Assert.Contains(">Iaşi, Str. Mare, nr. 1<", b.Html)
            b.Post(F & "btnFiltreaza", F & "WcComboProbationOffice$DropDownList1", "1603|127.0.0.1:8093", F & "ddlTemeiulCererii", "1", F & "txtObiectulCererii", "evaluare")
            Assert.Contains("<td>Popescu</td><td>Iosif</td>", b.Html)
            Dim cerere As String = Db.Scalar("SELECT RequestGUID FROM EvaluationRequests WHERE DosarID = " & d & " AND ParteID = " & parte).ToString()
            WaitFor("SELECT SolutionID FROM EvaluationRequests WHERE Status = 4 AND RequestGUID = '" & cerere & "'")
            b.Get("lib/GetEvaluationReport.aspx?RequestGUID=" & cerere)
            Assert.Matches("Persoana evaluată: Popescu Iosif,[\s\S]*Adresa: Iaşi, Str. Mare, nr. 1", Text.Encoding.UTF8.GetString(b.Bytes))
        Finally
            Db.Exec("DELETE FROM EvaluationRequests WHERE DosarID IN (SELECT id_dosar FROM Dosar WHERE obiectdosar LIKE N'T9%')")
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub APartyAndAParticipantGivenAnEmailAreMailedADocument()
        ' Their e-mail addresses, given at the parties' and the participants' pages, make them the
        ' recipients 082 offers for an outgoing document (its file saved by Word), and its mail history (124) lists them.
        Try
            Dim b As Browser = LogIn("admin")
            Dim d As Long = Inregistreaza(b, "T9 parti email")
            b.Get("dosar_parti.aspx?id_dosar=" & d)
            b.Post("btn_adauga", "actiune", "adauga", "ordine", "1", "id_tipcalitateparte", "1", "nume", "Popescu Ion", "email_address", "ion@exemplu.ro")
            b.Get("dosar_participanti.aspx?id_dosar=" & d)
            b.Post("btn_adauga", "actiune", "adauga", "id_tipparticipant", "7", "nume", "Georgescu Mihai", "email_address", "mihai@exemplu.ro")
            Const P As String = "ctl00$ContentPlaceHolder1$"
            b.Get("dosar_documente.aspx?id_dosar=" & d)
            b.PostBack(P & "rblDocument$1", "", P & "rblDocument", "1")
            b.Post(P & "btnAddDocument", P & "lbTipDocumente", "5", P & "txtNumar", "18")
            Dim doc As Long = CLng(Db.Scalar("SELECT id_document FROM Document WHERE id_tipdocument = 5 AND id_dosar = " & d))
            StoreFromWord(b, doc, New Byte() {&HD0, &HCF, &H11, &HE0})
            b.Get(WebUtility.HtmlDecode(Regex.Match(b.Get("dosar_documente.aspx?id_dosar=" & d & "&id_document=" & doc), "href=""(SendMail.aspx[^""]*)"">Trimite e-mail<").Groups(1).Value))
            Assert.Matches(">Popescu Ion</label>[\s\S]*>Georgescu Mihai</label>", b.Html)
            b.Post(Regex.Match(b.Html, "name=""([^""]*\$btnSend)""").Groups(1).Value, Regex.Match(b.Html, "name=""([^""]*\$ddlSendToType)""").Groups(1).Value, "0")
            Assert.Equal("ion@exemplu.ro|mihai@exemplu.ro", String.Join("|", Db.Table("SELECT m.adrese_email FROM MailSendingDetail m INNER JOIN MailSending s ON s.id_mailsending = m.id_mailsending " &
                "WHERE s.id_dosar = " & d & " ORDER BY m.adrese_email").Rows.Cast(Of System.Data.DataRow)().Select(Function(r) CStr(r(0)))))
            b.Get(WebUtility.HtmlDecode(Regex.Match(b.Get("dosar_documente.aspx?id_dosar=" & d & "&id_document=" & doc), "href=""(dosar_istoric_mail.aspx[^""]*)"">Istoric e-mail<").Groups(1).Value))
            b.PostBack("ctl00$ContentPlaceHolder1$grdMail$ctl02$lnkSelect", "")
            Assert.Matches("<td>ion@exemplu.ro</td>[\s\S]*<td>mihai@exemplu.ro</td>", b.Html)
        Finally
            Db.Exec("DELETE FROM MailSendingDetail WHERE id_mailsending IN (SELECT id_mailsending FROM MailSending WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE obiectdosar LIKE N'T9%')) " &
                    "DELETE FROM MailSending WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE obiectdosar LIKE N'T9%')")
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub ANaturalPersonIsNamedByHisNamesPartsAndFoundByHisFirstName()
        ' Two natural persons given surname, initial and first name, one then changed, and a legal
        ' person with its one name: listed by the names made of the parts, found at 005 by a first name.
        Try
            Dim b As Browser = LogIn("admin")
            Dim d As Long = Inregistreaza(b, "T9 parti nume")
            b.Get("dosar_parti.aspx?id_dosar=" & d)
            b.Post("btn_adauga", "actiune", "adauga", "ordine", "1", "id_tipcalitateparte", "1", "nume", "Popescu", "pf_initiala", "I.", "pf_prenume", "Iosif")
            b.Post("btn_adauga", "actiune", "adauga", "ordine", "2", "id_tipcalitateparte", "2", "nume", "Vasilescu", "pf_prenume", "Dan")
            b.Post("btn_adauga", "actiune", "adauga", "ordine", "2", "id_tipcalitateparte", "2", "id_tiporganizatieparte", "2", "nume", "SC Exemplu SRL", "pf_prenume", "Dan")
            b.Get(Regex.Match(Lista(b, "dosar_parti_dreapta"), "dosar_parti\.aspx\?id_dosar=" & d & "&id_parte=\d+&id_adresa=\d+(?='\);"">Vasilescu Dan<)").Value)
            Assert.Contains("name=""nume"" value=""Vasilescu""", b.Html)
            b.Post("btn_modifica", "actiune", "modifica", "pf_initiala", "M.", "pf_prenume", "Dana")
            Assert.Contains(">Popescu I. Iosif</a>", Lista(b, "dosar_parti_stanga"))
            Dim dreapta As String = Lista(b, "dosar_parti_dreapta")
            Assert.Contains(">Vasilescu M. Dana</a>", dreapta)
            Assert.Contains(">SC Exemplu SRL</a>", dreapta)
            b.Get("Dosar_cautare.aspx")
            b.Post("btnSearch", "prenume_parte_in_dosar", "Iosif")
            Assert.Matches("dosar_info_generale\.aspx\?id_dosar=" & d & "\D", b.Html)
        Finally
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub APartyWithoutANameIsRefused()
        Try
            Dim d As Long = DosarTests.Dosar("T9 parte fara nume")
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_parti.aspx?id_dosar=" & d)
            b.Post("btn_adauga", "actiune", "adauga", "id_tipcalitateparte", "1", "nume", " ")
            Assert.Contains("Scrieţi numele părţii.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Parte WHERE id_dosar = " & d)))
        Finally
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub AParticipantWithoutANameIsRefused()
        Try
            Dim d As Long = DosarTests.Dosar("T9 participant fara nume")
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_participanti.aspx?id_dosar=" & d)
            b.Post("btn_adauga", "actiune", "adauga", "id_tipparticipant", "8", "nume", "")
            Assert.Contains("Scrieţi numele participantului.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Participant WHERE id_dosar = " & d)))
        Finally
            Sterge()
        End Try
    End Sub
End Class
