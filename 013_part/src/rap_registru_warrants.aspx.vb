' Lists court documents whose types come from fn_BL_GetWarrantDocumentTypes in an editable grid,
' and turns the same rows into a paged print preview saved as a Word-formatted .doc file.
' GetFilterString builds one SQL condition from the filter controls and appends its readable
' description to divTitle2. getWarrantsDocuments applies that condition to one query, which feeds
' both the grid (GridDatabind) and Repeater1. RowCommand lets a user edit and save a document's
' number, tracking the edited row in the session key "previousRowNumber". When the preview is
' visible, Page_PreRenderComplete renders the bound Repeater to HTML and writes the report file.
Imports Microsoft.ApplicationBlocks.Data
Imports Microsoft.ApplicationBlocks.Data.SqlHelper
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ECRIS.Court.BusinessLogic

Partial Class rap_registru_warrants
  Inherits CommonPage

#Region "Constants"
  Private Const RapPar_STORED_PROCEDURE As String = "GetRedactorsDocuments"
  Protected Const sNULLs As String = "<NULL>"
#End Region

#Region " Variables "
  ''' <summary>
  ''' Running row number that Repeater1_ItemDataBound writes into lblNrCrt. Callers set it to the
  ''' page's offset before binding, so numbering continues across pages.
  ''' </summary>
  Private LIST_COUNTER As Integer = 0
  Private ReportsFolder As String = String.Empty
  Private ReportsURL As String = String.Empty
  ''' <summary>
  ''' These fields start at their initial values on every request, because each postback gets a new
  ''' page instance. Only the handlers that set them during the request can rely on them.
  ''' </summary>
  Private total_count As Integer = 0
  Private current_page As Integer = 0
  ''' <summary>
  ''' Rows per preview page; it is used for the page count, the page offsets and the page combo
  ''' labels.
  ''' </summary>
  Private PAGE_SIZE = 1000
#End Region


  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    ' The titles are reset on every request because GetFilterString appends the filter description
    ' to divTitle2, and it is divTitle2 that goes into the report header.
    divTitle.InnerText = "Registrul de evidenţă a mandatelor"
    Me.divTitle2.InnerText = divTitle.InnerText
    WcMessagePlaceholder1.ClearMessage()

    Me.ReportsFolder = ApplicationPhysicalPath & "\Templates\Reports"
    Me.ReportsURL = ApplicationVirtualFolder & "/Templates/Reports"

    ' The script disables the button and clears the message area before posting back. A disabled
    ' button's value is not posted, so the postback reference is called explicitly to keep
    ' btnPreview_Click firing.
    btnPreview.Attributes.Add("onclick", "javascript:" + btnPreview.ClientID + ".disabled=true; " & WcMessagePlaceholder1.ClientID & "_divSystemMessages.innerText = ''; " & Page.ClientScript.GetPostBackEventReference(btnPreview, "") + ";")

    Response.Buffer = True
    ' Allows 1200 seconds (20 minutes) per request, because the preview queries and renders every
    ' matching row.
    Server.ScriptTimeout = 1200

    ' The combos are filled only on the first load and keep their items through view state
    ' afterwards. GetFilterString treats the value "0" in any of them as "no filter".
    If Not IsPostBack Then
      'initializare combo documente
      WcComboTipDocument.AddDefaultItem = True
      WcComboTipDocument.BindWithSql("SELECT id, nume FROM [dbo].fn_BL_GetWarrantDocumentTypes(NULL, 1)", Nothing)

      'initializare combo tipstadiuprocesual
      WcComboTipStadiuProcesual.AddDefaultItem = True
      WcComboTipStadiuProcesual.BindWithSql("SELECT id, nume, activ FROM v_N_TipStadiuProcesual NOLOCK WHERE activ = 1 ORDER BY nume ", Nothing)

      'initializare combo redactor
      Dim redactor_sel As New System.Text.StringBuilder
      ' Only redactors linked to documents of the listed types are offered. Active ones come
      ' first.
      redactor_sel.Append("SELECT DISTINCT v_L_Redactors.ID, v_L_Redactors.Name,v_L_Redactors.activ ")
      redactor_sel.Append("FROM v_RedactorXSolutionDocument ")
      redactor_sel.Append("INNER JOIN v_L_Redactors on v_RedactorXSolutionDocument.RedactorID = v_L_Redactors.ID ")
      redactor_sel.Append("WHERE TipDocumentID in (SELECT ID FROM [dbo].fn_BL_GetWarrantDocumentTypes(NULL, 1)) ")
      redactor_sel.Append("ORDER BY v_L_Redactors.activ desc,v_L_Redactors.Name ")
      WcComboRedactors.AddDefaultItem = True
      WcComboRedactors.ActiveColumnIsPresent = True
      WcComboRedactors.BindWithSql(redactor_sel.ToString, Nothing, "id", "name", "activ")


      ddlJudges.DataValueField = "id_personal"
      ddlJudges.DataTextField = "fullnume"
      ddlJudges.DataActiveField = "activ"
      ddlJudges.ValidateActive = False
      ' Judges are the staff whose function id equals the configured value named
      ' id_functie_judecator; inactive ones are listed last.
      ddlJudges.DataSource = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, "SELECT P.id_personal, P.nume + ' ' + P.prenume AS fullnume, P.activ FROM v_Personal  P INNER JOIN v_Master_config M ON P.id_functie = M.valoare_int AND M.nume_parametru LIKE 'id_functie_judecator' order by P.activ DESC, P.nume + ' ' + P.prenume")
      ddlJudges.DataBind()

      'initializare combo tip complet
      WcComboComplet.AddDefaultItem = True
      WcComboComplet.BindWithSql("SELECT id_complet, nume FROM v_complet WHERE activ = 1", Nothing)

      ' Binds the grid once, using whatever filter values the controls start with; the preview
      ' panel stays hidden.
      GridDatabind()
      Me.pnlReferencePeriod.Visible = False
    End If
  End Sub

  ''' <summary>
  ''' Refreshes the redactor counters for the current year before querying, so the proposed numbers
  ''' read by getWarrantsDocuments are up to date. Then it rebinds the grid with the current
  ''' filters.
  ''' </summary>
  Private Sub GridDatabind()
    Dim spSqlParameters As Data.SqlClient.SqlParameter() = { _
      New SqlParameter("@Year", SqlDbType.Int, 4), _
      New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Default, 0)}
    spSqlParameters(0).Value = Year(Now)

    SqlHelper.ExecuteNonQuery(Me.ConnectionString, CommandType.StoredProcedure, "Redactors_RefreshCounters", spSqlParameters)

    ' When a filter is invalid, GetFilterString sets an error message and returns an empty string.
    ' In that case the query runs without a WHERE clause.
    CourtsGridView1.DataSource = getWarrantsDocuments(GetFilterString)
    CourtsGridView1.DataBind()
    ' The rows are bound anew, none of them in edit mode: -1 says so. RowCommand reads this value
    ' before it restores a previously edited row.
    Me.Session.Item("previousRowNumber") = -1
  End Sub
  Protected Sub btnPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPreview.Click
    Dim filterstring As String = GetFilterString()
    ' GetFilterString returns an empty string both for "no filter" and for an error, so the
    ' message placeholder is the only way to tell the two apart.
    If (Not Me.WcMessagePlaceholder1.MessageText.Equals(String.Empty)) Then
      Return
    End If

    current_page = 1
    Dim iCount As Integer = 0
    Dim dsReports As DataSet = getWarrantsDocuments(GetFilterString())
    dsReports.EnforceConstraints = True
    dsReports.Namespace = "EcrisRegistry"
    total_count = dsReports.Tables(0).Rows.Count

    ' Example: 2500 rows give (2499 \ 1000) + 1 = 3 pages, and 1000 rows give 1. Zero rows also
    ' give 1, because -1 \ 1000 truncates to 0.
    Me.lblNumberOfPages.Text = (total_count - 1) \ PAGE_SIZE + 1

    '--calculare pagina curenta
    'nr_crt initial = nr_crt_curent - 1
    LIST_COUNTER = (current_page - 1) * PAGE_SIZE

    ' The query returns every matching row, and PagedDataSource shows only the rows of the current
    ' page. Page 1 shows rows 1–1000.
    Me.Repeater1.DataSource = New PagedDataSource With {.DataSource = dsReports.Tables(0).DefaultView, .AllowPaging = True, .PageSize = PAGE_SIZE, .CurrentPageIndex = current_page - 1}
    Me.Repeater1.DataBind()

    Me.divBasic.Visible = False
    Me.divPreview.Visible = True
    ' Example: 2500 rows pass (3, 500); 2000 rows pass (3, 0), and the combo then gets only two
    ' items.
    FillComboboxWithPages(total_count \ PAGE_SIZE + 1, (total_count Mod PAGE_SIZE))

    CType(Session("SessionParameters"), clPageSessionParameters).PRINT = True

    ' A random number goes into the file name. The hidden field keeps the same stamp for every
    ' page of one preview.
    Me.hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()

  End Sub

  ''' <summary>
  ''' Returns to the filter view. Binding an empty table clears the rows the Repeater would
  ''' otherwise restore from view state. Page_PreRenderComplete writes no file while divPreview is
  ''' hidden.
  ''' </summary>
  Protected Sub btnInapoi_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInapoi.Click
    Me.divBasic.Visible = True
    Me.divPreview.Visible = False

    Dim dsReports As New DataSet
    dsReports.Tables.Add(New DataTable)

    Me.Repeater1.DataSource = dsReports
    LIST_COUNTER = 0
    Me.Repeater1.DataBind()
  End Sub
  Protected Function FormatHelper(ByVal mydata As Object, ByVal sNullValue As String) As String
    Return ReportsUtilities.FormatHelper(mydata, sNullValue)
  End Function

  ''' <summary>
  ''' Builds "int/year" from the two numeric parts; for example, 15 and 7 give "15/7". If either
  ''' part is DBNull, it falls back to the stored numar text, or to an empty string when that is
  ''' DBNull too.
  ''' </summary>
  Protected Function GetNumarFull(ByVal numar_int As Object, ByVal numar_year As Object, ByVal numar As Object) As String
    If numar_int Is DBNull.Value OrElse numar_year Is DBNull.Value Then
      If Not numar Is DBNull.Value Then
        Return numar
      Else
        Return String.Empty
      End If
    Else
      Dim s1 As String = (CType(numar_int, Integer).ToString)
      Dim s2 As String = ("/")
      Dim s3 As String = (CType(numar_year, Integer).ToString)
      Return s1 & s2 & s3
    End If
  End Function
  ''' <summary>
  ''' Each full page gets an item labelled with its row range, with the page number as value. The
  ''' last item is added only when LastPageItemsCount is positive. Example: (3, 500) gives 1-1000,
  ''' 1001-2000 and 2001-2500. With no rows at all, the single item is "0-0" with value "0".
  ''' </summary>
  Private Sub FillComboboxWithPages(ByVal PageCount As Integer, ByVal LastPageItemsCount As Integer)
    Me.comboPages.Items.Clear()

    Dim li As ListItem
    For i As Integer = 1 To PageCount - 1
      li = New ListItem(((i - 1) * PAGE_SIZE + 1).ToString & "-" & (i * PAGE_SIZE).ToString, i.ToString)
      comboPages.Items.Add(li)
    Next

    If LastPageItemsCount > 0 Then
      li = New ListItem(((PageCount - 1) * PAGE_SIZE + 1).ToString & "-" & ((PageCount - 1) * PAGE_SIZE + 1 + LastPageItemsCount - 1).ToString, PageCount.ToString)
      comboPages.Items.Add(li)
    End If

    If total_count = 0 Then
      li = New ListItem("0-0", "0")
      comboPages.Items.Add(li)
    End If

    ' After Clear and refill, the DropDownList selects its first item, so this shows "1 [1-1000]"
    ' or "1 [0-0]".
    Me.lblCurrentPage.Text = Me.comboPages.SelectedIndex + 1 & " [" & Me.comboPages.SelectedItem.Text & "]"

  End Sub

  Protected Sub comboPages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboPages.SelectedIndexChanged
    Dim filterstring As String = GetFilterString()
    If (Not Me.WcMessagePlaceholder1.MessageText.Equals(String.Empty)) Then
      Return
    End If

    ' The selected value is the page number shown.
    current_page = Integer.Parse(Me.comboPages.SelectedValue)

    ' Reruns the full query with the validated filter and then shows only the chosen page.
    Dim dsReports As DataSet = getWarrantsDocuments(filterstring)
    dsReports.EnforceConstraints = True
    dsReports.Namespace = "EcrisRegistry"

    ' Example: page 3 gives an offset of 2000, so its first row is numbered 2001.
    LIST_COUNTER = (current_page - 1) * PAGE_SIZE

    Me.Repeater1.DataSource = New PagedDataSource With {.DataSource = dsReports.Tables(0).DefaultView, .AllowPaging = True, .PageSize = PAGE_SIZE, .CurrentPageIndex = current_page - 1}
    Me.Repeater1.DataBind()

    Me.lblCurrentPage.Text = Me.comboPages.SelectedIndex + 1 & " [" & Me.comboPages.SelectedItem.Text & "]"
    CType(Session("SessionParameters"), clPageSessionParameters).PRINT = True
  End Sub

  ''' <summary>
  ''' Runs after every postback handler has bound Repeater1, so the file matches the page being
  ''' shown. Because it runs on each request while the preview is visible, each page change writes a
  ''' new file for the selected page.
  ''' </summary>
  Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRenderComplete

    If Me.divPreview.Visible Then
      'Remove any temporary files
      ReportsUtilities.ClearOldTempFiles(Me.ReportsFolder)

      Dim tmp As New System.Text.StringBuilder
      Dim tmpwriter As New HtmlTextWriter(New System.IO.StringWriter(tmp))
      ' Renders only the Repeater into a string. The header, with institution, department and the
      ' title plus filter description, is prepended afterwards.
      Me.Repeater1.RenderControl(tmpwriter)
      Dim HtmlText As String = tmpwriter.InnerWriter.ToString
      HtmlText = ReportsUtilities.CompressHtmlText(HtmlText)

      HtmlText = ReportsUtilities.GetHeader(UCase(Session("nume_institutie")), Me.Session("nume_dep"), divTitle2.InnerText) & "<br />" & vbCrLf & HtmlText
      HtmlText = ReportsUtilities.FormatHtmlDocument(HtmlText, Session("nume_user"))

      Dim DocumentFileName As String = String.Empty
      ' A missing or malformed stamp from the hidden field is replaced, so the file name always
      ' contains a stamp that IsReportStamp accepts.
      If Not ReportsUtilities.IsReportStamp(Me.hiddenReportStamp.Value) Then
          Me.hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
      End If
      ' Example name: "r<stamp>GetRedactorsDocuments_(1001-2000).doc", one file per selected page
      ' range.
      DocumentFileName = "r" & Me.hiddenReportStamp.Value & "GetRedactorsDocuments_(" & Me.comboPages.SelectedItem.Text.Trim & ").doc"
      ReportsUtilities.PutStringToFile(HtmlText, Me.ReportsFolder & "\" & DocumentFileName)
      ' The radio buttons choose A3 and landscape layout for the Word formatting.
      ReportsUtilities.FormatWordDocument(Me.ReportsFolder & "\" & DocumentFileName, Me.rbA3.Checked, Me.rbLandscape.Checked, 8, 0.7)
      Me.hypDownloadDocument.NavigateUrl = ReportsURL & "\" & DocumentFileName
      Me.hypDownloadDocument.Text = DocumentFileName

    End If

  End Sub
  Protected Sub Repeater1_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles Repeater1.ItemDataBound
    ' Only data rows are numbered; header, footer and separator items leave LIST_COUNTER
    ' unchanged.
    If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
      LIST_COUNTER = LIST_COUNTER + 1
      CType(e.Item.FindControl("lblNrCrt"), Label).Text = LIST_COUNTER & "."

      'get lblID.Text
      Dim lblIDText As String = CType(e.Item.FindControl("lblID"), Label).Text.ToString

    End If
  End Sub


  Protected Sub rblSolutionEditingTimes_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rblSolutionEditingTimes.SelectedIndexChanged
    ' Values "1" and "2" make GetFilterString require both editing dates, so the panel holding the
    ' reference period is shown for them.
    If Me.rblSolutionEditingTimes.SelectedValue <> "0" Then
      Me.pnlReferencePeriod.Visible = True
    Else
      Me.pnlReferencePeriod.Visible = False
    End If
  End Sub

  ''' <summary>
  ''' Returns the AND-combined condition from clFilterList and appends its readable description to
  ''' divTitle2. On any invalid input it sets an error message and returns String.Empty at once,
  ''' before later filters are added. The conditions refer to column names of the derived table W in
  ''' getWarrantsDocuments.
  ''' </summary>
  Private Function GetFilterString() As String


    '------------------------------------------------------------------------
    'Popoulate Filters structure and combine Filters as the user intended
    Dim Filters As New ReportsUtilities.clFilterList
    Filters.resetList()

    'date du->pana la
    'in DB data este de tip datetime si in UI este de tip data
    'filtrarea nu face INC de tip BETWEEN ci >= si <
    'deci trebuie tratat caz ul 02.01.2007<02.02.2007
    'filtrul va fi>=02.01.2007 and<03.02.2007

    If (WcDataStart.isValid And WcDataStop.isValid) Then
      If WcDataStart.isEmpty And WcDataStop.isEmpty Then
        '--nu ne intereseaza
      ElseIf (Not WcDataStart.isEmpty And WcDataStop.isEmpty) Then
        ' Style 103 makes SQL Server read sDate as dd/mm/yyyy.
        Filters.add(" data >= convert(datetime,'" & WcDataStart.sDate & "',103) ", "în perioada: " & WcDataStart.sDate & " - ... ")
      ElseIf (WcDataStart.isEmpty And Not WcDataStop.isEmpty) Then
        Filters.add(" data < convert(datetime,'" & WcDataStop.sDate & "',103) + 1 ", "în perioada: ... - " & WcDataStop.sDate & " ")
      ElseIf (WcDataStart.dDate <= WcDataStop.dDate) Then
        Filters.add(" data >= convert(datetime,'" & WcDataStart.sDate & "',103) " & _
          "and data < convert(datetime,'" & WcDataStop.sDate & "',103) + 1 ", "în perioada: " & WcDataStart.sDate & " - " & WcDataStop.sDate & " ")
      Else
        Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.From_date_must_be_before_To_date
        Return String.Empty
      End If
    Else
      Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Filter_dates_are_not_specified_correctly
      Return String.Empty
    End If

    If Not WcComboTipDocument.combo.SelectedValue = "0" Then
      ' Only a value that parses as an integer is concatenated into the SQL; any other value stops
      ' filtering with an error.
      Dim sTipDocumentId As String = ToIdLiteral(WcComboTipDocument.combo.SelectedValue)
      If sTipDocumentId Is Nothing Then
        Me.WcMessagePlaceholder1.ErrorMessage = "Filtrul selectat nu este valid!"
        Return String.Empty
      End If
      Filters.add(" id_tipdocument = " & sTipDocumentId & " ", "document: " & WcComboTipDocument.combo.SelectedItem.Text & " ")
    End If


    'stadiul procesual
    If Not WcComboTipStadiuProcesual.combo.SelectedValue = "0" Then
      Dim sStadiuId As String = ToIdLiteral(WcComboTipStadiuProcesual.combo.SelectedValue)
      If sStadiuId Is Nothing Then
        Me.WcMessagePlaceholder1.ErrorMessage = "Filtrul selectat nu este valid!"
        Return String.Empty
      End If
      Filters.add(" id_tipstadiuprocesual = " & sStadiuId & " ", "Tip cale de atac: " & WcComboTipStadiuProcesual.combo.SelectedItem.Text & " ")
    End If

    'Redactor
    If Not WcComboRedactors.combo.SelectedValue = "0" Then
      Dim sRedactorId As String = ToIdLiteral(WcComboRedactors.combo.SelectedValue)
      If sRedactorId Is Nothing Then
        Me.WcMessagePlaceholder1.ErrorMessage = "Filtrul selectat nu este valid!"
        Return String.Empty
      End If
      Filters.add(" RedactorID = " & sRedactorId & " ", "Redactor: " & WcComboRedactors.combo.SelectedItem.Text & " ")
    End If

    'Judecator
    If Me.ddlJudges.SelectedValue <> "0" Then
      Dim sJudgeId As String = ToIdLiteral(ddlJudges.SelectedValue)
      If sJudgeId Is Nothing Then
        Me.WcMessagePlaceholder1.ErrorMessage = "Filtrul selectat nu este valid!"
        Return String.Empty
      End If
      Filters.add(" id_personal_redactare = " & sJudgeId & " ", "Judecator: " & ddlJudges.SelectedItem.Text & " ")
    End If

    'Filtrare dupa termen de redactare
    Select Case Me.rblSolutionEditingTimes.SelectedValue
      ' "0" selects solutions already pronounced that have no editing date. "1" and "2" need a
      ' full editing-date range and keep rows edited on or before EndDate, or after it.
      Case "0"
        Filters.add(" data_pronuntare <= getDate() AND data_redactare IS NULL ", "Afişează soluţii în curs de redactare")
      Case "1"
        If Me.diEditingDateFrom.isValid AndAlso Me.diEditingDateTo.isValid AndAlso _
        Not Me.diEditingDateFrom.isEmpty AndAlso Not Me.diEditingDateTo.isEmpty Then
          Filters.add(" data_redactare >= convert(datetime,'" & Me.diEditingDateFrom.sDate & "',103) AND " & _
             "data_redactare < convert(datetime,'" & Me.diEditingDateTo.sDate & "',103) + 1 " & _
              "AND data_redactare <= EndDate ", "Afişează soluţiile redactate la termen")
        Else
          Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Filter_dates_are_not_specified_correctly
          Return String.Empty
        End If
      Case "2"
        If Me.diEditingDateFrom.isValid AndAlso Me.diEditingDateTo.isValid AndAlso _
        Not Me.diEditingDateFrom.isEmpty AndAlso Not Me.diEditingDateTo.isEmpty Then
          Filters.add(" data_redactare >= convert(datetime,'" & Me.diEditingDateFrom.sDate & "',103) AND " & _
             "data_redactare < convert(datetime,'" & Me.diEditingDateTo.sDate & "',103) + 1 " & _
              "AND data_redactare > EndDate ", "Cu redactare intarziata")
        Else
          Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Filter_dates_are_not_specified_correctly
          Return String.Empty
        End If
    End Select

    'Complet
    If Not WcComboComplet.combo.SelectedValue = "0" Then
      Dim sCompletId As String = ToIdLiteral(WcComboComplet.combo.SelectedValue)
      If sCompletId Is Nothing Then
        Me.WcMessagePlaceholder1.ErrorMessage = "Filtrul selectat nu este valid!"
        Return String.Empty
      End If
      Filters.add(" id_complet = " & sCompletId & " ", "Complet: " & WcComboComplet.combo.SelectedItem.Text & " ")
    End If

    'Numar soutie
    If Not txtNRtextbox.Text.Trim.Equals(String.Empty) Then
      ' A number that does not parse is an error. The value 0 clears the box and adds no number
      ' filter; any other integer filters on numar_int.
      Dim iTemp As Integer
      Try
        iTemp = Integer.Parse(Me.txtNRtextbox.Text.Trim)
        If iTemp = 0 Then
          Me.txtNRtextbox.Text = ""
        End If
      Catch ex As Exception
        Me.WcMessagePlaceholder1.ErrorMessage = "Numărul nu este introdus corect!"
        Return String.Empty
      End Try

      If Not txtNRtextbox.Text.Equals(String.Empty) Then
        Filters.add(" numar_int = " & Me.txtNRtextbox.Text & " ", " numar: " & Me.txtNRtextbox.Text & " ")
      End If
    End If

    'Solutii fara numere
    If chkNoNumbersOnly.Checked Then
      Filters.add(" numar_int is null ", Resources.GlobalResources.numar_is_not_assigned)
    End If

    'Afiseaza solutiile in termen de 3 zile
    If chk3DaysExpiration.Checked Then
      ' Keeps rows whose DaysToGo lies between 0 and 3 inclusive.
      Filters.add(" 0 <= DaysToGo and DaysToGo <= 3 ", "Perioada critică (3 zile)")
    End If

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Combine filters
    Me.divTitle2.InnerHtml = "<b>" & divTitle2.InnerHtml & "</b>" & Filters.ResultText
    Return Filters.ResultFilter

  End Function

  ''' <summary>
  ''' Parses with invariant culture, allowing surrounding spaces and a leading sign, and returns the
  ''' canonical digits. For example, " 42" gives "42", "-3" gives "-3", and "4a" gives Nothing.
  ''' </summary>
  Private Function ToIdLiteral(ByVal value As String) As String
    Dim id As Long
    If Long.TryParse(value, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, id) Then
      Return id.ToString(Globalization.CultureInfo.InvariantCulture)
    End If
    Return Nothing
  End Function


  ''' <summary>
  ''' Paging and sorting both rebind the grid from the database with the current filters.
  ''' </summary>
  Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
    GridDatabind()
  End Sub
  Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles CourtsGridView1.Sorting
    GridDatabind()
  End Sub
  Protected Sub CourtsGridView1_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles CourtsGridView1.RowDataBound
    If e.Row.RowType <> DataControlRowType.DataRow Then
      Return
    End If
    ' The edit and save buttons are the first controls of cells 1 and 2; RowCommand relies on the
    ' same positions.
    Dim btnSave As Web.UI.WebControls.Button = CType(e.Row.Cells(2).Controls(0), Web.UI.WebControls.Button)
    Dim btnEdit As Web.UI.WebControls.Button = CType(e.Row.Cells(1).Controls(0), Web.UI.WebControls.Button)

    Dim htResult As Hashtable
    ' The permission check runs once per data row. Edit is enabled only when RetVal is positive
    ' and the user is authorised.
    htResult = PermissionController.CheckPermission("rap_registru_warrants.aspx", "M", Me.Session("id_user"), Me.Session("id_departament"))
    Dim bHasPermission As Boolean = Convert.ToBoolean(htResult("UserIsAuthorised"))
    Dim retVal As Integer = Convert.ToInt32(htResult("RetVal"))
    btnEdit.Enabled = (retVal > 0) And bHasPermission

    ' "-1" is what the query puts in RedactorID for documents without a redactor. Such rows cannot
    ' be edited and show their original number without a year.
    If CType(e.Row.FindControl("lblRedactorID"), Label).Text = "-1" Then
      btnEdit.Enabled = False
      CType(e.Row.FindControl("txbNumar"), TextBox).Text = CType(e.Row.FindControl("lblOriginalNumber"), Label).Text
      CType(e.Row.FindControl("lblYear"), Label).Text = String.Empty
    Else
      If Not CType(e.Row.FindControl("txbNumar"), TextBox).Text.Equals(String.Empty) Then
        CType(e.Row.FindControl("lblYear"), Label).Visible = True
      End If
    End If

    Try
      ' Cell 10 is cleared when it holds a negative integer; text that does not parse is left as
      ' it is.
      Dim iTemp As Integer = Integer.Parse(Me.Server.HtmlDecode(e.Row.Cells(10).Text))
      If (iTemp < 0) Then
        e.Row.Cells(10).Text = ""
      End If
    Catch ex As Exception

    End Try

    ' Save always starts disabled; only the edit command in RowCommand enables it.
    btnSave.Enabled = False

  End Sub

  Protected Sub CourtsGridView1_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles CourtsGridView1.RowCommand
    ' Commands that arrive less than a second after the previous one are ignored. The first stored
    ' time is one tick after DateTime's start, so the first command always passes.
    If Me.Session("CommandTime") Is Nothing Then Session("CommandTime") = New DateTime(1)
    Dim iSecDiff As Long = DateDiff(DateInterval.Second, Session("CommandTime"), Now)

    If iSecDiff >= 1 Then
      Session("CommandTime") = Now
      WcMessagePlaceholder1.ClearMessage()
      Dim stCurrNumValue As String = String.Empty
      Dim stPropNumValue As String = String.Empty
      Dim sIndex As String = e.CommandArgument.ToString
      Dim row As GridViewRow = Nothing
      Try
        ' CommandArgument carries the row index; an index that cannot be parsed or is out of range
        ' ends the command silently.
        row = CourtsGridView1.Rows(Integer.Parse(sIndex))
      Catch ex As Exception
        Return
      End Try

      ' If another row was being edited, that row is restored: its buttons are reset, its number
      ' is reloaded from DocumentController (blank if loading fails) and its textbox is locked.
      If Me.Session("previousRowNumber") <> e.CommandArgument And Not CInt(Me.Session("previousRowNumber")) = -1 Then
        Dim btnPrevEdit As Web.UI.WebControls.Button = CType(CourtsGridView1.Rows(CInt(Me.Session("previousRowNumber"))).Cells(1).Controls(0), Web.UI.WebControls.Button)
        Dim btnPrevSave As Web.UI.WebControls.Button = CType(CourtsGridView1.Rows(CInt(Me.Session("previousRowNumber"))).Cells(2).Controls(0), Web.UI.WebControls.Button)
        btnPrevEdit.Enabled = True
        btnPrevSave.Enabled = False

        Try
          Dim doc As New DocumentController
          Dim idDocument As Long = Long.Parse(CType(CourtsGridView1.Rows(CInt(Me.Session("previousRowNumber"))).FindControl("lblDocumentID"), Label).Text)
          CType(CourtsGridView1.Rows(CInt(Me.Session("previousRowNumber"))).FindControl("txbNumar"), TextBox).Text = doc.GetById(idDocument).NumarInt.ToString
        Catch ex As Exception
          CType(CourtsGridView1.Rows(CInt(Me.Session("previousRowNumber"))).FindControl("txbNumar"), TextBox).Text = ""
        End Try

        CType(CourtsGridView1.Rows(CInt(Me.Session("previousRowNumber"))).FindControl("txbNumar"), TextBox).Enabled = False
      End If

      ' Records this row as the one being edited, so the next command on a different row restores
      ' it.
      Me.Session("previousRowNumber") = e.CommandArgument
      Dim txtCurrentNumar As TextBox = CType(row.FindControl("txbNumar"), TextBox)
      Dim lblProposedNumar As Label = CType(row.FindControl("lblProposedNumar"), Label)

      stCurrNumValue = txtCurrentNumar.Text
      stPropNumValue = lblProposedNumar.Text
      Dim btnEdit As Web.UI.WebControls.Button = CType(row.Cells(1).Controls(0), Web.UI.WebControls.Button)
      Dim btnSave As Web.UI.WebControls.Button = CType(row.Cells(2).Controls(0), Web.UI.WebControls.Button)
      If e.CommandName = "EditButtonField" Then
        If CType(row.FindControl("lblRedactorID"), Label).Text = "-1" Then
          WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.No_redactor_is_related_to_the_selected_document
          Return
        End If
        ' For a document without a number, the proposed counter value is filled in, so the user
        ' usually only confirms it.
        If Not stPropNumValue.Equals(String.Empty) Then
          txtCurrentNumar.Text = stPropNumValue
        End If
        txtCurrentNumar.Enabled = True
        btnEdit.Enabled = False
        btnSave.Enabled = True
      ElseIf e.CommandName = "SaveButtonField" Then
        Dim iTemp As Integer
        Try
          ' Replacing "-" with "~" makes any minus sign unparseable, and 0 is rejected explicitly.
          ' For example, "12" saves 12, while "-5", "0" and "abc" show the error.
          iTemp = Integer.Parse(Trim(txtCurrentNumar.Text.Replace("-", "~")))
          If iTemp = 0 Then
            Throw New ArgumentException("")
          End If
        Catch ex As Exception
          WcMessagePlaceholder1.ErrorMessage = "'" & txtCurrentNumar.Text & "' can not be a number!"
          Return
        End Try
        Dim spSqlParameters As Data.SqlClient.SqlParameter() = { _
          New SqlParameter("@id_document", SqlDbType.BigInt, 4), _
          New SqlParameter("@RedactorID", SqlDbType.Int, 4), _
          New SqlParameter("@numar_int", SqlDbType.Int, 4), _
          New SqlParameter("@numar_year", SqlDbType.Int, 4), _
          New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Default, 0)}

        spSqlParameters(0).Value = Long.Parse(CType(row.FindControl("lblDocumentID"), Label).Text)
        spSqlParameters(1).Value = Integer.Parse(CType(row.FindControl("lblRedactorID"), Label).Text)
        spSqlParameters(2).Value = iTemp
        ' The number is always stored for the current year.
        spSqlParameters(3).Value = Year(Now)
        SqlHelper.ExecuteNonQuery(Me.ConnectionString, CommandType.StoredProcedure, "Document_UpdateNumar", spSqlParameters)
        Dim iErrorCode As Integer = Convert.ToInt32(spSqlParameters(4).Value)
        ' Error code -1 means the number is already used for this redactor and year, and any
        ' positive code is another failure. On 0 the grid is rebound, which also resets
        ' "previousRowNumber" to -1.
        If iErrorCode = -1 Then
          WcMessagePlaceholder1.ErrorMessage = "Numar:'" & iTemp & "' Redactor:" & CType(row.FindControl("lblRedactorID"), Label).Text & " Year:" & Year(Now) & " is already in use!"
        ElseIf iErrorCode > 0 Then
          WcMessagePlaceholder1.ErrorMessage = ("Data modify error:SP:Redactors_RefreshCounters:" & iErrorCode.ToString)
        Else
          txtCurrentNumar.Enabled = False
          btnEdit.Enabled = True
          btnSave.Enabled = False
          GridDatabind()
        End If
        Return

      End If
    End If
  End Sub

  Protected Sub btnFiltreaza_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFiltreaza.Click
    GridDatabind()
  End Sub

  ''' <summary>
  ''' Reads its own connection string from configuration. The inner SELECT keeps only documents
  ''' whose type is returned by fn_BL_GetWarrantDocumentTypes. The left joins keep documents that
  ''' have no redactor or no session. Wrapping it as W lets the filter use aliases such as
  ''' RedactorID, EndDate and DaysToGo.
  ''' </summary>
  Private Function getWarrantsDocuments(ByVal filterstring As String) As DataSet
    Dim ConnectionString As String = System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
    '---------------------
    Dim sSql As New System.Text.StringBuilder
    sSql.Append("SELECT * FROM (SELECT ")
    sSql.Append(vbTab & "id_document, ")
    sSql.Append(vbTab & "v_Document.numar, numar_int, numar_year, ")
    ' A proposed number is given only to documents that have a redactor and no number yet. All
    ' other rows get a single space.
    sSql.Append(vbTab & "case when numar_int is null and RedactorID is not null then cast(TheCounter as varchar(10)) else ' ' end as proposed_numar, ")
    sSql.Append(vbTab & "convert(datetime,'1/1/2001',103) as data_pronuntare, ")
    sSql.Append(vbTab & "numar_national, ' ' as nume, ")
    sSql.Append(vbTab & "convert(datetime,'1/1/2001',103) as data_redactare, ")
    sSql.Append(vbTab & "'' as stadiu_procesual, v_N_TipDocument.nume as tipdocument, ")
    sSql.Append(vbTab & "v_Document.data, isnull(RedactorID, -1) as RedactorID, reasonForDelayedEditing, data_conceptei, ")
    sSql.Append(vbTab & "0 as ordine, ")
    sSql.Append(vbTab & "0 as redactare_days, ")
    sSql.Append(vbTab & "0 as DaysToGo, ")
    sSql.Append(vbTab & "v_L_Redactors.Name as RedactorName, numar_full, v_Document.id_tipdocument, id_tipstadiuprocesual, id_personal_redactare, ")
    sSql.Append(vbTab & "v_Sedinta.id_complet, cast(NULL as datetime) as EndDate ")
    sSql.Append("FROM v_Document WITH (NOLOCK) ")
    sSql.Append("LEFT JOIN v_L_Redactors WITH (NOLOCK) on v_document.RedactorID = v_L_Redactors.ID ")
    sSql.Append("JOIN v_Dosar WITH (NOLOCK) on v_Dosar.id_dosar = v_Document.id_dosar ")
    sSql.Append("JOIN v_N_TipDocument WITH (NOLOCK) on v_Document.id_tipdocument = v_N_TipDocument.id ")
    sSql.Append("JOIN [dbo].fn_BL_GetWarrantDocumentTypes(NULL, 1) WT ON WT.id = v_Document.id_tipdocument ")
    sSql.Append("LEFT JOIN v_Sedinta WITH (NOLOCK) on v_Sedinta.id_sedinta = v_Document.SedintaID) W ")
    ' The filter is a condition on the columns above, the constants among them included.
    If Not filterstring.Trim.Equals(String.Empty) Then
      sSql.Append("WHERE " & filterstring & " ")
    End If
    sSql.Append("ORDER BY data DESC")


    Dim ds As New DataSet
    ' The result table is named dtWarrants; callers read it as Tables(0), ordered newest first by
    ' data.
    FillDataset(ConnectionString, CommandType.Text, sSql.ToString, ds, New String() {"dtWarrants"})
    Return ds
  End Function

End Class
