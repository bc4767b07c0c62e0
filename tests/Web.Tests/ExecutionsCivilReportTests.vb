Imports Xunit

' Page 049 (rap_executari_civile.aspx): the civil executions report, reached from the menu, with
' the executions of each dossier, their titles and payments, the dossier's parties, hearings,
' documents and appeals; and its filters.
Public Class ExecutionsCivilReportTests
    Implements IDisposable

    Public Sub New()
        Clean()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clean()
    End Sub

    ' A civil dossier numar/2/2024 of 10/02/2024 with a creditor and a debtor, a decision given in
    ' its hearing (sent to the Tribunal and to a person), an execution by the office "BEJ test 16"
    ' with two titles each paid in part and an appeal, and an execution of way 1 with its title.
    Private Shared Function CivilDossier(ByVal numar As Integer) As Long
        Db.Exec("INSERT INTO N_Executions_Offices (Name) VALUES (N'BEJ test 16'), (N'BEJ alt test 16') " &
                "INSERT INTO N_Executions_TitleName (Name) VALUES (N'titlu test 16'), (N'alt titlu test 16')")
        Dim id As Long = Dossier(numar, 1)
        Db.Exec("UPDATE Dosar SET data = '2024-02-10' WHERE id_dosar = " & id & " " &
                "DECLARE @e bigint, @t bigint, @p bigint, @doc bigint " &
                "SELECT @p = id_parte FROM Parte WHERE id_dosar = " & id & " " &
                "UPDATE Parte SET id_tipcalitateparte = 4 WHERE id_parte = @p " &
                "INSERT INTO Parte (id_dosar, nume, id_tipcalitateparte) VALUES (" & id & ", N'SC Debitor SRL', 3) " &
                "SELECT @doc = id_document FROM Document WHERE id_dosar = " & id & " " &
                "INSERT INTO Document_Flux_Extern (id_document, id_institutie) VALUES (@doc, 2) " &
                "INSERT INTO Document_Flux_Extern (id_document, denumire) VALUES (@doc, N'Vasile Ion') " &
                "INSERT INTO Executare_Civila (id_dosar, modalitate_executare, birou_executor, numar_dosar_executor, tipexecutare) VALUES (" & id & ", 0, N'BEJ test 16', '12/2024', N'silită') " &
                "SET @e = SCOPE_IDENTITY() " &
                "INSERT INTO Executare_Civila_Titlu (id_executare_civila, denumire, obligatia_de_executat, data_inregistrare) VALUES (@e, N'titlu test 16', N'plata a 1000 lei', '2024-04-01') " &
                "SET @t = SCOPE_IDENTITY() " &
                "INSERT INTO Executare_Civila_Plata (id_executare_civila_titlu, suma, mentiuni) VALUES (@t, 400, N'prima rată') " &
                "INSERT INTO Executare_Civila_Titlu (id_executare_civila, denumire, obligatia_de_executat, data_inregistrare) VALUES (@e, N'alt titlu test 16', N'cheltuieli', '2024-04-02') " &
                "SET @t = SCOPE_IDENTITY() " &
                "INSERT INTO Executare_Civila_Plata (id_executare_civila_titlu, suma, mentiuni) VALUES (@t, 150, N'cheltuieli achitate') " &
                "INSERT INTO Executare_Civila_Cale_Atac (id_executare_civila, id_tipcaleatac, id_parte, data_declarare, solutie_pe_scurt) VALUES (@e, 4, @p, '2024-05-01', N'respinsă') " &
                "INSERT INTO Executare_Civila (id_dosar, modalitate_executare, tipexecutare) VALUES (" & id & ", 1, N'amendă') " &
                "SET @e = SCOPE_IDENTITY() " &
                "INSERT INTO Executare_Civila_Titlu (id_executare_civila, denumire, proces_verbal_contraventie, data_inregistrare) VALUES (@e, N'alt titlu test 16', N'PV 123', '2024-04-03')")
        Return id
    End Function

    Private Shared Function Report(ByVal ParamArray filters() As String) As String
        Return Net.WebUtility.HtmlDecode(Generate(LogIn(), filters))
    End Function

    Private Shared Function Generate(ByVal b As Browser, ByVal ParamArray filters() As String) As String
        b.Get("rap_executari_civile.aspx")
        Return b.Post("btbGenerate", filters)
    End Function

    <Fact>
    Public Sub TheReportShowsTheExecutionsWithEveryTitlesPaymentsAndTheDossiersData()
        CivilDossier(1680)
        Dim b As Browser = LogIn()
        Assert.Contains("/rap_executari_civile.aspx""", b.Get("main.aspx"))
        Dim html As String = Net.WebUtility.HtmlDecode(Generate(b, "txbnumar_national", "1680/2/2024"))
        Assert.Contains("Dosar 1680/2/2024 din 10.02.2024", html)
        Assert.DoesNotContain("id=""tblFilters""", html)
        ' Each title of the execution, with its own payments.
        Assert.Contains("Titlu: titlu test 16", html)
        Assert.Contains("prima rată", html)
        Assert.Contains("cheltuieli achitate", html)
        Assert.Contains("proces-verbal: PV 123", html)
        Assert.Contains("Popescu Ion (Creditor)", html)
        Assert.Contains("SC Debitor SRL (Debitor)", html)
        Assert.Contains("Hotărâre nr. 55 din 05.03.2024, emitent/destinatar: Tribunalul Exemplu, Vasile Ion", html)
        Assert.Contains("contestaţie la executare declarat de Popescu Ion la 01.05.2024", html)
        ' Back to the filters.
        b.Post("btnBack")
        Assert.Contains("id=""tblFilters""", b.Html)
        Assert.DoesNotContain("Dosar 1680/2/2024", b.Html)
    End Sub

    <Fact>
    Public Sub TheFiltersNarrowTheReport()
        CivilDossier(1680)
        ' The dates bound the dossier's date, both ends included.
        Assert.Contains("Dosar 1680/2/2024", Report("dpDateFrom$date_z", "10", "dpDateFrom$date_l", "2", "dpDateFrom$date_a", "2024", "dpDateTo$date_z", "10", "dpDateTo$date_l", "2", "dpDateTo$date_a", "2024"))
        Assert.Contains("Nu există inregistrări care să respecte condiţiile specificate.", Report("dpDateFrom$date_z", "11", "dpDateFrom$date_l", "2", "dpDateFrom$date_a", "2024"))
        Assert.Contains("Nu există inregistrări", Report("dpDateTo$date_z", "9", "dpDateTo$date_l", "2", "dpDateTo$date_a", "2024"))
        Assert.Contains("Nu există inregistrări", Report("cddlBirouExecutor", "BEJ alt test 16"))
        Assert.Contains("Dosar 1680/2/2024", Report("cddlDenumire", "titlu test 16"))
        ' Way 1 shows that execution alone, and its title without payments.
        Dim html As String = Report("rblExecutionMode", "1")
        Assert.Contains("proces-verbal: PV 123", html)
        Assert.DoesNotContain("BEJ test 16", html)
        Assert.DoesNotContain("prima rată", html)
    End Sub
End Class
