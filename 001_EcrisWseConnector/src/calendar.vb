' Renders a Monday-first month calendar as an HTML table into the page's response, with links that
' reload the current page carrying a date parameter. The selected date lives in the data field.
' GetData sets it from the request's "date" parameter and InitData from a given value, each
' formatting it as dd/mm/yyyy through ConvData. Desenare reads that field and falls back to the
' current moment when nothing was set, so a setter must run first to show a chosen date. Helper
' functions give the month length, the weekday of the 1st and the neighbouring months. OutData
' passes the stored date to the page's formatter.
Imports Microsoft.VisualBasic
Public Class calendar
    Dim data As Object
    Dim dTemp As Object
    Dim data_sir As Object
    Dim myPage As PageBase

    ''' <summary>
    ''' Clears any pending error held in the Visual Basic Err object.
    ''' </summary>
    Public Sub New(ByRef _page As PageBase)
        myPage = _page
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Maps a month number 1 to 12 to its Romanian name; any other value yields a fixed
    ''' "nonexistent month" text rather than an error.
    ''' </summary>
    Public Function GetNumeLuna(ByVal luna As Object) As Object
        Select Case luna
            Case 1
                Return "Ianuarie"
            Case 2
                Return "Februarie"
            Case 3
                Return "Martie"
            Case 4
                Return "Aprilie"
            Case 5
                Return "Mai"
            Case 6
                Return "Iunie"
            Case 7
                Return "Iulie"
            Case 8
                Return "August"
            Case 9
                Return "Septembrie"
            Case 10
                Return "Octombrie"
            Case 11
                Return "Noiembrie"
            Case 12
                Return "Decembrie"
            Case Else
                Return "Lună inexistentă"
        End Select
    End Function

    ''' <summary>
    ''' Zero-pads day and month below 10, so day 5 of month 3 gives "05/03/" followed by the
    ''' four-digit year; the shared data_sir field is reset at the start of each call.
    ''' </summary>
    Function ConvData(ByVal tDate) As Object
        Dim iLuna As Integer
        Dim iLoc As Integer
        data_sir = ""
        iLoc = Day(tDate)
        If iLoc < 10 Then
            data_sir &= "0" & iLoc
        Else
            data_sir &= iLoc
        End If
        data_sir &= "/"
        iLuna = Month(tDate)
        If iLuna < 10 Then
            data_sir &= "0" & iLuna
        Else
            data_sir &= iLuna
        End If
        data_sir &= "/" & Year(tDate)
        ConvData = data_sir
        If Len(data_sir) = 2 Then ConvData = ""
    End Function

    'returneaza ultima zi a lunii
    Function GetDaysInMonth(ByVal iMonth, ByVal iYear)
        ' DateSerial rolls month 13 over into January of the next year, so stepping back one day
        ' from the 1st of the following month gives the last day even for December, e.g. month 12
        ' yields 31.
        dTemp = DateAdd("d", -1, DateSerial(iYear, iMonth + 1, 1))
        GetDaysInMonth = Day(dTemp)
    End Function

    'Determina ziua saptamanii corespunzatoare primei zile a lunii
    Function GetWeekdayMonthStartsOn(ByVal dAnyDayInTheMonth)
        ' Steps back Day-1 days to reach the 1st of the month; with vbSunday the result is 1 for
        ' Sunday through 7 for Saturday.
        dTemp = DateAdd("d", -(Day(dAnyDayInTheMonth) - 1), dAnyDayInTheMonth)
        GetWeekdayMonthStartsOn = Weekday(dTemp, vbSunday)
    End Function

    'Returneaza data unei luni in urma
    Function SubtractOneMonth(ByVal dDate)
        SubtractOneMonth = DateAdd("m", -1, dDate)
    End Function

    'Returneaza data unei luni inainte
    Function AddOneMonth(ByVal dDate)
        AddOneMonth = DateAdd("m", 1, dDate)
    End Function

    Public Function GetData()
        ' A missing or unparseable date parameter falls back to today.
        If IsDate(myPage.GetParamValue("date")) Then
            data = ConvData(myPage.GetParamValue("date"))
        Else
            data = ConvData(Today())
        End If

        Return data
    End Function

    Sub InitData(ByVal idate)
        If IsDate(idate) Then
            data = ConvData(idate)
        Else
            data = ConvData(Today())
        End If
    End Sub


    Public Sub Desenare(ByVal param As String)

        ' Reached when neither GetData nor InitData has stored a date, so the current moment is
        ' shown.
        If data Is Nothing OrElse data = Date.MinValue Then
            data = Date.Now()
        End If

        With myPage.Response
            .Write("<table BORDER=1 CELLSPACING=0 CELLPADDING=0 class=casuta bordercolorlight=black bordercolordark=white width=200>")
            .Write("<tr>")
            .Write("<td ALIGN=center COLSPAN=7>")
            .Write("<table WIDTH=100% BORDER=0 CELLSPACING=0 CELLPADDING=0>")
            .Write("<tr>")
            ' Previous and next links keep the same day in the neighbouring month, written
            ' unpadded as d/m/yyyy, with param appended verbatim after the date.
            .Write("<th align=left>&nbsp;<a HREF='" & myPage.pagina_curenta & "?date=" & Day(SubtractOneMonth(data)) & "/" & Month(SubtractOneMonth(data)) & "/" & Year(SubtractOneMonth(data)) & param & "'>&lt;&lt;&lt;</a></th>")
            .Write("<th class=calTitlu>" & GetNumeLuna(Month(data)) & "  " & Year(data) & "</th>")
            .Write("<th align=right><a HREF='" & myPage.pagina_curenta & "?date=" & Day(AddOneMonth(data)) & "/" & Month(AddOneMonth(data)) & "/" & Year(AddOneMonth(data)) & param & "'>&gt;&gt;&gt;</a>&nbsp;</th>")
            .Write("</tr>")
            .Write("</table>")
            .Write("</td>")
            .Write("</tr>")
            .Write("<tr class=TitluFormular>")
            ' Column headers are Romanian weekday initials starting with Monday, matching the
            ' column arithmetic below.
            .Write("<th width=20>L</th><th width=20>M</th><th width=20>M</th><th width=20>J</th><th width=20>V</th><th width=20>S</th><th width=20>D</th>")
            .Write("</tr>")


            Dim llp, loc, n, ld
            ld = GetDaysInMonth(Month(data), Year(data))
            ' Weekday counts Sunday as 1, so subtracting 1 gives Monday 1 through Saturday 6 and
            ' Sunday 0, which is moved to 7; a month starting on Wednesday gives loc 3 and two
            ' blank cells before day 1.
            loc = GetWeekdayMonthStartsOn(data) - 1
            n = 1
            If loc = 0 Then loc = 7
            If loc <> 1 Then
                .Write("<tr>")
                Do While n < loc
                    .Write("<TD height=15>&nbsp;</TD>")
                    n = n + 1 'Need a plain blank space
                Loop
            End If

            llp = 1
            ' n is the current column, 1 to 7, and continues from loc so that day 1 lands under
            ' its weekday.
            n = loc
            Do While llp <= ld
                If n = 1 Then
                    .Write("" & vbTab & "<TR>")
                End If

                ' The selected date's day is drawn as a header cell without a link; every other
                ' day links to this page with that day of the shown month.
                If llp = Day(data) Then
                    .Write("<th class=calDataCurenta height=15>" & llp & "</th>")
                Else
                    Dim clasaStil
                    If n > 5 Then
                        clasaStil = "calData"
                    Else
                        clasaStil = "calData"
                    End If
                    .Write("<td class=" & clasaStil & " height=15><A HREF='" & myPage.pagina_curenta & "?date=" & llp & "/" & Month(data) & "/" & Year(data) & param & _
                        "' class=calLinkData>" & llp & "</A></" & "td>")
                End If

                ' After the seventh column the row is closed and n set to 0, so the increment
                ' below restarts the next row at column 1.
                If n = 7 Then
                    .Write("" & "</TR>")
                    n = 0
                End If
                llp = llp + 1
                n = n + 1
            Loop
            ' A row left open after the last day is padded with blank cells up to column 7 before
            ' closing; n equal to 1 means the month ended on a Sunday and its row is already
            ' closed.
            If n <> 1 Then
                Do While n <= 7
                    .Write("<TD height=15>&nbsp;</TD>")
                    n = n + 1 'Need a plain blank space
                Loop
                .Write("" & "</TR>")
            End If


            .Write("</table>")

        End With

    End Sub

    Public Function OutData() As Object
        ' Formatting is left to the page's Date2String, applied to the stored value.
        Return myPage.Date2String(data)
    End Function

End Class
