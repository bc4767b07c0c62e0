Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

' Every page reached as a user reaches it: the top menu's entries, and a dossier's pages
' from the dossier's page (dosar_detalii.aspx), opened from the creation list and from the search.
Public Class ReachableTests

    ' A page that opened: no server error, no "Dosar inexistent", no refusal of the user's rights.
    Private Shared Sub Opened(ByVal b As Browser, ByVal what As String)
        Assert.True(b.Status = 200, what & ": HTTP " & b.Status)
        Assert.DoesNotContain("Dosar inexistent", b.Html)
        Assert.DoesNotContain("Server Error", b.Html)
        Assert.DoesNotContain("Nu aveţi permisiun", WebUtility.HtmlDecode(b.Html))
        Assert.DoesNotContain("nu a fost identificată în modelul de securitate", WebUtility.HtmlDecode(b.Html))
    End Sub

    <Fact>
    Public Sub EveryTopMenuEntryOpens()
        For Each user As String In {"admin", "grefier"}
            Dim b As Browser = LogIn(user)
            Dim menu As String = Regex.Match(b.Get("main.aspx"), "<div id=""subMenu"">[\s\S]*?</div>").Value
            Dim links As MatchCollection = Regex.Matches(menu, "href=""([^""]*\.aspx)""")
            Assert.True(links.Count > If(user = "admin", 40, 3), user & ": " & links.Count & " entries")
            Assert.Contains(">Mişcări între secţii</a>", Regex.Match(menu, "<a href=""/dosar_movements.aspx"">[^<]*</a>").Value)
            Assert.Contains("/dosar_asociere_responsabil.aspx", menu)
            For Each m As Match In links
                b.Get(m.Groups(1).Value)
                Opened(b, user & " " & m.Groups(1).Value)
            Next
        Next
    End Sub

    <Fact>
    Public Sub DossierPagesOpenFromTheDossiersPage()
        Try
            ' A dossier registered on the creation page; its row's "Detalii" opens the dossier's page.
            Dim b As Browser = LogIn("admin")
            b.Get(Regex.Match(b.Get("main.aspx"), "href=""([^""]*dosar_creare.aspx)""").Groups(1).Value)
            b.PostBack("id_tipcategoriecaz_cnt", "", "id_tipcategoriecaz_cnt", "2", "uiSecondaryObjectsList", Nothing)
            b.Post("btnSalveaza", "actiune", "adauga", "id_stadiuprocesual", "1", "id_tipobiect_cnt", "1", "completare_obiect", "T9 accesibil",
                   "uiSecondaryObjectsList", Nothing, "id_tipdocument", "3", "tip_sursa", "1", "text_src", "Ion Popescu")
            Dim numar As String = Regex.Match(b.Html, "<font class=mesajGenerareNumarUnic>([^<]*)</font>").Groups(1).Value
            Dim d As Long = CLng(Db.Scalar("SELECT id_dosar FROM Dosar WHERE obiectdosar = N'T9 accesibil'"))
            b.Post(Regex.Match(b.Html, "<b>" & Regex.Escape(numar) & "</b>[\s\S]*?name=""([^""]*btnDetalii)""").Groups(1).Value)
            Assert.EndsWith("dosar_detalii.aspx?id_dosar=" & d, b.Url)
            Dim pagina As String = b.Html
            ' The search opens the general data, whose number leads to the same page.
            b.Get("Dosar_cautare.aspx")
            b.Post("btnSearch", "numar_unic_contine", numar)
            b.Get(Regex.Match(b.Html, "href=""(dosar_info_generale.aspx\?id_dosar=" & d & ")""").Groups(1).Value)
            b.Get(Regex.Match(b.Html, "href=""(dosar_detalii.aspx\?id_dosar=" & d & ")""").Groups(1).Value)
            Dim lista As String = Regex.Match(pagina, "<ul>\s*<li><a href='[\s\S]*?</ul>").Value
            Assert.Equal(lista, Regex.Match(b.Html, "<ul>\s*<li><a href='[\s\S]*?</ul>").Value)
            Assert.Contains("Dosarul " & numar, pagina)
            Assert.Contains("dosar_info_generale.aspx?id_dosar=" & d, pagina)
            Dim links As MatchCollection = Regex.Matches(lista, "<li><a href='([^']*)'>")
            Assert.Equal(13, links.Count)
            ' A party and a term, from the dossier menu of the dossier's page; the menu's hearing opens the
            ' hearing list for its hearing.
            Dim zi As Date = Date.Today.AddDays(124)
            Dim meniu As String = b.Get("dosar_detalii.aspx?id_dosar=" & d)
            b.Get(Regex.Match(meniu, "href=""([^""]*dosar_parti\.aspx\?id_dosar=" & d & ")""").Groups(1).Value)
            b.Post("btn_adauga", "actiune", "adauga", "ordine", "1", "id_tipcalitateparte", "1", "nume", "Popescu T24", "se_emit_citatii", "1")
            Assert.Contains("Partea a fost adăugată.", b.Html)
            b.Get(Regex.Match(meniu, "href=""([^""]*dosar_termene\.aspx\?id_dosar=" & d & ")""").Groups(1).Value)
            b.Post("btn_adauga", "actiune", "adauga", "ora", "09:24", "id_complet", CStr(Db.Scalar("SELECT id_complet FROM Complet WHERE nume = N'C1'")),
                   "data_z", zi.Day.ToString(), "data_l", zi.Month.ToString(), "data_a", zi.Year.ToString())
            Assert.Contains("Termenul a fost adăugat.", b.Html)
            b.Get(Regex.Match(b.Get("dosar_detalii.aspx?id_dosar=" & d), "href=""/(dosar_sedinta.aspx[^""]*)""").Groups(1).Value)
            b.Get(WebUtility.HtmlDecode(Regex.Match(b.Html, "href=""(sedinta_lista_print2.aspx[^""]*)""").Groups(1).Value))
            Opened(b, "sedinta_lista_print2.aspx")
            Assert.Contains("LISTA CAUZELOR AFLATE PE ROL LA DATA DE " & zi.ToString("dd/MM/yyyy"), b.Html)
            Assert.Matches("1\.</span></td>\s*<td>" & numar & "<br />", b.Html)
            ' The sheet a prosecutor's office would send with the dossier.
            Db.Exec("INSERT INTO ProsecutorDossiers (id_dosar, ProsecutorNumarNational, XmlContent, ProsecutorIDTransfer) VALUES (" & d & ", '24/P/2097', N'&lt;p&gt;Inculpat: T24&lt;/p&gt;', 1)")
            For Each m As Match In links
                Dim url As String = m.Groups(1).Value
                Assert.EndsWith("?id_dosar=" & d, url)
                b.Get(url)
                Opened(b, url)
                ' One of each page's jobs, on this dossier.
                Select Case url.Split("."c)(0)
                    Case "dosar_componente"
                        b.Post("btn_adauga", "actiune", "adauga", "numar", "24/4/2023", "data_z", "05", "data_l", "01", "data_a", "2023", "id_institutie", "4", "id_tipstadiuprocesual", "1")
                        Assert.Contains("Adăugarea dosarului component a fost efectuată.", b.Html)
                    Case "bulkparte"
                        b.PostBack("btnDownloadFile", "")
                        Assert.Equal("attachment; filename=ImportParti.xls", b.Headers("Content-Disposition"))
                    Case "interactionexternal"
                        b.Post("btnFiltreaza", "tbxNrPublicare", "24")
                        Opened(b, url)
                    Case "dosar_comunicarep_creare", "dosar_camerapreliminara_creare"
                        ' The dossier's parties, each with what may be communicated to it: the party's address takes summons.
                        Assert.Contains("Popescu T24 (Reclamant)", b.Html)
                        Assert.DoesNotContain("Nu se emit citaţii la această adresă.", WebUtility.HtmlDecode(b.Html))
                    Case "ProsecutorFisa"
                        Assert.Contains("<div id=""divContent""><p>Inculpat: T24</p></div>", b.Html)
                    Case "departament_movements"
                        b.Post("ctl00$ContentPlaceHolder1$btnAdauga", "ctl00$ContentPlaceHolder1$WcComboDepartaments$DropDownList1", "2")
                        Assert.EndsWith("/dosar_movements.aspx", b.Url)
                        Assert.Equal(2, CInt(Db.Scalar("SELECT id_departament FROM Dosar WHERE id_dosar = " & d)))
                    Case "StatisticalParte"
                        b.Get(WebUtility.HtmlDecode(Regex.Match(b.Html, "href='(StatisticalParte.aspx\?id_dosar=" & d & "&amp;id_parte=\d+)'>Popescu T24</a>").Groups(1).Value))
                        Assert.Contains("btnModifica", b.Html)
                    Case "dosar_statistical_executions"
                        Assert.Contains(">pretenţii</a>", b.Html)
                    Case Else
                        Assert.Contains(numar, b.Html)
                End Select
            Next
        Finally
            Const id As String = "(SELECT id_dosar FROM Dosar WHERE obiectdosar = N'T9 accesibil')"
            Db.Exec("DELETE FROM ProsecutorDossiers WHERE ProsecutorNumarNational = '24/P/2097' DELETE FROM Department_Movement WHERE id_dosar IN " & id &
                    " DELETE FROM Adresa_Detalii WHERE id_adresa IN (SELECT id_adresa FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & id & "))" &
                    " DELETE FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & id & ")" &
                    " DELETE FROM Dosar_Repartizare_Sedinta_Istoric WHERE id_dosar IN " & id & " DELETE FROM Sedinta WHERE id_sedinta IN (SELECT id_sedinta FROM Sedinta_Dosar WHERE id_dosar IN " & id & ")")
            DosarTests.Sterge()
        End Try
    End Sub

End Class
