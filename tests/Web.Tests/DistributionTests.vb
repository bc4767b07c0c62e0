Imports System.Text.RegularExpressions
Imports Xunit

' The distribution of dossiers to panels and its history (issue 14), run as a user does it over
' HTTP: the distribution terms and the excluded days (administration), the automatic
' distribution, the manual assignments, the allocations without a first hearing, the histories
' and the daily situation. The data of these tests is numbered 14xxx and named "T14".
Public Class DistributionTests

    Private Shared Function LogIn(ByVal user As String, Optional ByVal page As String = "index.aspx") As Browser
        Dim b As New Browser()
        b.Get(page)
        b.Post("btnLogin", "utilizator", user, "parola", user)
        Return b
    End Function

    <Fact>
    Public Sub AdministratorAddsModifiesAndDeletesADistributionTerm()
        ' A term is refused when it starts after it stops, and while a dossier has it.
        Dim b As Browser = LogIn("admin", "admin/index.aspx")
        Try
            Assert.Contains(">Urgent</a>", b.Get("admin/termen_distribuire.aspx"))
            b.Post("btnAdauga", "actiune", "adauga", "nume", "T14 termen", "zile_start", "20", "zile_stop", "5")
            Assert.Contains("Numărul zilelor de start poate fi doar mai mic decât numărul zilelor de stop.", b.Html)
            b.Post("btnAdauga", "actiune", "adauga", "nume", "T14 termen", "zile_start", "5", "zile_stop", "20")
            Assert.Contains("Tipul de termen a fost adăugat.", b.Html)
            Dim id As String = Regex.Match(b.Html, "id_tiptermen=(\d+)"">T14 termen</a>").Groups(1).Value
            Assert.Contains("name=""zile_stop"" value=""20""", b.Get("admin/termen_distribuire.aspx?id_tiptermen=" & id))
            b.Post("btnModifica", "actiune", "modifica", "nume", "T14 termen nou", "zile_stop", "30")
            Assert.Contains("Tipul de termen a fost modificat.", b.Html)
            Assert.Equal(30, CInt(Db.Scalar("SELECT zile_stop FROM L_TipTermen WHERE tiptermen = 'T14 termen nou'")))
            Db.Exec("INSERT INTO Dosar (numar_national, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual, id_tiptermen) VALUES ('14001/2/2099', 1, 1, 1, " & id & ")")
            b.Get("admin/termen_distribuire.aspx?id_tiptermen=" & id)
            b.Post("btnSterge", "actiune", "sterge")
            Assert.Contains("Ştergerea a eşuat.", b.Html)
            Db.Exec("DELETE FROM Dosar WHERE numar_national = '14001/2/2099'")
            b.Post("btnSterge", "actiune", "sterge")
            Assert.Contains("Înregistrarea a fost ştearsă din baza de date.", b.Html)
            Assert.DoesNotContain("T14 termen", b.Html)
        Finally
            Db.Exec("DELETE FROM Dosar WHERE numar_national = '14001/2/2099' DELETE FROM L_TipTermen WHERE tiptermen LIKE 'T14%'")
        End Try
    End Sub

    <Fact>
    Public Sub AdministratorExcludesADayFromDistribution()
        ' A day is excluded once; the form checks the date and the reason.
        Dim b As Browser = LogIn("admin", "admin/index.aspx")
        Dim day As String() = {"dpDate$date_z", "25", "dpDate$date_l", "12", "dpDate$date_a", "2099"}
        Try
            b.Get("admin/excludeddistributiondays.aspx")
            b.Post("btnAdd")
            Assert.Contains("Data nu este validă.Motivul trebuie să aibă între 1 şi 200 de caractere.", b.Html)
            b.Post("btnAdd", day.Concat({"txaReason", "T14 Crăciun"}).ToArray())
            Assert.Contains("Adăugare reuşită.", b.Html)
            Assert.Contains(">25/12/2099</a>", b.Html)
            b.Post("btnAdd", day.Concat({"txaReason", "T14 alt motiv"}).ToArray())
            Assert.Contains("Ziua este deja exclusă de la repartizare.", b.Html)
            b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*lbDate)&#39;,&#39;&#39;\)"">25/12/2099").Groups(1).Value, "")
            Assert.Contains("T14 Crăciun</textarea>", b.Html)
            Assert.Contains("value=""2099"" name=""dpDate$date_a""", b.Html)
            b.Post("btnModify", "txaReason", "T14 Crăciunul")
            Assert.Contains("Modificare reuşită.", b.Html)
            Assert.Equal("T14 Crăciunul", Db.Scalar("SELECT Reason FROM ExcludedDistributionDays WHERE ExcludedDay = '20991225'"))
            b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*lbDate)&#39;,&#39;&#39;\)"">25/12/2099").Groups(1).Value, "")
            b.Post("btnDelete")
            Assert.Contains("Ştergere reuşită.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM ExcludedDistributionDays WHERE Reason LIKE 'T14%'")))
        Finally
            Db.Exec("DELETE FROM ExcludedDistributionDays WHERE Reason LIKE 'T14%'")
        End Try
    End Sub
End Class
