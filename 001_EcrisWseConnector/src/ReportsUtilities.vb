' Gathers the shared helpers for paged registry reports that are turned into HTML and saved to
' disk for Word or Excel. A page of rows comes from a stored procedure through GetRegistryDataSet,
' often with a condition string that clFilterList joins from single conditions. DataSetToHtmlTable
' turns the first table into markup and escapes each value through Inloc, while GetHeader and
' FormatHtmlDocument wrap it in a titled page. PutStringToFile and GetFileToString use the same
' system ANSI encoding, so FormatWordDocument can read a saved file back, add page layout and
' rewrite it. NewReportStamp makes digit stamps, IsReportStamp checks one posted back, and
' ClearOldTempFiles removes files from a folder ten minutes after they were created.
Imports System.Text
Imports Microsoft.ApplicationBlocks.Data

''' <summary>
''' Utilities %
''' </summary>
''' <remarks></remarks>
''' 

Public Class ReportsUtilities
#Region "Private fields"

    ''' <summary>
    ''' Placed at the start of every table from DataSetToHtmlTable; Excel reads mso-number-format
    ''' "\@" as its text format, so cells of class xlsText keep leading zeros and are not turned
    ''' into numbers or dates.
    ''' </summary>
    Private Shared _msoCSSStyle As String = "<style type=" & Chr(34) & "text/css" & Chr(34) & "> .xlsText { mso-number-format:" & Chr(34) & "\@" & Chr(34) & "; } </style>"

#End Region

#Region "Filter List class"
    ''' <summary>
    ''' Filters list class
    ''' </summary>
    ''' <remarks></remarks>
    Public Class clFilterList
#Region "Filter private fields"
        ''' <summary>
        ''' Both result strings are rebuilt from _filterList by ProduceResultStrings on every
        ''' property read, so they never go stale; only the list holds real state.
        ''' </summary>
        Private _resultFilterString = String.Empty
        Private _resultTextString = String.Empty
        Private _filterList As New ArrayList
#End Region

#Region "Filter constructors"
        Public Sub New()
        End Sub
#End Region

#Region "Filter list methods"
        ''' <summary>
        ''' Empties the conditions so the same instance can build a new filter; after this call both
        ''' results are empty strings.
        ''' </summary>
        Public Sub resetList()
            _filterList.Clear()
        End Sub

        ''' <summary>
        ''' Items are appended in call order, duplicates included, and that order sets the order of
        ''' conditions in ResultFilter and of lines in ResultText.
        ''' </summary>
        Public Sub add(ByVal filter As String, ByVal text As String)
            _filterList.Add(New clNameValuePair(filter, text))
        End Sub

        ''' <summary>
        ''' Joins the filters with " AND " and puts " &lt;br /&gt;" before each text. Example:
        ''' add("a=1","A") then add("b=2","B") gives "a=1 AND b=2" and " &lt;br /&gt;A &lt;br
        ''' /&gt;B"; an empty list gives two empty strings.
        ''' </summary>
        Private Sub ProduceResultStrings()
            _resultFilterString = String.Empty
            _resultTextString = String.Empty

            Dim connection_string As String
            Dim bullet_string As String

            Dim i As Integer
            connection_string = String.Empty
            bullet_string = " <br />"

            For i = 0 To (_filterList.Count - 1)
                _resultFilterString += connection_string & CType(_filterList(i), clNameValuePair).FilterItem
                _resultTextString += bullet_string & CType(_filterList(i), clNameValuePair).NameItem
                ' Set only after the first item, so the joiner appears between conditions and
                ' never before the first one.
                connection_string = " AND "
            Next
        End Sub

        ''' <summary>
        ''' Reading this also rebuilds the text result, since both come from the same pass over the
        ''' list.
        ''' </summary>
        Public ReadOnly Property ResultFilter() As String
            Get
                ProduceResultStrings()
                Return _resultFilterString
            End Get
        End Property

        Public ReadOnly Property ResultText() As String
            Get
                ProduceResultStrings()
                Return _resultTextString
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Name value pair class
        ''' </summary>
        ''' <remarks></remarks>
        Private Class clNameValuePair
#Region "Filter item name value pair private fields"
            Private _filter As String = String.Empty
            Private _text As String = String.Empty
#End Region

#Region "Filter item name value pair constructors"

            Public Sub New()
            End Sub

            ''' <summary>
            ''' Holds one condition and its display text as passed to add; FilterItem feeds
            ''' ResultFilter and NameItem feeds ResultText.
            ''' </summary>
            Public Sub New(ByVal filter As String, ByVal text As String)
                _filter = filter
                _text = text
            End Sub

#End Region

#Region "Filter item name value pair properties"

            Public Property FilterItem() As String
                Get
                    Return _filter
                End Get

                Set(ByVal Value As String)
                    _filter = Value
                End Set
            End Property

            Public Property NameItem() As String
                Get
                    Return _text
                End Get

                Set(ByVal Value As String)
                    _text = Value
                End Set
            End Property
#End Region
        End Class

    End Class

#End Region


    ''' <summary>
    ''' functie care returneaza continutul Dataset-ului cu date, pentru o anumita procura sau pentru
    ''' toate procurile, daca este cazul
    ''' </summary>
    ''' <param name="ConnectionString"></param>
    ''' <param name="StoredProcedureName"></param>
    ''' <param name="Filter"></param>
    ''' <param name="page_number"></param>
    ''' <param name="page_size"></param>
    ''' <param name="total_count"></param>
    ''' <param name="read_count"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetRegistryDataSet(ByVal ConnectionString As String, _
                                             ByVal StoredProcedureName As String, _
                                             ByVal Filter As String, _
                                             ByVal page_number As Integer, _
                                             ByVal page_size As Integer, _
                                             ByRef total_count As Integer, _
                                             ByRef read_count As Integer) As DataSet

        'registryDataSet stores output values from SP
        Dim registryDataSet As DataSet
        Dim ErrorCode As Integer

        ' Both branches pass the same six parameters and read the outputs the same way; only
        ' Rap_ReportForArchivedDossiers also gets @DBArchiveName from the application settings.
        If (StoredProcedureName <> "Rap_ReportForArchivedDossiers") Then
            'definitions of parameters
            Dim arParms(5) As SqlClient.SqlParameter
            'instantiate first parameter
            arParms(0) = New SqlClient.SqlParameter("@page_number", SqlDbType.Int, 4)
            arParms(1) = New SqlClient.SqlParameter("@page_size", SqlDbType.Int, 4)
            ' @filter is declared with size 4000, so ADO.NET sends at most 4000 characters of the
            ' condition string.
            arParms(2) = New SqlClient.SqlParameter("@filter", SqlDbType.VarChar, 4000)
            ' The three output parameters are filled by the procedure and hold its values only
            ' after FillDataset has run it.
            arParms(3) = New SqlClient.SqlParameter("@total_count", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
            arParms(4) = New SqlClient.SqlParameter("@read_count", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
            arParms(5) = New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
            arParms(0).Value = page_number
            arParms(1).Value = page_size
            arParms(2).Value = Filter

            'instantiate dataset to get output values from SP
            registryDataSet = New DataSet("RegistryDataSet")

            ' The rows land in a table named "ds", which callers such as DataSetToHtmlTable reach
            ' as Tables(0).
            SqlHelper.FillDataset(ConnectionString, CommandType.StoredProcedure, StoredProcedureName, registryDataSet, New String() {"ds"}, arParms)

            ' total_count and read_count are assigned to the caller before the error check, so
            ' they hold the procedure's values even when the exception below is thrown.
            total_count = Convert.ToInt32(arParms(3).Value)
            read_count = Convert.ToInt32(arParms(4).Value)   'this always returns the read count value that is equal with the number of records sent to browser/WebGrid
            ErrorCode = Convert.ToInt32(arParms(5).Value)
            ' Any nonzero code drops the dataset and surfaces as an ApplicationException naming
            ' the procedure and the code.
            If ErrorCode <> 0 Then
                Throw New ApplicationException("Stored procedure " & StoredProcedureName & " returned error code " & ErrorCode.ToString())
            End If

            GetRegistryDataSet = registryDataSet
        Else
            'definitions of parameters
            Dim arParms(6) As SqlClient.SqlParameter
            'instantiate first parameter
            arParms(0) = New SqlClient.SqlParameter("@page_number", SqlDbType.Int, 4)
            arParms(1) = New SqlClient.SqlParameter("@page_size", SqlDbType.Int, 4)
            arParms(2) = New SqlClient.SqlParameter("@filter", SqlDbType.VarChar, 4000)
            arParms(3) = New SqlClient.SqlParameter("@total_count", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
            arParms(4) = New SqlClient.SqlParameter("@read_count", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
            arParms(5) = New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
            arParms(6) = New SqlClient.SqlParameter("@DBArchiveName", SqlDbType.VarChar, 100)
            arParms(0).Value = page_number
            arParms(1).Value = page_size
            arParms(2).Value = Filter
            ' A missing DBArchiveName key makes AppSettings return Nothing, so ToString fails
            ' before the procedure is called.
            arParms(6).Value = System.Configuration.ConfigurationManager.AppSettings("DBArchiveName").ToString

            'instantiate dataset to get output values from SP
            registryDataSet = New DataSet("RegistryDataSet")

            SqlHelper.FillDataset(ConnectionString, CommandType.StoredProcedure, StoredProcedureName, registryDataSet, New String() {"ds"}, arParms)

            ' Same order as the other branch: outputs assigned first, then the error code checked.
            total_count = Convert.ToInt32(arParms(3).Value)
            read_count = Convert.ToInt32(arParms(4).Value)   'this always returns the read count value that is equal with the number of records sent to browser/WebGrid
            ErrorCode = Convert.ToInt32(arParms(5).Value)
            If ErrorCode <> 0 Then
                Throw New ApplicationException("Stored procedure " & StoredProcedureName & " returned error code " & ErrorCode.ToString())
            End If

            GetRegistryDataSet = registryDataSet
        End If
    End Function


    ''' <summary>
    ''' formateaza stringurile sau datele pentru afisare in rapoarte sau grID-uri
    ''' </summary>
    ''' <param name="mydata"></param>
    ''' <param name="sNullValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FormatHelper(ByVal mydata As Object, _
                                        ByVal sNullValue As String) As String

        ' DBNull maps to the caller's placeholder, strings pass through unchanged, and dates
        ' become dd.MM.yyyy with two-digit day and month.
        If mydata Is System.DBNull.Value Then
            Return sNullValue
        ElseIf TypeOf mydata Is String Then
            Return CType(mydata, String)
        ElseIf TypeOf mydata Is Date Then
            Return CType(mydata, Date).ToString("dd.MM.yyyy")
        ElseIf TypeOf mydata Is Long Then
            ' A Long is converted to its decimal text implicitly; every other type, including
            ' Integer, Decimal and Nothing, yields an empty string.
            Return CLng(mydata)
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Lets long unbroken words wrap in narrow cells by inserting "&lt;br /&gt;" after every 19
    ''' characters of each space-separated word; DBNull gives an empty string. Example: a
    ''' 45-character word becomes 19 characters, a break, 19 characters, a break and the last 7,
    ''' while a word of exactly 19 characters stays whole.
    ''' </summary>
    Public Shared Function LongStringDivider(ByVal inString As Object) As String
        'splits current string into words
        Dim s(), word As String
        Dim sSeparator As String
        Dim sSecondPart As String
        Dim sResult As String
        Dim i As Integer
        If inString Is System.DBNull.Value Then
            Return ""
        End If
        sResult = ""
        ' Splitting on single spaces keeps empty entries for repeated spaces, and rejoining with
        ' one space per gap restores the original spacing: "a  b" splits into "a", "" and "b" and
        ' comes back as "a  b".
        s = Split(CType(inString, String), " ")
        sSeparator = ""

        For i = 0 To s.Length - 1
            word = s(i)
            sSecondPart = ""
            ' for all the words that have got more than 19 chars (without space
            ' inbetween them)
            While word.Length > 19
                ' save the first 19 chars followed by a line break
                sSecondPart = sSecondPart & Left$(word, 19) & "<br />"
                ' the rest of them (starting from 20th char from the left)
                ' is reviewed further
                word = Mid(word, 20)
            End While
            sSecondPart = sSecondPart + word
            sResult = sResult & sSeparator & sSecondPart
            ' Set after the first word so no space goes in front of it.
            sSeparator = " "
        Next
        LongStringDivider = sResult
    End Function
    ''' <summary>
    ''' Collapses every run of whitespace, line breaks and tabs included, into one space, so the
    ''' markup shrinks but spacing inside text content and attribute values is collapsed too.
    ''' </summary>
    Public Shared Function CompressHtmlText(ByVal htmlPage As String) As String
        Dim pattern As String = "\s+"
        Dim replacement As String = " "
        Dim result As String = System.Text.RegularExpressions.Regex.Replace(htmlPage, pattern, replacement)

        Return result
    End Function
    ''' <summary>
    ''' Builds the title block: a centered three-row table with the fixed country line, the
    ''' institution name upper-cased by UCase and the department name as given, then the report
    ''' title in its own centered div.
    ''' </summary>
    Public Shared Function GetHeader(ByVal nume_institutie As String, _
                                 ByVal nume_dep As String, _
                                 ByVal ReportTitle As String) As String
        Dim sb As New StringBuilder

        sb.Append("<table id=""Table1"">").AppendLine()
        sb.Append("<tr><td align=""center"" class=""Titlu_Rap"">ROMÂNIA</td></tr>").AppendLine()
        sb.Append("<tr><td align=""center"" class=""Titlu_Rap"">" & UCase(nume_institutie) & "</td></tr>").AppendLine()
        sb.Append("<tr><td align=""center"" class=""Titlu_Rap"">" & nume_dep & "</td></tr>").AppendLine()
        sb.Append("</table><br />").AppendLine()
        sb.Append("<div id=""divTitle2"" style=""text-align:center; font-size:larger;"" >" & ReportTitle & "</div><br />").AppendLine()

        Return sb.ToString
    End Function


    ''' <summary>
    ''' Wraps the report body in an XHTML page that declares the windows-1250 charset and puts a
    ''' small centered line with the user name and today's date above the content.
    ''' </summary>
    Public Shared Function FormatHtmlDocument(ByVal innerHtml As String, _
                                             ByVal nume_user As String) As String
        Dim sb As New StringBuilder

        sb.Append("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">").AppendLine()
        sb.Append("<html xmlns=""http://www.w3.org/1999/xhtml"" >").AppendLine()
        sb.Append("<head><meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1250"" /></head>")
        sb.Append("<body>").AppendLine()
        sb.Append("<div style =""text-align:center; font-size:x-small;"">")
        ' In a custom format "/" stands for the current culture's date separator, so under a
        ' culture that separates dates with dots the date is printed with dots.
        sb.Append("Imprimat de " & nume_user & " la data de " & Now.ToString("dd/MM/yyyy") & " ")
        sb.Append("</div>").AppendLine()
        sb.Append(innerHtml).AppendLine()
        sb.Append("</body>").AppendLine()
        sb.Append("</html>").AppendLine()

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Turns a cell value into HTML-safe text: values that Utilities.IsNullValue accepts become
    ''' empty, Decimals lose trailing fractional zeros, and double quotes, apostrophes and angle
    ''' brackets become entities.
    ''' </summary>
    Public Shared Function Inloc(ByVal parametru As Object) As String
        Dim sparametru As String = String.Empty
        Dim pozitie As Integer
        If Utilities.IsNullValue(parametru) Then
            sparametru = ""
        Else
            If TypeOf parametru Is Decimal Then
                sparametru = CType(parametru, Decimal).ToString
                ' Trimming depends on a comma in the culture-formatted text: under a comma-decimal
                ' culture 12,500 becomes 12,5 and 3,000 becomes 3, while a culture that writes a
                ' period leaves the value as it is. The check also stops whole numbers such as 100
                ' from losing their zeros.
                pozitie = sparametru.LastIndexOf(",")
                If pozitie <> -1 Then
                    sparametru = sparametru.TrimEnd(New Char() {"0"c})
                    ' Removes the separator left bare once every fractional digit was a zero.
                    If sparametru.EndsWith(",") Then
                        sparametru = sparametru.TrimEnd(New Char() {","c})
                    End If
                End If
            Else
                sparametru = parametru.ToString
            End If
            sparametru = Replace(sparametru, ControlChars.Quote, "&quot;")
            sparametru = Replace(sparametru, "'", "&#39;")
            sparametru = Replace(sparametru, "<", "&lt;")
            sparametru = Replace(sparametru, ">", "&gt;")
        End If
        Inloc = sparametru
    End Function
    ''' <summary>
    ''' Renders only the first table: a header row of escaped column names on a shaded background,
    ''' then one row per data row with each value escaped by Inloc. A Nothing dataset still yields
    ''' the style and an empty table element.
    ''' </summary>
    Public Shared Function DataSetToHtmlTable(ByVal dset As Data.DataSet, ByVal tableStyle As String) As String
        Dim i, j As Integer
        Dim sb As New StringBuilder(_msoCSSStyle)

        sb.Append("<table width=""100%"" cellspacing=""0"" cellpadding=""2""")
        ' tableStyle goes into the opening tag as it is, so it must be attribute text such as
        ' border="1".
        If Not String.IsNullOrEmpty(tableStyle) Then
            sb.AppendFormat(" {0} ", tableStyle)
        End If
        sb.Append(">")

        If dset IsNot Nothing Then
            sb.Append("<tr>").AppendLine()
            For i = 0 To dset.Tables(0).Columns.Count - 1
                sb.Append("<td bgcolor=#d6dff7><b>" & Inloc(dset.Tables(0).Columns(i).ColumnName) & "</b></td>")
            Next
            sb.Append("</tr>").AppendLine()

            For Each dr As Data.DataRow In dset.Tables(0).Rows
                sb.Append("<tr>").AppendLine()
                For j = 0 To dr.Table.Columns.Count - 1
                    sb.Append("<td")
                    ' Only String columns get the xlsText class from _msoCSSStyle, so numeric and
                    ' date columns keep their types in Excel.
                    If dr.Table.Columns(j).DataType Is GetType(String) Then
                        sb.Append(" class=""xlsText""")
                    End If
                    ' The leading &nbsp; means no cell is empty, even when Inloc returns an empty
                    ' string.
                    sb.Append(">&nbsp;" & Inloc(dr(j)) & "</td>").AppendLine()
                Next
                sb.Append("</tr>").AppendLine()
            Next
        End If
        sb.Append("</table>").AppendLine()
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Creates or overwrites the file in the system default ANSI encoding, the same one
    ''' GetFileToString reads with, so the two round-trip the same code page.
    ''' </summary>
    Public Shared Sub PutStringToFile(ByVal sText As String, ByVal filePathName As String)
        Dim writeFile As New IO.StreamWriter(filePathName, False, System.Text.Encoding.Default)
        writeFile.Write(sText)
        writeFile.Close()
    End Sub

    ''' <summary>
    ''' Lays out the report file (HTML that Word opens) for printing: A3 or A4, landscape or portrait,
    ''' the font size in points and the same margin on every side, in inches. Word reads the page
    ''' from the @page rule of the section that wraps the body.
    ''' </summary>
    Public Shared Sub FormatWordDocument(ByVal filePathName As String, ByVal isA3 As Boolean, ByVal isLandscape As Boolean, _
                                         ByVal fontSize As Integer, ByVal margin As Double)
        Dim html As String = GetFileToString(filePathName)
        ' Sizes are width then height for portrait, and reversing swaps them for landscape.
        ' Example: A4 landscape gives size:29.7cm 21cm with orientation landscape, and A3 portrait
        ' gives 29.7cm 42cm.
        Dim sizes() As String = IIf(isA3, New String() {"29.7cm", "42cm"}, New String() {"21cm", "29.7cm"})
        If isLandscape Then Array.Reverse(sizes)
        ' Formatting with the invariant culture writes a fractional margin such as 0.75 with a
        ' period, whatever the thread's culture is, as CSS requires.
        Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Dim style As String = String.Format(inv, "<style type=""text/css""> @page Section1 {{ size:{0} {1}; mso-page-orientation:{2}; margin:{3}in; }} " & _
            "div.Section1 {{ page:Section1; }} body, div, p, table, td, th {{ font-size:{4}pt; }} </style>", _
            sizes(0), sizes(1), IIf(isLandscape, "landscape", "portrait"), margin, fontSize)

        ' b ends just past the '>' of the opening body tag, or 0 when there is none; if that tag
        ' has no '>', the -1 plus one also gives 0.
        Dim b As Integer = html.IndexOf("<body", StringComparison.OrdinalIgnoreCase)
        b = If(b < 0, 0, html.IndexOf(">", b) + 1)
        Dim e As Integer = html.LastIndexOf("</body>", StringComparison.OrdinalIgnoreCase)
        ' With no closing body tag after b, the wrapper runs to the end of the text.
        If e < b Then e = html.Length
        ' The closing div goes in at e first because e is never before b; putting the opening div
        ' in first would shift e.
        html = html.Insert(e, "</div>").Insert(b, "<div class=""Section1"">")
        ' The style goes right before </head>, or at the very start when there is none; h is
        ' searched after the wrapper is in place, so it matches the updated text.
        Dim h As Integer = html.IndexOf("</head>", StringComparison.OrdinalIgnoreCase)
        html = html.Insert(If(h < 0, 0, h), style)
        PutStringToFile(html, filePathName)
    End Sub

    ''' <summary>
    ''' Reads the whole file with the system default encoding, matching PutStringToFile.
    ''' </summary>
    Public Shared Function GetFileToString(ByVal filePathName As String) As String
        Dim readFile As New IO.StreamReader(filePathName, System.Text.Encoding.Default)
        Dim s As String = readFile.ReadToEnd()
        readFile.Close()
        Return s
    End Function

    ''' <summary>
    ''' Deletes each file directly in docPath that was created ten or more minutes ago; subfolders
    ''' are left alone and a missing folder does nothing.
    ''' </summary>
    Public Shared Sub ClearOldTempFiles(ByVal docPath As String)
        Dim folder As New IO.DirectoryInfo(docPath)
        If folder.Exists Then
            Dim fileArr() As IO.FileInfo = folder.GetFiles()

            Dim fileList As New ArrayList(fileArr)

            For Each fr As IO.FileInfo In fileList
                ' A file that cannot be checked or deleted, for example one still open, is skipped
                ' silently so the rest are still processed.
                Try
                    Dim ts As TimeSpan = Now.Subtract(fr.CreationTime)
                    If ts.TotalMinutes >= 10 Then
                        IO.File.Delete(fr.FullName)
                    End If
                Catch ex As Exception
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' A report's file stamp: 48 decimal digits built from 16 cryptographically random bytes.
    ''' </summary>
    Public Shared Function NewReportStamp() As String
        ' Each byte is written as exactly three digits, 7 as "007" and 255 as "255", so 16 bytes
        ' always give 48 characters and the stamp passes IsReportStamp.
        Dim bytes(15) As Byte
        Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider()
            rng.GetBytes(bytes)
        End Using
        Dim sb As New StringBuilder
        For Each b As Byte In bytes
            sb.Append(b.ToString("D3"))
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' True only for a non-empty string of ASCII digits, as a stamp posted back must be before it
    ''' names a file. The length is not checked.
    ''' </summary>
    Public Shared Function IsReportStamp(ByVal stamp As String) As Boolean
        ' Null or empty fails at once; after that every character must lie between '0' and '9', so
        ' no separator, dot or letter can reach a path.
        If String.IsNullOrEmpty(stamp) Then
            Return False
        End If
        For Each ch As Char In stamp
            If ch < "0"c OrElse ch > "9"c Then
                Return False
            End If
        Next
        Return True
    End Function
End Class
