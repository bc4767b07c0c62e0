Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpUtility
Imports log4net
Imports log4net.Config
Imports log4net.Appender

Imports ecris.ECRISPortal
Imports System.Data.SqlClient
Imports ECRIS.Court.Entities

Partial Public Class PageBase
    Inherits System.Web.UI.Page



#Region "Liste - dosare_nou_intrate"
    ''' <summary>
    ''' Writes six table cells for one row of newly registered cases, read from the current record
    ''' of sql: the national number linked to the case details page, the procedural stage, the term
    ''' type, the complexity, the case object and the special-handling flags. A missing term type,
    ''' complexity or object shows a red "Nespecificat" marker instead of a value.
    ''' </summary>
    Public Sub lst_dosare_nou_intrate_WriteLine(ByVal sql, ByVal rec_no)
        Response.Write("<td width=""15%"" align=""center"" title=""Detalii dosar..."">")
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('dosar_detalii.aspx?id_dosar=" & sql.Da("id_dosar") & "');"">")
        Response.Write(HtmlEncode(sql.Da("numar_national")))
        Response.Write("</a>")
        Response.Write("</td>")

        Response.Write("<td width=""20%"" align=""center"">")
        Response.Write(HtmlEncode(sql.Da("tipstadiuprocesual")))
        Response.Write("</td>")

        ' When no term type is set, the marker links to the repartition page, with sursa set to
        ' this list so the edit page is told which list it was opened from.
        If IsNull(sql.Da("tiptermen")) Then
            Response.Write("<td width=""20%"" align=""center"" title=""Modificare rapidă...""><a href=""javascript:window.parent.afisare_pagina('dosar_repartizare.aspx?id_dosar=" & sql.da("id_dosar") & "&sursa=dosare_nou_intrate.aspx');""><font color=red><b>Nespecificat</b></font></a>")
        Else
            Response.Write("<td width=""20%"" align=""center"">" & HtmlEncode(sql.Da("tiptermen")))
        End If


        Response.Write("</td>")
        If IsNull(sql.Da("complexitate")) Then
            Response.Write("<td width=""10%"" align=""center"" title=""Modificare rapidă...""><font color=red><b>Nespecificat</b></font>")
        Else
            Response.Write("<td width=""10%"" align=""center""><b>" & HtmlEncode(sql.Da("complexitate")) & "</b>")
        End If
        Response.Write("</td>")

        ' A null obiectdosar means no object was picked from the list. The free-text obiect is
        ' shown instead, in red and cut to its first 200 characters, with a tooltip warning about
        ' repartition.
        If IsNull(sql.DA("obiectdosar")) Then

            'obiectul cauzei este text liber

            If Len(sql.Da("obiect")) > 0 Then
                Response.Write("<td width=""20%"" align=center  title='!!!   Obiectul cauzei este text liber şi nu ales din lista de obiecte ale cauzei. La repartizarea acestui dosar nu se va ţine seama de specializarea completelor pe obiecte ale cauzei    !!!'><font color='red'>" & Microsoft.VisualBasic.Left(Inloc(sql.Da("obiect")), 200) & "</font>")
            Else
                Response.Write("<td width=""20%"" align=center title=""Modificare rapidă...""><a href=""javascript:window.parent.afisare_pagina('dosar_info_generale.aspx?id_dosar=" & sql.da("id_dosar") & "&sursa=dosare_nou_intrate.aspx');""><font color=red><b>Nespecificat</b></font></a>")
            End If

        Else

            ' With a listed object, the free-text part is HTML-encoded and cut to 200 characters,
            ' then joined with " - " to the listed object.
            Response.Write("<td width=""20%"" align=center>" & HtmlEncode(Left(sql.Da("obiect"), 200)) & " - " & Inloc(sql.Da("obiectdosar")))

        End If

        Response.Write("</td>")

        'aici afisam si minori? arestati
        Dim races As New Text.StringBuilder

        ' minori_arestati holds pipe-delimited codes. Each code is searched together with its
        ' pipes, so "|1|3|" matches codes 1 and 3 and gives "Cu minori / De urmarire penală",
        ' while "|13|" matches neither. An empty value leaves the cell blank.
        If InStr(1, sql.Da("minori_arestati"), "|1|") > 0 Then
            Call add_to_StringBuilder(races, "Cu minori", " / ")
        End If
        If InStr(1, sql.Da("minori_arestati"), "|2|") > 0 Then
            Call add_to_StringBuilder(races, "Cu arestaţi", " / ")
        End If
        If InStr(1, sql.Da("minori_arestati"), "|3|") > 0 Then
            Call add_to_StringBuilder(races, "De urmarire penală", " / ")
        End If
        If InStr(1, sql.Da("minori_arestati"), "|4|") > 0 Then
            Call add_to_StringBuilder(races, "Cameră preliminară", " / ")
        End If

        Response.Write("<td width=""15%"" align=center>" & races.ToString & "</td>")
    End Sub
#End Region

#Region "Page_Load"
    Public Sub lst_dosar_istoric_mail()
        ' The list is built by lstmain from the two method names passed as strings, so renaming
        ' either method also means changing these strings.
        lstmain("lst_dosar_istoric_mail_InitList", "lst_dosar_istoric_mail_WriteLine")
    End Sub
#End Region

#Region "Liste - lst_dosar_istoric_mail"
    Public Sub lst_dosar_istoric_mail_InitList()
        ' order_by is set apart from Query, which has no ORDER BY of its own. The default sort
        ' puts the newest mail first.
        If DoDefaultSort() Then
            order_by = "data_creare desc"
        End If

        tbl.AddCol(0, "Utilizator", "", "")
        tbl.AddCol(0, "Dată creare", "", "")
        tbl.AddCol(0, "Detalii", "", "")

        Dim webcriteriiwhere As String
        ' The same filter goes into both the count query and the data query, so the record count
        ' matches the rows listed. An empty where gives an unfiltered query.
        If where <> "" Then
            webcriteriiwhere = " where " & where
        Else
            webcriteriiwhere = ""
        End If

        QueryCount = "SELECT Count(*) FROM v_MailSending " & webcriteriiwhere

        Query = "SELECT id_mailsending, id_dosar, id_document, data_creare, utilizator  "
        Query = Query & "FROM v_MailSending "
        Query = Query & webcriteriiwhere
    End Sub

    ''' <summary>
    ''' Shows the user and the creation date without time. The link passes the document, case and
    ''' mail ids, which the detail page needs to find the mail.
    ''' </summary>
    Public Sub lst_dosar_istoric_mail_WriteLine(ByVal sql, ByVal rec_no)

        Response.Write("<TD>")
        Response.Write(HtmlEncode(sql.Da("utilizator")))
        Response.Write("</TD><TD>")
        Response.Write(Date2String(sql.Da("data_creare")))
        Response.Write("</TD><TD>")
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('dosar_istoric_mail.aspx?id_document=" & sql.da("id_document") & "&id_dosar=" & sql.da("id_dosar") & "&id_mail=" & sql.da("id_mailsending") & "');"">")
        Response.Write("...")
        Response.Write("</a>")
        Response.Write("</TD>")
    End Sub
#End Region

#Region "Page_Load"
    Public Sub lst_dosar_mail_detaliu()
        lstmain("lst_dosar_mail_detaliu_InitList", "lst_dosar_mail_detaliu_WriteLine")
    End Sub
#End Region

#Region "Liste - lst_dosar_mail_detaliu"
    Public Sub lst_dosar_mail_detaliu_InitList()
        If DoDefaultSort() Then
            ' Recipients are listed in the order they were sent, oldest first.
            order_by = "data_trimitere asc"
        End If

        tbl.AddCol(0, "Adrese", "", "")
        tbl.AddCol(0, "Dată trimitere server", "", "")
        tbl.AddCol(0, "Status", "", "")
        tbl.AddCol(0, "Dată primire raspuns", "", "")

        Dim webcriteriiwhere As String
        If where <> "" Then
            webcriteriiwhere = " where " & where
        Else
            webcriteriiwhere = ""
        End If

        QueryCount = "SELECT Count(*) FROM v_MailSendingDetail " & webcriteriiwhere

        Query = "SELECT id_mailsendingdetail, id_mailsending, adrese_email, data_trimitere, status, data_raspuns  "
        Query = Query & "FROM v_MailSendingDetail "
        Query = Query & webcriteriiwhere
    End Sub

    ''' <summary>
    ''' Both dates include hours and minutes, and a null date shows as an empty cell.
    ''' </summary>
    Public Sub lst_dosar_mail_detaliu_WriteLine(ByVal sql, ByVal rec_no)

        Response.Write("<TD>")
        Response.Write(HtmlEncode(sql.Da("adrese_email")))
        Response.Write("</TD><TD>")
        Response.Write(DateTime2String(sql.Da("data_trimitere")))
        Response.Write("</TD><TD>")
        Response.Write(HtmlEncode(sql.Da("status")))
        Response.Write("</TD><TD>")
        Response.Write(DateTime2String(sql.Da("data_raspuns")))
        Response.Write("</TD>")

    End Sub
#End Region

#Region "Fromatare date"

    ' intoarce un sir de caractere lat9Euro din byte string
    Public Function CWideString(ByVal bsString) As Object
        Dim vbNullChar As Object = ""   'nu vrea sa se compileze daca ii dau tipul St

        Dim nWideCharIdx As Object
        Dim bCopy() As Byte

        ' Each byte becomes one character through Chr, so byte values above 127 are mapped by the
        ' current ANSI code page. A null input gives an empty string, and any other non-byte input
        ' falls through and also returns an empty string.
        If TypeOf (bsString) Is Byte() Then
            bCopy = bsString
            For nWideCharIdx = 0 To bCopy.Length - 1
                vbNullChar = vbNullChar & Chr(bCopy(nWideCharIdx))
            Next
            CWideString = vbNullChar
        ElseIf IsNullValue(bsString) Then
            Return String.Empty
        End If

        Return vbNullChar
    End Function

#End Region

#Region "Functii"

    ''' <summary>
    ''' Builds a WHERE fragment that matches each space-separated word of text_ as a whole word in
    ''' coloana_. The groups for the words are joined with AND, so every word must be present. Each
    ''' word gets four LIKE tests: surrounded by characters from sir, at the start followed by one,
    ''' at the end preceded by one, or the whole value equal to the word. Empty text, or text made
    ''' only of spaces, returns an empty string.
    ''' </summary>
    Public Function ConstruireFiltru(ByVal text_, ByVal coloana_)
        Dim sir
        sir = " ,.;:-''""~!?<>@#$%^&*()" & vbLf & vbCr
        Dim sql As String = ""
        Dim cuv
        Dim str
        str = Split(text_, " ")
        For Each cuv In str
            If Len(cuv) > 0 Then
                If Len(sql) > 0 Then
                    sql = sql & " AND "
                End If
                ' Single quotes in the word are doubled so that it stays inside the SQL string
                ' literal.
                sql = sql & "  ( (" & coloana_ & " LIKE '%[" & sir & "]" & Replace(cuv, "'", "''") & "[" & sir & "]%')"
                sql = sql & " OR (" & coloana_ & " LIKE '" & Replace(cuv, "'", "''") & "[" & sir & "]%')"
                sql = sql & " OR (" & coloana_ & " LIKE '%[" & sir & "]" & Replace(cuv, "'", "''") & "')"
                sql = sql & " OR (" & coloana_ & " LIKE '" & Replace(cuv, "'", "''") & "') )"
            End If
        Next
        ConstruireFiltru = sql
    End Function

    ''' <summary>
    ''' Formats a date as dd/MM/yyyy, padding day and month to two digits. For example, day 5 and
    ''' month 3 give "05/03/" followed by the four-digit year. Null values give an empty string.
    ''' </summary>
    Public Function Date2String(ByVal data)
        Dim tmp, s
        Err.Clear()

        If IsNullValue(data) Then
            Date2String = ""
            Exit Function
        End If
        tmp = data
        Dim sir As String
        Dim ziua, luna As Integer

        sir = ""
        ziua = Day(tmp)
        If ziua < 10 Then
            sir = sir & "0" & CStr(ziua)
        Else
            sir = sir & ziua
        End If

        sir = sir & "/"
        luna = Month(tmp)
        If luna < 10 Then
            sir = sir & "0" & CStr(luna)
        Else
            sir = sir & luna
        End If

        sir = sir & "/" & Year(tmp)
        s = sir

        If Len(sir) = 2 Then s = ""

        Date2String = s
    End Function

    ''' <summary>
    ''' Adds the time to the Date2String result. The hour is not padded and the minutes are, so hour
    ''' 9 and minute 7 give " 9:07".
    ''' </summary>
    Public Function DateTime2String(ByVal data)
        Dim s
        Err.Clear()

        If IsNullValue(data) Then
            DateTime2String = ""
            Exit Function
        End If
        Dim sir

        sir = Date2String(data)

        sir = sir & " " & Hour(data)
        If Minute(data) < 10 Then
            sir = sir & ":0" & Minute(data)
        Else
            sir = sir & ":" & Minute(data)
        End If

        s = sir

        DateTime2String = s
    End Function
#End Region

End Class
