Imports Microsoft.ApplicationBlocks.Data
Imports System.Text
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities

Partial Public Class rap_registru_redactare
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Stored procedure read in two ways. GridDatabind calls it directly with a filter and three
    ''' output parameters. The preview handlers call it through ReportsUtilities.GetRegistryDataSet
    ''' with a page number and PAGE_SIZE.
    ''' </summary>
    Private Const RapPar_STORED_PROCEDURE As String = "GetRedactorsDocuments"
    Protected Const sNULLs As String = "<NULL>"

    ''' <summary>
    ''' Running row number shown in the repeater. Each handler sets it to (page - 1) * PAGE_SIZE
    ''' before binding, and Repeater1_ItemDataBound adds one per row, so the first row of page 2 is
    ''' shown as "1001.".
    ''' </summary>
    Private LIST_COUNTER As Integer = 0
    Dim ReportsFolder As String = String.Empty
    Dim ReportsURL As String = String.Empty
    ''' <summary>
    ''' Filled by the paged fetch and then used to size the page list; FillComboboxWithPages also
    ''' checks it for zero to add the "0-0" entry.
    ''' </summary>
    Private total_count As Integer = 0
    Private current_page As Integer = 0
    ''' <summary>
    ''' Rows per preview page; it drives the page count, the combo ranges and the starting value of
    ''' LIST_COUNTER.
    ''' </summary>
    Private PAGE_SIZE = 1000
    ''' <summary>
    ''' Counts PageIndexChanging and Sorting calls within one request, so GridDatabind runs only on
    ''' the first of them. It is a page field and starts again at 0 on every request.
    ''' </summary>
    Private many_times As Integer = 0


    ''' <summary>
    ''' Created anew on each load and used only to read the current institution parameter.
    ''' </summary>
    Private masterCtrl As MasterConfigController

    ''' <summary>
    ''' Runs the security load and check before anything else, sets the titles and client script on
    ''' every request, and binds the filter combos and the grid only on the first request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.libSecurity_load()
        Me.libSecurity_check()

        divTitle.InnerText = "Registrul de evidenţă a redactării hotărârilor"
        ' divTitle2 is reset from divTitle on every load because GetFilterString appends the
        ' filter description to it; without this reset the description would pile up across
        ' postbacks.
        divTitle2.InnerText = divTitle.InnerText


        ' GetFilterString reports validation problems through this placeholder and callers test
        ' IsErrorMessage, so clearing it here makes that test reflect only the current request.
        WcMessagePlaceholder1.ClearMessage()

        ' The physical folder is where Page_PreRenderComplete writes the exported .doc file, and
        ' the matching virtual path below is used to build its download link.
        ReportsFolder = Me.ApplicationPhysicalPath & "\Templates\Reports"
        ReportsURL = Me.ApplicationVirtualFolder & "/Templates/Reports"

        'PreviewButton
        btnPreview.Attributes.Add("onclick", _
                           "javascript:" & btnPreview.ClientID & ".disabled=true; " & WcMessagePlaceholder1.ClientID & "_divSystemMessages.innerText = ''; " & Page.ClientScript.GetPostBackEventReference(btnPreview, "") & ";")

        'allow long requests (up to 20 minutes)
        Response.Buffer = True
        ' Raised together with response buffering so large report exports are not cut off by the
        ' default script timeout.
        Server.ScriptTimeout = 1200

        '*** RETAIN SCROLL POSITION, EVEN ON POSTBACK
        '*** This means that after a postback, you'll see the cursor in the textbox
        '*** See: http://msdn2.microsoft.com/en-us/library/ms178347.aspx
        MaintainScrollPositionOnPostBack = True

        ' Code that runs on page load
        masterCtrl = New MasterConfigController()
        ' The magistrates filter is shown only when the configured current institution id equals
        ' 1; otherwise the placeholder keeps its markup visibility.
        If masterCtrl.GetParameters("id_institutie_curenta").Valoare_int.Value = 1 Then
            phMagistrati.Visible = True
        End If


        If Not IsPostBack Then
            ' Because the start date defaults to today, the first grid bind below already filters
            ' to hearings dated today or later ("data >= today").
            WcDataStart.Value = Date.Today
            '----------------------------

            WcComboTipDocument.AddDefaultItem = True
            ' GetFilterString ignores any combo whose selected value is "0", so the default item
            ' leaves that criterion out.
            WcComboTipDocument.BindWithSql("SELECT id, nume FROM dbo.fn_BL_GetSolutionDocumentTypes(null, 1)", Nothing)
            '----------------------------

            WcComboTipStadiuProcesual.AddDefaultItem = True
            WcComboTipStadiuProcesual.BindWithSql("SELECT id, nume, activ " & _
                                                  "FROM v_N_TipStadiuProcesual NOLOCK " & _
                                                  "WHERE activ = 1 " & _
                                                  "ORDER BY nume ", _
                                                  Nothing)
            '----------------------------

            WcComboRedactors.AddDefaultItem = True
            ' With the active column present and the query ordered by activ descending, active
            ' redactors come first; the list is limited to the session department.
            WcComboRedactors.ActiveColumnIsPresent = True

            'Modificat din cauza ca erau prea multi redactori in baza de date
            WcComboRedactors.BindWithSql("SELECT ID, Name, activ from v_L_Redactors where departmentID =" & Session("id_departament") & " order by activ desc", Nothing, "id", "name", "activ")
            '----------------------------

            ddlJudges.AddDefaultItem = True
            ddlJudges.ActiveColumnIsPresent = True
            ' Judges are staff whose function id matches the master-config entry
            ' id_functie_judecator and who either belong to the session department or are linked
            ' to it through v_local_personal_cfg. Active staff are listed first, then by full
            ' name.
            ddlJudges.BindWithSql("SELECT P.id_personal, P.nume + ' ' + P.prenume AS fullnume, P.activ " &
                "FROM v_Personal P " &
                "INNER JOIN v_Master_config M ON P.id_functie = M.valoare_int AND M.nume_parametru LIKE 'id_functie_judecator' " &
                "LEFT JOIN v_local_personal_cfg t on t.id_departament = " & Session("id_departament") & " AND t.id_personal = P.id_personal " &
                 "WHERE P.id_departament=" & Session("id_departament") & " OR  t.id is not null " &
                 "order by P.activ DESC, P.nume + ' ' + P.prenume", Nothing, "id_personal", "fullnume", "activ")

            '----------------------------

            ddlMagistrati.AddDefaultItem = True
            ddlMagistrati.ActiveColumnIsPresent = True
            ' Same selection as ddlJudges but keyed on the id_functie_magistrat configuration
            ' entry.
            ddlMagistrati.BindWithSql("SELECT P.id_personal, P.nume + ' ' + P.prenume AS fullnume, P.activ " &
                "FROM v_Personal P " &
                "INNER JOIN v_Master_config M ON P.id_functie = M.valoare_int AND M.nume_parametru LIKE 'id_functie_magistrat' " &
                "LEFT JOIN v_local_personal_cfg t on t.id_departament = " & Session("id_departament") & " AND t.id_personal = P.id_personal" &
                 " WHERE P.id_departament=" & Session("id_departament") & " OR t.id is not null" &
                    " order by P.activ DESC, P.nume + ' ' + P.prenume", Nothing, "id_personal", "fullnume", "activ")
            '----------------------------


            WcComboComplet.AddDefaultItem = True
            WcComboComplet.ActiveColumnIsPresent = True
            ' Panels (complete) of the session department, active ones first, then by name.
            WcComboComplet.BindWithSql("SELECT id_complet, nume, activ FROM v_complet WHERE id_departament=" & Session("id_departament") & " order by activ DESC, nume", Nothing, "id_complet", "nume", "activ")


            ' Must come after the combos are bound, because GridDatabind calls GetFilterString,
            ' which reads their SelectedValue.
            GridDatabind()
            ' -1 means no grid row is open for number editing; CourtsGridView1_RowCommand only
            ' restores a previous row when this is not -1.
            Session("previousRowNumber") = -1
            ' Hidden at first; rblSolutionEditingTimes_SelectedIndexChanged shows it for non-zero
            ' choices.
            pnlReferencePeriod.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Rebinds the editable grid with the full result of the stored procedure for the current
    ''' filter. Grid paging and sorting events, the filter button and a successful save all come
    ''' back here.
    ''' </summary>
    Private Sub GridDatabind()
        ' Array bounds 0..3 give the four parameters the procedure expects; the output values are
        ' not read after the call.
        Dim sqlparam(3) As SqlParameter
        With sqlparam
            .SetValue(New SqlParameter("@filter", SqlDbType.VarChar, 4000), 0)
            .SetValue(New SqlParameter("@total_count", SqlDbType.Int, 4, ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Default, 0), 1)
            .SetValue(New SqlParameter("@read_count", SqlDbType.Int, 4, ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Default, 0), 2)
            .SetValue(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Default, 0), 3)

            sqlparam(0).Value = GetFilterString()
            ' GetFilterString returns an empty string on a validation error. The filter is
            ' replaced by " 1 = 0 ", which no row satisfies, so the grid binds empty while the
            ' error message is shown.
            If WcMessagePlaceholder1.IsErrorMessage Then
                sqlparam(0).Value = " 1 = 0 "
            End If

        End With

        Dim DataSet1 As DataSet
        DataSet1 = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.StoredProcedure, RapPar_STORED_PROCEDURE, sqlparam)


        'bind the dataset to the datagrid
        CourtsGridView1.DataSource = DataSet1
        CourtsGridView1.DataBind()

    End Sub

    ''' <summary>
    ''' Concatenates str count times; for example count 3 with "ab" gives "ababab". A count of zero
    ''' or less returns an empty string.
    ''' </summary>
    Private Function MultiplyString(ByVal count As Integer, ByVal str As String) As String
        Dim regex As String
        regex = ""
        While count > 0
            regex = regex & str
            count = count - 1
        End While
        Return regex
    End Function

    ''' <summary>
    ''' Validates the filter, loads page 1 of the report into the repeater and switches to the
    ''' preview section. Because divPreview becomes visible, Page_PreRenderComplete later in the
    ''' same request writes the Word export.
    ''' </summary>
    Protected Sub btnPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPreview.Click
        Dim myfilter As String = GetFilterString()
        ' On a validation error nothing is loaded; the message set by GetFilterString is what the
        ' user sees.
        If WcMessagePlaceholder1.IsErrorMessage Then
        Else
            current_page = 1
            Dim read_count As Integer = 0
            Dim DataSet1 As DataSet
            DataSet1 = ReportsUtilities.GetRegistryDataSet(Me.ConnectionString, RapPar_STORED_PROCEDURE, myfilter, current_page, PAGE_SIZE, total_count, read_count)

            ' Setting EnforceConstraints to True makes the DataSet check any constraints it holds;
            ' a violation raises a ConstraintException here.
            DataSet1.EnforceConstraints = True
            DataSet1.Namespace = "EcrisRegistry"


            ' Page count by integer division. For example, 2500 rows gives 2499 \ 1000 + 1 = 3,
            ' 2000 rows gives 2, and 0 rows gives (-1) \ 1000 + 1 = 1.
            lblNumberOfPages.Text = CStr((total_count - 1) \ PAGE_SIZE + 1)
            ' Page 1 starts numbering at 0, so the first repeater row shows "1.".
            LIST_COUNTER = CInt((current_page - 1) * PAGE_SIZE)

            Repeater1.DataSource = DataSet1
            Repeater1.DataBind()

            divBasic.Visible = False
            divPreview.Visible = True

            ' Passes whole pages + 1 and the remainder. With 2500 rows this gives PageCount 3 and
            ' a remainder of 500, producing "1-1000", "1001-2000" and "2001-2500". With 2000 rows
            ' the remainder is 0, so only the two full ranges are listed.
            FillComboboxWithPages(total_count \ PAGE_SIZE + 1, total_count Mod PAGE_SIZE)

            ' Assumes the session holds a clPageSessionParameters under "SessionParameters"; if it
            ' is missing, the cast yields Nothing and the PRINT assignment throws a
            ' NullReferenceException.
            CType(Session("SessionParameters"), clPageSessionParameters).PRINT = True

            ' A new stamp gives this preview its own export file name; Page_PreRenderComplete
            ' reuses it while it stays valid.
            hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
        End If
    End Sub

    ''' <summary>
    ''' Returns to the filter view. Hiding divPreview also stops Page_PreRenderComplete from
    ''' exporting on this request.
    ''' </summary>
    Protected Sub btnInapoi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInapoi.Click
        divBasic.Visible = True
        divPreview.Visible = False

        ' set datasource to empty dataset
        Dim ds As New DataSet()
        ' The repeater binds to the first table of the DataSet, so an empty table clears all
        ' rendered rows.
        ds.Tables.Add(New DataTable())

        Repeater1.DataSource = ds
        ' Reset before binding so a later preview starts its numbering from zero.
        LIST_COUNTER = 0
        Repeater1.DataBind()
    End Sub

    ''' <summary>
    ''' Protected so binding expressions in the page markup can call it; formatting is done by
    ''' ReportsUtilities.
    ''' </summary>
    Protected Function FormatHelper(ByVal mydata As Object, ByVal sNullValue As String) As String
        Return ReportsUtilities.FormatHelper(mydata, sNullValue)
    End Function

#Region "PAGES COMBO UTILITIES"
    ''' <summary>
    ''' Rebuilds the page selector. Each entry's text is a row range and its value is the 1-based
    ''' page number that comboPages_SelectedIndexChanged fetches.
    ''' </summary>
    Private Sub FillComboboxWithPages(ByVal PageCount As Integer, ByVal LastPageItemsCount As Integer)

        comboPages.Items.Clear()

        Dim item As ListItem
        For i As Integer = 1 To PageCount - 1
            ' Full pages only. For i = 2 the entry reads "1001-2000" with value "2".
            item = New ListItem((((i - 1) * PAGE_SIZE) + 1).ToString() + "-" + (i * PAGE_SIZE).ToString(), (i.ToString()))
            comboPages.Items.Add(item)
        Next

        ' add an item with all the rest
        If LastPageItemsCount > 0 Then
            ' Partial last page. For PageCount 3 and 500 leftover rows the text is "2001-2500" and
            ' the value is "3".
            Dim x As ListItem = New ListItem(((PageCount - 1) * PAGE_SIZE + 1).ToString() + "-" + ((PageCount - 1) * PAGE_SIZE + 1 + LastPageItemsCount - 1).ToString(), PageCount.ToString())
            comboPages.Items.Add(x)
        End If

        ' With no rows neither loop nor remainder adds an entry, so a single "0-0" item keeps the
        ' selector and the label below from being empty.
        If total_count = 0 Then
            Dim y As ListItem = New ListItem("0-0", ("0"))
            comboPages.Items.Add(y)
        End If

        ' Shows the 1-based position of the selected entry and its range, for example "1
        ' [1-1000]".
        lblCurrentPage.Text = (comboPages.SelectedIndex + 1) & " [" & comboPages.SelectedItem.Text & "]"
    End Sub


    ''' <summary>
    ''' Loads another page of the preview. The filter is rebuilt from the current form values, and
    ''' LIST_COUNTER is set so numbering continues. For example, page 3 starts at 2000, so its first
    ''' row shows "2001.".
    ''' </summary>
    Protected Sub comboPages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboPages.SelectedIndexChanged
        Dim myfilter As String = GetFilterString()
        If WcMessagePlaceholder1.IsErrorMessage Then
        Else
            current_page = Integer.Parse(comboPages.SelectedValue)

            Dim read_count As Integer = 0
            Dim DataSet1 As DataSet
            DataSet1 = ReportsUtilities.GetRegistryDataSet(Me.ConnectionString, RapPar_STORED_PROCEDURE, myfilter, current_page, PAGE_SIZE, total_count, read_count)

            DataSet1.EnforceConstraints = True
            DataSet1.Namespace = "EcrisRegistry"

            LIST_COUNTER = CInt((current_page - 1) * PAGE_SIZE)

            Repeater1.DataSource = DataSet1
            Repeater1.DataBind()

            lblCurrentPage.Text = (comboPages.SelectedIndex + 1) & " [" & comboPages.SelectedItem.Text & "]"

            CType(Session("SessionParameters"), clPageSessionParameters).PRINT = True
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Runs after all event handlers, so the repeater already holds the page chosen in this
    ''' request. It renders that page to HTML, wraps it as a Word document, saves it in
    ''' ReportsFolder and points the download link at it.
    ''' </summary>
    Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRenderComplete
        If divPreview.Visible = True Then
            'clear report file (delete old ones)
            ReportsUtilities.ClearOldTempFiles(ReportsFolder)

            ' formatting html document for word export
            Dim parsed_html_doc As StringBuilder = New StringBuilder()

            Dim html_writer As New HtmlTextWriter(New System.IO.StringWriter(parsed_html_doc))
            ' Rendering the repeater into a StringBuilder-backed writer captures exactly the rows
            ' currently bound.
            Repeater1.RenderControl(html_writer)

            ' InnerWriter is the StringWriter over parsed_html_doc, so this returns the rendered
            ' markup.
            Dim html_body As String = html_writer.InnerWriter.ToString()

            ' OPTIMIZE html code
            html_body = ReportsUtilities.CompressHtmlText(html_body)

            ' The header uses the upper-cased institution name, the department name and divTitle2.
            ' By this point divTitle2 may include the filter description that GetFilterString
            ' appended in this request.
            html_body = ReportsUtilities.GetHeader(UCase(Session("nume_institutie")), CStr(Session("nume_dep")), divTitle2.InnerText) + "<br />" + vbCrLf + _
                        html_body
            html_body = ReportsUtilities.FormatHtmlDocument(html_body, CStr(Session("nume_user")))

            Dim sDocumentFileName As String = String.Empty
            ' If the hidden stamp is missing or not in stamp form, a new one is generated before
            ' it becomes part of the file name.
            If Not ReportsUtilities.IsReportStamp(hiddenReportStamp.Value) Then
                hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
            End If
            ' Example name: "r" + stamp + "GetRedactorsDocuments_(1001-2000).doc"; the range comes
            ' from the selected page entry.
            sDocumentFileName = "r" & hiddenReportStamp.Value & "GetRedactorsDocuments_(" & comboPages.SelectedItem.Text.Trim() & ").doc"

            ReportsUtilities.PutStringToFile(html_body, ReportsFolder & "\" & sDocumentFileName)

            ' The paper size and orientation follow the A3 and landscape radio buttons.
            ReportsUtilities.FormatWordDocument(ReportsFolder & "\" & sDocumentFileName, rbA3.Checked, rbLandscape.Checked, 8, 0.7)

            hypDownloadDocument.NavigateUrl = ReportsURL & "\" & sDocumentFileName
            hypDownloadDocument.Text = sDocumentFileName
        End If
    End Sub


    ''' <summary>
    ''' Only Item and AlternatingItem rows advance the counter, so header, footer and separator
    ''' templates do not shift the numbering.
    ''' </summary>
    Protected Sub Repeater1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles Repeater1.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            LIST_COUNTER += 1

            'For number order paging
            Dim lblNrCrt As Label = DirectCast(e.Item.FindControl("lblNrCrt"), Label)
            lblNrCrt.Text = LIST_COUNTER & "."

            Dim lblID As Label = DirectCast(e.Item.FindControl("lblID"), Label)
            Dim litid As String = lblID.Text.ToString

        End If
    End Sub

    ''' <summary>
    ''' Any choice other than "0" shows the reference-period panel. GetFilterString needs its
    ''' editing dates for choices "1" and "2".
    ''' </summary>
    Protected Sub rblSolutionEditingTimes_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rblSolutionEditingTimes.SelectedIndexChanged
        If rblSolutionEditingTimes.SelectedValue <> "0" Then
            pnlReferencePeriod.Visible = True
        Else
            pnlReferencePeriod.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Builds the SQL condition passed to the stored procedure, plus a readable description, from
    ''' every filter control. On any date validation failure it sets the error message and returns
    ''' String.Empty at once, before the title is updated; callers detect this through
    ''' IsErrorMessage.
    ''' </summary>
    Private Function GetFilterString() As String
        Dim oFilterList As ReportsUtilities.clFilterList = New ReportsUtilities.clFilterList
        oFilterList.resetList()

        'id_departament
        Dim id_departament As String = ""
        Dim departament As String = ""
        Dim oSQL As CSQL_sql = New CSQL_sql(Page)

        ' Collects every department the current user is configured for in v_local_personal_cfg.
        oSQL.OpenX("select l_p_c.id_departament, departament " & _
" from v_local_personal_cfg l_p_c where l_p_c.id_personal=" & Session("id_user"))

        ' Each row adds its id and name followed by a comma, for example "3,7,".
        Do While Not oSQL.EOF
            id_departament = id_departament & oSQL.DaAsString("id_departament") & ","
            departament = departament & oSQL.DaAsString("departament") & ","
            oSQL.MoveNext()
        Loop

        ' Drops the trailing comma, turning "3,7," into " id_departament in (3,7)". With no rows
        ' both strings stay empty, and that empty condition is what gets added.
        If Not String.IsNullOrEmpty(id_departament) Then
            id_departament = " id_departament in (" & id_departament.Substring(0, id_departament.Length - 1) & ")"
            departament = departament.Substring(0, departament.Length - 1)
        End If

        oFilterList.add(id_departament, "Departament(e): " & departament & " ")

        'Data Sedinta
        If (WcDataStart.isValidStrict() Or WcDataStart.isEmptyStrict()) And (WcDataStop.isValidStrict Or WcDataStop.isEmptyStrict) Then
            If WcDataStart.isEmptyStrict And WcDataStop.isEmptyStrict Then
                '' no data filter
            ElseIf WcDataStart.isValidStrict And WcDataStop.isEmptyStrict Then
                ' from
                oFilterList.add(" data >= convert(datetime,'" & WcDataStart.sDate & "',103) ", "Data şedinţei în perioada: " & WcDataStart.sDate & " - ... ")
            ElseIf WcDataStart.isEmptyStrict And WcDataStop.isValidStrict Then
                ' Style 103 in SQL Server's convert reads dd/mm/yyyy, and adding 1 to a datetime
                ' adds a day. So "< stop + 1" keeps the whole stop day; a stop of 15/03 becomes
                ' data < 16/03 00:00.
                oFilterList.add(" data < convert(datetime,'" & WcDataStop.sDate & "',103) + 1 ", "Data şedinţei în perioada: ... - " & WcDataStop.sDate & " ")
            ElseIf WcDataStart.isValidStrict And WcDataStop.isValidStrict Then
                ' A start date later than the stop date is rejected with an error instead of
                ' producing an empty range.
                If WcDataStart.dDate <= WcDataStop.dDate Then
                    oFilterList.add(" data >= convert(datetime,'" & WcDataStart.sDate & "',103) and data < convert(datetime,'" & WcDataStop.sDate & "',103) + 1 ", "Data şedinţei în perioada: " & WcDataStart.sDate & " - " & WcDataStop.sDate & " ")
                Else
                    WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.From_date_must_be_before_To_date
                    Return String.Empty
                End If
            End If
        Else
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Filter_dates_are_not_specified_correctly
            Return String.Empty
        End If


        'tip document
        If WcComboTipDocument.combo.SelectedValue <> "0" Then
            ' ToIdLiteral puts only an integer into the SQL text; a non-numeric value raises an
            ' exception out of this method.
            oFilterList.add(" id_tipdocument = " & ToIdLiteral(WcComboTipDocument.combo.SelectedValue) & " ", "document: " & WcComboTipDocument.combo.SelectedItem.Text & " ")
        End If


        'Data pronuntare
        If (WcDataProStart.isValidStrict() Or WcDataProStart.isEmptyStrict()) And (WcDataProStop.isValidStrict Or WcDataProStop.isEmptyStrict) Then
            ' Same four-case rule as the hearing dates, applied to the pronouncement date.
            If WcDataProStart.isEmptyStrict And WcDataProStop.isEmptyStrict Then
                '' no data filter
            ElseIf WcDataProStart.isValidStrict And WcDataProStop.isEmptyStrict Then
                ' from
                oFilterList.add(" data_pronuntare >= convert(datetime,'" & WcDataProStart.sDate & "',103) ", "Data pronunţării în perioada: " & WcDataProStart.sDate & " - ... ")
            ElseIf WcDataProStart.isEmptyStrict And WcDataProStop.isValidStrict Then
                oFilterList.add(" data_pronuntare < convert(datetime,'" & WcDataProStop.sDate & "',103) + 1 ", "Data pronunţării în perioada: ... - " & WcDataProStop.sDate & " ")
            ElseIf WcDataProStart.isValidStrict And WcDataProStop.isValidStrict Then
                If WcDataProStart.dDate <= WcDataProStop.dDate Then
                    ' Both ends are inclusive by day, using the same "+ 1" upper bound as the
                    ' hearing date range.
                    oFilterList.add(" data_pronuntare >= convert(datetime,'" & WcDataProStart.sDate & "',103) and data_pronuntare < convert(datetime,'" & WcDataProStop.sDate & "',103) + 1 ", "Data pronunţării în perioada: " & WcDataProStart.sDate & " - " & WcDataProStop.sDate & " ")
                Else
                    WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.From_date_must_be_before_To_date
                    Return String.Empty
                End If
            End If
        Else
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Filter_dates_are_not_specified_correctly
            Return String.Empty
        End If

        'Cale de atac
        If WcComboTipStadiuProcesual.combo.SelectedValue <> "0" Then
            oFilterList.add(" id_tipstadiuprocesual = " & ToIdLiteral(WcComboTipStadiuProcesual.combo.SelectedValue) & " ", "Tip cale de atac: " & WcComboTipStadiuProcesual.combo.SelectedItem.Text & " ")
        End If

        'Redactor
        If WcComboRedactors.combo.SelectedValue <> "0" Then
            oFilterList.add(" RedactorID = " & ToIdLiteral(WcComboRedactors.combo.SelectedValue) & " ", "Redactor: " & WcComboRedactors.combo.SelectedItem.Text & " ")
        End If

        'Magistrat
        If ddlMagistrati.combo.SelectedValue <> "0" Then
            ' Both the magistrate and the judge selections filter the same column,
            ' id_personal_redactare.
            oFilterList.add(" id_personal_redactare = " & ToIdLiteral(ddlMagistrati.combo.SelectedValue) & " ", "Magistrat: " & ddlMagistrati.combo.SelectedItem.Text & " ")
        End If

        'JudecatorSemnatar
        If ddlJudges.combo.SelectedValue <> "0" Then
            oFilterList.add(" id_personal_redactare = " & ToIdLiteral(ddlJudges.combo.SelectedValue) & " ", "Judecator: " & ddlJudges.combo.SelectedItem.Text & " ")
        End If


        ' "0" selects pronounced solutions still without an editing date. "1" selects solutions
        ' edited within the range on or before EndDate, and "2" those edited within the range
        ' after EndDate. Any other value adds nothing.
        Select Case rblSolutionEditingTimes.SelectedValue
            Case "0"
                oFilterList.add(" data_pronuntare <= getDate() AND data_redactare IS NULL ", "Afişează soluţii în curs de redactare")
            Case "1"
                ' Unlike the hearing range, both editing dates are required here; an empty end is
                ' reported as an error.
                If diEditingDateFrom.isValid() AndAlso diEditingDateTo.isValid() AndAlso Not diEditingDateFrom.isEmpty() AndAlso Not diEditingDateTo.isEmpty() Then
                    oFilterList.add(" data_redactare >= convert(datetime,'" & diEditingDateFrom.sDate & "',103) AND data_redactare < convert(datetime,'" & diEditingDateTo.sDate & "',103) + 1 AND data_redactare <= EndDate ", "Afişează soluţiile redactate la termen")
                Else
                    WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Filter_dates_are_not_specified_correctly
                    Return String.Empty
                End If
            Case "2"
                If diEditingDateFrom.isValid AndAlso diEditingDateTo.isValid() AndAlso Not diEditingDateFrom.isEmpty AndAlso Not diEditingDateTo.isEmpty Then
                    oFilterList.add(" data_redactare >= convert(datetime,'" & diEditingDateFrom.sDate & "',103) AND data_redactare < convert(datetime,'" & diEditingDateTo.sDate & "',103) + 1 AND data_redactare > EndDate ", "Cu redactare intarziata")
                Else
                    WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Filter_dates_are_not_specified_correctly
                    Return String.Empty
                End If
        End Select


        'Complet
        If WcComboComplet.combo.SelectedValue <> "0" Then
            oFilterList.add(" id_complet = " & ToIdLiteral(WcComboComplet.combo.SelectedValue) & " ", "Complet: " & WcComboComplet.combo.SelectedItem.Text & " ")
        End If


        'Text in field 'Numar complet'
        If Not txtNRtextbox.Text.Trim().Equals(String.Empty) Then
            ' Substring match with % on both sides. Single quotes are doubled so the text stays
            ' inside the SQL literal; "O'Brien" becomes "O''Brien".
            oFilterList.add(" numar like '%" & txtNRtextbox.Text.Trim().Replace("'", "''") & "%' ", " numar: " & txtNRtextbox.Text.Trim() & " ")
        End If

        'Text in field 'Numarul dosar'
        If Not txtNumarulDeDosar.Text.Trim().Equals(String.Empty) Then
            ' Exact match on the national dossier number, using the same quote doubling.
            oFilterList.add(" numar_national = '" & txtNumarulDeDosar.Text.Trim().Replace("'", "''") & "' ", " Numarul de dosar: " & txtNumarulDeDosar.Text.Trim() & " ")
        End If

        'numar is null or numar = ''
        If chkNoNumbersOnly.Checked Then
            ' Treats both NULL and an empty string as "no number assigned".
            oFilterList.add(" (numar is null or numar = '') ", Resources.GlobalResources.numar_is_not_assigned)
        End If

        If chk3DaysExpiration.Checked Then
            ' Keeps rows whose DaysToGo is between 0 and 3 inclusive.
            oFilterList.add(" 0 <= DaysToGo and DaysToGo <= 3 ", "Perioada critică (3 zile)")
        End If

        ' Reached only when every check passed, so the title shows the filter description only for
        ' a valid filter.
        divTitle2.InnerHtml = "<b>" & divTitle2.InnerHtml & "</b>" & oFilterList.ResultText

        ' The combined condition from oFilterList is what GridDatabind and the preview handlers
        ' send to the stored procedure.
        Return oFilterList.ResultFilter
    End Function

    ''' <summary>
    ''' Closes any open edit row and rebinds the grid; the many_times guard lets only the first call
    ''' in a request query the database.
    ''' </summary>
    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
        Session("previousRowNumber") = -1

        If many_times = 0 Then
            GridDatabind()
        End If
        many_times += 1
        'Se apeleaza de 2 ori (ajaxToolkit-unknwon bug)
    End Sub

    ''' <summary>
    ''' Same reset-and-rebind as paging, under the same once-per-request guard.
    ''' </summary>
    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles CourtsGridView1.Sorting
        Session("previousRowNumber") = -1

        If many_times = 0 Then
            GridDatabind()
        End If
        many_times += 1
        'Se apeleaza de 2 ori (ajaxToolkit-unknwon bug)
    End Sub


    ''' <summary>
    ''' For each data row, sets the buttons in cells 1 and 2 from a modify ("M") permission check;
    ''' the check runs once per row. Rows without a redactor (id -1) are locked and show the
    ''' original number.
    ''' </summary>
    Protected Sub CourtsGridView1_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles CourtsGridView1.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim btnEdit As Button = e.Row.Cells(2).Controls(0)
            Dim btnSave As Button = e.Row.Cells(1).Controls(0)


            Dim dicSecurity As Hashtable
            Dim IsUserAuthorized As Boolean
            Dim retVal As Integer
            dicSecurity = PermissionController.CheckPermission("rap_registru_redactare.aspx", "M", Session("id_user"), Session("id_departament"))
            IsUserAuthorized = Convert.ToBoolean(dicSecurity("UserIsAuthorised"))
            retVal = Convert.ToInt32(dicSecurity("RetVal"))
            ' The button is enabled only when the permission check returns RetVal > 0 and
            ' UserIsAuthorised is true.
            btnSave.Enabled = CBool(retVal > 0 And IsUserAuthorized)


            ' A redactor id of -1 means no redactor is linked. The button stays disabled, the
            ' number box shows the original number and the year label is cleared.
            If DirectCast(e.Row.FindControl("lblRedactorID"), Label).Text = "-1" Then
                btnSave.Enabled = False
                DirectCast(e.Row.FindControl("txbNumar"), TextBox).Text = DirectCast(e.Row.FindControl("lblOriginalNumber"), Label).Text
                DirectCast(e.Row.FindControl("lblYear"), Label).Text = String.Empty
            ElseIf Not (DirectCast(e.Row.FindControl("txbNumar"), TextBox).Text.Equals(String.Empty)) Then
            End If

            ' Every data row leaves binding with the btnEdit button disabled, whatever the
            ' permission result.
            btnEdit.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' Handles the per-row edit and save commands for the decision number. Edit proposes the first
    ''' free number for the row's redactor and year; Save stores it through Document_UpdateNumar,
    ''' then refreshes the ECLI code and the counters. Only one row is kept open at a time through
    ''' Session("previousRowNumber").
    ''' </summary>
    Protected Sub CourtsGridView1_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles CourtsGridView1.RowCommand
        ' Throttle the calls of this event: only 1 call per second
        ' Returns if called more than once in 1 sec
        If Session("CommandTime") Is Nothing Then Session("CommandTime") = New Date(1)
        Dim iInterval As Long = DateDiff(DateInterval.Second, CDate(Session("CommandTime")), Now())
        If iInterval < 1 Then Return
        ' The time is recorded only after the check passes, so rejected clicks do not extend the
        ' wait.
        Session("CommandTime") = Now()
        WcMessagePlaceholder1.ClearMessage()

        Dim previous_row As GridViewRow = Nothing
        Dim newNumar As String = String.Empty
        Dim originalNumar As String = String.Empty
        Dim actualValue As Integer = 0
        Dim iRowIndex As String = e.CommandArgument.ToString()

        Dim [current_row] As GridViewRow

        Try
            ' The command argument is the row index. A non-numeric or out-of-range value makes the
            ' command return without any message.
            current_row = CourtsGridView1.Rows(Integer.Parse(iRowIndex))
        Catch ex As Exception
            Return
        End Try

        ' When a different row was open before, that row is put back to its idle state: its
        ' buttons are reset, its number is reloaded and its box is disabled.
        If Session("previousRowNumber") <> e.CommandArgument And Not (CInt(Session("previousRowNumber")) = -1) Then
            '' Clear previous modifiable row
            Dim previousRowEditButton As Button = CourtsGridView1.Rows(CInt(Session("previousRowNumber"))).Cells(1).Controls(0)
            Dim previousRowSaveButton As Button = CourtsGridView1.Rows(CInt(Session("previousRowNumber"))).Cells(2).Controls(0)

            previousRowEditButton.Enabled = True
            previousRowSaveButton.Enabled = False

            ''clear previous number
            Try
                Dim document As New ECRIS.Court.BusinessLogic.DocumentController
                Dim id_document As Long = Long.Parse(DirectCast(CourtsGridView1.Rows(CInt(Session("previousRowNumber"))).FindControl("lblDocumentID"), Label).Text)
                ' Restores the stored number from the document record. Any failure, such as an
                ' unparsable id or a missing record, blanks the box instead.
                DirectCast(CourtsGridView1.Rows(CInt(Session("previousRowNumber"))).FindControl("txbNumar"), TextBox).Text = document.GetById(id_document).Numar.ToString()

            Catch ex As Exception
                DirectCast(CourtsGridView1.Rows(CInt(Session("previousRowNumber"))).FindControl("txbNumar"), TextBox).Text = ""
            End Try


            DirectCast(CourtsGridView1.Rows(CInt(Session("previousRowNumber"))).FindControl("txbNumar"), TextBox).Enabled = False
        End If

        ' Remembers this row so the next command on another row can restore it.
        Session("previousRowNumber") = e.CommandArgument
        Dim txbNumar As TextBox = DirectCast([current_row].FindControl("txbNumar"), TextBox)
        Dim editButton As Button = DirectCast([current_row].Cells(1).Controls(0), Button)
        Dim saveButton As Button = DirectCast([current_row].Cells(2).Controls(0), Button)

        If e.CommandName = "EditButtonField" Then
            actiune = "modifica"
            actiune__ = "M"

            ' Builds the audit text from fixed cell positions 3 to 13, so changing the grid's
            ' column order means updating these indexes. Empty cells are rendered as "&nbsp;",
            ' which is replaced by a space.
            Dim action As String = "actiune=Editare&id_document=" + DirectCast(current_row.FindControl("lblDocumentID"), Label).Text + _
             "&id_redactor=" & DirectCast(current_row.FindControl("lblRedactorID"), Label).Text & "&nr_dosar=" & current_row.Cells(4).Text & _
             "&data_pronuntare=" & current_row.Cells(3).Text.Replace("&nbsp;", " ") & "&nume_redactor=" & current_row.Cells(5).Text.Replace("&nbsp;", " ") & _
             "&data_redactare=" & current_row.Cells(6).Text.Replace("&nbsp;", " ") & "&data_conceptei=" & current_row.Cells(7).Text.Replace("&nbsp;", " ") & _
             "&data_sedinta=" & current_row.Cells(9).Text.Replace("&nbsp;", " ") & "&nume_complet=" & current_row.Cells(10).Text.Replace("&nbsp;", " ") & _
             "&stadiu_procesual=" & current_row.Cells(11).Text.Replace("&nbsp;", " ") & "&motiv_amanare_editare=" & current_row.Cells(12).Text.Replace("&nbsp;", " ") & _
             "&solutia=" & current_row.Cells(13).Text.Replace("&nbsp;", " ")
            Dim iYearDataPronuntare As Integer

            '' Find the first free number in a year (iYearDataPronuntare, iCurrentRedactorID)
            Dim iCurrentRedactorID As Integer
            ' A redactor id of -1 means no redactor is linked, so no number can be proposed.
            If Not DirectCast(current_row.FindControl("lblRedactorID"), Label).Text.Equals("-1") Then
                iCurrentRedactorID = Integer.Parse(DirectCast(current_row.FindControl("lblRedactorID"), Label).Text)
            Else
                WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.No_redactor_is_related_to_the_selected_document
                Return
            End If

            Try
                ' Numbers are unique per redactor and year, so the pronouncement year must parse;
                ' otherwise the command stops with an error.
                iYearDataPronuntare = Integer.Parse(DirectCast(current_row.FindControl("lblYearDataPronuntare"), Label).Text)
            Catch ex As Exception
                WcMessagePlaceholder1.ErrorMessage = "Data pronuntare!"
                Return
            End Try

            Dim query As New System.Text.StringBuilder
            Dim iNewNumber As Integer
            ' Takes the used numbers of this redactor and year from both the current and the
            ' archive registry. UNION removes duplicates, and the result is sorted ascending.
            query.Append("SELECT * FROM (select distinct ")
            query.Append(vbTab & "numar_int ")
            query.Append("from ")
            query.Append(vbTab & "v_registru_redactare_hotarare2 ")
            query.Append("where RedactorID = " & iCurrentRedactorID.ToString & " ")
            query.Append("and numar_year = " & iYearDataPronuntare.ToString & " ")
            query.Append("and numar_int is not null ")
            query.Append("UNION SELECT DISTINCT numar_int FROM v_Arhiva_Registru_Redactare_Hotarare ")
            query.Append("where RedactorID = " & iCurrentRedactorID.ToString & " ")
            query.Append("and numar_year = " & iYearDataPronuntare.ToString & " ")
            query.Append("and numar_int is not null) T ")
            query.Append("order by numar_int ")

            Dim retDS As DataSet = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, query.ToString)
            ' Finds the first gap. Used numbers 1, 2, 4 give 3; used numbers 1, 2, 3 give 4; no
            ' rows, or a list starting at 2, give 1.
            iNewNumber = 1
            If retDS.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In retDS.Tables(0).Rows
                    Dim iNr As Integer = CInt(row("numar_int"))
                    If iNewNumber < CInt(row("numar_int")) Then
                        Exit For
                    End If
                    iNewNumber = iNewNumber + 1
                Next
            End If

            '' Set button disabled for already modifyed row
            action = action & "&numar_existent=" & txbNumar.Text & "&numar_propus=" & iNewNumber.ToString

            ' The audit entry records both the existing number and the proposed one before the box
            ' is overwritten.
            Security_Check.LogOperation(Me, 0, action)

            ' The proposal is only placed in the box; the user can change it, and nothing is
            ' stored until Save.
            txbNumar.Text = iNewNumber.ToString
            txbNumar.Enabled = True
            editButton.Enabled = False
            saveButton.Enabled = True

        ElseIf e.CommandName = "SaveButtonField" Then
            actiune = "modifica"
            actiune__ = "M"

            Dim action As String = "actiune=Salvare&id_document=" + DirectCast(current_row.FindControl("lblDocumentID"), Label).Text + _
 "&id_redactor=" & DirectCast(current_row.FindControl("lblRedactorID"), Label).Text & "&nr_dosar=" & current_row.Cells(4).Text & _
 "&data_pronuntare=" & current_row.Cells(3).Text.Replace("&nbsp;", " ") & "&nume_redactor=" & current_row.Cells(5).Text.Replace("&nbsp;", " ") & _
 "&data_redactare=" & current_row.Cells(6).Text.Replace("&nbsp;", " ") & "&data_conceptei=" & current_row.Cells(7).Text.Replace("&nbsp;", " ") & _
 "&data_sedinta=" & current_row.Cells(9).Text.Replace("&nbsp;", " ") & "&nume_complet=" & current_row.Cells(10).Text.Replace("&nbsp;", " ") & _
 "&stadiu_procesual=" & current_row.Cells(11).Text.Replace("&nbsp;", " ") & "&motiv_amanare_editare=" & current_row.Cells(12).Text.Replace("&nbsp;", " ") & _
 "&solutia=" & current_row.Cells(13).Text.Replace("&nbsp;", " ")

            Dim iNumber As Integer
            ' Replacing "-" with "~" makes any minus sign fail parsing, so negative numbers are
            ' rejected. Zero is rejected by the thrown exception, and overflow hits the same
            ' message. An empty box becomes 0, which is sent as NULL to clear the number.
            If txbNumar.Text.Trim.Length > 0 Then
                Try
                    iNumber = Integer.Parse(Trim(txbNumar.Text.Replace("-", "~")))
                    If iNumber = 0 Then
                        Throw New ArgumentException("")
                    End If
                Catch ex As Exception
                    WcMessagePlaceholder1.ErrorMessage = "'" & txbNumar.Text & "' nu este numeric sau valoarea este prea mare."
                    Return
                End Try
            Else
                iNumber = 0
            End If
            ' Indexes 0..4 hold five parameters; index 4 is the output error code read after the
            ' call.
            Dim sqlparam(4) As SqlParameter
            Dim iYear As Integer
            With sqlparam
                .SetValue(New SqlParameter("@id_document", SqlDbType.BigInt, 4), 0)
                .SetValue(New SqlParameter("@RedactorID", SqlDbType.Int, 4), 1)
                .SetValue(New SqlParameter("@numar_int", SqlDbType.Int, 4), 2)
                .SetValue(New SqlParameter("@numar_year", SqlDbType.Int, 4), 3)
                .SetValue(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Default, 0), 4)

                sqlparam(0).Value = Long.Parse(CType(current_row.FindControl("lblDocumentID"), Label).Text)
                sqlparam(1).Value = Integer.Parse(CType(current_row.FindControl("lblRedactorID"), Label).Text)
                ' Only positive numbers are stored; 0 becomes DBNull.
                If iNumber > 0 Then
                    sqlparam(2).Value = iNumber
                Else
                    sqlparam(2).Value = DBNull.Value
                End If
                iYear = 0
                ' A blank year label is sent as NULL, and iYear stays 0 for the error text.
                If Not Trim(DirectCast(current_row.FindControl("lblYearDataPronuntare"), Label).Text).Equals(String.Empty) Then
                    iYear = Integer.Parse(CType(current_row.FindControl("lblYearDataPronuntare"), Label).Text)
                    sqlparam(3).Value = Integer.Parse(CType(current_row.FindControl("lblYearDataPronuntare"), Label).Text)
                Else
                    sqlparam(3).Value = DBNull.Value
                End If

            End With
            SqlHelper.ExecuteNonQuery(Me.ConnectionString, CommandType.StoredProcedure, "Document_UpdateNumar", sqlparam)

            ' -1 means the number is already used for this redactor and year. A positive value is
            ' any other failure, and every other value, including 0, counts as success.
            Dim iRetCode As Integer = Convert.ToInt32(sqlparam(4).Value)

            If iRetCode = -1 Then
                WcMessagePlaceholder1.ErrorMessage = "Numar: " & iNumber & _
                    "<br />Redactor: " & current_row.Cells(8).Text & _
                    "<br />An: " & iYear.ToString & "<br />e folosit deja."
                Return
            ElseIf iRetCode > 0 Then
                WcMessagePlaceholder1.ErrorMessage = "Eroare la modificare numar hotarare: " & iRetCode.ToString
                Return
            Else
                '' Update ECLI Code
                Dim documentController As New DocumentController
                Dim documentInstance As Document = documentController.GetById(Long.Parse(CType(current_row.FindControl("lblDocumentID"), Label).Text))
                ' Recomputes the ECLI code with the session's codECLI. The document is saved only
                ' when the code changed and its type closes a dossier. A failure sets an error
                ' message but does not stop the counters and logging that follow.
                Dim codeECLI As String = documentInstance.GetECLICode(Session("codECLI"))
                If documentInstance.CodECLI <> codeECLI Then
                    documentInstance.CodECLI = codeECLI
                    Try
                        If ECRIS.Court.BusinessLogic.DocumentTypeController.IsDocumentTypeThatCloseADossier(documentInstance.Id_tipdocument) Then
                            documentController.Update(documentInstance)
                        End If

                    Catch ex As Exception
                        WcMessagePlaceholder1.ErrorMessage = "Eroare la modificare numar hotarare: nu s-a putut actualiza codul ECLI"
                    End Try
                End If

                ' Update counters...
                If Not Trim(DirectCast(current_row.FindControl("lblYearDataPronuntare"), Label).Text).Equals(String.Empty) Then
                    ' ReDim without Preserve replaces the array with two fresh slots for the
                    ' counter procedure.
                    ReDim sqlparam(1)
                    With sqlparam
                        .SetValue(New SqlParameter("@Year", SqlDbType.Int, 4), 0)
                        .SetValue(New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Default, 0), 1)

                        sqlparam(0).Value = Integer.Parse(CType(current_row.FindControl("lblYearDataPronuntare"), Label).Text)
                    End With
                    ' Counters are refreshed only when the row has a pronouncement year.
                    SqlHelper.ExecuteNonQuery(Me.ConnectionString, CommandType.StoredProcedure, "Redactors_RefreshCounters", sqlparam)
                End If

                action = action & "&numar_salvat=" & txbNumar.Text

                ' Logged only after a successful save, with the saved number added to the audit
                ' text.
                Security_Check.LogOperation(Me, 0, action)

                txbNumar.Enabled = False
                editButton.Enabled = True
                saveButton.Enabled = False
                WcMessagePlaceholder1.SuccesfulMessage = "Modificarea numărului de hotarâre a fost salvată."
                ' Rebinding shows the stored number; Row data binding then sets the buttons again
                ' from the permission check.
                GridDatabind()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Closes any open edit row before rebinding, because the row indexes refer to the old result
    ''' set.
    ''' </summary>
    Protected Sub btnFiltreaza_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFiltreaza.Click
        'Set variable so Session("previousRowNumber")
        Session("previousRowNumber") = -1

        GridDatabind()
    End Sub

    ''' <summary>
    ''' Returns the date of the hearing linked to the document as dd/MM/yyyy, or an empty string
    ''' when no hearing is linked. ExecuteScalar takes the first row's value, and the query has no
    ''' ORDER BY, so with several linked hearings any one may be returned.
    ''' </summary>
    Protected Function GetHearingDate(ByVal id_document As Long) As String
        'Get Document Related Hearing     Document to Hearing relationship (many to many)
        Dim sqlCommand As New StringBuilder()
        sqlCommand.Append("select data ")
        sqlCommand.Append("from v_sedinta ")
        sqlCommand.Append("where id_sedinta in ")
        sqlCommand.Append("(select id_sedinta from v_Sedinta_Dosar_Document where id_document = " & id_document.ToString() & " ) ")
        Dim objectScalar As Object = SqlHelper.ExecuteScalar(Me.ConnectionString, CommandType.Text, sqlCommand.ToString())
        If objectScalar Is Nothing Then
            Return String.Empty
        End If
        Return CDate(objectScalar).ToString("dd/MM/yyyy")
    End Function

    ''' <summary>
    ''' Parses with invariant culture and NumberStyles.Integer, which allows surrounding spaces and
    ''' a sign, then prints it back. For example, " 42" becomes "42". Text that is not an integer
    ''' throws FormatException.
    ''' </summary>
    Private Function ToIdLiteral(ByVal value As String) As String
        Return Long.Parse(value, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Shows the remaining days only when the value is present and not negative. For example, 5
    ''' gives "5", while -2 or DBNull give an empty string.
    ''' </summary>
    Protected Function GetDaysToGo(ByVal oDaysToGo As Object) As String
        If Not oDaysToGo Is DBNull.Value Then
            Dim iDaysToGo As Integer = CInt(oDaysToGo)
            If iDaysToGo >= 0 Then
                Return iDaysToGo.ToString
            End If
        End If
        Return String.Empty
    End Function

End Class
