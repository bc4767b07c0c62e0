Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

' A dossier's summons lists and communications (dosar_citative.aspx, the dossier menu's
' "Citaţii/Citative/Comunicări"), as a user reaches them: the dossier registered (054), its
' parties (dosar_parti.aspx) and terms (dosar_termene.aspx) made through the pages. Its object is
' completed "T9 T28 ...", so DosarTests.Sterge removes it.
Public Class CitativeTests

    ' A civil dossier registered from the menu's creation page, with a claimant, a defendant and a
    ' lawyer, opened at the menu's summons page; its id.
    Private Shared Function Dosar(ByVal b As Browser, ByVal obiect As String) As Long
        Dim d As Long = DosarPartiTests.Inregistreaza(b, obiect)
        b.Get("dosar_parti.aspx?id_dosar=" & d)
        b.Post("btn_adauga", "actiune", "adauga", "ordine", "1", "id_tipcalitateparte", "1", "nume", "Popescu Ion", "localitate", "Bucureşti", "strada", "Str. Lungă", "numar", "7", "se_emit_citatii", "1")
        b.Post("btn_adauga", "actiune", "adauga", "ordine", "2", "id_tipcalitateparte", "2", "nume", "Ionescu Ana")
        b.Get("dosar_participanti.aspx?id_dosar=" & d)
        b.Post("btn_adauga", "actiune", "adauga", "id_tipparticipant", "7", "nume", "Georgescu Mihai", "localitate", "Cluj")
        b.Get(WebUtility.HtmlDecode(Regex.Match(b.Get("dosar_info_generale.aspx?id_dosar=" & d), "href=""([^""]*dosar_citative.aspx\?id_dosar=" & d & ")""").Groups(1).Value))
        Return d
    End Function

    ' A term of the dossier on the panel C1, days from today; its hearing.
    Private Shared Function Termen(ByVal b As Browser, ByVal d As Long, ByVal zile As Integer) As String
        Dim zi As Date = Date.Today.AddDays(zile), c1 As String = CStr(Db.Scalar("SELECT id_complet FROM Complet WHERE nume = N'C1'"))
        b.Get("dosar_termene.aspx?id_dosar=" & d)
        b.Post("btn_adauga", "actiune", "adauga", "ora", "09:00", "id_complet", c1, "data_z", zi.Day.ToString(), "data_l", zi.Month.ToString(), "data_a", zi.Year.ToString())
        Return CStr(Db.Scalar("SELECT id_sedinta FROM v_Sedinta_Dosar_Simplu WHERE id_dosar = " & d & " AND data = '" & zi.ToString("yyyyMMdd") & "'"))
    End Function

    Private Shared Sub Curata()
        Const ids As String = "(SELECT id_dosar FROM Dosar WHERE obiectdosar LIKE N'T9 T28%')"
        Db.Exec("DELETE FROM Citatie WHERE id_citativ IN (SELECT id_citativ FROM Citativ WHERE id_dosar IN " & ids & ") DELETE FROM Citativ WHERE id_dosar IN " & ids &
                " DELETE FROM BPI_CererePublicare WHERE IdDosar IN " & ids & " DELETE FROM ComunicarePrealabila WHERE id_dosar IN " & ids &
                " DELETE FROM ComunicarePrealabilaVersiune WHERE id_dosar IN " & ids & " DELETE FROM Dosar_Repartizare_Sedinta_Istoric WHERE id_dosar IN " & ids &
                " DELETE FROM Sedinta WHERE id_sedinta IN (SELECT id_sedinta FROM Sedinta_Dosar WHERE id_dosar IN " & ids & ")" &
                " DELETE FROM Participant_Detalii WHERE id_participant IN (SELECT id_participant FROM Participant WHERE id_dosar IN " & ids & ")" &
                " DELETE FROM Adresa_Detalii WHERE id_adresa IN (SELECT id_adresa FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & ids & ") OR id_participant IN (SELECT id_participant FROM Participant WHERE id_dosar IN " & ids & "))" &
                " DELETE FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & ids & ") OR id_participant IN (SELECT id_participant FROM Participant WHERE id_dosar IN " & ids & ")" &
                " DELETE FROM Participant WHERE id_dosar IN " & ids)
        DosarTests.Sterge()
    End Sub

    <Fact>
    Public Sub SummonsListIsMadePrintedPublishedAndItsSummonsDeleted()
        Dim cale As String = IO.Path.Combine(IO.Path.GetTempPath(), "t28citatii")
        Try
            ' The administrator names the folder of the summons' files.
            Dim b As Browser = LogIn(page:="admin/index.aspx")
            IO.Directory.CreateDirectory(cale)
            b.Get("admin/AdminCaleFisiere.aspx")
            b.Post("btnAdauga", "cale_fisier", cale, "tip_fisier", "0", "activ", "1", "actiune", "adauga")
            b = LogIn()
            Dim d As Long = Dosar(b, "T9 T28 citativ")
            Dim s As String = Termen(b, d, 40)
            Dim popescu As String = Regex.Match(b.Get("dosar_citative.aspx?id_dosar=" & d), "value=""(p_\d+_\d+)"" /></td><td>Popescu Ion").Groups(1).Value
            Dim ionescu As String = Regex.Match(b.Html, "value=""(p_\d+_\d+)"" /></td><td>Ionescu Ana").Groups(1).Value
            Dim georgescu As String = Regex.Match(b.Html, "value=""(r_\d+_\d+)"" /></td><td>Georgescu Mihai").Groups(1).Value
            ' A list asked without a hearing is refused.
            b.Post("btn_adauga", "actiune", "adauga", "citat", popescu)
            Assert.Contains("Alegeţi şedinţa pentru care se face citativul.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Citativ WHERE id_dosar = " & d)))
            b.Post("btn_adauga", "actiune", "adauga", "id_sedinta", s, "citat", popescu & Browser.Many & ionescu & Browser.Many & georgescu, "informatii_" & popescu, "lipsă la termen")
            Assert.Contains("Citativul a fost creat.", b.Html)
            Dim c As String = CStr(Db.Scalar("SELECT id_citativ FROM Citativ WHERE id_dosar = " & d))
            Assert.Contains("<h4>Şedinţa din " & Date.Today.AddDays(40).ToString("dd\/MM\/yyyy") & " ora 09:00, C1: citativul din " & Date.Today.ToString("dd\/MM\/yyyy"), b.Html)
            ' The print (128) and the publication (126) of the list.
            Dim tiparire As String = WebUtility.HtmlDecode(Regex.Match(b.Html, "href=""(dosar_citativ_tiparire2.aspx[^""]*)""").Groups(1).Value)
            Assert.Equal("dosar_citativ_tiparire2.aspx?id_dosar=" & d & "&id_sedinta=" & s & "&id_citativ=" & c, tiparire)
            Assert.Contains("<td>Popescu Ion</td><td>Reclamant </td><td>Bucureşti, Str. Lungă, nr. 7</td>", WebUtility.HtmlDecode(b.Get(tiparire)))
            Assert.Contains("<td>Ionescu Ana</td><td>Pârât </td>", WebUtility.HtmlDecode(b.Html))
            Assert.Contains("<td>Georgescu Mihai</td><td>Avocat </td>", WebUtility.HtmlDecode(b.Html))
            b.Get("dosar_citative.aspx?id_dosar=" & d)
            b.Get(WebUtility.HtmlDecode(Regex.Match(b.Html, "href=""(ixridex/IxridexCitatie.aspx[^""]*)""").Groups(1).Value))
            Assert.Contains("<b>Popescu Ion</b>, Reclamant", b.Html)
            b.Post("btnSendToBPI")
            Assert.Contains("Cererea a fost transmisă cu succes la BPI.", b.Html)
            Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM BPI_CererePublicare WHERE IdDosar = " & d & " AND TipCerere = 1")))
            Assert.True(IO.File.Exists(IO.Path.Combine(cale, d & "-ixridex.doc")))
            ' The defendant's summons deleted, he is gone from the print.
            b.Get("dosar_citative.aspx?id_dosar=" & d)
            Dim citatie As String = Regex.Match(b.Html, "name=""id_citatie"" value=""(\d+)"" /></td><td>\d+</td><td>Ionescu Ana").Groups(1).Value
            b.Post("btn_sterge_" & c, "actiune", "sterge", "id_citativ", c, "id_citatie", citatie)
            Assert.Contains("Citaţiile alese au fost şterse.", b.Html)
            Assert.DoesNotContain("Ionescu Ana", b.Get(tiparire))
            Assert.Contains("Popescu Ion", b.Html)
            ' The next hearing's list is offered the notes of this one.
            Dim s2 As String = Termen(b, d, 41)
            b.Get("dosar_citative.aspx?id_dosar=" & d & "&id_sedinta=" & s2)
            Assert.Contains("name=""informatii_" & popescu & """ value=""lipsă la termen""", b.Html)
        Finally
            Curata()
            Db.Exec("DELETE FROM L_Cale_Fisier WHERE cale_fisier = '" & cale & "' DELETE FROM ecris_cdms_arhiva.dbo.L_Cale_Fisier WHERE cale_fisier = '" & cale & "'")
            If IO.Directory.Exists(cale) Then IO.Directory.Delete(cale, True)
        End Try
    End Sub

    <Fact>
    Public Sub ChangedAddressesAreTheOnesSummonedAndTheLawyerWithHisRole()
        ' The claimant's address changed at Părţi and the lawyer moved at Participanţi: a list shows
        ' and 128 prints their new addresses, and the lawyer's role.
        Try
            Dim b As Browser = LogIn()
            Dim d As Long = Dosar(b, "T9 T28 adrese")
            b.Get("dosar_parti.aspx?id_dosar=" & d)
            b.Get(Regex.Match(DosarPartiTests.Lista(b, "dosar_parti_stanga"), "dosar_parti\.aspx\?id_dosar=" & d & "&id_parte=\d+&id_adresa=\d+(?='\);"">Popescu Ion<)").Value)
            b.Post("btn_modifica", "actiune", "modifica", "localitate", "Iaşi", "strada", "Str. Nouă", "numar", "12")
            b.Get("dosar_participanti.aspx?id_dosar=" & d)
            b.Get(Regex.Match(DosarPartiTests.Lista(b, "dosar_participanti"), "dosar_participanti\.aspx\?id_dosar=" & d & "&id_participant=\d+&id_adresa=\d+").Value)
            b.Post("btn_modifica", "actiune", "modifica", "strada", "Str. Teilor", "numar", "3")
            Dim s As String = Termen(b, d, 42)
            Dim alese As String = String.Join(Browser.Many, Regex.Matches(b.Get("dosar_citative.aspx?id_dosar=" & d), "value=""([pr]_\d+_\d+)"" /></td><td>(Popescu Ion|Georgescu Mihai)").Cast(Of Match)().Select(Function(m) m.Groups(1).Value))
            b.Post("btn_adauga", "actiune", "adauga", "id_sedinta", s, "citat", alese)
            Assert.Contains("<td>Georgescu Mihai</td><td>Avocat</td><td>Cluj, Str. Teilor, nr. 3</td>", b.Html)
            b.Get(WebUtility.HtmlDecode(Regex.Match(b.Html, "href=""(dosar_citativ_tiparire2.aspx[^""]*)""").Groups(1).Value))
            Assert.Contains("<td>Popescu Ion</td><td>Reclamant </td><td>Iaşi, Str. Nouă, nr. 12</td>", WebUtility.HtmlDecode(b.Html))
            Assert.Contains("<td>Georgescu Mihai</td><td>Avocat </td><td>Cluj, Str. Teilor, nr. 3</td>", WebUtility.HtmlDecode(b.Html))
            ' Made without its matter, the list prints none.
            Assert.DoesNotContain("Civil<br />", b.Html)
        Finally
            Curata()
        End Try
    End Sub

    <Fact>
    Public Sub CommunicationsAreListedAndTheirDeleteReturnsHere()
        Try
            Dim b As Browser = LogIn()
            Dim d As Long = Dosar(b, "T9 T28 comunicari")
            ' Two versions of prior communications to the claimant (030).
            For i As Integer = 1 To 2
                b.Get("dosar_comunicarep_creare.aspx?id_dosar=" & d)
                b.Post("submitButton", "actiune", "adauga", "partiRepeater$ctl00$parteSelected", "on", "partiRepeater$ctl00$chkComunicare", "on")
            Next
            Dim versiuni As Data.DataTable = Db.Table("SELECT id_versiune FROM ComunicarePrealabilaVersiune WHERE id_dosar = " & d & " ORDER BY id_versiune")
            Dim link = Function(v As Object) "dosar_comunicarep_creare.aspx?id_dosar=" & d & "&amp;id_versiune=" & CStr(v)
            b.Get("dosar_citative.aspx?id_dosar=" & d)
            Assert.Contains(link(versiuni.Rows(1)(0)), b.Html)
            b.Get(WebUtility.HtmlDecode(link(versiuni.Rows(0)(0))))
            b.Post("deleteButton", "actiune", "sterge")
            Assert.Contains("dosar_citative.aspx?id_dosar=" & d, b.Url)
            Assert.DoesNotContain(link(versiuni.Rows(0)(0)), b.Html)
            Assert.Contains(link(versiuni.Rows(1)(0)), b.Html)
        Finally
            Curata()
        End Try
    End Sub
End Class
