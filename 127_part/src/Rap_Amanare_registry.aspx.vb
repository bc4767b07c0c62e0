Imports System.IO

''' <summary>
''' Lists the registry records from the view v_Amanare_Registry one page at a time and turns the
''' shown page into a downloadable Word file. Clicking the filter button builds a WHERE clause from
''' the date range and department, fetches page 1 through the paging stored procedure, binds the
''' repeater, swaps the filter panel for the preview panel and fills the page selector. Picking
''' another page rebuilds the filter from the same controls and runs the query again. After every
''' control event, PreRenderComplete renders the repeater to HTML while the preview is visible, adds
''' a header and saves it as a .doc file that the download link points to.
''' </summary>
Public Class Rap_Amanare_Registry
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Const sNULLs As String = "<NULL>"

    ''' <summary>
    ''' Zero-based row offset of the current page's first row, (current_page - 1) * PAGE_SIZE; set
    ''' to 0 when going back to the filter panel.
    ''' </summary>
    Private LIST_COUNTER As Integer = 0
    Private ReportsFolder As String = String.Empty
    Private ReportsURL As String = String.Empty
    ''' <summary>
    ''' Filled through the ByRef argument of GetDataSource; page fields start fresh on every
    ''' request, so it only holds a real count within the request that ran the query.
    ''' </summary>
    Private total_count As Integer = 0
    ''' <summary>
    ''' One-based page number sent to the stored procedure.
    ''' </summary>
    Private current_page As Integer = 0
    ''' <summary>
    ''' Rows per page, used both as the stored procedure's page size and to build the page range
    ''' labels in the selector.
    ''' </summary>
    Dim PAGE_SIZE = 1000
    ''' <summary>
    ''' Runs on every request, before the click and selection handlers, so the title and report
    ''' paths are always reset before GetFilterString appends the filter description to divTitle2.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.divTitle.InnerText = "Registrul de amânare a executărilor"
        Me.divTitle2.InnerText = Me.divTitle.InnerText
        WcMessagePlaceholder1.ClearMessage()

        ReportsFolder = Me.ApplicationPhysicalPath & "\Templates\Reports"
        ReportsURL = Me.ApplicationVirtualFolder & "/Templates/Reports"

        ' A disabled button does not submit itself, so the client script disables it against
        ' double clicks, clears the shown messages and then raises the postback for it explicitly.
        Me.btnFiltreaza.Attributes.Add("OnClick", "javascript:" & Me.btnFiltreaza.ClientID & ".disabled=true; " & Me.WcMessagePlaceholder1.ClientID & "_divSystemMessages.innerText = ''; " + Page.ClientScript.GetPostBackEventReference(btnFiltreaza, "") & ";")
    End Sub


    ''' <summary>
    ''' Paging, counting and sorting happen inside Rap_GetPagedData; this method only passes the SQL
    ''' pieces and reads back the total row count and the count read for this page through the
    ''' output parameters.
    ''' </summary>
    Private Function GetDataSource(ByVal ConnectionString As String, ByVal Filter As String, ByVal page_number As Integer, ByVal page_size As Integer, ByRef total_count As Integer, ByRef read_count As Integer) As DataSet
        Dim result_code As Integer
        Dim ds As DataSet
        Dim select_part As Object
        Dim from_part As Object
        Dim where_part As String
        Dim order_part As String

        select_part = Me.GetSelectPart
        from_part = "v_Amanare_Registry"

        where_part = ""
        ' An empty filter leaves where_part empty, so the procedure gets no condition.
        If (Len(Filter) > 0) Then
            where_part += Filter
        End If

        order_part = GetSortOrderString()

        Dim p_GetPagedData As New CStoredProcSQL(Me)
        With p_GetPagedData
            .ProcedureName = "Rap_GetPagedData"
            .AddInt("page_size", page_size)
            .AddInt("page_number", page_number)
            .AddVarChar("select_part", select_part, 4000)
            .AddVarChar("from_part", from_part, 4000)
            .AddVarChar("where_part", where_part, 4000)
            .AddIntOut("total_count")
            .AddIntOut("read_count")
            .AddIntOut("iErrorCode")
            .AddVarChar("order_part", order_part, 4000)
            ds = .RunQuery()
            read_count = CInt(.Param("read_count"))
            total_count = CInt(.Param("total_count"))
            result_code = CInt(.Param("iErrorCode"))
        End With

        Return ds
    End Function

    ''' <summary>
    ''' The selected sort value may name several comma-separated columns, and each one gets the same
    ''' direction. For "A,B" with "DESC" the loop builds "A DESC, B DESC, " and the trailing ", " is
    ''' cut to give "A DESC, B DESC".
    ''' </summary>
    Protected Function GetSortOrderString()
        Dim sortstring As String = uxSortColumnList.SelectedValue
        Dim sortcolumns() As String = sortstring.Split(",")
        Dim result As String = String.Empty
        For Each sc As String In sortcolumns
            result &= sc & " " & uxSortOrderList.SelectedValue & ", "
        Next
        If Not Utilities.IsNullValue(result) Then result = result.Remove(result.Length - 2, 2)
        Return result
    End Function
    ''' <summary>
    ''' Column list for the paged query; the last entry has no trailing comma, so the string can be
    ''' used directly as a SELECT list.
    ''' </summary>
    Protected Function GetSelectPart() As String
        Dim sSelectPart As New System.Text.StringBuilder
        sSelectPart.Append("id, ")
        sSelectPart.Append("Amanare_registry_number, ")
        sSelectPart.Append("Amanare_Year, ")
        sSelectPart.Append("N_ActionTypeID, ")
        sSelectPart.Append("N_ActionTypeIDName, ")
        sSelectPart.Append("SuspensionPeriod_Years, ")
        sSelectPart.Append("s_DateCreated, ")
        sSelectPart.Append("SuspensionPeriod_Months, ")
        sSelectPart.Append("SuspensionPeriod_Days, ")
        sSelectPart.Append("ActionDate, ")
        sSelectPart.Append("ActionEndDate, ")
        sSelectPart.Append("Imprisonment_Years, ")
        sSelectPart.Append("Imprisonment_Months, ")
        sSelectPart.Append("Imprisonment_Days, ")
        sSelectPart.Append("PenalFine_Value, ")
        sSelectPart.Append("PenalFine_Currency, ")
        sSelectPart.Append("WarrantNumber, ")
        sSelectPart.Append("PreviousSolution, ")
        sSelectPart.Append("Observations, ")
        sSelectPart.Append("DeductionPeriod, ")
        sSelectPart.Append("Dest_Institution_ID, ")
        sSelectPart.Append("Dest_SolutionsNumber, ")
        sSelectPart.Append("Dest_DossierNumber, ")
        sSelectPart.Append("Dest_SolutionsDate, ")
        sSelectPart.Append("Dest_ExecutionNumber, ")
        sSelectPart.Append("Source_Action_ID, ")
        sSelectPart.Append("Source_ExecutionID, ")
        sSelectPart.Append("Source_Institution_ID, ")
        sSelectPart.Append("Source_SolutionsNumber, ")
        sSelectPart.Append("Source_SolutionsDate, ")
        sSelectPart.Append("Source_DossierNumber, ")
        sSelectPart.Append("Source_ExecutionNumber, ")
        sSelectPart.Append("s_DateReceived, ")
        sSelectPart.Append("ExecutionNumber, ")
        sSelectPart.Append("ExecutionNumberYear, ")
        sSelectPart.Append("DossierNumarNational, ")
        sSelectPart.Append("Department_ID, ")
        sSelectPart.Append("Source_Action_ID ")

        Return sSelectPart.ToString
    End Function

    Protected Sub FillDataset()
    End Sub

    ''' <summary>
    ''' GetFilterString reports invalid dates by setting the message placeholder, so the message
    ''' text, not the returned string, decides whether to stop.
    ''' </summary>
    Protected Sub btnFiltreaza_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFiltreaza.Click
        Dim sFilter As String = GetFilterString()
        If Not (WcMessagePlaceholder1.MessageText.Equals(String.Empty)) Then
            Exit Sub
        End If
        ' A new search always starts at the first page.
        Me.current_page = 1
        Dim readCount As Integer = 0
        Dim ds As DataSet = GetDataSource(Me.ConnectionString, sFilter, current_page, PAGE_SIZE, total_count, readCount)
        ds.EnforceConstraints = True
        'Set Namespace property to avoid error during Serialization:
        ds.Namespace = "EcrisRegistry"

        ' Ceiling division for the page count: 2500 rows gives 2499 \ 1000 + 1 = 3, and 1000 rows
        ' gives 999 \ 1000 + 1 = 1. With 0 rows, -1 \ 1000 truncates to 0, so the label shows 1.
        Me.lblNumberOfPages.Text = (total_count - 1) \ PAGE_SIZE + 1
        LIST_COUNTER = (current_page - 1) * PAGE_SIZE
        Repeater1.DataSource = ds
        Repeater1.DataBind()

        ' Hides the filter panel and shows the preview, which also makes PreRenderComplete produce
        ' the Word file.
        Me.divBasic.Visible = False

        Me.divPreview.Visible = True

        ' Passes the page count and the size of the last page. 2500 rows gives 3 pages with 500
        ' rows on the last; 2000 rows gives 3 and 0, and the empty third page is then skipped.
        FillComboboxWithPages(total_count \ PAGE_SIZE + 1, total_count Mod PAGE_SIZE)
        ' A new stamp per search gives each generated file a new name.
        hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
    End Sub

    Protected Sub btnInapoi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInapoi.Click
        Me.divBasic.Visible = True
        Me.divPreview.Visible = False

        Dim ds As DataSet = New DataSet()
        ds.Tables.Add(New DataTable())
        Repeater1.DataSource = ds
        LIST_COUNTER = 0
        Repeater1.DataBind()
    End Sub

    Protected Function FormatHelper(ByVal mydata As Object, ByVal sNullValue As String) As String
        Return ReportsUtilities.FormatHelper(mydata, sNullValue)
    End Function

    ''' <summary>
    ''' Builds one entry per page, with text such as "1001-2000" and the page number as value. For
    ''' 2500 rows the entries are 1-1000, 1001-2000 and 2001-2500. With no rows, the only entry is
    ''' "0-0" with value 0.
    ''' </summary>
    Private Sub FillComboboxWithPages(ByVal PageCount As Integer, ByVal LastPageItemsCount As Integer)
        comboPages.Items.Clear()
        Dim I As Integer = 1
        For I = 1 To PageCount - 1
            Dim Item As New ListItem(((I - 1) * PAGE_SIZE + 1).ToString & "-" & (I * PAGE_SIZE).ToString, I.ToString)
            Me.comboPages.Items.Add(Item)
        Next
        If (LastPageItemsCount > 0) Then
            Dim LastItem As New ListItem(((PageCount - 1) * PAGE_SIZE + 1).ToString & "-" & ((PageCount - 1) * PAGE_SIZE + 1 + LastPageItemsCount - 1).ToString, PageCount.ToString)
            Me.comboPages.Items.Add(LastItem)
        End If

        If (total_count = 0) Then
            Dim ZeroElementsItem As New ListItem("0-0", "0")
            Me.comboPages.Items.Add(ZeroElementsItem)
        End If

        ' The list was just cleared and refilled, so the first entry is the selected one here.
        Me.lblCurrentPage.Text = (Me.comboPages.SelectedIndex + 1).ToString & " [" & Me.comboPages.SelectedItem.Text & "]"
    End Sub

    ''' <summary>
    ''' The filter is not stored between requests, so it is rebuilt from the current control values.
    ''' The selector itself is not refilled; it keeps the entries built by the last search.
    ''' </summary>
    Protected Sub comboPages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboPages.SelectedIndexChanged
        Dim sFilter As String = GetFilterString()
        If Not (WcMessagePlaceholder1.MessageText.Equals(String.Empty)) Then
            Exit Sub
        End If

        ' The entry's value is the page number; the "0-0" entry for an empty result gives 0.
        Me.current_page = Integer.Parse(Me.comboPages.SelectedValue)
        Dim readCount As Integer = 0
        Dim ds As DataSet = GetDataSource(Me.ConnectionString, sFilter, current_page, PAGE_SIZE, total_count, readCount)
        ds.EnforceConstraints = True
        'Set Namespace property to avoid error during Serialization:
        ds.Namespace = "EcrisRegistry"

        LIST_COUNTER = (current_page - 1) * PAGE_SIZE
        Repeater1.DataSource = ds
        Repeater1.DataBind()

        Me.lblCurrentPage.Text = (Me.comboPages.SelectedIndex + 1).ToString & " [" & Me.comboPages.SelectedItem.Text & "]"
    End Sub

    ''' <summary>
    ''' Runs after the click and selection handlers have bound the repeater, so the file holds
    ''' exactly the page being shown.
    ''' </summary>
    Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRenderComplete
        ' Do not do this is the previoue part is visible!!!!
        If Not (Me.divPreview.Visible) Then
            Exit Sub
        End If

        ' Cleans up earlier generated files before writing a new one into the same folder.
        ReportsUtilities.ClearOldTempFiles(ReportsFolder)

        ' render the repeater to HTML text
        Dim swriter As System.IO.StringWriter = New StringWriter(New System.Text.StringBuilder())
        Dim writer As System.Web.UI.HtmlTextWriter = New HtmlTextWriter(swriter)
        ' Renders only the repeater, not the whole page, into a string that becomes the document
        ' body.
        Me.Repeater1.RenderControl(writer)
        Dim sHtmlData As String = writer.InnerWriter.ToString
        sHtmlData = ReportsUtilities.CompressHtmlText(sHtmlData)

        ' add header references
        sHtmlData = ReportsUtilities.GetHeader(UCase(Me.Session.Item("nume_institutie")), Me.Session.Item("nume_dep"), Me.divTitle2.InnerText) & "<br />" & vbCrLf & sHtmlData
        sHtmlData = ReportsUtilities.FormatHtmlDocument(sHtmlData, Me.Session.Item("nume_user"))

        Dim sName As String = String.Empty
        ' Postbacks that never got a valid stamp, such as one lost from the hidden field, get a
        ' new one so the file name stays unique.
        If Not ReportsUtilities.IsReportStamp(Me.hiddenReportStamp.Value) Then
            Me.hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
        End If
        ' The name joins the stamp and the selected page range, for example "r" + stamp +
        ' "AMANARE_(1-1000).doc".
        sName = "r" & Me.hiddenReportStamp.Value & "AMANARE_(" & Me.comboPages.SelectedItem.Text.Trim & ").doc"
        ReportsUtilities.PutStringToFile(sHtmlData, ReportsFolder & "\" & sName)

        ' Paper size and orientation come from the A3 and landscape radio buttons.
        ReportsUtilities.FormatWordDocument(ReportsFolder & "\" & sName, Me.rbA3.Checked, Me.rbLandscape.Checked, 8, 0.7)
        Me.hypDownloadDocument.NavigateUrl = ReportsURL & "\" & sName
        Me.hypDownloadDocument.Text = sName
    End Sub

    ''' <summary>
    ''' Header, footer and separator items have no data row, so only Item and AlternatingItem rows
    ''' with a DataRowView are filled.
    ''' </summary>
    Protected Sub Repeater1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles Repeater1.ItemDataBound
        If ((e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.AlternatingItem)) AndAlso Utilities.HasValue(e.Item.DataItem) AndAlso TypeOf e.Item.DataItem Is System.Data.DataRowView Then
            Dim helper As ExecutionsUtils = New ExecutionsUtils(Me)
            Dim myRowView As DataRowView
            myRowView = CType(e.Item.DataItem, DataRowView)
            Dim lblAmanareIndex As Label = CType(e.Item.FindControl("lblAmanareIndex"), Label)
            If Not IsNothing(lblAmanareIndex) Then
                ' Shown as number/year, for example "15/2023".
                lblAmanareIndex.Text = myRowView("Amanare_registry_number") & "/" & myRowView("Amanare_Year")
            End If

            Dim lblSunspensionPeriod As Label = CType(e.Item.FindControl("lblSunspensionPeriod"), Label)
            If Not IsNothing(lblSunspensionPeriod) Then
                ' Years, months and days are passed separately and formatted by the
                ' ExecutionsUtils helper.
                lblSunspensionPeriod.Text = helper.GetCaptionForPeriod(myRowView("SuspensionPeriod_Years"), myRowView("SuspensionPeriod_Months"), myRowView("SuspensionPeriod_Days"))
            Else
                lblSunspensionPeriod.Text = "-"
            End If

            Dim lblImprisonmentPeriod As Label = CType(e.Item.FindControl("lblImprisonmentPeriod"), Label)
            If Not IsNothing(lblImprisonmentPeriod) Then
                lblImprisonmentPeriod.Text = helper.GetCaptionForPeriod(myRowView("Imprisonment_Years"), myRowView("Imprisonment_Months"), myRowView("Imprisonment_Days"))
            Else
                lblImprisonmentPeriod.Text = "-"
            End If

            Dim lblPenalFine As Label = CType(e.Item.FindControl("lblPenalFine"), Label)
            If Not IsNothing(lblPenalFine) Then
                lblPenalFine.Text = helper.GetCaptionForMoneyFine(myRowView("PenalFine_Value"), myRowView("PenalFine_Currency"))
            Else
                lblPenalFine.Text = "-"
            End If
            Dim lblExecutionNumber As Label = CType(e.Item.FindControl("lblExecutionNumber"), Label)
            If Not IsNothing(lblExecutionNumber) Then
                lblExecutionNumber.Text = Utilities.GetValueAsString(myRowView("ExecutionNumber")) & "/" & myRowView("ExecutionNumberYear")
            Else
                lblExecutionNumber.Text = "-"
            End If


        End If
    End Sub

    ''' <summary>
    ''' SQL Server's convert style 103 expects dd/mm/yyyy, and the invariant culture keeps the
    ''' separator a "/" whatever the server culture is.
    ''' </summary>
    Private Function SqlDateText(ByVal value As Date) As String
        Return value.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Each condition is added to the filter list with a readable description. ResultFilter gives
    ''' the SQL and ResultText gives the text shown under the title. An empty string is returned
    ''' both when there is no condition and on invalid dates, so callers check the message instead.
    ''' </summary>
    Private Function GetFilterString() As String
        Dim oneFilter As New ReportsUtilities.clFilterList()
        oneFilter.resetList()

        ' filter date created
        If WcDateFrom.isValid() And WcDateTo.isValid() Then
            If WcDateFrom.isEmpty() And WcDateTo.isEmpty() Then
                ' do nothing 
            ElseIf Not WcDateFrom.isEmpty() And WcDateTo.isEmpty() Then
                oneFilter.add(" s_DateCreated >= convert(datetime,'" & SqlDateText(WcDateFrom.dDate) & "',103) ", "în perioada: " & WcDateFrom.sDate & " - ... ")
            ElseIf WcDateFrom.isEmpty() And Not WcDateTo.isEmpty() Then
                ' Adding 1 to the To date with "<" includes the whole To day. With To =
                ' 05/03/2024, rows created at any time on 05/03 match because they fall before
                ' 06/03 00:00.
                oneFilter.add(" s_DateCreated < convert(datetime,'" & SqlDateText(WcDateTo.dDate) & "',103) + 1 ", "în perioada: ... - " & WcDateTo.sDate & " ")
            Else ' both are not empty
                ' Equal dates are allowed and select a single day.
                If (DateTime.Compare(WcDateFrom.dDate, WcDateTo.dDate) <= 0) Then
                    oneFilter.add(" s_DateCreated >= convert(datetime,'" & SqlDateText(WcDateFrom.dDate) & "',103) and s_DateCreated < convert(datetime,'" & SqlDateText(WcDateTo.dDate) & "',103) + 1 ", "în perioada: " & WcDateFrom.sDate & " - " & WcDateTo.sDate & " ")
                Else
                    WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.From_date_must_be_before_To_date
                    Return String.Empty
                End If
            End If
        Else ' one of the dates are not correct
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Filter_dates_are_not_specified_correctly
            Return String.Empty
        End If

        ' Page_Load resets divTitle2 on each request, so the description is appended only once.
        Me.divTitle2.InnerHtml = "<b>" & Me.divTitle2.InnerHtml & "</b>" & oneFilter.ResultText
        ' Expects a clPageSessionParameters object to already be stored in session under
        ' "SessionParameters".
        CType(Session.Item("SessionParameters"), clPageSessionParameters).PRINT = True

        Dim filter As String = oneFilter.ResultFilter
        ' Limits rows to the current department when one is set. The existing filter is put in
        ' parentheses so that any OR inside it cannot escape the AND. For example, "X" becomes
        ' "(X) AND Department_ID= 5", and an empty filter becomes just "Department_ID= 5".
        If (Utilities.Department_id > 0) Then
            If (Not String.IsNullOrEmpty(filter)) Then
                filter = "(" + filter + ")"
                filter += " AND "
            End If
            filter += "Department_ID= " & Utilities.Department_id
        End If
        Return filter
    End Function
End Class
