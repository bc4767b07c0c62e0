Imports System.Text.RegularExpressions
Imports Xunit

' The administration's users, permissions, logs, info kiosk settings, backup and data reset
' (issue 13), run as the administrator does them over HTTP, each page opened from the admin menu.
' The data of these tests uses the numbers 13xxx and the names *13*.
Public Class AdminUsersTests

    ' The administrator logged in, on the page the admin menu links under that title.
    Private Shared Function Open(ByVal title As String) As Browser
        Dim b As New Browser()
        b.Get("admin/index.aspx")
        b.Post("btnLogin", "utilizator", "admin", "parola", "admin")
        b.Get(Regex.Match(b.Html, "<a href=""([^""]*)"">" & Regex.Escape(title) & "</a>").Groups(1).Value)
        Return b
    End Function

    ' The texts of the grid's data rows (the cells of each row joined by |).
    Private Shared Function Rows(ByVal html As String, ByVal grid As String) As List(Of String)
        Dim table As String = Regex.Match(html, "<table[^>]*id=""" & grid & """[\s\S]*?</table>\s*</td>\s*</tr>\s*</table>|<table[^>]*id=""" & grid & """[\s\S]*?</table>").Value
        Dim result As New List(Of String)
        For Each r As Match In Regex.Matches(table, "<tr[^>]*onmouseover[\s\S]*?</tr>")
            result.Add(String.Join("|", Regex.Matches(r.Value, "<td[^>]*>([\s\S]*?)</td>").Cast(Of Match)().Select(Function(c) Regex.Replace(c.Groups(1).Value, "<[^>]*>", "").Trim())))
        Next
        Return result
    End Function

    <Fact>
    Public Sub ErrorLogIsFilteredAndPaged()
        ' Twelve errors of one page today and one a year before; the page filter finds 13, the date
        ' filter today's 12, ten on the first page and two on the second.
        Db.Exec("INSERT INTO Eroare_Istoric (data, ip, pagina, metoda, actiune, errmsg) SELECT DATEADD(minute, -n, GETDATE()), '10.0.13.1', 'test13.aspx', 'POST', 'A', 'e' + CAST(n AS varchar) " &
                "FROM (SELECT TOP 12 ROW_NUMBER() OVER (ORDER BY id) AS n FROM local_interfaces) x " &
                "INSERT INTO Eroare_Istoric (data, ip, pagina, metoda, actiune, errmsg) VALUES (DATEADD(year, -1, GETDATE()), '10.0.13.1', 'test13.aspx', 'GET', 'C', 'old')")
        Try
            Dim b As Browser = Open("Erori")
            b.Post("btnFilter", "ch_pagina", "on", "txbPagina", "test13")
            Assert.Contains("Număr înregistrări: <b>13</b>", b.Html)
            b.Post("btnFilter", "ch_pagina", "on", "txbPagina", "test13", "ch_data", "on")
            Assert.Contains("Număr înregistrări: <b>12</b>", b.Html)
            Assert.Equal(10, Rows(b.Html, "gvErrors").Count)
            Assert.All(Rows(b.Html, "gvErrors"), Sub(r) Assert.EndsWith("|test13.aspx|Adaugă", r))
            b.PostBack("gvErrors", "Page$2")
            Assert.Equal(2, Rows(b.Html, "gvErrors").Count)
            Assert.Contains("afişate: <b>11</b> - <b>12</b>", b.Html)
            b.Post("btnFilter", "ch_data", "on", "dpDate$date_z", "31", "dpDate$date_l", "2")
            Assert.Contains("Nu există data.", b.Html)
        Finally
            Db.Exec("DELETE FROM Eroare_Istoric WHERE pagina = 'test13.aspx'")
        End Try
    End Sub

    ' A dossier of the tests (numar 13001) and an object type of its own (13001).
    Private Shared Sub AddDossier()
        Db.Exec("INSERT INTO N_TipObiectDosar (id_tipobiectdosar, denumire, id_tipcategoriecaz) VALUES (13001, N'obiect test 13', 1) " &
                "INSERT INTO Dosar (numar, numar_national, data, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar) " &
                "VALUES (13001, '13001/2/2001', '2001-01-10', 1, 1, 1, 13001)")
    End Sub

    Private Shared Sub DeleteDossier()
        Db.Exec("DELETE FROM Dosar WHERE numar = 13001 DELETE FROM N_TipObiectDosar WHERE id_tipobiectdosar = 13001")
    End Sub

    <Fact>
    Public Sub DeletionsOfSecondaryObjectsAreFilteredByDates()
        AddDossier()
        Db.Exec("INSERT INTO SecondaryObjectsDeletionLog (DossierId, TipObiectDosar, ComplexityOfDossierBefore, ComplexityOfDossierAfter, DeletionTime, userName, ip) " &
                "SELECT id_dosar, 13001, 3, 2, d, N'Test 13', '10.0.13.2' FROM Dosar, (SELECT CONVERT(datetime, '2001-03-10T09:00:00', 126) AS d UNION ALL " &
                "SELECT CONVERT(datetime, '2001-03-20T09:00:00', 126) UNION ALL SELECT CONVERT(datetime, '2001-04-05T23:00:00', 126)) x WHERE numar = 13001")
        Try
            Dim b As Browser = Open("Ştergeri de obiecte secundare")
            b.Post("btnFilter", "WcDataFrom$date_z", "15", "WcDataFrom$date_l", "3", "WcDataFrom$date_a", "2001", "WcDataTo$date_z", "5", "WcDataTo$date_l", "4", "WcDataTo$date_a", "2001")
            Dim found As List(Of String) = Rows(b.Html, "CourtsGridView1")
            Assert.Equal(2, found.Count)
            Assert.All(found, Sub(r) Assert.StartsWith("13001/2/2001|obiect test 13|3.00|2.00|", r))
            Assert.Contains("|Test 13|10.0.13.2", found(0))
            b.Post("btnFilter", "WcDataFrom$date_z", "6", "WcDataFrom$date_l", "4", "WcDataFrom$date_a", "2001")
            Assert.Contains("Data de început trebuie să fie înaintea datei de sfârşit.", b.Html)
            b.Post("btnFilter", "WcDataFrom$date_z", "31", "WcDataFrom$date_l", "4", "WcDataFrom$date_a", "2001")
            Assert.Contains("De la data este incorectă", b.Html)
        Finally
            Db.Exec("DELETE FROM SecondaryObjectsDeletionLog WHERE TipObiectDosar = 13001")
            DeleteDossier()
        End Try
    End Sub

    <Fact>
    Public Sub InstitutesChangesAtCivilExecutionsAreFilteredByDay()
        ' Additions and changes of civil executions, logged with the bailiff's office; the filter
        ' takes the day of the chosen month and year, or the whole month.
        AddDossier()
        Db.Exec("INSERT INTO local_interfaces (nume, fisiere_asoc) VALUES (N'Executare civilă test 13', '|dosar_executare_civila.aspx|') " &
                "INSERT INTO ecris_log.dbo.LogCdms (data, id_utilizator, id_local_interfaces, id_dosar, ip, actiune, date) " &
                "SELECT x.d, p.id_personal, i.id, d.id_dosar, '10.0.13.3', x.a, 'id_dosar=1&denumire=x&birou_executor=' + x.b + '&nr=1' " &
                "FROM Personal p, local_interfaces i, Dosar d, (SELECT CONVERT(datetime, '2001-03-10T09:00:00', 126) AS d, 'A' AS a, 'Birou 13 A' AS b UNION ALL " &
                "SELECT CONVERT(datetime, '2001-04-10T09:00:00', 126), 'M', 'Birou 13 B' UNION ALL SELECT CONVERT(datetime, '2001-03-11T09:00:00', 126), 'M', 'Birou 13 C' UNION ALL " &
                "SELECT CONVERT(datetime, '2001-03-10T10:00:00', 126), 'C', 'Birou 13 D') x " &
                "WHERE p.utilizator = 'admin' AND i.nume = N'Executare civilă test 13' AND d.numar = 13001")
        Try
            Dim b As Browser = Open("Instituţii la executări civile")
            b.Post("btnFilter", "txtDay", "10", "ddlMonth", "03", "ddlYear", "2001")
            Dim found As List(Of String) = Rows(b.Html, "CourtsGridView1")
            Assert.Single(found)
            Assert.Matches("^Administrator\|Sistem\|[^|]*2001 09:00:00\|10.0.13.3\|Birou 13 A\|13001/2/2001\|A$", found(0))
            b.Post("btnFilter", "txtDay", "", "ddlMonth", "03", "ddlYear", "2001")
            Assert.Equal(2, Rows(b.Html, "CourtsGridView1").Count)
            b.Post("btnFilter", "txtDay", "31", "ddlMonth", "04", "ddlYear", "2001")
            Assert.Contains("Data este incorectă", b.Html)
        Finally
            Db.Exec("DELETE FROM ecris_log.dbo.LogCdms WHERE ip = '10.0.13.3' DELETE FROM local_interfaces WHERE nume = N'Executare civilă test 13'")
            DeleteDossier()
        End Try
    End Sub

    <Fact>
    Public Sub KioskSettingIsAddedLoadedModifiedAndDeleted()
        Try
            Dim b As Browser = Open("Infochiosc - setări")
            b.Post("btnAdauga", "txtName", "", "txtTitle", "Titlu 13", "txtDescription", "Descriere 13")
            Assert.Contains("Completaţi toate câmpurile obligatorii.", b.Html)
            Assert.Contains("<span style=""color:red;"">Numele parametru:</span>", b.Html)
            b.Post("btnAdauga", "txtName", "param13", "txtTitle", "Titlu 13", "txtDescription", "Descriere 13")
            Assert.Contains("Parametrul a fost adăugat.", b.Html)
            Dim id As String = Regex.Match(b.Html, "Settings.aspx\?id=(\d+)"">param13</a>").Groups(1).Value
            b.Get("admin/InfoKiosk/Settings.aspx?id=" & id)
            Assert.Contains("value=""Titlu 13""", b.Html)
            b.Post("btnModifica", "txtTitle", "Titlu 13 nou")
            Assert.Contains("Modificarea a fost salvat cu succes.", b.Html)
            Assert.Equal("Titlu 13 nou", Db.Scalar("SELECT titlu FROM ecris_infokiosk.dbo.v_Master_Config WHERE id_parametru = " & id))
            b.Get("admin/InfoKiosk/Settings.aspx?id=" & id)
            b.Post("btnSterge")
            Assert.Contains("Ştergerea s-a realizat cu succes.", b.Html)
            Assert.Equal(0, Db.Scalar("SELECT COUNT(*) FROM ecris_infokiosk.dbo.v_Master_Config WHERE nume_parametru = 'param13'"))
        Finally
            Db.Exec("DELETE FROM ecris_infokiosk.dbo.MasterConfig WHERE nume_parametru = 'param13'")
        End Try
    End Sub

    <Fact>
    Public Sub KioskCompetenceIsAddedLoadedModifiedAndDeleted()
        Try
            Dim b As Browser = Open("Infochiosc - competenţe")
            b.Post("btnAdauga", "txtName", "Competenţa 13", "txtDescription", " ")
            Assert.Contains("<span style=""color:red;"">Descriere:</span>", b.Html)
            b.Post("btnAdauga", "txtName", "Competenţa 13", "txtDescription", "Descriere 13")
            Assert.Contains("Parametrul a fost adăugat.", b.Html)
            Dim id As String = Regex.Match(b.Html, "Competences.aspx\?id=(\d+)"">Competenţa 13</a>").Groups(1).Value
            b.Get("admin/InfoKiosk/Competences.aspx?id=" & id)
            Assert.Contains("Descriere 13</textarea>", b.Html)
            b.Post("btnModifica", "txtDescription", "Descriere 13 nouă")
            Assert.Contains("Modificarea a fost salvat cu succes.", b.Html)
            Assert.Equal("Descriere 13 nouă", Db.Scalar("SELECT descriere FROM ecris_infokiosk.dbo.v_Competenta WHERE id_competenta = " & id))
            b.Get("admin/InfoKiosk/Competences.aspx?id=" & id)
            b.Post("btnSterge")
            Assert.Contains("Ştergerea s-a realizat cu succes.", b.Html)
            Assert.Equal(0, Db.Scalar("SELECT COUNT(*) FROM ecris_infokiosk.dbo.v_Competenta WHERE nume = N'Competenţa 13'"))
        Finally
            Db.Exec("DELETE FROM ecris_infokiosk.dbo.Competenta WHERE nume = N'Competenţa 13'")
        End Try
    End Sub
End Class
