Imports System.Text.RegularExpressions
Imports Xunit

' The user-defined report shells, the report export control and the grid exports, over
' HTTP as a user reaches them. Their data is numbered 20xxx and cleaned up after.
Public Class ReportShellsTests

    Private Shared Function LogIn(ByVal page As String) As Browser
        Dim b As New Browser()
        b.Get(page)
        b.Post("btnLogin", "utilizator", "admin", "parola", "admin")
        Return b
    End Function

    ' Opens the page the way the menu links it: the link must be in the menu of the page open.
    Private Shared Function FromMenu(ByVal b As Browser, ByVal title As String) As String
        Dim href As String = Regex.Match(b.Html, "<a href=""([^""]*)"">" & Regex.Escape(title) & "</a>").Groups(1).Value
        Assert.NotEqual("", href)
        Return b.Get(href.TrimStart("/"c))
    End Function

    <Fact>
    Public Sub ReportPagesOpenWithTheirMenus()
        ' The reports and the proofs of communication from the main menu, the reports' parameters
        ' from the administration's; the editor, the administration's viewer and the wizard's last
        ' step, which no page links, by their names.
        Dim b As Browser = LogIn("index.aspx")
        b.Get("Default.aspx")
        Assert.Matches("<title>\s*Rapoarte\s*</title>", FromMenu(b, "Rapoarte"))
        Assert.Contains("id=""uxMainMenu_menuContainer""", b.Html)
        Assert.Matches("<title>\s*Dovezi de comunicare\s*</title>", FromMenu(b, "Dovezi de comunicare"))
        Assert.Contains("id=""TopMenu1_menuContainer""", b.Html)
        Assert.Contains("id=""uxMainMenu_menuContainer""", b.Get("RAP_edit.aspx"))
        b = LogIn("admin/index.aspx")
        Assert.Matches("<title>[^<]*Parametrii rapoartelor\s*</title>", FromMenu(b, "Rapoarte"))
        Assert.Contains(">Setări avansate</a>", b.Html)
        Assert.Contains(">Setări avansate</a>", b.Get("admin/rap_show.aspx"))
        Assert.Contains(">Setări avansate</a>", b.Get("admin/rap_creare_6.aspx"))
    End Sub

    <Fact>
    Public Sub GridListIsExportedToExcelAndWord()
        ' A list framed by creaza_tabel.aspx shows the administrator the export links of the rows it
        ' lists; Excel and Word get them as a table. A page that frames a list leaves nothing to export until
        ' the list is written.
        Dim b As Browser = LogIn("admin/index.aspx")
        Dim d As Long = CLng(Db.Scalar(
            "INSERT INTO Dosar (numar, numar_national, data, data_initiala, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, obiect, creator) " &
            "VALUES (20001, '20001/2/2099', GETDATE(), GETDATE(), 1, 1, 1, 1, N'obiect 20001', 1) SELECT SCOPE_IDENTITY()"))
        Try
            Db.Exec("INSERT INTO Dosar_Inclus (id_dosar, numar, data, id_institutie, id_tipstadiuprocesual) VALUES (" & d & ", '20001/4/2023', '2023-01-05', 4, 1)")
            b.Get("dosar_componente.aspx?id_dosar=" & d)
            b.Cookie("URLReferer", b.Url)
            Assert.Contains("Nu există date de exportat.", b.Get("export/export_sql_xls.aspx"))
            b.Get("creaza_tabel.aspx?cmd=init&name=dosar_componente")
            Assert.Contains("afisare_pagina('export/export_sql_xls.aspx')", b.Html)
            Assert.Contains("afisare_pagina('export/export_sql_doc.aspx')", b.Html)
            b.Get("export/export_sql_xls.aspx")
            Assert.Contains("attachment; filename=export.xls", b.Headers("Content-Disposition"))
            Assert.Contains("&nbsp;20001/4/2023</td>", b.Html)
            b.Get("export/export_sql_doc.aspx")
            Assert.Equal("application/msword", b.Headers("Content-Type"))
            Assert.Contains("attachment; filename=export.doc", b.Headers("Content-Disposition"))
            Assert.Contains("&nbsp;20001/4/2023</td>", b.Html)
        Finally
            Db.Exec("DELETE FROM Dosar_Inclus WHERE id_dosar = " & d & " DELETE FROM Dosar WHERE id_dosar = " & d)
        End Try
    End Sub

    <Fact>
    Public Sub ReportExportControlShowsTheRowsOnTheExportPage()
        ' The control's fourth output type hands the host page's rows to export.aspx in a new
        ' window, which shows them once.
        Dim b As Browser = LogIn("index.aspx")
        Db.Exec("INSERT INTO Complet (nume, id_departament, complexitate_cumulata) VALUES (N'T20', 1, 100)")
        Try
            Db.Exec("INSERT INTO Dosar (numar_national, numar_chr, data, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar) VALUES ('20002/2/2099', '20002/2/2099', GETDATE(), 1, 1, 1, 1) " &
                    "INSERT INTO DosareAlocateComplet (DosarId, CompletId, RecommendedDate, data) SELECT id_dosar, (SELECT MAX(id_complet) FROM Complet WHERE nume = N'T20'), GETDATE(), GETDATE() FROM Dosar WHERE numar_national = '20002/2/2099' " &
                    "INSERT INTO DosareAlocateCompletIstoric (id_dosar, numar_national, numar_dosar, id_departament, id_complet, nume_complet, id_personal, data) " &
                    "SELECT id_dosar, numar_national, numar_chr, 1, (SELECT MAX(id_complet) FROM Complet WHERE nume = N'T20'), N'T20', 1, GETDATE() FROM Dosar WHERE numar_national = '20002/2/2099'")
            b.Get("istoric_repartizare_faraprim.aspx")
            b.Post("btnFilter", "ddlDepartement", "1", "txbNumarNational", "20002/2/2099")
            b.Post("wcReportExport$btnSubmit", "OutputType", "radioSCR")
            Dim url As String = "export.aspx?OutputType=radioSCR&EXPORT_DATA_KEY=exportKey&Filename=istoric_repartizare_faraprim"
            Assert.Contains("window.open(""" & url & """)", b.Html)
            Assert.Contains("<div id=""divOutput""><style", b.Get(url))
            Assert.Contains("<td>20002/2/2099</td>", b.Html)
            Assert.Contains("<div id=""divOutput""></div>", b.Get(url))
        Finally
            Db.Exec("DELETE FROM DosareAlocateComplet WHERE DosarId IN (SELECT id_dosar FROM Dosar WHERE numar_national = '20002/2/2099') DELETE FROM DosareAlocateCompletIstoric WHERE numar_national = '20002/2/2099' DELETE FROM Dosar WHERE numar_national = '20002/2/2099' DELETE FROM Complet WHERE nume = N'T20'")
        End Try
    End Sub
End Class
