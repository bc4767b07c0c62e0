Imports System.Data
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports EcrisWseConnector
Imports Xunit

' Helpers of Utilities and ReportsUtilities (001) that the pages rest on: dates, text, report HTML.
Public Class UtilitiesTests
    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    <Fact>
    Public Sub DeadlineMovesPastWeekends()
        ' Friday + 1 falls on Saturday: Monday. Monday + 10 spans a weekend: its two days are added.
        Assert.Equal(New Date(2024, 3, 4), Utilities.computeDeadline(New Date(2024, 3, 1), 1))
        Assert.Equal(New Date(2024, 3, 18), Utilities.computeDeadline(New Date(2024, 3, 4), 10))
    End Sub

    <Fact>
    Public Sub NullAndZeroRules()
        Assert.True(Utilities.IsNullValue(DBNull.Value))
        Assert.True(Utilities.IsNullValue(""))
        Assert.False(Utilities.IsNullValue(0))
        Assert.True(Utilities.IsNullValue(0, True))
        Assert.True(Utilities.IsNullValue(" 0 ", True))
        Assert.True(Utilities.CompareValues(" ab ", "ab"))
        Assert.False(Utilities.CompareValues(0, DBNull.Value))
        Assert.True(Utilities.CompareValues(0, DBNull.Value, True))
        Assert.Equal(12, Utilities.GetValueAsInt("12"))
        Assert.Equal(0, Utilities.GetValueAsInt("x"))
    End Sub

    <Fact>
    Public Sub NationalNumbersOfAssociatedDossiers()
        Assert.Equal(1306, Utilities.GetInstitutionIdFromDossierNationalNumber("4833/1306/1/2008"))
        Assert.Equal(0, Utilities.GetInstitutionIdFromDossierNationalNumber("4833/1306/2008"))
        Assert.True(Utilities.IsAssociatedDossier("4833/1306/1/2008/a1"))
        Assert.Equal("4833/1306/1/2008", Utilities.GetRootDossierNationalNumber("4833/1306/1/2008/a1.2"))
        Assert.Equal("4833/1306/1/2008/a1", Utilities.GetCreatorDossierNationalNumber("4833/1306/1/2008/a1.2"))
        Assert.Equal("", Utilities.GetCreatorDossierNationalNumber("4833/1306/1/2008"))
    End Sub

    <Fact>
    Public Sub TextChecksAndCleaning()
        Dim mail As String = "ion.pop@instanta.ro; "
        Assert.True(Utilities.IsEmailValid(mail))
        Assert.Equal("ion.pop@instanta.ro", mail)
        Assert.False(Utilities.IsEmailValid("ion.pop@"))
        Assert.True(Utilities.IsTelefonValid("0721123456"))
        Assert.False(Utilities.IsTelefonValid("072112345"))
        Assert.Equal("OBrien1DROP", Utilities.GetSafeSqlText("O'Brien-1; DROP"))
        Assert.Equal("|1|2|3|", Utilities.AddSeparator("1, 2, 3"))
    End Sub

    <Fact>
    Public Sub DatesAndValuesForReportCells()
        Dim d As New Date(2024, 3, 5)
        Assert.Equal("05/03/2024", Utilities.FormatHelper(d, "-"))
        Assert.Equal("-", Utilities.FormatHelper(DBNull.Value, "-"))
        Assert.Equal("7", Utilities.FormatHelper(7, "-"))
        Assert.Equal("05.03.2024", ReportsUtilities.FormatHelper(d, "-"))
        Assert.Equal("", ReportsUtilities.FormatHelper(7, "-"))
        Assert.Equal("2024", Utilities.GetYear(d))
    End Sub

    <Fact>
    Public Sub TransferStatusNamesComeFromTheResources()
        Assert.Equal("Iniţiat", Utilities.TransferStatusIDtoName(0))
        Assert.Equal("Răspuns primit", Utilities.TransferStatusIDtoName(2))
        Assert.Equal("", Utilities.TransferStatusIDtoName(9))
    End Sub

    <Fact>
    Public Sub ReportTextHelpers()
        Assert.Equal("abcdefghijklmnopqrs<br />tuvwxyz12345 x", ReportsUtilities.LongStringDivider("abcdefghijklmnopqrstuvwxyz12345 x"))
        Assert.Equal("a&lt;b&gt; &#39;c&quot;", ReportsUtilities.Inloc("a<b> 'c"""))
        Assert.Equal(" a ", ReportsUtilities.CompressHtmlText(vbCrLf & vbTab & "a  " & vbLf))
        Dim filters As New ReportsUtilities.clFilterList
        filters.add("a=1", "A")
        filters.add("b=2", "B")
        Assert.Equal("a=1 AND b=2", filters.ResultFilter)
        Assert.Equal(" <br />A <br />B", filters.ResultText)
    End Sub

    <Fact>
    Public Sub ReportHtmlFromADataSet()
        Dim ds As New DataSet
        Dim t As DataTable = ds.Tables.Add("r")
        t.Columns.Add("Nume<", GetType(String))
        t.Columns.Add("Nr", GetType(Integer))
        t.Rows.Add("007", 5)
        Dim html As String = ReportsUtilities.DataSetToHtmlTable(ds, "border=1")
        Assert.Contains("mso-number-format", html)
        Assert.Contains("<table width=""100%"" cellspacing=""0"" cellpadding=""2"" border=1 >", html)
        Assert.Contains("<b>Nume&lt;</b>", html)
        Assert.Contains("<td class=""xlsText"">&nbsp;007</td>", html)
        Assert.Contains("<td>&nbsp;5</td>", html)

        Dim page As String = ReportsUtilities.FormatHtmlDocument(ReportsUtilities.GetHeader("Tribunalul x", "Secţia 1", "Registru"), "ion")
        Assert.Contains("class=""Titlu_Rap"">TRIBUNALUL X</td>", page)
        Assert.Contains(">Registru</div>", page)
        Assert.Contains("Imprimat de ion la data de " & Now.ToString("dd/MM/yyyy"), page)
    End Sub

    <Fact>
    Public Sub WordReportIsLaidOutAsAsked()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".doc")
        Try
            ReportsUtilities.PutStringToFile(ReportsUtilities.FormatHtmlDocument("<p>Registru</p>", "ion"), file)
            ReportsUtilities.FormatWordDocument(file, True, True, 8, 0.7)
            Dim doc As String = ReportsUtilities.GetFileToString(file)
            Assert.Contains("@page Section1 { size:42cm 29.7cm; mso-page-orientation:landscape; margin:0.7in; }", doc)
            Assert.Contains("font-size:8pt;", doc)
            Assert.True(doc.IndexOf("</style></head>") > 0)
            Assert.Matches("<body><div class=""Section1"">(.|\n)*<p>Registru</p>(.|\n)*</div></body>", doc)

            ReportsUtilities.PutStringToFile("<p>x</p>", file)
            ReportsUtilities.FormatWordDocument(file, False, False, 7, 0.3)
            doc = ReportsUtilities.GetFileToString(file)
            Assert.Contains("size:21cm 29.7cm; mso-page-orientation:portrait; margin:0.3in;", doc)
            Assert.EndsWith("<div class=""Section1""><p>x</p></div>", doc)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub
End Class
