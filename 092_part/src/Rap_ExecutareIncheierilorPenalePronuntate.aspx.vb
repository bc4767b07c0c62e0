' Shows a date-filtered, paged registry report and exports each displayed page as a Word-formatted
' .doc download. A filter click or a page choice first runs GetFilterString, which validates the
' two date controls and builds the WHERE text. The handler then fetches one page from the stored
' procedure and binds it to Repeater1, whose ItemDataBound numbers rows from LIST_COUNTER, so that
' counter must be set before every DataBind. Page_PreRenderComplete then renders the bound
' repeater to HTML and writes the export file. The Get functions look up extra per-document
' details, returning one value and leaving the others in the Field_ members.
Imports Microsoft.ApplicationBlocks.Data
Imports System.Web.UI.WebControls

Partial Public Class Rap_ExecutareIncheierilorPenalePronuntate
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Stored procedure name handed to ReportsUtilities.GetRegistryDataSet on every page fetch.
    ''' </summary>
    Private Const RapPar_STORED_PROCEDURE As String = "Rap_ExecutareIncheierilorPenalePronuntate"
    Protected Const sNULLs As String = "<NULL>"
    ''' <summary>
    ''' Running row number shown in lblNrCrt; set to the offset of the page's first row before each
    ''' DataBind, so numbering continues across pages.
    ''' </summary>
    Private LIST_COUNTER As Integer = 0
    ''' <summary>
    ''' Both paths are rebuilt in every Page_Load; the export writes files under ReportsFolder and
    ''' links to them through ReportsURL.
    ''' </summary>
    Private ReportsFolder As String = String.Empty
    Private ReportsURL As String = String.Empty
    ''' <summary>
    ''' These are plain instance fields, so they do not survive a postback; each handler sets them
    ''' again before using them.
    ''' </summary>
    Private total_count As Integer = 0
    Private current_page As Integer = 0
    Private PAGE_SIZE = 1000

    ''' <summary>
    ''' Filled as side effects of the Get functions below; each function clears its own fields
    ''' first, so they hold only the values from its latest call.
    ''' </summary>
    Protected Field_DataIncheierii As String = String.Empty
    Protected Field_NumelePrenumele As String = String.Empty
    Protected Field_Adresa As String = String.Empty
    Protected Field_Solutia As String = String.Empty
    Protected Field_CheltuieliJudiciare As String = String.Empty

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' divTitle2 is reset to the plain title on each request; GetFilterString then bolds it and
        ' appends the filter description, and the export uses it as the document heading.
        divTitle.InnerText = "Registrul de evidenţă şi punere în executare a încheierilor penale pronunţate în recurs"
        divTitle2.InnerText = divTitle.InnerText

        ' Curata casuta cu eventuale mesaje
        WcMessagePlaceholder1.ClearMessage()

        ' Physical folder for writing export files and the matching virtual path for the download
        ' link.
        ReportsFolder = ApplicationPhysicalPath & "\Templates\Reports"
        ReportsURL = ApplicationVirtualFolder & "/Templates/Reports"

        ' Dezactiveaza butonul de filtrare la apasare
        btnFiltreaza.Attributes.Add("OnClick", _
            "javascript:" & btnFiltreaza.ClientID & ".disabled=true; " & _
            WcMessagePlaceholder1.ClientID & "_divSystemMessages.innerText = ''; " & _
            Page.ClientScript.GetPostBackEventReference(btnFiltreaza, "") & ";")
    End Sub

    Protected Sub btnFiltreaza_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFiltreaza.Click
        ' GetFilterString reports problems only through WcMessagePlaceholder1, so the message
        ' check below is how a failure is detected; an empty filter alone can also mean that no
        ' dates were chosen.
        Dim where_clause As String = GetFilterString()

        ' Exista eroare de validare...
        If (Not WcMessagePlaceholder1.MessageText.Equals(String.Empty)) Then Exit Sub

        ' A new filter run always starts at the first page.
        current_page = 1
        Dim my_max_row_count As Integer = 0
        Dim my_ds As DataSet = ReportsUtilities.GetRegistryDataSet(ConnectionString, RapPar_STORED_PROCEDURE, where_clause, current_page, PAGE_SIZE, total_count, my_max_row_count)
        my_ds.EnforceConstraints = True
        my_ds.Namespace = "EcrisRegistry"

        ' Rounds up: a total_count of 2500 gives 2499 \ 1000 + 1 = 3 pages, and a total_count of 0
        ' gives 0 + 1 = 1.
        lblNumberOfPages.Text = (total_count - 1) \ PAGE_SIZE + 1

        ' The first data item then shows offset + 1, e.g. "1001." on page 2.
        LIST_COUNTER = (current_page - 1) * PAGE_SIZE

        Repeater1.DataSource = my_ds
        Repeater1.DataBind()

        divBasic.Visible = False
        divPreview.Visible = True

        ' For 2500 rows this passes 3 and 500; for 2000 rows it passes 3 and 0, so only two
        ' full-page items are built.
        FillComboboxWithPages((total_count \ PAGE_SIZE) + 1, total_count Mod PAGE_SIZE)

        ' Reset hidden report stamp --> to bypass caching of IE
        hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
    End Sub

    Protected Sub btnInapoi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInapoi.Click
        divBasic.Visible = True
        divPreview.Visible = False

        ' An empty table makes the repeater render no rows while keeping a valid data source.
        Dim my_ds As New DataSet
        my_ds.Tables.Add(New DataTable)

        Repeater1.DataSource = my_ds
        LIST_COUNTER = 0
        Repeater1.DataBind()
    End Sub

    ''' <summary>
    ''' Delegates to ReportsUtilities.FormatHelper, passing sNullValue through unchanged.
    ''' </summary>
    Protected Function FormatHelper(ByVal mydata As Object, ByVal sNullValue As String) As String
        Return ReportsUtilities.FormatHelper(mydata, sNullValue)
    End Function

    ''' <summary>
    ''' PageCount - 1 full pages get "start-end" ranges; a partial last page is added only when
    ''' LastPageItemsCount is above zero, e.g. 2500 rows give "1-1000", "1001-2000" and "2001-2500"
    ''' with values 1 to 3.
    ''' </summary>
    Private Sub FillComboboxWithPages(ByVal PageCount As Integer, ByVal LastPageItemsCount As Integer)
        comboPages.Items.Clear()

        Dim item As ListItem
        For i As Integer = 1 To (PageCount - 1)
            item = New ListItem(((i - 1) * PAGE_SIZE + 1).ToString & "-" & (i * PAGE_SIZE).ToString, i.ToString)
            comboPages.Items.Add(item)
        Next

        If LastPageItemsCount > 0 Then
            Dim aditional_item As ListItem = New ListItem((((PageCount - 1) * PAGE_SIZE) + 1).ToString & "-" & ((((PageCount - 1) * PAGE_SIZE) + 1 + LastPageItemsCount) - 1).ToString, PageCount.ToString)
            comboPages.Items.Add(aditional_item)
        End If

        ' With no rows, neither branch above adds an item, so a single "0-0" entry with value 0
        ' keeps the list from being empty.
        If total_count = 0 Then
            Dim aditional_item As ListItem = New ListItem("0-0", "0")
            comboPages.Items.Add(aditional_item)
        End If

        ' Shows the position in the list plus the row range of the selected item.
        lblCurrentPage.Text = (comboPages.SelectedIndex + 1).ToString & " [" & comboPages.SelectedItem.Text & "]"
    End Sub

    Protected Sub comboPages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboPages.SelectedIndexChanged
        ' The filter is rebuilt from the current date controls, so a changed date takes effect on
        ' a page change without rebuilding the page list or the page count.
        Dim where_clause As String = GetFilterString()

        ' Exista eroare de validare...
        If (Not WcMessagePlaceholder1.MessageText.Equals(String.Empty)) Then Exit Sub

        ' The item value is the page number built by FillComboboxWithPages.
        current_page = Integer.Parse(comboPages.SelectedValue)
        Dim my_max_row_count As Integer = 0
        Dim my_ds As DataSet = ReportsUtilities.GetRegistryDataSet(ConnectionString, RapPar_STORED_PROCEDURE, where_clause, current_page, PAGE_SIZE, total_count, my_max_row_count)
        my_ds.EnforceConstraints = True
        my_ds.Namespace = "EcrisRegistry"

        ' Same offset rule as the filter click, e.g. page 3 starts numbering at 2001.
        LIST_COUNTER = (current_page - 1) * PAGE_SIZE

        Repeater1.DataSource = my_ds
        Repeater1.DataBind()

        lblCurrentPage.Text = (comboPages.SelectedIndex + 1).ToString & " [" & comboPages.SelectedItem.Text & "]"
    End Sub

    ''' <summary>
    ''' Runs after the event handlers have bound the repeater, so the export always matches the page
    ''' being shown; after the back button divPreview is hidden and nothing is exported.
    ''' </summary>
    Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRenderComplete
        If divPreview.Visible = True Then
            ' Exporta pagina curenta...
            ReportsUtilities.ClearOldTempFiles(ReportsFolder)

            ' The repeater is rendered into a string instead of the response, giving the HTML body
            ' of the document.
            Dim sr As New System.Text.StringBuilder
            Dim htmlTW As New System.Web.UI.HtmlTextWriter(New System.IO.StringWriter(sr))

            Repeater1.RenderControl(htmlTW)
            Dim html As String = htmlTW.InnerWriter.ToString

            ' Compress empty cells...
            html = ReportsUtilities.CompressHtmlText(html)

            ' Set the Header
            html = ReportsUtilities.GetHeader(UCase(Session.Item("nume_institutie")), Session.Item("nume_dep"), divTitle2.InnerText) & "<br />" & vbCrLf & html

            ' Set the Footer
            html = ReportsUtilities.FormatHtmlDocument(html, Session.Item("nume_user"))

            Dim fname As String = String.Empty
            ' The stamp lives in a hidden field, so postbacks within one filter run reuse it,
            ' while each new filter run gets a fresh stamp and so a new file name.
            If Not ReportsUtilities.IsReportStamp(hiddenReportStamp.Value) Then
                hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
            End If
            ' Example name: "r" + stamp +
            ' "Rap_ExecutareIncheierilorPenalePronuntate_(1001-2000).doc", using the selected
            ' range text.
            fname = "r" & _
                      hiddenReportStamp.Value & _
                      "Rap_ExecutareIncheierilorPenalePronuntate_(" & comboPages.SelectedItem.Text.Trim & ").doc"
            ' The HTML is written first because FormatWordDocument works on the saved file, using
            ' the A3 and landscape radio button choices.
            ReportsUtilities.PutStringToFile(html, ReportsFolder & "\" & fname)

            ' Formateaza documentul word aparut
            ReportsUtilities.FormatWordDocument(ReportsFolder & "\" & fname, rbA3.Checked, rbLandscape.Checked, 8, 0.7)

            ' The link and its text point at the file just written.
            hypDownloadDocument.NavigateUrl = ReportsURL & "\" & fname
            hypDownloadDocument.Text = fname

        End If
    End Sub

    Protected Sub Repeater1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles Repeater1.ItemDataBound
        ' Header, footer and separator items are skipped, so only data rows advance the counter.
        If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem) Then
            LIST_COUNTER = LIST_COUNTER + 1

            CType(e.Item.FindControl("lblNrCrt"), Label).Text = LIST_COUNTER & "."
            Dim myID2 As String = CType(e.Item.FindControl("lblID"), Label).Text.ToString
        End If
    End Sub

    ''' <summary>
    ''' Besides returning the date, this sets Field_DataIncheierii and Field_Solutia as a side
    ''' effect. When no row matches, both fields are left empty.
    ''' </summary>
    Protected Function GetDataIncheierii(ByVal id_document As Int64, ByVal id_dosar As Int64) As String
        ' Both fields are cleared first, so a failed lookup leaves them empty rather than holding
        ' a previous row's values.
        Field_DataIncheierii = String.Empty
        Field_Solutia = String.Empty
        Dim my_query As New Text.StringBuilder
        my_query.Append("SELECT id_sedinta ")
        my_query.Append("FROM v_Sedinta_Dosar_Document_Informatii_Complete ")
        my_query.Append("WHERE id_dosar = " & id_dosar.ToString & " ")
        my_query.Append("AND id_document = " & id_document.ToString & " ")
        Dim id_sedinta As Int64 = 0

        ' Any failure of the scalar query or of its conversion leaves id_sedinta at 0, and the
        ' second query then runs with 0.
        Try
            id_sedinta = SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, my_query.ToString)
        Catch ex As Exception
        End Try

        ' Reads the pronouncement date and minutes for that case and session, taking only the
        ' first returned row.
        my_query = New Text.StringBuilder
        my_query.Append("select data_pronuntare, minutes ")
        my_query.Append("from v_sedinta_dosar ")
        my_query.Append("where id_dosar = " & id_dosar.ToString & " ")
        my_query.Append("and id_sedinta = " & id_sedinta.ToString & " ")

        Dim my_ds As New DataSet
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, my_query.ToString, my_ds, New String() {})

        If my_ds.Tables(0).Rows.Count > 0 Then
            Field_DataIncheierii = ReportsUtilities.FormatHelper(my_ds.Tables(0).Rows(0)("data_pronuntare"), "")
            Field_Solutia = ReportsUtilities.FormatHelper(my_ds.Tables(0).Rows(0)("minutes"), "")
        End If

        Return Field_DataIncheierii
    End Function

    ''' <summary>
    ''' id_parte is a pipe-separated string; only the pieces between the first and the last are
    ''' looked up as party ids, e.g. "a|12|15|b" queries 12 and 15.
    ''' </summary>
    Protected Function GetNumelePenumele(ByVal id_dosar As Int64, ByVal id_parte As Object) As String
        Field_NumelePrenumele = String.Empty
        Field_Adresa = String.Empty
        ' A database null yields no name and leaves both fields empty.
        If id_parte Is DBNull.Value Then Return String.Empty

        Dim str_arr() As String = CStr(id_parte).Split("|"c)
        ' With fewer than three pieces there is no inner id, so no name is returned.
        If str_arr.Length < 3 Then Return Field_NumelePrenumele

        Dim my_query As Text.StringBuilder
        Dim my_ds As DataSet
        Dim delim As String = String.Empty
        For i As Integer = 1 To str_arr.Length - 2
            my_query = New Text.StringBuilder
            my_query.Append("SELECT ")
            my_query.Append("	id_parte, ")
            my_query.Append("	isnull(pf_nume,'') + ' ' + isnull(pf_prenume,'') as FullName, ")
            my_query.Append("	adresa ")
            my_query.Append("FROM v_Parte_Adresa_Informatii_Complete ")
            ' Only rows with id_tiporganizatieparte 1 in the given case can match; the piece
            ' itself is passed as the @id_parte parameter.
            my_query.Append("WHERE id_tiporganizatieparte = 1 ")
            my_query.Append("AND id_dosar = " & id_dosar.ToString & " ")
            my_query.Append("AND id_parte = @id_parte ")

            my_ds = New DataSet
            SqlHelper.FillDataset(ConnectionString, CommandType.Text, my_query.ToString, my_ds, New String() {}, New SqlClient.SqlParameter("@id_parte", str_arr(i)))

            If my_ds.Tables(0).Rows.Count > 0 Then
                ' Names are appended to Field_NumelePrenumele, cleared above for each row.
                ' Field_Adresa is overwritten on each match, so it holds only the last address
                ' found in the row.
                Field_NumelePrenumele = Field_NumelePrenumele & delim & ReportsUtilities.FormatHelper(my_ds.Tables(0).Rows(0)("FullName"), "")
                Field_Adresa = delim & ReportsUtilities.FormatHelper(my_ds.Tables(0).Rows(0)("adresa"), "")

            End If

            ' delim is set after every piece, matched or not, so if 12 has no row but 15 does, the
            ' name text starts with "<br /><br />".
            delim = "<br /><br />"

        Next

        Return Field_NumelePrenumele

    End Function

    ''' <summary>
    ''' Returns a String typed as Object, and also leaves the same text in
    ''' Field_CheltuieliJudiciare.
    ''' </summary>
    Protected Function GetCheltuieliJudiciare(ByVal id_document As Int64) As Object
        Field_CheltuieliJudiciare = String.Empty

        Dim my_query As New Text.StringBuilder
        my_query.Append("select id_execution ")
        my_query.Append("from v_Document_Executions_Penal ")
        my_query.Append("where id_document = " & id_document.ToString & " ")
        Dim id_execution As Int64 = 0

        ' If the execution id cannot be read or converted, the function stops with an empty
        ' result.
        Try
            id_execution = SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, my_query.ToString)
        Catch ex As Exception
            Return Field_CheltuieliJudiciare
        End Try

        my_query = New Text.StringBuilder
        my_query.Append("SELECT ")
        my_query.Append("	id_execution, ExecutionNumber, ")
        my_query.Append("	JudicialExpensies_Value, JudicialExpensies_Currency_ID, ")
        my_query.Append("	A.nume as JudicialExpensiesCurrency, ")
        my_query.Append("	LowerFees_Value, LowerFees_Currency_ID, ")
        my_query.Append("	B.nume as LowerFeesCurrency, ")
        my_query.Append("	LowerFees_PayableBy ")
        my_query.Append("FROM v_Executions_Penal_FlatData ")
        ' Outer joins keep the row when a currency id has no match; the currency name then formats
        ' as empty.
        my_query.Append("left outer join v_N_Currencies as A on A.id = v_Executions_Penal_FlatData.JudicialExpensies_Currency_ID ")
        my_query.Append("left outer join v_N_Currencies as B on B.id = v_Executions_Penal_FlatData.LowerFees_Currency_ID ")
        my_query.Append("where id_execution = " & id_execution.ToString & " ")

        Dim my_ds As New DataSet
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, my_query.ToString, my_ds, New String() {})

        If my_ds.Tables(0).Rows.Count > 0 Then
            Field_CheltuieliJudiciare = "Cheltuieli judiciare: " & ReportsUtilities.FormatHelper(my_ds.Tables(0).Rows(0)("JudicialExpensies_Value"), "")
            Field_CheltuieliJudiciare = Field_CheltuieliJudiciare & " " & ReportsUtilities.FormatHelper(my_ds.Tables(0).Rows(0)("JudicialExpensiesCurrency"), "")
            Field_CheltuieliJudiciare &= "<br /><br />"
            Field_CheltuieliJudiciare = Field_CheltuieliJudiciare & "Onorari de avocat: " & ReportsUtilities.FormatHelper(my_ds.Tables(0).Rows(0)("LowerFees_Value"), "")
            Field_CheltuieliJudiciare = Field_CheltuieliJudiciare & " " & ReportsUtilities.FormatHelper(my_ds.Tables(0).Rows(0)("LowerFeesCurrency"), "")


            Try
                ' A null or non-numeric LowerFees_PayableBy makes CInt throw, and the catch leaves
                ' the text without the payer suffix.
                Dim payable_by As Int32 = CInt(my_ds.Tables(0).Rows(0)("LowerFees_PayableBy"))
                ' Value 0 selects the defendant text and any other value the state text; the
                ' number itself is appended before the text.
                If payable_by = 0 Then
                    Field_CheltuieliJudiciare = Field_CheltuieliJudiciare & " " & payable_by & " " & Resources.GlobalResources.Payable_by_the_defendant
                Else
                    Field_CheltuieliJudiciare = Field_CheltuieliJudiciare & " " & payable_by & " " & Resources.GlobalResources.Payable_by_the_state
                End If

            Catch ex As Exception
            End Try
        End If
        Return Field_CheltuieliJudiciare
    End Function

    ''' <summary>
    ''' Returns the WHERE fragment for the stored procedure; on a validation failure it sets an
    ''' error message and returns an empty string.
    ''' </summary>
    Private Function GetFilterString() As String
        Dim fl As New ReportsUtilities.clFilterList
        fl.resetList()

        If WcDateFrom.isValid = True And WcDateTo.isValid = True Then
            ' VALIDARE CORECTA A CELOR DOUA CONTROALE DE DATA
            If WcDateFrom.isEmpty = True And WcDateTo.isEmpty = True Then
                ' NIMIC... NU ESTE SELECTATA NICIO DATA...
            ElseIf (WcDateFrom.isEmpty = False And WcDateTo.isEmpty = True) Then
                ' Style 103 parses the date text as dd/mm/yyyy; only a From date gives an
                ' open-ended lower bound.
                fl.add(" data >= convert(datetime,'" & WcDateFrom.sDate & "',103) ", "în perioada: " & WcDateFrom.sDate & " - ... ")
            ElseIf (WcDateFrom.isEmpty = True And WcDateTo.isEmpty = False) Then
                ' Adding 1 to the To date and using "<" keeps every time on the To day itself.
                fl.add(" data < convert(datetime,'" & WcDateTo.sDate & "',103) + 1 ", "în perioada: ... - " & WcDateTo.sDate & " ")
            Else
                ' Equal dates are allowed and cover that single day; a From date after the To date
                ' is rejected.
                If WcDateFrom.dDate <= WcDateTo.dDate Then

                    fl.add( _
                        " data >= convert(datetime,'" & WcDateFrom.sDate & "',103) and data < convert(datetime,'" & WcDateTo.sDate & "',103) + 1 ", _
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

        ' fl.ResultText describes the active filter and becomes part of the report heading.
        divTitle2.InnerHtml = "<b>" & divTitle2.InnerHtml & "</b>" & fl.ResultText

        ' Assumes a clPageSessionParameters object is already stored under "SessionParameters"; it
        ' marks the session for printing.
        CType(Session.Item("SessionParameters"), clPageSessionParameters).PRINT = True

        Return fl.ResultFilter
    End Function

End Class
