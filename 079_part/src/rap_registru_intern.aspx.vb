Imports System.Text
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ECRIS.DataObject
Imports ECRIS.Utility
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Xml.Xsl

Partial Class rap_registru_intern
    Inherits CommonPage

    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Stored procedure that returns each page of the general register; also reused as part of the
    ''' saved report's file name in Page_PreRenderComplete.
    ''' </summary>
    Const RapPar_STORED_PROCEDURE As String = "RapPar01_RegistruGeneral"

    Protected Const sNULLs As String = "<NULL>"
    ''' <summary>
    ''' Running row number shown in lblNrCrt; set to the offset of the current page before binding
    ''' so numbering continues across pages, and incremented once per data row in
    ''' Repeater1_ItemDataBound.
    ''' </summary>
    Private LIST_COUNTER As Integer = 0
    Private ReportsFolder As String = String.Empty
    Private ReportsURL As String = String.Empty

    Private total_count As Integer = 0
    Private current_page As Integer = 0
    Private PAGE_SIZE = 1000
    ''' <summary>
    ''' Page fields live for a single request because ASP.NET builds a new page object on each
    ''' postback, so this DataSet only exists after the filter or page-change handler has filled it
    ''' in the same request. Tables 1 to 7 hold, in order, the investigating body, first instance,
    ''' appeal, component files, hearing terms, documents and parties for the cases in table 0.
    ''' </summary>
    Private dsReport As DataSet
    ''' <summary>
    ''' Comma-separated case id lists of at most 200 ids each, built by GetReportPKReportIds; after
    ''' that call it always has at least one entry, which may be empty.
    ''' </summary>
    Private ReportPKs As ArrayList = New ArrayList
    Private dsOrganCercetare As DataSet
    Private dsPrimaInstanta As DataSet
    Private dsTipCategorieCaz As DataSet
    Private dsCaleAtac As DataSet
    Private dsDosareComponente As DataSet
    Private dsTermene As DataSet
    Private dsDocumenteInDosar As DataSet
    Private dsParti As DataSet
#Region "Loading Page Controls"

    ''' <summary>
    ''' Runs on every request before the button and combo handlers, so the title reset and message
    ''' clearing here set up the state those handlers test.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'begin set title
        divTitle.InnerText = "Registrul general"
        ' Reset on every request because GetFilterString wraps this title in bold and appends the
        ' filter text; without the reset the text would grow with each postback.
        divTitle2.InnerText = divTitle.InnerText
        WcMessagePlaceholder1.ClearMessage()
        ReportsFolder = Me.ApplicationPhysicalPath & "\Templates\Reports"
        ReportsURL = Me.ApplicationVirtualFolder & "/Templates/Reports"
        ' Disabling the button in its own click handler would stop its normal submit, so the
        ' postback reference script is appended to still send the click to the server while
        ' blocking a second click.
        btnFiltreaza.Attributes.Add("OnClick", "javascript:" & btnFiltreaza.ClientID & ".disabled=true; " & WcMessagePlaceholder1.ClientID & "_divSystemMessages.innerText = ''; " + Me.Page.ClientScript.GetPostBackEventReference(Me.btnFiltreaza, "") & ";")

        Utilities.ResetLabels(Me)

        ' Departments are loaded only on the first request; the selection made by the user is read
        ' later by GetFilterString.
        If Not IsPostBack Then

            Dim dsDepartments As DataSet = GetUserDepartments(Session.Item("id_user"))
            Dim uiDepartment As ListItem
            Dim rrDepartment As DataRow
            lstDepartment.Items.Clear()
            For Each rrDepartment In dsDepartments.Tables(0).Rows
                ' Text is the department name and value its id; the values are later joined into
                ' an SQL IN list, so they must be numeric ids.
                uiDepartment = New ListItem(rrDepartment.Item("departament"), rrDepartment.Item("id_departament"))
                lstDepartment.Items.Add(uiDepartment)
            Next
        Else

        End If
    End Sub

#End Region

    ''' <summary>
    ''' Builds the filter, loads page 1 and switches from the filter panel to the preview panel.
    ''' </summary>
    Protected Sub btnFiltreaza_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFiltreaza.Click
        Dim myFilter As String = GetFilterString()

        ' GetFilterString signals a problem only by setting an error message and returning an
        ' empty string, so an empty message here (cleared in Page_Load) means the filter is valid.
        If WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then

            current_page = 1
            Dim myTotalRowCount As Integer = 0
            dsReport = ReportsUtilities.GetRegistryDataSet(ConnectionString, RapPar_STORED_PROCEDURE, myFilter, current_page, PAGE_SIZE, total_count, myTotalRowCount)

            dsReport.EnforceConstraints = True
            dsReport.Namespace = "EcrisRegistry"

            ' Must run after dsReport is filled, since it reads the case ids of the rows just
            ' loaded.
            LoadComputedColumns()

            ' Page count rounded up from the total row count as it stands after the call. Example:
            ' 2500 rows gives (2499 \ 1000) + 1 = 3; 1000 rows gives 1; 0 rows gives (-1 \ 1000) +
            ' 1 = 1, because integer division truncates toward zero.
            lblNumberOfPages.Text = (total_count - 1) \ PAGE_SIZE + 1
            ' Page 3 with 1000 rows per page starts the counter at 2000, so the first row shown is
            ' numbered 2001.
            LIST_COUNTER = (current_page - 1) * PAGE_SIZE 'set LIST_COUNTER

            Repeater1.DataSource = dsReport
            Repeater1.DataBind()

            divBasic.Visible = False
            divPreview.Visible = True

            ' Passes full pages plus one and the size of the partial last page. Example: 2500 rows
            ' passes (3, 500); 2000 rows passes (3, 0), which yields two full ranges and no
            ' partial entry.
            FillComboboxWithPages(total_count \ PAGE_SIZE + 1, total_count Mod PAGE_SIZE)

            ' A fresh stamp per filter run gives the saved report files a new name prefix; page
            ' changes keep the same stamp.
            hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()

        Else

        End If
    End Sub

    ''' <summary>
    ''' Returns to the filter panel; hiding divPreview also stops Page_PreRenderComplete from
    ''' writing a report file.
    ''' </summary>
    Protected Sub btnInapoi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInapoi.Click
        divBasic.Visible = True
        divPreview.Visible = False

        'dirty trick! assure that databinding is third pass.. 
        Dim dsDummy As DataSet = New DataSet
        dsDummy.Tables.Add(New DataTable())

        ' A DataSet with one empty table binds the repeater to zero rows, so no data rows stay
        ' rendered from the previous preview.
        Repeater1.DataSource = dsDummy
        LIST_COUNTER = 0
        Repeater1.DataBind()
    End Sub

    Protected Function FormatHelper(ByVal mydata As Object, ByVal sNullValue As String) As String

        Return ReportsUtilities.FormatHelper(mydata, sNullValue)
    End Function

    ''' <summary>
    ''' Builds one entry per page, with the text showing the row range and the value holding the
    ''' page number read by comboPages_SelectedIndexChanged.
    ''' </summary>
    Private Sub FillComboboxWithPages(ByVal PageCount As Integer, ByVal LastPageItemsCount As Integer)
        Dim uiPage As ListItem
        comboPages.Items.Clear()
        'fill combo with pages
        Dim Counter As Integer = 1
        ' Only complete pages are added here. Example: PageCount 3 adds "1-1000" (value 1) and
        ' "1001-2000" (value 2).
        For Counter = 1 To PageCount - 1
            uiPage = New ListItem((((Counter - 1) * PAGE_SIZE) + 1).ToString & "-" & ((Counter) * PAGE_SIZE).ToString, Counter.ToString)
            comboPages.Items.Add(uiPage)
        Next

        ' The partial last page runs from its first row to first row plus LastPageItemsCount minus
        ' 1. Example: PageCount 3 and 500 items gives "2001-2500" with value 3.
        If LastPageItemsCount > 0 Then
            uiPage = New ListItem(((((PageCount - 1) * PAGE_SIZE) + 1).ToString & "-" & ((((PageCount - 1) * PAGE_SIZE) + 1 + LastPageItemsCount) - 1).ToString), PageCount.ToString)
            comboPages.Items.Add(uiPage)
        End If

        ' With no rows, PageCount is 1 and LastPageItemsCount 0, so neither branch above adds
        ' anything; this single "0-0" entry keeps the list non-empty for the label below and the
        ' file name in Page_PreRenderComplete.
        If total_count = 0 Then
            uiPage = New ListItem(("0-0"), "0")
            comboPages.Items.Add(uiPage)

        End If

        lblCurrentPage.Text = (comboPages.SelectedIndex + 1) & " [" & comboPages.SelectedItem.Text & "]"

    End Sub

    ''' <summary>
    ''' Reloads only the chosen page with the same filter; the page list and the page count label
    ''' keep the values set by the last filter run.
    ''' </summary>
    Protected Sub comboPages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboPages.SelectedIndexChanged
        Dim myFilter As String = GetFilterString()
        If WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then
            ' The item value is the page number set in FillComboboxWithPages, so it can be passed
            ' directly as the page to fetch.
            current_page = Integer.Parse(comboPages.SelectedValue)

            Dim myTotalRowCount As Integer = 0
            dsReport = ReportsUtilities.GetRegistryDataSet(ConnectionString, RapPar_STORED_PROCEDURE, myFilter, current_page, PAGE_SIZE, total_count, myTotalRowCount)
            dsReport.EnforceConstraints = True
            dsReport.Namespace = "EcrisRegistry"

            LoadComputedColumns()

            LIST_COUNTER = (current_page - 1) * PAGE_SIZE 'set LIST_COUNTER
            Repeater1.DataSource = dsReport
            Repeater1.DataBind()

            lblCurrentPage.Text = (comboPages.SelectedIndex + 1) & " [" & comboPages.SelectedItem.Text & "]"
        Else

        End If
    End Sub

    ''' <summary>
    ''' Runs after all handlers and bindings, so it captures the final rendered rows of the current
    ''' page and saves them to disk as an HTML-based .doc for download.
    ''' </summary>
    Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRenderComplete
        If divPreview.Visible Then
            'Clear temp files
            ReportsUtilities.ClearOldTempFiles(ReportsFolder)

            'Rendering the Html for the whole report. Get the report Html from Repeater
            Dim Html As String
            Dim sb As New System.Text.StringBuilder
            Dim htmlTw As New HtmlTextWriter(New StringWriter(sb))
            ' Rendering the repeater into a StringBuilder gives the same HTML that is sent to the
            ' browser, and this HTML is reused as the body of the document.
            Repeater1.RenderControl(htmlTw)
            Html = htmlTw.InnerWriter.ToString()

            Html = ReportsUtilities.CompressHtmlText(Html)

            'Add report header & document title
            Html = ReportsUtilities.GetHeader(UCase(Session.Item("nume_institutie")), Session.Item("nume_dep"), divTitle2.InnerText) & "<br />" & vbCrLf & Html

            'Save report to disk
            Dim FileName As String = String.Empty
            ' The hidden field is posted back, so a stamp set by the filter run is reused on page
            ' changes; a new one is made only when the posted value is not a valid stamp.
            If Not ReportsUtilities.IsReportStamp(hiddenReportStamp.Value) Then
                hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
            End If
            ' The file name holds the stamp and the row range of the page. Example: range "1-1000"
            ' gives r<stamp>RapPar01_RegistruGeneral_(1-1000)_html.doc.
            FileName = "r" & hiddenReportStamp.Value & "RapPar01_RegistruGeneral_(" & comboPages.SelectedItem.Text.Trim() & ")" & "_html" & ".doc"
            ReportsUtilities.PutStringToFile(Html, ReportsFolder & "\" & FileName)
            ' The link shows the name without "_html"; hypDownloadDocument_Click builds that final
            ' file from the _html file when it is first requested.
            hypDownloadDocument.Text = FileName.Replace("_html", "")
        End If
    End Sub

    ''' <summary>
    ''' Numbers each case and binds its nested lists. Only data rows take part, so headers, footers
    ''' and separators neither move the counter nor look up the controls below.
    ''' </summary>
    Protected Sub Repeater1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles Repeater1.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            LIST_COUNTER += 1

            Dim lblNrCrt As Label = CType(e.Item.FindControl("lblNrCrt"), Label)
            lblNrCrt.Text = LIST_COUNTER & "."

            ' The id text is converted to Long when passed to the Get functions below, which
            ' filter the detail tables by it.
            Dim id_dosar As String = CType(e.Item.FindControl("lblID"), Label).Text.ToString

            'binding nested repeaters
            'repeater dosare componente
            Dim nestedDosareComponente As Repeater = CType(e.Item.FindControl("nestedDosareComponente"), Repeater)
            ' Each Get function resets the RowFilter of the table's single shared DefaultView, so
            ' every nested repeater is bound right away, before the next case changes the filter.
            nestedDosareComponente.DataSource = GetDosareComponente(id_dosar)
            nestedDosareComponente.DataBind()

            'repeater termene
            Dim nestedTermene As Repeater = CType(e.Item.FindControl("nestedTermene"), Repeater)
            nestedTermene.DataSource = GetTermene(id_dosar)
            nestedTermene.DataBind()

            'repeater parti
            Dim nestedParti As Repeater = CType(e.Item.FindControl("nestedParti"), Repeater)
            nestedParti.DataSource = GetParti(id_dosar)
            nestedParti.DataBind()

            Dim iCounter As Integer
            ' Numbering starts at 1 within each case, after binding, so it follows the "ordine"
            ' sort set in GetParti.
            For iCounter = 0 To nestedParti.Items.Count - 1
                CType(nestedParti.Items(iCounter).FindControl("lblRepPartiCounter"), Label).Text = (iCounter + 1).ToString & "."
            Next

            'repeater documente in dosar
            Dim nestedDocumenteInDosar As Repeater = CType(e.Item.FindControl("nestedDocumenteInDosar"), Repeater)
            nestedDocumenteInDosar.DataSource = GetDocumenteInDosar(id_dosar)
            nestedDocumenteInDosar.DataBind()

            ' Documents are numbered in the "data asc" order set in GetDocumenteInDosar.
            For iCounter = 0 To nestedDocumenteInDosar.Items.Count - 1
                CType(nestedDocumenteInDosar.Items(iCounter).FindControl("lblDocumentCounter"), Label).Text = (iCounter + 1).ToString & "."
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the SQL WHERE fragment for the stored procedure and appends the readable filter text
    ''' to divTitle2. On invalid input it sets an error message and returns an empty string; callers
    ''' test the message, not the result.
    ''' </summary>
    Private Function GetFilterString() As String
        Dim myFilterList As New ReportsUtilities.clFilterList
        Dim sDepartments As String
        Dim sSELClist_name As String
        Dim SeparatorString As String
        Dim uiCounter As Integer

        myFilterList.resetList()

        'dates must be specified
        If WcDateFrom.isValid And WcDateTo.isValid Then
            ' Both dates empty means no date condition at all; one date gives an open range; two
            ' dates need From on or before To.
            If WcDateFrom.isEmpty And WcDateTo.isEmpty Then
                'there's not filter for primire_date
            ElseIf Not WcDateFrom.isEmpty And WcDateTo.isEmpty Then
                myFilterList.add(" data >= convert(datetime,'" & FormatFilterDate(WcDateFrom.dDate) & "',103) ", "în perioada: " & WcDateFrom.sDate & " - ... ")
            ElseIf WcDateFrom.isEmpty And Not WcDateTo.isEmpty Then
                ' The +1 adds one day to the datetime, so the exclusive bound is midnight at the
                ' start of the next day and every time on the To day is included.
                myFilterList.add(" data < convert(datetime,'" & FormatFilterDate(WcDateTo.dDate) & "',103) + 1 ", "în perioada: ... - " & WcDateTo.sDate & " ")
            Else
                If DateTime.Compare(WcDateFrom.dDate, WcDateTo.dDate) <= 0 Then
                    ' Equal From and To dates pass the check and select that whole single day.
                    myFilterList.add(" data >= convert(datetime,'" & FormatFilterDate(WcDateFrom.dDate) & "',103) and data < convert(datetime,'" & FormatFilterDate(WcDateTo.dDate) & "',103) + 1 ", "în perioada: " & WcDateFrom.sDate & " - " & WcDateTo.sDate & " ")
                Else
                    WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.From_date_must_be_before_To_date
                    Return String.Empty
                End If
            End If
        Else
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Filter_dates_are_not_specified_correctly
            Return String.Empty
        End If


        ' When the user has no departments no department condition is added; when departments are
        ' listed, at least one must be selected.
        If lstDepartment.Items.Count > 0 Then
            sDepartments = String.Empty
            sSELClist_name = String.Empty
            SeparatorString = String.Empty

            For uiCounter = 1 To lstDepartment.Items.Count
                If lstDepartment.Items(uiCounter - 1).Selected Then
                    ' Selected values are joined with ", ". Example: ids 3 and 7 selected give "
                    ' id_departament IN (3, 7) " and the names in the same order for the title.
                    sDepartments = sDepartments & SeparatorString & lstDepartment.Items(uiCounter - 1).Value
                    sSELClist_name = sSELClist_name & SeparatorString & lstDepartment.Items(uiCounter - 1).Text
                    SeparatorString = ", "
                End If
            Next

            If Not sDepartments.Equals(String.Empty) Then
                myFilterList.add(" id_departament IN (" & sDepartments & ") ", "departament: " & sSELClist_name & " ")
            Else
                WcMessagePlaceholder1.ErrorMessage = "Specificaţi departamentul"
                WcMessagePlaceholder1.ErrorLabel = lblDepartment
                Return String.Empty
            End If
        End If


        'List of filters
        divTitle2.InnerHtml = "<b>" & divTitle2.InnerHtml & "</b>" & myFilterList.ResultText
        CType(Me.Session.Item("SessionParameters"), clPageSessionParameters).PRINT = True
        Return myFilterList.ResultFilter

    End Function

    ''' <summary>
    ''' Invariant culture keeps "/" as the separator whatever the server culture, matching SQL
    ''' Server convert style 103 (dd/mm/yyyy) used in the filter text.
    ''' </summary>
    Private Function FormatFilterDate(ByVal value As DateTime) As String
        Return value.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
    End Function


#Region "Preparing information for computed column"


    ''' <summary>
    ''' Splits the current page's case ids into comma-separated groups of up to 200 for use in IN
    ''' lists. Example: 450 rows give three groups of 200, 200 and 50 ids.
    ''' </summary>
    Private Sub GetReportPKReportIds()
        'split id_dosare into words of 200 items
        Dim MAX_PK_LIST_LENGHT As Short = 200
        Dim sRapPKs As New System.Text.StringBuilder
        Dim idx As Integer

        ReportPKs = New ArrayList
        ' Starts with one empty slot; the slot is filled when a group reaches 200 ids, and a new
        ' empty slot is opened after it.
        ReportPKs.Add("")

        If dsReport.Tables(0).Rows.Count = 0 Then
        Else
            For idx = 0 To dsReport.Tables(0).Rows.Count - 1
                sRapPKs.Append(dsReport.Tables(0).Rows(idx).Item("id_dosar"))
                sRapPKs.Append(",")
                ' A group closes when the row count reaches the number of slots times 200, that is
                ' at rows 200, 400, and so on; the trailing comma is cut off before storing.
                If idx + 1 = ReportPKs.Count * MAX_PK_LIST_LENGHT Then
                    ReportPKs.Item(ReportPKs.Count - 1) = sRapPKs.ToString.Substring(0, sRapPKs.ToString.Length - 1)
                    ReportPKs.Add("")
                    sRapPKs = New Text.StringBuilder
                End If
            Next
            ' Stores the final partial group. With exactly 400 rows the builder is empty here and
            ' the last slot stays empty; the Set methods skip empty slots.
            If Not String.IsNullOrEmpty(sRapPKs.ToString) Then
                ReportPKs.Item(ReportPKs.Count - 1) = sRapPKs.ToString.Substring(0, sRapPKs.ToString.Length - 1)
            End If
        End If
    End Sub

    'use for computed columns
    Private Sub LoadComputedColumns()
        GetReportPKReportIds()
        ' A single empty slot means the page has no rows, so the category names are not loaded.
        If ReportPKs.Count = 1 And String.IsNullOrEmpty(ReportPKs(0)) Then

        Else
            SetTipCategorieCaz()
        End If
    End Sub

    ''' <summary>
    ''' Returns the hearing terms of one case from table 5 of the report DataSet, through that
    ''' table's shared default view.
    ''' </summary>
    Private Function GetTermene(ByVal id_dosar As Long) As DataView
        Dim oTempView As DataView = (dsReport.Tables(5).DefaultView)
        oTempView.RowFilter = "id_dosar = " & id_dosar.ToString
        Return oTempView
    End Function

    ''' <summary>
    ''' Builds one SELECT per id group and joins them with UNION ALL, so 450 ids give three SELECTs
    ''' in a single query; empty groups are skipped.
    ''' </summary>
    Private Sub SetTermene()
        'Get primary table key for the reported entries
        Dim sSql As New StringBuilder
        'termene = data, complet, ora
        For uiCounter As Integer = 0 To ReportPKs.Count - 1
            If Not String.IsNullOrEmpty(ReportPKs(uiCounter)) Then
                If sSql.Length > 0 Then
                    sSql.Append(" UNION ALL ")
                End If
                sSql.Append("SELECT id_dosar, data as Termene, complet + ' ORA ' + ora as Complete ")
                sSql.Append("FROM v_Sedinta_Dosar_Simplu with(nolock) ")
                sSql.Append("WHERE id_dosar in (" & ReportPKs(uiCounter) & ") ")
            End If
        Next

        dsTermene = New DataSet("dsTermene")
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSql.ToString, dsTermene, New String() {"dtTermene"})
    End Sub


    ''' <summary>
    ''' Returns the component files of one case from table 4, through the shared default view.
    ''' </summary>
    Private Function GetDosareComponente(ByVal id_dosar As Long) As DataView
        Dim oTempView As DataView = (dsReport.Tables(4).DefaultView)
        oTempView.RowFilter = "id_dosar = " & id_dosar.ToString
        Return oTempView
    End Function


    Private Sub SetDosareComponente()
        'Get primary table key for the reported entries
        Dim sSql As String = String.Empty

        For uiCounter As Integer = 0 To ReportPKs.Count - 1
            If Not String.IsNullOrEmpty(ReportPKs(uiCounter)) Then
                If sSql.Length > 0 Then
                    sSql = sSql & " UNION ALL "
                End If
                sSql = sSql & "SELECT id_dosar, numar, institutie, sectia, data "
                sSql = sSql & "FROM v_Dosar_Inclus_informatii_Complete with(nolock) "
                sSql = sSql & "WHERE id_dosar IN (" & ReportPKs(uiCounter) & ") "
            End If
        Next

        ' The ORDER BY is appended after the last SELECT, so it sorts the whole UNION ALL result;
        ' every SELECT ends in a space so the text joins correctly.
        sSql = sSql & "ORDER by id_dosar, data desc "

        dsDosareComponente = New DataSet("DosareComponente")
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSql, dsDosareComponente, New String() {"dtDosareComponente"})
    End Sub


    ''' <summary>
    ''' Returns the parties of one case from table 7, sorted by their "ordine" value, which sets the
    ''' numbering done in Repeater1_ItemDataBound.
    ''' </summary>
    Private Function GetParti(ByVal id_dosar As Long) As DataView
        Dim oTempView As DataView = (dsReport.Tables(7).DefaultView)
        oTempView.RowFilter = "id_dosar = " & id_dosar.ToString
        oTempView.Sort = "ordine asc"
        Return oTempView
    End Function

    Private Sub SetParti()
        'Get primary table key for the reported entries
        Dim sSql As String = String.Empty

        For uiCounter As Integer = 0 To ReportPKs.Count - 1
            If Not String.IsNullOrEmpty(ReportPKs(uiCounter)) Then
                If sSql.Length > 0 Then
                    sSql = sSql & " UNION ALL "
                End If
                sSql = sSql & "SELECT id_dosar, nume , adresa, tipparteindosar, completare_tipcalitateparte, ordine "
                sSql = sSql & "FROM v_Parte_Adresa_Informatii_Complete with(NOLOCK) "
                sSql = sSql & "WHERE id_dosar IN (" & ReportPKs(uiCounter) & ") "
            End If
        Next

        sSql = sSql & "ORDER BY id_dosar"

        dsParti = New DataSet("Parti")
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSql, dsParti, New String() {"dtParti"})
    End Sub


    ''' <summary>
    ''' Returns the documents of one case from table 6, oldest first.
    ''' </summary>
    Private Function GetDocumenteInDosar(ByVal id_dosar As Long) As DataView
        Dim oTempView As DataView = (dsReport.Tables(6).DefaultView)
        oTempView.RowFilter = "id_dosar = " & id_dosar.ToString
        oTempView.Sort = "data asc"
        Return oTempView
    End Function

    Private Sub SetDocumenteInDosar()
        'Get primary table key for the reported entries
        Dim sSql As String = String.Empty

        For uiCounter As Integer = 0 To ReportPKs.Count - 1
            If Not String.IsNullOrEmpty(ReportPKs(uiCounter)) Then
                If sSql.Length > 0 Then
                    sSql = sSql & " UNION ALL "
                End If
                sSql = sSql & "SELECT id_dosar, tipdocument, data, numar "
                sSql = sSql & "FROM v_Document_Informatii_Complete with(NOLOCK) "
                sSql = sSql & "WHERE id_dosar IN (" & ReportPKs(uiCounter) & ") "
            End If
        Next

        sSql = sSql & "ORDER BY id_dosar "

        dsDocumenteInDosar = New DataSet("DocumenteInDosar")
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSql, dsDocumenteInDosar, New String() {"dtDocumenteInDosar"})
    End Sub

    ''' <summary>
    ''' Returns the departments linked to the given user in the local personnel configuration,
    ''' sorted by name; these fill lstDepartment on the first request.
    ''' </summary>
    Private Function GetUserDepartments(ByVal id_user As Long) As DataSet
        Dim sSql As String = String.Empty
        Dim dsUserDepartments As DataSet
        'FOR now the user can access only the departments he is assigned to.
        'not all the departments.

        sSql = "SELECT id_departament, departament "
        sSql &= "FROM v_Local_Personal_Cfg with(NOLOCK) "
        sSql &= "WHERE id_personal=" & id_user.ToString & " "
        sSql &= "ORDER BY departament"

        dsUserDepartments = New DataSet("UserDepartments")
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSql, dsUserDepartments, New String() {"dtUserDepartments"})
        Return dsUserDepartments
    End Function


    ''' <summary>
    ''' Scans table 1 and returns the name in the first row whose id_dosar matches, or an empty
    ''' string when no row matches.
    ''' </summary>
    Protected Function GetOrganCercetare(ByVal id_dosar As Long) As String
        Dim orOrganCercetare As DataRow
        If dsReport Is Nothing Or dsReport.Tables.Count < 1 Or dsReport.Tables(1).Rows.Count = 0 Then
            Return String.Empty
        Else
            For Each orOrganCercetare In dsReport.Tables(1).Rows
                If (orOrganCercetare.Item("id_dosar") = id_dosar) Then
                    Return orOrganCercetare.Item("nume").ToString
                End If
            Next
            Return String.Empty
        End If
    End Function
    Protected Sub SetOrganCercetare()
        'Get primary table key for the reported entries
        Dim sSql As New StringBuilder

        For uiCounter As Integer = 0 To ReportPKs.Count - 1
            If Not String.IsNullOrEmpty(ReportPKs(uiCounter)) Then
                If sSql.Length > 0 Then
                    sSql.Append(" UNION ALL ")
                End If
                sSql.Append("select A.id_dosar, B.nume ")
                sSql.Append("from v_Dosar_Inclus A with(nolock) ")
                sSql.Append("inner join v_N_Institutie_InstantaParchetOrganCercetare B with(nolock) on A.id_institutie = B.id ")
                sSql.Append("where id_dosar in (" & ReportPKs(uiCounter) & ") ")
            End If
        Next

        dsOrganCercetare = New DataSet("dsOrganCercetare")
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSql.ToString, dsOrganCercetare, New String() {"dtOrganCercetare"})
    End Sub
    ''' <summary>
    ''' Builds "category - first instance". The category loop does not stop early, so if several
    ''' rows share the id the last one wins. The instance is taken from the first matching row of
    ''' table 2, which falls back to the institution name held in the session.
    ''' </summary>
    Protected Function GetPrimaInstanta(ByVal id_tipcategoriecaz As Long, ByVal id_dosar As Long) As String
        Dim orTipCategorieCaz As DataRow
        Dim orPrimaInstanta As DataRow
        Dim sTipCategorieCaz As String = String.Empty

        ' dsTipCategorieCaz is filled by LoadComputedColumns only when the page has rows, so it is
        ' loaded whenever there are report rows to look up.
        If dsTipCategorieCaz.Tables(0).Rows.Count = 0 Then
            Return String.Empty
        Else
            For Each orTipCategorieCaz In dsTipCategorieCaz.Tables(0).Rows
                If (orTipCategorieCaz.Item("id") = id_tipcategoriecaz) Then
                    sTipCategorieCaz = orTipCategorieCaz.Item("nume").ToString
                End If
            Next
            'return prima instanta
            For Each orPrimaInstanta In dsReport.Tables(2).Rows
                If (orPrimaInstanta.Item("id_dosar") = id_dosar) Then
                    Return sTipCategorieCaz & " - " & orPrimaInstanta.Item("nume").ToString
                End If
            Next
            'nu exista prima instanta in circuit
            Return sTipCategorieCaz + " - " + Me.Session.Item("nume_institutie")
        End If
    End Function
    Protected Sub SetPrimaInstanta()
        'Get primary table key for the reported entries
        Dim sSql As New StringBuilder

        For uiCounter As Integer = 0 To ReportPKs.Count - 1
            If Not String.IsNullOrEmpty(ReportPKs(uiCounter)) Then
                If sSql.Length > 0 Then
                    sSql.Append(" UNION ALL ")
                End If
                sSql.Append("select id_dosar_circuit_extern, id_dosar, nume ")
                sSql.Append("from v_Dosar_Circuit_Extern A with(nolock) ")
                sSql.Append("inner join v_N_Institutie_InstantaParchetOrganCercetare B with(nolock) on id_institutie_sursa = id ")
                sSql.Append("where id_dosar in (" & ReportPKs(uiCounter) & ") ")
            End If
        Next

        ' The ordering puts each case's rows together in id_dosar order, with the circuit rows
        ' inside a case in id order.
        sSql.Append(" order by id_dosar, id_dosar_circuit_extern ")

        dsPrimaInstanta = New DataSet("dsPrimaInstanta")
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSql.ToString, dsPrimaInstanta, New String() {"dtPrimaInstanta"})

    End Sub

    ''' <summary>
    ''' Loads the full list of case categories, with no id filter, since GetPrimaInstanta looks up
    ''' names by category id.
    ''' </summary>
    Protected Sub SetTipCategorieCaz()
        'Get primary table key for the reported entries
        Dim sSql As New StringBuilder

        sSql.Append("select id, nume ")
        sSql.Append("from v_N_tipcategoriecaz with(nolock) ")

        dsTipCategorieCaz = New DataSet("dsTipCategorieCaz")
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSql.ToString, dsTipCategorieCaz, New String() {"dtTipCategorieCaz"})

    End Sub

    ''' <summary>
    ''' Returns appeal type, declarant and declaration date from the first matching row of table 3
    ''' as one HTML string, with a blank line between parts.
    ''' </summary>
    Protected Function GetCaleAtac(ByVal id_dosar As Long) As String
        Dim orCaleAtac As DataRow
        If dsReport.Tables(3).Rows.Count = 0 Then
            Return String.Empty
        Else
            For Each orCaleAtac In dsReport.Tables(3).Rows
                If (orCaleAtac.Item("id_dosar") = id_dosar) Then
                    Return "- " & orCaleAtac.Item("tipcaleatac").ToString & "<br /><br />- " & orCaleAtac.Item("nume_declarator").ToString & "<br /><br />- " & orCaleAtac.Item("data_declarare").ToString
                End If
            Next
            Return String.Empty
        End If
    End Function
    Protected Sub SetCaleAtac()
        'Get primary table key for the reported entries
        Dim sSql As New StringBuilder

        For uiCounter As Integer = 0 To ReportPKs.Count - 1
            If Not String.IsNullOrEmpty(ReportPKs(uiCounter)) Then
                If sSql.Length > 0 Then
                    sSql.Append(" UNION ALL ")
                End If
                sSql.Append("SELECT id_dosar, tipcaleatac, nume_declarator, data_declarare ")
                sSql.Append("FROM v_Cale_Atac_Informatii_Complete2 with(nolock) ")
                sSql.Append("WHERE id_dosar IN (" & ReportPKs(uiCounter) & ") ")
            End If
        Next

        dsCaleAtac = New DataSet("dsCaleAtac")
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSql.ToString, dsCaleAtac, New String() {"dtCaleAtac"})
    End Sub
#End Region

#Region "Export Report XML to WORD"

    ''' <summary>
    ''' Walks each child element of the XML root, that is one element per table row in the DataSet's
    ''' XML form. Each gets a running NrCrt value like "1.", and rows with a numeric id_dosar also
    ''' get child elements for the nested lists.
    ''' </summary>
    Private Function GetReportData(ByVal page_number As Integer, ByVal page_size As Integer) As XmlDataDocument

        Dim counter As Integer = 0
        Dim rapParData As DataSet = New DataSet
        rapParData.EnforceConstraints = True
        rapParData.Namespace = "EcrisReports"

        'convert dataset to xml data document
        Dim rapParDataDoc As XmlDataDocument = New XmlDataDocument
        rapParDataDoc.LoadXml(rapParData.GetXml())

        ' GetXml output has no XML declaration, so FirstChild is the root element and its first
        ' child is the first row element.
        Dim RapParSectionNode As XmlNode = rapParDataDoc.FirstChild.FirstChild

        counter = 0
        While Not (RapParSectionNode Is Nothing)

            counter = counter + 1

            'append numar_crt 
            Dim nrcrtElement As XmlElement = rapParDataDoc.CreateElement("NrCrt")
            nrcrtElement.InnerText = counter.ToString + "."
            RapParSectionNode.AppendChild(nrcrtElement)

            'declare Parti element
            Dim nodeParti As XmlElement
            'declare termene element
            Dim nodeTermene As XmlElement
            Dim id_dosar As Long = 0
            If Long.TryParse(RapParSectionNode("id_dosar").InnerText, id_dosar) Then
                'append DosareComponenete node
                Dim nodeDosareComponente As XmlElement = rapParDataDoc.CreateElement("DosareComponente")
                RapParSectionNode.AppendChild(nodeDosareComponente)

                'append Parti node
                nodeParti = rapParDataDoc.CreateElement("Parti")
                RapParSectionNode.AppendChild(nodeParti)

                'append documente in dosar
                nodeTermene = rapParDataDoc.CreateElement("DocumenteInDosar")
                RapParSectionNode.AppendChild(nodeParti)
            End If

            RapParSectionNode = RapParSectionNode.NextSibling

        End While

        Return rapParDataDoc

    End Function

    ''' <summary>
    ''' Names the export by stamp and row range, padded to at least three digits. Example: size 1000
    ''' and page 2 give "&lt;stamp&gt;RegistruGeneral_1001_2000"; size 50 and page 1 give
    ''' "..._001_050".
    ''' </summary>
    Private Sub ExportReportToWord(ByVal page_number As Integer, ByVal page_size As Integer, ByVal FolderName As String)
        Dim fileName As String = ReportsUtilities.NewReportStamp()

        fileName = fileName & "RegistruGeneral_"


        fileName = fileName & (page_size * (page_number - 1) + 1).ToString("000") & "_"
        fileName = fileName & (page_size * page_number).ToString("000")

        Dim RapparDataDoc As XmlDataDocument = GetReportData(page_number, page_size)
        ' The data-only XML is written to the temp subfolder of the reports folder, next to the
        ' XSL template loaded below.
        RapparDataDoc.Save(Me.ReportsFolder & "\temp\" & fileName & "_dataonly" & ".xml")

        'create the transformation engine
        Dim xslt As XslCompiledTransform = New XslCompiledTransform

        xslt.Load(Me.ReportsFolder & "\" & "RegistruGeneral.xsl")


    End Sub

#End Region


    ''' <summary>
    ''' The link text is the final .doc name without "_html"; the file is built only once, on the
    ''' first download, from the _html file written in Page_PreRenderComplete.
    ''' </summary>
    Protected Sub hypDownloadDocument_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles hypDownloadDocument.Click
        Dim FileName As String = Me.hypDownloadDocument.Text
        Dim s As String = ""
        'No Need for the report to be regenerated, except if the file does not exist
        If Not File.Exists(Path.Combine(Me.ReportsFolder, FileName)) Then
            Try
                ' If the _html source cannot be read, for example because temp files were cleared,
                ' the user is asked to regenerate the report and nothing is redirected.
                s = ReportsUtilities.GetFileToString(Path.Combine(Me.ReportsFolder, FileName.Replace(".doc", "_html.doc")))
            Catch
                Me.WcMessagePlaceholder1.ErrorMessage = "Regeneraţi raportul."
                Exit Sub
            End Try

            s = ReportsUtilities.FormatHtmlDocument(s, Me.Session.Item("nume_user"))
            Dim ssDocumentFileName As String = System.IO.Path.Combine(Me.ReportsFolder, FileName)
            Call ReportsUtilities.PutStringToFile(s, ssDocumentFileName)
            ' Page size A3 and landscape orientation come from the radio buttons selected by the
            ' user at download time.
            Call ReportsUtilities.FormatWordDocument(ssDocumentFileName, Me.rbA3.Checked, Me.rbLandscape.Checked, 8, 0.7)
        End If
        ' redirect catre noua locatie
        Me.Response.Redirect(Me.ReportsURL & "\" & FileName)
    End Sub

End Class
