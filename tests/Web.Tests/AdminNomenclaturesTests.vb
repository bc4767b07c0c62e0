Imports System.Data
Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

' The nomenclatures and settings of the administration, run as the administrator does
' them over HTTP from the administration menu. Their data is named "test12" and cleaned up after.
Public Class AdminNomenclaturesTests

    Private Shared Function LogIn() As Browser
        Dim b As New Browser()
        b.Get("admin/index.aspx")
        b.Post("btnLogin", "utilizator", "admin", "parola", "admin")
        Return b
    End Function

    ' Opens the page the way the menu links it: the link must be in the menu of the page open.
    Private Shared Function FromMenu(ByVal b As Browser, ByVal title As String) As String
        Dim href As String = Regex.Match(b.Html, "<a href=""([^""]*)"">" & Regex.Escape(title) & "</a>").Groups(1).Value
        Assert.NotEqual("", href)
        Return b.Get(href.TrimStart("/"c))
    End Function

    Private Shared Function Id(ByVal html As String, ByVal pattern As String) As String
        Dim m As Match = Regex.Match(html, pattern)
        Assert.True(m.Success, "not found: " & pattern)
        Return m.Groups(1).Value
    End Function

    <Fact>
    Public Sub DepartmentsAreListed()
        Dim html As String = FromMenu(LogIn(), "Departamente")
        Assert.Contains("<td>Secţia I civilă</td>", html)
        Assert.Contains("<td>Secţia penală</td>", html)
    End Sub

    <Fact>
    Public Sub AdministratorAddsModifiesAndDeletesAJobTitle()
        Dim b As Browser = LogIn()
        FromMenu(b, "Funcţii")
        Try
            b.Post("btnAdd", "nume", "0test12 functie", "in_complet", "on", "actiune", "adauga")
            Assert.Contains("Adăugare efectuată.", b.Html)
            ' Sorted by name, it comes first in the list.
            b.PostBack("grdFunctie", "Sort$nume")
            Dim f As String = Id(b.Html, "functie.aspx\?id_functie=(\d+)"">0test12 functie</a></td><td>DA</td>")
            b.Get("admin/functie.aspx?id_functie=" & f)
            Assert.Contains("value=""0test12 functie""", b.Html)
            b.Post("btnModify", "nume", "0test12 functie b", "in_complet", Nothing, "actiune", "modifica")
            Assert.Contains("Modificare efectuată.", b.Html)
            Assert.Contains(">0test12 functie b</a></td><td>NU</td>", b.PostBack("grdFunctie", "Sort$nume"))
            b.Get("admin/functie.aspx?id_functie=" & f)
            b.Post("btnDelete", "actiune", "sterge")
            Assert.Contains("Ştergere efectuată.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM L_Functie WHERE nume LIKE '0test12%'")))
        Finally
            Db.Exec("DELETE FROM L_Functie WHERE nume LIKE '0test12%'")
        End Try
    End Sub

    <Fact>
    Public Sub JobTitleRules()
        Dim b As Browser = LogIn()
        b.Get("admin/functie.aspx")
        ' A name is needed, and a job title staff hold (the clerk's) stays.
        b.Post("btnAdd", "nume", "", "actiune", "adauga")
        Assert.Contains("Numele specificat este incorect", b.Html)
        b.Get("admin/functie.aspx?id_functie=3")
        b.Post("btnDelete", "actiune", "sterge")
        Assert.Contains("Ştergere eşuată.", b.Html)
        b.Post("btnModify", "id_functie", "", "actiune", "modifica")
        Assert.Contains("Selectaţi mai întâi ceva din listă.", b.Html)
        Assert.Equal("Grefier", Db.Scalar("SELECT nume FROM L_Functie WHERE id_functie = 3"))
    End Sub

    <Fact>
    Public Sub AdministratorKeepsTheInternalCircuitLocations()
        Dim b As Browser = LogIn()
        FromMenu(b, "Circuit intern")
        Try
            b.Post("btnAdauga", "nume", "0test12 birou", "actiune", "adauga")
            Assert.Contains("Adăugarea a fost efectuată cu succes.", b.Html)
            b.PostBack("grdLocatieIntern", "Sort$nume")
            Dim c As String = Id(b.Html, "circuit_intern.aspx\?id_circuit=(\d+)"">0test12 birou</a>")
            b.Get("admin/circuit_intern.aspx?id_circuit=" & c)
            Assert.Contains("name=""nume"" maxlength=""100"" value=""0test12 birou""", b.Html)
            b.Post("btnModifica", "nume", "0test12 birou b", "actiune", "modifica")
            Assert.Contains("Modificarea a fost efectuată cu succes.", b.Html)
            Assert.Contains(">0test12 birou b</a>", b.PostBack("grdLocatieIntern", "Sort$nume"))
            b.Get("admin/circuit_intern.aspx?id_circuit=" & c)
            b.Post("btnSterge", "actiune", "sterge")
            Assert.Contains("Ştergerea a fost efectuată cu succes.", b.Html)
            Assert.DoesNotContain("test12", b.Html)
            ' A renamed or new location needs a name, and an unknown one is said so.
            b.Get("admin/circuit_intern.aspx?id_circuit=1")
            b.Post("btnModifica", "nume", "", "actiune", "modifica")
            Assert.Contains("Numele specificat este incorect", b.Html)
            b.Get("admin/circuit_intern.aspx")
            b.Post("btnAdauga", "nume", "", "actiune", "adauga")
            Assert.Contains("Numele specificat este incorect", b.Html)
            Assert.Contains("Nu există această locaţie în nomenclator.", b.Get("admin/circuit_intern.aspx?id_circuit=99999"))
        Finally
            Db.Exec("DELETE FROM Locatie_Intern WHERE nume LIKE '0test12%'")
        End Try
    End Sub

    <Fact>
    Public Sub InternalCircuitListIsExported()
        ' The grid's export links open the list last shown, as a table, CSV or XML.
        Dim b As Browser = LogIn()
        Dim html As String = b.Get("admin/circuit_intern.aspx")
        Assert.Contains("afisare_pagina('../export/export_sql_csv.aspx')", html)
        Assert.Contains("""nume"",""id_locatie_intern""" & vbCrLf & """Registratură"",""1""", b.Get("export/export_sql_csv.aspx"))
        Assert.Contains("attachment; filename=export.csv", b.Headers("Content-Disposition"))
        Assert.Contains("<nume>Arhivă</nume>", b.Get("export/export_sql_xml.aspx"))
        Assert.Matches("<b>nume</b></td><td bgcolor=#d6dff7><b>id_locatie_intern</b></td></tr>\s*<tr>\s*<td class=""xlsText"">&nbsp;Registratură</td>\s*<td>&nbsp;1</td>", b.Get("export/export_sql_html.aspx"))
    End Sub

    <Fact>
    Public Sub AdministratorKeepsTheFilePaths()
        Dim b As Browser = LogIn()
        FromMenu(b, "Căi fişiere")
        Try
            b.Post("btnAdauga", "cale_fisier", "D:\test12\citatii", "tip_fisier", "0", "activ", "1", "actiune", "adauga")
            Assert.Contains("Calea a fost adăugată.", b.Html)
            Dim c As String = Id(b.Html, "id_cale_fisier=(\d+)"">D:\\test12\\citatii</a></td><td>Citaţii</td><td>1</td>")
            ' The archive database gets the same path.
            Assert.Equal("D:\test12\citatii", Db.Scalar("SELECT cale_fisier FROM ecris_cdms_arhiva.dbo.L_Cale_Fisier WHERE id_cale_fisier = " & c))
            b.Get("admin/AdminCaleFisiere.aspx?id_cale_fisier=" & c)
            Assert.Contains("value=""D:\test12\citatii""", b.Html)
            b.Post("btnModifica", "cale_fisier", "D:\test12\documente", "tip_fisier", "2", "activ", Nothing, "actiune", "modifica")
            Assert.Contains("Calea a fost modificată.", b.Html)
            Assert.Contains(">D:\test12\documente</a></td><td>Documente</td><td>0</td>", b.Html)
            Assert.Equal(2, CInt(Db.Scalar("SELECT tip FROM ecris_cdms_arhiva.dbo.L_Cale_Fisier WHERE id_cale_fisier = " & c)))
            ' The reset empties the form; a delete then has nothing chosen.
            b.Get("admin/AdminCaleFisiere.aspx?id_cale_fisier=" & c)
            b.Post("btnReset", "actiune", "reset")
            Assert.Contains("name=""cale_fisier"" size=""80"" maxlength=""200"" value=""""", b.Html)
            b.Post("btnSterge", "actiune", "sterge")
            Assert.Contains("Selectaţi mai întâi o intrare din listă.", b.Html)
            b.Get("admin/AdminCaleFisiere.aspx?id_cale_fisier=" & c)
            b.Post("btnSterge", "actiune", "sterge")
            Assert.Contains("Înregistrarea a fost ştearsă din baza de date.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM ecris_cdms_arhiva.dbo.L_Cale_Fisier WHERE id_cale_fisier = " & c)))
        Finally
            Db.Exec("DELETE FROM L_Cale_Fisier WHERE cale_fisier LIKE 'D:\test12%' DELETE FROM ecris_cdms_arhiva.dbo.L_Cale_Fisier WHERE cale_fisier LIKE 'D:\test12%'")
        End Try
    End Sub

    <Fact>
    Public Sub FilePathsArePagedAndSorted()
        For i As Integer = 10 To 20
            Db.Exec("INSERT INTO L_Cale_Fisier (cale_fisier, tip, activ) VALUES ('D:\test12\" & i & "', 1, 1)")
        Next
        Try
            Dim b As Browser = LogIn()
            b.Get("admin/AdminCaleFisiere.aspx")
            Assert.Contains("Număr înregistrări: <b>11</b>, afişate: <b>1</b> - <b>10</b>", b.Html)
            b.PostBack("grdCaleFisiere", "Sort$cale_fisier")
            b.PostBack("grdCaleFisiere", "Sort$cale_fisier")
            Assert.Matches(">D:\\test12\\20</a>[\s\S]*>D:\\test12\\19</a>", b.Html)
            b.PostBack("grdCaleFisiere", "Page$2")
            Assert.Contains("afişate: <b>11</b> - <b>11</b>", b.Html)
            Assert.Contains(">D:\test12\10</a>", b.Html)
        Finally
            Db.Exec("DELETE FROM L_Cale_Fisier WHERE cale_fisier LIKE 'D:\test12%'")
        End Try
    End Sub

    <Fact>
    Public Sub FilePathNeedsAPath()
        Dim b As Browser = LogIn()
        b.Get("admin/AdminCaleFisiere.aspx")
        b.Post("btnAdauga", "cale_fisier", "", "actiune", "adauga")
        Assert.Contains("Completaţi toate câmpurile obligatorii.", b.Html)
        b.Post("btnModifica", "cale_fisier", "", "actiune", "modifica")
        Assert.Contains("Completaţi toate câmpurile obligatorii.", b.Html)
        Assert.Contains("class=""mesajEroare"">Cale fişiere</span>", b.Html)
    End Sub

    <Fact>
    Public Sub AdministratorKeepsTheAdvancedSettings()
        Dim b As Browser = LogIn()
        FromMenu(b, "Setări avansate")
        Try
            b.Post("btnAdd", "nume_parametru", "test12_numar", "tip", "1", "valoare_int", "12", "descriere", "test12 numar", "actiune", "adauga")
            Assert.Contains("Adăugare efectuată cu succes.", b.Html)
            ' The search filters by name and by the value of the type.
            b.Post("btnSearch", "nume_parametru", "test12", "tip", "1", "valoare_int", "12", "actiune", "cauta")
            Assert.Contains(">test12_numar</a></td><td>12</td><td>&nbsp;</td><td>12</td><td>test12 numar</td>", b.Html)
            Assert.DoesNotContain(">id_functie_admin</a>", b.Html)
            b.Get("admin/setari_avansate_aplicatie.aspx?nume_parametru=test12_numar")
            Assert.Contains("name=""valoare_int"" size=""10"" value=""12""", b.Html)
            Assert.Contains("<option value=""1"" selected>", b.Html)
            b.Post("btnModify", "tip", "2", "valoare_data_ziua", "05", "valoare_data_luna", "03", "valoare_data_anul", "2024", "actiune", "modifica")
            Assert.Contains("Modificare efectuată cu succes.", b.Html)
            Assert.Equal(New DateTime(2024, 3, 5), Db.Scalar("SELECT valoare_data FROM v_Master_Config WHERE nume_parametru = 'test12_numar'"))
            b.Get("admin/setari_avansate_aplicatie.aspx?nume_parametru=test12_numar")
            Assert.Contains("name=""valoare_data_luna"" size=""2"" value=""3""", b.Html)
            b.Post("btnDelete", "actiune", "sterge")
            Assert.Contains("Ştergere efectuată cu succes.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Master_Config WHERE nume_parametru = 'test12_numar'")))
        Finally
            Db.Exec("DELETE FROM Master_Config WHERE nume_parametru LIKE 'test12%'")
        End Try
    End Sub

    <Fact>
    Public Sub AdvancedSettingValuesAreChecked()
        Dim b As Browser = LogIn()
        b.Get("admin/setari_avansate_aplicatie.aspx")
        b.Post("btnAdd", "nume_parametru", "test12_x", "tip", "1", "valoare_int", "12a", "descriere", "x", "actiune", "adauga")
        Assert.Contains("Valoare numerică este incorectă.", b.Html)
        b.Post("btnAdd", "nume_parametru", "test12_x", "tip", "2", "valoare_data_ziua", "31", "valoare_data_luna", "02", "valoare_data_anul", "2024", "descriere", "x", "actiune", "adauga")
        Assert.Contains("Data calendaristică specificată este incorectă.", b.Html)
        b.Post("btnAdd", "nume_parametru", "test12_x", "tip", "3", "valoare_str", "x", "descriere", "", "actiune", "adauga")
        Assert.Contains("Nu aţi specificat descrierea.", b.Html)
        ' A name already used is refused by Master_Config_Adauga.
        b.Post("btnAdd", "nume_parametru", "id_functie_admin", "tip", "1", "valoare_int", "5", "descriere", "x", "actiune", "adauga")
        Assert.Contains("Adăugarea a eşuat.", b.Html)
        Assert.Equal(1, CInt(Db.Scalar("SELECT valoare_int FROM Master_Config WHERE nume_parametru = 'id_functie_admin'")))
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Master_Config WHERE nume_parametru LIKE 'test12%'")))
    End Sub

    <Fact>
    Public Sub AdministratorKeepsTheCourtRooms()
        Dim b As Browser = LogIn()
        FromMenu(b, "Săli")
        Try
            b.Post("btnAdauga", "txtNume", "0test12 sala", "WcComboDepartment$DropDownList1", "2", "txtSalaNumber", "12", "chkActiv", "on")
            ' Sorted by name, it is the first row.
            b.PostBack("CourtsGridView1", "Sort$SalaNume")
            Assert.Contains("<td>0test12 sala</td><td>12</td><td>Secţia penală</td><td>1</td><td><a href=""javascript:__doPostBack(&#39;CourtsGridView1&#39;,&#39;Alege$0&#39;)", b.Html)
            b.PostBack("CourtsGridView1", "Alege$0")
            Assert.Contains("value=""0test12 sala""", b.Html)
            Assert.Matches("<option selected=""selected"" value=""2"">", b.Html)
            b.Post("btnModifica", "txtNume", "0test12 sala b", "WcComboDepartment$DropDownList1", "0", "chkActiv", Nothing)
            Assert.Contains("<td>0test12 sala b</td><td>12</td><td></td><td>0</td>", b.Html)
            b.PostBack("CourtsGridView1", "Alege$0")
            b.Post("btnSterge")
            Assert.DoesNotContain("test12", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM L_Sala WHERE nume LIKE '0test12%'")))
            ' A room deleted meanwhile is not modified: the procedure's error code is shown.
            Db.Exec("INSERT INTO L_Sala (nume, activ) VALUES ('0test12 sala c', 1)")
            b.Get("admin/sala.aspx")
            b.PostBack("CourtsGridView1", "Sort$SalaNume")
            b.PostBack("CourtsGridView1", "Alege$0")
            Db.Exec("DELETE FROM L_Sala WHERE nume LIKE '0test12%'")
            b.Post("btnModifica", "txtNume", "0test12 sala d")
            Assert.Contains("Eroare la modificarea datelor:SP:Sala_AdaugaModificaSterge:1", b.Html)
        Finally
            Db.Exec("DELETE FROM L_Sala WHERE nume LIKE '0test12%'")
        End Try
    End Sub

    <Fact>
    Public Sub AdministratorKeepsTheLocalDocumentTypesAndTheirTemplates()
        Dim template As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "048_ASP", "src", "Templates", "Local", "test12.doc")
        Dim b As Browser = LogIn()
        FromMenu(b, "Tipuri de documente")
        Try
            b.Upload("btnAdauga", "fuFile", "test12.doc", New Byte() {1, 2, 3}, "txbNume", "test12 tip", "cbSe_editeaza", "on", "cbActive", "on", "cbOutgoing", "on")
            Assert.Contains("Introducerea s-a efectuat.", b.Html)
            Assert.Equal(New Byte() {1, 2, 3}, File.ReadAllBytes(template))
            Dim t As String = Id(b.Html, "tipdocument_local.aspx\?id=(\d+)"">test12 tip</a></td><td>Templates\\Local\\test12.doc</td>")
            Dim row As DataRow = Db.Table("SELECT id_institutie, se_editeaza, outgoing, incoming FROM v_N_TipDocument WHERE id = " & t).Rows(0)
            Assert.Equal(2, CInt(row("id_institutie")))
            Assert.True(CBool(row("se_editeaza")) AndAlso CBool(row("outgoing")) AndAlso Not CBool(row("incoming")))
            ' Opened again, the page lists the type.
            FromMenu(b, "Tipuri de documente")
            Assert.Contains("tipdocument_local.aspx?id=" & t & """>test12 tip</a></td><td>Templates\Local\test12.doc</td>", b.Html)
            ' The search by name; then the type is loaded, changed and deleted.
            b.Post("btnSearch", "txbNume", "test12")
            Assert.Contains(">test12 tip</a>", b.Html)
            b.Get("admin/tipdocument_local.aspx?id=" & t)
            Assert.Contains("value=""test12 tip""", b.Html)
            b.Post("btnModifica", "txbNume", "test12 tip b", "cbTip_incheiere", "on", "cbOutgoing", Nothing, "cbIncoming", "on")
            Assert.Contains("Modificarea a reuşit.", b.Html)
            Assert.Equal("|INCHEIERE|", Db.Scalar("SELECT filtru4 FROM N_TipDocument WHERE id = " & t))
            Assert.Contains("id=""cbTip_incheiere"" type=""checkbox"" name=""cbTip_incheiere"" checked=""checked""", b.Get("admin/tipdocument_local.aspx?id=" & t))
            b.Post("btnSterge")
            Assert.Contains("Înregistrarea a fost ştearsă din baza de date.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM N_TipDocument WHERE nume LIKE 'test12%'")))
        Finally
            Db.Exec("DELETE FROM N_TipDocument WHERE nume LIKE 'test12%'")
            File.Delete(template)
        End Try
    End Sub

    <Fact>
    Public Sub DocumentTypeRules()
        Dim b As Browser = LogIn()
        b.Get("admin/tipdocument_local.aspx")
        ' The name is needed; the template must be a Word document.
        b.Post("btnAdauga", "txbNume", "")
        Assert.Contains("Numele este necesar.", b.Html)
        b.Upload("btnAdauga", "fuFile", "test12.txt", New Byte() {1}, "txbNume", "test12 tip")
        Assert.Contains("File is not a word document", b.Html)
        ' A type that documents have cannot be deleted.
        Db.Exec("INSERT INTO N_TipDocument (id, nume, id_institutie) VALUES (9012, 'test12 folosit', 2) " &
                "INSERT INTO Document (id_dosar, id_tipdocument, numar) VALUES (0, 9012, 'test12')")
        Try
            Assert.Matches("name=""btnSterge""[^>]*disabled=""disabled""", b.Get("admin/tipdocument_local.aspx?id=9012"))
            Assert.Equal(1, CInt(Db.Scalar("DECLARE @r int EXEC @r = N_TipDocument_Sterge 9012 SELECT @r")))
        Finally
            Db.Exec("DELETE FROM Document WHERE numar = 'test12' DELETE FROM N_TipDocument WHERE nume LIKE 'test12%'")
        End Try
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM N_TipDocument WHERE nume LIKE 'test12%'")))
    End Sub

    <Fact>
    Public Sub EditingPeriodsAreAssignedAndModified()
        Db.Exec("INSERT INTO N_TipObiectDosar (id_tipobiectdosar, denumire, id_tipcategoriecaz) VALUES (9012, 'test12 obiect', 1)")
        Try
            Dim b As Browser = LogIn()
            FromMenu(b, "Perioade de redactare")
            ' The object is listed in every stage, without a period yet; the search finds its first stage.
            b.Post("btnCauta", "ddlObiect$DropDownList1", "9012")
            Assert.Equal(CInt(Db.Scalar("SELECT COUNT(*) FROM N_TipStadiuProcesual")), Regex.Matches(b.Html, "test12 obiect</td>").Count)
            b.Post("btnCauta", "ddlObiect$DropDownList1", "9012", "ddlStadiuProcesual$DropDownList1", "1")
            Assert.Contains("<td>Penal</td><td>Fond</td><td>test12 obiect</td><td><span id=""CourtsGridView1_ctl02_lblNrZile_0""></span></td>", b.Html.Replace(vbCrLf, "").Replace(vbLf, ""))
            Assert.Equal(1, Regex.Matches(b.Html, "test12 obiect</td>").Count)
            b.PostBack("CourtsGridView1", "SendButtonField$0")
            b.Post("btnModifica", "txtInterRedactare", "20")
            Assert.Equal(20, CInt(Db.Scalar("SELECT NoOfDays FROM PeriodOfTimeForEditing WHERE TipObiectDosarID = 9012 AND TipStadiuProcesualId = 1")))
            b.PostBack("CourtsGridView1", "SendButtonField$0")
            Assert.Matches("value=""20""[^>]*name=""txtInterRedactare""", b.Html)
            ' Only 1 to 60 days; the row's matter, stage and object stay as chosen.
            b.Post("btnModifica", "txtInterRedactare", "61")
            Assert.Contains("Perioada trebuie să aibă valori între 1 şi 60 zile!", b.Html)
            b.Post("btnModifica", "txtInterRedactare", "25", "ddlStadiuProcesual$DropDownList1", "2")
            Assert.Contains("nu pot fi modificate!", b.Html)
            b.Post("btnModifica", "txtInterRedactare", "25", "ddlStadiuProcesual$DropDownList1", "1")
            Assert.Equal(25, CInt(Db.Scalar("SELECT NoOfDays FROM PeriodOfTimeForEditing WHERE TipObiectDosarID = 9012 AND TipStadiuProcesualId = 1")))
            Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM PeriodOfTimeForEditing WHERE TipObiectDosarID = 9012")))
        Finally
            Db.Exec("DELETE FROM PeriodOfTimeForEditing WHERE TipObiectDosarID = 9012 DELETE FROM N_TipObiectDosar WHERE id_tipobiectdosar = 9012")
        End Try
    End Sub

    <Fact>
    Public Sub DossierObjectsAreSearchedAndModified()
        Db.Exec("INSERT INTO N_TipObiectDosar (id_tipobiectdosar, denumire, id_tipcategoriecaz, complexitate) VALUES (9012, 'test12 obiect', 1, 3) " &
                "INSERT INTO L_TipTermen (tiptermen, zile_start, zile_stop) VALUES ('test12 termen', 0, 30)")
        Try
            Dim b As Browser = LogIn()
            FromMenu(b, "Obiecte dosar")
            Dim p As String = "ctl00$ContentPlaceHolder1$"
            b.Post(p & "btnCauta", p & "txtObjectName", "test12", p & "WcComboIdCategorieCaz$DropDownList1", "1")
            Assert.Contains(">test12 obiect</a></td><td>Penal</td><td>3</td>", b.Html)
            Assert.DoesNotContain(">furt</a>", b.Html)
            b.Get("obiect.aspx?id_tipobiectdosar=9012")
            Assert.Contains(">3</span>", b.Html)
            Dim t As String = Id(b.Html, "<option value=""(\d+)"">test12 termen</option>")
            b.Post(p & "btnModifica", p & "WcComboIdTiptermen$DropDownList1", t, p & "cmbPerioadaArhivare", "0")
            Assert.Contains("Modificarea a fost efectuată cu succes.", b.Html)
            Assert.Contains(">test12 obiect</a></td><td>Penal</td><td>3</td><td>test12 termen</td><td>30</td><td>Permanent</td>", b.Html)
            b.Get("obiect.aspx?id_tipobiectdosar=9012")
            b.Post(p & "btnModifica", p & "WcComboIdTiptermen$DropDownList1", "0", p & "cmbPerioadaArhivare", "7")
            Assert.Equal(7, CInt(Db.Scalar("SELECT perioda_archivare FROM N_TipObiectDosar WHERE id_tipobiectdosar = 9012")))
            Assert.True(IsDBNull(Db.Scalar("SELECT id_tiptermen FROM N_TipObiectDosar WHERE id_tipobiectdosar = 9012")))
            ' The complete list drops the search.
            b.Post(p & "btnListaCompleta")
            Assert.EndsWith("/obiect.aspx", b.Url)
            Assert.Contains("Număr înregistrări: <b>" & CInt(Db.Scalar("SELECT COUNT(*) FROM N_TipObiectDosar")) & "</b>", b.Html)
        Finally
            Db.Exec("DELETE FROM N_TipObiectDosar WHERE id_tipobiectdosar = 9012 DELETE FROM L_TipTermen WHERE tiptermen LIKE 'test12%'")
        End Try
    End Sub
End Class
