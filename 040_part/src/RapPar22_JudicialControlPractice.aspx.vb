Imports System.IO
Imports System.Text
Imports System.Web.UI
Imports ReportsUtilities

''' <summary>
''' Shows a filtered report as an in-page preview split into pages of PAGE_SIZE rows, and writes
''' each shown page to a Word file. On the first load the typist combo is filled. btnFiltreaza_Click
''' builds the filter, loads page 1, switches panels and fills the page combo.
''' comboPages_SelectedIndexChanged loads the chosen page. Page_PreRenderComplete then exports the
''' rendered repeater whenever the preview panel is visible.
''' </summary>
Public Class RapPar22_JudicialControlPractice
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    Const RapPar_STORED_PROCEDURE As String = "RapPar22_JudicialControlPractice"
    Protected Const sNULLs As String = "<NULL>"

#Region "Global page declarations"

    ''' <summary>
    ''' Running row number shown in each row. It is set to the first row index of the page before
    ''' every DataBind, then incremented in Repeater1_ItemDataBound, because page fields start fresh
    ''' on every request.
    ''' </summary>
    Private LIST_COUNTER As Integer = 0
    Private ReportsFolder As String = String.Empty
    Private ReportsURL As String = String.Empty

    'DataSet paging declarations
    Private total_count As Integer = 0
    ''' <summary>
    ''' One-based number of the page being shown; 0 only until a filter or page change sets it.
    ''' </summary>
    Private current_page As Integer = 0
    ''' <summary>
    ''' Declared without a type, so it is an Object holding an Integer; the code wraps it in CInt
    ''' where an Integer is needed.
    ''' </summary>
    Private PAGE_SIZE = 1000


#End Region

#Region "Web Form Designer Generated Code"

    Protected WithEvents divTitle As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents WcMessagePlaceholder1 As _controls_wcMessagePlaceholder
    Protected WithEvents txtNrUnic As System.Web.UI.WebControls.TextBox
    Protected WithEvents WcDateFrom As _controls_wcDateInput
    Protected WithEvents WcDateTo As _controls_wcDateInput
    Protected WithEvents WcComboDactilograf As _controls_wcCombo
    Protected WithEvents WcDateSolFrom As _controls_wcDateInput
    Protected WithEvents WcDateSolTo As _controls_wcDateInput
    Protected WithEvents rbA4 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbA3 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbLandscape As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbPortrait As System.Web.UI.WebControls.RadioButton
    Protected WithEvents btnFiltreaza As ECRIS.Court.Controls.CourtButton
    Protected WithEvents divBasic As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divTitle2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnInapoi As System.Web.UI.WebControls.Button
    Protected WithEvents lblNumberOfPages As System.Web.UI.WebControls.Label
    Protected WithEvents lblCurrentPage As System.Web.UI.WebControls.Label
    Protected WithEvents comboPages As System.Web.UI.WebControls.DropDownList
    Protected WithEvents hypDownloadDocument As System.Web.UI.WebControls.HyperLink
    Protected WithEvents hiddenReportStamp As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Repeater1 As System.Web.UI.WebControls.Repeater
    Protected WithEvents divPreview As System.Web.UI.HtmlControls.HtmlGenericControl

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Me.Context.ApplicationInstance
        End Get
    End Property
#End Region


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.divTitle.InnerText = Resources.GlobalResources.The_Register_for_the_Evidence_of_the_Judicial_Control_Practice_at_the_level_of_courts
        Me.divTitle2.InnerText = Me.divTitle.InnerText

        Me.WcMessagePlaceholder1.ClearMessage()

        ' The physical folder receives the generated .doc files and the virtual URL builds the
        ' download link; both point at the same Templates\Reports location.
        Me.ReportsFolder = Me.ApplicationPhysicalPath + "\Templates\Reports"
        Me.ReportsURL = Me.ApplicationVirtualFolder + "/Templates/Reports"

        ' The client click disables the button against double submits and clears the message area.
        ' A disabled button is not posted with the form, so the explicit postback reference is
        ' what still raises btnFiltreaza.Click.
        btnFiltreaza.Attributes.Add("OnClick", "javascript:" & btnFiltreaza.ClientID & ".disabled=true; " & WcMessagePlaceholder1.ClientID & "_divSystemMessages.innerText = ''; " & Me.Page.ClientScript.GetPostBackEventReference(btnFiltreaza, "") & ";")

        If Not IsPostBack Then
            'citire parametru cu id-ul functiei de administrare
            Dim mConfig As New ECRIS.Court.BusinessLogic.MasterConfigController
            ' CInt throws if the configured parameter is not numeric; staff holding this function
            ' id are left out of the combo list.
            Dim iFctAdmin As Integer = CInt(mConfig.GetParameters("id_functie_admin").Valoare_str)

            'declaratii pentru combobox
            Dim strSql As String = "SELECT id_personal, nume + ' ' + prenume + ' - ' + functie AS nume_persoana FROM v_personal_informatii_complete where activ=1 AND id_functie <> " & iFctAdmin
            strSql += " order by nume_persoana asc"
            ' The default item sits at index 0, which GetFilterString treats as no typist filter.
            WcComboDactilograf.AddDefaultItem = True
            WcComboDactilograf.BindWithSql(strSql, 0)
        End If
    End Sub

    Protected Sub btnFiltreaza_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFiltreaza.Click
        ' GetFilterString reports problems only through the message placeholder. Page_Load cleared
        ' it earlier in this request, so a non-empty message here means this filter is invalid and
        ' nothing is loaded.
        Dim sFilterString As String = Me.GetFilterString()

        If Not Me.WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then
            Return
        End If

        'Se implementeaza aceasta varianta pentru afisarea preview-ului in aceiasi pagina 

        Me.current_page = 1
        Dim PageCount As Integer = 0


        ' total_count and PageCount are passed to the helper along with the page request;
        ' total_count is read afterwards to size the page label and the page combo.
        Dim dataSource As DataSet = ReportsUtilities.GetRegistryDataSet(Me.ConnectionString, RapPar_STORED_PROCEDURE, sFilterString, Me.current_page, CInt(Me.PAGE_SIZE), Me.total_count, PageCount)

        dataSource.EnforceConstraints = True
        dataSource.Namespace = "EcrisRegistry"

        ' Ceiling division: 2500 rows gives 2499 \ 1000 + 1 = 3 pages, 1000 rows gives 1, and 0
        ' rows gives -1 \ 1000 + 1 = 1 because integer division truncates toward zero.
        Me.lblNumberOfPages.Text = (Me.total_count - 1) \ Me.PAGE_SIZE + 1
        ' Page 1 starts the counter at 0, so the first row is numbered 1.
        Me.LIST_COUNTER = CInt((Me.current_page - 1) * Me.PAGE_SIZE)

        Me.Repeater1.DataSource = dataSource
        Me.Repeater1.DataBind()


        ' Making divPreview visible is also what makes Page_PreRenderComplete export a Word file
        ' on this request.
        Me.divBasic.Visible = False
        Me.divPreview.Visible = True

        ' For 2500 rows this passes 3 pages with 500 on the last. For 2000 rows it passes 3 and 0,
        ' so only two full entries are added. For 0 rows it passes 1 and 0, which leaves only the
        ' dummy entry.
        Me.FillComboboxWithPages(CInt((Me.total_count \ Me.PAGE_SIZE) + 1), CInt(Me.total_count Mod Me.PAGE_SIZE))

        ' A fresh stamp per filter run makes its file names distinct; later page changes reuse it
        ' from the hidden field.
        Me.hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
    End Sub

#Region "Repeater - Itemize data"
    ''' <summary>
    ''' Returns to the filter panel. Hiding divPreview stops the export, and binding an empty
    ''' one-table DataSet leaves the repeater with no rows to render or keep.
    ''' </summary>
    Protected Sub btnInapoi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInapoi.Click
        Me.divBasic.Visible = True
        Me.divPreview.Visible = False

        'Make Repeater volatile
        Dim ds As DataSet = New DataSet()
        ds.Tables.Add(New DataTable())

        Me.Repeater1.DataSource = ds
        Me.LIST_COUNTER = 0
        Me.Repeater1.DataBind()
    End Sub

    ''' <summary>
    ''' Exposes the shared formatter as a page member, so binding expressions can call it with a
    ''' null placeholder text such as sNULLs.
    ''' </summary>
    Protected Function FormatHelper(ByVal mydata As Object, ByVal sNullValue As String) As String
        Return ReportsUtilities.FormatHelper(mydata, sNullValue)
    End Function

#End Region

#Region "Combobox - Paging"
    ''' <summary>Makes initialization over All paging controls.</summary>
    ''' <param name="PageCount">Number of total dataset pages.</param>
    ''' <param name="LastPageItemsCount">Number of items in the last page if PageCount has a decimal part, else = 0.</param>
    Private Sub FillComboboxWithPages(ByVal PageCount As Integer, ByVal LastPageItemsCount As Integer)

        ' Cleared because each filter run rebuilds the page list from the new total.
        Me.comboPages.Items.Clear()

        Dim mItem As System.Web.UI.WebControls.ListItem
        Dim i As Integer

        'Add normal items at combobox
        For i = 1 To PageCount - 1
            ' Full pages only: with PAGE_SIZE 1000, i = 2 gives the text "1001-2000" and the value
            ' "2", which is the page number read back on selection.
            mItem = New System.Web.UI.WebControls.ListItem(((i - 1) * Me.PAGE_SIZE + 1).ToString & "-" & (i * Me.PAGE_SIZE).ToString, i.ToString)

            Me.comboPages.Items.Add(mItem)
        Next


        'Display remaing last items
        If LastPageItemsCount > 0 Then
            'Add last item which is not normal
            mItem = New System.Web.UI.WebControls.ListItem(((PageCount - 1) * Me.PAGE_SIZE + 1).ToString & "-" & ((PageCount - 1) * Me.PAGE_SIZE + 1 + LastPageItemsCount - 1).ToString, PageCount.ToString)
            ' Partial last page: PageCount 3 with 500 items gives "2001-2500" and the value "3".
            Me.comboPages.Items.Add(mItem)
        End If

        'Add a dummy item if total_count is ZERO 
        If Me.total_count = 0 Then
            ' Keeps the combo non-empty, so SelectedItem below is not Nothing when the filter
            ' matches no rows.
            mItem = New System.Web.UI.WebControls.ListItem("0-0", "0")
            Me.comboPages.Items.Add(mItem)
        End If

        ' After Clear and refill the first entry is selected, so the label reads e.g. "1
        ' [1-1000]".
        Me.lblCurrentPage.Text = CStr((Me.comboPages.SelectedIndex + 1)) & " [" & Me.comboPages.SelectedItem.Text & "]"

    End Sub

    Protected Sub comboPages_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboPages.SelectedIndexChanged
        ' The filter is rebuilt from the filter controls, which keep their posted values while
        ' divBasic is hidden, so the same criteria are applied to the new page.
        Dim sFilterString As String = Me.GetFilterString()

        If Not Me.WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then
            Return
        End If

        ' The item value is the one-based page number set in FillComboboxWithPages.
        Me.current_page = Integer.Parse(Me.comboPages.SelectedValue)
        Dim PageCount As Integer = 0


        Dim dataSource As DataSet = ReportsUtilities.GetRegistryDataSet(Me.ConnectionString, RapPar_STORED_PROCEDURE, sFilterString, Me.current_page, CInt(Me.PAGE_SIZE), Me.total_count, PageCount)

        dataSource.EnforceConstraints = True
        dataSource.Namespace = "EcrisRegistry"

        ' Page 3 with PAGE_SIZE 1000 starts the counter at 2000, so rows are numbered from 2001.
        ' The combo itself is not refilled here; it keeps the items built when the filter ran.
        Me.LIST_COUNTER = CInt(((Me.current_page - 1) * Me.PAGE_SIZE))

        Me.Repeater1.DataSource = dataSource
        Me.Repeater1.DataBind()


        'Afisam selected combo item
        Me.lblCurrentPage.Text = CStr((Me.comboPages.SelectedIndex + 1)) & " [" & Me.comboPages.SelectedItem.Text & "]"

    End Sub
#End Region

#Region "Export Report to MS Word"
    Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRenderComplete
        ' Runs after all control events, so the export reflects whichever page the click or page
        ' change just bound.
        If Not Me.divPreview.Visible Then Return

        'Clear old files and prepare the new set of files
        ReportsUtilities.ClearOldTempFiles(Me.ReportsFolder)

        Dim sb As New StringBuilder
        Dim sw As New StringWriter(sb)
        Dim hw As New HtmlTextWriter(sw)


        ' Renders only the repeater into a string instead of the response; the result becomes the
        ' body of the Word document.
        Me.Repeater1.RenderControl(hw)
        ' The rendered markup is then compressed, prefixed with a header built from the session
        ' institution, department and divTitle2, and wrapped by FormatHtmlDocument with the
        ' session user name.
        Dim html_body As String = hw.InnerWriter.ToString()
        'eliminating non-required chars from html body 
        html_body = ReportsUtilities.CompressHtmlText(html_body)

        '------------------------------------------------------------------------
        'Normalisation
        '------------------------------------------------------------------------
        html_body = ReportsUtilities.GetHeader(UCase(Me.Session("nume_institutie")), Me.Session("nume_dep"), Me.divTitle2.InnerText) + "<br />" & vbCrLf & html_body
        '------------------------------------------------------------------------
        'Disclaimer
        '------------------------------------------------------------------------
        html_body = ReportsUtilities.FormatHtmlDocument(html_body, Me.Session("nume_user"))

        Dim fileName As String = String.Empty

        ' The stamp comes back from the browser in a hidden field. When IsReportStamp rejects it,
        ' a new one is made before it becomes part of a file name.
        If Not ReportsUtilities.IsReportStamp(Me.hiddenReportStamp.Value) Then
            Me.hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
        End If
        ' One file per filter run and page range: stamp S on page "1001-2000" gives
        ' "rSRapPar22_JudicialControlPractice_(1001-2000).doc".
        fileName = "r" + Me.hiddenReportStamp.Value + "RapPar22_JudicialControlPractice_(" + Me.comboPages.SelectedItem.Text.Trim() + ").doc"
        ReportsUtilities.PutStringToFile(html_body, Me.ReportsFolder + "\" + fileName)

        ' The A3 and landscape radio buttons choose paper size and orientation; when they are
        ' unchecked the A4 and portrait choices apply. The last two numbers are passed through
        ' unchanged.
        ReportsUtilities.FormatWordDocument(Me.ReportsFolder + "\" + fileName, Me.rbA3.Checked, Me.rbLandscape.Checked, 8, 0.7)

        'create link to file
        Me.hypDownloadDocument.NavigateUrl = Me.ReportsURL & "\" + fileName
        ' The link shows the bare file name while pointing under ReportsURL.
        Me.hypDownloadDocument.Text = fileName

    End Sub

    ''' <summary>
    ''' Numbers data rows only; header, footer and separator items are skipped so they do not
    ''' advance the counter.
    ''' </summary>
    Protected Overloads Sub Repeater1_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles Repeater1.ItemDataBound
        Dim lblID As System.Web.UI.WebControls.Label

        'verificam daca itemul afisat in control este de tip DataItem sau Header/Footer
        If (e.Item.ItemType = System.Web.UI.WebControls.ListItemType.Item Or _
                e.Item.ItemType = System.Web.UI.WebControls.ListItemType.AlternatingItem) Then
            LIST_COUNTER = LIST_COUNTER + 1

            'Construim link-ul
            Dim lblNrCrt As System.Web.UI.WebControls.Label = CType(e.Item.FindControl("lblNrCrt"), System.Web.UI.WebControls.Label)
            ' Continues from the page offset set before DataBind, e.g. "2001." for the first row
            ' of page 3.
            lblNrCrt.Text = (CStr(LIST_COUNTER)) + "."

            lblID = CType(e.Item.FindControl("lblID"), System.Web.UI.WebControls.Label)
            Dim link_id As String = lblID.Text.ToString
        End If
    End Sub
#End Region

#Region "Filtering functions"
    ''' <summary>
    ''' Creaza o expresia SQL de Where si o functie pentru afisarea lui
    ''' </summary>
    Private Function GetFilterString() As String
        ' Each criterion is added to the list as a pair: an SQL condition and a display text.
        ' ResultFilter and ResultText return the combined forms. Any date error sets the
        ' placeholder message and returns an empty string, which callers detect through the
        ' message rather than the return value.
        Dim sResult As String = String.Empty

        'definim un array in care calculam independent filtrele 
        Dim lst As New ReportsUtilities.clFilterList
        lst.resetList()

        '---------------------------------------------------------------------
        'DATA Filter
        '---------------------------------------------------------------------
        If Me.WcDateFrom.isValid() And Me.WcDateTo.isValid() Then
            ' Both dates empty means no condition on B.data. Style 103 in CONVERT reads the dates
            ' as dd/mm/yyyy.
            If Me.WcDateFrom.isEmpty() And Me.WcDateTo.isEmpty() Then
            ElseIf Not Me.WcDateFrom.isEmpty() And Me.WcDateTo.isEmpty() Then
                lst.add(" B.data >= convert(datetime,'" + Me.WcDateFrom.sDate + "',103) ", "Data dosarului în perioada: " + Me.WcDateFrom.sDate + " - ... ")
            ElseIf Me.WcDateFrom.isEmpty() And Not Me.WcDateTo.isEmpty() Then
                ' Comparing with "< To + 1" keeps rows at any time of day on the To date itself,
                ' not just those at midnight.
                lst.add(" B.data < convert(datetime,'" + Me.WcDateTo.sDate + "',103) + 1 ", "Data dosarului în perioada: ... - " + Me.WcDateTo.sDate + " ")
            Else
                ' The parsed dates are compared, not the dd/mm/yyyy strings, which would not sort
                ' chronologically.
                If Me.WcDateFrom.dDate <= Me.WcDateTo.dDate Then
                    lst.add(" B.data >= convert(datetime,'" + Me.WcDateFrom.sDate + "',103) and B.data < convert(datetime,'" + Me.WcDateTo.sDate + "',103) + 1 ", "Data dosarului în perioada: " + Me.WcDateFrom.sDate + " - " + Me.WcDateTo.sDate + " ")
                Else
                    Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.From_date_must_be_before_To_date
                    Return String.Empty
                End If
            End If
        Else
            Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Filter_dates_are_not_specified_correctly
            Return String.Empty
        End If

        '----------------------------------------------------------------------
        'NR. UNIC
        '----------------------------------------------------------------------
        If Me.txtNrUnic.Text.Trim().Length > 0 Then
            ' Single quotes are doubled for the SQL literal and the trailing % makes a prefix
            ' match; the display text is HTML-encoded because it ends up in divTitle2.InnerHtml.
            lst.add(" B.numar_national like '" + Me.txtNrUnic.Text.Trim().Replace("'", "''") + "%'", "Număr unic dosar: " + Server.HtmlEncode(Me.txtNrUnic.Text.Trim()))
        End If

        '---------------------------------------------------------------------
        'DATA Filter - dataprimirii
        '---------------------------------------------------------------------
        If Me.WcDateSolFrom.isValid() And Me.WcDateSolTo.isValid() Then
            ' The same four cases as the case date, applied to the solution received date with the
            ' same inclusive end-day rule.
            If Me.WcDateSolFrom.isEmpty() And Me.WcDateSolTo.isEmpty() Then
            ElseIf Not Me.WcDateSolFrom.isEmpty() And Me.WcDateSolTo.isEmpty() Then
                lst.add(" sol.d_received_date >= convert(datetime,'" + Me.WcDateSolFrom.sDate + "',103) ", "Data primirii soluţiei în perioada: " + Me.WcDateSolFrom.sDate + " - ... ")
            ElseIf Me.WcDateSolFrom.isEmpty() And Not Me.WcDateSolTo.isEmpty() Then
                lst.add(" sol.d_received_date < convert(datetime,'" + Me.WcDateSolTo.sDate + "',103) + 1 ", "Data primirii soluţiei în perioada: ... - " + Me.WcDateSolTo.sDate + " ")
            Else
                If Me.WcDateSolFrom.dDate <= Me.WcDateSolTo.dDate Then
                    lst.add(" sol.d_received_date >= convert(datetime,'" + Me.WcDateSolFrom.sDate + "',103) and sol.d_received_date < convert(datetime,'" + Me.WcDateSolTo.sDate + "',103) + 1 ", "Data primirii soluţiei în perioada: " + Me.WcDateSolFrom.sDate + " - " + Me.WcDateSolTo.sDate + " ")
                Else
                    Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.From_date_must_be_before_To_date
                    Return String.Empty
                End If
            End If
        Else
            Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Filter_dates_are_not_specified_correctly
            Return String.Empty
        End If


        '---------------------------------------------------------------------
        ' Dactilografiat
        '---------------------------------------------------------------------
        If Me.WcComboDactilograf.combo.SelectedIndex > 0 Then
            ' Index 0 is the default item and adds no condition; any other index filters on the
            ' id_personal value bound in Page_Load.
            lst.add(" A.id_personal_redactare = " & Me.WcComboDactilograf.combo.SelectedValue, "Redactat de: " + Server.HtmlEncode(Me.WcComboDactilograf.combo.SelectedItem.Text))
        End If

        '---------------------------------------------------------------------
        'Preluam elementele slectate pentru afisare in antet
        '---------------------------------------------------------------------
        Me.divTitle2.InnerHtml = "<b>" & Me.divTitle2.InnerHtml & "</b>" & lst.ResultText
        ' Page_Load resets divTitle2 to the plain title on every request, so the bold title plus
        ' criteria text is never appended twice. The session must already hold a
        ' clPageSessionParameters under "SessionParameters", or DirectCast throws.
        DirectCast(Session("SessionParameters"), clPageSessionParameters).PRINT = True
        sResult = lst.ResultFilter

        Return sResult
    End Function

#End Region

End Class
