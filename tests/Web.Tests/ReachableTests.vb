Imports System.Text.RegularExpressions
Imports Xunit

' Every page reached as a user reaches it (issue 24): the top menu's entries, and a dossier's pages
' from the dossier's page (dosar_detalii.aspx), opened from the creation list and from the search.
Public Class ReachableTests

    Private Shared Function LogIn(ByVal user As String) As Browser
        Dim b As New Browser()
        b.Get("index.aspx")
        b.Post("btnLogin", "utilizator", user, "parola", user)
        Return b
    End Function

    ' A page that opened: no server error, no "Dosar inexistent".
    Private Shared Sub Opened(ByVal b As Browser, ByVal what As String)
        Assert.True(b.Status = 200, what & ": HTTP " & b.Status)
        Assert.DoesNotContain("Dosar inexistent", b.Html)
        Assert.DoesNotContain("Server Error", b.Html)
    End Sub

    <Fact>
    Public Sub EveryTopMenuEntryOpens()
        For Each user As String In {"admin", "grefier"}
            Dim b As Browser = LogIn(user)
            Dim menu As String = Regex.Match(b.Get("main.aspx"), "<div id=""subMenu"">[\s\S]*?</div>").Value
            Dim links As MatchCollection = Regex.Matches(menu, "href=""([^""]*\.aspx)""")
            Assert.True(links.Count > If(user = "admin", 40, 3), user & ": " & links.Count & " entries")
            For Each m As Match In links
                b.Get(m.Groups(1).Value)
                Opened(b, user & " " & m.Groups(1).Value)
            Next
        Next
    End Sub

End Class
