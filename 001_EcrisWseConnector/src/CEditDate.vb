' Keeps a date as day, month and year strings, plus loosely typed hour, minute and second, for one
' page. It turns that date into HTML form inputs and reads it back from the request. Every entry
' point (constructor, InitStr, InitCurrent, ReadParamValue, Add) ends in the seven-argument Init.
' That Init pads the values and, by default, checks them through the page's VerifyDate.
' Write(nume) names its fields nume_z, nume_l and nume_a, the same names ReadParamValue(nume)
' reads, so a rendered date posts back into the same object. IsValid writes a warning into the
' response at most once per instance, and each conversion method calls it.
Option Strict Off
Option Explicit On

Public Class CEditDate

    Public Zi As String
    Public Luna As String
    Public An As String
    ''' <summary>
    ''' Ora, Minute and Secunde are untyped, and Init never validates or clears them.
    ''' </summary>
    Public Ora
    Public Minute
    Public Secunde

    ''' <summary>
    ''' Set after IsValid writes its warning, so an invalid date does not repeat the message on
    ''' every later IsValid, ToStr, ToDBValue or ToDateTime call.
    ''' </summary>
    Private avertizare

    Private myPage As PageBase

    'constructorul obiectului
    Public Sub New(ByRef _page As PageBase)
        Me.myPage = _page
        avertizare = False
        ' The page is stored before SetNull runs, because SetNull reaches Init, which calls
        ' myPage.VerifyDate.
        SetNull()
    End Sub

    'initializeaza campurile datei, cu valorile speicficate
    Public Sub Init(ByVal z, ByVal l, ByVal a)
        Init(z, l, a, 0, 0, 0, True)
    End Sub

    'initializeaza campurile datei, cu valorile speicficate
    'in cazul in care data este gresita, se reseteaza (default)
    Public Sub Init(ByVal z, ByVal l, ByVal a, ByVal ValidateAndClear)
        Init(z, l, a, 0, 0, 0, ValidateAndClear)
    End Sub

    'initializeaza campurile datei si orei
    Public Sub Init(ByVal z, ByVal l, ByVal a, ByVal o, ByVal m, ByVal s)
        Init(z, l, a, o, m, s, True)
    End Sub

    'initializeaza campurile datei si orei
    Public Sub Init(ByVal z, ByVal l, ByVal a, ByVal o, ByVal m, ByVal s, ByVal ValidateAndClear)
        ' Only one-character day and month values are padded, so 5 becomes "05". The year is
        ' stored as given, and values of two or more characters pass through unchanged.
        If Len(z & "") = 1 Then
            z = "0" & z
        End If

        If Len(l & "") = 1 Then
            l = "0" & l
        End If

        Me.Zi = z
        Me.Luna = l
        Me.An = a
        ' The time fields are set before validation and survive a failed check. Only Zi, Luna and
        ' An are blanked.
        Me.Ora = o
        Me.Minute = m
        Me.Secunde = s

        ' When ValidateAndClear is False, the values are stored even if VerifyDate would reject
        ' them. The check is only repeated later by IsValid.
        If (ValidateAndClear AndAlso Not myPage.VerifyDate(Me.Zi, Me.Luna, Me.An)) Then
            Me.Zi = ""
            Me.Luna = ""
            Me.An = ""
        End If
    End Sub

    Public Function ToDateTime() As DateTime
        ' Nothing for a DateTime function yields the default DateTime value, not a null. Because
        ' IsValid runs first, an invalid date may also emit the page warning.
        If ((Not IsValid())) Then Return Nothing

        Dim d As New DateTime(CInt(An), CInt(Luna), CInt(Zi))
        Return d
    End Function

    'initializeaza campurile datei, depa un string (formatat zi/luna/an)
    Public Sub InitStr(ByVal Str)
        If Utilities.IsNullValue(Str) Then
            SetNull()
        Else
            ' The value is first normalised by the page's Date2String, and then Day, Month and
            ' Year parse that text. The result goes through the three-argument Init, so it is
            ' validated and cleared if it fails.
            Str = myPage.Date2String(Str)
            Dim z, l, a
            z = Microsoft.VisualBasic.Day(Str)
            l = Microsoft.VisualBasic.Month(Str)
            a = Microsoft.VisualBasic.Year(Str)
            If Not (Utilities.IsNullValue(z)) And Not (Utilities.IsNullValue(l)) And Not (Utilities.IsNullValue(a)) Then
                Init(z, l, a)
            Else
                SetNull()
            End If
        End If
    End Sub

    Public Sub SetNull()
        ' Empty strings are not padded, and they either fail VerifyDate and are cleared or pass
        ' and stay empty. Either way all three date parts end up "", and the time fields end up 0.
        Init("", "", "")
    End Sub

    'initializeaza campurile datei, cu data curenta
    Public Sub InitCurrent()
        Dim z, l, a
        z = Microsoft.VisualBasic.Day(Now())
        l = Microsoft.VisualBasic.Month(Now())
        a = Microsoft.VisualBasic.Year(Now())
        Init(z, l, a)
    End Sub

    'initializeaza datai cu valorile parametrilor din request, cu un anumit nume
    Public Sub ReadParamValue(ByVal nume As String)
        Dim z, l, a
        ' The "_z", "_l" and "_a" suffixes here are the defaults used by Write(nume) and
        ' WriteNotify, so only dates rendered with those suffixes are read back.
        z = myPage.GetParamValue(nume & "_z")
        l = myPage.GetParamValue(nume & "_l")
        a = myPage.GetParamValue(nume & "_a")
        Init(z, l, a)
    End Sub

    '**************************
    '----- Write-uri HTML -----

    Public Sub writ(ByVal nume, ByVal valoare, ByVal lat)
        myPage.Response.Write("<input type=""Text"" name=""" & nume & """ value=""" & valoare & """ size=""" & lat & """")
        myPage.Response.Write("Style = ""text-align:center; background-color: #FFFCF0;""")
        myPage.Response.Write("maxlength = 2 onkeyup=""onkeyup_date();"" onkeydown=""onkeydown_date();"" />")
    End Sub

    'scrie 3 input-uri de forma NUME_Z, NUME_L, NUME_A
    Public Sub Write(ByVal nume As String, ByVal Zsuffix As String, ByVal Lsuffix As String, ByVal Asuffix As String)
        Write(nume, Zsuffix, Lsuffix, Asuffix, Nothing, Nothing, Nothing)
    End Sub

    Public Sub Write(ByVal nume As String, ByVal Zsuffix As String, ByVal Lsuffix As String, ByVal Asuffix As String, ByVal Osuffix As String, ByVal Msuffix As String, ByVal Ssuffix As String)
        ' Time combos are added when any one of the three time suffixes is given. A Nothing suffix
        ' concatenates as empty, so that combo is named just nume.
        Dim showTime As Boolean = (Osuffix IsNot Nothing OrElse Msuffix IsNot Nothing OrElse Ssuffix IsNot Nothing)

        ' The wrapper is 340 pixels wide with the time combos and 170 pixels without them.
        myPage.Response.Write("<div style=""width:" & IIf(showTime, 340, 170) & "px;"">") 'width: 340px (data + ora), width: 170px (data)

        myPage.Response.Write("<input type=""Text"" name=""" & nume & Zsuffix & """ value=""" & Me.Zi & """ size=""1"" maxlength=""2""")
        myPage.Response.Write("Style = ""text-align:center;""")
        myPage.Response.Write("onkeyup=""onkeyup_date();"" onkeydown=""onkeydown_date();"" ID=""Text1"" /> /")
        myPage.Response.Write("<input type=""Text"" name=""" & nume & Lsuffix & """ value=""" & Me.Luna & """ size=""1"" maxlength=""2""")
        myPage.Response.Write("Style = ""text-align:center;""")
        myPage.Response.Write("onkeyup=""onkeyup_date();"" onkeydown=""onkeydown_date();"" ID=""Text2"" /> /")
        myPage.Response.Write("<input type=""Text"" name=""" & nume & Asuffix & """ value=""" & Me.An & """ size=""2"" maxlength=""4""")
        myPage.Response.Write("Style = ""text-align:center;""")
        myPage.Response.Write("onkeyup=""onkeyup_date();"" onkeydown=""onkeydown_date();"" ID=""Text3"" /> ")
        ' The hidden field and the calendar image pass the field name and all three suffixes to
        ' the client-side displayMYY and setTxtDate functions, so those scripts can locate the
        ' three inputs.
        myPage.Response.Write("<input type=""hidden"" name=""" & nume & "_hidden"" value=""""")

        myPage.Response.Write("onChange=""displayMYY('" & nume & "','" & Zsuffix & "','" & Lsuffix & "','" & Asuffix & "');"" ID=""HiddenText1"">")

        myPage.Response.Write("<img src=""" & myPage.ResolveClientUrl("~/calendarEXEC/calendar.jpg") & """ name=""" & nume & "_imgcal"" value=""Cal"" onclick=""setTxtDate('" & nume & "','" & Zsuffix & "','" & Lsuffix & "','" & Asuffix & "');"">")

        If showTime Then
            myPage.Response.Write(" &nbsp; ")
            ' Every Init overload assigns Ora, Minute and Secunde, using 0 for the date-only
            ' overloads. The defaults of 12, 0 and 0 therefore only apply when a caller sets these
            ' fields to Nothing directly.
            WriteRangeCombo(nume & Osuffix, 0, 23, IIf(Ora Is Nothing, 12, Ora))
            myPage.Response.Write(" : ")
            WriteRangeCombo(nume & Msuffix, 0, 59, IIf(Minute Is Nothing, 0, Minute))
            myPage.Response.Write(" : ")
            WriteRangeCombo(nume & Ssuffix, 0, 59, IIf(Secunde Is Nothing, 0, Secunde))
        End If

        myPage.Response.Write("</div>")
    End Sub

    Protected Sub WriteRangeCombo(ByVal comboName As String, ByRef rangeStart As Integer, ByRef rangeEnd As Integer, ByRef selected As Integer)
        myPage.Response.Write("<select name=""" & comboName & """ >")
        For i As Integer = rangeStart To rangeEnd
            ' Option values and labels are padded to two digits, so 7 renders as "07". The
            ' selected option is matched by integer comparison, so a selected value of 7 marks
            ' "07".
            myPage.Response.Write("<option value=""" & i.ToString().PadLeft(2, "0"c) & """")
            If (i = selected) Then
                myPage.Response.Write(" selected=""selected""")
            End If
            myPage.Response.Write(">" & i.ToString().PadLeft(2, "0"c) & "</option>")
        Next
        myPage.Response.Write("</select>")
    End Sub


    Public Sub WriteNewCal(ByVal nume As String)
        Write(nume, "_z", "_l", "_a")
    End Sub

    'alialz metoda cu numeSursa, din motive istorice; nu permite suffixe custom de z_l_a
    Public Sub Write(ByVal nume As String)
        Write(nume, "_z", "_l", "_a")
    End Sub

    'Scrie data cu posibilitate de sesizare prin event
    '"nume" este folosit ca prefix la "_z", "_l", "_a"
    Public Sub WriteNotify(ByVal nume, ByVal func)
        ' Renders only the three date inputs, with fixed suffixes and no calendar or time combos.
        ' It calls the script function named by func on blur of each input.
        myPage.Response.Write("<input type=""Text"" name=""" & nume & "_z"" value=""" & Zi & """ size=""1"" maxlength=""2""")
        myPage.Response.Write("Style = ""text-align:center; """)
        myPage.Response.Write("onkeyup=""onkeyup_date();"" onblur=""" & func & "();"" /> /")
        myPage.Response.Write("<input type=""Text"" name=""" & nume & "_l"" value=""" & Luna & """ size=""1"" maxlength=""2""")
        myPage.Response.Write("Style = ""text-align:center; """)
        myPage.Response.Write("onkeyup=""onkeyup_date();"" onblur=""" & func & "();"" /> /")
        myPage.Response.Write("<input type=""Text"" name=""" & nume & "_a"" value=""" & An & """ size=""2"" maxlength=""4""")
        myPage.Response.Write("Style = ""text-align:center; """)
        myPage.Response.Write("onkeyup=""onkeyup_date();"" onblur=""" & func & "();"" />")
    End Sub

    'adauga un anumit nr de zile la campurile date; daca nrul e negativ, datele se scad
    Public Sub Add(ByVal zile)
        Dim z, l, a, datac
        Dim interval As String = "d"
        Dim nr As Double = zile

        ' Builds month-first text from the stored parts and adds a day count, where a negative
        ' count subtracts. For example, 30/12/2023 plus 5 gives day 4, month 1, year 2024. Init
        ' then stores this as "04", "01", "2024" and revalidates it.
        datac = DateAdd(interval, nr, "#" & Me.Luna & "/" & Me.Zi & "/" & Me.An & "#")
        z = Microsoft.VisualBasic.Day(datac)
        l = Microsoft.VisualBasic.Month(datac)
        a = Microsoft.VisualBasic.Year(datac)

        Init(z, l, a)
    End Sub

    'intoarce ziua saptamanii pentru ziua respectiva
    '1-LUN, ... 7-DUM
    Public Function WeekD()
        Dim d

        ' The text here is day-first, while Add builds month-first text, so how this string is
        ' read depends on the current culture's date order.
        d = Weekday(CStr(Me.Zi & "/" & Me.Luna & "/" & Me.An))
        ' Weekday counts from Sunday as 1, so the values are shifted to make Monday 1 and Sunday
        ' 7. Sunday's 1 becomes 7, and Monday's 2 becomes 1.
        If (d = 1) Then
            d = 7
        Else
            d = d - 1
        End If

        WeekD = d
    End Function

    Public Function Is_null()
        ' True when any one part is missing, whereas Is_all_null is true only when all three are
        ' missing. A half-filled date such as "05", "", "" is null but not all-null.
        If (Utilities.IsNullValue(Me.Zi) Or Utilities.IsNullValue(Me.Luna) Or Utilities.IsNullValue(Me.An) Or Me.Zi = "" Or Me.Luna = "" Or Me.An = "") Then
            Is_null = True
        Else
            Is_null = False
        End If
    End Function

    Public Function Is_all_null()
        If ((Utilities.IsNullValue(Me.Zi) Or Me.Zi = "") And (Utilities.IsNullValue(Me.Luna) Or Me.Luna = "") And (Utilities.IsNullValue(Me.An) Or Me.An = "")) Then
            Is_all_null = True
        Else
            Is_all_null = False
        End If
    End Function

    'verifica daca data curenta este valida sau nu
    Public Function IsValid()
        If (Utilities.IsNullValue(Me.Zi) Or Utilities.IsNullValue(Me.Luna) Or Utilities.IsNullValue(Me.An)) Then
            IsValid = False
            Return IsValid
        End If

        ' The warning text is written straight into the response before the page's own output
        ' continues. It appears at the point in the HTML where the first failing check happened.
        Dim ret = myPage.VerifyDate(Zi, Luna, An)

        If (Not (ret) And Not (avertizare)) Then
            myPage.Response.Write("<div class=mesajAvertizare>Data specificată de dumneavoastră este în afara intervalului admisibil.</div>")
            avertizare = True
        End If

        IsValid = ret
    End Function

    Public Function ToStr()
        ' An invalid or empty date gives "" here, but gives Nothing from ToDBValue.
        If (Not IsValid()) Then
            ToStr = ""
        Else
            ToStr = Me.Zi & "/" & Me.Luna & "/" & Me.An
        End If
    End Function

    Public Function ToDBValue()
        If (Not IsValid()) Then
            ToDBValue = Nothing
        Else
            ToDBValue = Me.Zi & "/" & Me.Luna & "/" & Me.An
        End If
    End Function

    Public Function DZi()
        DZi = Me.Zi
    End Function

    Public Function DLuna()
        DLuna = Me.Luna
    End Function

    Public Function DAn()
        DAn = Me.An
    End Function

End Class
