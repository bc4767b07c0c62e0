Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Security.Principal
Imports ECRIS.Court.Entities
Imports ADODB




Partial Public Class PageBase
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes an HTML select named nume. It starts with an empty-valued placeholder option, then
    ''' adds one option for each field of report id_raport, sorted by field name. The field whose
    ''' nume_camp equals valoare is marked selected. When id_raport is 0, only the placeholder is
    ''' written and the recordset is never opened.
    ''' </summary>
    Public Sub Afiseaza_RAP_Camp(ByVal nume, ByVal valoare, ByVal id_raport)

        ' Err is cleared on entry and again on exit, so an earlier error number does not leak into
        ' or out of this routine.
        Err.Clear()
        Dim rec As ADODB.Recordset
        rec = CreateObject("ADODB.Recordset")

        Response.Write("<select name='" & nume & "'>")

        Response.Write("<option value=''>----- Alegeţi -----")

        If id_raport <> 0 Then
            Dim ssql As String
            ssql = "select nume_camp,tip_camp from v_RAP_Camp WITH (NOLOCK) where id_raport=" & id_raport & " order by nume_camp"
            rec.Open(ssql, database_conn)
            ' Each row's nume_camp is both the option value and its visible text. tip_camp is
            ' fetched but not read here.
            While Not rec.EOF
                Response.Write("<option ")
                If valoare = rec.Fields("nume_camp").Value Then
                    Response.Write("selected class=optiuneSelectata ")
                End If
                Response.Write(" value='" & rec.Fields("nume_camp").Value & "'>" & rec.Fields("nume_camp").Value)
                rec.MoveNext()
            End While
            rec.Close()

        End If

        Response.Write("</select>")

        rec = Nothing

        Err.Clear()
    End Sub
    ''' <summary>
    ''' Builds one SQL condition in the form "operator1 camp cond value", and tp_camp selects how
    ''' val is formatted. It returns an empty string when the type code or cond is not handled or
    ''' val does not fit, so callers can drop that filter.
    ''' </summary>
    Function Verify_TpCamp(ByVal operator1, ByVal camp, ByVal cond, ByVal tp_camp, ByVal val)
        Dim sSql As String, Vect
        sSql = ""
        ' For these codes single quotes in val are doubled, and LIKE wraps val in % wildcards. For
        ' example, val O'Neil gives '%O''Neil%'.
        If tp_camp = 167 Or tp_camp = 239 Or tp_camp = 175 Or tp_camp = 231 Or tp_camp = 36 Or tp_camp = 35 Or tp_camp = 99 Then
            Select Case UCase(cond)
                Case "LIKE"
                    sSql = operator1 & " " & camp & " " & cond & " '%" & Replace(val, "'", "''") & "%'"
                Case "="
                    sSql = operator1 & " " & camp & " " & cond & " '" & Replace(val, "'", "''") & "'"

            End Select
        End If

        ' These codes reject LIKE and non-numeric val. The value passes through Decimal and is
        ' printed with the invariant culture, so the SQL text always uses a dot as decimal
        ' separator.
        If tp_camp = 127 Or tp_camp = 106 Or tp_camp = 62 Or tp_camp = 56 Or tp_camp = 60 Or tp_camp = 108 Or tp_camp = 59 Or tp_camp = 52 Or tp_camp = 122 Or tp_camp = 48 Then
            Select Case UCase(cond)
                Case "LIKE"
                    sSql = ""
                Case "=", ">", "<", ">=", "<=", "<>", "!=", "!<", "!>"
                    If IsNumeric(val) Then
                        sSql = operator1 & " " & camp & " " & cond & " " & CDec(val).ToString(System.Globalization.CultureInfo.InvariantCulture)
                    Else
                        sSql = ""
                    End If
            End Select
        End If

        ' Code 104 handles "=" only. Numeric val goes through ConvertToInt, and TRUE or FALSE in
        ' any letter case becomes 1 or 0.
        If tp_camp = 104 Then
            Select Case UCase(cond)
                Case "="
                    If IsNumeric(val) Then
                        sSql = operator1 & " " & camp & " " & cond & " " & ConvertToInt(val)
                    Else
                        Select Case UCase(val)
                            Case "TRUE"
                                sSql = operator1 & " " & camp & " " & cond & " 1"
                            Case "FALSE"
                                sSql = operator1 & " " & camp & " " & cond & " 0"
                            Case Else
                                sSql = ""
                        End Select
                    End If

            End Select
        End If

        ' Codes 61 and 58 read val as day/month/year text. With "=", each nonzero part adds its
        ' own Day, Month or Year test. For example, with operator1 AND, "0/5/2020" gives " AND
        ' Month(camp) = 5 AND Year(camp) = 2020", so the result can begin with a space.
        If (tp_camp = 61 Or tp_camp = 58) Then
            Select Case UCase(cond)
                Case "="
                    If InStr(val, "/") <> 0 Then
                        Vect = Split(val, "/")
                        If Vect(0) <> 0 Then sSql = operator1 & " Day(" & camp & ") " & cond & " " & CInt(Vect(0))
                        If Vect(1) <> 0 Then sSql = sSql & " " & operator1 & " Month(" & camp & ") " & cond & " " & CInt(Vect(1))
                        If UBound(Vect) >= 2 AndAlso Vect(2) <> 0 Then sSql = sSql & " " & operator1 & " Year(" & camp & ") " & cond & " " & CInt(Vect(2))
                    End If
                ' Other comparisons need all three parts present and nonzero. The parts go to
                ' convert with style 103 (dd/mm/yyyy), so "5/3/2020" compares against 5 March
                ' 2020.
                Case ">", "<", ">=", "<=", "<>", "!=", "!<", "!>"
                    If InStr(val, "/") <> 0 Then
                        Vect = Split(val, "/")
                        If UBound(Vect) >= 2 AndAlso (Vect(0) <> 0 And Vect(1) <> 0 And Vect(2) <> 0) Then
                            sSql = operator1 & " " & camp & " " & cond & " convert(datetime, '" & CInt(Vect(0)) & "/" & CInt(Vect(1)) & "/" & CInt(Vect(2)) & "', 103) "
                        End If
                    End If
            End Select

        End If
        Verify_TpCamp = sSql
    End Function
    ''' <summary>
    ''' Passes the day, month and year strings to CEditDate.Init, then writes it under nume with the
    ''' suffixes _ziua, _luna and _anul.
    ''' </summary>
    Sub Afiseaza_Data_Melvavik(ByVal nume As String, ByVal ziua As String, ByVal luna As String, ByVal anul As String)

        Dim fult As New CEditDate(Me)
        fult.Init(ziua, luna, anul)
        fult.Write(nume, "_ziua", "_luna", "_anul")

    End Sub
    ''' <summary>
    ''' Same as the three-part overload, adding hour, minute and second with the suffixes _ora,
    ''' _minute and _secunde.
    ''' </summary>
    Sub Afiseaza_Data_Melvavik(ByVal nume As String, ByVal ziua As String, ByVal luna As String, ByVal anul As String, ByVal ora As String, ByVal minute As String, ByVal secunde As String)

        Dim fult As New CEditDate(Me)
        fult.Init(ziua, luna, anul, ora, minute, secunde)
        fult.Write(nume, "_ziua", "_luna", "_anul", "_ora", "_minute", "_secunde")

    End Sub

    ''' <summary>
    ''' Differs from the first overload only in the extra False passed to Init.
    ''' </summary>
    Sub Afiseaza_Data_cu_stil(ByVal nume, ByVal ziua, ByVal luna, ByVal anul, ByVal stil, ByVal notify)

        Dim fult As New CEditDate(Me)
        fult.Init(ziua, luna, anul, False)
        fult.Write(nume, "_ziua", "_luna", "_anul")

    End Sub

    ''' <summary>
    ''' The onclick handler calls Fnc with the enclosing form. For example, Fnc "Salveaza" gives
    ''' onclick="Salveaza(this.form);".
    ''' </summary>
    Sub WriteButton(ByVal Caption As String, ByVal Fnc As String)
        Response.Write("<input type=""button"" size=""10"" value=""")
        Response.Write(Caption)
        Response.Write(""" class=but onclick=""")
        Response.Write(Fnc)
        Response.Write("(this.form);"">")
    End Sub

    ''' <summary>
    ''' Unlike WriteButton, Fnc here is the entire onclick script, so the caller supplies the call
    ''' syntax and arguments.
    ''' </summary>
    Sub WriteButtonF(ByVal Caption, ByVal Fnc)
        Response.Write("<input type=""button"" size=""10"" value=""")
        Response.Write(Caption)
        Response.Write(""" class=""but"" onclick=""")
        Response.Write(Fnc)
        Response.Write(""">")
    End Sub

    Sub WriteButtonSubmit(ByVal Caption)

        Response.Write(String.Format("<input type=""submit"" size=""10"" value=""{0}"" class=""but"">", Caption))

    End Sub

    ''' <summary>
    ''' Returns the text after the last "/" of SCRIPT_NAME. For example, "/app/rap/lista.aspx" gives
    ''' "lista.aspx".
    ''' </summary>
    Function GetCurrentPageName() As String
        Dim Vect As Object
        Vect = Split(Request.ServerVariables("SCRIPT_NAME"), "/")
        GetCurrentPageName = Vect(UBound(Vect))
    End Function

End Class
