Imports System.Text.RegularExpressions
Imports System.Net
Imports Xunit

' The registers exported to Word and the drafters that number documents, run as a user
' does them over HTTP. Each test makes its own dossiers (numbers 1800 to 1899 of this group) and
' drafters (named "... 18nn") through the pages or the database, and removes what it made.
Public Class RegistersTests

    ' The name of the form field whose id ends in id (a control inside the master page or a grid).
    Private Shared Function FieldName(ByVal html As String, ByVal id As String) As String
        Return Regex.Match(html, "name=""([^""]*\$" & Regex.Escape(id) & ")""").Groups(1).Value
    End Function

    Private Shared Sub CleanDrafters(ByVal name As String)
        Dim r As String = "(SELECT id FROM L_Redactors WHERE name LIKE N'" & name & "%')"
        Db.Exec("DELETE FROM RedactorXSolutionDocument WHERE redactorid IN " & r & " DELETE FROM RedactorsJuridicalMatters WHERE reactorid IN " & r &
                " DELETE FROM RedactorXStadiuProcesual WHERE redactorid IN " & r & " DELETE FROM L_Redactors WHERE id IN " & r)
    End Sub

    <Fact>
    Public Sub DrafterIsAddedChosenModifiedAndDeleted()
        ' The drafters' administration: a drafter of the civil department for judgments at first
        ' instance, chosen in the list, moved to appeals under another name, then deleted.
        Dim b As Browser = LogIn("admin", "admin/index.aspx")
        Try
            b.Get("admin/redactorAdmin.aspx")
            b.Post("btnAdauga", "txtNume", "Redactor 1801", "WcComboDepartment$DropDownList1", "1", "lstMatter", "2", "lstStadiuProcesual", "1", "lstTipDocument", "1", "chkActiv", "on")
            Assert.Contains("Adăugare efectuată.", b.Html)
            Dim id As String = Db.Scalar("SELECT id FROM L_Redactors WHERE name = N'Redactor 1801' AND departmentid = 1").ToString()
            Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM RedactorXSolutionDocument WHERE redactorid = " & id & " AND tipdocumentid = 1")))
            Assert.Matches("<td>" & id & "</td><td>\s*<a[^>]*>Redactor 1801</a></td><td>\s*<span[^>]*>1</span>", b.Html)
            b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*NameLink)&#39;,&#39;&#39;\)"">Redactor 1801<").Groups(1).Value, "")
            Assert.Contains("value=""Redactor 1801""", b.Html)
            b.Post("btnModifica", "txtNume", "Redactor 1801 apel", "lstStadiuProcesual", "2", "txtCounter", "7")
            Assert.Contains("Modificare efectuată.", b.Html)
            Assert.Equal("Redactor 1801 apel|7", String.Join("|", Db.Table("SELECT name, TheCounter FROM L_Redactors WHERE id = " & id).Rows(0).ItemArray))
            Assert.Equal(2, CInt(Db.Scalar("SELECT tipstadiuprocesualid FROM RedactorXStadiuProcesual WHERE redactorid = " & id)))
            b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*NameLink)&#39;,&#39;&#39;\)"">Redactor 1801 apel<").Groups(1).Value, "")
            b.Post("btnSterge")
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM L_Redactors WHERE id = " & id)))
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM RedactorXStadiuProcesual WHERE redactorid = " & id)))
            Assert.DoesNotContain("Redactor 1801", b.Html)
        Finally
            CleanDrafters("Redactor 1801")
        End Try
    End Sub

    <Fact>
    Public Sub DraftersAreSearchedShownAllAndExported()
        ' Two drafters; the search by name and department finds one, "all" lists both and empties
        ' the form; the list goes out as Word, Excel, XML and HTML files.
        Dim r1 As Integer = CInt(Db.Scalar("INSERT INTO L_Redactors (name, departmentid) VALUES (N'Redactor 1802 civil', 1) SELECT SCOPE_IDENTITY()"))
        Dim r2 As Integer = CInt(Db.Scalar("INSERT INTO L_Redactors (name, departmentid) VALUES (N'Redactor 1802 penal', 2) SELECT SCOPE_IDENTITY()"))
        Db.Exec("INSERT INTO RedactorXSolutionDocument (redactorid, tipdocumentid) VALUES (" & r1 & ", 1), (" & r1 & ", 2), (" & r2 & ", 6) " &
                "INSERT INTO RedactorXStadiuProcesual (redactorid, tipstadiuprocesualid) VALUES (" & r1 & ", 1), (" & r2 & ", 2)")
        Try
            Dim b As Browser = LogIn("admin", "admin/index.aspx")
            b.Get("admin/redactorAdmin.aspx")
            ' A list box with nothing chosen sends nothing.
            Dim none() As String = {"lstMatter", Nothing, "lstStadiuProcesual", Nothing, "lstTipDocument", Nothing}
            b.Post("btnCauta", none.Concat({"txtNume", "1802", "WcComboDepartment$DropDownList1", "2"}).ToArray())
            Assert.Contains(">Redactor 1802 penal</a>", b.Html)
            Assert.DoesNotContain(">Redactor 1802 civil</a>", b.Html)
            b.Post("btnCauta", none.Concat({"txtNume", "1802", "WcComboDepartment$DropDownList1", "0", "lstTipDocument", "2"}).ToArray())
            Assert.Contains(">Redactor 1802 civil</a>", b.Html)
            Assert.DoesNotContain(">Redactor 1802 penal</a>", b.Html)
            b.Post("btnShowAll", none)
            Assert.Contains(">Redactor 1802 civil</a>", b.Html)
            Assert.Contains(">Redactor 1802 penal</a>", b.Html)
            Assert.Contains("name=""txtNume"" id=""txtNume"" />", b.Html)
            ' The files of the list: each drafter with its stages and document types.
            Dim doc As New Browser()
            For Each link As String In {"hypDownloadDocument", "hypDownloadExcel", "hypDownloadXML"}
                doc.Get(Regex.Match(b.Html, "id=""" & link & """ href=""([^""]+)""").Groups(1).Value.Replace("\", "/").TrimStart("/"c))
                Assert.Equal(200, doc.Status)
                If link = "hypDownloadXML" Then
                    Assert.Contains("<Nume>Redactor 1802 civil</Nume>", doc.Html)
                    Assert.Contains("<TipDocument>Hotărâre / Încheiere</TipDocument>", doc.Html)
                Else
                    Dim file As String = System.Text.Encoding.Default.GetString(doc.Bytes)
                    Assert.Contains("<td>" & r1 & ".</td><td>Redactor 1802 civil</td><td>Fond</td><td>Hotărâre / Încheiere</td><td>Secţia I civilă</td><td>activ</td>", file)
                    Assert.Contains("<td>Redactor 1802 penal</td><td>Apel</td><td>Mandat de executare a pedepsei</td><td>Secţia penală</td>", file)
                End If
            Next
        Finally
            CleanDrafters("Redactor 1802")
        End Try
    End Sub

    <Fact>
    Public Sub DrafterIsRefusedWhenIncompleteRepeatedNotPenalForWarrantsOrInUse()
        Dim r As Integer = CInt(Db.Scalar("INSERT INTO L_Redactors (name, departmentid) VALUES (N'Redactor 1803', 1) SELECT SCOPE_IDENTITY()"))
        Db.Exec("INSERT INTO RedactorXSolutionDocument (redactorid, tipdocumentid) VALUES (" & r & ", 1) INSERT INTO RedactorsJuridicalMatters (reactorid, id_tipcategoriecaz) VALUES (" & r & ", 2) " &
                "INSERT INTO RedactorXStadiuProcesual (redactorid, tipstadiuprocesualid) VALUES (" & r & ", 1)")
        Dim d As Long = 0
        Try
            Dim b As Browser = LogIn("admin", "admin/index.aspx")
            b.Get("admin/redactorAdmin.aspx")
            Dim form() As String = {"WcComboDepartment$DropDownList1", "1", "lstMatter", "2", "lstStadiuProcesual", "1", "lstTipDocument", "1", "chkActiv", "on"}
            b.Post("btnAdauga", form.Concat({"txtNume", " "}).ToArray())
            Assert.Contains("Numele redactorului este câmp obligatoriu.", b.Html)
            b.Post("btnAdauga", form.Concat({"txtNume", "Redactor 1803 bis", "lstStadiuProcesual", Nothing}).ToArray())
            Assert.Contains("Stadiu procesual este câmp obligatoriu.", b.Html)
            ' Another drafter of the department already numbers civil judgments at first instance.
            b.Post("btnAdauga", form.Concat({"txtNume", "Redactor 1803 bis"}).ToArray())
            Assert.Contains("Un redactor cu aceiaşi parametri există deja!<br />Redactor nume: Redactor 1803<br />", b.Html)
            ' A warrant needs the penal matter (the first matter's id, Utilities.GetPenalID) alone.
            b.Post("btnAdauga", form.Concat({"txtNume", "Redactor 1803 bis", "lstMatter", "2", "lstTipDocument", "6"}).ToArray())
            Assert.Contains("Pentru documentele de tip mandat selectaţi materia penală.", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM L_Redactors WHERE name = N'Redactor 1803 bis'")))
            ' A drafter that numbers a document stays.
            d = CLng(Db.Scalar("INSERT INTO Dosar (numar, numar_national, data, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual) VALUES (1803, '1803/2/2024', GETDATE(), 1, 1, 1) SELECT SCOPE_IDENTITY()"))
            Db.Exec("INSERT INTO Document (id_dosar, id_tipdocument, data, RedactorID, numar_int, numar_year) VALUES (" & d & ", 1, GETDATE(), " & r & ", 1, 2024)")
            b.Get("admin/redactorAdmin.aspx")
            b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*NameLink)&#39;,&#39;&#39;\)"">Redactor 1803<").Groups(1).Value, "")
            b.Post("btnSterge")
            Assert.Contains("Redactorul nu poate fi şters deoarece are documente active.", b.Html)
            Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM L_Redactors WHERE id = " & r)))
        Finally
            Db.Exec("DELETE FROM Document WHERE id_dosar = " & d & " DELETE FROM Dosar WHERE id_dosar = " & d)
            CleanDrafters("Redactor 1803")
        End Try
    End Sub

    ' A dossier numbered numar/court/year of the department (civil, at first instance); its id.
    Private Shared Function NewDossier(ByVal numar As Integer, Optional ByVal departament As Integer = 1, Optional ByVal data As String = "GETDATE()") As Long
        Return CLng(Db.Scalar(
            "INSERT INTO Dosar (numar, numar_national, data, data_initiala, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, obiect, creator) " &
            "SELECT " & numar & ", '" & numar & "/' + CAST(id AS varchar) + '/' + CAST(YEAR(GETDATE()) AS varchar), " & data & ", " & data & ", " & departament & ", 2, 1, 1, N'obiect " & numar & "', 1 " &
            "FROM Institutie WHERE curenta = 1 SELECT SCOPE_IDENTITY()"))
    End Function

    ' A hearing of a new panel "C<numar>" of the department on the day; the panel's and the hearing's ids.
    Private Shared Function NewHearing(ByVal numar As Integer, ByVal data As String, Optional ByVal departament As Integer = 1) As Long()
        Dim c As Long = CLng(Db.Scalar("INSERT INTO Complet (nume, id_departament) VALUES (N'C" & numar & "', " & departament & ") SELECT SCOPE_IDENTITY()"))
        Return {c, CLng(Db.Scalar("INSERT INTO Sedinta (data, id_complet, id_departament, ora) VALUES (" & data & ", " & c & ", " & departament & ", '09:00') SELECT SCOPE_IDENTITY()"))}
    End Function

    ' Everything a test made for dossiers numbered from..to and panels named C<from>..C<to>.
    Private Shared Sub Clean(ByVal from As Integer, ByVal [to] As Integer)
        Dim d As String = "(SELECT id_dosar FROM Dosar WHERE numar BETWEEN " & from & " AND " & [to] & ")"
        Dim c As String = "(SELECT id_complet FROM Complet WHERE nume IN (" & String.Join(", ", Enumerable.Range(from, [to] - from + 1).Select(Function(n) "N'C" & n & "'")) & "))"
        Db.Exec("DELETE FROM ecris_cdms_arhiva.dbo.Arhiva_Document WHERE id_dosar IN " & d & " DELETE FROM Sedinta_Dosar_Document WHERE id_dosar IN " & d & " DELETE FROM Document WHERE id_dosar IN " & d &
                " DELETE FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & d & ") DELETE FROM Parte WHERE id_dosar IN " & d &
                " DELETE FROM Sedinta_Dosar WHERE id_dosar IN " & d & " DELETE FROM Dosar_Inclus WHERE id_dosar IN " & d &
                " DELETE FROM Dosar_Circuit_Extern WHERE id_dosar IN " & d & " DELETE FROM Department_Movement WHERE id_dosar IN " & d &
                " DELETE FROM Relatie WHERE id_sursa IN " & d & " DELETE FROM Dosar WHERE id_dosar IN " & d &
                " DELETE FROM Sedinta WHERE id_complet IN " & c & " DELETE FROM Complet WHERE id_complet IN " & c)
    End Sub

    ' The downloaded Word file the preview's link names (a browser reads its "\" as "/").
    Private Shared Function WordFile(ByVal html As String) As String
        Dim doc As New Browser()
        doc.Get(Regex.Match(html, "id=""[^""]*hypDownloadDocument"" href=""([^""]+)""").Groups(1).Value.Replace("\", "/").TrimStart("/"c))
        Assert.Equal(200, doc.Status)
        Return System.Text.Encoding.Default.GetString(doc.Bytes)
    End Function

    <Fact>
    Public Sub DraftingRegisterProposesAndSavesTheFirstFreeNumberAndExportsToWord()
        ' A judgment given today in a hearing of panel C1811, numbered by register "Redactor 1811",
        ' which gave number 1 to another judgment this year and number 2 to one now archived.
        Dim h As Long() = NewHearing(1811, "CONVERT(datetime, CONVERT(varchar(10), GETDATE(), 120), 120)")
        Dim d As Long = NewDossier(1811)
        Dim r As Integer = CInt(Db.Scalar("INSERT INTO L_Redactors (name, departmentid) VALUES (N'Redactor 1811', 1) SELECT SCOPE_IDENTITY()"))
        Dim doc As Long = CLng(Db.Scalar("INSERT INTO Document (id_dosar, id_tipdocument, data, RedactorID, descriere) VALUES (" & d & ", 1, GETDATE(), " & r & ", N'admite acţiunea 1811') SELECT SCOPE_IDENTITY()"))
        Db.Exec("INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar, data_pronuntare) VALUES (" & h(1) & ", " & d & ", CONVERT(datetime, CONVERT(varchar(10), GETDATE(), 120), 120)) " &
                "INSERT INTO Sedinta_Dosar_Document (id_sedinta, id_dosar, id_document) VALUES (" & h(1) & ", " & d & ", " & doc & ")")
        Db.Exec("INSERT INTO Document (id_dosar, id_tipdocument, data, RedactorID, numar_int, numar_year) VALUES (" & d & ", 2, '20200101', " & r & ", 1, YEAR(GETDATE())) " &
                "INSERT INTO ecris_cdms_arhiva.dbo.Arhiva_Document (id_document, id_dosar, id_tipdocument, data, RedactorID, numar_int, numar_year) VALUES (-1811, " & d & ", 1, GETDATE(), " & r & ", 2, YEAR(GETDATE()))")
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("rap_registru_redactare.aspx")
            Dim today As String = Regex.Escape(Date.Today.ToString("dd.MM.yyyy"))
            Assert.Matches("<td>" & today & "</td><td>1811/2/\d+</td><td>&nbsp;</td><td>&nbsp;</td><td>&nbsp;</td><td>Redactor 1811</td><td>" & today & "</td><td>C1811</td><td>Fond</td><td>&nbsp;</td><td>admite acţiunea 1811</td><td>30</td>", b.Html)
            ' The first number of the register free this year, in the live and in the archived dossiers.
            Dim grid As String = Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*CourtsGridView1)&#39;,&#39;EditButtonField\$0&#39;").Groups(1).Value
            b.PostBack(grid, "EditButtonField$0")
            Dim numar As String = FieldName(b.Html, "txbNumar")
            Assert.Contains("value=""3"" name=""" & numar & """", b.Html)
            Threading.Thread.Sleep(1100)
            b.PostBack(grid, "SaveButtonField$0", numar, "1")
            Assert.Contains("Numar: 1<br />Redactor: Redactor 1811<br />An: " & Date.Today.Year & "<br />e folosit deja.", b.Html)
            Threading.Thread.Sleep(1100)
            b.PostBack(grid, "SaveButtonField$0", numar, "3")
            Assert.Contains("Modificarea numărului de hotarâre a fost salvată.", b.Html)
            Assert.Equal("3/" & Date.Today.Year, Db.Scalar("SELECT numar_full FROM Document WHERE id_document = " & doc))
            Assert.Matches("value=""3"" [^>]*/><span[^>]*>/" & Date.Today.Year & "</span>", b.Html)
            ' The register for Word: the preview of the rows and the file it writes.
            b.Post(FieldName(b.Html, "btnPreview"))
            Assert.Matches("1\.</span></td>\s*<td>3/" & Date.Today.Year & "</td><td>1811/2/\d+</td><td>Hotărâre</td>\s*<td>" & Date.Today.ToString("dd.MM.yyyy") & "</td><td>C1811</td>", b.Html)
            Dim word As String = WordFile(b.Html)
            Assert.Contains("<td>3/" & Date.Today.Year & "</td>", word)
            Assert.Contains("Registrul de evidenţă a redactării hotărârilor", word)
            Assert.Contains("size:21cm 29.7cm; mso-page-orientation:portrait", word)
            b.Post(FieldName(b.Html, "btnInapoi"))
            Assert.Contains("value=""Previzualizare""", b.Html)
        Finally
            Db.Exec("DELETE FROM L_Redactors WHERE id = " & r)
            Clean(1811, 1811)
        End Try
    End Sub

    Private Const Thousand As String = "(VALUES (0),(1),(2),(3),(4),(5),(6),(7),(8),(9)) a(n) CROSS JOIN (VALUES (0),(1),(2),(3),(4),(5),(6),(7),(8),(9)) b(n) " &
        "CROSS JOIN (VALUES (0),(1),(2),(3),(4),(5),(6),(7),(8),(9)) c(n)"

    <Fact>
    Public Sub WarrantsRegisterNumbersAWarrantAndExportsItsPages()
        ' Two warrants of a penal dossier numbered by register "Redactor 1821": one holds number 1
        ' of this year, the other none; the register proposes 2.
        Dim d As Long = NewDossier(1821, 2)
        Dim r As Integer = CInt(Db.Scalar("INSERT INTO L_Redactors (name, departmentid) VALUES (N'Redactor 1821', 2) SELECT SCOPE_IDENTITY()"))
        Dim w As Long = CLng(Db.Scalar("INSERT INTO Document (id_dosar, id_tipdocument, data, RedactorID) VALUES (" & d & ", 6, '20250302', " & r & ") SELECT SCOPE_IDENTITY()"))
        Db.Exec("INSERT INTO Document (id_dosar, id_tipdocument, data, RedactorID, numar_int, numar_year, numar) VALUES (" & d & ", 6, '20250301', " & r & ", 1, YEAR(GETDATE()), '1/' + CAST(YEAR(GETDATE()) AS varchar))")
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("rap_registru_warrants.aspx")
            Dim grid As String = Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*CourtsGridView1)&#39;,&#39;EditButtonField\$0&#39;").Groups(1).Value
            Assert.Matches("1821/2/\d+</td><td>Mandat de executare a pedepsei</td><td>02\.03\.2025</td><td>Redactor 1821</td>", b.Html)
            b.PostBack(grid, "EditButtonField$0")
            Dim numar As String = FieldName(b.Html, "txbNumar")
            Assert.Contains("value=""2"" name=""" & numar & """", b.Html)
            Threading.Thread.Sleep(1100)
            b.PostBack(grid, "SaveButtonField$0", numar, "1")
            Assert.Contains("Numar:'1' Redactor:" & r & " Year:" & Date.Today.Year & " is already in use!", b.Html)
            Threading.Thread.Sleep(1100)
            b.PostBack(grid, "SaveButtonField$0", numar, "2")
            Assert.Equal("2/" & Date.Today.Year, Db.Scalar("SELECT numar_full FROM Document WHERE id_document = " & w))
            ' The preview counts the warrants it shows, in pages of a thousand, and each page
            ' goes to Word: the thousand and first warrant is the second page's first.
            Db.Exec("INSERT INTO Document (id_dosar, id_tipdocument, data, RedactorID) SELECT " & d & ", 6, DATEADD(day, -(a.n * 100 + b.n * 10 + c.n), '20250201'), " & r & " FROM " & Thousand)
            b.Post(FieldName(b.Html, "btnPreview"))
            Assert.Contains("<option selected=""selected"" value=""1"">1-1000</option>", b.Html)
            Assert.Contains("<option value=""2"">1001-1002</option>", b.Html)
            Assert.Matches("1\.</span></td>\s*<td>2/" & Date.Today.Year & "</td><td>1821/2/\d+</td><td>Mandat de executare a pedepsei</td>\s*<td>02.03.2025</td>", b.Html)
            b.PostBack(FieldName(b.Html, "comboPages"), "", FieldName(b.Html, "comboPages"), "2")
            Assert.Matches("1001\.</span></td>\s*<td>[^<]*</td><td>1821/2/\d+</td><td>Mandat de executare a pedepsei</td>\s*<td>" & New Date(2025, 2, 1).AddDays(-998).ToString("dd.MM.yyyy") & "</td>", b.Html)
            Assert.Matches("1002\.</span>", b.Html)
            Dim word As String = WordFile(b.Html)
            Assert.Contains("GetRedactorsDocuments_(1001-1002).doc", b.Html)
            Assert.Contains("Registrul de evidenţă a mandatelor", word)
            Assert.Contains("1001.</span></td>", word)
            Assert.DoesNotContain(">1000.</span>", word)
            ' A warrant without a redactor is listed, and gets no number.
            Db.Exec("INSERT INTO Document (id_dosar, id_tipdocument, data) VALUES (" & d & ", 6, '20250215')")
            b.Post(FieldName(b.Html, "btnInapoi"))
            b.Post(FieldName(b.Html, "btnFiltreaza"))
            Assert.Contains("<td>Mandat de executare a pedepsei</td><td>15.02.2025</td>", b.Html)
            Threading.Thread.Sleep(1100)
            b.PostBack(grid, "EditButtonField$2")
            Assert.Contains("Niciun redactor nu este asociat documentului selectat.", b.Html)
            ' Filtered to fewer rows, the first row is edited.
            Dim start As String = FieldName(b.Html, "WcDataStart$date_z").Replace("$date_z", "")
            b.Post(FieldName(b.Html, "btnFiltreaza"), start & "$date_z", "2", start & "$date_l", "3", start & "$date_a", "2025")
            Threading.Thread.Sleep(1100)
            b.PostBack(grid, "EditButtonField$0")
            Assert.Contains("<td>Mandat de executare a pedepsei</td><td>02.03.2025</td>", b.Html)
            Assert.DoesNotContain("15.02.2025", b.Html)
        Finally
            Db.Exec("DELETE FROM L_Redactors WHERE id = " & r)
            Clean(1821, 1821)
        End Try
    End Sub

    <Fact>
    Public Sub DraftingRegisterFiltersTheSolutionsByTheirDraftingPeriod()
        ' The legal period for drafting a civil judgment at first instance is 30 days. Solutions
        ' pronounced 1 (in drafting), 28 (in drafting, 2 days left), 40 days ago (one drafted on time
        ' 35 days ago, one late 2 days ago).
        Dim d As Long = NewDossier(1831)
        Dim ago As Func(Of Integer, String) = Function(n) "DATEADD(day, -" & n & ", CONVERT(datetime, CONVERT(varchar(10), GETDATE(), 120), 120))"
        For Each s As String() In {({"1", "NULL", "1831-a"}), ({"28", "NULL", "1831-b"}), ({"40", ago(35), "1831-c"}), ({"40", ago(2), "1831-d"})}
            Db.Exec("INSERT INTO Document (id_dosar, id_tipdocument, data, data_redactare, descriere) VALUES (" & d & ", 1, " & ago(CInt(s(0))) & ", " & s(1) & ", N'" & s(2) & "')")
        Next
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("rap_registru_redactare.aspx")
            Dim rbl As String = FieldName(b.Html, "rblSolutionEditingTimes")
            Dim start As String = FieldName(b.Html, "WcDataStart$date_z").Replace("$date_z", "")
            Dim noStart() As String = {start & "$date_z", "", start & "$date_l", "", start & "$date_a", ""}
            Assert.DoesNotContain("diEditingDateFrom", b.Html)
            ' The period of reference is asked for the drafted solutions only.
            b.PostBack(Regex.Match(b.Html, "__doPostBack\(\\&#39;([^\\]*rblSolutionEditingTimes_1)").Groups(1).Value, "", noStart.Concat({rbl, "1"}).ToArray())
            Assert.Contains("diEditingDateFrom", b.Html)
            Dim from As String = FieldName(b.Html, "diEditingDateFrom$date_z").Replace("$date_z", "")
            Dim [to] As String = FieldName(b.Html, "diEditingDateTo$date_z").Replace("$date_z", "")
            b.Post(FieldName(b.Html, "btnFiltreaza"), noStart.Concat({rbl, "0"}).ToArray())
            Assert.Contains("1831-a", b.Html)
            Assert.Contains("1831-b", b.Html)
            Assert.DoesNotContain("1831-c", b.Html)
            b.Post(FieldName(b.Html, "btnFiltreaza"), noStart.Concat({rbl, "0", FieldName(b.Html, "chk3DaysExpiration"), "on"}).ToArray())
            Assert.DoesNotContain("1831-a", b.Html)
            Assert.Contains("1831-b", b.Html)
            Dim before As Date = Date.Today.AddDays(-60)
            Dim period() As String = {from & "$date_z", before.Day.ToString(), from & "$date_l", before.Month.ToString(), from & "$date_a", before.Year.ToString(),
                                      [to] & "$date_z", Date.Today.Day.ToString(), [to] & "$date_l", Date.Today.Month.ToString(), [to] & "$date_a", Date.Today.Year.ToString()}
            b.PostBack(Regex.Match(b.Html, "__doPostBack\(\\&#39;([^\\]*rblSolutionEditingTimes_1)").Groups(1).Value, "", noStart.Concat({rbl, "1", FieldName(b.Html, "chk3DaysExpiration"), Nothing}).ToArray())
            b.Post(FieldName(b.Html, "btnFiltreaza"), noStart.Concat(period).Concat({rbl, "1"}).ToArray())
            Assert.Contains("1831-c", b.Html)
            Assert.DoesNotContain("1831-d", b.Html)
            Assert.DoesNotContain("1831-b", b.Html)
            b.Post(FieldName(b.Html, "btnFiltreaza"), noStart.Concat(period).Concat({rbl, "2"}).ToArray())
            Assert.Contains("1831-d", b.Html)
            Assert.DoesNotContain("1831-c", b.Html)
            ' The period must be made of real dates.
            b.Post(FieldName(b.Html, "btnFiltreaza"), noStart.Concat(period).Concat({rbl, "2", from & "$date_l", "13"}).ToArray())
            Assert.Contains("Datele filtrului nu sunt specificate corect.", b.Html)
        Finally
            Clean(1831, 1831)
        End Try
    End Sub

    <Fact>
    Public Sub PostponementsRegisterListsTheNumberedPostponementsInPagesAndExportsThem()
        ' A penal execution (41) of dossier 1841 with the postponements of 2001 its register
        ' numbered: number 1 suspends it for 6 months; a thousand more fill a second page.
        Dim ex As Long = ExecutionsData.Execution(ExecutionsData.Dossier(1841), 41)
        Db.Exec("INSERT INTO Executions_Penal_Actions (ExecutionID, N_ActionTypeID, SuspensionPeriod_Months, ActionDate, Observations, s_DateCreated, Amanare_registry_number, Amanare_Year) " &
                "VALUES (" & ex & ", 1, 6, '20010105', N'amânare 1841', '20010103', 1, 2001) " &
                "INSERT INTO Executions_Penal_Actions (ExecutionID, N_ActionTypeID, s_DateCreated, Amanare_registry_number, Amanare_Year) " &
                "SELECT " & ex & ", 1, '20010104', 2 + a.n * 100 + b.n * 10 + c.n, 2001 FROM " & Thousand)
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("Rap_Amanare_registry.aspx")
            Dim from As String = FieldName(b.Html, "WcDateFrom$date_z").Replace("$date_z", "")
            Dim [to] As String = FieldName(b.Html, "WcDateTo$date_z").Replace("$date_z", "")
            Dim period = Function(day As String) {from & "$date_z", day, from & "$date_l", "1", from & "$date_a", "2001", [to] & "$date_z", "4", [to] & "$date_l", "1", [to] & "$date_a", "2001"}
            b.Post(FieldName(b.Html, "btnFiltreaza"), period("5"))
            Assert.Contains("Data de început trebuie să fie înaintea datei de sfârşit.", b.Html)
            b.Post(FieldName(b.Html, "btnFiltreaza"), period("3").Concat({FieldName(b.Html, "uxSortOrderList"), "ASC"}).ToArray())
            Assert.Matches("<td><span[^>]*>1/2001</span></td><td>03.01.2001</td><td><span[^>]*>41/2024</span></td>\s*<td>1841/2/2024</td><td>[^<]*</td><td><span[^>]*>6 luni</span></td>\s*<td>05.01.2001</td>", b.Html)
            Assert.Contains("<option value=""2"">1001-1001</option>", b.Html)
            ' The second page holds the thousand and first postponement, and its Word file too.
            b.PostBack(FieldName(b.Html, "comboPages"), "", FieldName(b.Html, "comboPages"), "2")
            Assert.Matches("<td><span[^>]*>1001/2001</span></td>", b.Html)
            Assert.DoesNotContain(">1/2001<", b.Html)
            Dim word As String = WordFile(b.Html)
            Assert.Contains("AMANARE_(1001-1001).doc", b.Html)
            Assert.Contains("Registrul de amânare a executărilor", word)
            Assert.Matches(">1001/2001</span>", word)
            Assert.Contains("size:29.7cm 21cm; mso-page-orientation:landscape", word)
            b.Post(FieldName(b.Html, "btnInapoi"))
            Assert.Contains("value=""Previzualizare""", b.Html)
        Finally
            Dim hearing As Object = Db.Scalar("SELECT id_sedinta FROM Sedinta_Dosar WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar = 1841)")
            Db.Exec("DELETE FROM Executions_Penal_Actions WHERE ExecutionID = " & ex & " DELETE FROM Executions_Penal_Objects WHERE Execution_ID = " & ex &
                    " DELETE FROM Executions_Penal WHERE id_execution = " & ex)
            Clean(1841, 1841)
            Db.Exec("DELETE FROM Sedinta WHERE id_sedinta = " & hearing.ToString())
        End Try
    End Sub

    ' The postback target of a link button (its id ends in id).
    Private Shared Function LinkTarget(ByVal html As String, ByVal id As String) As String
        Return Regex.Match(html, "__doPostBack\(&#39;([^&]*\$" & Regex.Escape(id) & ")&#39;").Groups(1).Value
    End Function

    ' Dossier numar registered on the day (civil department) with a plaintiff and the defendant of
    ' its name and address, heard by panel C<numar> on hearing, where a judgment (its number numar)
    ' closed it; the dossier's id.
    Private Shared Function HeardDossier(ByVal numar As Integer, ByVal registered As String, ByVal hearing As String) As Long
        Dim d As Long = NewDossier(numar, 1, registered)
        Dim h As Long() = NewHearing(numar, hearing)
        Db.Exec("INSERT INTO Parte (id_dosar, nume, id_tipcalitateparte, ordine) VALUES (" & d & ", N'Ionescu " & numar & "', 1, 1), (" & d & ", N'Popa " & numar & "', 2, 2) " &
                "INSERT INTO Adresa (id_parte, adresa, este_domiciliu) SELECT id_parte, N'Str. Lungă " & numar & "', 1 FROM Parte WHERE id_dosar = " & d & " AND id_tipcalitateparte = 1 " &
                "INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar, solutie_sumar) VALUES (" & h(1) & ", " & d & ", N'admite " & numar & "') " &
                "INSERT INTO Document (id_dosar, id_tipdocument, data, numar, numar_full) VALUES (" & d & ", 1, " & hearing & ", '" & numar & "', '" & numar & "/2001')")
        Return d
    End Function

    ' The period fields of the two date inputs from..to (day, month, year each).
    Private Shared Function DateFields(ByVal html As String, ByVal from As Date, ByVal [to] As Date) As String()
        Dim f As String = FieldName(html, "WcDateFrom$date_z").Replace("$date_z", ""), t As String = FieldName(html, "WcDateTo$date_z").Replace("$date_z", "")
        Return {f & "$date_z", from.Day.ToString(), f & "$date_l", from.Month.ToString(), f & "$date_a", from.Year.ToString(),
                t & "$date_z", [to].Day.ToString(), t & "$date_l", [to].Month.ToString(), t & "$date_a", [to].Year.ToString()}
    End Function

    ' The Word file the preview's link button writes and sends.
    Private Shared Function WordFileOfLink(ByVal b As Browser) As String
        b.PostBack(LinkTarget(b.Html, "hypDownloadDocument"), "")
        Assert.Equal(200, b.Status)
        Return System.Text.Encoding.Default.GetString(b.Bytes)
    End Function

    <Fact>
    Public Sub GeneralRegisterListsTheDossiersOfThePeriodAndDepartmentAndExportsThem()
        ' Dossier 1851, registered on 5 February 2001, came from a court and went out on appeal.
        Dim d As Long = HeardDossier(1851, "'20010205'", "'20010301'")
        Dim court As String = Db.Scalar("SELECT TOP 1 nume FROM v_N_Institutie_InstantaParchetOrganCercetare ORDER BY id").ToString()
        Db.Exec("INSERT INTO Dosar_Circuit_Extern (id_dosar, id_institutie_sursa, data_intrare) SELECT TOP 1 " & d & ", id, '20010204' FROM v_N_Institutie_InstantaParchetOrganCercetare ORDER BY id " &
                "INSERT INTO Dosar_Circuit_Extern (id_dosar, id_institutie_sursa, id_cale_atac, motiv, data_iesire) SELECT TOP 1 " & d & ", id, 2, N'Popa 1851', '20010320' FROM v_N_Institutie_InstantaParchetOrganCercetare ORDER BY id")
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("rap_registru_intern.aspx")
            Dim period() As String = DateFields(b.Html, New Date(2001, 2, 5), New Date(2001, 2, 5))
            b.Post(FieldName(b.Html, "btnFiltreaza"), period.Concat({FieldName(b.Html, "lstDepartment"), Nothing}).ToArray())
            Assert.Contains("Specificaţi departamentul", b.Html)
            b.Post(FieldName(b.Html, "btnFiltreaza"), period.Concat({FieldName(b.Html, "lstDepartment"), "1"}).ToArray())
            Assert.Matches("1\.</span>.*</td>\s*<td>1851/\d+/\d+</td><td>05.02.2001</td>", b.Html)
            Assert.Contains("- " & court & "</td>", b.Html)
            Assert.Matches("1\.</span> Ionescu 1851 \(Reclamant\) Str. Lungă 1851<br />", b.Html)
            Assert.Contains("01.03.2001 C1851 ORA 09:00<br />", b.Html)
            Assert.Matches("1\.</span> Hotărâre 1851 01.03.2001<br />", b.Html)
            Assert.Contains("- Apel<br /><br />- Popa 1851<br /><br />- 20/03/2001", b.Html)
            Dim word As String = WordFileOfLink(b)
            Assert.Contains("Registrul general", word)
            Assert.Contains("01.03.2001 C1851 ORA 09:00", word)
            Assert.Contains("size:21cm 29.7cm; mso-page-orientation:portrait", word)
        Finally
            Clean(1851, 1851)
        End Try
    End Sub

    <Fact>
    Public Sub InformationRegisterListsTheDossiersWithTheirHearingsCircuitsAndRelationsAndExportsThem()
        ' Dossier 1852 with six plaintiffs (the sixth is shown as "and other parties"), heard and
        ' closed by judgment 1852, moved to the penal department, related to another dossier.
        Dim d As Long = HeardDossier(1852, "'20010206'", "'20010302'")
        Db.Exec("INSERT INTO Parte (id_dosar, nume, id_tipcalitateparte) VALUES (" & d & ", N'Ionescu 1852 b', 1), (" & d & ", N'Ionescu 1852 c', 1), (" & d & ", N'Ionescu 1852 d', 1), " &
                "(" & d & ", N'Ionescu 1852 e', 1), (" & d & ", N'Ionescu 1852 f', 1) " &
                "INSERT INTO Department_Movement (id_dosar, numar_national, id_departament_sursa, id_departament_destinatie, id_institutie, data, id_personal) " &
                "SELECT id_dosar, numar_national, 1, 2, 1, '20010310', 1 FROM Dosar WHERE id_dosar = " & d & " " &
                "INSERT INTO Relatie (id_sursa, numar_sursa, tip_sursa, numar_destinatie, tip_destinatie, tiprelatie) VALUES (" & d & ", '1852', 1, '99/1852/2000', 1, N'conexat')")
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("rap_registru_informativ.aspx")
            b.Post(FieldName(b.Html, "btnFiltreaza"), DateFields(b.Html, New Date(2001, 2, 6), New Date(2001, 2, 6)).Concat({FieldName(b.Html, "lstDepartment"), "1"}).ToArray())
            Assert.Matches("1\.</span>.*</td>\s*<td>1852/\d+/\d+</td><td>06.02.2001</td>", b.Html)
            Assert.Contains("Ionescu 1852 (Reclamant)<br />Ionescu 1852 b (Reclamant)<br />Ionescu 1852 c (Reclamant)<br />Ionescu 1852 d (Reclamant)<br />Ionescu 1852 e (Reclamant)<br />şi alte părţi (Reclamant)<br />Popa 1852 (Pârât)<br />", b.Html)
            Assert.Contains("02.03.2001 C1852 admite 1852<br />", b.Html)
            Assert.Contains("1852/2001 / 02.03.2001<br />", b.Html)
            Assert.Contains("- ieşit de la Secţia I civilă către Secţia penală în 10.03.2001", b.Html)
            Assert.Contains("conexat 99/1852/2000<br />", b.Html)
            Dim word As String = WordFileOfLink(b)
            Assert.Contains("Registrul informativ", word)
            Assert.Contains("conexat 99/1852/2000", word)
        Finally
            Clean(1852, 1852)
        End Try
    End Sub

    <Fact>
    Public Sub AlphabeticalIndexListsThePartiesOfALetterOrNameByNameAndExportsThem()
        ' Parties of dossiers 1861 and 1862 of the department; dossier 1863 is confidential.
        Dim d1 As Long = NewDossier(1861, 1, "'20010207'"), d2 As Long = NewDossier(1862, 1, "'20010208'"), d3 As Long = NewDossier(1863, 1, "'20010208'")
        Db.Exec("UPDATE Dosar SET confidential = 1 WHERE id_dosar = " & d3 & " " &
                "INSERT INTO Parte (id_dosar, nume, id_tipcalitateparte) VALUES (" & d1 & ", N'Zamfir 1861', 1), (" & d2 & ", N'Barbu 1861', 2), (" & d2 & ", N'Avram 1861', 1), (" & d3 & ", N'Albu 1861', 1)")
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("rap_opis_alfabetic.aspx")
            Dim letter As String = FieldName(b.Html, "cmbOpis")
            b.Post(FieldName(b.Html, "btnFiltreaza"), letter, "Toate", FieldName(b.Html, "txtNumeParte"), "1861")
            Assert.Matches("1\.</span>.*</td>\s*<td>Avram 1861</td><td>Reclamant</td><td>1862/\d+/\d+</td>\s*<td>08.02.2001</td>", b.Html)
            Assert.Matches("2\.</span>.*</td>\s*<td>Barbu 1861</td>", b.Html)
            Assert.Matches("3\.</span>.*</td>\s*<td>Zamfir 1861</td>", b.Html)
            Assert.DoesNotContain("Albu 1861", b.Html)
            Dim word As String = WordFile(b.Html)
            Assert.Contains("Opis alfabetic", word)
            Assert.Contains("<td>Zamfir 1861</td>", word)
            ' A letter's link chooses the letter; only its parties are listed.
            b.Post(FieldName(b.Html, "btnInapoi"))
            b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)""[^>]*>Z</a>").Groups(1).Value, "")
            Assert.Contains("<option selected=""selected"" value=""Z"">Z</option>", b.Html)
            b.Post(FieldName(b.Html, "btnFiltreaza"), FieldName(b.Html, "txtNumeParte"), "1861")
            Assert.Contains("<td>Zamfir 1861</td>", b.Html)
            Assert.DoesNotContain("Avram 1861", b.Html)
        Finally
            Clean(1861, 1863)
        End Try
    End Sub

    <Fact>
    Public Sub AlphabeticalIndexFiltersByTheObjectOfTheChosenMatterAndByPartOfTheDate()
        ' Dinu 1864 a is a party of a claim registered in 2001, Dinu 1864 b of a divorce in 2002.
        Dim d1 As Long = NewDossier(1864, 1, "'20010207'"), d2 As Long = NewDossier(1865, 1, "'20020309'")
        Db.Exec("UPDATE Dosar SET id_tipobiectdosar = 5 WHERE id_dosar = " & d2 & " " &
                "INSERT INTO Parte (id_dosar, nume, id_tipcalitateparte) VALUES (" & d1 & ", N'Dinu 1864 a', 1), (" & d2 & ", N'Dinu 1864 b', 1)")
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("rap_opis_alfabetic.aspx")
            ' The matter chosen offers its objects.
            Dim matter As String = FieldName(b.Html, "WcComboIdCategorieCaz$DropDownList1")
            b.PostBack(matter, "", matter, "2")
            Dim obj As String = FieldName(b.Html, "WcComboObiectul$DropDownList1")
            Assert.Contains("<option value=""5"">divorţ</option>", b.Html)
            Assert.DoesNotContain(">furt</option>", b.Html)
            Dim form() As String = {FieldName(b.Html, "cmbOpis"), "Toate", FieldName(b.Html, "txtNumeParte"), "Dinu 1864"}
            Dim year As String = FieldName(b.Html, "WcData$date_a")
            b.Post(FieldName(b.Html, "btnFiltreaza"), form.Concat({obj, "5"}).ToArray())
            Assert.Contains("<td>Dinu 1864 b</td>", b.Html)
            Assert.DoesNotContain("<td>Dinu 1864 a</td>", b.Html)
            ' The year alone of the registration date.
            b.Post(FieldName(b.Html, "btnInapoi"))
            b.Post(FieldName(b.Html, "btnFiltreaza"), form.Concat({obj, "0", year, "2001"}).ToArray())
            Assert.Contains("<td>Dinu 1864 a</td>", b.Html)
            Assert.DoesNotContain("<td>Dinu 1864 b</td>", b.Html)
            b.Post(FieldName(b.Html, "btnInapoi"))
            b.Post(FieldName(b.Html, "btnFiltreaza"), form.Concat({obj, "0", year, "2001", year.Replace("$date_a", "$date_l"), "13"}).ToArray())
            Assert.Contains("Data creare is not correct!", b.Html)
            Assert.DoesNotContain("<td>Dinu 1864 a</td>", b.Html)
        Finally
            Clean(1864, 1865)
        End Try
    End Sub

    <Fact>
    Public Sub TermsRegisterListsTheDossiersOfAHearingChosenByDateAndPanelAndExportsThem()
        ' Dossier 1871 heard on 10 March 2001 by panel C1871, earlier on 10 February by C1872, and
        ' today by C1873.
        Dim d As Long = HeardDossier(1871, "'20010115'", "'20010310'")
        Dim earlier As Long() = NewHearing(1872, "'20010210'")
        Dim today As Long() = NewHearing(1873, "CONVERT(datetime, CONVERT(varchar(10), GETDATE(), 120), 120)")
        Db.Exec("INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar) VALUES (" & earlier(1) & ", " & d & "), (" & today(1) & ", " & d & ")")
        Dim hearing As String = Db.Scalar("SELECT id_sedinta FROM Sedinta WHERE id_complet = (SELECT id_complet FROM Complet WHERE nume = N'C1871')").ToString()
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("rap_registru_termene.aspx")
            Dim day As String = FieldName(b.Html, "WcData$date_z").Replace("$date_z", "")
            ' A day of the calendar offers the panels sitting that day; so does a date written in.
            b.PostBack(Regex.Match(b.Html, "__doPostBack\('([^']*\$Calendar1)'").Groups(1).Value, (Date.Today - New Date(2000, 1, 1)).Days.ToString())
            Assert.Contains(">C1873</option>", b.Html)
            Assert.DoesNotContain(">C1871</option>", b.Html)
            Dim march10() As String = {day & "$date_z", "10", day & "$date_l", "3", day & "$date_a", "2001"}
            b.Post(FieldName(b.Html, "btnAlege"), march10)
            Dim panel As String = FieldName(b.Html, "WcComboIdComplet$DropDownList1")
            Assert.Contains("<option value=""" & hearing & """>C1871</option>", b.Html)
            b.Post(FieldName(b.Html, "btnFiltreaza"), march10.Concat({panel, "0"}).ToArray())
            Assert.Contains("Selectaţi un complet.", b.Html)
            b.Post(FieldName(b.Html, "btnFiltreaza"), march10.Concat({panel, hearing}).ToArray())
            Assert.Matches("1\.</span>.*</td>\s*<td>1871/\d+/\d+</td><td>15.01.2001</td><td>Ionescu 1871</td>\s*<td>[^<]*</td><td>Fond</td>\s*<td>10.02.2001[^<]* - C1872</td><td>admite 1871</td>", b.Html)
            Dim word As String = WordFile(b.Html)
            Assert.Contains("Registrul de termene", word)
            Assert.Contains("<td>admite 1871</td>", word)
        Finally
            Clean(1871, 1873)
        End Try
    End Sub
End Class
