' Writes an HTML select element straight to the page response. It can be built step by step with
' CmbBegin, AddDefault, one AddCol per option, then CmbEnd. It can also be built in one call
' through the FillCombo family, which runs a query and turns each row's first two columns into an
' option's value and caption. The public fields are render settings shared by these calls:
' Selected, set in CmbBegin, decides which option is marked selected, Disabled cuts output down to
' that option, and the stil_ fields supply CSS class names. The Notify and Ex variants only toggle
' NotifySelect or build a query over a view ordered by Nume, then delegate to FillCombo.
Imports Microsoft.VisualBasic
Imports System.Web
Public Class CCombo

    Public Disabled As Object
    Public NotifySelect As Object
    Public Selected
    Public CurVal
    Public TruncateTo
    Public stil_select
    Public stil_option
    Public stil_option_selected
    Public stil_control
    Public AddDefaultOption
    Public myPage As PageBase

    Public defaultItemCaption As String = "-- Alegeţi din listă --"

    Public Sub New(ByRef _page As PageBase)
        Me.myPage = _page
        NotifySelect = False
        TruncateTo = 0
        Selected = 0
        Disabled = False
        AddDefaultOption = True
        stil_select = ""
        stil_option = ""
        stil_control = ""
        stil_option_selected = "optiuneSelectata"
    End Sub

    Public Sub CmbBegin(ByVal nume As String, ByVal notify As Boolean, ByVal sel As Object, Optional ByVal Additional_Atributes As String = "")

        myPage.Response.Write("<select style='" & stil_control & "' id='" & nume & "' name='" & nume & "' " & Additional_Atributes)

        If notify = True Then
            ' With notify on, the page must define a script function whose name is OnSel followed
            ' by the control name, e.g. OnSelJudet for a control named Judet.
            myPage.Response.Write(" onchange=""javascript:OnSel" & nume & "();""")
        End If

        If Len(stil_select) > 0 Then myPage.Response.Write(" class='" & stil_select & "' ")

        myPage.Response.Write(">")

        CurVal = 0
        Selected = sel
        ' A null or non-numeric preselection falls back to 0, the same value AddDefault writes for
        ' its placeholder option.
        If Utilities.IsNullValue(Selected) = True Or IsNumeric(Selected) = False Then
            Selected = 0
        End If
    End Sub

    Public Sub AddDefault()
        ' In disabled mode the placeholder is skipped, so together with AddCol only the currently
        ' selected option is rendered.
        If Disabled Then Exit Sub
        If AddDefaultOption = False Then
        Else
            myPage.Response.Write("<option value=0")

            If Len(stil_option) > 0 Then myPage.Response.Write(" class='" & stil_option & "' ")
            myPage.Response.Write(">" & defaultItemCaption & vbLf)
        End If

    End Sub

    Public Sub AddCol(ByVal text As String, ByVal id As String)
        ' Matching is by string, since Selected goes through CStr, so a numeric 5 matches id "5";
        ' while Disabled, every non-matching option is dropped.
        If Disabled And (CStr(Selected) <> id) Then Exit Sub

        myPage.Response.Write("<option ")

        If CStr(Selected) = id Then
            myPage.Response.Write("selected class='" & stil_option_selected & "' ")
        ElseIf Len(stil_option) > 0 Then
            myPage.Response.Write(" class='" & stil_option & "' ")
        End If

        If TruncateTo > 0 Then

            Dim tot As Integer = Len(text)

            If tot > TruncateTo Then 'E cazul sa tai din cuvant
                ' The result is exactly TruncateTo characters long, e.g. TruncateTo 50 on an
                ' 80-character text keeps the first 30, then "...", then the last 17; TruncateTo
                ' 100 keeps the first 60, "..." and the last 37.
                If TruncateTo < 60 Then
                    text = Left(text, TruncateTo - 20) & "..." & Right(text, 17)
                Else
                    text = Left(text, TruncateTo - 40) & "..." & Right(text, 37)
                End If
            End If

        End If

        myPage.Response.Write("value=""" & myPage.Inloc(id) & """>" & myPage.Inloc(Trim(text)) & vbLf)
    End Sub

    Public Sub CmbEnd()
        myPage.Response.Write("</select>")
    End Sub

    Public Sub FillCombo(ByVal Nume As Object, ByVal Query As Object, ByVal sel As Object, Optional ByVal Additional_Atributes As String = "")

        Dim Val_I
        Dim Val_A
        Dim rs As New CSQL_sql(myPage)

        If rs.Open(Query) = True Then

            CmbBegin(Nume, NotifySelect, sel, Additional_Atributes)
            AddDefault()

            Do While rs.EOF() = False

                ' Column 0 becomes the option value and column 1 its caption, so queries passed in
                ' must return them in that order.
                Val_I = rs.Da(0)
                Val_A = rs.Da(1)

                AddCol(Val_A, Val_I)

                rs.MoveNext()
            Loop

            CmbEnd()

        End If

        rs = Nothing

    End Sub

    Public Sub FillCombo2(ByVal Nume As Object, ByVal Query As Object, ByVal Additional_Atributes As String, ByVal sel As Object)

        Dim Val_I
        Dim Val_A
        Dim rs As New CSQL_sql(myPage)

        If rs.Open(Query) = True Then

            CmbBegin(Nume, NotifySelect, sel, Additional_Atributes)
            AddDefault()

            Do While rs.EOF() = False

                Val_I = rs.Da(0)
                Val_A = rs.Da(1)

                AddCol(Val_A, Val_I)

                rs.MoveNext()
            Loop

            CmbEnd()

        End If

        rs = Nothing

    End Sub

    Public Sub FillComboNotify(ByVal Nume, ByVal Query, ByVal sel)

        ' The flag is reset afterwards so later fills on the same instance don't inherit the
        ' onchange handler.
        NotifySelect = True
        FillCombo(Nume, Query, sel)
        NotifySelect = False

    End Sub

    Public Sub FillComboEx(ByVal Nume, ByVal View, ByVal sel)

        ' View is inserted into the SQL text as given and must expose Id and Nume columns.
        FillCombo(Nume, "SELECT Id, Nume FROM " & View & " WITH(NOLOCK) ORDER BY Nume", sel)

    End Sub

    Public Sub FillComboNotifyEx(ByVal Nume, ByVal View, ByVal sel)

        NotifySelect = True
        FillCombo(Nume, "SELECT Id, Nume FROM " & View & " WITH(NOLOCK) ORDER BY Nume", sel)
        NotifySelect = False

    End Sub

    Public Sub FillComboLabelEx(ByVal Nume, ByVal Caption, ByVal View, ByVal Selected)

        ' Emits two table cells around the combo, so the call belongs inside a table row.
        myPage.Response.Write("<td class=label>" & Caption & "</td><td>")
        FillCombo(Nume, "SELECT Id, Nume FROM " & View & " WITH(NOLOCK) ORDER BY Nume", Selected)
        myPage.Response.Write("</td>")

    End Sub
End Class
