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

    ' A panel of the first department, with the most complexity one hearing of it may take.
    Private Shared Function Panel(ByVal name As String, ByVal maxComplexity As Integer) As Long
        Db.Exec("INSERT INTO Complet (nume, id_departament, complexitate_cumulata) VALUES (N'" & name & "', 1, " & maxComplexity & ")")
        Return CLng(Db.Scalar("SELECT MAX(id_complet) FROM Complet WHERE nume = N'" & name & "'"))
    End Function

    ' A hearing of the panel, days from today.
    Private Shared Function Hearing(ByVal panelId As Long, ByVal days As Integer) As Long
        Db.Exec("INSERT INTO Sedinta (data, id_complet, id_departament, ora) VALUES (CONVERT(datetime, CONVERT(varchar(10), DATEADD(day, " & days & ", GETDATE()), 120), 120), " & panelId & ", 1, '09:00')")
        Return CLng(Db.Scalar("SELECT MAX(id_sedinta) FROM Sedinta WHERE id_complet = " & panelId))
    End Function

    ' A dossier of the first department waiting for the automatic distribution.
    Private Shared Function Dossier(ByVal number As String, ByVal term As Integer, ByVal complexity As Integer) As Long
        Db.Exec("INSERT INTO Dosar (numar_national, numar_chr, data, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, automat, id_tiptermen, complexitate) " &
                "VALUES ('" & number & "', '" & number & "', GETDATE(), 1, 1, 1, 1, 1, " & term & ", " & complexity & ")")
        Return CLng(Db.Scalar("SELECT id_dosar FROM Dosar WHERE numar_national = '" & number & "'"))
    End Function

    ' Takes away the dossiers numbered like, their hearings and allocations, and the panels named like.
    Private Shared Sub Clean(ByVal numbers As String, ByVal panels As String)
        Dim d As String = "(SELECT id_dosar FROM Dosar WHERE numar_national LIKE '" & numbers & "')"
        Db.Exec("DELETE FROM Sedinta_Dosar WHERE id_dosar IN " & d & " DELETE FROM DosareAlocateComplet WHERE DosarId IN " & d &
                " DELETE FROM DosareAlocateCompletIstoric WHERE id_dosar IN " & d & " DELETE FROM Dosar_Repartizare_Sedinta WHERE id_dosar IN " & d &
                " DELETE FROM Dosar_Repartizare_Sedinta_Istoric WHERE id_dosar IN " & d & " DELETE FROM Department_Movement WHERE id_dosar IN " & d &
                " DELETE FROM Dosar WHERE numar_national LIKE '" & numbers & "'" &
                " DELETE FROM Sedinta_Dosar WHERE id_sedinta IN (SELECT id_sedinta FROM Sedinta WHERE id_complet IN (SELECT id_complet FROM Complet WHERE nume LIKE N'" & panels & "'))" &
                " DELETE FROM Sedinta WHERE id_complet IN (SELECT id_complet FROM Complet WHERE nume LIKE N'" & panels & "')" &
                " DELETE FROM Complet WHERE nume LIKE N'" & panels & "'")
    End Sub

    <Fact>
    Public Sub AutomaticDistributionAsksBeforeAPanelIsOverloaded()
        ' Three urgent dossiers of complexity 6 and a hearing in three days of a panel that takes
        ' 10: the first goes on it, the second is put on it when the user accepts the excess, the
        ' third is postponed 7 days, past the urgent term's last hearing, so it is allocated to a
        ' panel without a first hearing, as the ordinary dossier whose days have no hearing.
        Dim b As Browser = LogIn("admin")
        Try
            Dim s As Long = Hearing(Panel("T14 A", 10), 3)
            Dim d1 As Long = Dossier("14201/2/2099", 1, 6), d2 As Long = Dossier("14202/2/2099", 1, 6), d3 As Long = Dossier("14203/2/2099", 1, 6)
            Dim d4 As Long = Dossier("14204/2/2099", 2, 6)
            b.Get("repartizare_dosare.aspx")
            Assert.Contains("Dosare de repartizat: <b>4</b>", b.Html)
            Assert.Matches("Fond: 4\s*\[(Urgent: 3|Obişnuit: 1)\] \[(Urgent: 3|Obişnuit: 1)\]", b.Html)
            b.Post("btnRepartizare")
            Assert.Contains("Complexitatea maximă va fi depăşită cu 2. <font color='red'>URGENT</font>", b.Html)
            Assert.DoesNotContain("name=""btnRepartizare""", b.Html)
            b.Post("btnOverload")
            Assert.Contains("Complexitatea maximă va fi depăşită cu 8.", b.Html)
            Assert.Equal(2, CInt(Db.Scalar("SELECT COUNT(*) FROM Sedinta_Dosar WHERE id_sedinta = " & s)))
            b.Post("btnPostPone")
            Assert.Contains("S-au repartizat 2 dosare.", b.Html)
            Assert.Contains("Dosare de repartizat: 0", b.Html)
            Assert.Equal(7, CInt(Db.Scalar("SELECT zile_amanare_repartizare FROM Dosar WHERE id_dosar = " & d3)))
            Assert.Equal(8, CInt(Db.Scalar("SELECT DATEDIFF(day, GETDATE(), RecommendedDate) FROM DosareAlocateComplet WHERE DosarId = " & d3)))
            Assert.Equal(10, CInt(Db.Scalar("SELECT DATEDIFF(day, GETDATE(), RecommendedDate) FROM DosareAlocateComplet WHERE DosarId = " & d4)))
            Assert.Matches("14202/2/2099</td><td>Fond</td><td>pretenţii</td><td>T14 A</td><td>\d\d/\d\d/\d{4}</td><td><span[^>]*><input[^>]*checked", b.Html)
            Assert.Contains("Repartizat fără prim termen pe completul", b.Html)
            b.Post("btnPrint")
            Assert.DoesNotContain("name=""btnRepartizare""", b.Html)
            Assert.Contains("14204/2/2099", b.Html)
            b.Post("btnBack")
            Assert.Contains("name=""btnRepartizare""", b.Html)
        Finally
            Clean("142__/2/2099", "T14 A")
        End Try
    End Sub

    <Fact>
    Public Sub ClerkModifiesDeletesAndSendsAManualAssignment()
        ' A dossier put on a hearing by hand is listed, found, loaded, moved to another panel's
        ' day (its hearing is made), taken off it, and sent to another department; the reason is
        ' required.
        Dim b As Browser = LogIn("admin")
        Dim day As Date = Date.Today.AddDays(6)
        Try
            Dim m1 As Long = Panel("T14 M1", 100), m2 As Long = Panel("T14 M2", 100)
            Dim s As Long = Hearing(m1, 5)
            Dim d As Long = Dossier("14301/2/2099", 1, 1)
            Db.Exec("UPDATE Dosar SET automat = 0 WHERE id_dosar = " & d & " INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar) VALUES (" & s & ", " & d & ")")
            Dim noDate As String() = {"dt_z", "", "dt_l", "", "dt_a", ""}
            Assert.Contains(">14301/2/2099</a>", b.Get("modificare_repartizare_dosare_new.aspx"))
            b.Post("btnSearch", noDate.Concat({"actiune", "cauta", "numar_dosar", "14302/2/2099"}).ToArray())
            Assert.DoesNotContain(">14301/2/2099</a>", b.Html)
            Assert.Contains("name=""numar_dosar"" value=""14302/2/2099""", b.Html)
            b.Post("btnSearch", noDate.Concat({"actiune", "cauta", "numar_dosar", "14301/2/2099"}).ToArray())
            Assert.Contains(">14301/2/2099</a>", b.Html)
            b.Get("modificare_repartizare_dosare_new.aspx?id_dosar=" & d & "&id_sedinta_old=" & s)
            Assert.Contains("name=""numar_dosar"" value=""14301/2/2099""", b.Html)
            Assert.Contains("name=""btnAutomat""", b.Html)
            Dim move As String() = {"actiune", "modifica", "id_complet", CStr(m2), "dt_z", CStr(day.Day), "dt_l", CStr(day.Month), "dt_a", CStr(day.Year), "ora", "11:00"}
            b.Post("btnEdit", move)
            Assert.Contains("Datele completate in formular sunt incomplete sau incorecte.", b.Html)
            b.Post("btnEdit", move.Concat({"motiv", "T14 mutat"}).ToArray())
            Assert.Contains("Modificarea efectuată", b.Html)
            Assert.Contains("A fost creată şedinţa completului din " & day.ToString("dd\/MM\/yyyy") & ".", b.Html)
            Assert.Matches(">14301/2/2099</a></td><td>14301/2/2099</td><td>" & day.ToString("dd\.MM\.yyyy") & "</td><td>T14 M2</td>", b.Html)
            Dim s2 As Long = CLng(Db.Scalar("SELECT id_sedinta FROM Sedinta_Dosar WHERE id_dosar = " & d))
            Assert.Equal(m2, CLng(Db.Scalar("SELECT id_complet FROM Sedinta WHERE id_sedinta = " & s2)))
            b.Get("modificare_repartizare_dosare_new.aspx?id_dosar=" & d & "&id_sedinta_old=" & s2)
            b.Post("btnDelete", "actiune", "sterge", "motiv", "T14 şters")
            Assert.Contains("Termenul a fost şters din baza de date.", b.Html)
            Assert.DoesNotContain(">14301/2/2099</a>", b.Html)
            Assert.Equal("T14 şters", Db.Scalar("SELECT motiv FROM Dosar_Repartizare_Sedinta_Istoric WHERE actiune = N'Ştergere' AND id_dosar = " & d))
            Db.Exec("INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar) VALUES (" & s & ", " & d & ")")
            b.Get("modificare_repartizare_dosare_new.aspx?id_dosar=" & d & "&id_sedinta_old=" & s)
            b.Post("btnDistributeDepartment", "motiv", "T14 secţie")
            Assert.Contains("Dosarul a fost repartizat la secţia", b.Html)
            Assert.NotEqual(1, CInt(Db.Scalar("SELECT id_departament FROM Dosar WHERE id_dosar = " & d)))
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Sedinta_Dosar WHERE id_dosar = " & d)))
            Dim d2 As Long = Dossier("14302/2/2099", 1, 1)
            Db.Exec("UPDATE Dosar SET automat = 0 WHERE id_dosar = " & d2 & " INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar) VALUES (" & s & ", " & d2 & ")")
            b.Get("modificare_repartizare_dosare_new.aspx?id_dosar=" & d2 & "&id_sedinta_old=" & s)
            b.Post("btnAutomat")
            Assert.EndsWith("/dosar_repartizare.aspx?id_dosar=" & d2, b.Url)
        Finally
            Clean("143__/2/2099", "T14 M_")
        End Try
    End Sub

    <Fact>
    Public Sub HistoryOfAssignmentsFiltersPrintsAndExports()
        ' A dossier distributed to a hearing, then moved by hand to another: both changes are in
        ' the history, the first flagged as changed later; the mode filters them, the export
        ' downloads them as a spreadsheet.
        Dim b As Browser = LogIn("admin")
        Try
            Dim c As Long = Panel("T14 I", 100)
            Dim s1 As Long = Hearing(c, 4), s2 As Long = Hearing(c, 5)
            Dim d As Long = Dossier("14401/2/2099", 1, 1)
            Db.Exec("DECLARE @r varchar(100) EXEC DistributeDossier " & d & ", " & s1 & ", 1, 1 " &
                    "EXEC Sedinta_Dosar_Complet_Modifica " & s1 & ", " & d & ", '" & Date.Today.AddDays(5).ToString("dd\/MM\/yyyy") & "', '09:00', " & c & ", 1, 1, 'T14 motiv', @r OUTPUT")
            b.Get("istoric_repartizare_dosare.aspx")
            Dim filter As String() = {"ddlDepartement", "1", "txbNumarNational", "14401/2/2099"}
            b.Post("btnFilter", filter)
            Assert.Matches("<td>14401/2/2099</td><td>Secţia I civilă</td><td>Repartizare automată</td>(<td>[^<]*</td>){7}<td>\*</td>", b.Html)
            Assert.Matches("<td>14401/2/2099</td><td>Secţia I civilă</td><td>Modificare</td>(<td>[^<]*</td>){5}<td>T14 motiv</td>", b.Html)
            b.Post("btnFilter", filter.Concat({"rblModRepartizare", "0"}).ToArray())
            Assert.DoesNotContain("Repartizare automată", b.Html)
            Assert.Contains("<td>Modificare</td>", b.Html)
            b.Post("btnPrint")
            Assert.DoesNotContain("name=""btnFilter""", b.Html)
            Assert.Contains("<td>Modificare</td>", b.Html)
            b.Post("btnBack")
            b.Post("wcReportExport$btnSubmit", "OutputType", "radioXLS", "wcReportExport$txtTopLimit", "10")
            Assert.Contains("filename=istoric_repartizare.xls", b.Headers("Content-Disposition"))
            Assert.Contains("<td>Modificare</td>", b.Html)
            b.Get("istoric_repartizare_dosare.aspx")
            b.Post("btnFilter", filter)
            b.Post("btnReset")
            Assert.Contains("<input type=""text"" name=""txbNumarNational"" id=""txbNumarNational"" />", b.Html)
            Assert.Contains("<option selected=""selected"" value=""0"">", b.Html)
        Finally
            Clean("144__/2/2099", "T14 I")
        End Try
    End Sub
End Class
