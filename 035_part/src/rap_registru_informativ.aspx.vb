Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.Math
Imports Microsoft.ApplicationBlocks.Data
Imports ECRIS.WF.Core
Imports ECRISReports.WF.Reports

''' <summary>
''' Lets a user pick departments and a date range, then previews a paged registry report produced by
''' a stored procedure and offers it as a Word document download. GetFilterString turns the form
''' into a filter that is passed to ReportsUtilities.GetRegistryDataSet, and the returned DataSet is
''' kept in dsReport for the rest of the request. During binding, Repeater1_ItemDataBound fills
''' seven nested repeaters for each case row through the Get* helpers, which read dsReport's child
''' tables. LIST_COUNTER numbers the rows and is seeded from the current page, so numbering
''' continues across pages. Page_PreRenderComplete runs after the handlers and saves the bound
''' repeater as an HTML file, which the download handler turns into the final document on first
''' request.
''' </summary>
Public Class rap_registru_informativ
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents divTitle As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Handlers test this placeholder's MessageText to find out whether GetFilterString reported an
    ''' input error.
    ''' </summary>
    Protected WithEvents WcMessagePlaceholder1 As _controls_wcMessagePlaceholder
    Protected WithEvents lblDepartment As System.Web.UI.WebControls.Label
    Protected WithEvents lstDepartment As System.Web.UI.WebControls.ListBox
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
    ''' Item values are page numbers and item texts are row ranges such as "1001-2000".
    ''' </summary>
    Protected WithEvents comboPages As System.Web.UI.WebControls.DropDownList
    Protected WithEvents hypDownloadDocument As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Keeps the report stamp across postbacks, so the file names for one report stay the same
    ''' between rendering and download.
    ''' </summary>
    Protected WithEvents hiddenReportStamp As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Repeater1 As System.Web.UI.WebControls.Repeater
    Protected WithEvents divPreview As System.Web.UI.HtmlControls.HtmlGenericControl

#Region " Constants "

    ' Nume procedura stocata
    Const RapPar_STORED_PROCEDURE As String = "RapPar03_RegistruInformativ"

    ' NULL DB (folosit de RepeaterItemDataBound)
    Protected Const sNULLs As String = "<NULL>"
#End Region

    'counter
    Dim LIST_COUNTER As Integer = 0
    ''' <summary>
    ''' Physical folder where report files are written and read; Page_Load sets it on every request.
    ''' </summary>
    Dim ReportsFolder As String = String.Empty
    ''' <summary>
    ''' Browser-facing counterpart of ReportsFolder, used only for the redirect at download time.
    ''' </summary>
    Dim ReportsURL As String = String.Empty

    ''' <summary>
    ''' Row count for the current filter, read after GetRegistryDataSet for the page label and the
    ''' combo ranges; it starts at zero on every request.
    ''' </summary>
    Dim total_count As Integer = 0
    Dim current_page As Integer = 0
    ''' <summary>
    ''' Rows per page; it is also the step used for row numbering and for the combo's ranges.
    ''' </summary>
    Dim PAGE_SIZE = 1000

    ''' <summary>
    ''' Table 0 holds the case rows bound to Repeater1, and tables 1 to 7 hold the per-case rows
    ''' read by the Get* helpers. It must be assigned before Repeater1.DataBind, because
    ''' ItemDataBound reads it during binding.
    ''' </summary>
    Dim dsReport As DataSet

    ''' <summary>
    ''' Typed view of the request's profile object.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Typed view of the running application instance.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

#Region " Event Handlers "

    ' Page Load procedure
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' Curata eticheta titlu din pagina
        Me.divTitle.InnerText = "Registrul informativ"

        ' The second title is reset from the plain one on every request because GetFilterString
        ' appends the filter description to it, and this keeps that text from being added a second
        ' time.
        Me.divTitle2.InnerText = Me.divTitle.InnerText

        '' Curata prezentarea din eticheta label d ela plasarea de mesaje
        Me.WcMessagePlaceholder1.ClearMessage()

        ' The physical path is used for file I/O and the virtual one for sending the browser to
        ' the finished file.
        ReportsFolder = ApplicationPhysicalPath & "\Templates\Reports"
        ReportsURL = ApplicationVirtualFolder & "/Templates/Reports"

        ' dezactivare buton filtreaza la click
        Me.btnFiltreaza.Attributes.Add("OnClick", _
                                        "javascript:" & btnFiltreaza.ClientID & ".disabled=true; " & Me.WcMessagePlaceholder1.ClientID & "_divSystemMessages.innerText = ''; " & Page.ClientScript.GetPostBackEventReference(btnFiltreaza, "") & ";")

        ' The click script attached above disables the filter button and clears the shown messages
        ' in the browser before posting back, so one click sends one request. The department list
        ' is filled only on first load; on postbacks its items and selections come back from view
        ' state, and GetFilterString reads them there.
        If Me.IsPostBack = False Then
            ' Manevrare colectii departamente si complet departamente user logat in pagina
            Dim dsUserDepartments As DataSet = GetUserDepartments(Session("id_user"))
            ' Each list item shows the department name and carries its id as its value, and that
            ' id later goes into the SQL IN list.
            Dim elUserDepartment As DataRow
            Dim liToAdd As ListItem
            ' Curata lista de departamente disponibile pentru selectie
            lstDepartment.Items.Clear()

            ' Preia colectia de departamente disponibile si completeaza lista
            For Each elUserDepartment In dsUserDepartments.Tables(0).Rows
                ' Completeaza lista cu departamente
                liToAdd = New ListItem(elUserDepartment.Item("departament"), elUserDepartment.Item("id_departament"))
                lstDepartment.Items.Add(liToAdd)
            Next
        Else
            'Do not do anything
        End If

    End Sub

#Region " Data Binding Event Handler "

    ''' <summary>
    ''' Starts a new search at page 1, binds the preview and switches the page from the filter form
    ''' to the preview area.
    ''' </summary>
    Protected Sub btnFiltreaza_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFiltreaza.Click
        Dim filterString As String = GetFilterString()

        ' GetFilterString signals an error by setting a message and returning an empty string, so
        ' an empty message is what shows that the filter can be used.
        If Me.WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then
            current_page = 1
            Dim totalPahgeCount As Integer = 0

            dsReport = ReportsUtilities.GetRegistryDataSet(ConnectionString, RapPar_STORED_PROCEDURE, filterString, current_page, PAGE_SIZE, total_count, totalPahgeCount)

            dsReport.EnforceConstraints = True
            dsReport.Namespace = "EcrisRegistry"

            ' Page count rounded up: 2500 rows gives (2499 \ 1000) + 1 = 3. With 0 rows it gives
            ' 1, because integer division of -1 by 1000 truncates to 0.
            lblNumberOfPages.Text = CStr((total_count - 1) \ PAGE_SIZE + 1)

            ' Seeds the numbering: page 1 starts at 0, so its first row is "1."; page 3 starts at
            ' 2000, so its first row is "2001.".
            LIST_COUNTER = (current_page - 1) * PAGE_SIZE

            Repeater1.DataSource = dsReport
            Repeater1.DataBind()

            divBasic.Visible = False
            divPreview.Visible = True
            ' Passes the number of full pages plus one and the remainder. 2500 rows gives (3,
            ' 500); 2000 rows gives (3, 0), and the zero remainder means no third range is added.
            FillComboboxWithPages(total_count \ PAGE_SIZE + 1, total_count Mod PAGE_SIZE)

            ' A new stamp gives this search its own set of file names.
            hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
        End If
    End Sub

    ''' <summary>
    ''' Reads the departments linked to a user id from v_Local_Personal_Cfg, sorted by name, into a
    ''' table named dtUserDepartments. Page_Load passes Session("id_user") and walks table 0.
    ''' </summary>
    Private Function GetUserDepartments(ByVal id_user As Long) As DataSet
        ' --------------------------------------------------------------------
        ' Intoarce departamentul curent ce apartine unui user
        ' identificat prin cheia primara
        ' --------------------------------------------------------------------

        Dim sSQL As String = String.Empty

        Dim retVal As DataSet

        ' Selecteaza departamentele ce apartin User-ului
        sSQL = "SELECT id_departament, departament "
        sSQL += "FROM v_Local_Personal_Cfg NOLOCK "
        sSQL += "WHERE id_personal=" & id_user.ToString() & " "
        sSQL += "ORDER BY departament"

        ' Creaza Dataset-ul pentru Output
        retVal = New DataSet("UserDepartments")

        ' Ataseaza un adapter pentru Dataset
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSQL, retVal, New String() {"dtUserDepartments"})

        Return retVal
    End Function


#End Region

    ''' <summary>
    ''' Returns to the filter form and binds an empty table so the repeater holds no rows.
    ''' Page_PreRenderComplete does its work only while divPreview is visible, so it writes no file
    ''' here.
    ''' </summary>
    Protected Sub btnInapoi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInapoi.Click
        divBasic.Visible = True
        divPreview.Visible = False

        Dim ds As New DataSet
        ds.Tables.Add(New DataTable)
        Repeater1.DataSource = ds

        LIST_COUNTER = 0
        Repeater1.DataBind()
    End Sub

    Protected Function FormatHelper(ByVal mydata As Object, ByVal sNullValue As String) As String
        Return ReportsUtilities.FormatHelper(mydata, sNullValue)
    End Function

    ''' <summary>
    ''' Rebuilds the page combo: one range item for each full page, a shorter last range when rows
    ''' remain, and a single "0-0" item when there are no rows. With (3, 500) the items are 1-1000,
    ''' 1001-2000 and 2001-2500, valued 1, 2 and 3.
    ''' </summary>
    Private Sub FillComboboxWithPages(ByVal PageCount As Integer, ByVal LastPageItemsCount As Integer)
        Dim item As ListItem
        comboPages.Items.Clear()
        For Index As Integer = 1 To PageCount - 1
            item = New ListItem(((Index - 1) * PAGE_SIZE + 1).ToString() & "-" & (Index * PAGE_SIZE).ToString(), Index.ToString())
            comboPages.Items.Add(item)
        Next

        If LastPageItemsCount > 0 Then
            item = New ListItem(((PageCount - 1) * PAGE_SIZE + 1).ToString() & "-" & ((PageCount - 1) * PAGE_SIZE + 1 + LastPageItemsCount - 1).ToString(), PageCount.ToString())
            comboPages.Items.Add(item)
        End If

        ' Without this item an empty result would leave the list empty, and SelectedItem on the
        ' next line would be Nothing.
        If total_count = 0 Then
            item = New ListItem("0-0", "0")
            comboPages.Items.Add(item)
        End If

        ' After clearing and refilling, the first item is selected, so the label reads like "1
        ' [1-1000]".
        Me.lblCurrentPage.Text = CStr(comboPages.SelectedIndex + 1) & " [" & comboPages.SelectedItem.Text & "]"
    End Sub

    ''' <summary>
    ''' Nothing fetched on an earlier request survives, so the filter is rebuilt from the form
    ''' controls and the chosen page is fetched again.
    ''' </summary>
    Protected Sub comboPages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboPages.SelectedIndexChanged
        Dim filterString As String = GetFilterString()
        Dim tempDs As DataSet
        If Me.WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then
            ' Item values are page numbers, so choosing "1001-2000" requests page 2.
            current_page = Integer.Parse(comboPages.SelectedValue)
            Dim totalPahgeCount As Integer = 0

            tempDs = ReportsUtilities.GetRegistryDataSet(ConnectionString, RapPar_STORED_PROCEDURE, filterString, current_page, PAGE_SIZE, total_count, totalPahgeCount)
            ' dsReport must be set before DataBind, because the Get* helpers read it during
            ' ItemDataBound.
            dsReport = tempDs

            tempDs.EnforceConstraints = True
            tempDs.Namespace = "EcrisRegistry"

            ' Same seeding as the first search: page 2 starts numbering at 1001.
            LIST_COUNTER = (current_page - 1) * PAGE_SIZE
            Repeater1.DataSource = tempDs
            Repeater1.DataBind()

            Me.lblCurrentPage.Text = CStr(comboPages.SelectedIndex + 1) & " [" & comboPages.SelectedItem.Text & "]"
        End If

    End Sub

    ''' <summary>
    ''' Runs after every event handler, so it captures whichever page was just bound. It writes that
    ''' page, with a header, to an HTML file named after the report stamp and the selected range.
    ''' </summary>
    Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRenderComplete
        If divPreview.Visible = True Then
            ReportsUtilities.ClearOldTempFiles(ReportsFolder)
            Dim tw As HtmlTextWriter
            Dim sb As StringBuilder = New StringBuilder()
            tw = New HtmlTextWriter(New System.IO.StringWriter(sb))

            ' Rendering into a StringWriter captures the repeater's HTML, nested repeaters
            ' included, without sending it to the response.
            Repeater1.RenderControl(tw)

            Dim htmlRepeaterString As String = tw.InnerWriter.ToString()
            htmlRepeaterString = ReportsUtilities.CompressHtmlText(htmlRepeaterString)

            ' The header uses the institution name from the session in upper case, the department
            ' name and the title, which by now carries the filter description.
            htmlRepeaterString = ReportsUtilities.GetHeader(UCase(Session("nume_institutie")), Session("nume_dep"), divTitle2.InnerText) + "<br />" & vbNewLine & htmlRepeaterString
            Dim docName As String = String.Empty
            ' A missing or malformed stamp is replaced so the file name always contains one.
            If Not ReportsUtilities.IsReportStamp(hiddenReportStamp.Value) Then
                hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
            End If
            ' With the range "1-1000" the file is "r", the stamp,
            ' "RapPar03_RegistruInformativ_(1-1000)_html.doc". The link shows the name without
            ' "_html", and the download handler maps it back to this file.
            docName = "r" & hiddenReportStamp.Value & "RapPar03_RegistruInformativ_(" & comboPages.SelectedItem.Text.Trim + ")_html.doc"
            ReportsUtilities.PutStringToFile(htmlRepeaterString, ReportsFolder & "\" & docName)
            hypDownloadDocument.Text = docName.Replace("_html", "")
        End If
    End Sub

    Protected Sub Repeater1_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs) Handles Repeater1.ItemDataBound
        ' Header, footer and separator items are skipped; only data rows are numbered and get
        ' nested data.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            LIST_COUNTER = LIST_COUNTER + 1
            CType(e.Item.FindControl("lblNrCrt"), Label).Text = CStr(LIST_COUNTER) & "."
            ' The case id is read from the hidden label's text; it is passed to parameters
            ' declared Long, so it is converted implicitly.
            Dim idDosar As String = CType(e.Item.FindControl("lblID"), Label).Text.ToString()

            Dim nestedParti As Repeater
            nestedParti = CType(e.Item.FindControl("nestedParti"), Repeater)
            ' Each helper re-filters its table's shared DefaultView, so each nested repeater is
            ' bound immediately, before the next row changes the filter.
            nestedParti.DataSource = GetParti(idDosar)
            nestedParti.DataBind()

            Dim nestedSedinte As Repeater
            nestedSedinte = CType(e.Item.FindControl("nestedSedinta"), Repeater)
            nestedSedinte.DataSource = GetSedinta(idDosar)
            nestedSedinte.DataBind()

            Dim nestedNumarHotarare As Repeater
            nestedNumarHotarare = CType(e.Item.FindControl("nestedNumarHotarare"), Repeater)
            nestedNumarHotarare.DataSource = GetNumarHotarare(idDosar)
            nestedNumarHotarare.DataBind()

            Dim nestedCircuitExtern As Repeater
            nestedCircuitExtern = CType(e.Item.FindControl("nestedCircuitExtern"), Repeater)
            nestedCircuitExtern.DataSource = GetCircuitExtern(idDosar)
            nestedCircuitExtern.DataBind()

            Dim nestedCircuitIntern As Repeater
            nestedCircuitIntern = CType(e.Item.FindControl("nestedCircuitIntern"), Repeater)
            nestedCircuitIntern.DataSource = GetCircuitIntern(idDosar)
            nestedCircuitIntern.DataBind()

            Dim nestedRelatiiIntreDosare As Repeater
            nestedRelatiiIntreDosare = CType(e.Item.FindControl("nestedRelatiiIntreDosare"), Repeater)
            nestedRelatiiIntreDosare.DataSource = GetRelatiiIntreDosare(idDosar)
            nestedRelatiiIntreDosare.DataBind()

            Dim nestedDosareComponente As Repeater
            nestedDosareComponente = CType(e.Item.FindControl("nestedDosareComponente"), Repeater)
            nestedDosareComponente.DataSource = GetDosareComponente(idDosar)
            nestedDosareComponente.DataBind()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Builds a SQL filter and a readable description from the date inputs and the department list.
    ''' On any input error it sets the message placeholder and returns String.Empty, so callers must
    ''' check the message and not the result. On success it also appends the description to
    ''' divTitle2 and sets the session PRINT flag.
    ''' </summary>
    Private Function GetFilterString() As String
        Dim flFilterList As New ReportsUtilities.clFilterList
        flFilterList.resetList()

        ' Tratare campuri Data
        If Me.WcDateFrom.isValid And Me.WcDateTo.isValid Then
            ' Both dates empty adds no condition; a single date gives an open-ended bound. Style
            ' 103 in SQL Server's convert reads the text as day/month/year.
            If Me.WcDateFrom.isEmpty And Me.WcDateTo.isEmpty Then
                ' Intervalul nu este precizat
            ElseIf Not Me.WcDateFrom.isEmpty And Me.WcDateTo.isEmpty Then
                flFilterList.add(" data >= convert(datetime,'" & Me.WcDateFrom.sDate & "',103) ", "în perioada: " & Me.WcDateFrom.sDate & " - ... ")
            ElseIf Me.WcDateFrom.isEmpty And Not Me.WcDateTo.isEmpty Then
                ' Adding 1 to the converted end date makes the upper bound the start of the next
                ' day, so every time on the end date itself is included.
                flFilterList.add(" data < convert(datetime,'" & Me.WcDateTo.sDate & "',103) + 1 ", "în perioada: ... - " & Me.WcDateTo.sDate & " ")
            ElseIf Me.WcDateFrom.dDate <= Me.WcDateTo.dDate Then
                flFilterList.add(" data >= convert(datetime,'" & Me.WcDateFrom.sDate & "',103) and data < convert(datetime,'" & Me.WcDateTo.sDate & "',103) + 1 ", "în perioada: " & Me.WcDateFrom.sDate & " - " & Me.WcDateTo.sDate & " ")
            Else
                Dim errorMessage As String = Resources.GlobalResources.From_date_must_be_before_To_date
                Me.WcMessagePlaceholder1.ErrorMessage = errorMessage
                Return String.Empty
            End If
        Else
            Dim errorMessage As String = Resources.GlobalResources.Filter_dates_are_not_specified_correctly
            Me.WcMessagePlaceholder1.ErrorMessage = errorMessage
            Return String.Empty
        End If

        ' Runs only when the user has departments; with an empty list no department condition is
        ' added.
        If Me.lstDepartment.Items.Count > 0 Then
            Dim idDepartament As String = String.Empty
            Dim numeDepartament As String = String.Empty
            Dim separator As String = String.Empty

            For index As Integer = 1 To Me.lstDepartment.Items.Count
                If Me.lstDepartment.Items(index - 1).Selected Then
                    ' Selected ids are joined with ", ": ids 4 and 9 produce "id_departament IN
                    ' (4, 9)".
                    idDepartament = idDepartament & separator & Me.lstDepartment.Items(index - 1).Value
                    numeDepartament = numeDepartament & separator & Me.lstDepartment.Items(index - 1).Text
                    separator = ", "
                End If
            Next

            If Not idDepartament.Equals(String.Empty) Then
                flFilterList.add(" id_departament IN (" & idDepartament & ") ", "departament: " & numeDepartament & " ")
            Else
                ' Having departments but selecting none is an error, and the department label is
                ' marked.
                Me.WcMessagePlaceholder1.ErrorMessage = "Specificaţi departamentul"
                Me.WcMessagePlaceholder1.ErrorLabel = Me.lblDepartment
                Return String.Empty
            End If
        End If

        ' --------------------------------------------------------------------
        ' Rezultatul de cautare
        ' --------------------------------------------------------------------
        ' Concluzie cu rezultatul cautarii
        ' --------------------------------------------------------------------
        Me.divTitle2.InnerHtml = "<b>" & Me.divTitle2.InnerHtml & "</b>" & flFilterList.ResultText
        ' The cast expects Session("SessionParameters") to hold a clPageSessionParameters.
        CType(Session("SessionParameters"), clPageSessionParameters).PRINT = True

        ' Intoarce filtru de cautare
        Return flFilterList.ResultFilter
    End Function
    ''' <summary>
    ''' Party rows for one case from table 1, sorted by ordine_parte and then by name. They are
    ''' copied into a new table, so the name edits below do not change dsReport.
    ''' </summary>
    Private Function GetParti(ByVal id_dosar As Long) As DataView
        Dim dv As DataView = dsReport.Tables(1).DefaultView
        dv.RowFilter = "id_dosar = " & id_dosar.ToString()
        dv.Sort = "ordine_parte, nume asc"

        Dim dt As DataTable = dv.ToTable()
        ' Index 5 is the sixth sorted party. If it still has order 1, its name becomes the "and
        ' other parties" marker; for example, seven order-1 parties show five names and then the
        ' marker.
        If dt.Rows.Count > 5 AndAlso dt.Rows(5)("ordine_parte").ToString() = "1" Then
            dt.Rows(5)("nume") = "şi alte părţi"
        End If

        ' When there are more than five order-2 parties, the last row's name becomes the same
        ' marker.
        Dim rParti2() As DataRow = dt.Select("ordine_parte = 2")
        If rParti2.Length > 5 Then
            dt.Rows(dt.Rows.Count - 1)("nume") = "şi alte părţi"

        End If

        Return dt.DefaultView
    End Function
    ''' <summary>
    ''' Hearing rows for the case, newest data1 first.
    ''' </summary>
    Private Function GetSedinta(ByVal id_dosar As Long) As DataView
        Dim dv As DataView = dsReport.Tables(2).DefaultView
        dv.RowFilter = "id_dosar = " & id_dosar.ToString()
        dv.Sort = "data1 desc"
        Return dv
    End Function
    ''' <summary>
    ''' Decision number rows for the case, in table order.
    ''' </summary>
    Private Function GetNumarHotarare(ByVal id_dosar As Long) As DataView
        Dim dv As DataView = dsReport.Tables(3).DefaultView
        dv.RowFilter = "id_dosar = " & id_dosar.ToString()
        Return dv
    End Function
    ''' <summary>
    ''' External movements for the case, sorted by exit date and then entry date, newest first.
    ''' </summary>
    Private Function GetCircuitExtern(ByVal id_dosar As Long) As DataView
        Dim dv As DataView = dsReport.Tables(4).DefaultView
        dv.RowFilter = "id_dosar = " & id_dosar.ToString()
        dv.Sort = "data_iesire desc, data_intrare desc"
        Return dv
    End Function
    ''' <summary>
    ''' Internal movements for the case, newest operation first.
    ''' </summary>
    Private Function GetCircuitIntern(ByVal id_dosar As Long) As DataView
        Dim dv As DataView = dsReport.Tables(5).DefaultView
        dv.RowFilter = "id_dosar = " & id_dosar.ToString()
        dv.Sort = "data_operatie desc"
        Return dv
    End Function
    ''' <summary>
    ''' Links between this case and other cases, in table order.
    ''' </summary>
    Private Function GetRelatiiIntreDosare(ByVal id_dosar As Long) As DataView
        Dim dv As DataView = dsReport.Tables(6).DefaultView
        dv.RowFilter = "id_dosar = " & id_dosar.ToString()
        Return dv
    End Function
    ''' <summary>
    ''' Component cases of this case, newest first.
    ''' </summary>
    Private Function GetDosareComponente(ByVal id_dosar As Long) As DataView
        Dim dv As DataView = dsReport.Tables(7).DefaultView
        dv.RowFilter = "id_dosar = " & id_dosar.ToString()
        dv.Sort = "data desc"
        Return dv
    End Function

    ''' <summary>
    ''' Shows denumire_obiect, followed by " - " and obiectdosar when that is present; otherwise it
    ''' falls back to obiect plus a non-breaking space. Missing values are recognised only by the
    ''' "&lt;NULL&gt;" marker, not by empty strings.
    ''' </summary>
    Protected Function FormatObiect(ByVal denumire_obiect As String, ByVal obiectdosar As String, ByVal obiect As String) As String
        Dim html As String = String.Empty

        If Not denumire_obiect.Equals(sNULLs) Then
            If Not obiectdosar.Equals(sNULLs) Then
                html = " - " & obiectdosar
            Else
                html = ""
            End If
            html = denumire_obiect & html
        Else
            html = obiect & "&nbsp;"
        End If

        Return html
    End Function

    ''' <summary>
    ''' Adds an exit line only when both the exit date and the destination are present, and an entry
    ''' line only when both the entry date and the source are present. Each line ends in &lt;br
    ''' /&gt;; with neither pair present the result is empty.
    ''' </summary>
    Protected Function FormatCircuitExtern(ByVal data_iesire As String, ByVal institutie_destinatie As String, _
                                        ByVal data_intrare As String, ByVal institutie_sursa As String) As String
        ' Ieşire
        ' Măsurători necesare pentru textul afişat:
        ' -1- dacă este sau nu este specificată instituţia destinaţie
        ' -2- mesajul afişat

        Dim html As String = String.Empty

        If Not data_iesire.Equals(sNULLs) And Not institutie_destinatie.Equals(sNULLs) Then
            html = html & "- ieşit către " & institutie_destinatie & " in " & data_iesire & "<br />"
        End If

        If Not data_intrare.Equals(sNULLs) And Not institutie_sursa.Equals(sNULLs) Then
            html = html & "- intrat de la " & institutie_sursa & " in " & data_intrare & "<br />"
        End If

        Return html
    End Function
    ''' <summary>
    ''' in_out "1" produces the exit wording and any other value the entry wording. Locations and
    ''' the date are inserted unchanged, so a "&lt;NULL&gt;" marker would appear in the text.
    ''' </summary>
    Protected Function FormatCircuitIntern(ByVal in_out As String, ByVal locatie_sursa As String, _
                                            ByVal locatie_destinatie As String, ByVal data_operatie As String) As String
        ' Măsurători pentru textul din câmpul tabelei tilde_operatii:
        ' -1- dacă este sau nu este intrare (in_out = 0), sau ieşire (in_out = 1)
        ' -2- dacă este sau nu este specificată locaţia sursă
        ' -3- dacă este sau nu este specificată locaţia destinaţie
        Dim html As String = "- "

        If in_out.Equals("1") Then
            html = html & "ieşit de la " & locatie_sursa & " către " & locatie_destinatie & " în "
        Else
            html = html & "intrat de la " & locatie_sursa & " la " & locatie_destinatie & " în "
        End If
        html = html & data_operatie
        Return html
    End Function

    ''' <summary>
    ''' Starts with the number and institution, or a non-breaking space when the number is
    ''' "&lt;NULL&gt;", then adds the date, volume and decision lines, each after a &lt;br&gt;.
    ''' </summary>
    Protected Function FormatDosareComponente(ByVal numar As String, ByVal institutie As String, _
                                             ByVal Data As String, ByVal nr_volume As String, ByVal numar_decizie As String, ByVal data_decizie As String) As String

        ' Confectionare string ce contine numarul, originea si anul aferenta dosarului formatat XXXXX/YY/ZZZZ
        ' Intrebarea pentru a se determina necesitatea afisarii partii cateodos de text formatat
        Dim contorElement As Integer
        Dim retVal As String = String.Empty

        ' Trateaza cazul cand Numarul - Originea lipsesc
        If numar.Equals(sNULLs) Then
            retVal = "&nbsp;"
        Else
            retVal = retVal & "Număr: " & numar & ", de la " & institutie
        End If

        If Not Data.Equals(sNULLs) AndAlso Not Data.Equals(String.Empty) Then
            retVal = retVal & "<br>Dată dosar: " & Data
        End If

        If Not nr_volume.Equals(sNULLs) AndAlso Not Trim(nr_volume).Equals(String.Empty) Then
            retVal = retVal & "<br>Nr. volume: " & nr_volume
        End If

        contorElement = 0
        ' Decision number and date share one line: with both present it reads "Nr/dată decizie:
        ' 12-" followed by the date, and with only the date present the date gets its own line.
        If Not numar_decizie.Equals(String.Empty) Or Not data_decizie.Equals(String.Empty) Then
            If Not numar_decizie.Equals(String.Empty) AndAlso Not Trim(numar_decizie).Equals(String.Empty) Then
                retVal = retVal & "<br>Nr/dată decizie: " & numar_decizie
                contorElement = 1
            End If
            If Not data_decizie.Equals(sNULLs) AndAlso Not Trim(data_decizie).Equals(String.Empty) Then
                If contorElement = 1 Then
                    retVal = retVal & "-" & data_decizie
                Else
                    retVal = retVal & "<br>Nr/dată decizie: " & data_decizie
                End If
            End If
        End If

        ' Intoarce valoarea functiei
        Return retVal
    End Function

    ''' <summary>
    ''' Builds the .doc from its HTML twin only the first time it is requested; later clicks reuse
    ''' the existing file.
    ''' </summary>
    Protected Sub hypDownloadDocument_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles hypDownloadDocument.Click
        Dim filename As String = hypDownloadDocument.Text
        Dim sSource As String = ""

        ' if file doesn't exist, then create it from existing html file
        If Not File.Exists(Path.Combine(ReportsFolder, filename)) Then
            ' first read html version of report

            Try
                ' If the HTML file cannot be read, the handler stops and asks the user to
                ' regenerate the report.
                sSource = ReportsUtilities.GetFileToString(Path.Combine(ReportsFolder, filename.Replace(".doc", "_html.doc")))
            Catch
                Me.WcMessagePlaceholder1.ErrorMessage = "Regeneraţi raportul."
                Return
            End Try

            ' formatting header/footer here, instead of incurring an extra roundtrip to database
            sSource = ReportsUtilities.FormatHtmlDocument(sSource, Session("nume_user"))

            ' The formatted HTML is saved under the .doc name. FormatWordDocument then applies A3
            ' or A4 paper and landscape or portrait orientation from the radio buttons.
            Dim fullDocumentName As String = Path.Combine(ReportsFolder, filename)

            ' save formatted html
            ReportsUtilities.PutStringToFile(sSource, fullDocumentName)

            ReportsUtilities.FormatWordDocument(fullDocumentName, rbA3.Checked, rbLandscape.Checked, 8, 0.7)
        End If


        ' Sends the browser to the file's URL under ReportsURL.
        Response.Redirect(ReportsURL & "\" & filename)
    End Sub

End Class
