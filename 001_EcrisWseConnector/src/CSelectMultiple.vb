' Writes an HTML multi-select list straight into the page response. SelectBegin opens the tag and
' stores the comma-separated selected ids. AddOption then writes each option, marking it selected
' when its id is in that list, and SelectEnd closes the tag. FillSelect runs these steps in that
' order over the rows of a query.
Imports Microsoft.VisualBasic
Imports System
Imports System.web


Public Class CSelectMultiple
	Public NotifySelect = False
	Private Selectia = ""

	Public stil_control = ""

	Public TruncateTo = 0


	Public nr_linii = 4

	Private myPage As PageBase

	Public Sub New(ByRef _page As PageBase)
		myPage = _page
	End Sub

	Public Sub SelectBegin(ByVal nume, ByVal notify, ByVal sel)
		myPage.Response.Write("<select style='" & HttpUtility.HtmlAttributeEncode(CStr(stil_control)) & "'  multiple name='" & HttpUtility.HtmlAttributeEncode(CStr(nume)) & "' size=" & nr_linii)
		If notify Then
			myPage.Response.Write(" onchange=""javascript:OnSel" & HttpUtility.HtmlAttributeEncode(CStr(nume)) & "();""")
		End If
		myPage.Response.Write(">")
		Selectia = sel
	End Sub

	Public Sub AddOption(ByVal text, ByVal id)
		Dim i As Integer
		Dim cate

		Dim temp_Selectia
		temp_Selectia = Split(Selectia, ",")

		myPage.Response.Write("<option ")

		' Each comma-separated piece is trimmed and compared as text, so a sel of "3, 7" selects
		' ids 3 and 7.
		For i = 0 To UBound(temp_Selectia)
			If Trim(temp_Selectia(i)) = CStr(id) Then
				myPage.Response.Write("selected ")
			End If
		Next

		If TruncateTo > 0 Then

			cate = Len(text)

			If cate > TruncateTo Then

				' With TruncateTo at 50 and a 60-character text, 30 leading characters, "..." and
				' 17 trailing characters give exactly 50.
				text = Left(text, TruncateTo - 20) + "..." + Right(text, 17)

			End If

		End If
		myPage.Response.Write("value=""" & HttpUtility.HtmlAttributeEncode(CStr(id)) & """>" & HttpUtility.HtmlEncode(Trim(text)) & vbLf)
	End Sub

	Public Sub SelectEnd()
		myPage.Response.Write("</select>")
	End Sub

	Public Sub FillSelect(ByVal Nume, ByVal Query, ByVal sel)
        Dim rs As New CSQL_sql(myPage)
		' Nothing at all is written when the query fails to open.
		If rs.Open(Query) Then
			SelectBegin(Nume, NotifySelect, sel)
			While Not rs.EOF
				AddOption(myPage.Inloc(rs.Da(1)), rs.Da(0))
				rs.MoveNext()
			End While
			SelectEnd()
		End If
		rs = Nothing
	End Sub

End Class
