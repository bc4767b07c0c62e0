Imports System.Text.RegularExpressions
Imports Xunit

' The start jobs of the site, run as a user does them over HTTP: log-in, refused log-in,
' the log-in check, the main page (133), the menus, refused access, change of department, log-out,
' the error page and request validation (global.asax).
Public Class WebTests

    Private Shared Function LogIn(ByVal user As String, Optional ByVal password As String = Nothing, Optional ByVal page As String = "index.aspx") As Browser
        Dim b As New Browser()
        b.Get(page)
        b.Post("btnLogin", "utilizator", user, "parola", If(password, user))
        Return b
    End Function

    <Fact>
    Public Sub LogInOpensTheMainPageWithTheUsersMenu()
        Dim b As Browser = LogIn("grefier")
        Assert.EndsWith("/main.aspx", b.Url)
        ' The menu holds only the pages the user's groups may read.
        b.Get("Default.aspx")
        Assert.Contains(">Căutare dosare</a>", b.Html)
        Assert.DoesNotContain(">Dosar nou</a>", b.Html)
        Assert.Contains(">Dosar nou</a>", LogIn("admin").Get("Default.aspx"))
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        ' The password's case counts.
        Dim b As Browser = LogIn("grefier", "Grefier")
        Assert.EndsWith("/index.aspx", b.Url)
        Assert.Contains("Utilizator sau parolă incorecte.", b.Html)
        b.Get("Default.aspx")
        Assert.EndsWith("/index.aspx", b.Url)
    End Sub

    <Fact>
    Public Sub PageWithoutLogInGoesToLogIn()
        Dim b As New Browser()
        b.Get("main.aspx")
        Assert.EndsWith("/index.aspx", b.Url)
        Assert.Contains("name=""btnLogin""", b.Html)
    End Sub

    <Fact>
    Public Sub MainPageShowsTheCounts()
        ' A dossier of the first department, heard today, with a decision the administrator drafts.
        Dim db As New System.Data.SqlClient.SqlConnection("Data Source=127.0.0.1,1433;Initial Catalog=ecris_cdms_2007;User ID=ecris;Password=ecris;Encrypt=False")
        db.Open()
        Dim cmd As New System.Data.SqlClient.SqlCommand(
            "DECLARE @d int, @s int " &
            "INSERT INTO Dosar (numar, numar_national, data, data_initiala, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, obiectdosar, automat, data_repartizare, creator) " &
            "SELECT 9999, '9999/' + CAST(id AS varchar) + '/' + CAST(YEAR(GETDATE()) AS varchar), GETDATE(), GETDATE(), 1, 2, 1, 1, N'contract de împrumut', 1, GETDATE(), 1 FROM Institutie WHERE curenta = 1 " &
            "SET @d = SCOPE_IDENTITY() " &
            "INSERT INTO Dosar_Registru_Unic (numar_national, an, id_dosar) VALUES (9999, YEAR(GETDATE()), @d) " &
            "INSERT INTO Sedinta (data, id_complet, id_departament, ora) VALUES (CONVERT(datetime, CONVERT(varchar(10), GETDATE(), 120), 120), 1, 1, '09:00') " &
            "SET @s = SCOPE_IDENTITY() " &
            "INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar) VALUES (@s, @d) " &
            "INSERT INTO Document (id_dosar, id_departament, id_tipdocument, numar, numar_int, data, id_personal_redactare) " &
            "SELECT @d, 1, 1, '1', 1, GETDATE(), id_personal FROM Personal WHERE utilizator = 'admin'", db)
        cmd.ExecuteNonQuery()
        Try
            Dim html As String = LogIn("admin").Html
            Assert.Matches("uxAlertsCount""[^>]*>0</a>", html)
            Assert.Contains("Documente de redactat: 1, din care cu termenul depăşit: 0", html)
            ' The dossier's date, day first (the site runs in the courts' culture).
            Assert.Matches("9999/\d+/" & Date.Today.Year & "</td><td>[^<]*</td><td>" & Regex.Escape(Date.Today.ToString("dd.MM.yyyy")), html)
            Assert.Matches("contract de (î|&#238;)mprumut", html)
        Finally
            cmd.CommandText = "DELETE FROM Document WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar = 9999) " &
                "DELETE FROM Sedinta_Dosar WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar = 9999) " &
                "DELETE FROM Sedinta WHERE id_sedinta NOT IN (SELECT id_sedinta FROM Sedinta_Dosar) " &
                "DELETE FROM Dosar_Registru_Unic WHERE numar_national = 9999 DELETE FROM Dosar WHERE numar = 9999"
            cmd.ExecuteNonQuery()
            db.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AccessWithoutRightsIsRefused()
        ' The administration takes only the administrator's function.
        Dim b As Browser = LogIn("grefier", page:="admin/index.aspx")
        Assert.EndsWith("/admin/index.aspx", b.Url)
        Assert.Contains("Nu aveţi drepturi de administrare.", b.Html)
        ' The clerk has no configuration in the second department: the page is refused (code 105).
        b = LogIn("grefier")
        b.Get("main.aspx?ch_action=set&id_dep=2")
        Assert.Contains("departamentului/compartimentului curent", b.Html)
        Assert.Contains("(Cod intern de eroare: 105)", b.Html)
        Assert.DoesNotContain("Documente de redactat", b.Html)
    End Sub

    <Fact>
    Public Sub ChangeOfDepartmentStaysInTheSession()
        Dim b As Browser = LogIn("grefier")
        b.Get("Default.aspx?ch_action=set&id_dep=2")
        Assert.DoesNotContain(">Căutare dosare</a>", b.Html)
        b.Get("Default.aspx")
        Assert.DoesNotContain(">Căutare dosare</a>", b.Html)
        Assert.Contains(">Start</a>", b.Html)
        b.Get("Default.aspx?ch_action=set&id_dep=1")
        Assert.Contains(">Căutare dosare</a>", b.Html)
    End Sub

    <Fact>
    Public Sub LogOutEndsTheSession()
        Dim b As Browser = LogIn("grefier")
        Assert.Contains("href='logout.aspx'>Ieşire</a>", b.Get("Default.aspx"))
        b.Get("logout.aspx")
        Assert.EndsWith("/index.aspx", b.Url)
        b.Get("Default.aspx")
        Assert.EndsWith("/index.aspx", b.Url)
    End Sub

    <Fact>
    Public Sub AdministratorAddsAndModifiesAUser()
        ' The staff administration (137): the list, a person added through the form, loaded and
        ' given another password; the user logs in with it.
        Dim b As Browser = LogIn("admin", page:="admin/index.aspx")
        Assert.EndsWith("/admin/personal.aspx", b.Url)
        Assert.Contains(">Ionescu Maria</a></td><td>grefier</td>", b.Html)
        Dim fields() As String = {"nume", "Test", "prenume", "Ana", "id_departament", "1", "utilizator", "test137", "id_functie", "3", "activ", "on", "parola", "p1"}
        Try
            b.Post("btnAdd", fields.Concat({"cf_parola", "p2", "actiune", "adauga"}).ToArray())
            Assert.Contains("Sunt diferenţe între câmpul PAROLĂ şi câmpul CONFIRMARE PAROLĂ.", b.Html)
            b.Post("btnAdd", fields.Concat({"cf_parola", "p1", "actiune", "adauga"}).ToArray())
            Assert.Contains("Persoana a fost adăugată.", b.Html)
            Dim id As String = Regex.Match(b.Get("admin/personal.aspx"), "id_persoana_crt=(\d+)"">Test Ana</a>").Groups(1).Value
            Assert.Contains("name=""utilizator"" value=""test137""", b.Get("admin/personal.aspx?id_persoana_crt=" & id))
            fields(13) = "p3"
            b.Post("btnModify", fields.Concat({"cf_parola", "p3", "actiune", "modifica", "id_persoana_crt", id}).ToArray())
            Assert.Contains("Informaţiile despre persoană au fost modificate.", b.Html)
            Assert.EndsWith("/index.aspx", LogIn("test137", "p1").Url)
            Assert.EndsWith("/main.aspx", LogIn("test137", "p3").Url)
        Finally
            Using db As New System.Data.SqlClient.SqlConnection("Data Source=127.0.0.1,1433;Initial Catalog=ecris_cdms_2007;User ID=ecris;Password=ecris;Encrypt=False")
                db.Open()
                Dim cmd As New System.Data.SqlClient.SqlCommand("DELETE FROM Sesiune WHERE id_personal IN (SELECT id_personal FROM Personal WHERE utilizator = 'test137') DELETE FROM Personal WHERE utilizator = 'test137'", db)
                cmd.ExecuteNonQuery()
            End Using
        End Try
    End Sub

    <Fact>
    Public Sub ErrorPageShowsTheMessageEncoded()
        Assert.Contains("<span id=""lblEroare"">Mesaj &amp; test</span>", New Browser().Get("error.aspx?e=Mesaj+%26+test"))
    End Sub

    <Fact>
    Public Sub ScriptInAFormGoesToTheErrorPage()
        Dim b As New Browser()
        b.Get("index.aspx")
        b.Post("btnLogin", "utilizator", "<script>alert(1)</script>", "parola", "x")
        Assert.Contains("/error.aspx?e=", b.Url)
        Assert.Contains("Au fost detectate caractere invalide", b.Html)
    End Sub
End Class
