Imports System.Text.RegularExpressions
Imports Xunit

' The start jobs of the site (issue 6), run as a user does them over HTTP: log-in, refused log-in,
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
        Dim html As String = LogIn("admin").Html
        Assert.Matches("uxAlertsCount""[^>]*>\d+</a>", html)
        Assert.Matches("Documente de redactat: \d+, din care cu termenul depăşit: \d+", html)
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
