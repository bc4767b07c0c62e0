' Builds a paged, date-filtered register of values and offence objects and offers each displayed
' page as a downloadable Word document. The filter button and the page combo both turn the date
' range into a SQL condition, fetch one page of rows through ReportsUtilities.GetRegistryDataSet
' and bind them to Repeater1. Repeater1_ItemDataBound numbers the rows from LIST_COUNTER, and
' per-row helpers fill the report_* fields. After the event handlers run, Page_PreRenderComplete
' renders the bound repeater to HTML, wraps it with a header and writes it to a stamped file under
' Templates\Reports. The Back button hides the preview and empties the repeater.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports Microsoft.VisualBasic.Strings
Imports System.Text

Partial Class RapPar17_ValuesAndOffenceObjects
    Inherits CommonPage

    ''' <summary>
    ''' Set by SursaDosarul from the first dossier row and read back by DescriptionOfValues, so
    ''' SursaDosarul must run first for the same row.
    ''' </summary>
    Protected report_DescriptionOfValues As String = String.Empty
    Protected report_SursaDosarul As Object = String.Empty

    Private Const RapPar_STORED_PROCEDURE As String = "RapPar17_ValuesAndOffenceObjects"

    Protected Const sNULLs As String = "<NULL>"

    ''' <summary>
    ''' Running row number shown in the list. It is seeded to the first row index of the current
    ''' page before each DataBind.
    ''' </summary>
    Private LIST_COUNTER As Integer = 0

    Private ReportsFolder As String = String.Empty
    Private ReportsURL As String = String.Empty

    ''' <summary>
    ''' The page label and the page combo are worked out from this value after GetRegistryDataSet
    ''' returns.
    ''' </summary>
    Private total_count As Integer = 0
    Private current_page As Integer = 0
    ''' <summary>
    ''' Declared as Object, so arithmetic with it is late-bound; with 1000, page 3 covers rows
    ''' 2001-3000.
    ''' </summary>
    Private PAGE_SIZE As Object = 1000

#Region " Web Form Designer Generated Code "


    '''<summary>
    '''  Constructor, initializari
    '''</summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()

    End Sub

#End Region

    '''<summary>
    '''  Incarca pagina
    '''</summary>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Runs on every request, postbacks included, so divTitle2 is reset here before
        ' GetFilterString appends the filter text. Without this reset the text would pile up on
        ' each postback.
        divTitle.InnerText = Resources.GlobalResources.The_Register_of_Values_and_Offence_Objects
        divTitle2.InnerText = divTitle.InnerText

        'curatare sectiune eroare in caz de revenire de pe alta pagina
        WcMessagePlaceholder1.ClearMessage()

        ReportsFolder = ApplicationPhysicalPath & "\Templates\Reports"
        ReportsURL = ApplicationVirtualFolder & "/Templates/Reports"

        'dezactivez butonul cat timp deruleaza procedura stocata
        btnFiltreaza.Attributes.Add("OnClick", "javascript:" _
                                   & btnFiltreaza.ClientID & ".disabled=true; " _
                                   & WcMessagePlaceholder1.ClientID & "_divSystemMessages.innerText = ''; " _
                                   & Page.ClientScript.GetPostBackEventReference(btnFiltreaza, "") & ";")


    End Sub

    '''<summary>
    '''  Buttoane
    '''</summary>
    ''' <remarks></remarks>
    Protected Sub btnFiltreaza_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFiltreaza.Click

        'construieste un where dupa filtru
        Dim sFiltru As String = GetFilterString()

        'daca exista eroare de validari, nu merge mai departe
        If Not WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then
            ' GetFilterString reports validation errors only through the message placeholder and
            ' returns an empty string, so a non-empty message is the only signal to stop.
            Exit Sub
        End If

        'pornire de la prima pagina
        current_page = 1

        Dim total_records As Integer = 0
        ' punere in valoare executie pagina
        Dim newDataSet As DataSet = ReportsUtilities.GetRegistryDataSet(ConnectionString, RapPar_STORED_PROCEDURE, sFiltru, current_page, PAGE_SIZE, total_count, total_records)
        ' These settings apply only to the returned DataSet object; the rows themselves are bound
        ' unchanged.
        newDataSet.EnforceConstraints = True
        newDataSet.Namespace = "EcrisRegistry"

        ' anuntare pe ce pagina se afla
        lblNumberOfPages.Text = CStr((total_count - 1) \ PAGE_SIZE + 1)


        ' Page 1 starts numbering at 0, so the first row reads "1."; page 2 would start at 1000.
        LIST_COUNTER = (current_page - 1) * PAGE_SIZE

        ' punere in valoare zona de sus
        Repeater1.DataSource = newDataSet
        Repeater1.DataBind()

        ' Hiding divBasic and showing divPreview is what makes Page_PreRenderComplete generate the
        ' file on this request.
        divBasic.Visible = False
        divPreview.Visible = True

        'completare lista pagini
        FillComboboxWithPages(total_count \ PAGE_SIZE + 1, total_count Mod PAGE_SIZE)

        ' hidden control, number stamp pentru fisier temp al raportului generat
        hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()

    End Sub

    '''<summary>
    '''  Buttoane
    '''</summary>
    ''' <remarks></remarks>
    Protected Sub btnInapoi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInapoi.Click
        divBasic.Visible = True
        divPreview.Visible = False

        ' pentru ca nu are rost, dar este nevoie de venit cu ceva...
        Dim ds As DataSet = New DataSet
        ' Binding a DataSet whose single table has no rows clears the repeater's previous items.
        ds.Tables.Add(New DataTable)
        Repeater1.DataSource = ds

        LIST_COUNTER = 0
        Repeater1.DataBind()
    End Sub

    '''<summary>
    '''  Format
    '''</summary>
    ''' <remarks></remarks>
    Protected Function FormatHelper(ByVal mydata As Object, ByVal sNullValue As String) As String
        Return ReportsUtilities.FormatHelper(mydata, sNullValue)
    End Function


    '''<summary>
    '''  Completare lista pagini
    '''</summary>
    ''' <remarks></remarks>
    Private Sub FillComboboxWithPages(ByVal PageCount As Integer, ByVal LastPageItemsCount As Integer)
        ' Builds one entry per full page; the item value is the page number that
        ' comboPages_SelectedIndexChanged parses.
        comboPages.Items.Clear()

        ' create n-1 pages
        Dim li As ListItem
        Dim i As Integer
        For i = 1 To PageCount - 1
            ' For i = 2 the text is "1001-2000" and the value is "2".
            li = New ListItem((((i - 1) * PAGE_SIZE) + 1).ToString() + "-" + (i * PAGE_SIZE).ToString(), i.ToString())
            comboPages.Items.Add(li)
        Next

        If LastPageItemsCount > 0 Then
            ' With PageCount 3 and 500 leftover rows the text is "2001-2500" and the value is "3".
            Dim liLast As New ListItem(((PageCount - 1) * PAGE_SIZE + 1).ToString + "-" + (((PageCount - 1) * PAGE_SIZE + 1) + LastPageItemsCount - 1).ToString, PageCount.ToString)
            comboPages.Items.Add(liLast)
        End If

        ' With no rows the loop adds nothing, so this placeholder gives the label below a selected
        ' item to read.
        If total_count = 0 Then
            Dim liLast As New ListItem("0" & "-" & "0", "0")
            comboPages.Items.Add(liLast)
        End If

        ' After Clear and re-add, the first entry is the selected one, so this normally shows "1
        ' [1-1000]".
        lblCurrentPage.Text = CStr(comboPages.SelectedIndex + 1) + " " + "[" + comboPages.SelectedItem.Text + "]"
    End Sub


    ''' <summary>
    ''' Actu
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub comboPages_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboPages.SelectedIndexChanged
        ' construieste un where dupa filtru
        Dim sFiltru As String = GetFilterString()

        ' daca exista eroare de validari, nu merge mai departe
        If Not WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then
            Exit Sub
        End If

        ' pornire de la pagina ceruta de utilizator
        current_page = Integer.Parse(comboPages.SelectedValue)

        Dim total_records As Integer = 0
        ' punere in valoare executie pagina
        Dim newDataSet As DataSet = ReportsUtilities.GetRegistryDataSet(ConnectionString, RapPar_STORED_PROCEDURE, sFiltru, current_page, PAGE_SIZE, total_count, total_records)
        newDataSet.EnforceConstraints = True
        newDataSet.Namespace = "EcrisRegistry"

        ' Keeps the numbering continuous across pages; page 3 starts at 2000, so its first row
        ' reads "2001.".
        LIST_COUNTER = (current_page - 1) * PAGE_SIZE

        ' punere in valoare zona de sus
        Repeater1.DataSource = newDataSet
        Repeater1.DataBind()

        lblCurrentPage.Text = CStr(comboPages.SelectedIndex + 1) & " " & "[" & comboPages.SelectedItem.Text & "]"

    End Sub


    ''' <summary>
    ''' Anteprima
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRenderComplete
        ' Runs after the click and selection handlers, so the repeater already holds the page
        ' bound on this request.
        If divPreview.Visible Then
            Dim sFileName As String = String.Empty

            ' clear older temporary HTML files
            ReportsUtilities.ClearOldTempFiles(ReportsFolder)

            Dim strHTML As New StringBuilder
            Dim swHTML As New IO.StringWriter(strHTML)
            Dim hwHTML As New System.Web.UI.HtmlTextWriter(swHTML)

            ' Renders the repeater into a string instead of the response, so the same markup can
            ' be written to the report file.
            Repeater1.RenderControl(hwHTML)
            Dim sContent As String = hwHTML.InnerWriter.ToString

            'curatare HTML
            sContent = ReportsUtilities.CompressHtmlText(sContent)
            ' The institution name, department and the filtered title are put in front of the
            ' table as the document header.
            sContent = ReportsUtilities.GetHeader(UCase(Session("nume_institutie")), Session("nume_dep"), divTitle2.InnerText) & "<br />" & vbCrLf & sContent
            sContent = ReportsUtilities.FormatHtmlDocument(sContent, Session("nume_user"))

            'scriere document HTML current in fisier dintr-un folder "temp" sub template reports
            sFileName = ""
            If Not ReportsUtilities.IsReportStamp(hiddenReportStamp.Value) Then
                hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
            End If
            ' The file name holds the selected page range, for example
            ' "...RapPar17_ValuesAndOffenceObjects_(1001-2000).doc", so each page gets its own
            ' file.
            sFileName = "r" + hiddenReportStamp.Value + "RapPar17_ValuesAndOffenceObjects_(" & comboPages.SelectedItem.Text.Trim & ").doc"

            ReportsUtilities.PutStringToFile(sContent, ReportsFolder & "\" & sFileName)


            'procesare unica finala a fisierului temp generat prin macro VBA apelat de aici
            ReportsUtilities.FormatWordDocument(ReportsFolder & "\" & sFileName, _
                                                rbA3.Checked, rbLandscape.Checked, 8, 0.7)

            hypDownloadDocument.NavigateUrl = ReportsURL & "\" & sFileName
            hypDownloadDocument.Text = sFileName

        End If
    End Sub

    '''<summary>
    '''  preview report
    '''</summary>
    ''' <remarks></remarks>
    Protected Sub Repeater1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles Repeater1.ItemDataBound
        ' Header, footer and separator items are skipped, so only data rows advance the counter.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then

            LIST_COUNTER = LIST_COUNTER + 1

            CType(e.Item.FindControl("lblNrCrt"), Label).Text = CStr(LIST_COUNTER) & "."

            ' preia dosar_id
            Dim dosar_id_nou As String = CType(e.Item.FindControl("lblID"), Label).Text.ToString()

        End If

    End Sub

    ''' <summary>
    ''' obtine criteriile de filtrare
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFilterString() As String
        'creaza filtru string din criterii de filtrare
        Dim FilterList As New ReportsUtilities.clFilterList()
        FilterList.resetList()

        ' Both date controls must be valid before any condition is built; otherwise an error is
        ' set and an empty filter is returned.
        If WcDateFrom.isValid() And WcDateTo.isValid() Then
            If WcDateFrom.isEmpty() And WcDateTo.isEmpty() Then
                'nu se face nimic
            ElseIf Not WcDateFrom.isEmpty() And WcDateTo.isEmpty() Then
                ' Single quotes are doubled before the text goes into the SQL literal. Style 103
                ' makes SQL Server read the text as dd/mm/yyyy.
                FilterList.add(" data >= convert(datetime,'" & Replace(WcDateFrom.sDate, "'", "''") & "',103) ", _
                               "în perioada: " & WcDateFrom.sDate & " - ... ")
            ElseIf WcDateFrom.isEmpty() And Not WcDateTo.isEmpty() Then
                ' Adding 1 to the To date and using "<" makes the whole To day count. A row at
                ' 23:59 on that day is kept, while midnight of the next day is not.
                FilterList.add(" data < convert(datetime,'" & Replace(WcDateTo.sDate, "'", "''") & "',103) + 1 ", _
                               "în perioada: ... - " & WcDateTo.sDate & " ")
            Else
                'minimum de validare
                If WcDateFrom.dDate <= WcDateTo.dDate Then
                    ' Both bounds are combined only when From is not after To; equal dates select
                    ' that single day.
                    FilterList.add(" data >= convert(datetime,'" & Replace(WcDateFrom.sDate, "'", "''") & "',103) " & _
                                   "and data < convert(datetime,'" & Replace(WcDateTo.sDate, "'", "''") & "',103) + 1 ", _
                                   "în perioada: " & WcDateFrom.sDate & " - " & WcDateTo.sDate & " ")
                Else
                    WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.From_date_must_be_before_To_date
                    Return String.Empty
                End If
            End If
        Else
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Filter_dates_are_not_specified_correctly
            Return String.Empty
        End If

        ' afiseaza
        divTitle2.InnerHtml = "<b>" & divTitle2.InnerHtml & "</b>" & FilterList.ResultText
        ' Marks the session parameters for printing whenever a filter has been built without
        ' errors.
        CType(Session("SessionParameters"), clPageSessionParameters).PRINT = True
        Return FilterList.ResultFilter
    End Function

    ''' <summary>
    ''' format
    ''' </summary>
    ''' <param name="NumarSusit"></param>
    ''' <param name="DateSusit"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function FormatSusit(ByVal NumarSusit As Object, ByVal DateSusit As Object) As String
        ' Combines the number and the date from one included-dossier row. For example, "12" with
        ' "dd/mm/yyyy" gives "12 - (dd.mm.yyyy)"; with no date it gives "12 - ".
        Dim Numar As String = ReportsUtilities.FormatHelper(NumarSusit, String.Empty)
        Dim Data As String = ReportsUtilities.FormatHelper(DateSusit, String.Empty)
        If Not Data.Equals(String.Empty) Then
            Data = "(" & Replace(Data, "/", ".") & ")"
        End If

        Dim Formatted As String = Numar & " - " & Data

        Return Formatted
    End Function

    ''' <summary>
    ''' Queries the included dossiers for one dossier id and returns one FormatSusit line per row,
    ''' each followed by "&lt;br /&gt;". The id is a Long, so only digits reach the query text. As a
    ''' side effect it stores CrimeObjectsText from the first row for DescriptionOfValues.
    ''' </summary>
    Protected Function SursaDosarul(ByVal dosar_id As Long) As String
        Dim sb As New System.Text.StringBuilder
        sb.Append("select ")
        sb.Append("	A.id_dosar, B.data as data, ")
        sb.Append("	B.numar_national, B.CrimeObjectsText, ")
        sb.Append("	A.numar as NumarSosit, ")
        ' Style 103 returns the date as dd/mm/yyyy, which FormatSusit then rewrites with dots.
        sb.Append("	case when A.data is null then '' else convert(varchar(30),A.data, 103) end as DateSosit ")
        sb.Append("from v_Dosar_Inclus A inner join v_dosar B on A.id_dosar = B.id_dosar ")
        sb.Append("where A.id_dosar = " & dosar_id.ToString & " ")

        Dim DossierDataset As DataSet = New DataSet("Dossier")
        Microsoft.ApplicationBlocks.Data.SqlHelper.FillDataset(ConnectionString, CommandType.Text, sb.ToString, DossierDataset, New String() {"dtDossier"})

        ' Both fields are cleared first, so a dossier with no rows yields empty strings rather
        ' than the previous row's values.
        report_SursaDosarul = String.Empty
        report_DescriptionOfValues = String.Empty

        ' DescriptionOfCrimeObjects
        If DossierDataset.Tables(0).Rows.Count > 0 Then
            report_DescriptionOfValues = ReportsUtilities.FormatHelper(DossierDataset.Tables(0).Rows(0).Item("CrimeObjectsText"), "")
        End If

        Dim dataRow As DataRow
        For Each dataRow In DossierDataset.Tables(0).Rows
            report_SursaDosarul = report_SursaDosarul & FormatSusit(dataRow.Item("NumarSosit"), dataRow.Item("DateSosit")) & "<br />"

        Next

        Return report_SursaDosarul
    End Function

    ''' <summary>
    ''' Returns only what the last SursaDosarul call stored, so it is meaningful only after that
    ''' call for the same dossier.
    ''' </summary>
    Protected Function DescriptionOfValues() As String
        Return report_DescriptionOfValues
    End Function

End Class
