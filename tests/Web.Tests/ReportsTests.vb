Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

' The statistical reports, run as a user does over HTTP from the reports menu: each
' report's filter, the rows its procedure or query computes from the data the other pages enter,
' its pages, the Word file it writes and back. The data of these tests are the dossiers numbered
' 19000-19999 (19xxx/2/2098) and the courts 19901-19909; Clean removes them.
Public Class ReportsTests
    Implements IDisposable

    Private Const Dossiers As String = "(SELECT id_dosar FROM Dosar WHERE numar BETWEEN 19000 AND 19999)"

    Public Sub New()
        Clean()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clean()
    End Sub

    Private Shared Sub Clean()
        Const executions As String = "(SELECT id_execution FROM Executions_Penal WHERE Dossier_ID IN " & Dossiers & ")"
        Const hearings As String = "(SELECT id_sedinta FROM Sedinta WHERE ora = '19:19' OR id_sedinta IN (SELECT id_sedinta FROM Sedinta_Dosar WHERE id_dosar IN " & Dossiers & "))"
        Const parties As String = "(SELECT id_parte FROM Parte WHERE id_dosar IN " & Dossiers & ")"
        Db.Exec("DELETE FROM Document_Executions_Penal WHERE id_execution IN " & executions & " " &
                "DELETE FROM Executions_Penal_Evdet_Transfer WHERE ID IN " & executions & " " &
                "DELETE FROM Executions_Penal_Objects WHERE Execution_ID IN " & executions & " " &
                "DELETE FROM Executions_Penal WHERE id_execution IN " & executions & " " &
                "DELETE FROM Sedinta_Componenta WHERE id_sedinta IN " & hearings & " " &
                "DELETE FROM Sedinta_Dosar_Document WHERE id_dosar IN " & Dossiers & " " &
                "DELETE FROM Sedinta_Dosar_Taxa WHERE id_dosar IN " & Dossiers & " " &
                "DELETE FROM Sedinta WHERE id_sedinta IN " & hearings & " " &
                "DELETE FROM Sedinta_Dosar WHERE id_dosar IN " & Dossiers & " " &
                "DELETE FROM Document_Flux_Extern WHERE id_document IN (SELECT id_document FROM Document WHERE id_dosar IN " & Dossiers & ") " &
                "DELETE FROM Cale_Atac WHERE id_dosar IN " & Dossiers & " " &
                "DELETE FROM Document WHERE id_dosar IN " & Dossiers & " " &
                "DELETE FROM Adresa WHERE id_parte IN " & parties & " " &
                "DELETE FROM Parte_Detalii WHERE id_parte IN " & parties & " " &
                "DELETE FROM Parte WHERE id_dosar IN " & Dossiers & " " &
                "DELETE FROM Dosar_Inclus WHERE id_dosar IN " & Dossiers & " " &
                "DELETE FROM SolutionsFromOtherCourts WHERE d_dosar_id IN " & Dossiers & " " &
                "DELETE FROM ProsecutorDossiers WHERE id_dosar IN " & Dossiers & " " &
                "DELETE FROM Dosar_Circuit_Intern WHERE id_dosar IN " & Dossiers & " " &
                "DELETE FROM Version_History WHERE id_dosar_src IN " & Dossiers & " " &
                "DELETE FROM Dosar WHERE numar BETWEEN 19000 AND 19999 " &
                "DELETE FROM Institutie WHERE id BETWEEN 19901 AND 19909")
    End Sub

    ' Opens a report as the reports menu links it.
    Private Shared Function FromMenu(ByVal b As Browser, ByVal title As String) As String
        b.Get("main.aspx")
        Dim href As String = Regex.Match(b.Html, "<a href=""([^""]*)"">" & Regex.Escape(title) & "</a>").Groups(1).Value
        Assert.NotEqual("", href)
        Return b.Get(href.TrimStart("/"c))
    End Function

    ' A dossier numar/2/2098 of the first department; returns its id.
    Private Shared Function Dossier(ByVal numar As Integer, ByVal matter As Integer, ByVal stage As Integer, ByVal data As String,
                                    Optional ByVal objectType As Integer = 1) As Long
        Return CLng(Db.Scalar("INSERT INTO Dosar (numar, numar_national, data, data_inregistrarii, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, creator) " &
                              "VALUES (" & numar & ", '" & numar & "/2/2098', '" & data & "', '" & data & "', 1, " & matter & ", " & stage & ", " & objectType & ", 1) SELECT SCOPE_IDENTITY()"))
    End Function

    Private Shared Function Party(ByVal dossier As Long, ByVal name As String, ByVal role As Integer, ByVal side As Integer) As Long
        Return CLng(Db.Scalar("INSERT INTO Parte (id_dosar, nume, id_tipcalitateparte, ordine, ordine_in_dosar, id_tiporganizatieparte) VALUES (" &
                              dossier & ", N'" & name & "', " & role & ", " & side & ", 1, 1) SELECT SCOPE_IDENTITY()"))
    End Function

    Private Shared Function Document(ByVal dossier As Long, ByVal type As Integer, ByVal numar As String, ByVal data As String, Optional ByVal parties As String = "NULL") As Long
        Return CLng(Db.Scalar("INSERT INTO Document (id_dosar, id_departament, id_tipdocument, numar, data, id_parte) VALUES (" &
                              dossier & ", 1, " & type & ", '" & numar & "', '" & data & "', " & parties & ") SELECT SCOPE_IDENTITY()"))
    End Function

    ' The date boxes of a date control, filled with dd/mm/yyyy.
    Private Shared Function DateBoxes(ByVal control As String, ByVal d As String) As String()
        Dim p As String() = d.Split("/"c)
        Return {control & "$date_z", p(0), control & "$date_l", p(1), control & "$date_a", p(2)}
    End Function

    ' The register's preview (its rows as text, tags left out).
    Private Shared Function Preview(ByVal html As String) As String
        Dim m As Match = Regex.Match(html, "<div id=""divPreview"">([\s\S]*)</form>")
        Assert.True(m.Success, "no preview")
        Return Regex.Replace(WebUtility.HtmlDecode(Regex.Replace(m.Groups(1).Value, "<[^>]*>", " ")), "\s+", " ")
    End Function

    ' The Word file the register links to, downloaded as the browser does; its text.
    Private Shared Function WordFile(ByVal b As Browser) As String
        Dim href As String = Regex.Match(b.Html, "<a id=""hypDownloadDocument"" href=""([^""]*)""").Groups(1).Value
        Assert.EndsWith(".doc", href)
        b.Get(WebUtility.HtmlDecode(href).TrimStart("/"c))
        Assert.Equal(200, b.Status)
        Return Encoding.UTF8.GetString(b.Bytes)
    End Function

    <Fact>
    Public Sub InstitutionsReportListsTheActiveCourtsInAWordFile()
        Db.Exec("INSERT INTO Institutie (id, nume, activ, id_tipentitatejudiciara) VALUES (19901, N'Judecătoria T19', 1, 2), (19902, N'Judecătoria T19 desfiinţată', 0, 2), (19903, N'Parchetul T19', 1, 3)")
        Dim b As Browser = LogIn()
        FromMenu(b, "Instituţii")
        Assert.Contains("<td ><b>19901</b></td><td ><b>Judecătoria T19</b></td>", b.Html)
        Assert.DoesNotContain("desfiinţată", b.Html)
        Assert.DoesNotContain("Parchetul T19", b.Html)
        b.Get(Regex.Match(b.Html, "<a href='/(Templates/Reports/r\d+_rap_institutie\.doc)'").Groups(1).Value)
        Dim file As String = Encoding.UTF8.GetString(b.Bytes)
        Assert.Contains("TRIBUNALUL EXEMPLU", file)
        Assert.Contains("Lista instanţelor de judecată", file)
        Assert.Contains("<td ><b>19901</b></td><td ><b>Judecătoria T19</b></td>", file)
    End Sub

    <Fact>
    Public Sub ProsecutorSheetShowsTheFileTheProsecutorSent()
        Dim d As Long = Dossier(19001, 1, 1, "20980110")
        Db.Exec("INSERT INTO ProsecutorDossiers (id_dosar, ProsecutorNumarNational, XmlContent, ProsecutorIDTransfer) VALUES (" & d & ", '19/P/2097', N'&lt;p&gt;Inculpat: T19 Popescu&lt;/p&gt;', 1)")
        Dim b As Browser = LogIn()
        b.Get("ProsecutorFisa.aspx?id_dosar=" & d)
        Assert.Contains("<div id=""divContent""><p>Inculpat: T19 Popescu</p></div>", b.Html)
    End Sub

    <Fact>
    Public Sub DuplicatesReportListsTheSimilarDossiersOfThePeriod()
        ' Dossiers with the same object and a party of the same name are similar; another object
        ' or no common party is not.
        Dim d1 As Long = Dossier(19101, 2, 1, "20980110"), d2 As Long = Dossier(19102, 2, 1, "20980112")
        Dim d3 As Long = Dossier(19103, 2, 1, "20980111", 3), d4 As Long = Dossier(19104, 2, 1, "20980111")
        Party(d1, "T19 Ionescu Vasile", 1, 1) : Party(d2, "T19 Ionescu Vasile", 2, 2) : Party(d3, "T19 Ionescu Vasile", 1, 1) : Party(d4, "T19 Pop Ana", 1, 1)
        Dim b As Browser = LogIn()
        FromMenu(b, "Duplicate")
        b.Post("btbGenerate", DateBoxes("dataInceput", "01/01/2098").Concat(DateBoxes("dataSfarsit", "11/01/2098")).ToArray())
        Assert.Matches("<td>19101/2/2098</td><td>10\.01\.2098</td><td>pretenţii</td><td>\s*<a [^>]*href=""dosar_detalii.aspx\?id_dosar=" & d2 & """>19102/2/2098</a>\s*</td>", b.Html)
        Assert.DoesNotContain("<td>19102/2/2098</td>", b.Html)
        Assert.DoesNotContain("19103/2/2098", b.Html)
        Assert.DoesNotContain("19104/2/2098", b.Html)
        ' The whole period, sorted by number one way then the other.
        b.Post("btbGenerate", DateBoxes("dataSfarsit", "12/01/2098"))
        b.PostBack("CourtsGridView1", "Sort$NrNational")
        Assert.Matches("<td>19101/2/2098</td>[\s\S]*<td>19102/2/2098</td>", b.Html)
        b.PostBack("CourtsGridView1", "Sort$NrNational")
        Assert.Matches("<td>19102/2/2098</td>[\s\S]*<td>19101/2/2098</td>", b.Html)
    End Sub

    <Fact>
    Public Sub CircuitReportFiltersTheMovesByLocationDirectionNumberAndDate()
        Dim d As Long = Dossier(19201, 2, 1, "20980110")
        Dim registry As String = Db.Scalar("SELECT id_locatie_intern FROM Locatie_Intern WHERE nume = 'Registratură'").ToString()
        Dim archive As String = Db.Scalar("SELECT id_locatie_intern FROM Locatie_Intern WHERE nume = 'Arhivă'").ToString()
        Db.Exec("INSERT INTO Dosar_Circuit_Intern (id_dosar, in_out, data_operatie, id_locatie_intern_sursa, id_locatie_intern_destinatie) VALUES " &
                "(" & d & ", 1, '20980115', " & registry & ", " & archive & "), (" & d & ", 1, '20980120', " & archive & ", " & registry & ")")
        Dim b As Browser = LogIn()
        FromMenu(b, "Circuitul dosarelor")
        b.Post("btnFiltreaza", "tbxNrDosar", "19201/2/2098")
        Assert.Contains("<td>19201/2/2098</td><td>15.01.2098</td><td>Registratură</td><td>Arhivă</td>", b.Html)
        Assert.Contains("<td>19201/2/2098</td><td>20.01.2098</td><td>Arhivă</td><td>Registratură</td>", b.Html)
        ' Sorted by date one way then the other.
        b.PostBack("CourtsGridView1", "Sort$DataInregistrarii")
        Assert.Matches("<td>15\.01\.2098</td>[\s\S]*<td>20\.01\.2098</td>", b.Html)
        b.PostBack("CourtsGridView1", "Sort$DataInregistrarii")
        Assert.Matches("<td>20\.01\.2098</td>[\s\S]*<td>15\.01\.2098</td>", b.Html)
        ' Out of the archive, then into it.
        b.Post("btnFiltreaza", "ddlLocatie", archive, "rbDirectie", "1")
        Assert.Contains("<td>20.01.2098</td>", b.Html)
        Assert.DoesNotContain("<td>15.01.2098</td>", b.Html)
        b.Post("btnFiltreaza", "ddlLocatie", archive, "rbDirectie", "2")
        Assert.Contains("<td>15.01.2098</td>", b.Html)
        Assert.DoesNotContain("<td>20.01.2098</td>", b.Html)
        b.Post("btnFiltreaza", {"ddlLocatie", "0"}.Concat(DateBoxes("WcDateOfRecord", "20/01/2098")).ToArray())
        Assert.Contains("<td>20.01.2098</td>", b.Html)
        Assert.DoesNotContain("<td>15.01.2098</td>", b.Html)
    End Sub

    <Fact>
    Public Sub FeesReportFiltersPagesAndPrintsTheFees()
        ' A fee and a payment against it entered on the dossier's fees page; its legal basis and
        ' payment facility set on it.
        Dim d As Long = Dossier(19301, 2, 1, "20980110")
        Dim b As Browser = LogIn()
        b.Get("dosar_taxe_edit.aspx?id_dosar=" & d)
        b.Post("btn_adauga", "actiune", "adauga", "id_taxa", "1", "data_ziua", "10", "data_luna", "3", "data_anul", "2098", "valoare", "150,50", "nume", "T19 Popescu")
        Dim fee As String = Db.Scalar("SELECT id_sedinta_dosar_taxa FROM Sedinta_Dosar_Taxa WHERE id_dosar = " & d).ToString()
        b.Get("dosar_taxe_edit.aspx?id_dosar=" & d & "&id_parinte=" & fee)
        b.Post("btn_adauga", "actiune", "adauga", "data_ziua", "11", "data_luna", "3", "data_anul", "2098", "valoare", "50", "nume", "T19 Popescu")
        Db.Exec("UPDATE Sedinta_Dosar_Taxa SET id_temeilegal = 2, id_facilitate = 2 WHERE id_sedinta_dosar_taxa = " & fee)
        ' Eleven fees of another dossier, of the other legal basis.
        Dim d2 As Long = Dossier(19302, 2, 2, "20980120", 3)
        For i As Integer = 1 To 11
            Db.Exec("INSERT INTO Sedinta_Dosar_Taxa (id_dosar, id_tiptaxa, data, valoare, id_temeilegal) VALUES (" & d2 & ", 1, '20980301', " & i & ", 1)")
        Next
        FromMenu(b, "Taxe")
        b.Post("btnSearch", "txbNumarNational", "19301/2/2098")
        Assert.Contains("<td>19301/2/2098</td><td>OUG 80/2013 art. 4</td><td>150,50</td><td>50,00</td><td>Da</td>", b.Html)
        ' The legal basis, the dossier's date and stage narrow the list.
        Dim basis As String = Regex.Match(b.Html, "name=""(chkTemei\$\d+)"" value=""2""").Groups(1).Value
        b.Post("btnSearch", "txbNumarNational", "", basis, "2")
        Assert.Contains("<td>19301/2/2098</td>", b.Html)
        Assert.DoesNotContain("<td>19302/2/2098</td>", b.Html)
        b.Post("btnSearch", {basis, Nothing}.Concat(DateBoxes("dpDateFrom", "15/01/2098")).ToArray())
        Assert.DoesNotContain("<td>19301/2/2098</td>", b.Html)
        Assert.Contains("<td>19302/2/2098</td>", b.Html)
        b.Post("btnSearch", "ddlStadiuProc", "1")
        Assert.Contains("Nu există inregistrări care să respecte condiţiile specificate.", b.Html)
        ' The subjects found by a piece of their name; the one chosen narrows the list.
        b.Post("btnCauta", "ddlStadiuProc", "-1", "txtObject", "executare")
        Assert.Contains("<option value=""3"">contestaţie la executare -&gt; Civil</option>", b.Html)
        Assert.DoesNotContain("pretenţii -&gt;", b.Html)
        b.Post("btnSearch", "ddlObiectulPrincipal", "3")
        Assert.Contains("<td>19302/2/2098</td>", b.Html)
        b.Post("btnCauta", "txtObject", "")
        b.Post("btnSearch", {"ddlObiectulPrincipal", "1"}.Concat(DateBoxes("dpDateFrom", "01/01/2098")).ToArray())
        Assert.Contains("<td>19301/2/2098</td>", b.Html)
        Assert.DoesNotContain("<td>19302/2/2098</td>", b.Html)
        b.Post("btnSearch", "ddlObiectulPrincipal", "-1")
        ' Ten fees a page: the eleventh is on the second page.
        b.Post("btnSearch", "ddlStadiuProc", "-1", "txbNumarNational", "19302/2/2098")
        Assert.Equal(10, Regex.Matches(b.Html, "<td>19302/2/2098</td>").Count)
        b.PostBack("gvSearchResults", "Page$2")
        Assert.Equal(1, Regex.Matches(b.Html, "<td>19302/2/2098</td>").Count)
        ' The print view lists them all without the menu; back returns to the filter.
        b.Post("btnPrint")
        Assert.Equal(11, Regex.Matches(b.Html, "<td>19302/2/2098</td>").Count)
        Assert.DoesNotContain("name=""btnSearch""", b.Html)
        b.Post("btnBack")
        Assert.Contains("name=""btnSearch""", b.Html)
    End Sub

    <Fact>
    Public Sub PreventiveMeasuresRegisterListsTheConclusionsAtFirstInstance()
        ' Penal dossiers at first instance: the conclusion with its defendant and the dossier's
        ' warrant; the decision that closes the dossier, a civil conclusion and one on appeal are
        ' left out.
        Dim d As Long = Dossier(19401, 1, 1, "20980201", 2)
        Dim p As Long = Party(d, "T19 Popa Dan", 5, 2)
        Document(d, 2, "15", "20980205", "'|" & p & "|'")
        Document(d, 6, "7/M", "20980206")
        Document(d, 1, "100", "20980210")
        Document(Dossier(19402, 2, 1, "20980201"), 2, "16", "20980205")
        Document(Dossier(19403, 1, 2, "20980201", 2), 2, "17", "20980205")
        Dim b As Browser = LogIn()
        FromMenu(b, "Mandate de arestare preventivă")
        b.Post("btnFiltreaza", DateBoxes("WcDateFrom", "01/02/2098").Concat(DateBoxes("WcDateTo", "28/02/2098")).Concat({"format", "rbA3", "orientare", "rbPortrait"}).ToArray())
        Dim rows As String = Preview(b.Html)
        Assert.Contains("în perioada: 01.02.2098 - 28.02.2098", rows)
        Assert.Contains("1. 19401/2/2098 01.02.2098 15 05.02.2098 T19 Popa Dan", rows)
        Assert.Contains("7/M / 06/02/2098", rows)
        Assert.DoesNotContain(" 100 ", rows)
        Assert.DoesNotContain("19402/2/2098", rows)
        Assert.DoesNotContain("19403/2/2098", rows)
        Dim file As String = WordFile(b)
        Assert.Contains("size:29.7cm 42cm; mso-page-orientation:portrait;", file)
        Assert.Contains("Registrul măsurilor de prevenire luate în cursul judecăţii (fond)", file)
        Assert.Contains("<td>19401/2/2098</td>", file)
        ' Back to the filter: a period that ends before it starts is refused.
        b.Get("RapPar07_MandatelorDeArestarePreventiva.aspx")
        b.Post("btnFiltreaza", DateBoxes("WcDateFrom", "01/03/2098").Concat(DateBoxes("WcDateTo", "28/02/2098")).ToArray())
        Assert.Contains("Data de început trebuie să fie înaintea datei de sfârşit.", b.Html)
        Assert.DoesNotContain("<div id=""divPreview"">", b.Html)
    End Sub

    <Fact>
    Public Sub RegisterShowsAThousandRowsAPageAndWritesEachPage()
        Dim d As Long = Dossier(19410, 1, 1, "20980201", 2)
        Db.Exec("INSERT INTO Document (id_dosar, id_departament, id_tipdocument, numar, data) SELECT " & d & ", 1, 2, CAST(n AS varchar(10)), DATEADD(minute, n, '20980301') " &
                "FROM (SELECT TOP 1001 ROW_NUMBER() OVER (ORDER BY a.id) AS n FROM N_TipDocument a, N_TipDocument b, N_TipDocument c) x")
        Dim b As Browser = LogIn()
        FromMenu(b, "Mandate de arestare preventivă")
        b.Post("btnFiltreaza", DateBoxes("WcDateFrom", "01/03/2098"))
        Assert.Contains("<option selected=""selected"" value=""1"">1-1000</option>", b.Html)
        Assert.Contains("<option value=""2"">1001-1001</option>", b.Html)
        Assert.Contains("1000. 19410/2/2098", Preview(b.Html))
        Assert.DoesNotContain("1001. 19410/2/2098", Preview(b.Html))
        b.PostBack("comboPages", "", "comboPages", "2")
        Dim rows As String = Preview(b.Html)
        Assert.Contains("2 [1001-1001]", rows)
        Assert.Contains("1001. 19410/2/2098 01.02.2098 1001 ", rows)
        Assert.DoesNotContain("1000. ", rows)
        Assert.Contains("RapPar07_MandatelorDeArestarePreventiva_(1001-1001).doc", b.Html)
        Assert.Contains("<td>1001</td>", WordFile(b))
    End Sub

    <Fact>
    Public Sub ValuesRegisterListsTheCrimeObjectsOfTheDossiersReceived()
        Dim d As Long = Dossier(19501, 1, 1, "20980201", 2)
        Party(d, "T19 Vlad Ion", 5, 2)
        Db.Exec("UPDATE Dosar SET CrimeObjects = 1, CrimeObjectsText = N'un cuţit T19' WHERE id_dosar = " & d & " " &
                "INSERT INTO Dosar_Inclus (id_dosar, numar, data) VALUES (" & d & ", '88/P/2097', '20971215') " &
                "UPDATE Dosar SET CrimeObjects = 1 WHERE id_dosar = " & Dossier(19502, 1, 1, "20980201", 2))
        Dossier(19503, 1, 1, "20980201", 2)
        Dim b As Browser = LogIn()
        FromMenu(b, "Valori şi obiecte ale infracţiunilor")
        b.Post("btnFiltreaza", DateBoxes("WcDateFrom", "01/02/2098").Concat(DateBoxes("WcDateTo", "01/02/2098")).ToArray())
        Dim rows As String = Preview(b.Html)
        Assert.Contains("1. 19501/2/2098 01.02.2098 furt T19 Vlad Ion 88/P/2097 - (15.12.2097) un cuţit T19", rows)
        Assert.DoesNotContain("19502/2/2098", rows)
        Assert.DoesNotContain("19503/2/2098", rows)
        b.Post("btnInapoi")
        Assert.DoesNotContain("<div id=""divPreview"">", b.Html)
        b.Post("btnFiltreaza")
        Assert.Contains("un cuţit T19", WordFile(b))
    End Sub

    <Fact>
    Public Sub JudicialControlRegisterListsTheSolutionsOfTheControlCourts()
        ' Two solutions drafted by the clerk and by the administrator, whose control solutions
        ' came in April and May.
        Dim clerk As String = Db.Scalar("SELECT id_personal FROM Personal WHERE utilizator = 'grefier'").ToString()
        Dim admin As String = Db.Scalar("SELECT id_personal FROM Personal WHERE utilizator = 'admin'").ToString()
        Dim d1 As Long = Dossier(19601, 2, 1, "20980110"), d2 As Long = Dossier(19602, 2, 1, "20980120")
        Db.Exec("UPDATE Document SET id_personal_redactare = " & clerk & " WHERE id_document = " & Document(d1, 1, "100", "20980301") & " " &
                "UPDATE Document SET id_personal_redactare = " & admin & " WHERE id_document = " & Document(d2, 1, "200", "20980302") & " " &
                "INSERT INTO SolutionsFromOtherCourts (source_numar_national, source_institute_id, source_session_date, source_solution_type_id, source_solution_document_number, d_received_date, d_dosar_id, d_numar_national) VALUES " &
                "('19601/1601/2098', 1601, '20980401', 2, '300/A', '20980410', " & d1 & ", '19601/2/2098'), ('19602/1601/2098', 1601, '20980501', 3, '400/A', '20980510', " & d2 & ", '19602/2/2098')")
        Dim b As Browser = LogIn()
        FromMenu(b, "Practica controlului judiciar")
        b.Post("btnFiltreaza", "txtNrUnic", "196")
        Dim rows As String = Preview(b.Html)
        Assert.Contains("1. 19601/2/2098 10.01.2098 pretenţii Hotărâre 100 / 01.03.2098 Ionescu Maria Curtea de Apel Exemplu 19601/1601/2098 Admite 300/A / 01.04.2098 10.04.2098", rows)
        Assert.Contains("2. 19602/2/2098 20.01.2098 pretenţii Hotărâre 200 / 02.03.2098 Administrator Sistem Curtea de Apel Exemplu 19602/1601/2098 Respinge 400/A / 01.05.2098 10.05.2098", rows)
        ' The drafter and the date the control solution came narrow the register.
        b.Post("btnInapoi")
        b.Post("btnFiltreaza", "txtNrUnic", "196", "WcComboDactilograf$DropDownList1", clerk)
        rows = Preview(b.Html)
        Assert.Contains("Redactat de: Ionescu Maria", rows)
        Assert.Contains("19601/2/2098", rows)
        Assert.DoesNotContain("19602/2/2098", rows)
        b.Post("btnInapoi")
        b.Post("btnFiltreaza", {"txtNrUnic", "196", "WcComboDactilograf$DropDownList1", "0"}.Concat(DateBoxes("WcDateSolFrom", "01/05/2098")).ToArray())
        rows = Preview(b.Html)
        Assert.DoesNotContain("19601/2/2098", rows)
        Assert.Contains("1. 19602/2/2098", rows)
        Assert.Contains("19602/1601/2098", WordFile(b))
    End Sub

    <Fact>
    Public Sub ConclusionsOnAppealRegisterShowsEachConclusionsOwnPersons()
        ' Two conclusions pronounced in a hearing on appeal, each about another defendant; the
        ' first was put into execution with its judicial expenses.
        Dim d As Long = Dossier(19701, 1, 3, "20980202", 2)
        Dim p1 As Long = Party(d, "T19 Stan Vasile", 5, 2), p2 As Long = Party(d, "T19 Radu Mihai", 5, 2)
        Db.Exec("INSERT INTO Parte_Detalii (id_parte, pf_nume, pf_prenume) VALUES (" & p1 & ", N'Stan', N'Vasile'), (" & p2 & ", N'Radu', N'Mihai') " &
                "INSERT INTO Adresa (id_parte, adresa) VALUES (" & p1 & ", N'Str. Mare 1')")
        Dim s As Long = CLng(Db.Scalar("INSERT INTO Sedinta (data, id_complet, id_departament, ora) VALUES ('20980310', 1, 1, '19:19') SELECT SCOPE_IDENTITY()"))
        Dim c1 As Long = Document(d, 2, "20", "20980311", "'|" & p1 & "|'"), c2 As Long = Document(d, 2, "21", "20980312", "'|" & p2 & "|'")
        ' A third conclusion, of no hearing yet.
        Document(d, 2, "22", "20980313")
        Db.Exec("INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar, data_pronuntare, minutes) VALUES (" & s & ", " & d & ", '20980311', 'respinge recursul T19') " &
                "INSERT INTO Sedinta_Dosar_Document (id_sedinta, id_dosar, id_document) VALUES (" & s & ", " & d & ", " & c1 & "), (" & s & ", " & d & ", " & c2 & ")")
        Dim e As Long = CLng(Db.Scalar("DECLARE @e bigint, @sdd bigint SELECT @sdd = id_sedinta_dosar_document FROM Sedinta_Dosar_Document WHERE id_document = " & c1 & " " &
                                       "EXEC Executions_Penal_Create " & d & ", 19, 3, @sdd, " & p1 & ", '', 1, 1, @e OUTPUT SELECT @e"))
        Db.Exec("UPDATE Executions_Penal SET JudicialExpensies_Value = 250, JudicialExpensies_Currency_ID = 1 WHERE id_execution = " & e & " " &
                "INSERT INTO Document_Executions_Penal (id_execution, id_document) VALUES (" & e & ", " & c1 & ")")
        Dim b As Browser = LogIn()
        FromMenu(b, "Executarea încheierilor penale")
        b.Post("btnFiltreaza", DateBoxes("WcDateFrom", "01/03/2098").Concat(DateBoxes("WcDateTo", "31/03/2098")).ToArray())
        Dim rows As String = Preview(b.Html)
        Assert.Contains("1. 19701/2/2098 20 11.03.2098 respinge recursul T19 Stan Vasile Str. Mare 1 Cheltuieli judiciare: RON", rows)
        Assert.Contains("2. 19701/2/2098 21 11.03.2098 respinge recursul T19 Radu Mihai", rows)
        Assert.DoesNotContain("Stan VasileRadu Mihai", rows)
        Assert.DoesNotContain("Radu Mihai Str. Mare 1", rows)
        Assert.EndsWith("3. 19701/2/2098 22 ", rows)
        Assert.Contains("Radu Mihai", WordFile(b))
    End Sub

    <Fact>
    Public Sub DossierDocumentsReportListsTheDocumentsOfADossier()
        Dim d As Long = Dossier(19801, 1, 1, "20980110", 2)
        Dim c As Long = Document(d, 2, "15", "20980205")
        Document(d, 3, "1", "20980110")
        Dim p As Long = Party(d, "T19 Dinu Ion", 5, 2)
        Dim s As Long = CLng(Db.Scalar("INSERT INTO Sedinta (data, id_complet, id_departament, ora) VALUES ('20980205', 1, 1, '19:19') SELECT SCOPE_IDENTITY()"))
        Db.Exec("INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar) VALUES (" & s & ", " & d & ") INSERT INTO Sedinta_Dosar_Document (id_sedinta, id_dosar, id_document) VALUES (" & s & ", " & d & ", " & c & ")")
        Dim e As Long = CLng(Db.Scalar("DECLARE @e bigint, @sdd bigint SELECT @sdd = id_sedinta_dosar_document FROM Sedinta_Dosar_Document WHERE id_document = " & c & " " &
                                       "EXEC Executions_Penal_Create " & d & ", 19, 1, @sdd, " & p & ", '', 1, 1, @e OUTPUT SELECT @e"))
        Db.Exec("INSERT INTO Document_Executions_Penal (id_execution, id_document) VALUES (" & e & ", " & c & ")")
        Dim b As Browser = LogIn()
        FromMenu(b, "Documentele dosarelor")
        b.Post("btnFiltreaza")
        Assert.Contains("Vă rugăm să specificaţi numărul unic al dosarului!", b.Html)
        b.Post("btnFiltreaza", "txtNumarNational", "19899/2/2098")
        Assert.Contains("'19899/2/2098' Dosarul nu există.", b.Html)
        b.Post("btnFiltreaza", "txtNumarNational", "19801/2/2098")
        Dim rows As String = Preview(b.Html)
        Assert.Contains("Încheiere 15 05.02.2098 Da", rows)
        Assert.Contains("Cerere de chemare în judecată 1 10.01.2098 Nu", rows)
        b.Post("btnInapoi")
        b.Post("btnFiltreaza", {"txtNumarNational", "19801/2/2098"}.Concat(DateBoxes("WcDateFrom", "01/02/2098")).ToArray())
        rows = Preview(b.Html)
        Assert.Contains("în perioada: 01.02.2098 - ...", rows)
        Assert.DoesNotContain("Cerere de chemare", rows)
        Assert.Contains("Încheiere", WordFile(b))
    End Sub

    <Fact>
    Public Sub HearingsDocketListsTheDossiersOfAPanelWithTheirParties()
        ' A hearing of the first department with a visible dossier and one only its creator (not
        ' the administrator) sees the parties of.
        Dim s As Long = CLng(Db.Scalar("INSERT INTO Sedinta (data, id_complet, id_departament, ora) VALUES ('20980305', 1, 1, '19:19') SELECT SCOPE_IDENTITY()"))
        Db.Exec("INSERT INTO Sedinta_Componenta (id_sedinta, id_personal, presedinte, ordine) SELECT " & s & ", id_personal, 1, 1 FROM Personal WHERE utilizator = 'admin'")
        Dim d1 As Long = Dossier(19901, 1, 1, "20980110", 2), d2 As Long = Dossier(19902, 2, 2, "20980111")
        Party(d1, "T19 Marin Ion", 1, 1) : Party(d1, "T19 Popa Dan", 5, 2) : Party(d2, "T19 Ascuns", 1, 1)
        Db.Exec("UPDATE Dosar SET DossierIsVisible = 0, creator = 2 WHERE id_dosar = " & d2 & " " &
                "INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar, solutie_sumar) VALUES (" & s & ", " & d1 & ", 'amână T19') " &
                "INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar) VALUES (" & s & ", " & d2 & ")")
        Dim b As Browser = LogIn()
        FromMenu(b, "Condica şedinţelor")
        b.Post("btnAlege", DateBoxes("WcDateFrom", "05/03/2098"))
        Dim panel As String = Regex.Match(b.Html, "<option value=""(\d+\|" & s & ")"">").Groups(1).Value
        Assert.NotEqual("", panel)
        b.Post("btnFiltreaza")
        Assert.Contains("Vă rugăm selectaţi un complet.", b.Html)
        b.Post("btnFiltreaza", "WcComboIdComplet$DropDownList1", panel)
        Dim rows As String = Preview(b.Html)
        Assert.Contains("Presedinte: Administrator Sistem", rows)
        Assert.Contains("1. 19901/2/2098 19:19 Fond furt 1. T19 Marin Ion Reclamant 2. T19 Popa Dan Inculpat amână T19", rows)
        Assert.Contains("2. 19902/2/2098 19:19 Apel pretenţii", rows)
        Assert.DoesNotContain("T19 Ascuns", rows)
        ' The Word file is made when it is asked for.
        b.PostBack("hypDownloadDocument", "")
        Assert.EndsWith("RapPar05_CondicaSedintelor_(1-2).doc", b.Url)
        Dim file As String = Encoding.UTF8.GetString(b.Bytes)
        Assert.Contains("Imprimat de Administrator Sistem", file)
        Assert.Contains("T19 Popa Dan", file)
        ' The matter narrows the docket.
        b.Get("rappar05_condicasedintelor.aspx")
        b.Post("btnAlege", DateBoxes("WcDateFrom", "05/03/2098"))
        Dim civil As String = Regex.Match(b.Html, "name=""(chkMatter\$\d+)"" value=""2""").Groups(1).Value
        b.Post("btnFiltreaza", "WcComboIdComplet$DropDownList1", panel, civil, "2")
        rows = Preview(b.Html)
        Assert.Contains("Materia juridică: Civil", rows)
        Assert.Contains("1. 19902/2/2098", rows)
        Assert.DoesNotContain("19901/2/2098", rows)
    End Sub

    <Fact>
    Public Sub ExecutionsRegisterListsTheDepartmentsPenalExecutions()
        ' An execution of an appeal's decision: its communication, the appeal declared against
        ' the decision, the dossier's transfer.
        Dim d As Long = Dossier(19950, 1, 3, "20980110", 2)
        Dim p As Long = Party(d, "T19 Stan Vasile", 5, 2)
        Dim s As Long = CLng(Db.Scalar("INSERT INTO Sedinta (data, id_complet, id_departament, ora) VALUES ('20980310', 1, 1, '19:19') SELECT SCOPE_IDENTITY()"))
        Dim c As Long = Document(d, 1, "55", "20980310")
        Db.Exec("INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar) VALUES (" & s & ", " & d & ") INSERT INTO Sedinta_Dosar_Document (id_sedinta, id_dosar, id_document) VALUES (" & s & ", " & d & ", " & c & ")")
        Dim e As Long = CLng(Db.Scalar("DECLARE @e bigint, @sdd bigint SELECT @sdd = id_sedinta_dosar_document FROM Sedinta_Dosar_Document WHERE id_document = " & c & " " &
                                       "EXEC Executions_Penal_Create " & d & ", 19, 3, @sdd, " & p & ", N'Str. Mare 1', 1, 1, @e OUTPUT SELECT @e"))
        Db.Exec("UPDATE Executions_Penal SET N_WayOfExecution_ID = 7, CommunicationDate = '20980315', AttackPeriodStartType = 1, DateOfConfirmationOfDesicionCommunication = '20980316', " &
                "DateWhenDecisionBecameFinal = '20980401', IsClosed = 1, ClosingComments = 'T19 executată' WHERE id_execution = " & e & " " &
                "INSERT INTO Cale_Atac (id_dosar, DocumentID, data_declarare, id_tipcaleatac, id_parte_declaratoare, AttackPrimitPrinID, PrimitPrinDesctiption) VALUES (" &
                d & ", " & c & ", '20980320', 4, '|" & p & "|', 6, 'curier T19') " &
                "INSERT INTO Version_History (national_no_firstversion, id_dosar_src, DateOfMovement) VALUES ('19950/2/2098', " & d & ", '20980405')")
        Dim b As Browser = LogIn()
        FromMenu(b, "REPEHP")
        b.Post("btnFiltreaza", DateBoxes("WcDateFrom", Date.Today.ToString("dd\/MM\/yyyy")).Concat(DateBoxes("WcDateTo", Date.Today.ToString("dd\/MM\/yyyy"))).ToArray())
        Dim rows As String = Preview(b.Html)
        Assert.Contains("19/2098 19950/2/2098 Hotărâre 55 / 10.03.2098", rows)
        Assert.Contains("T19 Stan Vasile Domiciliul: Str. Mare 1", rows)
        Assert.Contains("Obiectul principal: furt", rows)
        Assert.Contains("20.03.2098 Recurs în casaţie T19 Stan Vasile Altă modalitate (curier T19) Apel/recurs în/peste termen", rows)
        Assert.Contains("15.03.2098 16.03.2098 01.04.2098", rows)
        Assert.Contains("05.04.2098 DA (T19 executată)", rows)
        ' The registry book of the first instance has none of them, that of the appeals has it.
        b.Post("btnInapoi")
        b.Post("btnFiltreaza", "WcComboExecutionsRegistryBooks$DropDownList1", "1")
        Assert.DoesNotContain("19950/2/2098", Preview(b.Html))
        b.Post("btnInapoi")
        b.Post("btnFiltreaza", "WcComboExecutionsRegistryBooks$DropDownList1", "3")
        Assert.Contains("19950/2/2098", WordFile(b))
    End Sub
End Class
