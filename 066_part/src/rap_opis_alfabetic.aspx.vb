Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Controls
Imports ECRIS.Court.Entities
Imports System.Text

''' <summary>
''' Renders an alphabetical case-party index report. Filter controls build a SQL condition, a stored
''' procedure returns the rows 1000 at a time into a repeater, and each shown page is also saved as
''' a .doc file offered through a download link.
''' </summary>
Public Class rap_opis_alfabetic
    Inherits CommonPage

    Protected WithEvents divTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents WcMessagePlaceholder1 As _controls_wcMessagePlaceholder
    Protected WithEvents cmbOpis As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents PlaceHolder1 As Global.System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents txtNumeParte As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkNumeNp As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtNumarDosar As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents WcData As _controls_wcDateInput
    Protected WithEvents WcComboIdCategorieCaz As _controls_wcCombo
    Protected WithEvents WcComboObiectul As _controls_wcCombo
    Protected WithEvents rbA4 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbA3 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbLandscape As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbPortrait As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents btnFiltreaza As Global.ECRIS.Court.Controls.CourtButton
    Protected WithEvents divBasic As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divTitle2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnInapoi As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lblNumberOfPages As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCurrentPage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents comboPages As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents hypDownloadDocument As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents hiddenReportStamp As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Repeater1 As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents divPreview As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    'comanda apelata
    Private Const RapPar_STORED_PROCEDURE As String = "RapPar02_OpisAlfabetic"

    Protected Const sNULLs As String = "<NULL>"

    ''' <summary>
    ''' Running row number shown in the lblNrCrt label. It is seeded with the page offset before
    ''' each DataBind so that numbering continues across pages.
    ''' </summary>
    Private LIST_COUNTER As Integer = 0
    Private ReportsFolder As String = String.Empty
    Private ReportsURL As String = String.Empty

    ''' <summary>
    ''' Total row count for the current filter, read after the data set call. Page count and page
    ''' ranges are derived from it.
    ''' </summary>
    Private total_count As Integer = 0
    Private current_page As Integer = 0
    ''' <summary>
    ''' Rows fetched per page and passed to the stored procedure; the page range texts are built
    ''' from it too.
    ''' </summary>
    Private PAGE_SIZE = 1000

    ''' <summary>
    ''' Letter choices for the filter, in Romanian alphabet order. "Toate" turns the letter filter
    ''' off in GetFilterString. The trailing empty entry sits at index UBound, and MAXELETTERS stops
    ''' every loop just before it.
    ''' </summary>
    Protected litere() As String = {"A", "Ă", "Â", "B", "C", "D", "E", "F", "G", "H", "I", "Î", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "Ş", "T", "Ţ", "U", "V", "W", "X", "Y", "Z", "Toate", ""}

    ''' <summary>
    ''' Sized UBound(litere) = 32, so its indexes run 0..32. The loops fill only slots 1..32, and
    ''' slot i + 1 holds litere(i), so index 0 is never set.
    ''' </summary>
    Private linkLetter(UBound(litere)) As LinkButton
    ''' <summary>
    ''' Equals 32: the number of letter entries used, from "A" through "Toate", leaving out the
    ''' trailing empty entry.
    ''' </summary>
    Private MAXELETTERS As Integer = UBound(litere)

    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            ' Gives typed access to the request's profile.
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            ' Gives typed access to the running application object.
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' The link buttons are dynamic controls that live on no state between requests. They must be
    ''' rebuilt on every request, including postbacks, before Load so that their Command events can
    ''' be raised.
    ''' </summary>
    Protected Sub Page_PreLoad1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreLoad
        InitializeLinkButtons()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        divTitle.InnerText = "Opis alfabetic"
        divTitle2.InnerText = divTitle.InnerText
        WcMessagePlaceholder1.ClearMessage()

        'report
        ReportsFolder = Me.ApplicationPhysicalPath & "\Templates\Reports"
        ReportsURL = Me.ApplicationVirtualFolder & "/Templates/Reports"

        ' The client script disables the button and clears old messages to stop double submits.
        ' Because a disabled button no longer posts by itself, the postback is then fired
        ' explicitly through the generated postback reference.
        btnFiltreaza.Attributes.Add("OnClick", _
            "javascript:" & btnFiltreaza.ClientID & ".disabled=true; " & _
            WcMessagePlaceholder1.ClientID & "_divSystemMessages.innerText = ''; " & _
            Page.ClientScript.GetPostBackEventReference(btnFiltreaza, "") & ";")

        Dim i As Integer
        ' Moves each button built in PreLoad from the page's control collection into PlaceHolder1.
        ' Event handlers are not persisted, so they are attached again on every request.
        For i = 0 To MAXELETTERS - 1
            PlaceHolder1.Controls.Add(linkLetter(i + 1))
            AddHandler linkLetter(i + 1).Command, AddressOf LinkButtonHandler
        Next i

        'Numai la primul Load
        If Not (IsPostBack) Then
            WcComboIdCategorieCaz.combo.AutoPostBack = True
            WcComboIdCategorieCaz.ActiveColumnIsPresent = True
            WcComboIdCategorieCaz.AddDefaultItem = True
            ' Active categories are listed first, then by name. AutoPostBack makes a selection
            ' reload the object combo through WcComboIdCategorieCaz_SelectedIndexChanged.
            WcComboIdCategorieCaz.BindWithSql("SELECT id, nume, activ FROM v_N_TipCategorieCaz ORDER BY activ DESC, nume ASC", Nothing)
            WcComboObiectul.combo.Items.Clear()

            Dim j As Integer
            Dim itm As ListItem
            ' Fills the letter dropdown with litere(0..31) only on the first load; view state
            ' keeps the items on postbacks.
            For j = 0 To MAXELETTERS - 1
                itm = New System.Web.UI.WebControls.ListItem(litere(j), litere(j))
                cmbOpis.Items.Add(itm)
            Next j

        End If
    End Sub

    Protected Sub btnFiltreaza_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFiltreaza.Click

        Dim sFilter As String = Me.GetFilterString()
        ' GetFilterString reports bad date input through the message placeholder, which Page_Load
        ' cleared earlier, so any text here means the filter is invalid.
        If (Not WcMessagePlaceholder1.MessageText.Equals(String.Empty)) Then Return

        'se citeste dataset-ul
        current_page = 1
        Dim NrTotalRec As Integer = 0
        Dim ds As DataSet = ReportsUtilities.GetRegistryDataSet(Me.ConnectionString, RapPar_STORED_PROCEDURE, sFilter, current_page, PAGE_SIZE, total_count, NrTotalRec)
        ds.EnforceConstraints = True
        ds.Namespace = "EcrisRegistry"

        ' Rounds up. For total_count = 2500 this gives (2499 \ 1000) + 1 = 3, and for 2000 it
        ' gives 2.
        lblNumberOfPages.Text = CStr((total_count - 1) \ PAGE_SIZE + 1)

        ' The first page starts numbering from 0, so its first row is shown as "1.".
        LIST_COUNTER = (current_page - 1) * PAGE_SIZE

        Repeater1.DataSource = ds
        Repeater1.DataBind()

        divBasic.Visible = False
        divPreview.Visible = True
        ' For 2500 rows the arguments are 3 and 500, which give ranges 1-1000, 1001-2000 and
        ' 2001-2500.
        FillComboboxWithPages((total_count \ PAGE_SIZE) + 1, total_count Mod PAGE_SIZE)

        ' The new stamp names the .doc file written in Page_PreRenderComplete, and the hidden
        ' field keeps it for the page changes that follow.
        hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()

    End Sub

    Protected Sub btnInapoi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInapoi.Click
        divBasic.Visible = True
        divPreview.Visible = False
        ' Binds one empty table so the repeater drops the previous report rows, then resets the
        ' counter for the next run.
        Dim ds As New DataSet
        ds.Tables.Add(New DataTable())

        Repeater1.DataSource = ds
        LIST_COUNTER = 0
        Repeater1.DataBind()

    End Sub

    'converts data from dataset to string, with handling of null values
    Protected Function FormatHelper(ByVal mydata As Object, ByVal sNullValue As String) As String
        Return (ReportsUtilities.FormatHelper(mydata, sNullValue))
    End Function

    ''' <summary>
    ''' Adds one item per full page, then a partial last page if there is one. When total_count =
    ''' 2000, PageCount = 3 and LastPageItemsCount = 0, so only two items are added. When
    ''' total_count = 0, no range applies and a single "0-0" item with value 0 is added, so the
    ''' label below always has a selected item.
    ''' </summary>
    Private Sub FillComboboxWithPages(ByVal PageCount As Integer, ByVal LastPageItemsCount As Integer)
        comboPages.Items.Clear()
        Dim itm As ListItem
        Dim i As Integer
        For i = 1 To PageCount - 1
            itm = New ListItem(CStr((i - 1) * PAGE_SIZE + 1) & "-" & CStr(i * PAGE_SIZE), CStr(i))
            comboPages.Items.Add(itm)
        Next i
        If LastPageItemsCount > 0 Then
            itm = New ListItem(CStr(((PageCount - 1) * PAGE_SIZE + 1)) & "-" & CStr(((PageCount - 1) * PAGE_SIZE + 1) + LastPageItemsCount - 1), CStr(PageCount))
            comboPages.Items.Add(itm)
        End If

        If total_count = 0 Then
            itm = New ListItem("0-0", "0")
            comboPages.Items.Add(itm)
        End If

        ' After Clear and refill, the first item is selected, so this shows e.g. "1 [1-1000]".
        lblCurrentPage.Text = CStr(comboPages.SelectedIndex + 1) & " [" & comboPages.SelectedItem.Text & "]"
    End Sub

    Protected Sub comboPages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboPages.SelectedIndexChanged
        ' Rebuilds the filter from the current control values instead of reusing the one from the
        ' first run.
        Dim sFilter As String = Me.GetFilterString()
        If Not WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then Exit Sub

        'se citeste dataset-ul
        current_page = Integer.Parse(comboPages.SelectedValue)
        Dim NrTotalRec As Integer = 0
        Dim ds As DataSet = ReportsUtilities.GetRegistryDataSet(Me.ConnectionString, RapPar_STORED_PROCEDURE, sFilter, current_page, PAGE_SIZE, total_count, NrTotalRec)
        ds.EnforceConstraints = True
        ds.Namespace = "EcrisRegistry"

        LIST_COUNTER = (current_page - 1) * PAGE_SIZE
        Repeater1.DataSource = ds
        Repeater1.DataBind()

        lblCurrentPage.Text = CStr(comboPages.SelectedIndex + 1) & " [" & comboPages.SelectedItem.Text & "]"
    End Sub

    Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRenderComplete
        ' Runs after all event handlers, so the file reflects whatever page the repeater was bound
        ' to in this request. It does nothing while the filter form is shown.
        If divPreview.Visible = False Then Exit Sub

        'sterge fisierele temporare vechi
        ReportsUtilities.ClearOldTempFiles(ReportsFolder)

        Dim report As StringBuilder = New StringBuilder
        Dim htmlWriter As HtmlTextWriter = New HtmlTextWriter(New StringWriter(report))
        ' Renders only the repeater's HTML, then wraps it with the institution header and title,
        ' including the filter description GetFilterString added to divTitle2.
        Repeater1.RenderControl(htmlWriter)
        Dim htmlOriginalText As String = htmlWriter.InnerWriter.ToString()
        htmlOriginalText = ReportsUtilities.CompressHtmlText(htmlOriginalText)
        htmlOriginalText = ReportsUtilities.GetHeader(UCase(Me.Session("nume_institutie")), Me.Session("nume_dep"), divTitle2.InnerText) & "<br />" & vbCrLf & htmlOriginalText
        htmlOriginalText = ReportsUtilities.FormatHtmlDocument(htmlOriginalText, Me.Session("nume_user"))

        Dim reportFileName As String = String.Empty

        ' Keeps the stamp from the hidden field when it is valid, so every page of one report run
        ' shares a file-name prefix. Each page range still gets its own file.
        If Not ReportsUtilities.IsReportStamp(hiddenReportStamp.Value) Then
            hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
        End If
        reportFileName = "r" & hiddenReportStamp.Value & "RapPar02_OpisAlfabetic_(" & comboPages.SelectedItem.Text.Trim() & ").doc"
        ReportsUtilities.PutStringToFile(htmlOriginalText, ReportsFolder & "\" & reportFileName)
        ' A3 and landscape follow the radio buttons; A4 or portrait is implied when those are
        ' unchecked.
        ReportsUtilities.FormatWordDocument(ReportsFolder & "\" & reportFileName, rbA3.Checked, rbLandscape.Checked, 8, 0.7)
        hypDownloadDocument.NavigateUrl = ReportsURL & "\" & reportFileName
        hypDownloadDocument.Text = reportFileName
    End Sub

    Protected Sub Repeater1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles Repeater1.ItemDataBound
        ' Header, footer and separator items are skipped, so only data rows advance the row
        ' number.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            LIST_COUNTER = LIST_COUNTER + 1
            CType(e.Item.FindControl("lblNrCrt"), Label).Text = LIST_COUNTER & "."

            Dim NumeCompletParte As String
            NumeCompletParte = CType(e.Item.FindControl("lblID"), Label).Text.ToString()
        End If
    End Sub

    ''' <summary>
    ''' Returns the SQL filter built from the form. Along the way it appends the readable filter
    ''' text to divTitle2, sets the session PRINT flag and may set an error message that callers
    ''' check. Every user-typed value has its single quotes doubled before it is placed in the SQL
    ''' text.
    ''' </summary>
    Private Function GetFilterString() As String
        Dim clF As New ReportsUtilities.clFilterList
        clF.resetList()
        ' Matches on the first character of nume, e.g. "Ş" keeps only names starting with Ş.
        If (Not cmbOpis.SelectedValue.Equals("Toate")) Then clF.add(" SUBSTRING(nume, 1, 1)='" & Replace(cmbOpis.SelectedValue, "'", "''") & "' ", "Opis: " & cmbOpis.SelectedValue & " ")
        If (Not Trim(txtNumeParte.Text).Equals(String.Empty)) Then
            ' Checked: LIKE with no added wildcards, so the whole name must match the text.
            ' Unchecked: the text may appear anywhere in the name.
            If chkNumeNp.Checked Then
                clF.add(" nume LIKE '" & Replace(Trim(txtNumeParte.Text), "'", "''") & "' ", "Nume (cuvinte complete): " & Trim(txtNumeParte.Text) & " ")
            Else
                clF.add(" nume LIKE '%" & Replace(Trim(txtNumeParte.Text), "'", "''") & "%' ", "Nume: " & Trim(txtNumeParte.Text) & " ")
            End If
        End If
        If (Not Trim(txtNumarDosar.Text).Equals(String.Empty)) Then clF.add(" numar_national = '" & Replace(Trim(txtNumarDosar.Text), "'", "''") & "' ", "Număr naţional dosar: " & Me.txtNumarDosar.Text & " ")

        If WcData.isValid Then
            If Not WcData.isEmpty Then
                ' Style 103 makes SQL Server read the text as dd/mm/yyyy.
                clF.add(" data = convert(datetime,'" & Replace(WcData.sDate, "'", "''") & "',103) ", "Data: " & WcData.sDate & " ")
            ElseIf Not WcData.isEmptyStrict Then
                ' If the date is not empty but isEmptyStrict is false, each day, month or year
                ' part that is filled adds its own condition. For example, only year 2020 gives
                ' year(data) = 2020. Any part that does not parse as an integer sets the error
                ' message.
                Dim nZi As Integer, nLuna As Integer, nAn As Integer
                If Not String.IsNullOrEmpty(WcData.dayText) Then
                    If Integer.TryParse(WcData.dayText, nZi) Then
                        clF.add(" day(data) = " & nZi.ToString(System.Globalization.CultureInfo.InvariantCulture) & " ", " ")
                    Else
                        WcMessagePlaceholder1.ErrorMessage = "Data creare is not correct!"
                    End If
                End If
                If Not String.IsNullOrEmpty(WcData.monthText) Then
                    If Integer.TryParse(WcData.monthText, nLuna) Then
                        clF.add(" month(data) = " & nLuna.ToString(System.Globalization.CultureInfo.InvariantCulture) & " ", " ")
                    Else
                        WcMessagePlaceholder1.ErrorMessage = "Data creare is not correct!"
                    End If
                End If
                If Not String.IsNullOrEmpty(WcData.yearText) Then
                    If Integer.TryParse(WcData.yearText, nAn) Then
                        clF.add(" year(data) = " & nAn.ToString(System.Globalization.CultureInfo.InvariantCulture) & " ", " ")
                    Else
                        WcMessagePlaceholder1.ErrorMessage = "Data creare is not correct!"
                    End If
                End If
            End If
        Else
            WcMessagePlaceholder1.ErrorMessage = "Data creare is not correct!"
        End If

        ' The object filter applies only when the combo has been loaded and a positive id is
        ' selected.
        If WcComboObiectul.combo.Items.Count > 0 AndAlso Integer.Parse(WcComboObiectul.combo.SelectedValue) > 0 Then clF.add(" id_tipobiectdosar = " & Integer.Parse(WcComboObiectul.combo.SelectedValue).ToString(System.Globalization.CultureInfo.InvariantCulture) & " ", "Obiect: " & WcComboObiectul.combo.SelectedItem.Text & " ")

        ' The department and non-confidential conditions are always added, even when no user
        ' filter is set.
        clF.add(" id_departament = " & Me.Session("id_departament") & " ", " ")
        clF.add(" confidential = 0 ", " ")
        Me.divTitle2.InnerHtml = "<b>" & Me.divTitle2.InnerHtml & "</b>" & clF.ResultText
        CType(Me.Session("SessionParameters"), clPageSessionParameters).PRINT = True

        GetFilterString = clF.ResultFilter
    End Function

    Public Sub LinkButtonHandler(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        ' Only selects the clicked letter in the dropdown; the report runs when btnFiltreaza is
        ' pressed.
        cmbOpis.SelectedValue = DirectCast(sender, LinkButton).Text
    End Sub

    Protected Sub WcComboIdCategorieCaz_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WcComboIdCategorieCaz.SelectedIndexChanged
        Dim sIdCategorieCaz As String = WcComboIdCategorieCaz.combo.SelectedValue

        'de fiecare data va comuta
        WcComboObiectul.combo.Items.Clear()

        ' "0" is treated as the default item, so no object list is loaded for it.
        If (Not sIdCategorieCaz = "0") Then
            Dim mcBL As New MasterConfigController
            Dim constId_materie_penala As Object = mcBL.GetParameters("id_materie_penala").Valoare_int
            WcComboObiectul.AddDefaultItem = True
            ' The list is sorted by name unless the category equals the configured
            ' id_materie_penala value; for that category, no ORDER BY clause is added.
            WcComboObiectul.BindWithSql("SELECT id_tipobiectdosar, denumire FROM v_N_TipObiectDosar WHERE activ=1 AND id_tipcategoriecaz=" + sIdCategorieCaz + IIf(sIdCategorieCaz = constId_materie_penala, "", " ORDER BY denumire ASC"), Nothing)
        End If
    End Sub

    Private Sub InitializeLinkButtons()
        Dim i As Integer
        For i = 0 To MAXELETTERS - 1
            ' Each button gets its label from litere(i). It is first added to the page so that it
            ' exists before Load, where Page_Load moves it into PlaceHolder1.
            linkLetter(i + 1) = New LinkButton
            linkLetter(i + 1).Text = litere(i)
            linkLetter(i + 1).Width = 12
            Me.Controls.Add(linkLetter(i + 1))
            linkLetter(i + 1).Visible = True
        Next i
    End Sub

End Class
