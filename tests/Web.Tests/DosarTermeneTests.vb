Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

' A dossier's terms (dosar_termene.aspx) and the hearing they lead to, up to the execution made of
' its decision, the archived dossiers (arhivare_dosar_cautare.aspx) and the new dossiers
' (dosare_nou_intrate.aspx), as a user reaches them. The dossiers are registered through
' dosar_creare.aspx with an object completed "T9 T23 ...", so DosarTests.Sterge removes them too;
' the panel is "Complet T23".
Public Class DosarTermeneTests

    ' A penal dossier registered from the menu's creation page; its id.
    Private Shared Function Inregistreaza(ByVal b As Browser, ByVal obiect As String) As Long
        b.Get(Regex.Match(b.Get("Default.aspx"), "href=""([^""]*dosar_creare.aspx)""").Groups(1).Value)
        b.PostBack("id_tipcategoriecaz_cnt", "", "id_tipcategoriecaz_cnt", "1", "uiSecondaryObjectsList", Nothing)
        b.Post("btnSalveaza", "actiune", "adauga", "id_stadiuprocesual", "1", "id_tipobiect_cnt", "6", "completare_obiect", obiect,
               "uiSecondaryObjectsList", Nothing, "id_tipdocument", "3", "tip_sursa", "1", "text_src", "Ion Popescu", "uxNumberOfPersonsText", "1")
        Return CLng(Db.Scalar("SELECT id_dosar FROM Dosar WHERE obiectdosar = N'" & obiect & "'"))
    End Function

    ' The list (lst_ + name) the page's frame shows, as creaza_tabel.aspx writes it for the page.
    Private Shared Function Cadru(ByVal b As Browser, ByVal name As String) As String
        b.Cookie("URLReferer", b.Url)
        Return b.Get("creaza_tabel.aspx?cmd=init&name=" & name)
    End Function

    Private Shared Sub Curata()
        Const ids As String = "(SELECT id_dosar FROM Dosar WHERE obiectdosar LIKE N'T9 T23%')"
        Const executari As String = "(SELECT id_execution FROM Executions_Penal WHERE Dossier_ID IN " & ids & ")"
        Db.Exec("DELETE FROM Executions_Penal_ObjectDetails WHERE ExecutionObjectID IN (SELECT id FROM Executions_Penal_Objects WHERE Execution_ID IN " & executari & ") " &
                "DELETE FROM Executions_Penal_Objects WHERE Execution_ID IN " & executari & " DELETE FROM Executions_Penal_Alerts WHERE ExecutionID IN " & executari & " " &
                "DELETE FROM Executions_Penal WHERE Dossier_ID IN " & ids & " DELETE FROM Sedinta_Dosar_Document WHERE id_dosar IN " & ids & " DELETE FROM Dosar_Repartizare_Sedinta_Istoric WHERE id_dosar IN " & ids &
                " DELETE FROM Sedinta WHERE id_sedinta IN (SELECT id_sedinta FROM Sedinta_Dosar WHERE id_dosar IN " & ids & ")" &
                " DELETE FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & ids & ") DELETE FROM Parte_Cetatenie WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & ids & ")")
        DosarTests.Sterge()
        Db.Exec("DELETE FROM Sedinta WHERE id_complet IN (SELECT id_complet FROM Complet WHERE nume = N'Complet T23') DELETE FROM Complet WHERE nume = N'Complet T23'")
    End Sub

    <Fact>
    Public Sub TermsAreAddedOnTwoPanelsChangedAndTheirHearingGetsItsResult()
        Dim zi = Function(z As Integer) Date.Today.AddDays(z)
        Dim data = Function(z As Integer) New String() {"data_z", zi(z).Day.ToString(), "data_l", zi(z).Month.ToString(), "data_a", zi(z).Year.ToString()}
        Try
            Dim b As Browser = LogIn()
            b.Get("complete2.aspx")
            b.Post("btn_adauga", "actiune", "adauga", "nume", "Complet T23", "ora", "10:00")
            Dim c1 As String = CStr(Db.Scalar("SELECT id_complet FROM Complet WHERE nume = N'C1'")), c2 As String = CStr(Db.Scalar("SELECT id_complet FROM Complet WHERE nume = N'Complet T23'"))
            Dim d As Long = Inregistreaza(b, "T9 T23 termene")
            b.Get("dosar_info_generale.aspx?id_dosar=" & d)
            b.Get(WebUtility.HtmlDecode(Regex.Match(b.Html, "href=""([^""]*dosar_termene.aspx\?id_dosar=" & d & ")""").Groups(1).Value))
            b.Post("btn_adauga", {"actiune", "adauga", "ora", "09:00", "id_complet", c1}.Concat(data(40)).ToArray())
            Assert.Contains("Termenul a fost adăugat. A fost creată şedinţa completului din " & zi(40).ToString("dd\/MM\/yyyy") & ".", b.Html)
            b.Post("btn_adauga", {"actiune", "adauga", "ora", "10:00", "id_complet", c2}.Concat(data(41)).ToArray())
            b.Post("btn_adauga", {"actiune", "adauga", "ora", "10:00", "id_complet", c2}.Concat(data(41)).ToArray())
            Assert.Contains("Dosarul se află deja pe această şedinţă.", b.Html)
            Dim s2 As String = CStr(Db.Scalar("SELECT id_sedinta FROM v_Sedinta_Dosar_Simplu WHERE id_complet = " & c2 & " AND id_dosar = " & d))
            ' The list shows both; a row's link opens the term, which is moved to another day.
            Dim lista As String = Cadru(b, "dosar_termene")
            Assert.Contains(">C1</TD><TD>09:00</TD>", lista)
            Dim link As String = "dosar_termene.aspx?date=" & zi(41).ToString("dd\/MM\/yyyy") & "&id_dosar=" & d & "&id_sedinta=" & s2 & "&"
            Assert.Contains(link, lista)
            b.Get(link)
            Assert.Matches("<option selected[^>]*value=""" & c2 & """>Complet T23", b.Html)
            b.Post("btn_modifica", {"actiune", "modifica", "motiv", "cerere"}.Concat(data(42)).ToArray())
            Assert.Contains("Termenul a fost modificat.", b.Html)
            Assert.Equal(zi(42), CDate(Db.Scalar("SELECT data FROM v_Sedinta_Dosar_Simplu WHERE id_complet = " & c2 & " AND id_dosar = " & d)))
            ' The menu opens the nearest hearing (039); its result is saved with a decision (121).
            b.Get("dosar_termene.aspx?id_dosar=" & d)
            Dim sedinta As String = WebUtility.HtmlDecode(Regex.Match(b.Html, "href=""[^""]*(dosar_sedinta.aspx\?id_dosar=" & d & "&(?:amp;)?id_sedinta=\d+)""").Groups(1).Value)
            Dim s1 As String = CStr(Db.Scalar("SELECT id_sedinta FROM v_Sedinta_Dosar_Simplu WHERE id_complet = " & c1 & " AND id_dosar = " & d))
            Assert.EndsWith("id_sedinta=" & s1, sedinta)
            Assert.Matches("Şedinţa din <span[^>]*>" & zi(40).ToString("dd\/MM\/yyyy"), b.Get(sedinta))
            ' The dossier's object closed statistically (064, a leaf of its attributes ticked) lets the solution be given (121, from 039).
            b.Get("dosar_statistical_executions.aspx?id_dosar=" & d)
            b.PostBack("uxJFDossierObjectsGrid$ctl02$uxJFDossierObjectsGridLinkButton", "")
            b.Post("uxJFSaveObjectDetailsButton", "uxAttributesTreeView_cs_0_0", "on")
            b.Get(WebUtility.HtmlDecode(Regex.Match(b.Get(sedinta), "href=""(dosar_sedinta_rezultat.aspx\?[^""]*)"">Stabileşte soluţia<").Groups(1).Value))
            Assert.EndsWith("/dosar_sedinta_rezultat.aspx?id_dosar=" & d & "&id_sedinta=" & s1, b.Url)
            Dim f = Function(id As String) Regex.Match(b.Html, "name=""([^""]*\$" & id & ")""").Groups(1).Value
            b.Post(f("btn_modifica"), "id_tipdecizie", "2", f("WcDateInput1\$date_z"), "5", f("WcDateInput1\$date_l"), "3", f("WcDateInput1\$date_a"), "2026")
            Assert.Contains("Rezultatul şedinţei de judecată a fost stabilit cu succes.", b.Html)
            b.Post(f("btn_adauga"), f("WcComboTipdocument\$DropDownList1"), "1", f("WcDateInput3\$date_z"), "6", f("WcDateInput3\$date_l"), "3", f("WcDateInput3\$date_a"), "2026")
            Assert.Contains("Documentul a fost adăugat cu succes.", b.Html)
            Assert.Contains("<b><font color=green>DA</font></b>", Cadru(b, "dosar_termene"))
            ' The accused added from the menu's parties page, an execution is made of the decision (123).
            b.Get("dosar_parti.aspx?id_dosar=" & d)
            b.Post("btn_adauga", "actiune", "adauga", "ordine", "2", "id_tipcalitateparte", "5", "nume", "Popescu Ion")
            b.Get("Executions_CreateSearch.aspx")
            Const P As String = "ctl00$ContentPlaceHolder1$"
            b.Post(P & "uxGetDossierData", P & "uxDossierNumber", CStr(Db.Scalar("SELECT numar_national FROM Dosar WHERE id_dosar = " & d)))
            b.PostBack(P & "uxDocumentsList", "", P & "uxDocumentsList", Regex.Match(b.Html, "<option value=""(\d+)"">Hotăr").Groups(1).Value)
            b.Post(P & "uxCreateButton", "actiune", "adauga", P & "uxPersonList", Regex.Match(b.Html, "<option value=""(\d+)"">Popescu Ion").Groups(1).Value)
            Assert.EndsWith("/Executions_Details_ncpp.aspx?id_execution=" & CStr(Db.Scalar("SELECT id_execution FROM Executions_Penal WHERE Dossier_ID = " & d)), b.Url)
            Assert.Matches("uxGeneralInfoDateOfSessionValue""[^>]*>" & Regex.Escape(zi(40).ToString("dd.MM.yyyy")) & "<", b.Html)
        Finally
            Curata()
        End Try
    End Sub

    <Fact>
    Public Sub ATermNeedsAPanelAndAValidDate()
        Try
            Dim b As Browser = LogIn()
            Dim d As Long = Inregistreaza(b, "T9 T23 refuzat")
            b.Get("dosar_termene.aspx?id_dosar=" & d)
            b.Post("btn_adauga", "actiune", "adauga", "ora", "09:00", "id_complet", "0", "data_z", "10", "data_l", "10", "data_a", "2030")
            Assert.Contains("Alegeţi completul de judecată.", b.Html)
            b.Post("btn_adauga", "actiune", "adauga", "ora", "09:00", "id_complet", CStr(Db.Scalar("SELECT id_complet FROM Complet WHERE nume = N'C1'")), "data_z", "31", "data_l", "02", "data_a", "2030")
            Assert.Contains("Data şedinţei este incorectă.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Sedinta_Dosar WHERE id_dosar = " & d)))
        Finally
            Curata()
        End Try
    End Sub

    <Fact>
    Public Sub NewDossiersAreListedAndArchivedOnesInTheArchive()
        Try
            Dim b As Browser = LogIn()
            Assert.Matches("href=""[^""]*dosare_nou_intrate.aspx""", b.Get("Default.aspx"))
            Dim d As Long = Inregistreaza(b, "T9 T23 nou")
            Dim numar As String = CStr(Db.Scalar("SELECT numar_national FROM Dosar WHERE id_dosar = " & d))
            b.Get("dosare_nou_intrate.aspx")
            Dim lista As String = Cadru(b, "dosare_nou_intrate")
            Assert.Contains("dosar_detalii.aspx?id_dosar=" & d & "');"">" & numar & "</a>", lista)
            ' Its object is the type chosen, so the list gives no quick change of it; its general
            ' data, opened for the list, return to it once saved.
            Assert.Contains(" - " & CStr(Db.Scalar("SELECT denumire FROM N_TipObiectDosar WHERE id_tipobiectdosar = 6")), lista)
            Assert.DoesNotContain("dosar_info_generale.aspx?id_dosar=" & d & "&sursa=", lista)
            b.Get("dosar_info_generale.aspx?id_dosar=" & d & "&sursa=dosare_nou_intrate.aspx")
            Dim liste() As String = {"lstMinoriArestati", Nothing, "lstAltePersAlertabile", Nothing, "lstDepartments", Nothing}
            b.Post("btnDosarModifica", liste)
            Assert.EndsWith("/dosare_nou_intrate.aspx", b.Url)
            ' Archived from its general data, it is listed where the user is sent.
            b.Get("dosar_info_generale.aspx?id_dosar=" & d)
            b.Post("btnArchivare", liste.Concat({"cmbPerioadaArhivare", "5"}).ToArray())
            Assert.EndsWith("/arhivare_dosar_cautare.aspx", b.Url)
            Assert.Contains("arhivare_dosar_fisa.aspx?id_dosar=" & d & "');""><b>" & numar & "</b>", Cadru(b, "arhivare_dosar_cautare"))
            ' The clerk has no right on either list.
            Dim grefier As Browser = LogIn("grefier")
            Assert.Contains("Nu aveţi permisiunea de a accesa această interfaţă", grefier.Get("dosare_nou_intrate.aspx"))
            Assert.DoesNotContain("creaza_tabel.aspx", grefier.Get("arhivare_dosar_cautare.aspx"))
        Finally
            Curata()
        End Try
    End Sub
End Class
