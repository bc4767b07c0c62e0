#Region "Imports"
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.HtmlControls
Imports System.Configuration
Imports System.Web.HttpContext
Imports System.DateTime
Imports Microsoft.VisualBasic
Imports System.Xml.Schema
Imports System.Xml.XPath
Imports System.ComponentModel
Imports log4net
Imports Microsoft.ApplicationBlocks.Data
Imports ECRIS.Court.Entities.Utils

#End Region

Partial Public Class PageBase
    Inherits System.Web.UI.Page

#Region "Fields"





#End Region

#Region "Public Methods"


#Region "Datatypes"


    ''' <summary>
    ''' Formats a date as a two-digit day, a space, the Romanian month name, a space and the year;
    ''' for example day 5 of month 3 gives "05 Martie " followed by the year. Null-like input (as
    ''' judged by IsNullValue) and DateTime.MinValue both return "", so MinValue serves as an empty
    ''' date. Any other non-DateTime value goes through CType to Date, so it must convert, or a cast
    ''' exception is raised.
    ''' </summary>
    Public Function Date2StringEx(ByVal data As Object) As String
        'converteste data la string

        Err.Clear()
        Dim rez As String
        Dim rez2 As String
        rez = ""


        If IsNullValue(data, True) Then Return ""
        If TypeOf (data) Is DateTime AndAlso CDate(data) = DateTime.MinValue Then
            Return ""
        End If


        Dim a_zi As Integer, a_luna As Integer, a_an

        If IsNullValue(data, True) Then
            a_zi = 0
        Else
            a_zi = CType(data, Date).Day
        End If

        ' Pads single-digit days with a leading zero, so day 7 becomes "07" and the day part
        ' always has two characters.
        If a_zi < 10 Then
            rez = rez & "0" & a_zi
        Else
            rez = rez & a_zi
        End If

        rez = rez & " "

        If IsNullValue(data, True) Then
            a_luna = 0
        Else
            a_luna = CType(data, Date).Month
        End If

        ' Months outside 1 to 12 add nothing, but a converted Date always has a month in that
        ' range.
        Select Case a_luna
            Case 1 : rez = rez & "Ianuarie"
            Case 2 : rez = rez & "Februarie"
            Case 3 : rez = rez & "Martie"
            Case 4 : rez = rez & "Aprilie"
            Case 5 : rez = rez & "Mai"
            Case 6 : rez = rez & "Iunie"
            Case 7 : rez = rez & "Iulie"
            Case 8 : rez = rez & "August"
            Case 9 : rez = rez & "Septembrie"
            Case 10 : rez = rez & "Octombrie"
            Case 11 : rez = rez & "Noiembrie"
            Case 12 : rez = rez & "Decembrie"
        End Select

        If IsNullValue(data) Then
            a_an = ""
        Else
            a_an = CType(data, Date).Year
        End If

        rez = rez & " " & a_an
        rez2 = rez

        If Len(rez) = 2 Then rez2 = ""
        Return rez2


    End Function

    ''' <summary>
    ''' Builds a dd.MM.yyyy string by hand, padding day and month to two digits; for example day 3
    ''' of month 9 gives "03.09." followed by the year. There is no null guard, so the argument must
    ''' convert to Date with CType or the call throws.
    ''' </summary>
    Public Function Date2StringPct(ByVal data) As Object
        'converteste data la string in formatul: ZZ.LL.AAAA
        'unde  - ZZ este ziua exprimata in cifre
        '      - LL este luna exprimata in cifre
        '      - AAAA este anul
        Err.Clear()

        Dim rez As String
        Dim rez2 As String, a_zi As Integer, a_luna As Integer

        rez = ""

        a_zi = CType(data, Date).Day
        If a_zi < 10 Then
            rez = rez & "0" & a_zi
        Else
            rez = rez & a_zi
        End If

        rez = rez & "."

        a_luna = CType(data, Date).Month
        If a_luna < 10 Then
            rez = rez & "0" & a_luna
        Else
            rez = rez & a_luna
        End If

        rez = rez & "." & CType(data, Date).Year
        rez2 = rez

        If Len(rez) = 2 Then rez2 = ""
        Return rez2

    End Function

    ''' <summary>
    ''' Returns True only when all three parts are present, CInt converts each one, the DateTime
    ''' constructor accepts them as a real calendar date, and the year is 1800 or later. For
    ''' example, day 31 with month 4 makes the constructor throw, because April has 30 days, and the
    ''' Catch turns that into False. Non-numeric text fails inside CInt and also ends in False.
    ''' </summary>
    Public Function VerifyDate(ByVal day, ByVal month, ByVal year)
        'verifica existenta unei date
        Err.Clear()

        'Isi mai pune grija la faptul ca sa nu fie introduse doar 2 params
        If (IsNullValue(day, True) OrElse IsNullValue(month, True)) OrElse IsNullValue(year, True) Then
            Return False
        End If

        Try
            Dim cur_date As New DateTime(CInt(year), CInt(month), CInt(day))
            If cur_date.Year < 1800 Then
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Returns nr copies of the HTML non-breaking space entity, so N(3) yields three "&amp;nbsp;"
    ''' entities; zero or a negative count skips the loop and gives "".
    ''' </summary>
    Public Function N(ByVal nr)
        Dim str As New StringBuilder

        For i As Integer = 1 To CInt(nr)
            str.Append("&nbsp;")
        Next

        N = str.ToString
    End Function

    ''' <summary>
    ''' Maps 1 to 12 to the same Romanian month names used by Date2StringEx; any other value returns
    ''' a fixed "month does not exist" text rather than raising an error.
    ''' </summary>
    Public Function GetNumeLuna(ByVal luna)
        'intoarce numele lunii data ca numar
        Err.Clear()

        Select Case luna
            Case 1 : GetNumeLuna = "Ianuarie"
            Case 2 : GetNumeLuna = "Februarie"
            Case 3 : GetNumeLuna = "Martie"
            Case 4 : GetNumeLuna = "Aprilie"
            Case 5 : GetNumeLuna = "Mai"
            Case 6 : GetNumeLuna = "Iunie"
            Case 7 : GetNumeLuna = "Iulie"
            Case 8 : GetNumeLuna = "August"
            Case 9 : GetNumeLuna = "Septembrie"
            Case 10 : GetNumeLuna = "Octombrie"
            Case 11 : GetNumeLuna = "Noiembrie"
            Case 12 : GetNumeLuna = "Decembrie"
            Case Else : GetNumeLuna = "Lună inexistentă"
        End Select
    End Function

#End Region


#Region "Params"
    ''' <summary>
    ''' Writes one row to the error-history stored procedure through CStoredProc, recording the user
    ''' from Session, the client IP, the interface id, the current page, the HTTP method, the
    ''' "actiune" parameter, the request data and the SQL text. Parameters are declared first and
    ''' then assigned by name, so each assigned name needs a matching AddParam or AddParamEx call
    ''' above it.
    ''' </summary>
    Public Sub Log_Error(ByVal eroare As String, ByVal str_sql As String)
        'trateaza aparitia in pagina de web a unei erori
        Dim actiune As Object, metoda As String

        Dim cmd = New CStoredProc(MyBase.Page)
        cmd.ProcName = "Eroare_Istoric_Adauga"

        ' Any method other than POST, including HEAD, is recorded as "GET".
        If Request.ServerVariables("REQUEST_METHOD") = "POST" Then
            metoda = "POST"
        Else
            metoda = "GET"
        End If

        Dim ip As String = Request.ServerVariables("REMOTE_ADDR")
        ' Goes through GetParamValue, so a ViewState value named "actiune" takes priority over the
        ' query string or form.
        actiune = GetParamValue("actiune")
        str_date = GetDataAsStringForLogInfo()


        cmd.AddParam("RetVal", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamReturnValue)
        cmd.AddParam("id_personal", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput)
        cmd.AddParamEx("ip", 200, 1, 50)
        cmd.AddParam("id_interface", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput)
        cmd.AddParamEx("pagina", 200, 1, 50)
        cmd.AddParamEx("metoda", 200, 1, 50)
        cmd.AddParamEx("actiune", 200, 1, 50)
        ' The declared size follows the data length, with a minimum of 1, so an empty str_date
        ' still yields a valid parameter; the empty case then sends two spaces as the value.
        If Len(str_date) = 0 Then
            cmd.AddParamEx("str_date", 201, 1, 1)
        Else
            cmd.AddParamEx("str_date", 201, 1, Len(str_date))
        End If
        cmd.AddParamEx("errmsg", 201, 1, 8000)
        cmd.AddParamEx("sql_text", 201, 1, 8000)

        cmd("id_personal") = Session("id_user")
        cmd("ip") = ip
        cmd("id_interface") = id_interface
        cmd("pagina") = pagina_curenta_temp
        cmd("metoda") = metoda
        cmd("actiune") = actiune
        If Len(str_date) = 0 Then
            cmd("str_date") = "  "

        Else
            cmd("str_date") = str_date

        End If

        cmd("errmsg") = eroare
        cmd("sql_text") = str_sql

        cmd.Run()
    End Sub

    ''' <summary>
    ''' Shared variant that needs no page instance: it calls the same stored procedure directly
    ''' through SqlHelper, using the "ConnectionString" entry from configuration. Fields it cannot
    ''' know are sent as DBNull, and id_user defaults to -1 when the caller has no user. It reads
    ''' the IP from HttpContext.Current, so it must run inside a request.
    ''' </summary>
    Public Shared Sub Log_Generic_Error(ByVal pageName As String, ByVal errorMessage As String, Optional ByVal id_user As Long = -1)
        Const SP_NAME As String = "Eroare_Istoric_Adauga"
        Dim connStr = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString

        ' New SqlParameter(8) creates nine slots (indexes 0 to 8), one for each procedure argument
        ' below.
        Dim sqlParams As SqlParameter() = New SqlParameter(8) {}
        sqlParams(0) = New SqlParameter("id_personal", id_user)
        sqlParams(1) = New SqlParameter("ip", Current.Request.ServerVariables("REMOTE_ADDR"))
        sqlParams(2) = New SqlParameter("id_interface", DBNull.Value)
        sqlParams(3) = New SqlParameter("pagina", pageName)
        sqlParams(4) = New SqlParameter("metoda", DBNull.Value)
        sqlParams(5) = New SqlParameter("actiune", DBNull.Value)
        sqlParams(6) = New SqlParameter("str_date", DBNull.Value)
        sqlParams(7) = New SqlParameter("errmsg", errorMessage)
        sqlParams(8) = New SqlParameter("sql_text", DBNull.Value)

        SqlHelper.ExecuteNonQuery(connStr, CommandType.StoredProcedure, SP_NAME, sqlParams)
    End Sub

    ''' <summary>
    ''' Resolves a request parameter in a fixed order: ViewState first, then the query string for
    ''' GET requests, then the form for other methods, falling back to the query string when the
    ''' form lacks the name. The result is never Nothing; a missing value comes back as "".
    ''' </summary>
    Public Function GetParamValue(ByVal nume_parametru As String) As String
        'returneaza valoarea unui parametru GET sau POST

        If Not IsNull(Current.Items("actiune")) Then
        End If

        If Not IsNull(ViewState(nume_parametru)) Then
            GetParamValue = CStr(ViewState(nume_parametru))
            Exit Function
        End If

        If Request.ServerVariables("REQUEST_METHOD") = "GET" Then
            GetParamValue = Request.QueryString(nume_parametru)
        Else
            Dim moi As String() = Nothing
            Try
                moi = Request.Form.GetValues(nume_parametru)
            Catch
                moi = Nothing
            End Try
            If moi Is Nothing OrElse moi.Length = 0 Then
                GetParamValue = CType(IIf((Not Request.QueryString(nume_parametru) Is Nothing), Request.QueryString(nume_parametru), String.Empty), String)
            ElseIf moi.Length = 1 Then
                GetParamValue = moi(0)
            Else
                ' Repeated form fields are joined with ", ", and entries that HasValue rejects are
                ' skipped; for example ids=3 and ids=7 give "3, 7".
                Dim sb As New StringBuilder
                For i As Integer = 0 To moi.Length - 1
                    If HasValue(moi(i)) Then
                        ' A non-zero Length converts to True, so the separator is added only after
                        ' the first kept value.
                        If sb.Length Then sb.Append(", ")
                        sb.Append(moi(i))
                    End If
                Next
                GetParamValue = sb.ToString()
            End If
        End If
        If GetParamValue = Nothing OrElse IsDBNull(GetParamValue) Then
            GetParamValue = ""
        End If
    End Function

    ''' <summary>
    ''' Returns "Eroare" when the VB Err object still holds an error and "" otherwise. Methods here
    ''' that call Err.Clear reset this state, so it reflects only errors raised since the last
    ''' clear.
    ''' </summary>
    Public Function Assert_Error()
        Dim tmp As String
        tmp = ""

        If Err.Number <> 0 Then tmp = "Eroare"

        Assert_Error = tmp

    End Function

    ''' <summary>
    ''' Turns a value into display text that can sit inside an HTML attribute. Decimals are printed
    ''' with the current culture, and when the text has a comma, trailing zeros and then a bare
    ''' trailing comma are trimmed, so "12,500" becomes "12,5" and "12,000" becomes "12". If the
    ''' culture's decimal separator is not a comma, no trimming happens.
    ''' </summary>
    Public Function Inloc(ByVal parametru) As String

        Inloc = String.Empty

        If IsNullValue(parametru) = True Then
            Inloc = ""
        Else
            If TypeOf parametru Is Decimal Then
                Inloc = CType(parametru, Decimal).ToString

                Dim indexOfComma As Integer = Inloc.LastIndexOf(",")
                If indexOfComma <> -1 Then
                    Inloc = Inloc.TrimEnd("0") : If Inloc.EndsWith(",") Then Inloc = Inloc.TrimEnd(",")
                End If
            Else
                Inloc = parametru.ToString
            End If

            ' Double quote, apostrophe and angle brackets are replaced with HTML entities, so the
            ' text cannot end a quoted attribute or open a tag.
            Inloc = Replace(Inloc, Chr(34), "&quot;")
            Inloc = Replace(Inloc, "'", "&#39;")
            Inloc = Replace(Inloc, "<", "&lt;")
            Inloc = Replace(Inloc, ">", "&gt;")
        End If

    End Function

    ''' <summary>
    ''' Shows a numeric value with at most two decimals by cutting, not rounding, after the comma
    ''' and then dropping trailing zeros: "3,14159" gives "3,14", "2,50" gives "2,5" and "4,00"
    ''' gives "4". Values that Decimal.TryParse rejects are returned unchanged via ToString.
    ''' </summary>
    Public Function Show2Zecimals(ByVal parametru) As String
        Show2Zecimals = String.Empty
        Dim result As Decimal

        If IsNullValue(parametru) = True Then
            Show2Zecimals = ""
        ElseIf Decimal.TryParse(parametru, result) = True Then
            Show2Zecimals = CType(parametru, Decimal).ToString

            Dim indexOfComma As Integer = Show2Zecimals.LastIndexOf(",")
            If indexOfComma <> -1 Then
                ' indexOfComma + 3 keeps the comma and two digits; shorter strings are left as
                ' they are.
                If Show2Zecimals.Length > indexOfComma + 3 Then Show2Zecimals = Show2Zecimals.Substring(0, indexOfComma + 3)

                Show2Zecimals = Show2Zecimals.TrimEnd("0") : If Show2Zecimals.EndsWith(",") Then Show2Zecimals = Show2Zecimals.TrimEnd(",")
            End If
        Else
            Show2Zecimals = parametru.ToString
        End If

    End Function

    ''' <summary>
    ''' Doubles every apostrophe so the text can be placed inside a single-quoted SQL literal, for
    ''' example l'a becomes l''a. Null-like input gives "".
    ''' </summary>
    Public Function InlocSQL(ByVal parametru)
        InlocSQL = String.Empty

        If IsNullValue(parametru) = True Then
            InlocSQL = ""
        Else
            InlocSQL = Replace(CStr(parametru), "'", "''")
        End If
    End Function

    ''' <summary>
    ''' Backslash-escapes double quotes and apostrophes for use inside quoted script strings. The
    ''' second test runs even after the este_null branch, so "0" counts as null there and is still
    ''' returned as "0".
    ''' </summary>
    Public Function InlocSlash(ByVal parametru)
        InlocSlash = String.Empty

        If este_null(parametru) Then InlocSlash = ""
        If parametru <> "" Then
            InlocSlash = Replace(parametru, Chr(34), "\" & Chr(34))
            InlocSlash = Replace(InlocSlash, "'", "\'")
        End If
    End Function

    ''' <summary>
    ''' Treats null-like values, the empty string and "0" (text or a number whose CStr is "0") as
    ''' empty. The last case makes zero ids count as missing.
    ''' </summary>
    Public Function este_null(ByVal parametru)
        'verifica daca param contine null sau gol

        If IsNullValue(parametru) Then
            este_null = True
        ElseIf CStr(parametru) = "" Or CStr(parametru) = "0" Then
            'daca trebuie verificat si zero.
            este_null = True
        Else
            este_null = False
        End If
    End Function


    ''' <summary>
    ''' Strips markup: double quotes become spaces, then each "&lt;...&gt;" span is replaced by one
    ''' space until no "&lt;" is left. For example "a&lt;b&gt;c" gives "a c". A "&lt;" with no later
    ''' "&gt;", or one followed at once by "&gt;", is simply dropped, so "a&lt;b" gives "ab" and
    ''' "x&lt;&gt;y" gives "x&gt;y". Each pass removes at least one "&lt;", so the loop always ends.
    ''' </summary>
    Public Function Elimina_taguri(ByVal parametru)
        'elimina taguri
        Dim tmp As String
        If este_null(parametru) Then
            Elimina_taguri = ""
            Exit Function
        End If

        tmp = Replace(parametru, Chr(34), " ")
        parametru = tmp

        If parametru <> "" Then
            Dim flag As Boolean = True
            While flag
                flag = False
                Dim pozstart As Integer = InStr(1, parametru, "<")
                If pozstart > 0 Then
                    flag = True
                    tmp = Mid(parametru, 1, pozstart - 1)
                    Dim pozfinal As Integer = InStr(pozstart, parametru, ">")
                    If pozfinal > pozstart + 1 Then
                        tmp = tmp & " " & Mid(parametru, pozfinal + 1)
                    Else
                        tmp = tmp & Mid(parametru, pozstart + 1)
                    End If
                End If
                ' When no "<" was found, tmp still holds the previous value of parametru, so this
                ' assignment leaves the text unchanged and the loop exits.
                parametru = tmp

            End While

        End If

        Elimina_taguri = tmp

    End Function

    ''' <summary>
    ''' Decodes URL-encoded text: "+" becomes a space, and each "%XX" hex escape becomes one
    ''' character through Chr, so "a%20b" gives "a b".
    ''' </summary>
    Public Function URLDecode(ByVal Expression)
        'decodifica un url encodat
        Dim L%, tmp$
        Dim StrTo$, StrChar$
        tmp = ""
        StrChar = ""
        StrTo = ""

        tmp = Replace(Expression, "+", " ")
        tmp = Replace(tmp, "%3A", ":")

        For L = 1 To Len(tmp)
            StrChar = Mid(tmp, L, 1)
            If StrChar = "%" Then
                ' A "%" with fewer than two characters after it is dropped and the next characters
                ' are copied as they are, so "ab%4" gives "ab4".
                If L + 2 <= Len(tmp) Then
                    StrTo = StrTo & Chr(ConvertToInt("&H" & Mid(tmp, L + 1, 2)))
                    ' Moving the For counter forward skips the two hex digits just used; Next then
                    ' steps past the escape.
                    L = L + 2
                End If
            Else
                StrTo = StrTo & StrChar
            End If
        Next L
        URLDecode = StrTo
    End Function


#End Region


#Region "MODUL RAPOARTE"

    ''' <summary>
    ''' Writes an inline style block and a six-row table of the report-wizard steps. The row whose
    ''' number equals nr_crt gets the highlight class, and a value outside 1 to 6 highlights no row.
    ''' </summary>
    Public Sub RAP_AfiseazaPasiWizard(ByVal nr_crt)
        Dim tmp_class As String

        Response.Write("<style> ")
        Response.Write(".RAP_pascurent  {")
        Response.Write("font-weight : bold;")
        Response.Write("background-color : Green;")
        Response.Write("color: white;")
        Response.Write("}")

        Response.Write(".RAP {")
        Response.Write("background-color : #ececec;")
        Response.Write("font-size : 13px;")
        Response.Write("color: #595959;")
        Response.Write("}")

        Response.Write(".RAP_title {")
        Response.Write("background-color : #616161;")
        Response.Write("color: white;")
        Response.Write("}")
        Response.Write("</style>")
        Response.Write("<table class=RAP cellspacing=0 cellpadding=9 border=1 bordercolorlight=green bordercolordark=white align=center>")

        Dim class_pas_curent = " class=RAP_pascurent "

        Response.Write("<tr><th colspan=2 class=RAP_title>Asistent creare raport</th></tr>")
        If nr_crt = 1 Then tmp_class = class_pas_curent Else tmp_class = ""
        Response.Write(vbTab & "<tr" & tmp_class & "><td>1.</td><td>Alegerea tabelelor pentru care se realizeaza raportul</td></tr>")
        If nr_crt = 2 Then tmp_class = class_pas_curent Else tmp_class = ""
        Response.Write(vbTab & "<tr" & tmp_class & "><td>2.</td><td>Selectarea campurilor care vor fi folosite</td></tr>")
        If nr_crt = 3 Then tmp_class = class_pas_curent Else tmp_class = ""
        Response.Write(vbTab & "<tr" & tmp_class & "><td>3.</td><td>Stabilirea ordinii campurilor din raport</td></tr>")
        If nr_crt = 4 Then tmp_class = class_pas_curent Else tmp_class = ""
        Response.Write(vbTab & "<tr" & tmp_class & "><td>4.</td><td>Stabilirea relatiilor dintre campuri si a filtrelor</td></tr>")
        If nr_crt = 5 Then tmp_class = class_pas_curent Else tmp_class = ""
        Response.Write(vbTab & "<tr" & tmp_class & "><td>5.</td><td>Stabilirea caracteristicilor campurilor</td></tr>")
        If nr_crt = 6 Then tmp_class = class_pas_curent Else tmp_class = ""
        Response.Write(vbTab & "<tr" & tmp_class & "><td>6.</td><td>Finalizare raport</td></tr>")


        Response.Write("</table>")
    End Sub

    ''' <summary>
    ''' Lists database views (type 'V', category other than 2) from v_DB_Objects as a multi-select
    ''' named by nume, using the page's database_conn. Under On Error Resume Next a failure does not
    ''' stop the page, the loop exits after a failed MoveNext, and an empty result writes no select
    ''' at all.
    ''' </summary>
    Public Sub RAP_DisplayTableSelect(ByVal nume)
        On Error Resume Next
        Err.Clear()

        Dim rst As ADODB.Recordset
        rst = CreateObject("ADODB.Recordset")

        Dim sql As String
        sql = "select name, type from v_DB_Objects where type = 'V' AND category<>2 order by name"
        rst.Open(sql, database_conn)

        If rst.BOF = False Then
            Response.Write("" & vbLf & "<select name=" & nume & " multiple size=10>")
            While rst.EOF = False
                Response.Write("" & vbLf & "<option value='" & rst.Fields("name").Value & "'>" & rst.Fields("name").Value)
                rst.MoveNext()
                If Err.Number <> 0 Then Exit While
            End While
            Response.Write("" & vbLf & "</select>")
        End If
        rst.Close()

        ' Because Err is cleared here, a later Assert_Error call reports no failure from this
        ' method.
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Lists the columns of one object in column order as a multi-select named
    ''' "&lt;alias&gt;_fields". For each column it also builds a hidden input that carries the
    ''' column's xtype, for example alias t1 and column id give "t1_fields_typeof_id". These inputs
    ''' are written after the select closes.
    ''' </summary>
    Public Sub RAP_DisplayTableFieldsSelect(ByVal nume_tabela, ByVal nume_alias)
        On Error Resume Next
        Err.Clear()

        Dim rst As ADODB.Recordset
        rst = CreateObject("ADODB.Recordset")

        Dim sql As String
        ' The object name is placed in the SQL literal through InlocSQL, so apostrophes in the
        ' name are doubled.
        sql = "select name, xtype from v_DB_Columns where id = ( select id from v_DB_Objects where name = '" & InlocSQL(nume_tabela) & "') order by colid"
        Dim hidden_fields As String = ""
        rst.Open(sql, database_conn)

        If rst.BOF = False Then
            Response.Write("" & vbLf & "<select name='" & nume_alias & "_fields' multiple size=10>")
            While rst.EOF = False
                Response.Write("" & vbLf & "<option value='" & rst.Fields("name").Value & "'>" & rst.Fields("name").Value)
                hidden_fields = hidden_fields & "<input type=hidden name='" & nume_alias & "_fields_typeof_" & rst.Fields("name").Value & "' value='" & rst.Fields("xtype").Value & "'>"
                rst.MoveNext()
                If Err.Number <> 0 Then Exit While
            End While
            Response.Write("" & vbLf & "</select>")
        End If
        rst.Close()

        Response.Write(hidden_fields)


        Err.Clear()
    End Sub

    ''' <summary>
    ''' Same as RAP_DisplayTableSelect, but it includes both views ('V') and tables ('U') and has no
    ''' category filter.
    ''' </summary>
    Public Sub RAP_DisplayCAMP(ByVal nume)
        On Error Resume Next
        Err.Clear()

        Dim rst As ADODB.Recordset
        rst = CreateObject("ADODB.Recordset")

        Dim sql As String
        sql = "select name, type from v_DB_Objects where type = 'V' or type = 'U' order by name"
        rst.Open(sql, database_conn)

        If rst.BOF = False Then
            Response.Write("" & vbLf & "<select name=" & nume & " multiple size=10>")
            While rst.EOF = False
                Response.Write("" & vbLf & "<option value='" & rst.Fields("name").Value & "'>" & rst.Fields("name").Value)
                rst.MoveNext()
                If Err.Number <> 0 Then Exit While
            End While
            Response.Write("" & vbLf & "</select>")
        End If
        rst.Close()

        Err.Clear()
    End Sub

#End Region


#End Region

End Class
