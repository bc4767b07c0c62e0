Imports System.Text.RegularExpressions
Imports Xunit

' The administration's users, permissions, logs, info kiosk settings, backup and data reset,
' run as the administrator does them over HTTP, each page opened from the admin menu.
' The data of these tests uses the numbers 13xxx and the names *13*.
Public Class AdminUsersTests

    ' The administrator logged in, on the page the admin menu links under that title.
    Private Shared Function Open(ByVal title As String) As Browser
        Dim b As New Browser()
        b.Get("admin/index.aspx")
        b.Post("btnLogin", "utilizator", "admin", "parola", "admin")
        b.Get(Regex.Match(b.Html, "<a href=[""']([^""']*)[""']>" & Regex.Escape(title) & "</a>").Groups(1).Value)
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
            Assert.All(Rows(b.Html, "gvErrors"), Sub(r) Assert.Matches("^\d+\|" & Regex.Escape(Date.Today.ToString("dd.MM.yyyy")) & " .*\|test13.aspx\|Adaugă$", r))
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
            Assert.All(found, Sub(r) Assert.StartsWith("13001/2/2001|obiect test 13|3,00|2,00|", r))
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

    ' The date boxes of a wcDateInput (name prefix) filled with a date.
    Private Shared Function DateBoxes(ByVal prefix As String, ByVal d As Date) As String()
        Return {prefix & "$date_z", d.Day.ToString(), prefix & "$date_l", d.Month.ToString(), prefix & "$date_a", d.Year.ToString()}
    End Function

    ' Operations in the log of the administrator (department 1) on a page (files as local_interfaces
    ' holds them), dated by the SQL expression data, from the test's address ip.
    Private Shared Sub LogOperations(ByVal count As Integer, ByVal files As String, ByVal data As String, ByVal actiune As String, ByVal ip As String, Optional ByVal form As String = "")
        Db.Exec("INSERT INTO ecris_log.dbo.LogCdms (data, id_department, id_utilizator, id_local_interfaces, ip, metoda, actiune, date, autorizare) " &
                "SELECT " & data & ", 1, p.id_personal, i.id, '" & ip & "', 'POST', '" & actiune & "', '" & form & "', 1 FROM Personal p, local_interfaces i, " &
                "(SELECT TOP " & count & " ROW_NUMBER() OVER (ORDER BY id) AS n FROM local_interfaces) x WHERE p.utilizator = 'admin' AND i.fisiere_asoc = '" & files & "'")
    End Sub

    <Fact>
    Public Sub OperationLogOfTheLastYearIsFilteredAndPaged()
        ' Twelve changes on the staff page today, a reading of the errors page and a change three
        ' days ago, all from one address.
        LogOperations(12, "|personal.aspx|", "DATEADD(minute, -n, GETDATE())", "M", "10.0.13.4")
        LogOperations(1, "|errors.aspx|", "GETDATE()", "C", "10.0.13.4")
        LogOperations(1, "|personal.aspx|", "DATEADD(day, -3, GETDATE())", "M", "10.0.13.4")
        Try
            Dim b As Browser = Open("Operaţii")
            Dim today() As String = DateBoxes("dpDateFrom", Date.Today).Concat({"txbIP", "10.0.13.4"}).ToArray()
            b.Post("btnFilter", today)
            Assert.Contains("Număr înregistrări: <b>13</b>", b.Html)
            b.Post("btnFilter", today.Concat({"ddlInterfaces", CStr(Db.Scalar("SELECT id FROM local_interfaces WHERE fisiere_asoc = '|personal.aspx|'"))}).ToArray())
            Assert.Contains("Număr înregistrări: <b>12</b>", b.Html)
            Assert.Matches("^[^|]*\|Administrator Sistem\|Secţia I civilă\|Administrare - personal\|Modifică\|10.0.13.4\|", Rows(b.Html, "gvLog")(0))
            b.PostBack("gvLog", "Page$2")
            Assert.Equal(2, Rows(b.Html, "gvLog").Count)
            b.Post("btnFilter", today.Concat({"ddlInterfaces", "", "ddlUtilizator", CStr(Db.Scalar("SELECT id_personal FROM Personal WHERE utilizator = 'grefier'"))}).ToArray())
            Assert.Contains("Nu există informaţii despre operaţiile efectuate în perioada specificată.", b.Html)
            ' A dossier number that no dossier has finds nothing, not every operation.
            b.Post("btnFilter", today.Concat({"ddlUtilizator", "", "txbDosar", "99999/9/2099"}).ToArray())
            Assert.Empty(Rows(b.Html, "gvLog"))
            b.Post("btnFilter", DateBoxes("dpDateFrom", Date.Today.AddYears(-2)))
            Assert.Contains("Nu există o data valida.", b.Html)
        Finally
            Db.Exec("DELETE FROM ecris_log.dbo.LogCdms WHERE ip = '10.0.13.4'")
        End Try
    End Sub

    <Fact>
    Public Sub OperationLogOfAnArchivedMonthIsReadFromItsTable()
        ' SyncronizeLog moves the operations of March 2001 into their month's table.
        LogOperations(2, "|personal.aspx|", "DATEADD(hour, n, CONVERT(datetime, '2001-03-05', 120))", "M", "10.0.13.5")
        Db.Exec("EXEC ecris_log.dbo.SyncronizeLog")
        Try
            Dim b As Browser = Open("Operaţii")
            Assert.Contains("Data ultimei sincronizări: <b>", b.Html)
            b.Post("btnFilter", "dpOldDateFrom$date_l", "03", "dpOldDateFrom$date_a", "2001", "txbIP", "10.0.13.5")
            Assert.Contains("Număr înregistrări: <b>2</b>", b.Html)
            b.Post("btnFilter", "dpOldDateFrom$date_l", "5", "dpOldDateFrom$date_a", "2001")
            Assert.Contains("Nu există tabela 'ecris_log.dbo.LogCdms200105' in baza de date.", b.Html)
        Finally
            Db.Exec("DROP TABLE ecris_log.dbo.LogCdms200103 DELETE FROM ecris_log.dbo.ArchiveInfo")
        End Try
    End Sub

    Private Shared Function LogInAs(ByVal user As String, ByVal password As String) As Browser
        Dim b As New Browser()
        b.Get("index.aspx")
        b.Post("btnLogin", "utilizator", user, "parola", password)
        Return b
    End Function

    Private Shared Sub DeleteUser(ByVal user As String)
        Db.Exec("DELETE FROM local_personal_groups WHERE id_personal_cfg IN (SELECT c.id FROM local_personal_cfg c INNER JOIN Personal p ON p.id_personal = c.id_personal WHERE p.utilizator = '" & user & "') " &
                "DELETE FROM local_personal_cfg WHERE id_personal IN (SELECT id_personal FROM Personal WHERE utilizator = '" & user & "') " &
                "DELETE FROM Sesiune WHERE id_personal IN (SELECT id_personal FROM Personal WHERE utilizator = '" & user & "') DELETE FROM Personal WHERE utilizator = '" & user & "'")
    End Sub

    ' The group page's form of an opened group, given to a person (in his own department).
    Private Shared Sub GiveGroup(ByVal b As Browser, ByVal group As String, ByVal user As String)
        b.Get(Regex.Match(b.Html, "<a href=""([^""]*)"">Grupuri de permisiuni</a>").Groups(1).Value)
        b.Get("admin/" & Regex.Match(b.Html, "href=""(grup_permisiuni.aspx\?id_grup=\d+)"">" & group & "</a>").Groups(1).Value)
        b.Post("btnSalveaza", "actiune", "modifica", "id_personal", CStr(Db.Scalar("SELECT id_personal FROM Personal WHERE utilizator = '" & user & "'")))
    End Sub

    <Fact>
    Public Sub UserAddedAndGivenAGroupReachesItsPages()
        ' A clerk added at the staff page (137) has no rights until the group page (085) gives him
        ' the clerks' group; his next log-in shows the dossier search.
        Try
            Dim b As Browser = Open("Start")
            b.Post("btnAdd", "nume", "Test", "prenume", "Treisprezece", "id_departament", "1", "utilizator", "test13", "parola", "p13", "cf_parola", "p13", "id_functie", "3", "activ", "on", "actiune", "adauga")
            Assert.Contains("Persoana a fost adăugată.", b.Html)
            Assert.DoesNotContain(">Căutare dosare</a>", LogInAs("test13", "p13").Get("Default.aspx"))
            GiveGroup(b, "Grefieri", "test13")
            Assert.Contains("Grupul a fost salvat.", b.Html)
            Assert.Contains("Test Treisprezece (Secţia I civilă)<br />", b.Html)
            Assert.Contains(">Căutare dosare</a>", LogInAs("test13", "p13").Get("Default.aspx"))
        Finally
            DeleteUser("test13")
        End Try
    End Sub

    <Fact>
    Public Sub GroupIsAddedWithTheRightsTickedAndAWholeColumn()
        Dim search As String = CStr(Db.Scalar("SELECT id FROM local_interfaces WHERE fisiere_asoc = '|Dosar_cautare.aspx|'"))
        Try
            Dim b As Browser = Open("Grupuri de permisiuni")
            b.Post("btnAdauga", "actiune", "adauga", "nume", "Grefieri")
            Assert.Contains("Există deja un grup cu numele Grefieri.", b.Html)
            b.Post("btnAdauga", "actiune", "adauga", "nume", " ")
            Assert.Contains("Numele grupului nu conţine nici un caracter.", b.Html)
            b.Post("btnAdauga", "actiune", "adauga", "nume", "Grup 13", "descriere", "Citire 13", "p" & search & "C", "on", "p" & search & "A", "on", "verticala_5", "on")
            Assert.Contains("Grupul a fost salvat.", b.Html)
            Dim count As Object = Db.Scalar("SELECT COUNT(*) FROM local_interfaces WHERE admin = 0")
            Assert.Matches(">Grup 13</a></td><td>Citire 13</td><td>" & count & "</td>", b.Html)
            Dim rights As Data.DataTable = Db.Table("SELECT gi.id_interface, gi.permisiuni FROM local_groups_interfaces gi INNER JOIN local_groups g ON g.id = gi.id_grup WHERE g.nume_grup = N'Grup 13'")
            Assert.Equal("CAT", rights.Select("id_interface = " & search)(0)("permisiuni"))
            Assert.All(rights.Select("id_interface <> " & search), Sub(r) Assert.Equal("T", r("permisiuni")))
            ' Opened again, the ticks come back; an interface without ticks leaves the group.
            b.Get("admin/" & Regex.Match(b.Html, "href=""(grup_permisiuni.aspx\?id_grup=\d+)"">Grup 13</a>").Groups(1).Value)
            Assert.Contains("name=""p" & search & "A"" checked", b.Html)
            b.Post("btnSalveaza", "actiune", "modifica", "p" & search & "C", Nothing, "p" & search & "A", Nothing, "p" & search & "T", Nothing)
            Assert.Matches(">Grup 13</a></td><td>Citire 13</td><td>" & (count - 1) & "</td>", b.Html)
        Finally
            Db.Exec("DELETE FROM local_groups_interfaces WHERE id_grup IN (SELECT id FROM local_groups WHERE nume_grup = N'Grup 13') DELETE FROM local_groups WHERE nume_grup = N'Grup 13'")
        End Try
    End Sub

    <Fact>
    Public Sub UsersLogShowsChangesOfUsersAndOfTheirRights()
        ' A user changed at the staff page and given a group: both are in the users' log with the
        ' person, his department and whether his rights changed; a reading is not.
        Db.Exec("INSERT INTO Personal (nume, prenume, id_departament, utilizator, parola, id_functie, activ) VALUES (N'Test', N'Paisprezece', 2, 'test13b', 'x', 3, 1)")
        Dim since As Object = Db.Scalar("SELECT ISNULL(MAX(id), 0) FROM ecris_log.dbo.LogCdms")
        Try
            Dim b As Browser = Open("Start")
            Dim id As String = CStr(Db.Scalar("SELECT id_personal FROM Personal WHERE utilizator = 'test13b'"))
            b.Get("admin/personal.aspx?id_persoana_crt=" & id)
            b.Post("btnModify", "telefon", "13", "actiune", "modifica", "id_persoana_crt", id)
            Assert.Contains("Informaţiile despre persoană au fost modificate.", b.Html)
            GiveGroup(b, "Grefieri", "test13b")
            b.Get(Regex.Match(b.Html, "<a href=""([^""]*)"">Utilizatori</a>").Groups(1).Value)
            b.Post("btnFilter", DateBoxes("dpDateFrom", Date.Today).Concat({"ddlPersonal", id}).ToArray())
            Dim found As List(Of String) = Rows(b.Html, "gvUserLog")
            Assert.Equal(2, found.Count)
            Assert.Contains(found, Function(r) Regex.IsMatch(r, "\|Administrator Sistem\|Secţia I civilă\|Administrare - personal\|M\|Test Paisprezece\|Secţia penală\|on\|NU\|"))
            Assert.Contains(found, Function(r) Regex.IsMatch(r, "\|Administrare - grupuri de permisiuni\|M\|Test Paisprezece\|&nbsp;\|&nbsp;\|DA\|"))
            ' The export gives the rows shown, with what was read from their forms.
            Assert.Contains("afisare_pagina('../export/export_sql_csv.aspx')", b.Html)
            Dim csv As String = b.Get("export/export_sql_csv.aspx")
            Assert.Contains("""fullname"",""PersonalDepartment"",""Activ"",""IsSecurity""", csv)
            Assert.Equal(2, Regex.Matches(csv, """" & id & """,""Test Paisprezece"",").Count)
            b.Get("admin/log_users.aspx")
            b.Post("btnFilter", DateBoxes("dpDateFrom", Date.Today).Concat({"ddlPersonal", id, "ddlAction", "S"}).ToArray())
            Assert.Contains("Nu există informaţii despre operaţiile efectuate în perioada specificată.", b.Html)
            b.Post("btnFilter", "dpOldDateFrom$date_l", "5", "dpOldDateFrom$date_a", "2001")
            Assert.Contains("Nu există tabela 'ecris_log.dbo.LogCdms200105' in baza de date.", b.Html)
            ' An archived month: a change of March 2001, moved to its table.
            LogOperations(1, "|personal.aspx|", "CONVERT(datetime, '2001-03-05', 120)", "M", "10.0.13.6", "id_persoana_crt=" & id & "&id_departament=2&activ=&")
            Db.Exec("EXEC ecris_log.dbo.SyncronizeLog")
            b.Post("btnFilter", "dpOldDateFrom$date_l", "3", "dpOldDateFrom$date_a", "2001", "ddlPersonal", id, "ddlAction", "")
            Assert.Matches("\|Administrare - personal\|M\|Test Paisprezece\|Secţia penală\|&nbsp;\|NU\|10.0.13.6$", Rows(b.Html, "gvUserLog").Single())
        Finally
            DeleteUser("test13b")
            Db.Exec("DELETE FROM ecris_log.dbo.LogCdms WHERE id > " & since & " IF OBJECT_ID('ecris_log.dbo.LogCdms200103', 'U') IS NOT NULL DROP TABLE ecris_log.dbo.LogCdms200103 DELETE FROM ecris_log.dbo.ArchiveInfo")
        End Try
    End Sub

    ' The checkout, the site's working folder (the tests run in tests/Web.Tests/bin/Debug/net48).
    Private Shared ReadOnly Checkout As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", ".."))

    <Fact>
    Public Sub BackupWritesBothDatabasesIntoTheConfiguredFolder()
        ' The folder db_backup_location (.run/backup/, from the checkout, where the site and the tests
        ' run) gets a copy of the courts database and of the log database.
        Dim b As Browser = Open("Copie de siguranţă")
        b.Post("btnBackup", "txbUsername", "", "txbPassword", "")
        Assert.Contains("Completaţi utilizatorul.", b.Html)
        Assert.DoesNotContain("Backing up", b.Html)
        b.Post("btnBackup", "txbUsername", "ecris", "txbPassword", "ecris")
        Dim files As List(Of String) = Regex.Matches(b.Html, "<b>Backing up Ecris courts (?:Log )?database to ([^<]*)</b>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        Try
            Assert.Equal(2, files.Count)
            Assert.Matches("^\.run/backup/ecris_cdms_2007_\d{12}\.bak$", files(0))
            Assert.Matches("^\.run/backup/Ecris_Log_\d{12}\.bak$", files(1))
            Assert.Equal(2, Regex.Matches(b.Html, "BACKUP DATABASE successfully processed \d+ pages.").Count)
            Assert.Contains("CREATE TABLE ecris_cdms_2007.personal", IO.File.ReadAllText(IO.Path.Combine(Checkout, files(0))))
            Assert.Contains("CREATE TABLE ecris_log.logcdms", IO.File.ReadAllText(IO.Path.Combine(Checkout, files(1))))
        Finally
            files.ForEach(Sub(f) IO.File.Delete(IO.Path.Combine(Checkout, f)))
        End Try
    End Sub

    <Fact>
    Public Sub BackupWaitsForAnExistingFolder()
        Dim folder As String = IO.Path.Combine(Checkout, ".run", "backup")
        IO.Directory.Move(folder, folder & "13")
        Try
            Dim b As Browser = Open("Copie de siguranţă")
            Assert.Contains("Vă rugăm să definiţi iniţial parametrii pentru copia de siguranţă", b.Html)
            Assert.Matches("name=""btnBackup""[^>]*disabled", b.Html)
        Finally
            IO.Directory.Move(folder & "13", folder)
        End Try
    End Sub

    <Fact>
    Public Sub PanelDateIsCalculatedAndReset()
        ' A panel with a dossier on its hearing in two days and one in ten: its date set five days
        ' on leaves the first dossier before it; the calculation shows it, the change sets it.
        AddDossier()
        Db.Exec("INSERT INTO Dosar (numar, numar_national, data, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual) VALUES (13002, '13002/2/2001', '2001-01-10', 1, 1, 1) " &
                "INSERT INTO Complet (nume, id_departament) VALUES (N'Complet 13', 1) " &
                "INSERT INTO Sedinta (data, id_complet, id_departament) SELECT DATEADD(day, x.n, CONVERT(datetime, CONVERT(varchar(10), GETDATE(), 120), 120)), c.id_complet, 1 " &
                "FROM Complet c, (SELECT 2 AS n UNION ALL SELECT 10) x WHERE c.nume = N'Complet 13' " &
                "INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar) SELECT s.id_sedinta, d.id_dosar FROM Sedinta s INNER JOIN Complet c ON c.id_complet = s.id_complet, Dosar d " &
                "WHERE c.nume = N'Complet 13' AND d.numar = CASE WHEN s.data < DATEADD(day, 5, GETDATE()) THEN 13001 ELSE 13002 END")
        Dim id As String = CStr(Db.Scalar("SELECT id_complet FROM Complet WHERE nume = N'Complet 13'"))
        Dim day = Function(n As Integer) Date.Today.AddDays(n).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
        Try
            Dim b As Browser = LogInAs("admin", "admin")
            b.Get(Regex.Match(b.Get("Default.aspx"), "<a href=""([^""]*)"">Resetare dată complet</a>").Groups(1).Value)
            Assert.Contains("Complet 13|Secţia I civilă|" & day(0) & "|2|2", Rows(b.Html, "gvSearchResults"))
            b.Get("reset_data_complet.aspx?id_complet=" & id)
            b.Post(Nothing, "actiune", "calculeaza", "numar_zile", "5")
            Assert.Contains("Calcul efectuat", b.Html)
            Assert.Contains("<p>Data disponibilă: " & day(5) & "</p><p>Dosare: 13001/2/2001</p>", b.Html)
            Assert.IsType(Of DBNull)(Db.Scalar("SELECT data_disponibil FROM Complet WHERE id_complet = " & id))
            b.Post(Nothing, "actiune", "modifica", "numar_zile", "5")
            Assert.Contains("Complet 13|Secţia I civilă|" & day(5) & "|2|2", Rows(b.Html, "gvSearchResults"))
            b.Post(Nothing, "actiune", "modifica", "numar_zile", "25")
            Assert.Contains("Numar de zile trebuie sa fie mai mic decat 20", b.Html)
            b.Get("reset_data_complet.aspx")
            b.Post(Nothing, "actiune", "calculeaza", "numar_zile", "5")
            Assert.Contains("Alegeti un complet pentru care sa vizualizati modificarea informatiilor", b.Html)
            Assert.Contains("Nu aveţi permisiunea de a accesa această interfaţă", LogInAs("grefier", "grefier").Get("reset_data_complet.aspx"))
        Finally
            Db.Exec("DELETE FROM Sedinta_Dosar WHERE id_sedinta IN (SELECT id_sedinta FROM Sedinta WHERE id_complet = " & id & ") DELETE FROM Sedinta WHERE id_complet = " & id &
                    " DELETE FROM Complet WHERE id_complet = " & id & " DELETE FROM Dosar WHERE numar = 13002")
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
