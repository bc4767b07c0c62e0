' Renders an HTML select element from SQL query rows of id, display text, active flag and an
' optional extra attribute value, and writes the markup straight to the page response. A caller
' sets the public style and behaviour fields, then calls FillCombo, FillComboTwoQueries or
' FillComboNotify. Each of these opens the query, calls CmbBegin (which also stores the selection
' in Selected), adds a default option, renders each row through AddColActiv and closes with
' CmbEnd. Active rows come first, and a fixed separator option goes before the first inactive row.
' When CheckActiv is on, a script block with id and flag arrays and an OnCheckActive handler is
' written before the select, so the browser can reject inactive records that are newly picked.
Option Strict Off
Option Explicit On
Public Class CComboActiv
    ''' <summary>
    ''' When true, only the option whose id matches Selected is rendered, and the default and
    ''' separator options are both omitted, so the list shows just the current choice.
    ''' </summary>
    Public Disabled
    Public NotifySelect
    ''' <summary>
    ''' CmbBegin overwrites this with the sel argument, turning null into 0. It is then compared as
    ''' a string with each row id.
    ''' </summary>
    Public Selected
    Public CurVal
    ''' <summary>
    ''' Zero or less leaves texts untouched; AddColActiv shows how longer texts are cut.
    ''' </summary>
    Public TruncateTo

    Public stil_control
    Public stil_select
    Public stil_option
    Public stil_option_inactiv
    Public stil_option_selected
    Public AddDefaultOption
    Public DefaultActiveOptionText As String

    Public CustomOptionAttributeName As String 'if set print it with value
    Public DisableCombo As Boolean = False 'daca se schimba in TRUE se dezactiveaza op selectata
    ''' <summary>
    ''' CheckActiv also decides whether the select gets an id attribute and whether the check script
    ''' is emitted. Onchange text is inserted into the handler only when CheckActiv is true.
    ''' </summary>
    Public CheckActiv, ControlName, Onchange
    Private myPage As PageBase

    ''' <summary>
    ''' The page is kept for database access, the Inloc call on option text and Response output.
    ''' </summary>
    Sub New(ByRef _page As PageBase)
        myPage = _page
        NotifySelect = False
        TruncateTo = 0
        Selected = 0
        Disabled = False
        AddDefaultOption = True
        DefaultActiveOptionText = "-- Alegeţi din listă --"
        CheckActiv = True

        stil_control = ""
        stil_select = ""
        stil_option = ""
        stil_option_inactiv = "optiuneInactiva"
        stil_option_selected = "optiuneSelectata"
        Onchange = ""
    End Sub

    ''' <summary>
    ''' With CheckActiv on, onchange always calls OnCheckActive plus the name, then the Onchange
    ''' text, then OnSel plus the name when notify is set. Without it, onchange appears only when
    ''' notify is set. This must run before any AddColActiv call, because it sets Selected.
    ''' </summary>
    Private Function CmbBegin(ByVal nume, ByVal notify, ByVal sel)
        Dim s As String
        If CheckActiv = True Then
            s = "<select style='" & stil_control & "' id='" & nume & "' name='" & nume & "'" & " onchange=""javascript:OnCheckActive" & nume & "();" & Onchange
            If notify Then
                s = s + " OnSel" & nume & "();"
            End If
        Else
            s = "<select style='" & stil_control & "' name='" & nume & "'"
            If notify Then
                s = s + " onchange=""javascript:OnSel" & nume & "();"""
            End If
        End If
        ' Closes the onchange attribute opened in the CheckActiv branch; the other branch closes
        ' its own quote.
        If CheckActiv = True Then s = s + """"

        ' Disables the whole select element, not a single option.
        If Me.DisableCombo = True Then
            s = s & " disabled "
        End If

        If Len(stil_select) > 0 Then
            s = s + " class='" & stil_select & "' "
        End If
        s = s + ">"
        CurVal = 0
        Selected = sel
        If Utilities.IsNullValue(Selected) Then
            Selected = 0
        End If
        CmbBegin = s
    End Function

    Private Function CmbEnd()
        CmbEnd = "</select>"
    End Function

    ''' <summary>
    ''' Produces the value 0 option, which the check script also uses as its reset target.
    ''' </summary>
    Private Function AddDefault()
        If Disabled Then
            AddDefault = String.Empty
        ElseIf AddDefaultOption = False Then
            AddDefault = String.Empty
        Else
            Dim s
            s = "<option value=0"
            If Len(stil_option) > 0 Then
                s = s + " class='" & stil_option & "' "
            End If
            If (CustomOptionAttributeName <> String.Empty) Then
                s = s + String.Format(" {0}='' ", CustomOptionAttributeName)
            End If
            AddDefault = s & ">" & DefaultActiveOptionText & vbLf
        End If
    End Function

    ''' <summary>
    ''' The separator uses value 0 and the inactive style, so choosing it behaves like choosing the
    ''' default.
    ''' </summary>
    Private Function AddDefaultInactiv()
        If Disabled Then
            AddDefaultInactiv = String.Empty
        ElseIf AddDefaultOption = False Then
            AddDefaultInactiv = String.Empty
        Else
            Dim s
            s = "<option value=0"
            If Len(stil_option_inactiv) > 0 Then
                s = s + " class='" & stil_option_inactiv & "' "
            End If
            If (CustomOptionAttributeName <> String.Empty) Then
                s = s + String.Format(" {0}='' ", CustomOptionAttributeName)
            End If
            AddDefaultInactiv = s & ">----Înregistrări vechi----" & vbLf
        End If
    End Function

    Private Function AddColActiv(ByVal text As String, ByVal id As Object, ByVal activ As Boolean, ByVal customOptionAttributeValue As Object)
        ' While Disabled is true, every row except the selected one produces no markup.
        If Disabled And (Utilities.GetString(Selected) <> CStr(id)) Then Exit Function
        Dim s
        s = ""

        s = s + "<option "

        ' Selection takes priority over active or inactive styling, so a selected inactive record
        ' still gets stil_option_selected.
        If Utilities.GetString(Selected) = CStr(id) Then
            ' option was selected
            s = s & "selected class='" & stil_option_selected & "' "
        ElseIf activ Then
            ' normal option
            If Len(stil_option) > 0 Then
                s = s + " class='" & stil_option & "' "
            End If
        ElseIf Len(stil_option_inactiv) > 0 Then
            ' inactive option
            s = s + " class='" & stil_option_inactiv & "' "
        End If

        ' The cut text always has exactly TruncateTo characters. For example, TruncateTo 30 on a
        ' 50-character text keeps 10 leading chars, "..." and 17 trailing chars; TruncateTo 80
        ' keeps 40, "..." and 37. Length is measured before Trim.
        If TruncateTo > 0 Then
            Dim l
            l = Len(text)
            If l > TruncateTo Then
                If TruncateTo < 60 Then
                    text = Left(text, TruncateTo - 20) + "..." + Right(text, 17)
                Else
                    text = Left(text, TruncateTo - 40) + "..." + Right(text, 37)
                End If
            End If
        End If

        ' The custom attribute value is HTML-encoded here, while id and text go through
        ' myPage.Inloc.
        If CustomOptionAttributeName <> String.Empty Then
            s = s + String.Format(" {0}='{1}' ", CustomOptionAttributeName, System.Web.HttpUtility.HtmlEncode(Convert.ToString(customOptionAttributeValue)))
        End If
        AddColActiv = s & "value=""" & myPage.Inloc(id) & """>" & myPage.Inloc(Trim(text)) & vbLf
    End Function

    Private Function JsText(ByVal v As Object) As String
        ' Concatenating with an empty string turns Nothing into an empty string before encoding
        ' for a JavaScript string literal.
        Return System.Web.HttpUtility.JavaScriptStringEncode("" & v)
    End Function

    ''' <summary>
    ''' Builds per-index assignments for the id_ and activ_ arrays of the named control.
    ''' </summary>
    Private Function AddActivProperty(ByVal id, ByVal activ, ByVal index, ByVal nume)
        AddActivProperty = "id_" & nume & "[" & index & "] = " & """" & JsText(id) & """" & ";" & vbLf & "activ_" & nume & "[" & index & "] = " & """" & JsText(activ) & """" & ";" & vbLf
    End Function

    ''' <summary>
    ''' The generated function finds the array entry matching the select's current value. If its
    ''' flag is "0" and the value differs from the initially selected value, it shows an alert and
    ''' resets the select to "0". It uses document.all lookup by name.
    ''' </summary>
    Private Function AddActivCheckFunction(ByVal nume, ByVal selected)
        AddActivCheckFunction = vbLf & "function OnCheckActive" & nume & "()" & vbLf & "{" & vbLf & _
                                    vbTab & "for( i = 0; i < id_" & nume & ".length; i++) " & vbLf & _
                                    vbTab & "{" & vbLf & _
                                        vbTab & vbTab & "if(id_" & nume & "[i] == document.all[""" & nume & """].value)" & vbLf & _
                                    vbTab & vbTab & "{" & vbLf & _
                                        vbTab & vbTab & vbTab & "if(activ_" & nume & "[i] == ""0"" && document.all[""" & nume & """].value != """ & JsText(selected) & """) " & vbLf & _
                                    vbTab & vbTab & vbTab & "{" & vbLf & _
                                        vbTab & vbTab & vbTab & vbTab & "alert(""" & "Această" & " înregistrare este veche şi nu mai poate fi folosită."");" & vbLf & _
                                        vbTab & vbTab & vbTab & vbTab & "document.all[""" & nume & """].value = ""0"";" & vbLf & _
                                        vbTab & vbTab & vbTab & "}" & vbLf & _
                                        vbTab & vbTab & vbTab & "break;" & vbLf & _
                                    vbTab & vbTab & "}" & vbLf & _
                                    vbTab & "}" & vbLf & _
                                "}" & vbLf
    End Function

    'Citeste optiunile de tip(id,nume,activ) si le afiseaza in ordinea aparitiei
    Public Sub FillCombo(ByVal Nume As Object, ByVal Query As String, ByVal sel As Object)
        ' Expects columns 0 id, 1 text, 2 active flag and, when CustomOptionAttributeName is set,
        ' 3 attribute value. Rows render in query order, so any active row after an inactive one
        ' lands below the separator.
        Dim db As New CSQL_sql(myPage)
        Dim s, sout
        Dim ids
        Dim activ
        Dim i
        Dim juridic

        s = ""
        sout = ""
        activ = ""
        ids = ""
        i = 1
        juridic = False
        ' If the query fails to open, nothing at all is written to the response.
        If db.Open(Query) Then
            s = s & CmbBegin(Nume, NotifySelect, sel)
            s = s & AddDefault()
            ' Index 0 of both arrays stands for the default option, with flag "1", so picking it
            ' never triggers the alert.
            ids = ids & """0"""
            activ = activ & """1"""

            While Not db.EOF
                ids = ids & ",""" & JsText(db.Da(0)) & """"
                activ = activ & ",""" & JsText(db.Da(2)) & """"
                ' The juridic flag ensures the separator is inserted only once, before the first
                ' inactive row.
                If (db.Da(2) = False) And (juridic = False) Then
                    s = s + AddDefaultInactiv()
                    juridic = True
                End If
                If (CustomOptionAttributeName <> String.Empty) Then
                    s = s + AddColActiv(db.Da(1), db.Da(0), db.Da(2), db.Da(3))
                Else
                    s = s + AddColActiv(db.Da(1), db.Da(0), db.Da(2), String.Empty)
                End If

                db.MoveNext()
                i = i + 1
            End While

            If CheckActiv = True Then
                sout = vbLf & "<script>" & vbLf & "var id_" & Nume & " = new Array(" & ids & "); " & vbLf & _
                                "var activ_" & Nume & " = new Array(" & activ & ");" & vbLf & _
                                AddActivCheckFunction(Nume, sel) & "</script>" & vbLf

            End If
            ' The script goes out before the select; when CheckActiv is false, sout is empty and
            ' only a line break is written.
            myPage.Response.Write(sout & vbLf)

            s = s + CmbEnd()
            myPage.Response.Write(s & vbLf)
        End If
        db = Nothing
    End Sub

    ''' <summary>
    ''' Merges two result sets so that active rows of both queries come first, followed by the
    ''' separator and then the inactive rows of both. Query1 actives, Query2 actives, separator,
    ''' buffered Query1 rows, Query2 inactives.
    ''' </summary>
    Public Sub FillComboTwoQueries(ByVal Nume As Object, ByVal Query1 As String, ByVal Query2 As String, ByVal sel As Object)
        Dim db As New CSQL_sql(myPage)
        Dim db1 As New CSQL_sql(myPage)

        Dim s, sout
        Dim ids
        Dim activ
        Dim i
        Dim juridic

        s = ""
        sout = ""
        activ = ""
        ids = ""
        i = 1
        juridic = False

        If db.Open(Query1) Then
            s = s & CmbBegin(Nume, NotifySelect, sel)
            s = s & AddDefault()
            ids = ids & """0"""
            activ = activ & """1"""
            Dim s1 As String = ""

            While Not db.EOF
                ids = ids & ",""" & JsText(db.Da(0)) & """"
                activ = activ & ",""" & JsText(db.Da(2)) & """"

                ' Once the first inactive Query1 row is seen, every remaining Query1 row, active
                ' or not, is buffered in s1 instead of s.
                If (db.Da(2) = False) And (juridic = False) Then
                    juridic = True
                End If
                If juridic Then
                    If (CustomOptionAttributeName <> String.Empty) Then
                        s1 = s1 + AddColActiv(db.Da(1), db.Da(0), db.Da(2), db.Da(3))
                    Else
                        s1 = s1 + AddColActiv(db.Da(1), db.Da(0), db.Da(2), String.Empty)
                    End If
                ElseIf (CustomOptionAttributeName <> String.Empty) Then
                    s = s + AddColActiv(db.Da(1), db.Da(0), db.Da(2), db.Da(3))
                Else
                    s = s + AddColActiv(db.Da(1), db.Da(0), db.Da(2), String.Empty)
                End If
                db.MoveNext()
                i = i + 1
            End While
            ' Reset so the first inactive Query2 row triggers the separator.
            juridic = False
            db1.Open(Query2)
            While Not db1.EOF
                ids = ids + (",""" & JsText(db1.Da(0)) & """")
                activ = activ + (",""" & JsText(db1.Da(2)) & """")

                ' At the first inactive Query2 row, the separator and the buffered Query1 rows are
                ' placed before that row.
                If (db1.Da(2) = False) And (juridic = False) Then
                    s = s & AddDefaultInactiv()
                    juridic = True
                    s = s + s1
                End If

                If (CustomOptionAttributeName <> String.Empty) Then
                    s = s + AddColActiv(db1.Da(1), db1.Da(0), db1.Da(2), db1.Da(3))
                Else
                    s = s + AddColActiv(db1.Da(1), db1.Da(0), db1.Da(2), String.Empty)
                End If

                db1.MoveNext()
                i = i + 1
            End While
            ' Covers Query2 having no inactive rows: the buffered Query1 rows still get their
            ' separator, at the end.
            If (juridic = False) And (s1 <> "") Then
                s = s & AddDefaultInactiv() & s1
            End If

            If CheckActiv = True Then
                sout = vbLf & "<script>" & vbLf & "var id_" & Nume & " = new Array(" & ids & "); " & vbLf & _
                "var activ_" & Nume & " = new Array(" & activ & ");" & vbLf & _
                AddActivCheckFunction(Nume, sel) & "</script>" & vbLf
            End If
            myPage.Response.Write(sout & vbLf)

            s = s & CmbEnd()
            myPage.Response.Write(s & vbLf)
        End If
        db = Nothing
        db1 = Nothing

    End Sub

    ''' <summary>
    ''' Turns NotifySelect on for a single FillCombo call and then off again, so the select also
    ''' calls OnSel plus the name, which this class does not define.
    ''' </summary>
    Public Sub FillComboNotify(ByVal Nume, ByVal Query, ByVal sel)
        ControlName = Nume
        NotifySelect = True
        FillCombo(Nume, Query, sel)
        NotifySelect = False
    End Sub
End Class
