Imports System.Text.RegularExpressions
Imports Xunit

' The distribution of dossiers to panels and its history, run as a user does it over
' HTTP: the distribution terms and the excluded days (administration), the automatic
' distribution, the manual assignments, the allocations without a first hearing, the histories
' and the daily situation. The data of these tests is numbered 14xxx and named "T14".
Public Class DistributionTests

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
            Assert.Contains(">25.12.2099</a>", b.Html)
            b.Post("btnAdd", day.Concat({"txaReason", "T14 alt motiv"}).ToArray())
            Assert.Contains("Ziua este deja exclusă de la repartizare.", b.Html)
            b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*lbDate)&#39;,&#39;&#39;\)"">25\.12\.2099").Groups(1).Value, "")
            Assert.Contains("T14 Crăciun</textarea>", b.Html)
            Assert.Contains("value=""2099"" name=""dpDate$date_a""", b.Html)
            b.Post("btnModify", "txaReason", "T14 Crăciunul")
            Assert.Contains("Modificare reuşită.", b.Html)
            Assert.Equal("T14 Crăciunul", Db.Scalar("SELECT Reason FROM ExcludedDistributionDays WHERE ExcludedDay = '20991225'"))
            b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*lbDate)&#39;,&#39;&#39;\)"">25\.12\.2099").Groups(1).Value, "")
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

    ' A civil dossier registered at the creation page (054) under the number, at first instance,
    ' with the main object of the type (the term and complexity of its type).
    Private Shared Function Registered(ByVal b As Browser, ByVal number As String, ByVal objectType As Integer) As Long
        b.Get("dosar_creare.aspx")
        b.PostBack("id_tipcategoriecaz_cnt", "", "id_tipcategoriecaz_cnt", "2", "uiSecondaryObjectsList", Nothing)
        b.Post("btnSalveaza", "actiune", "adauga", "id_stadiuprocesual", "1", "id_tipobiect_cnt", CStr(objectType), "id_tipdocument", "3", "tip_sursa", "2",
               "genereaza_numar_unic", "2", "numar_unic_caz", number, "uiSecondaryObjectsList", Nothing)
        Return CLng(Db.Scalar("SELECT id_dosar FROM Dosar WHERE numar_national = '" & number & "'"))
    End Function

    ' A civil object type 914x of the term (1 urgent, 2 ordinary) and complexity.
    Private Shared Sub ObjectType(ByVal id As Integer, ByVal term As Integer, ByVal complexity As Integer)
        Db.Exec("INSERT INTO N_TipObiectDosar (id_tipobiectdosar, denumire, id_tipcategoriecaz, id_tiptermen, complexitate) VALUES (" & id & ", N'T14 obiect " & id & "', 2, " & term & ", " & complexity & ")")
    End Sub

    ' Takes away the dossiers numbered like, their hearings and allocations, and the panels named like.
    Private Shared Sub Clean(ByVal numbers As String, ByVal panels As String)
        Dim d As String = "(SELECT id_dosar FROM Dosar WHERE numar_national LIKE '" & numbers & "')"
        Db.Exec("DELETE FROM Dosar_Obiect WHERE id_dosar IN " & d & " DELETE FROM Document WHERE id_dosar IN " & d & " DELETE FROM Dosar_Registru_Unic WHERE id_dosar IN " & d &
                " DELETE FROM N_TipObiectDosar WHERE id_tipobiectdosar BETWEEN 9140 AND 9149")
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
        ' Three urgent dossiers of complexity 6, registered at the creation page, and a hearing in
        ' three days of a panel that takes 10: the first goes on it, the second is put on it when
        ' the user accepts the excess, the third is postponed 7 days, past the urgent term's last
        ' hearing, so it is allocated to a panel without a first hearing, as the ordinary dossier
        ' whose days have no hearing.
        Dim b As Browser = LogIn("admin")
        Try
            Dim s As Long = Hearing(Panel("T14 A", 10), 3)
            ObjectType(9141, 1, 6) : ObjectType(9142, 2, 6)
            Dim d1 As Long = Registered(b, "14201/2/2099", 9141), d2 As Long = Registered(b, "14202/2/2099", 9141), d3 As Long = Registered(b, "14203/2/2099", 9141)
            Dim d4 As Long = Registered(b, "14204/2/2099", 9142)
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
            Assert.Matches("14202/2/2099</td><td>Fond</td><td>T14 obiect 9141</td><td>T14 A</td><td>\d\d\.\d\d\.\d{4}</td><td><span[^>]*><input[^>]*checked", b.Html)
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
    Public Sub DistributionLeavesOutExcludedDaysAndDossiersWithoutComplexity()
        ' The hearing in three days falls on an excluded day: the dossier goes to the one in four
        ' days. A dossier whose object has no term or complexity (pretenţii) waits, with the reason
        ' in the list. Both are registered at the creation page.
        Dim b As Browser = LogIn("admin")
        Try
            Dim c As Long = Panel("T14 E", 10)
            Hearing(c, 3)
            Dim s As Long = Hearing(c, 4)
            Db.Exec("INSERT INTO ExcludedDistributionDays (ExcludedDay, Reason) VALUES (CONVERT(datetime, CONVERT(varchar(10), DATEADD(day, 3, GETDATE()), 120), 120), 'T14 zi')")
            ObjectType(9141, 1, 2)
            Dim d As Long = Registered(b, "14211/2/2099", 9141)
            Registered(b, "14212/2/2099", 1)
            b.Get("repartizare_dosare.aspx")
            b.Post("btnRepartizare")
            Assert.Contains("S-a repartizat un dosar.", b.Html)
            Assert.Equal(s, CLng(Db.Scalar("SELECT id_sedinta FROM Sedinta_Dosar WHERE id_dosar = " & d)))
            Assert.Contains("Dosare de repartizat: <b>1</b>", b.Html)
            Assert.Contains("<td>Dosarul nu are termen de distribuire sau complexitate.</td>", b.Html)
        Finally
            Db.Exec("DELETE FROM ExcludedDistributionDays WHERE Reason = 'T14 zi'")
            Clean("1421_/2/2099", "T14 E")
        End Try
    End Sub

    <Fact>
    Public Sub DistributionNeedsTheRightToAdd()
        ' The clerk, who may not add on the page, sees the pending dossiers but cannot run it.
        Dim b As Browser = LogIn("grefier")
        Assert.Contains("Dosare de repartizat:", b.Get("repartizare_dosare.aspx"))
        Assert.Matches("<input[^>]*name=""btnRepartizare""[^>]*disabled=""disabled""", b.Html)
        Assert.DoesNotMatch("<input[^>]*name=""btnRepartizare""[^>]*disabled", LogIn("admin").Get("repartizare_dosare.aspx"))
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

    ' A panel of the department added at its page (003), taking at most maxComplexity on a hearing; its id.
    Private Shared Function PanelAdded(ByVal b As Browser, ByVal name As String, ByVal maxComplexity As String) As String
        b.Get("complete2.aspx")
        b.Post("btn_adauga", "actiune", "adauga", "nume", name, "ora", "09:00", "complexitate_cumulata", maxComplexity)
        Return CStr(Db.Scalar("SELECT id_complet FROM Complet WHERE nume = N'" & name & "'"))
    End Function

    ' The dossier's term given by hand at its terms page, on the panel's hearing of the day.
    Private Shared Sub TermGiven(ByVal b As Browser, ByVal dossier As Long, ByVal panelId As String, ByVal day As Date)
        b.Get("dosar_termene.aspx?id_dosar=" & dossier)
        b.Post("btn_adauga", "actiune", "adauga", "ora", "09:00", "id_complet", panelId, "data_z", CStr(day.Day), "data_l", CStr(day.Month), "data_a", CStr(day.Year))
    End Sub

    <Fact>
    Public Sub ADossierGivenItsFirstTermByHandIsListedAndFoundForManualAssignment()
        ' Registered at the creation page and given its first term at the terms page, not by the
        ' automatic distribution, the dossier is distributed by hand: listed, and found by its
        ' number, its hearing's date and panel.
        Dim b As Browser = LogIn("admin")
        Dim day As Date = Date.Today.AddDays(5)
        Try
            Dim c As String = PanelAdded(b, "T14 K", "")
            TermGiven(b, Registered(b, "14221/2/2099", 1), c, day)
            Assert.Contains(">14221/2/2099</a>", b.Get("modificare_repartizare_dosare_new.aspx"))
            b.Post("btnSearch", "actiune", "cauta", "numar_dosar", "14221/2/2099", "dt_z", CStr(day.Day), "dt_l", CStr(day.Month), "dt_a", CStr(day.Year), "id_complet", c)
            Assert.Contains(">14221/2/2099</a>", b.Html)
        Finally
            Clean("1422_/2/2099", "T14 K")
        End Try
    End Sub

    <Fact>
    Public Sub DossiersOfTheSeedsObjectsExceedAPanelsComplexity()
        ' The seed's "divorţ" carries its complexity (2); given the urgent term at its page (095),
        ' one registered at the creation page is put by hand on a panel's hearing in three days,
        ' which takes at most 3: a second one would exceed it, and the automatic distribution asks.
        Dim b As Browser = LogIn("admin")
        Const P As String = "ctl00$ContentPlaceHolder1$"
        Try
            b.Get("obiect.aspx?id_tipobiectdosar=5")
            b.Post(P & "btnModifica", P & "WcComboIdTiptermen$DropDownList1", "1", P & "cmbPerioadaArhivare", "0")
            TermGiven(b, Registered(b, "14231/2/2099", 5), PanelAdded(b, "T14 L", "3"), Date.Today.AddDays(3))
            Registered(b, "14232/2/2099", 5)
            b.Get("repartizare_dosare.aspx")
            b.Post("btnRepartizare")
            Assert.Contains("Complexitatea maximă va fi depăşită cu 1.", b.Html)
        Finally
            Db.Exec("UPDATE N_TipObiectDosar SET id_tiptermen = NULL, perioda_archivare = NULL WHERE id_tipobiectdosar = 5")
            Clean("1423_/2/2099", "T14 L")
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

    ' Runs the department's automatic distribution as the page does.
    Private Shared Sub Distribute()
        Db.Exec("DECLARE @n int, @p bigint, @s bigint, @c int, @m int, @x real EXEC AutomaticDistribution 1, 1, 1, @n OUTPUT, @p OUTPUT, @s OUTPUT, @c OUTPUT, @m OUTPUT, @x OUTPUT")
    End Sub

    <Fact>
    Public Sub DossiersAllocatedWithoutAFirstHearingAreSearchedPagedAndPrinted()
        ' Eleven ordinary dossiers with no hearing in their days are allocated to panels; the list
        ' (allocated from today on) pages them ten at a time and finds them by number and panel.
        Dim b As Browser = LogIn("admin")
        Try
            For i As Integer = 1 To 11
                Dossier("145" & i.ToString("00") & "/2/2099", 2, 1)
            Next
            Distribute()
            b.Get("repartizare_dosar_complet.aspx")
            Assert.Contains("Număr înregistrări: <b>11</b>, afişate: <b>1</b> - <b>10</b>", b.Html)
            b.PostBack("gvSearchResults", "Page$2")
            Assert.Contains("afişate: <b>11</b> - <b>11</b>", b.Html)
            Dim panelId As String = CStr(Db.Scalar("SELECT complet_responsabil FROM Dosar WHERE numar_national = '14503/2/2099'"))
            b.Post("btnSearch", "nrDosar", "14503/2/2099", "id_complet", panelId)
            Assert.Matches("<td>14503/2/2099</td><td>\d\d\.\d\d\.2\d{3}</td><td>Fond</td><td>pretenţii</td><td>[^<]+</td><td>[^<]*</td><td>" & Regex.Escape(Date.Today.AddDays(10).ToString("dd.MM.yyyy")) & "</td>", b.Html)
            Assert.DoesNotContain("14504/2/2099", b.Html)
            b.Post("btnPrint")
            Assert.DoesNotContain("name=""btnSearch""", b.Html)
            Assert.Contains("<td>14503/2/2099</td>", b.Html)
        Finally
            Clean("145__/2/2099", "T14 F")
        End Try
    End Sub

    ' A dossier of the complexity allocated to the panel without a first hearing (as the
    ' distribution does), minutes ago, its first hearing recommended in ten days.
    Private Shared Function Allocated(ByVal number As String, ByVal panelId As Long, ByVal complexity As Integer, ByVal minutesAgo As Integer) As Long
        Dim d As Long = Dossier(number, 2, complexity)
        Dim at As String = "DATEADD(minute, -" & minutesAgo & ", GETDATE())"
        Db.Exec("INSERT INTO DosareAlocateComplet (DosarId, CompletId, RecommendedDate, data) VALUES (" & d & ", " & panelId & ", DATEADD(day, 10, GETDATE()), " & at & ") " &
                "INSERT INTO DosareAlocateCompletIstoric (id_dosar, numar_national, numar_dosar, id_departament, id_complet, nume_complet, id_personal, data) " &
                "SELECT id_dosar, numar_national, numar_chr, 1, " & panelId & ", (SELECT nume FROM Complet WHERE id_complet = " & panelId & "), 1, " & at & " FROM Dosar WHERE id_dosar = " & d & " " &
                "UPDATE Dosar SET complet_responsabil = " & panelId & ", tip_repartizare = 1, data_repartizare = " & at & " WHERE id_dosar = " & d)
        Return d
    End Function

    <Fact>
    Public Sub HistoryOfAllocationsShowsTheHearingScoreAndExports()
        ' Two dossiers allocated to one panel: the second's score counts the first's complexity.
        ' The preliminary acts filter keeps the dossiers whose acts are done.
        Dim b As Browser = LogIn("admin")
        Try
            Dim c As Long = Panel("T14 H", 100)
            Allocated("14601/2/2099", c, 3, 2)
            Dim d2 As Long = Allocated("14602/2/2099", c, 4, 1)
            Db.Exec("UPDATE Dosar SET acte_prealabile_finalizate = 1 WHERE id_dosar = " & d2)
            b.Get("istoric_repartizare_faraprim.aspx")
            b.Post("btnFilter", "ddlDepartement", "1", "txbNumarNational", "14602/2/2099")
            Assert.Matches("<td>14602/2/2099</td><td>14602/2/2099</td><td>\d\d\.\d\d\.\d{4}</td><td>T14 H</td><td>Administrator Sistem</td>(<td>[^<]*</td>){2}<td>4</td><td>" & Regex.Escape(Date.Today.AddDays(10).ToString("dd.MM.yyyy")) & "</td><td>7</td><td>A</td>", b.Html)
            b.Post("btnFilter", "ddlDepartement", "1", "txbNumarNational", "", "acte_prealabile", "on")
            Assert.Contains("<td>14602/2/2099</td>", b.Html)
            Assert.DoesNotContain("<td>14601/2/2099</td>", b.Html)
            b.Post("btnPrint")
            Assert.Contains("<td>14602/2/2099</td>", b.Html)
            b.Post("btnBack")
            b.Post("wcReportExport$btnSubmit", "OutputType", "radioDOC")
            Assert.Contains("filename=istoric_repartizare_faraprim.doc", b.Headers("Content-Disposition"))
            Assert.Contains("<td>14602/2/2099</td>", b.Html)
        Finally
            Clean("146__/2/2099", "T14 H")
        End Try
    End Sub

    <Fact>
    Public Sub HistoryOfAllocationsByPanelFiltersPrintsAndExports()
        ' The panels listed are those that got dossiers on the chosen days; one chosen, its
        ' allocations are listed, printed and exported.
        Dim b As Browser = LogIn("admin")
        Try
            Dim c1 As Long = Panel("T14 P1", 100), c2 As Long = Panel("T14 P2", 100)
            Allocated("14701/2/2099", c1, 2, 1)
            Allocated("14702/2/2099", c2, 5, 1)
            b.Get("istoric_repartizare_faraprim_complet.aspx")
            Assert.Contains(">T14 P1</option>", b.Html)
            b.Post("btnFilter", "ddlComplet", CStr(c2))
            Assert.Matches("<td>14702/2/2099</td><td>14702/2/2099</td><td>\d\d\.\d\d\.\d{4}</td><td>T14 P2</td>(<td>[^<]*</td>){2}<td>5</td><td>" & Regex.Escape(Date.Today.AddDays(10).ToString("dd.MM.yyyy")) & "</td><td>5</td><td>A</td>", b.Html)
            Assert.DoesNotContain("<td>14701/2/2099</td>", b.Html)
            b.Post("btnPrint")
            Assert.Contains("<td>14702/2/2099</td>", b.Html)
            b.Post("btnBack")
            Dim lastYear As String() = {"dpRepartizareDateFrom$date_a", CStr(Date.Today.Year - 1), "dpRepartizareDateTo$date_a", CStr(Date.Today.Year - 1)}
            b.Post("btnAlege", lastYear)
            Assert.DoesNotContain(">T14 P1</option>", b.Html)
            b.Post("btnReset")
            Assert.Contains("value=""" & Date.Today.Year & """ name=""dpRepartizareDateTo$date_a""", b.Html)
            b.Post("btnFilter", "ddlComplet", "0")
            b.Post("wcReportExport$btnSubmit", "OutputType", "radioHTM")
            Assert.Contains("filename=istoric_repartizare_faraprim_complet.htm", b.Headers("Content-Disposition"))
            Assert.Contains("<td>14701/2/2099</td>", b.Html)
        Finally
            Clean("147__/2/2099", "T14 P_")
        End Try
    End Sub

    <Fact>
    Public Sub HistoryOfAllocationsByDepartmentFiltersPrintsAndExports()
        ' The departments chosen and the day of the allocation (up to the next day) filter the list.
        Dim b As Browser = LogIn("admin")
        Try
            Allocated("14801/2/2099", Panel("T14 S", 100), 2, 1)
            b.Get("IstoricRepartizareFaraPrimSectii.aspx")
            Dim today As String() = {"selDepartament", "1", "dpRepartizareDate$date_z", CStr(Date.Today.Day), "dpRepartizareDate$date_l", CStr(Date.Today.Month), "dpRepartizareDate$date_a", CStr(Date.Today.Year)}
            b.Post("btnFilter", today)
            Assert.Contains("<td>14801/2/2099</td><td>14801/2/2099</td><td>Secţia I civilă</td>", b.Html)
            b.Post("btnFilter", "selDepartament", "2")
            Assert.DoesNotContain("<td>14801/2/2099</td>", b.Html)
            b.Post("btnFilter", today)
            b.Post("btnPrint")
            Assert.Contains("<td>14801/2/2099</td>", b.Html)
            b.Post("btnBack")
            b.Post("wcReportExport$btnSubmit", "OutputType", "radioXLS")
            Assert.Contains("filename=istoric_repartizare_faraprim_sectii.xls", b.Headers("Content-Disposition"))
            Assert.Contains("<td>14801/2/2099</td>", b.Html)
        Finally
            Clean("148__/2/2099", "T14 S")
        End Try
    End Sub

    <Fact>
    Public Sub DailySituationShowsTheNewAndOngoingDossiersOfEachHearing()
        ' Today a new dossier was distributed to a hearing, and an ongoing one (heard before) moved
        ' to it by hand from its next hearing: the day's situation of the panel shows both, under their
        ' headers; it opens from its form, sends back to it a wrong range and exports to Word.
        Dim b As Browser = LogIn("admin")
        Try
            Dim c As Long = Panel("T14 Z", 100)
            Dim s0 As Long = Hearing(c, -20), s1 As Long = Hearing(c, -10), s As Long = Hearing(c, 5)
            Dim d1 As Long = Dossier("14901/2/2099", 1, 1), d2 As Long = Dossier("14902/2/2099", 1, 1)
            Db.Exec("DECLARE @r varchar(100) EXEC DistributeDossier " & d1 & ", " & s & ", 1, 1 " &
                    "INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar, data_inregistrare) VALUES (" & s0 & ", " & d2 & ", DATEADD(day, -30, GETDATE())), (" & s1 & ", " & d2 & ", DATEADD(day, -20, GETDATE())) " &
                    "EXEC Sedinta_Dosar_Complet_Modifica " & s1 & ", " & d2 & ", '" & Date.Today.AddDays(5).ToString("dd\/MM\/yyyy") & "', '09:00', " & c & ", 1, 1, 'T14', @r OUTPUT")
            b.Get("situatie_repartizare_zilnica_show.aspx")
            Assert.EndsWith("/situatie_repartizare_zilnica.aspx", b.Url)
            Assert.Contains(">T14 Z</option>", b.Html)
            Dim t As Date = Date.Today
            Dim range As String = "?dt_z=" & t.Day & "&dt_l=" & t.Month & "&dt_a=" & t.Year & "&dtTo_z=" & t.Day & "&dtTo_l=" & t.Month & "&dtTo_a=" & t.Year & "&id_complet=" & c
            b.Get("situatie_repartizare_zilnica_show.aspx" & range)
            Assert.Matches("Dosare înregistrate la " & Regex.Escape(t.ToString("dd.MM.yyyy")) & "[\s\S]*" & Regex.Escape(t.AddDays(5).ToString("dd.MM.yyyy")) & "</td><td>T14 Z</td>", b.Html)
            Assert.Matches("<b>Dosare nou intrate</b><br />14901/2/2099 Fond automat: True modificat: False<br />\s*<br /><b>Dosare aflate pe rol</b><br />14902/2/2099 Fond automat: True modificat: True", b.Html)
            b.PostBack("lbWordExport", "")
            Assert.Contains("filename=a.doc", b.Headers("Content-Disposition"))
            Assert.Contains("14902/2/2099", b.Html)
            b.Get("situatie_repartizare_zilnica_show.aspx" & range.Replace("dt_a=" & t.Year, "dt_a=" & (t.Year + 1)))
            Assert.EndsWith("/situatie_repartizare_zilnica.aspx", b.Url)
        Finally
            Clean("149__/2/2099", "T14 Z")
        End Try
    End Sub
End Class
