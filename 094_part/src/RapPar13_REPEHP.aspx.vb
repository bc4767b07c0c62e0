Imports System.Text
Imports System.IO
Imports System.IO.Compression
Imports System.Globalization
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data

Imports ECRIS.Controls
Imports ECRIS.Court.Controls

''' <summary>
''' Serves a filter form and a preview panel for the penal executions registry. The page loads rows
''' one page at a time through ReportsUtilities.GetRegistryDataSet, binds them to Repeater1 and
''' enriches each item with further queries. While the preview is visible, every request also writes
''' the rendered repeater to a .doc file under Templates/Reports and links it for download.
''' </summary>
Public Class RapPar13_REPEHP
    Inherits CommonPage

    Protected WithEvents divTitle As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents WcMessagePlaceholder1 As _controls_wcMessagePlaceholder
    Protected WithEvents WcComboExecutionsRegistryBooks As _controls_wcCombo
    Protected WithEvents WcDateFrom As _controls_wcDateInput
    Protected WithEvents WcDateTo As _controls_wcDateInput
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
    ''' <summary>
    ''' Each item's text is a row range such as "1001-2000" and its value is the page number, which
    ''' comboPages_SelectedIndexChanged parses back into current_page.
    ''' </summary>
    Protected WithEvents comboPages As System.Web.UI.WebControls.DropDownList
    Protected WithEvents hypDownloadDocument As System.Web.UI.WebControls.HyperLink
    ''' <summary>
    ''' Holds the stamp that names the generated document. It survives postbacks, so page changes
    ''' after one filter reuse the same stamp and the file names differ only by page range.
    ''' </summary>
    Protected WithEvents hiddenReportStamp As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Repeater1 As System.Web.UI.WebControls.Repeater
    Protected WithEvents divPreview As System.Web.UI.HtmlControls.HtmlGenericControl

#Region "Declarations"
    ''' <summary>
    ''' Stored procedure name passed to ReportsUtilities.GetRegistryDataSet by both the filter
    ''' button and the page selector, so the two paths query the same report.
    ''' </summary>
    Const RapPar_STORED_PROCEDURE As String = "RapPar13_REPEHP"

    Protected Const sNULLs As String = "<NULL>"

    ''' <summary>
    ''' Absolute position of the item being bound. Each bind sets it to the offset of the page's
    ''' first row, and Repeater1_ItemDataBound adds one per data item. For example, page 3 with 1000
    ''' rows per page starts at 2000, so its first item gets 2001.
    ''' </summary>
    Dim LIST_COUNTER As Integer = 0

    ''' <summary>
    ''' Both are rebuilt in every Page_Load. The folder is the physical path where PreRenderComplete
    ''' writes and cleans files, and the URL is the virtual path used for the download link.
    ''' </summary>
    Private ReportsFolder As String = String.Empty, ReportsURL As String = String.Empty

    ''' <summary>
    ''' Page fields start again at zero on every request. total_count is passed to
    ''' GetRegistryDataSet and read afterwards for the page count. current_page is set by whichever
    ''' handler runs.
    ''' </summary>
    Private total_count As Integer = 0, current_page As Integer = 0

    ''' <summary>
    ''' Rows per page. It drives the data call, the LIST_COUNTER offset, the page count label and
    ''' the ranges shown in comboPages.
    ''' </summary>
    Private PAGE_SIZE = 1000

    ''' <summary>
    ''' Gives typed access to the request's profile object through a cast of Context.Profile.
    ''' </summary>
    Protected Overloads ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    ''' <summary>
    ''' Gives typed access to the application object through a cast to the site's global_asax class.
    ''' </summary>
    Protected Overloads ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Runs on every request, before the click and selection handlers. Both titles are reset to the
    ''' plain text each time, so the filter description that GetFilterString appends to divTitle2
    ''' appears only once instead of piling up across postbacks.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        divTitle.InnerText = "Registrul de evidenţă şi punere în executare a hotărârilor penale"
        divTitle2.InnerText = divTitle.InnerText

        ' Clearing the message here means the MessageText checks in the handlers see only errors
        ' raised by GetFilterString during this request.
        WcMessagePlaceholder1.ClearMessage()

        ' Computed per request because fields are not kept between requests, and PreRenderComplete
        ' needs both paths.
        ReportsFolder = Me.ApplicationPhysicalPath & "\Templates\Reports"
        ReportsURL = Me.ApplicationVirtualFolder & "/Templates/Reports"

        ' The client script disables the button against double submission and clears the message
        ' div. A disabled button does not post itself, so the script then triggers the postback
        ' explicitly through the generated postback reference.
        btnFiltreaza.Attributes.Add("OnClick", "javascript:" & btnFiltreaza.ClientID & ".disabled=true; " & WcMessagePlaceholder1.ClientID & "_divSystemMessages.innerText = ''; " & Me.Page.ClientScript.GetPostBackEventReference(btnFiltreaza, "") & ";")
        ' The book list is bound only on the first load and is kept by view state afterwards. The
        ' default item sits at index 0, which GetFilterString treats as no book filter.
        If Not IsPostBack Then
            WcComboExecutionsRegistryBooks.AddDefaultItem = True
            WcComboExecutionsRegistryBooks.BindWithSql("SELECT ID, Name, activ FROM v_N_Executions_RegistryBooks NOLOCK WHERE activ = 1 ORDER BY ID", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Starts a new report. It validates and builds the filter, loads page 1, shows the preview
    ''' panel, rebuilds the page list and issues a new report stamp. PreRenderComplete then writes
    ''' the file.
    ''' </summary>
    Protected Sub btnFiltreaza_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFiltreaza.Click
        Dim sFilterString As String = GetFilterString()

        ' GetFilterString reports problems through the message placeholder rather than its return
        ' value, so a non-empty message means the filter is invalid and nothing is loaded.
        If Not WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then
            Exit Sub
        End If

        ' A new filter always restarts at the first page.
        current_page = 1

        Dim temp_total_count As Integer = 0
        Dim ds As DataSet, LastPageItemsCount As Integer

        ds = ReportsUtilities.GetRegistryDataSet(Me.ConnectionString, RapPar_STORED_PROCEDURE, sFilterString,
                                          current_page, PAGE_SIZE, total_count, temp_total_count)

        ds.EnforceConstraints = True
        ds.Namespace = "EcrisRegistry"

        ' Ceiling division. For 2500 rows, 2499 \ 1000 + 1 = 3. For 2000 rows it gives 2. For 0
        ' rows, -1 \ 1000 truncates to 0, so the label shows 1.
        lblNumberOfPages.Text = (total_count - 1) \ PAGE_SIZE + 1
        ' Page 1 gives an offset of 0, so the first bound item is numbered 1.
        LIST_COUNTER = (current_page - 1) * PAGE_SIZE

        Repeater1.DataSource = ds
        Repeater1.DataBind()

        divBasic.Visible = False
        divPreview.Visible = True

        ' Rows on a partial last page. For 2500 it is 500, and for exact multiples such as 2000 it
        ' is 0, which tells FillComboboxWithPages to add no partial range.
        LastPageItemsCount = total_count Mod PAGE_SIZE

        ' Passes total_count \ PAGE_SIZE + 1, one more than the number of full pages. For 2000
        ' rows that is 3, yet only two full ranges are listed because the remainder is 0.
        FillComboboxWithPages(total_count \ PAGE_SIZE + 1, LastPageItemsCount)

        ' A fresh stamp per filter run keeps this run's documents apart from earlier ones in the
        ' shared reports folder.
        hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()

    End Sub

    ''' <summary>
    ''' Returns to the filter form. Hiding divPreview also stops PreRenderComplete from writing a
    ''' document on this request.
    ''' </summary>
    Protected Sub btnInapoi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInapoi.Click
        divBasic.Visible = True
        divPreview.Visible = False
        ' Binding an empty table drops the previous rows from the repeater, so they are not
        ' carried in its state or shown again.
        Dim dtsEmpty As New DataSet
        dtsEmpty.Tables.Add(New DataTable)
        Repeater1.DataSource = dtsEmpty
        LIST_COUNTER = 0
        Repeater1.DataBind()
    End Sub

    ''' <summary>
    ''' Rebuilds the page selector from the counts computed in btnFiltreaza_Click. It reads the
    ''' total_count field, so it must run after GetRegistryDataSet in the same request.
    ''' </summary>
    Private Sub FillComboboxWithPages(ByVal PageCount As Integer, ByVal LastPageItemsCount As Integer)
        comboPages.Items.Clear()
        Dim liTemp As ListItem
        Dim i As Integer
        ' Lists the full pages only. With PageCount 3 this adds "1-1000" and "2001-2000"-style
        ' ranges for i = 1 and 2, namely "1-1000" and "1001-2000".
        For i = 1 To PageCount - 1
            liTemp = New ListItem(((i - 1) * PAGE_SIZE + 1).ToString() & "-" & (i * PAGE_SIZE).ToString(), i.ToString())
            comboPages.Items.Add(liTemp)
        Next i
        ' Adds the partial last page. For 2500 rows, PageCount is 3 and LastPageItemsCount is 500,
        ' giving "2001-2500" with value "3".
        If LastPageItemsCount > 0 Then
            liTemp = New ListItem(((PageCount - 1) * PAGE_SIZE + 1).ToString() & "-" & ((PageCount - 1) * PAGE_SIZE + 1 + LastPageItemsCount - 1).ToString(), PageCount.ToString())
            comboPages.Items.Add(liTemp)
        End If
        ' With no rows the earlier branches add nothing, so a "0-0" item is added. Together these
        ' cases leave at least one item for any non-negative count, which the SelectedItem access
        ' below relies on.
        If total_count = 0 Then
            liTemp = New ListItem("0-0", "0")
            comboPages.Items.Add(liTemp)
        End If
        ' After the list is rebuilt the first item is selected, so this shows text such as "1
        ' [1-1000]".
        lblCurrentPage.Text = CStr(comboPages.SelectedIndex + 1) & " [" & comboPages.SelectedItem.Text & "]"
    End Sub

    ''' <summary>
    ''' Loads another page for the same report. The filter is rebuilt from the form controls, whose
    ''' values persist through view state while the form is hidden. The page list is not rebuilt, so
    ''' its ranges stay as computed when the filter was applied.
    ''' </summary>
    Protected Sub comboPages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboPages.SelectedIndexChanged
        Dim sFilterString As String = GetFilterString()

        If Not WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then
            Exit Sub
        End If

        ' The selected item's value is the page number stored by FillComboboxWithPages.
        current_page = Integer.Parse(comboPages.SelectedValue)

        Dim temp_total_count As Integer = 0

        Dim ds As DataSet
        ds = ReportsUtilities.GetRegistryDataSet(Me.ConnectionString, RapPar_STORED_PROCEDURE,
                                          sFilterString, current_page, PAGE_SIZE, total_count, temp_total_count)

        ds.EnforceConstraints = True
        ds.Namespace = "EcrisRegistry"

        ' Offset of the chosen page, for example page 2 gives 1000, so its first item is numbered
        ' 1001.
        LIST_COUNTER = (current_page - 1) * PAGE_SIZE
        Repeater1.DataSource = ds
        Repeater1.DataBind()
        lblCurrentPage.Text = CStr(comboPages.SelectedIndex + 1) & " [" & comboPages.SelectedItem.Text & "]"
    End Sub

    ''' <summary>
    ''' Runs after all event handlers, so it captures the repeater exactly as bound for this
    ''' request. It fires on every request while the preview is shown, including page changes, and
    ''' each time writes a new document for the current page.
    ''' </summary>
    Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRenderComplete
        If divPreview.Visible Then

            ' Old temporary report files are cleared before a new one is written into the same
            ' folder.
            ReportsUtilities.ClearOldTempFiles(ReportsFolder)

            '        CONSERVING THE HTML CODE

            Dim output As New StringBuilder()
            Dim sHtml As String, sDocument As String, w As New HtmlTextWriter(New StringWriter(output))

            ' Renders only the repeater into a string builder, not the whole page, so the document
            ' contains just the registry rows.
            Repeater1.RenderControl(w)

            sHtml = w.InnerWriter.ToString()
            sHtml = ReportsUtilities.CompressHtmlText(sHtml)

            ' Prepends a header built from the institution name (upper-cased), the department and
            ' the title with its filter description, all taken from session and the page.
            sHtml = ReportsUtilities.GetHeader(UCase(Session("nume_institutie")), Session("nume_dep"), divTitle2.InnerText) & "<br />" & vbCrLf & sHtml

            sHtml = ReportsUtilities.FormatHtmlDocument(sHtml, Session("nume_user"))

            sDocument = String.Empty
            ' The hidden field comes back from the browser, so a missing or malformed stamp is
            ' replaced before it goes into a file name.
            If Not ReportsUtilities.IsReportStamp(hiddenReportStamp.Value) Then
                hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
            End If
            ' The name combines the stamp, the report name and the selected page range. For
            ' example, page two of a run yields a name ending in
            ' "RapPar13_REPEHP_(1001-2000).doc".
            sDocument = ("r" & hiddenReportStamp.Value & "RapPar13_REPEHP_(" & comboPages.SelectedItem.Text.Trim() & ").doc")

            ReportsUtilities.PutStringToFile(sHtml, ReportsFolder & "\" & sDocument)
            ' Applies the page size and orientation chosen on the form: A3 when rbA3 is checked
            ' and landscape when rbLandscape is checked.
            ReportsUtilities.FormatWordDocument(ReportsFolder & "\" & sDocument, rbA3.Checked, rbLandscape.Checked, 7, 0.3)

            hypDownloadDocument.NavigateUrl = ReportsURL & "\" & sDocument
            hypDownloadDocument.Text = sDocument
        End If
    End Sub

    ''' <summary>
    ''' Fills the per-row cells that need extra queries. It runs after each item's own binding
    ''' expressions, so the hidden labels read here already hold the row's values.
    ''' </summary>
    Protected Sub Repeater1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles Repeater1.ItemDataBound
        Dim dossierid As String, nationalNo As String, executionid As String, CH1 As String, CH2 As String, CH3 As String

        ' Header, footer and separator items are skipped, so LIST_COUNTER counts only data rows.
        If e.Item.ItemType = ListItemType.Item Or _
           e.Item.ItemType = ListItemType.AlternatingItem Then
            LIST_COUNTER = LIST_COUNTER + 1
            ' Converting through CLng and back turns the label text into a canonical number string
            ' and fails for non-numeric text before any query is built.
            executionid = CStr(CLng(CType(e.Item.FindControl("lblExecutionID"), Label).Text))
            nationalNo = CType(e.Item.FindControl("lblNumarNational"), Label).Text.ToString

            dossierid = CType(e.Item.FindControl("lblDossier_ID"), Label).Text.ToString
            CH1 = String.Empty
            CH2 = String.Empty
            CH3 = String.Empty
            ' Each row issues its own query here and another in GetDossierTransferDate, so the
            ' cost grows with the page size.
            Me.ComunicareaHotarari(CLng(executionid), CH1, CH2, CH3)

            ' A label is overwritten only when a value was produced, so otherwise the template's
            ' own text stays in place.
            If Not CH1.Equals(String.Empty) Then
                CType(e.Item.FindControl("lblComunicareaHotarari1"), Label).Text = CH1
            End If
            If Not CH2.Equals(String.Empty) Then
                CType(e.Item.FindControl("lblComunicareaHotarari2"), Label).Text = CH2
            End If
            If Not CH3.Equals(String.Empty) Then
                CType(e.Item.FindControl("lblComunicareaHotarari3"), Label).Text = CH3
            End If

            CType(e.Item.FindControl("lblTransferDate"), Label).Text = GetDossierTransferDate(dossierid)
        End If
    End Sub
    ''' <summary>
    ''' Builds the SQL filter for the stored procedure and the readable description shown under the
    ''' title. clFilterList pairs each SQL condition with its description. On invalid dates it sets
    ''' an error message and returns an empty string, skipping the title and session updates.
    ''' </summary>
    Private Function GetFilterString() As String

        Dim FRIncheiere As New ReportsUtilities.clFilterList
        FRIncheiere.resetList()
        ' The department from the session is always part of the filter, so a user only sees their
        ' own department's records.
        FRIncheiere.add(" Department_ID = " & Session("id_departament") & " ", "")

        'FILTRUL DATA
        If WcDateFrom.isValid() And WcDateTo.isValid() Then
            ' Both dates empty adds no date condition. The remaining branches handle an open
            ' start, an open end, or a closed range.
            If WcDateFrom.isEmpty() And WcDateTo.isEmpty Then

            ElseIf Not WcDateFrom.isEmpty() And WcDateTo.isEmpty Then
                FRIncheiere.add(" RegistrationDate >= convert(datetime,'" & FormatFilterDate(WcDateFrom.dDate) & "',103) ", "în perioada: " & WcDateFrom.sDate & " - ... ")
            ElseIf WcDateFrom.isEmpty() And Not WcDateTo.isEmpty Then
                ' The upper bound is exclusive at midnight of the next day, so records from any
                ' time on the "to" date are included. For example, a "to" date of 15/03 gives
                ' RegistrationDate < 16/03 00:00.
                FRIncheiere.add(" RegistrationDate < convert(datetime,'" & FormatFilterDate(WcDateTo.dDate) & "',103) + 1 ", "în perioada: ... - " & WcDateTo.sDate & " ")
            ElseIf WcDateFrom.dDate <= WcDateTo.dDate Then
                FRIncheiere.add(" RegistrationDate >= convert(datetime,'" & FormatFilterDate(WcDateFrom.dDate) & "',103) and RegistrationDate < convert(datetime,'" & FormatFilterDate(WcDateTo.dDate) & "',103) + 1 ", "în perioada: " & WcDateFrom.sDate & " - " & WcDateTo.sDate & " ")
            Else
                WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.From_date_must_be_before_To_date
                Return String.Empty
            End If
        Else
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Filter_dates_are_not_specified_correctly
            Return String.Empty
        End If


        'FILTRUL REGISTRU ID
        If WcComboExecutionsRegistryBooks.combo.SelectedIndex > 0 Then
            ' Parsing as Long with the invariant culture lets only a numeric book id into the SQL
            ' text.
            FRIncheiere.add(" RegistryBook_ID = " & Long.Parse(WcComboExecutionsRegistryBooks.combo.SelectedValue, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture) & " ", "- " & WcComboExecutionsRegistryBooks.combo.SelectedItem.Text & " -")
        End If

        ' divTitle2 was reset in Page_Load, so this wraps the plain title in bold and appends the
        ' filter description exactly once per request.
        divTitle2.InnerHtml = "<b>" & divTitle2.InnerHtml & "</b>" & FRIncheiere.ResultText

        CType(Session("SessionParameters"), clPageSessionParameters).PRINT = True

        GetFilterString = FRIncheiere.ResultFilter
    End Function

    ''' <summary>
    ''' With the invariant culture the separators are always "/", matching SQL Server's style 103
    ''' (dd/mm/yyyy) used in the convert calls above. For example, 5 March 2024 becomes
    ''' "05/03/2024".
    ''' </summary>
    Private Function FormatFilterDate(ByVal d As Object) As String
        Return CDate(d).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
    End Function
    'a. Artile de lege pe baza căruia a fost condamnat
    'b. Pedeapsa privativa de libertate 
    'c. Amenda
    'd. Modalitatea de executare, Perioada de suspendare si Obligatii de indeplinit (art. 83)
    Protected Function GetCondamnare(ByVal id_execution As Object, ByVal N_WayOfExecution_ID As Object,
                                     ByVal WayOfExecution_Name As Object, ByVal AttempPeriod_Years As Object,
                                     ByVal AttempPeriod_Months As Object, ByVal AttempPeriod_Days As Object,
                                     ByVal ObligationsIDs As Object, ByVal N_ReeducationCenter_ID As Object,
                                     ByVal WorkPlace As Object, ByVal Minutes As Object) As String
        ' Builds the four-part HTML table for one execution: the legal article, prison term and
        ' fine, listed for each case object, plus a way-of-execution cell spanning the object
        ' rows. A DBNull id or an execution with no objects yields a non-breaking space, so the
        ' cell is not empty.
        Dim idExec As String = String.Empty
        Dim nameProcedure As String
        Dim waysOfExecution As Integer
        Dim reeducationCenterIds As String
        Dim workPlaces As String
        Dim supraveghereaText, descriptionText As String
        Dim pVal As String
        Dim selectedObligations As String

        Dim i As Integer
        Dim seDateText As String
        Dim objetText As String
        Dim Yearstext As String
        Dim Monthstext As String
        Dim Daystext As String
        Dim amendaText As String
        Dim CurrencyIDtext As String

        If id_execution Is DBNull.Value Then
            Return "&nbsp;"
        Else
            idExec = id_execution
        End If

        Dim sb As New StringBuilder()

        ' The main case object sorts first, which the loop below relies on to label only the first
        ' row as the main object.
        sb.Append("select ")
        sb.Append("	ObjectTypeName, ")
        sb.Append("	ImprisonmentDays, ImprisonmentMonths, ImprisonmentYears, ")
        sb.Append("	Fine, c.nume AS FineCurrency_Name ")
        sb.Append("from v_Executions_Penal_Objects_FlatData e ")
        sb.Append("left join v_N_Currencies c on c.id=e.FineCurrency_ID ")
        sb.Append("where Execution_ID = " + id_execution.ToString() + " ")
        sb.Append("order by IsMainDossierObject DESC")


        Dim oDS As DataSet
        oDS = New DataSet("SecondaryObjects")
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, sb.ToString(), oDS, New String() {"dtSecondaryObjects"})

        ' In case of no rows returned, don't show the HTML table
        If oDS.Tables(0).Rows.Count = 0 Then
            Return "&nbsp;"
        End If

        Dim sbHtml As New System.Text.StringBuilder()

        sbHtml.Append("<table width=""100%"" cellspacing =""5px"">")
        sbHtml.Append("<tr>")
        sbHtml.Append("<td valign =""top"" ><b>a. Art. de lege pe baza căruia a fost condamnat</b></td>")
        sbHtml.Append("<td valign =""top"" ><b>b. Pedeapsa privativă de libertate " + _
            "(ani/luni/zile)</b></td>")
        sbHtml.Append("<td valign =""top"" ><b>c. Amendă penală</b></td>")

        Dim text As String = ""
        If WayOfExecution_Name IsNot DBNull.Value Then
            text = CStr(WayOfExecution_Name)
        End If

        ' The way-of-execution id selects the description. 1 gives name plus suspension period. 2
        ' adds the obligations and the supervisor. 3 gives name plus supervisor. 4 gives the name
        ' only. Any other value or DBNull leaves it empty.
        waysOfExecution = 0
        If N_WayOfExecution_ID IsNot DBNull.Value Then
            waysOfExecution = CInt(N_WayOfExecution_ID)
        End If

        nameProcedure = String.Empty
        nameProcedure = text

        Yearstext = ""
        If AttempPeriod_Years IsNot DBNull.Value Then
            Yearstext = CStr(AttempPeriod_Years)
        End If

        Monthstext = ""
        If AttempPeriod_Months IsNot DBNull.Value Then
            Monthstext = CStr(AttempPeriod_Months)
        End If

        Daystext = ""
        If AttempPeriod_Days IsNot DBNull.Value Then
            Daystext = CStr(AttempPeriod_Days)
        End If

        ' The suspension period text is built for every execution but used only for ways 1 and 2.
        ' DBNull parts show as nothing after "Ani:", "Luni:" or "Zile:".
        supraveghereaText = String.Empty
        supraveghereaText = supraveghereaText & "Perioada de suspendare<br />"
        supraveghereaText = supraveghereaText & "Ani:" & Yearstext & "<br />"
        supraveghereaText = supraveghereaText & "Luni:" & Monthstext & "<br />"
        supraveghereaText = supraveghereaText & "Zile:" & Daystext


        reeducationCenterIds = ""
        If N_ReeducationCenter_ID IsNot DBNull.Value Then
            reeducationCenterIds = CStr(N_ReeducationCenter_ID)
        End If

        workPlaces = ""
        If WorkPlace IsNot DBNull.Value Then
            workPlaces = CStr(WorkPlace)
        End If

        seDateText = String.Empty
        ' Supervisor text appears only when a reeducation center id exists. A failed name lookup
        ' is swallowed, so the label and workplace still print without the name.
        If (Not reeducationCenterIds = "") Then
            seDateText = seDateText & "Persoana/ instituţia care supraveghează:<br />"

            Try
                seDateText = seDateText & CStr(Utilities.GetSomethingFromSomething("Name", "v_N_Executions_ReeducationCenter", "id = " & reeducationCenterIds)) & "<br />"
            Catch ex As Exception

            End Try


            seDateText = seDateText + workPlaces
        End If

        descriptionText = String.Empty

        If waysOfExecution = 1 Then
            descriptionText = nameProcedure & "<br /><br />"

            descriptionText = descriptionText & supraveghereaText
        ElseIf waysOfExecution = 2 Then
            descriptionText = nameProcedure & "<br /><br />"

            descriptionText = descriptionText & supraveghereaText

            selectedObligations = ""

            If ObligationsIDs IsNot DBNull.Value Then
                selectedObligations = CStr(ObligationsIDs)
            End If

            pVal = selectedObligations
            Dim x As String()
            ' The ids are stored with a leading and a trailing pipe. For example, "|3|7|" splits
            ' into "", "3", "7", "", so Length is 4 and i runs from 1 to 2 over 3 and 7. A value
            ' with no ids gives Length 2 or less and omits the whole obligations section.
            x = Split(pVal, "|")

            If x.Length > 2 Then
                descriptionText = descriptionText + _
                  "<br /><br />Obligaţii de îndeplinit (art. 863):<br />"
                For i = 1 To x.Length - 2

                    If Not x(i) = "" Then
                        Try
                            descriptionText = descriptionText & CStr(Utilities.GetSomethingFromSomething("Name", "v_N_Executions_Obligations", "id = " & x(i)))
                        Catch ex As Exception

                        End Try

                        descriptionText = descriptionText + "<br />"
                    End If
                Next
                descriptionText = descriptionText + "<br /><br />"
            End If
            descriptionText = descriptionText + seDateText
        ElseIf waysOfExecution = 3 Then
            descriptionText = nameProcedure & "<br /><br />"


            descriptionText = descriptionText + seDateText
        ElseIf waysOfExecution = 4 Then
            descriptionText = nameProcedure & "<br /><br />"
        End If


        ' The fourth cell opens in the heading row and spans as many rows as objects were
        ' returned.
        sbHtml.Append("<td rowspan=""" & oDS.Tables(0).Rows.Count & """ valign =""top"" >")
        sbHtml.Append("<b>d. Modalitate de executare</b><br /><br >")
        sbHtml.Append(" " & descriptionText & "<br />")
        sbHtml.Append("</td>")

        sbHtml.Append("</tr>")

        objetText = "<b>Obiectul principal:</b> "

        ' Each object row shows the object type, the term as years/months/days with " - " for
        ' missing parts, and the fine.
        For Each dr As DataRow In oDS.Tables(0).Rows
            sbHtml.Append("<tr>")
            sbHtml.Append("<td>" + objetText & CType(dr("ObjectTypeName"), String) + "</td>")


            Yearstext = " - "
            If dr("ImprisonmentYears") IsNot DBNull.Value Then
                Yearstext = CType(dr("ImprisonmentYears"), String)
            End If

            Monthstext = " - "
            If dr("ImprisonmentMonths") IsNot DBNull.Value Then
                Monthstext = CType(dr("ImprisonmentMonths"), String)
            End If

            Daystext = " - "
            If dr("ImprisonmentDays") IsNot DBNull.Value Then
                Daystext = CType(dr("ImprisonmentDays"), String)
            End If

            sbHtml.Append("<td>" + Yearstext & "/" & Monthstext & "/" & Daystext + "</td>")


            amendaText = " - "
            If dr("Fine") IsNot DBNull.Value Then
                amendaText = CType(dr("Fine"), String)
            End If
            CurrencyIDtext = ""
            If dr("FineCurrency_Name") IsNot DBNull.Value Then
                CurrencyIDtext = CType(dr("FineCurrency_Name"), String)
            End If
            ' " - " marks a missing fine. Otherwise the amount is shown with two decimals and
            ' group separators from the current culture, for example 1500 gives "1,500.00" under
            ' an English culture, followed by the currency name.
            If amendaText = " - " Then
                sbHtml.Append("<td>" & amendaText & "</td>")
            Else : sbHtml.Append("<td>" & CDec(amendaText).ToString("##,###,###,###,##0.00") & " " & CurrencyIDtext & "</td>")
            End If
            sbHtml.Append("</tr>")
            ' Rows after the first are labelled as secondary objects.
            objetText = "secundare: "
        Next

        sbHtml.Append("<tr>")
        sbHtml.Append("<td colspan=""4"" ><br /><b>Minută:</b><br>")
        ' A DBNull value passes this test, but its text is empty, so nothing is appended in that
        ' case.
        If (Minutes IsNot Nothing) Then
            sbHtml.Append(Minutes)
        End If
        sbHtml.Append("</td>")
        sbHtml.Append("</tr>")

        sbHtml.Append("</table>")

        Return sbHtml.ToString()
    End Function

    ''' <summary>
    ''' Formats an amount with its currency name looked up by id and an optional prefix. If either
    ''' the amount or the currency id is DBNull, it returns " - ".
    ''' </summary>
    Protected Function FeeHelper(ByRef feevalue As Object, ByRef feecurrencyID As Object, Optional ByVal Prefix As String = "") As String

        If (Not feevalue Is DBNull.Value) AndAlso (Not feecurrencyID Is DBNull.Value) Then


            Dim txt As Object = Nothing

            txt = Utilities.GetSomethingFromSomething("nume", "v_N_Currencies", "id = " & feecurrencyID)
            If txt Is DBNull.Value Then
            End If

            Return Prefix & CDec(feevalue).ToString("##,###,###,###,##0.00") & " " & CStr(txt)
        Else : Return " - "
        End If
    End Function

    ''' <summary>
    ''' Delegates formatting to ReportsUtilities.FormatHelper and adds the prefix only to a real
    ''' value. For example, with prefix "Nr. " a null value stays as the sNullValue text, not "Nr.
    ''' -".
    ''' </summary>
    Protected Function FormatHelper(ByVal mydata As Object, ByVal sNullValue As String,
                              Optional ByVal Prefix As String = "") As String
        Dim Formatted As String = ReportsUtilities.FormatHelper(mydata, sNullValue)

        If Formatted.Equals(sNullValue) Or Formatted.Equals(String.Empty) Then
            Return Formatted
        End If

        Return (Prefix & Formatted)
    End Function
    ''' <summary>
    ''' Returns the bold label followed by the value, or an empty string for DBNull or empty text,
    ''' so missing fields leave no dangling label.
    ''' </summary>
    Protected Function ShowLabeledValue(ByVal l As String, ByVal o As Object) As String
        If o IsNot DBNull.Value AndAlso Not CStr(o).Equals(String.Empty) Then
            Return "<b>" & l & "</b> " & CType(o, String)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Resolves an institution id to its name and returns an empty string for DBNull.
    ''' </summary>
    Protected Function GetInstitutionNume(ByVal oID As Object) As String
        If oID IsNot DBNull.Value Then
            Return Utilities.GetInstitutionName(CInt(oID))
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Fills the three communication cells from the execution's flat record. CH1 is the
    ''' communication date, CH2 the resend date and CH3 the confirmation date. All three are reset
    ''' after the query, so any early exit leaves the outputs empty except where set below.
    ''' </summary>
    Private Sub ComunicareaHotarari(ByVal id_execution As Long, ByRef CH1 As String, ByRef CH2 As String, ByRef CH3 As String)
        Dim sb As New StringBuilder

        sb.Append("select * ")
        sb.Append("from v_Executions_Penal_FlatData_Ext ")
        sb.Append("where id_execution = " + id_execution.ToString() + " ")

        Dim ds As DataSet
        ds = New DataSet("ds")
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, sb.ToString(), ds, New String() {"dt"})

        CH1 = String.Empty
        CH2 = String.Empty
        CH3 = String.Empty
        Dim attackPeriodStartType

        ' With no record, with AttackPeriodStartType equal to 0, or after the DBNull case sets
        ' only CH1 to its fixed text, the remaining cells stay empty.
        If ds.Tables(0).Rows.Count = 0 Then Exit Sub
        attackPeriodStartType = ds.Tables(0).Rows(0)("AttackPeriodStartType")
        If attackPeriodStartType Is DBNull.Value Then
            CH1 = "Nu se comunică"
            Exit Sub
        ElseIf CLng(attackPeriodStartType) = 0 Then
            Exit Sub
        End If

        Dim DateTemp
        DateTemp = ds.Tables(0).Rows(0)("CommunicationDate")
        If Not DateTemp Is DBNull.Value Then
            ' No culture is passed, so the "/" in these dates follows the current culture's date
            ' separator, unlike FormatFilterDate.
            CH1 = CDate(ds.Tables(0).Rows(0)("CommunicationDate")).ToString("dd/MM/yyyy")
        End If

        '3. Se completeaza cu 1 in cazul in care exista data confirmarii intocmirii procesului verbal de comunicare, 
        '	iar in cazul in care exista data retrimiterii hotararii se completeaza cu 2
        If CBool(attackPeriodStartType) Then
            DateTemp = ds.Tables(0).Rows(0)("DateOfConfirmationOfDesicionCommunication")
            If Not DateTemp Is DBNull.Value Then
                CH3 = CDate(ds.Tables(0).Rows(0)("DateOfConfirmationOfDesicionCommunication")).ToString("dd/MM/yyyy")
            End If
        End If

        DateTemp = ds.Tables(0).Rows(0)("DateOfResendingTheDecision")
        If Not DateTemp Is DBNull.Value Then
            ' The resend date is shown only when a communication date exists and no confirmation
            ' date was found, so CH2 and CH3 are never both filled.
            If Not CH1.Equals(String.Empty) And CH3.Equals(String.Empty) Then
                CH2 = CDate(ds.Tables(0).Rows(0)("DateOfResendingTheDecision")).ToString("dd/MM/yyyy")
            End If
        End If

    End Sub

    'CALEA DE ATAC
    Protected Function GetCaiDeAtac(ByVal id_execution As Object) As String
        ' Lists the appeals declared against the decision linked to this execution. It first finds
        ' that decision's document id, then reads its appeal records. A missing document or an
        ' execution without appeals yields a non-breaking space.
        Dim id_document As Object = Nothing
        Dim sHTML As String = String.Empty
        Dim oDS As DataSet

        Dim sb As StringBuilder


        If id_execution Is DBNull.Value Then
            Return String.Empty
        Else
            sHTML = id_execution
        End If

        sb = New StringBuilder

        sb.Append("select id_document ")
        sb.Append("from v_Executions_Penal_FlatData_Ext ")
        ' The inner join finds the document through the execution's session-dossier-document link,
        ' so executions without that link return no id.
        sb.Append("inner join v_Sedinta_Dosar_Document on v_Sedinta_Dosar_Document.id_sedinta_dosar_document = v_Executions_Penal_FlatData_Ext.SedintaDosarDocument_ID ")
        sb.Append("where id_execution = " + sHTML + " ")

        id_document = SqlHelper.ExecuteScalar(Me.ConnectionString, CommandType.Text, sb.ToString())

        ' Utilities.IsNullValue decides whether the scalar is missing. ExecuteScalar can return
        ' Nothing when no row matches, as well as DBNull.
        If Utilities.IsNullValue(id_document, True) Then
            Return "&nbsp;"
        End If

        sb = New StringBuilder

        sb.Append("select DocumentID, data_declarare, id_tipcaleatac, id_parte_declaratoare, sursa_declaratoare, ")
        sb.Append("v_N_TipStadiuProcesual.nume as TipCaiAtac, AttackPrimitPrinID, ")
        sb.Append("v_N_Attack_Primit_Prin.nume as ModDeTransmitere, PrimitPrinDesctiption ")
        sb.Append("from v_cale_atac ")
        ' Both joins are inner, so appeal records without a matching type or receipt mode are not
        ' listed.
        sb.Append("inner join v_N_TipStadiuProcesual on v_cale_atac.id_tipcaleatac = v_N_TipStadiuProcesual.id ")
        sb.Append("inner join v_N_Attack_Primit_Prin on v_cale_atac.AttackPrimitPrinID = v_N_Attack_Primit_Prin.id ")
        sb.Append("where DocumentID = " & CStr(id_document) & " ")

        oDS = New DataSet("ds")
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, sb.ToString(), oDS, New String() {"dt"})

        ' In case of no rows returned, don't show the HTML table
        If oDS.Tables(0).Rows.Count = 0 Then
            Return "&nbsp;"
        End If

        Dim sbHtml As StringBuilder
        sbHtml = New StringBuilder

        sbHtml.Append("<table width=""100%"" cellspacing =""5px"">")
        sbHtml.Append("<tr>")
        sbHtml.Append("<td valign =""top"" ><b>Zi/lună/an</b></td>")
        sbHtml.Append("<td valign =""top"" ><b>Tip acţiune</b></td>")
        sbHtml.Append("<td valign =""top"" ><b>Cine declară</b></td>")
        sbHtml.Append("<td valign =""top"" ><b>Mod de transmitere</b></td>")
        sbHtml.Append("<td valign =""top"" ><b>&nbsp;</b></td>")
        sbHtml.Append("</tr>")

        For Each dr As DataRow In oDS.Tables(0).Rows
            sbHtml.Append("<tr>")
            sbHtml.Append("<td>" + CDate(dr("data_declarare")).ToString("dd/MM/yyyy") + "</td>")
            sbHtml.Append("<td>" + CStr(dr("TipCaiAtac")) + "</td>")
            ' Declaring parties are named through GetParteDeclaratoare when their ids are
            ' recorded. Otherwise the free-text source is shown instead.
            If dr("id_parte_declaratoare").ToString.Length > 0 Then
                sbHtml.Append("<td>" + GetParteDeclaratoare(dr("id_parte_declaratoare").ToString()) + "</td>")
            Else : sbHtml.Append("<td>" + dr("sursa_declaratoare").ToString() + "</td>")
            End If
            ' Receipt mode 6 also shows its free-text description in parentheses.
            If CStr(dr("AttackPrimitPrinID")) = "6" Then
                sbHtml.Append("<td>" + CStr(dr("ModDeTransmitere")) + " (" + CStr(dr("PrimitPrinDesctiption")) + ")</td>")
            Else
                sbHtml.Append("<td>" + CStr(dr("ModDeTransmitere")) + "</td>")
            End If

            'Daca un apel/recurs este peste termen atunci se completeaza in casuta
            ' "4.Apel/recurs in/peste termen", altfel se lasa necompletat.
            If InStr(CStr(dr("TipCaiAtac")), "Apel") > 0 Or InStr(CStr(dr("TipCaiAtac")), "Recurs") > 0 Then
                sbHtml.Append("<td>Apel/recurs în/peste termen</td>")
            Else : sbHtml.Append("<td>&nbsp;</td>")
            End If

            sbHtml.Append("</tr>")
        Next dr

        sbHtml.Append("</table>")
        Return sbHtml.ToString()
    End Function

    ''' <summary>
    ''' Turns a pipe-framed id list into a comma-separated party name list. For example, "|12|34|"
    ''' loses its first character to give "12|34|", becomes "12,34," and then loses its last
    ''' character, giving "12,34" for the IN clause. "||" reduces to an empty list and returns a
    ''' non-breaking space.
    ''' </summary>
    Protected Function GetParteDeclaratoare(ByVal id_parti As String) As String
        Dim oDS As DataSet
        Dim sb As StringBuilder
        Dim dr As DataRow
        Dim allParties As String = ""

        id_parti = id_parti.Substring(1).Replace("|", ",")
        id_parti = id_parti.Substring(0, id_parti.Length - 1)
        If id_parti.Length = 0 Then
            Return "&nbsp;"
        Else
            sb = New StringBuilder
            sb.Append("select nume from Parte ")
            sb.Append("where id_parte in (" + id_parti + ") ")

            oDS = New DataSet("ds")
            SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, sb.ToString(), oDS, New String() {"dt_parti"})

            ' In case of no rows returned, don't show the HTML table
            If oDS.Tables(0).Rows.Count = 0 Then
                Return "&nbsp;"
            End If


            ' Names come back in the database's order, each followed by ", ". The final Substring
            ' removes the last two characters.
            For Each dr In oDS.Tables(0).Rows
                allParties = allParties + CStr(dr("nume")) + ", "
            Next

            Return allParties.Substring(0, allParties.Length - 2)
        End If
    End Function

    'sanctiuni PE
    Protected Function GetPedepseComplimentare(ByVal id_execution As Long,
                                                         ByVal ComplimentaryPunishmentsIDs As Object,
                                                         ByVal ParallerPunishmentsIDs As Object,
                                                         ByVal N_EducativeMeasures_ID As Object,
                                                         ByVal SafetyMeasuresIDs As Object) As String
        ' Builds the HTML for complementary punishments, educational measures, safety measures and
        ' other solutions, printing " - " for each empty section. The punishment and safety lists
        ' use the same pipe framing as the obligations in GetCondamnare. The educational measure
        ' is a single id.
        Dim pedCom As String = ""
        If ComplimentaryPunishmentsIDs IsNot DBNull.Value Then
            pedCom = CStr(ComplimentaryPunishmentsIDs)
        End If
        Dim pedPar As String = ""
        If ParallerPunishmentsIDs IsNot DBNull.Value Then
            pedPar = CStr(ParallerPunishmentsIDs)
        End If

        Dim masEd As String = ""
        If N_EducativeMeasures_ID IsNot DBNull.Value Then
            masEd = CStr(N_EducativeMeasures_ID)
        End If
        Dim masurSig As String = ""
        If SafetyMeasuresIDs IsNot DBNull.Value Then
            masurSig = CStr(SafetyMeasuresIDs)
        End If

        Dim sbHtml As New System.Text.StringBuilder()

        Dim pVal As String
        Dim x As String()
        Dim i As Integer
        Dim rowsPedCom, rowsMasEd, rowsMasurSig, rowsAlteSolutii

        sbHtml.Append("<b>Pedepse complimentare:</b>")

        x = Split(pedCom, "|")
        If x.Length > 2 Then
            ' As with the obligations, the first and last split elements are the empty ends of the
            ' frame. Each looked-up name goes on its own line after a dash.
            For i = 1 To x.Length - 2

                If Not x(i) = "" Then
                    rowsPedCom = Utilities.GetSomethingFromSomething("nume", "V_N_TipPedeapsaComplimentara", "id = " & x(i)) & "<br />"

                    If Not rowsPedCom Is DBNull.Value Then
                        sbHtml.Append("<br />-" + rowsPedCom.ToString())
                    End If
                End If
            Next
        Else
            sbHtml.Append(" - ")
        End If
        sbHtml.Append("<br /><br />")

        sbHtml.Append("<b>Măsuri educative:</b>")

        If masEd.Length > 0 Then
            rowsMasEd = Utilities.GetSomethingFromSomething("nume", "v_N_TipMasuriEducative", "id = " & masEd) & "<br />"
            If Not rowsMasEd Is DBNull.Value Then
                sbHtml.Append("<br />-" + rowsMasEd.ToString())
            End If
        Else
            sbHtml.Append(" - ")
        End If
        sbHtml.Append("<br /><br />")

        sbHtml.Append("<b>Măsuri de siguranţă:</b>")

        pVal = masurSig
        x = Split(pVal, "|")

        If x.Length > 2 Then
            For i = 1 To x.Length - 2

                If Not x(i) = "" Then

                    rowsMasurSig = Utilities.GetSomethingFromSomething("nume", "V_N_TipMasuraSiguranta", "id = " & x(i)) & "<br />"

                    If Not rowsMasurSig Is DBNull.Value Then
                        sbHtml.Append("<br />-" + rowsMasurSig.ToString())
                    End If
                End If
            Next
        Else
            sbHtml.Append(" - ")
        End If
        sbHtml.Append("<br /><br />")

        sbHtml.Append("<b>Alte soluţii:</b>")

        ' The other-solutions section shows the execution's cancellation act text, or " - " when
        ' it is DBNull.
        rowsAlteSolutii = Utilities.GetSomethingFromSomething("CancelationAct", "v_Executions_Penal_FlatData", "id_execution = " & CStr(id_execution))

        If Not rowsAlteSolutii Is DBNull.Value Then
            sbHtml.Append("<br />" + rowsAlteSolutii.ToString)
        Else
            sbHtml.Append(" - ")
        End If

        Return sbHtml.ToString()
    End Function

    ''' <summary>
    ''' Returns the latest action date among the version actions linked to the dossier. MAX over no
    ''' rows yields a single NULL, which arrives as DBNull and is shown as a non-breaking space.
    ''' </summary>
    Private Function GetDossierTransferDate(id_dosar As String) As String
        Dim sb As StringBuilder
        Dim pVal As Object

        sb = New StringBuilder
        sb.Append("select max(vCVA.ActionDate) as TransferDate ")
        sb.Append("from v_Creation_Version_Action vCVA ")
        sb.Append("	inner join v_Version_Dosar vVD on vCVA.id_version_action = vVD.id_version_action ")
        sb.Append("where vVD.id_dosar = " + id_dosar + " ")

        pVal = SqlHelper.ExecuteScalar(Me.ConnectionString, CommandType.Text, sb.ToString)
        If pVal Is DBNull.Value Then
            Return "&nbsp;"
        Else
            Return (CDate(pVal).ToString("dd/MM/yyyy"))
        End If
    End Function

    ''' <summary>
    ''' Builds the domicile, arrest and military service lines. The flags print DA only when their
    ''' text is exactly "True", which CStr produces for a Boolean true. DBNull or any other value
    ''' prints NU.
    ''' </summary>
    Protected Function GetDomiciliul(ByVal Person_Addresses As Object,
                                         ByVal Person_IsArested As Object,
                                         ByVal Person_IsInMilitaryService As Object) As String
        Dim domiciliul As String = ""
        If Person_Addresses IsNot DBNull.Value Then
            domiciliul = CStr(Person_Addresses)
        End If

        Dim isArested As String = ""
        If Person_IsArested IsNot DBNull.Value Then
            isArested = CStr(Person_IsArested)
        End If

        Dim isInMilitaryService As String = ""
        If Person_IsInMilitaryService IsNot DBNull.Value Then
            isInMilitaryService = CStr(Person_IsInMilitaryService)
        End If


        Dim sbHtml As New System.Text.StringBuilder()

        sbHtml.Append("<b>Domiciliul: </b>")
        If domiciliul = "" Then
            sbHtml.Append(" - ")
        Else : sbHtml.Append("<br />" & Replace(domiciliul, ",", ", "))
        End If
        sbHtml.Append("<br /><br />")

        sbHtml.Append("<b>Dacă este arestat: </b>")
        If isArested = "True" Then
            sbHtml.Append("DA")
        Else
            sbHtml.Append("NU")
        End If
        sbHtml.Append("<br /><br />")

        sbHtml.Append("<b>Militar în termen: </b>")
        If isInMilitaryService = "True" Then
            sbHtml.Append("DA")
        Else
            sbHtml.Append("NU")
        End If
        sbHtml.Append("<br /><br />")

        Return sbHtml.ToString()
    End Function
    'a 19
    Protected Function Get19(ByVal IsClosed As Object, ByVal ClosingComments As Object) As String
        ' Prints DA when IsClosed converts to "True" and NU otherwise, followed by any closing
        ' comments in parentheses on a new line.
        Dim isClosed_label As String = ""
        If IsClosed IsNot DBNull.Value Then
            isClosed_label = CStr(IsClosed)
        End If

        Dim closingComments_label As String = ""
        If ClosingComments IsNot DBNull.Value Then
            closingComments_label = CStr(ClosingComments)
        End If

        Dim sbHtml As New System.Text.StringBuilder()

        If isClosed_label = "True" Then
            sbHtml.Append("DA")
        Else
            sbHtml.Append("NU")
        End If

        If closingComments_label <> "" Then
            sbHtml.Append(("<br />(" + closingComments_label + ")"))
        End If

        Return sbHtml.ToString()
    End Function

    ''' <summary>
    ''' Returns the person's surname and first name separated by a space. CInt forces the id to a
    ''' number before it enters the SQL text. A DBNull id returns an empty string.
    ''' </summary>
    Protected Function getJudecatorName(ByVal id_person As Object) As String
        If Not id_person Is DBNull.Value Then
            Dim judecator As Object
            judecator = SqlHelper.ExecuteScalar(Me.ConnectionString, CommandType.Text, "SELECT nume + ' ' + prenume FROM v_personal WHERE id_personal = " & CInt(id_person).ToString & " ")
            Return judecator
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Looks up the destination institution of the transfer whose ID equals the given value. It
    ''' uses the first row and adds the prefix only when a name is found, otherwise it returns an
    ''' empty string.
    ''' </summary>
    Protected Function GetOrganulCaruiaTransmis(ByVal id_execution As Object, Optional ByVal Prefix As String = "") As String
        Dim sHTML As String = String.Empty
        Dim oDS As DataSet

        If id_execution Is DBNull.Value Then
            Return String.Empty
        Else
            sHTML = id_execution
        End If

        Dim sb As StringBuilder
        sb = New StringBuilder

        sb.Append("SELECT B.nume, A.ID ")
        sb.Append("FROM v_Executions_Penal_Evdet_Transfer A ")
        sb.Append("  INNER JOIN v_N_institutie B ON B.id = A.s_dest_institution_id ")
        sb.Append("WHERE A.ID = " & sHTML & " ")

        oDS = New DataSet("ds")
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, sb.ToString(), oDS, New String() {"dt"})

        If (oDS.Tables(0).Rows.Count = 0) OrElse (oDS.Tables(0).Rows(0)(0) Is DBNull.Value) Then
            Return String.Empty
        End If

        Return Prefix & CStr(oDS.Tables(0).Rows(0)(0))
    End Function

    ''' <summary>
    ''' Lists the documents flagged as principal penalty for this execution, as type, date and
    ''' issuer blocks. The inner join to the external flow table means a document appears once per
    ''' external flow row. The left join lets a missing issuer print as "-".
    ''' </summary>
    Protected Function GetPunereaInExecutarePedepsePrincipale(ByVal id_execution As Object) As String
        Dim sHTML As String = String.Empty
        Dim oDS As DataSet

        If id_execution Is DBNull.Value Then
            Return String.Empty
        Else
            sHTML = id_execution
        End If

        Dim sb As StringBuilder
        sb = New StringBuilder

        sb.Append("SELECT ")
        sb.Append("	D.data, ")
        sb.Append("	DFE.data_confirmare, ")
        sb.Append("	I.nume, TD.nume as tipdoc, ")
        sb.Append("	DEP.id_execution ")
        sb.Append("FROM v_Document_Executions_Penal DEP ")
        sb.Append("INNER JOIN v_Document D ON D.id_document = DEP.id_document ")
        sb.Append("INNER JOIN v_N_TipDocument TD ON D.id_tipdocument = TD.id ")
        sb.Append("INNER JOIN v_Document_Flux_Extern DFE ON D.id_document = DFE.id_document ")
        sb.Append("LEFT OUTER JOIN v_N_Institutie I ON DFE.id_institutie = I.id ")
        sb.Append("WHERE D.principal_penalty = 1 ")
        sb.Append("AND DEP.id_execution = " & sHTML & " ")

        oDS = New DataSet("ds")
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, sb.ToString(), oDS, New String() {"dt"})

        ' Column 0 is the document date. A DBNull date in the first row is treated like no rows at
        ' all.
        If (oDS.Tables(0).Rows.Count = 0) OrElse (oDS.Tables(0).Rows(0)(0) Is DBNull.Value) Then
            Return String.Empty
        End If

        Dim sbHtml As New StringBuilder

        For Each r As DataRow In oDS.Tables(0).Rows
            sbHtml.Append("<b>Tip document: </b>" & Me.FormatHelper(r("tipdoc"), "-") & "<br /><br />")
            sbHtml.Append("<b>Data: </b>" & Me.FormatHelper(r("data"), "-") & "<br /><br />")
            sbHtml.Append("<b>Emitent: </b>" & Me.FormatHelper(r("nume"), "-") & "<br /><br />")
        Next

        Return sbHtml.ToString()
    End Function

    ''' <summary>
    ''' Same layout as GetPunereaInExecutarePedepsePrincipale, but it selects documents flagged as
    ''' confirming the start of execution.
    ''' </summary>
    Protected Function GetConfirmaIncepereExecutare(ByVal id_execution As Object) As String
        Dim sHTML As String = String.Empty
        Dim oDS As DataSet


        If id_execution Is DBNull.Value Then
            Return String.Empty
        Else
            sHTML = id_execution
        End If

        Dim sb As StringBuilder
        sb = New StringBuilder

        sb.Append("SELECT ")
        sb.Append("	D.data, ")
        sb.Append("	DFE.data_confirmare, ")
        sb.Append("	I.nume, TD.nume as tipdoc, ")
        sb.Append("	DEP.id_execution ")
        sb.Append("FROM v_Document_Executions_Penal DEP ")
        sb.Append("INNER JOIN v_Document D ON D.id_document = DEP.id_document ")
        sb.Append("INNER JOIN v_N_TipDocument TD ON D.id_tipdocument = TD.id ")
        sb.Append("INNER JOIN v_Document_Flux_Extern DFE ON D.id_document = DFE.id_document ")
        sb.Append("LEFT OUTER JOIN v_N_Institutie I ON DFE.id_institutie = I.id ")
        sb.Append("WHERE D.ConfirmareaInceperii = 1 ")
        sb.Append("AND DEP.id_execution = " & sHTML & " ")

        oDS = New DataSet("ds")
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, sb.ToString(), oDS, New String() {"dt"})

        If (oDS.Tables(0).Rows.Count = 0) OrElse (oDS.Tables(0).Rows(0)(0) Is DBNull.Value) Then
            Return String.Empty
        End If

        Dim sbHtml As New StringBuilder


        For Each r As DataRow In oDS.Tables(0).Rows
            sbHtml.Append("<b>Tip document: </b>" & Me.FormatHelper(r("tipdoc"), "-") & "<br /><br />")
            sbHtml.Append("<b>Data: </b>" & Me.FormatHelper(r("data"), "-") & "<br /><br />")
            sbHtml.Append("<b>Emitent: </b>" & Me.FormatHelper(r("nume"), "-") & "<br /><br />")
        Next

        Return sbHtml.ToString()
    End Function
    ''' <summary>
    ''' Matches documents carrying any of the four flags but shows only the first row. Without an
    ''' ORDER BY, which matching document comes first is up to the database.
    ''' </summary>
    Protected Function GetActionTermAndDocumentNumber(ByVal id_execution As Object) As String
        Dim sHTML As String = String.Empty
        Dim oDS As DataSet

        If id_execution Is DBNull.Value Then
            Return String.Empty
        Else
            sHTML = id_execution
        End If

        Dim sb As StringBuilder
        sb = New StringBuilder

        sb.Append("SELECT ")
        sb.Append("	D.data, ")
        sb.Append("	I.nume, TD.nume as tipdoc, ")
        sb.Append("	DEP.id_execution ")
        sb.Append("FROM v_Document_Executions_Penal DEP ")
        sb.Append("INNER JOIN v_Document D ON D.id_document = DEP.id_document ")
        sb.Append("INNER JOIN v_N_TipDocument TD ON D.id_tipdocument = TD.id ")
        sb.Append("INNER JOIN v_Document_Flux_Extern DFE ON D.id_document = DFE.id_document ")
        sb.Append("LEFT OUTER JOIN v_N_Institutie I ON DFE.id_institutie = I.id ")
        sb.Append("WHERE (D.complementary_penalty = 1 OR D.principal_penalty = 1 OR D.ComunicareaHotarari = 1 OR D.ConfirmareaInceperii = 1) ")
        sb.Append("AND DEP.id_execution = " & sHTML & " ")

        oDS = New DataSet("ds")
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, sb.ToString(), oDS, New String() {"dt"})

        If (oDS.Tables(0).Rows.Count = 0) OrElse (oDS.Tables(0).Rows(0)(0) Is DBNull.Value) Then
            Return String.Empty
        End If

        Dim sbHtml As New StringBuilder
        sbHtml.Append("<b>Tip document: </b>" & Me.FormatHelper(oDS.Tables(0).Rows(0)("tipdoc"), "-") & "<br /><br />")
        sbHtml.Append("<b>Data: </b>" & Me.FormatHelper(oDS.Tables(0).Rows(0)("data"), "-") & "<br /><br />")
        sbHtml.Append("<b>Emitent: </b>" & Me.FormatHelper(oDS.Tables(0).Rows(0)("nume"), "-") & "<br /><br />")

        Return sbHtml.ToString()
    End Function

    ''' <summary>
    ''' Same layout as the other document lists, restricted to documents flagged as complementary
    ''' penalty.
    ''' </summary>
    Protected Function GetPunereaInExecutare(ByVal id_execution As Object) As String
        Dim sHTML As String = String.Empty
        Dim oDS As DataSet

        If id_execution Is DBNull.Value Then
            Return String.Empty
        Else
            sHTML = id_execution
        End If

        Dim sb As StringBuilder
        sb = New StringBuilder

        sb.Append("SELECT ")
        sb.Append("	D.data, ")
        sb.Append("	DFE.data_confirmare, ")
        sb.Append("	I.nume, TD.nume as tipdoc, ")
        sb.Append("	DEP.id_execution ")
        sb.Append("FROM v_Document_Executions_Penal DEP ")
        sb.Append("INNER JOIN v_Document D ON D.id_document = DEP.id_document ")
        sb.Append("INNER JOIN v_N_TipDocument TD ON D.id_tipdocument = TD.id ")
        sb.Append("INNER JOIN v_Document_Flux_Extern DFE ON D.id_document = DFE.id_document ")
        sb.Append("LEFT OUTER JOIN v_N_Institutie I ON DFE.id_institutie = I.id ")
        sb.Append("WHERE D.complementary_penalty = 1 ")
        sb.Append("AND DEP.id_execution = " & sHTML & " ")

        oDS = New DataSet("ds")
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, sb.ToString(), oDS, New String() {"dt"})

        If (oDS.Tables(0).Rows.Count = 0) OrElse (oDS.Tables(0).Rows(0)(0) Is DBNull.Value) Then
            Return String.Empty
        End If

        Dim sbHtml As New StringBuilder

        For Each r As DataRow In oDS.Tables(0).Rows
            sbHtml.Append("<b>Tip document: </b>" & Me.FormatHelper(r("tipdoc"), "-") & "<br /><br />")
            sbHtml.Append("<b>Data: </b>" & Me.FormatHelper(r("data"), "-") & "<br /><br />")
            sbHtml.Append("<b>Emitent: </b>" & Me.FormatHelper(r("nume"), "-") & "<br /><br />")
        Next

        Return sbHtml.ToString()
    End Function

    ''' <summary>
    ''' DISTINCT merges rows that repeat the same date, issuer and type, for example one document
    ''' with several external flow rows. The inner join to the institution table drops documents
    ''' that have no issuer.
    ''' </summary>
    Protected Function GetComunicareaHotarariiDefinitive(ByVal id_execution As Object) As String
        Dim sHTML As String = String.Empty
        Dim oDS As DataSet


        If id_execution Is DBNull.Value Then
            Return String.Empty
        Else
            sHTML = id_execution
        End If

        Dim sb As StringBuilder
        sb = New StringBuilder

        sb.Append("SELECT distinct ")
        sb.Append("	D.data, ")
        sb.Append("	I.nume, TD.nume as tipdoc, ")
        sb.Append("	DEP.id_execution ")
        sb.Append("FROM v_Document_Executions_Penal DEP ")
        sb.Append("INNER JOIN v_Document D ON D.id_document = DEP.id_document ")
        sb.Append("INNER JOIN v_N_TipDocument TD ON D.id_tipdocument = TD.id ")
        sb.Append("INNER JOIN v_Document_Flux_Extern DFE ON D.id_document = DFE.id_document ")
        sb.Append("INNER JOIN v_N_Institutie I ON DFE.id_institutie = I.id ")
        sb.Append("WHERE D.ComunicareaHotarari = 1 ")
        sb.Append("AND DEP.id_execution = " & sHTML & " ")

        oDS = New DataSet("ds")
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, sb.ToString(), oDS, New String() {"dt"})

        If (oDS.Tables(0).Rows.Count = 0) OrElse (oDS.Tables(0).Rows(0)(0) Is DBNull.Value) Then
            Return String.Empty
        End If

        Dim sbHtml As New StringBuilder

        For Each r As DataRow In oDS.Tables(0).Rows
            sbHtml.Append("<b>Tip document: </b>" & Me.FormatHelper(r("tipdoc"), "-") & "<br /><br />")
            sbHtml.Append("<b>Data: </b>" & Me.FormatHelper(r("data"), "-") & "<br /><br />")
            sbHtml.Append("<b>Emitent: </b>" & Me.FormatHelper(r("nume"), "-") & "<br /><br />")
        Next

        Return sbHtml.ToString()
    End Function
End Class
