' Renders a paged, sortable HTML grid straight into the owning page's Response. The grid sits
' inside an outer table, with an optional navigation bar above and below it. A caller creates it
' for a page and registers columns with AddCol. It then sets the zero-based start row and page
' size with SetData, the sorted column with SetSortInfo and the total in Count, and finally calls
' WriteTable. WriteTable opens the SQL query through CSQL and passes a copy of the column
' definitions to a named header method. It also calls a named row method once per visible record,
' both through Utilities.RunMethod.
Imports System.Web
Imports System.Configuration.ConfigurationManager
Imports System.Data.SqlClient
Imports ECRIS.Court.BusinessLogic
Imports System.Text
Imports ECRIS.Court.BusinessLogic.Dictionare

Public Class CTable
    ''' <summary>
    ''' Total number of matching records; only the constructor assigns it here, so the caller must
    ''' set it before WriteTable for the record count text to be right.
    ''' </summary>
    Public Count
    ''' <summary>
    ''' Page size: the most rows WriteTable emits, and the span used by the record count text.
    ''' </summary>
    Public ShowCount
    Public ColCount
    ''' <summary>
    ''' Zero-based offset of the first displayed record; the count text adds 1, and WriteTable
    ''' passes Current plus the row number to the row method.
    ''' </summary>
    Public Current
    Public Page
    Public PageExtra
    ''' <summary>
    ''' 1-based number of the sorted column, compared with ColCount in WriteHeaderCol; 0 matches no
    ''' column.
    ''' </summary>
    Public SortCol
    ''' <summary>
    ''' 1 for ascending, 2 for descending; WriteHeaderCol turns it into header state 2 or 3.
    ''' </summary>
    Public SortAsc
    ''' <summary>
    ''' The four header lists are filled in step by AddCol, so baga_header can walk all of them with
    ''' one index range.
    ''' </summary>
    Public HeaderName As CFlatList
    Public HeaderSort As CFlatList
    Public HeaderSortAsc As CFlatList
    Public HeaderSortDesc As CFlatList
    Public PageName
    Public ShowNavigate As Boolean
    Public myPage As PageBase
    Private _displayExportButtons As Boolean
    ''' <summary>
    ''' Inserted verbatim into every th tag written by WriteHeaderCol.
    ''' </summary>
    Public HeaderExtraFormating As String = ""

    ''' <summary>
    ''' Keeps the page whose Response, Session and URL resolution every write uses.
    ''' </summary>
    Public Sub New(ByRef _page As PageBase)
        myPage = _page
        Current = 0
        Count = 0
        ColCount = 0
        HeaderName = New CFlatList
        HeaderSort = New CFlatList
        HeaderSortAsc = New CFlatList
        HeaderSortDesc = New CFlatList
        ShowNavigate = True
    End Sub

    ''' <summary>
    ''' Appends one column to all four header lists, keeping them aligned by index.
    ''' </summary>
    Sub AddCol(ByVal sort, ByVal nume, ByVal sort_asc, ByVal sort_desc)
        HeaderName.Add(nume)
        HeaderSort.Add(sort)
        HeaderSortAsc.Add(sort_asc)
        HeaderSortDesc.Add(sort_desc)
    End Sub

    Sub SetData(ByVal curr, ByVal show_cnt)
        Current = curr
        ShowCount = show_cnt
    End Sub

    Sub SetSortInfo(ByVal sort_col, ByVal sort_asc)
        SortCol = sort_col
        SortAsc = sort_asc
    End Sub

    Sub WriteBeginTable()
        myPage.Response.Write("<table align=""center"" cellpadding=""0"" cellspacing=""0"" width=""100%"" class=""GridNavigator"" border=""0"">")
    End Sub

    Sub WriteEndTable()
        myPage.Response.Write("</table>")
    End Sub

    ''' <summary>
    ''' Writes one cell of four links calling the page's do_cmd script with first, prev, next and
    ''' last, each with its own access key; no page state is checked, so all four always appear.
    ''' </summary>
    Sub WriteNavigatePaging()
        myPage.Response.Write("<td align=""right"" height=""20"">")
        myPage.Response.Write("<a href=""javascript:do_cmd('first');"" id=""prev2"" name=""prev2"" ")
        myPage.Response.Write(" accessKey=""m"" >&laquo; Prima pagină</a>")
        myPage.Response.Write(" | ")
        myPage.Response.Write("<a href=""javascript:do_cmd('prev');"" id=""prev1"" name=""prev1"" ")
        myPage.Response.Write("accesskey="","" >&lsaquo; Pagina anterioară</a>")
        myPage.Response.Write(" | ")
        myPage.Response.Write("<a href=""javascript:do_cmd('next');"" id=""next1"" name=""next1"" ")
        myPage.Response.Write("accesskey=""."" >Pagina următoare &rsaquo;</a>")
        myPage.Response.Write(" | ")
        myPage.Response.Write("<a href=""javascript:do_cmd('last');"" id=""next2"" name=""next2"" ")
        myPage.Response.Write("accesskey=""/"" >Ultima pagină &raquo;</a>")
        myPage.Response.Write("</td>")
    End Sub

    Sub WriteNavigateRecordCount()
        Dim aux
        ' The last shown record is the offset plus the page size, capped at Count: with Count 45,
        ' Current 40 and ShowCount 20, aux is 60, then 45, and the text reads 41 - 45.
        aux = CLng(Current + ShowCount)
        If CLng(aux) > CLng(Count) Then aux = Count

        ' With no records, the range text is replaced by a single message.
        If Count = 0 Then
            myPage.Response.Write("<td>")
            myPage.Response.Write("Nu există inregistrări care să respecte condiţiile specificate")
            myPage.Response.Write("</td>")
        Else
            myPage.Response.Write("<td>")
            myPage.Response.Write("Număr înregistrări: <strong>" & Count & "</strong>, ")
            myPage.Response.Write("afişate: <strong>" & (Current + 1) & " - " & aux & "</strong>")
            myPage.Response.Write("</td>")
        End If

    End Sub

    Sub WriteNavigateRight()
        myPage.Response.Write("<td width=""265px"" align='right' nowrap>")
        ' Stores the page's Query in session under dataSetExport before writing links to the
        ' table, CSV, XML, XLS and DOC export pages, each opened through
        ' window.parent.afisare_pagina.
        Me.myPage.Session.Item("dataSetExport") = Me.myPage.Query
        myPage.Response.Write("<a href=""javascript:window.parent.afisare_pagina('" & myPage.ResolveClientUrl("~/export/export_sql_html.aspx") & "');"">" & _
                              "<img align=""absmiddle"" src=""" & myPage.ResolveClientUrl("~/images/tabel.jpg") & """ border=""0"" alt=""Export in tabel"">" & _
                              "</a>")
        myPage.Response.Write("<a href=""javascript:window.parent.afisare_pagina('" & myPage.ResolveClientUrl("~/export/export_sql_csv.aspx") & "');"">" & _
                              "<img align=""absmiddle"" src=""" & myPage.ResolveClientUrl("~/images/csv.jpg") & """ border=""0"" alt=""Export in CSV"">" & _
                              "</a>")
        myPage.Response.Write("<a href=""javascript:window.parent.afisare_pagina('" & myPage.ResolveClientUrl("~/export/export_sql_xml.aspx") & "');"">" & _
                              "<img align=""absmiddle"" src=""" & myPage.ResolveClientUrl("~/images/xml.jpg") & """ border=""0"" alt=""Export in XML"">" & _
                              "</a>")
        myPage.Response.Write("<a href=""javascript:window.parent.afisare_pagina('" & myPage.ResolveClientUrl("~/export/export_sql_xls.aspx") & "');"">" & _
                              "<img align=""absmiddle"" src=""" & myPage.ResolveClientUrl("~/images/xls.jpg") & """ border=""0"" alt=""Export in XLS"">" & _
                              "</a>")
        myPage.Response.Write("<a href=""javascript:window.parent.afisare_pagina('" & myPage.ResolveClientUrl("~/export/export_sql_doc.aspx") & "');"">" & _
                              "<img align=""absmiddle"" src=""" & myPage.ResolveClientUrl("~/images/doc.jpg") & """ border=""0"" alt=""Export in DOC"">" & _
                              "</a>")
        myPage.Response.Write("&nbsp;")
        myPage.Response.Write("</td>")
    End Sub

    ''' <summary>
    ''' Opens a row, a cell and an inner table, which EndTbl must close; 0 gives the plain
    ''' navigation table, and any other value gives the Grid-classed data table.
    ''' </summary>
    Sub AddTbl(ByVal linii)
        If linii = 0 Then
            myPage.Response.Write("<tr><td><table align=""center"" cellpadding=""0"" cellspacing=""0"" rules=""none"" border=""0"" width=""100%"">")
        Else
            myPage.Response.Write("<tr><td><table class=""Grid"" align=""center"" cellpadding=""0"" cellspacing=""0"" border=""0"" width=""100%"">")
        End If
    End Sub

    Sub EndTbl()
        myPage.Response.Write("</table></td></tr>")
    End Sub

    Sub WriteNavigate()
        myPage.Response.Write("<tr class=""listaHeaderNavigare"">")
        WriteNavigateRecordCount()
        WriteNavigatePaging()
        Dim displayExportBtn As Boolean
        displayExportBtn = IIf(Me.myPage.Session("exportBtn") IsNot Nothing, True, False)
        ' The export cell appears when the session UNIQID starts with admin_ or the exportBtn flag
        ' is present. The flag is cleared after use, and WriteTable calls this twice, so a
        ' non-admin gets export links only in the top bar.
        If (Left(myPage.Session("UNIQID"), 6) = "admin_") Or (displayExportBtn = True) Then
            WriteNavigateRight()
            Me.myPage.Session("exportBtn") = Nothing
        Else
            ' Keeps the bar at three cells when exports are hidden.
            myPage.Response.Write("<td>&nbsp;</td>")
        End If
        myPage.Response.Write("</tr>")
    End Sub

    ''' <summary>
    ''' Writes one header cell; ColCount counts the calls since WriteHeaderBegin and so gives this
    ''' column's 1-based number.
    ''' </summary>
    Sub WriteHeaderCol(ByVal title, ByVal sort)
        Dim imgTitle, Sort_Link
        imgTitle = ""
        Sort_Link = ""

        ColCount = ColCount + 1
        ' For the sorted column, the caller's sort value is overridden. SortAsc 1 gives state 2
        ' (ascending arrow, link to sort_asc=2), and SortAsc 2 gives state 3 (descending arrow,
        ' link that resets to sort_col=0).
        If ColCount = SortCol Then
            sort = 1 + SortAsc
        End If

        ' State 1 shows the neutral arrow and sorts this column ascending. For example, the third
        ' column with SortCol 3 and SortAsc 1 renders the ascending arrow and links
        ' sort_col=3&sort_asc=2. Any other state yields a header with no image and no click
        ' handler.
        Select Case sort
            Case 1
                imgTitle = myPage.ResolveClientUrl("~/imagesNEW/arrow_even.gif")
                Sort_Link = "sort_col=" & ColCount & "&sort_asc=1"
            Case 2
                imgTitle = myPage.ResolveClientUrl("~/imagesNEW/arrow_ascending.gif")
                Sort_Link = "sort_col=" & ColCount & "&sort_asc=2"
            Case 3
                imgTitle = myPage.ResolveClientUrl("~/imagesNEW/arrow_descending.gif")
                Sort_Link = "sort_col=0&sort_asc=1"
        End Select

        If imgTitle <> "" Then
            myPage.Response.Write("<th " + Me.HeaderExtraFormating + " nowrap valign=""middle"" class=""GridHeaderButton"" onmouseover=""this.className='GridHeaderButtonOn';"" onmouseout=""this.className='GridHeaderButton';"" onclick=""javascript:do_cmd('sort&" & Sort_Link & "');"">")
            myPage.Response.Write("<img src=""" & imgTitle & """ align=""absmiddle"">")
            myPage.Response.Write(title)
            myPage.Response.Write("</th>")
        Else
            myPage.Response.Write("<th " + Me.HeaderExtraFormating + " nowrap valign=""middle"" class=""GridHeaderButton"">")
            myPage.Response.Write(title)
            myPage.Response.Write("</th>")
        End If

    End Sub

    Sub WriteHeaderBegin()
        myPage.Response.Write("<tr>")
        ' Resets the counter so the next WriteHeaderCol is column 1.
        ColCount = 0
    End Sub

    Sub WriteHeaderEnd()
        myPage.Response.Write("</tr>")
    End Sub

    Sub WriteTR(ByVal index)
        Dim Color, rowColor, rowColor1, rowColor2
        rowColor1 = "e9ecee"
        rowColor2 = "eef0f1"

        rowColor = "e3edcf"

        ' Alternates the background by row number: WriteTable starts at 1, so the first row gets
        ' e9ecee and the second eef0f1. Only the opening tag is written; WriteTREnd closes it.
        If (index Mod 2) = 1 Then Color = rowColor1 Else Color = rowColor2

        Dim sb As New StringBuilder()

        myPage.Response.Write("<tr bgcolor=#" & Color)
        myPage.Response.Write(" >")
    End Sub

    Sub WriteTREnd()
        myPage.Response.Write("</TR>")
    End Sub

    ''' <summary>
    ''' Copies the header lists into a fresh CTable for the same page, using HeaderName's StartIndex
    ''' to StopIndex for all four lists. It then calls the method named by func_head with the copy
    ''' and the page.
    ''' </summary>
    Public Sub baga_header(ByVal func_head As String)
        Dim obj
        Dim i As Integer

        obj = New CTable(myPage)

        For i = HeaderName.StartIndex To HeaderName.StopIndex

            obj.HeaderName.Add(HeaderName.Data(i))
            obj.HeaderSort.Add(HeaderSort.Data(i))
            obj.HeaderSortAsc.Add(HeaderSortAsc.Data(i))
            obj.HeaderSortDesc.Add(HeaderSortDesc.Data(i))

        Next

        Utilities.RunMethod(myPage, func_head, obj, myPage)
    End Sub

    ''' <summary>
    ''' func_load and func_head are method names resolved by Utilities.RunMethod, and sql_sel is the
    ''' query text.
    ''' </summary>
    Sub WriteTable(ByVal func_load, ByVal func_head, ByVal sql_sel, ByVal nr_cols)
        Dim obj As CSQL, ok As Boolean, linie

        obj = New CSQL(myPage)

        ok = False

        WriteBeginTable()

        If ShowNavigate Then
            AddTbl(0)
            WriteNavigate()
            EndTbl()
        End If

        AddTbl(1)
        baga_header(func_head)

        ' This one row-method name selects CSQL.OpenArhive; every other name uses Open.
        If (func_load.ToString = "lst_arhivare_dosar_cautare_WriteLine") Then
            If obj.OpenArhive(sql_sel) Then ok = True

        Else
            If obj.Open(sql_sel) Then ok = True
        End If

        ' If the query fails to open or returns no rows, only the header is rendered inside the
        ' grid.
        If ok Then
            linie = 1
            If obj.EOF() <> True Then
                ' Skips to the zero-based offset, then emits at most ShowCount rows. The row
                ' method gets the absolute 1-based number; for example, Current 20 and ShowCount
                ' 10 give 21 to 30.
                obj.MoveTo(Current)

                While Not (obj.EOF() Or (linie > CInt(ShowCount)))
                    WriteTR(linie)

                    Utilities.RunMethod(myPage, func_load, obj, Current + linie)

                    WriteTREnd()
                    obj.MoveNext()

                    linie = linie + 1
                End While
            End If
        End If

        EndTbl()

        ' The bottom bar repeats the top one.
        If ShowNavigate Then
            AddTbl(0)
            WriteNavigate()
            EndTbl()
        End If

        WriteEndTable()
    End Sub

End Class
