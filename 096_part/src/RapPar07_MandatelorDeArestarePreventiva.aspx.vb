' Serves a court registry report of preventive measures, filtered by a date range. A filter click
' validates the dates, builds an SQL condition and loads the first page of rows from a stored
' procedure. It then swaps the filter form for the preview and fills a combo box with row ranges,
' and picking a range reloads that page with the same filter. After every request that ends with
' the preview visible, Page_PreRenderComplete renders the bound repeater to HTML, saves it as a
' Word file named with a per-run stamp and links it for download.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class RapPar07_MandatelorDeArestarePreventiva
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Procedure name passed to the data call on both a new filter and a page change, so both fetch
    ''' from the same source.
    ''' </summary>
    Private Const RapPar_STORED_PROCEDURE As String = "RapPar07_MandatelorDeArestarePreventiva"

    ''' <summary>
    ''' Protected, like FormatHelper, so the page markup can reach it.
    ''' </summary>
    Protected Const sNULLs As String = "<NULL>"


#Region " Page events / Page controllers "

    ''' <summary>
    ''' Running row number shared between the load handlers, which set its starting offset, and
    ''' Repeater1_ItemDataBound, which increments it per row.
    ''' </summary>
    Private LIST_COUNTER As Integer = 0
    Private ReportsFolder As String = String.Empty
    Private ReportsURL As String = String.Empty

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        divTitle.InnerText = "Registrul măsurilor de prevenire luate în cursul judecăţii (fond)"
        divTitle2.InnerText = divTitle.InnerText

        WcMessagePlaceholder1.ClearMessage()
        ReportsFolder = ApplicationPhysicalPath + "\Templates\Reports"
        ReportsURL = ApplicationVirtualFolder + "/Templates/Reports"


        ' The button disables itself on the client so it cannot be clicked twice, which would stop
        ' it posting on its own, so the script calls the postback reference explicitly. It also
        ' empties the message area first.
        btnFiltreaza.Attributes.Add("OnClick", "javascript:" & btnFiltreaza.ClientID & ".disabled=true; " & WcMessagePlaceholder1.ClientID & "_divSystemMessages.innerText = ''; " & Page.ClientScript.GetPostBackEventReference(btnFiltreaza, "") & ";")

    End Sub


    Private total_count As Integer = 0
    Private current_page As Integer = 0
    Private PAGE_SIZE = 1000


    Protected Sub btnFiltreaza_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFiltreaza.Click

        Dim myFilter As String = GetFilterString()

        ' GetFilterString reports bad dates only through the message placeholder. That placeholder
        ' is cleared in Page_Load, so a message here can only come from this request's filter.
        If Not WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then
            Exit Sub
        End If

        current_page = 1
        Dim vTotalSums As Integer = 0
        Dim ds As DataSet = ReportsUtilities.GetRegistryDataSet(ConnectionString, RapPar_STORED_PROCEDURE, myFilter, current_page, PAGE_SIZE, total_count, vTotalSums)
        ds.EnforceConstraints = True
        ds.Namespace = "EcrisRegistry"
        ' Rounded up: 2,500 rows give 3 pages, 2,000 rows give 2, and no rows still show 1.
        lblNumberOfPages.Text = (total_count - 1) \ PAGE_SIZE + 1 'nr de pag

        ' Numbering continues across pages: on page 3 the offset is 2000, so the first row shows
        ' "2001.".
        LIST_COUNTER = (current_page - 1) * PAGE_SIZE

        Repeater1.DataSource = ds
        Repeater1.DataBind()

        divBasic.Visible = False
        divPreview.Visible = True

        ' With 2,500 rows this passes 3 and 500, giving 1-1000, 1001-2000 and 2001-2500. With
        ' 2,000 rows it passes 3 and 0, giving only the two full ranges. With 0 rows it passes 1
        ' and 0, leaving only the "0-0" item.
        FillComboboxWithPages(total_count \ PAGE_SIZE + 1, total_count Mod PAGE_SIZE)

        ' A random number; the hidden field keeps the stamp across page changes so every page of
        ' one filter run shares it.
        Me.hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()

    End Sub


    ''' <summary>
    ''' Shows the filter form again and binds an empty table so the repeater renders no rows. With
    ''' the preview hidden, no Word file is produced on this request.
    ''' </summary>
    Protected Sub btnInapoi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInapoi.Click

        divBasic.Visible = True
        divPreview.Visible = False

        Dim ds As DataSet = New DataSet
        ds.Tables.Add(New DataTable)
        Repeater1.DataSource = ds

        LIST_COUNTER = 0
        Repeater1.DataBind()

    End Sub

    Protected Function FormatHelper(ByVal mydata As Object, ByVal sNullValue As String) As String
        Return ReportsUtilities.FormatHelper(mydata, sNullValue)
    End Function


#End Region

#Region "Combo Box stuff"

    ''' <summary>
    ''' The loop adds PageCount - 1 full ranges of PAGE_SIZE rows, and a partial last range is added
    ''' only when LastPageItemsCount is above zero.
    ''' </summary>
    Private Sub FillComboboxWithPages(ByVal PageCount As Integer, ByVal LastPageItemsCount As Integer)

        comboPages.Items.Clear()

        For i As Integer = 1 To PageCount - 1
            Dim li As New System.Web.UI.WebControls.ListItem(((i - 1) * PAGE_SIZE + 1).ToString & "-" & (i * PAGE_SIZE).ToString, i.ToString)
            comboPages.Items.Add(li)
        Next i
        If LastPageItemsCount > 0 Then
            Dim li As New System.Web.UI.WebControls.ListItem(((PageCount - 1) * PAGE_SIZE + 1).ToString & "-" & ((PageCount - 1) * PAGE_SIZE + 1 + LastPageItemsCount - 1).ToString, PageCount.ToString)
            comboPages.Items.Add(li)
        End If

        'CHANGE Nov 8 -- IF NO RESULTS TO BE DISPLAYED -- SHOW ON COMBOBOX "FROM 0 - 0"
        If total_count = 0 Then
            Dim li As New System.Web.UI.WebControls.ListItem("0-0", "0")
            comboPages.Items.Add(li)
        End If

        ' The label shows the position of the selected item and its range text.
        lblCurrentPage.Text = (comboPages.SelectedIndex + 1) & " [" & comboPages.SelectedItem.Text & "]"

    End Sub

    Protected Sub comboPages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboPages.SelectedIndexChanged

        Dim myFilter As String = GetFilterString()

        If Not WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then
            Exit Sub
        End If

        ' The combo's value is the page number, and its items survive the postback, so they are
        ' not rebuilt here.
        current_page = Integer.Parse(comboPages.SelectedValue)
        Dim vTotalSums As Integer = 0
        Dim ds As DataSet = ReportsUtilities.GetRegistryDataSet(ConnectionString, RapPar_STORED_PROCEDURE, myFilter, current_page, PAGE_SIZE, total_count, vTotalSums)

        ds.EnforceConstraints = True
        ds.Namespace = "EcrisRegistry"

        LIST_COUNTER = (current_page - 1) * PAGE_SIZE

        Repeater1.DataSource = ds
        Repeater1.DataBind()

        lblCurrentPage.Text = (comboPages.SelectedIndex + 1) & _
                              " [" & comboPages.SelectedItem.Text & "]"
    End Sub

#End Region

#Region "Report generation (Word Document)"

    Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRenderComplete

        ' Runs late in every request, so the file always matches the page that is currently bound.
        If Not divPreview.Visible Then
            Exit Sub
        End If

        ' Old temporary reports are removed before a new one is written to the same folder.
        ReportsUtilities.ClearOldTempFiles(ReportsFolder)


        Dim sb As New System.Text.StringBuilder

        Dim myWriter As New HtmlTextWriter(New System.IO.StringWriter(sb))
        ' Renders only the repeater's output into the string builder, not the whole page.
        Repeater1.RenderControl(myWriter)

        Dim myStr As String = myWriter.InnerWriter.ToString()

        myStr = ReportsUtilities.CompressHtmlText(myStr)

        ' The header uses the institution name in upper case, the department and divTitle2, which
        ' by now also carries the filter description.
        myStr = ReportsUtilities.GetHeader(UCase(Session("nume_institutie")), Session("nume_dep"), Me.divTitle2.InnerText) & "<br />" + vbCrLf & myStr
        myStr = ReportsUtilities.FormatHtmlDocument(myStr, Session("nume_user"))

        Dim myFileName As String = String.Empty

        ' A missing or invalid stamp is replaced, so the file name always has one.
        If Not ReportsUtilities.IsReportStamp(Me.hiddenReportStamp.Value) Then
            Me.hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
        End If

        ' Each page of a run gives its own file, for example "r" + stamp +
        ' "RapPar07_MandatelorDeArestarePreventiva_(1001-2000).doc".
        myFileName = "r" & Me.hiddenReportStamp.Value & "RapPar07_" & "MandatelorDeArestarePreventiva_" & "(" & comboPages.SelectedItem.Text.Trim() & ")" & ".doc"

        ReportsUtilities.PutStringToFile(myStr, ReportsFolder & "\" & myFileName)

        ' The two radio buttons choose A3 paper and landscape orientation.
        ReportsUtilities.FormatWordDocument(ReportsFolder & "\" & myFileName,
                                rbA3.Checked,
                                rbLandscape.Checked,
                                8, 0.7)

        hypDownloadDocument.NavigateUrl = ReportsURL & "\" & myFileName
        hypDownloadDocument.Text = myFileName

    End Sub

#End Region


#Region " Repeater1 item bounded controller "

    Protected Sub Repeater1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles Repeater1.ItemDataBound

        ' Header, footer and separator items are skipped, so only data rows are numbered.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' counter
            LIST_COUNTER += 1
            CType(e.Item.FindControl("lblNrCrt"), Label).Text = LIST_COUNTER & "."
            Dim myID As String = CType(e.Item.FindControl("lblID"), Label).Text.ToString

        End If
    End Sub

#End Region

#Region "Filtering options "

    ''' <summary>
    ''' Returns the SQL condition for the stored procedure. On bad dates it sets an error message
    ''' and returns an empty string.
    ''' </summary>
    Private Function GetFilterString() As String

        Dim myRegFilter As New ReportsUtilities.clFilterList

        myRegFilter.resetList()

        ' Both date controls must be valid; two empty dates mean no condition at all.
        If WcDateFrom.isValid And WcDateTo.isValid Then
            If WcDateFrom.isEmpty And WcDateTo.isEmpty Then
                ' no filter options are selected
            ElseIf Not WcDateFrom.isEmpty And WcDateTo.isEmpty Then
                myRegFilter.add(" DateOfInchiere >= convert(datetime,'" & WcDateFrom.dDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "',103) ", "în perioada: " & WcDateFrom.sDate & " - ... ")
            ElseIf WcDateFrom.isEmpty And Not WcDateTo.isEmpty Then
                ' SQL Server style 103 reads dd/mm/yyyy. Adding one day to the To date keeps that
                ' whole day: for day D the rows kept are those before midnight ending D.
                myRegFilter.add(" DateOfInchiere < convert(datetime,'" & WcDateTo.dDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "',103) + 1 ", "în perioada: ... - " & WcDateTo.sDate & " ")
            ElseIf WcDateFrom.dDate <= WcDateTo.dDate Then
                myRegFilter.add(" DateOfInchiere >= convert(datetime,'" & WcDateFrom.dDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "',103) and DateOfInchiere < convert(datetime,'" & WcDateTo.dDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "',103) + 1 ", "în perioada: " & WcDateFrom.sDate & " - " & WcDateTo.sDate & " ")
            Else
                WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.From_date_must_be_before_To_date
                Return String.Empty
            End If

        Else
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Filter_dates_are_not_specified_correctly

            Return String.Empty
        End If

        ' Page_Load resets divTitle2 from divTitle on each request, so the bold wrapping and
        ' filter text do not pile up across postbacks.
        divTitle2.InnerHtml = "<b>" & divTitle2.InnerHtml & "</b>" & myRegFilter.ResultText
        ' The print flag on the session parameters is set only once a filter has passed
        ' validation.
        CType(Session("SessionParameters"), clPageSessionParameters).PRINT = True

        Return myRegFilter.ResultFilter

    End Function

#End Region

End Class
