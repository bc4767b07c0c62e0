Imports System
Imports System.Data
Imports System.Data.SqlClient

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports System.IO

Imports ECRIS.Framework
Imports ECRIS.Framework.Utils
Imports ECRIS.DataLayer

Imports ECRIS.ReportsBase
Imports System.Text

Imports System.Web.Mail
Imports System.Math


''' <summary>
''' An ASP.NET page that builds a paged registry of cases for one court session and exports the
''' shown page as a Word document. The user picks a session date, either typed into WcData and
''' confirmed with btnAlege or clicked on Calendar1; that reloads WcComboIdComplet with the sessions
''' held on that date in the user's department. An optional procedural stage can also be chosen.
''' btnFiltreaza and comboPages both call GetFilterString, stop if it left an error in
''' WcMessagePlaceholder1, and otherwise run the stored procedure for one page of at most PAGE_SIZE
''' rows, bound to Repeater1. Page_PreRenderComplete then renders that Repeater into a .doc file,
''' which hypDownloadDocument links to.
''' </summary>
Public Class rap_registru_termene
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents divTitle As HtmlGenericControl
    Protected WithEvents WcMessagePlaceholder1 As _controls_wcMessagePlaceholder
    Protected WithEvents Calendar1 As Calendar
    Protected WithEvents lblDataSedinta As Label
    Protected WithEvents WcData As _controls_wcDateInput
    Protected WithEvents btnAlege As ECRIS.Court.Controls.CourtButton
    Protected WithEvents WcMessagePlaceholder3 As _controls_wcMessagePlaceholder
    Protected WithEvents lblComplet As Label
    Protected WithEvents WcMessagePlaceholder2 As _controls_wcMessagePlaceholder
    Protected WithEvents WcComboIdComplet As _controls_wcCombo
    Protected WithEvents WcComboTipStadiuProcesual As _controls_wcCombo
    Protected WithEvents rbA4 As RadioButton
    Protected WithEvents rbA3 As RadioButton
    Protected WithEvents rbLandscape As RadioButton
    Protected WithEvents rbPortrait As RadioButton
    Protected WithEvents btnFiltreaza As ECRIS.Court.Controls.CourtButton
    Protected WithEvents divBasic As HtmlGenericControl
    Protected WithEvents divTitle2 As HtmlGenericControl
    Protected WithEvents btnInapoi As Button
    Protected WithEvents lblNumberOfPages As Label
    Protected WithEvents lblCurrentPage As Label
    Protected WithEvents comboPages As DropDownList
    Protected WithEvents hypDownloadDocument As HyperLink
    Protected WithEvents hiddenReportStamp As HiddenField
    Protected WithEvents Repeater1 As Repeater
    Protected WithEvents divPreview As HtmlGenericControl

#Region " Class constants "
    ''' <summary>
    ''' Stored procedure that returns the registry rows; both filtering and page changes call it
    ''' with the same filter text.
    ''' </summary>
    Const RapPar_STORED_PROCEDURE As String = "RapPar04_RegistruTermene"
    Protected Const sNULLs As String = "<NULL>" ' String comun pentru campurile Null
#End Region

    ''' <summary>
    ''' Running row number shown in each row's lblNrCrt. Before each DataBind it is set to the
    ''' page's starting offset, so numbering continues across pages. Like the other fields, it
    ''' starts over on every request.
    ''' </summary>
    Dim LIST_COUNTER As Integer = 0
    Dim ReportsFolder As String = String.Empty
    Dim ReportsURL As String = String.Empty

#Region " Preview pane "
    ''' <summary>
    ''' Set from the GetRegistryDataSet call and read afterwards to size the page list.
    ''' </summary>
    Dim total_count As Integer = 0
    Dim current_page As Integer = 0
    ''' <summary>
    ''' The page size drives the row offset, the page count and the range labels in comboPages.
    ''' </summary>
    Dim PAGE_SIZE = 1000
#End Region

    ''' <summary>
    ''' Typed view of the request's profile object.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Typed view of the application instance for this request.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

#Region "PAGE LOAD "
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The title is reset on every request, so GetFilterString can append the filter
        ' description to divTitle2 without it piling up across postbacks.
        divTitle.InnerText = "Registrul de termene"

        divTitle2.InnerText = divTitle.InnerText

        'sterg mesajele vechi
        WcMessagePlaceholder1.ClearMessage()
        WcMessagePlaceholder2.ClearMessage()
        WcMessagePlaceholder3.ClearMessage()

        ReportsFolder = ApplicationPhysicalPath & "\Templates\Reports"
        ReportsURL = ApplicationVirtualFolder & "/Templates/Reports"

        ' The script disables the button so it cannot be clicked twice and clears old messages.
        ' Because a disabled button does not submit, the postback is then started explicitly
        ' through GetPostBackEventReference.
        btnFiltreaza.Attributes.Add("OnClick", "javascript:" & btnFiltreaza.ClientID & ".disabled=true; " & WcMessagePlaceholder1.ClientID & "_divSystemMessages.innerText = ''; " & Page.ClientScript.GetPostBackEventReference(btnFiltreaza, "") & ";")

        ResetLabels(Me)

        If IsPostBack Then

        Else

            ' On the first load the date defaults to today, and the session combo is filled for
            ' that date.
            WcData.dDate = Now
            Calendar1.SelectedDate = WcData.dDate
            fillComboboxComplet(WcData.sDate)


            ' The default item lets "no stage" be chosen; GetFilterString adds a stage condition
            ' only for positive ids.
            WcComboTipStadiuProcesual.AddDefaultItem = True
            WcComboTipStadiuProcesual.BindWithSql("SELECT id, nume, activ FROM v_N_TipStadiuProcesual WITH (NOLOCK) WHERE activ = 1 ORDER BY nume", Nothing)

        End If


    End Sub
#End Region

    Protected Sub btnFiltreaza_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFiltreaza.Click

        Dim sFilterString As String
        Dim myDataSet As DataSet

        ' GetFilterString records validation errors in WcMessagePlaceholder1 rather than throwing,
        ' so an error message is the signal to stop and keep the filter panel visible.
        sFilterString = GetFilterString()

        If WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then
        Else
            Exit Sub
        End If

        ' A new filter always starts at page 1.
        current_page = 1
        Dim current_row As Integer = 0

        myDataSet = ReportsUtilities.GetRegistryDataSet(Me.ConnectionString, RapPar_STORED_PROCEDURE, sFilterString, current_page, PAGE_SIZE, total_count, current_row)
        myDataSet.EnforceConstraints = True
        myDataSet.Namespace = "EcrisRegistry"

        ' Page count is computed with integer division. With 2500 rows this is (2499 \ 1000) + 1 =
        ' 3; with 0 rows it is (-1 \ 1000) + 1 = 1.
        lblNumberOfPages.Text = ((total_count - 1) \ PAGE_SIZE + 1).ToString

        ' Offset for row numbering; page 1 starts at 0, so the first row gets "1.".
        LIST_COUNTER = (current_page - 1) * PAGE_SIZE

        Repeater1.DataSource = myDataSet
        Repeater1.DataBind()

        divBasic.Visible = False
        divPreview.Visible = True

        ' Passes the full-page count plus one and the size of the last page. With 2500 rows that
        ' is 3 and 500; with 2000 rows it is 3 and 0.
        FillComboboxWithPages(total_count \ PAGE_SIZE + 1, total_count Mod PAGE_SIZE)

        ' A new stamp per filter run. All pages of the run share it, and it goes into the exported
        ' file name.
        hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()


    End Sub

    ''' <summary>
    ''' Switches back to the filter panel and binds an empty table, so the Repeater renders no rows
    ''' and nothing is exported.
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


#Region "TOOLS"
    Protected Function FormatHelper(ByVal mydata As Object, ByVal sNullValue As String) As String
        Return ReportsUtilities.FormatHelper(mydata, sNullValue)
    End Function

#End Region


#Region "COMBOBOX & PREVIEW PANE"

    ''' <summary>
    ''' Rebuilds the page list as ranges whose value is the page number. For 2500 rows: "1-1000",
    ''' "1001-2000" and "2001-2500" (value 3). For 2000 rows the last call adds nothing, so only two
    ''' items appear. For 0 rows a single "0-0" item with value "0" is added.
    ''' </summary>
    Private Sub FillComboboxWithPages(ByVal PageCount As Integer, ByVal LastPageItemsCount As Integer)

        Dim newitem As ListItem

        comboPages.Items.Clear()

        Dim i As Integer
        For i = 1 To PageCount - 1
            newitem = New ListItem(((i - 1) * PAGE_SIZE + 1).ToString + "-" + (i * PAGE_SIZE).ToString, i.ToString)
            comboPages.Items.Add(newitem)
        Next

        If LastPageItemsCount > 0 Then
            ' The last page ends at its start plus LastPageItemsCount minus 1; for 2500 rows that
            ' is 2001 + 500 - 1 = 2500.
            newitem = New ListItem(((PageCount - 1) * PAGE_SIZE + 1).ToString + "-" + (((PageCount - 1) * PAGE_SIZE + 1 + LastPageItemsCount) - 1).ToString, PageCount.ToString)
            comboPages.Items.Add(newitem)
        End If

        If total_count = 0 Then
            newitem = New ListItem("0-0", "0")
            comboPages.Items.Add(newitem)
        End If


        ' After the list is rebuilt the first item is selected, so the label reads, for example,
        ' "1 [1-1000]".
        lblCurrentPage.Text = ((comboPages.SelectedIndex + 1).ToString + " [" + comboPages.SelectedItem.Text + "]")

    End Sub

    ''' <summary>
    ''' Re-validates the current filter controls and fetches only the chosen page. The page list is
    ''' not rebuilt, so it keeps the ranges from the last filter run.
    ''' </summary>
    Protected Sub comboPages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboPages.SelectedIndexChanged

        Dim sFilterString As String
        Dim myDataSet As DataSet

        sFilterString = GetFilterString()

        If WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then
        Else
            Exit Sub
        End If

        ' The item value is the page number set in FillComboboxWithPages.
        current_page = Integer.Parse(comboPages.SelectedValue)
        Dim current_row As Integer = 0
        myDataSet = ReportsUtilities.GetRegistryDataSet(Me.ConnectionString, RapPar_STORED_PROCEDURE, sFilterString, current_page, CType(PAGE_SIZE, Integer), total_count, current_row)
        myDataSet.EnforceConstraints = True
        myDataSet.Namespace = "EcrisRegistry"

        ' For page 2 this is 1000, so that page's first row is numbered 1001.
        LIST_COUNTER = (current_page - 1) * PAGE_SIZE

        Repeater1.DataSource = myDataSet
        Repeater1.DataBind()

        lblCurrentPage.Text = ((comboPages.SelectedIndex + 1).ToString + " [" + comboPages.SelectedItem.Text + "]")

    End Sub

#End Region

#Region "PRERENDER"
    ''' <summary>
    ''' Runs after all event handlers. Both a new filter and a page change therefore produce a fresh
    ''' export of exactly the page the Repeater is showing.
    ''' </summary>
    Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRenderComplete


        If divPreview.Visible = True Then

            ReportsUtilities.ClearOldTempFiles(ReportsFolder)

            '-------------------------------------------------------------------------
            ' GENERATED FILE LOGIC
            '                   DO NOT TOUCH BELOW
            '-------------------------------------------------------------------------

            Dim sFileName As String = String.Empty

            Dim mySB As New StringBuilder
            Dim myStringWriter As New StringWriter(mySB)
            Dim myHtmlTextWriter As New HtmlTextWriter(myStringWriter)
            Repeater1.RenderControl(myHtmlTextWriter)
            ' The HTML is compressed, then given a header built from the institution and
            ' department names in session and from divTitle2, which by now includes the filter
            ' description. It is then wrapped as a document with the user's name.
            Dim HTMLReport As String = myHtmlTextWriter.InnerWriter.ToString
            HTMLReport = ReportsUtilities.CompressHtmlText(HTMLReport)
            HTMLReport = ReportsUtilities.GetHeader(UCase(Me.Session.Item("nume_institutie")), CType(Me.Session.Item("nume_dep"), String), divTitle2.InnerText) + "<br />" & vbCrLf & HTMLReport
            HTMLReport = ReportsUtilities.FormatHtmlDocument(HTMLReport, CType(Me.Session.Item("nume_user"), String))

            sFileName = String.Empty
            ' A stamp that is missing or malformed is replaced so the file name stays well formed.
            If Not ReportsUtilities.IsReportStamp(hiddenReportStamp.Value) Then
                hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
            End If
            ' The name joins the stamp and the selected page range, for example "r" + stamp +
            ' "RapPar04_RegistruTermene_(1001-2000).doc". Each page of one run therefore gets its
            ' own file.
            sFileName = "r" + hiddenReportStamp.Value + "RapPar04_RegistruTermene_(" + comboPages.SelectedItem.Text.Trim + ").doc"
            ReportsUtilities.PutStringToFile(HTMLReport, ReportsFolder + "\" + sFileName)

            ' Paper size and orientation come from the rbA3 and rbLandscape radio buttons.
            ReportsUtilities.FormatWordDocument(ReportsFolder + "\" + sFileName, rbA3.Checked, rbLandscape.Checked, 8, 0.7)
            hypDownloadDocument.NavigateUrl = ReportsURL + "\" + sFileName

            hypDownloadDocument.Text = sFileName

        End If

    End Sub
#End Region

#Region "ITEM CREATED"
    Protected Sub Repeater1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles Repeater1.ItemDataBound

        ' Only data rows are numbered; header, footer and separator items do not move the counter.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then

            LIST_COUNTER = LIST_COUNTER + 1

            CType(e.Item.FindControl("lblNrCrt"), Label).Text = CType(LIST_COUNTER, String) + "."

            Dim id_dosar As String = CType(e.Item.FindControl("lblID"), Label).Text.ToString



        End If

    End Sub

#End Region

#Region "FILTER STRING "
    ''' <summary>
    ''' Builds the SQL filter text and a readable description of it in the same pass. A missing
    ''' session or date leaves an error message in WcMessagePlaceholder1, and the caller must check
    ''' that before using the result.
    ''' </summary>
    Private Function GetFilterString() As String

        Dim oFilterList As New ReportsUtilities.clFilterList
        oFilterList.resetList()

        ' cautare  complet 
        If WcComboIdComplet.combo.SelectedValue.Length > 0 And WcComboIdComplet.combo.SelectedValue <> "0" Then
            oFilterList.add( _
                " id_sedinta = " & CLng(WcComboIdComplet.combo.SelectedValue) & " " _
                , "complet: " & WcComboIdComplet.combo.SelectedItem.Text & " ")
        Else
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Please_choose_a_complet
            WcMessagePlaceholder1.ErrorLabel = lblComplet
        End If

        ' cautare stadiu procesual
        If Integer.Parse(WcComboTipStadiuProcesual.combo.SelectedValue) > 0 Then
            oFilterList.add( _
                " id_tipstadiuprocesual = " & Integer.Parse(WcComboTipStadiuProcesual.combo.SelectedValue) & " " _
               , "Stadiu procesual: " & WcComboTipStadiuProcesual.combo.SelectedItem.Text & " ")
        End If

        ' cautari pe data sedintei
        If WcData.isValid() And Not WcData.isEmpty Then
            oFilterList.add( _
            " ( convert(datetime, data, 103) = convert(datetime, '" & WcData.sDate & "', 103) ) " _
            , "Data şedinţei: " & WcData.sDate & " ")
        Else
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Please_choose_a_sedinta_date
            WcMessagePlaceholder1.ErrorLabel = lblDataSedinta
        End If

        ' The description is appended to the bold title, which is later used as the header of the
        ' exported document.
        divTitle2.InnerHtml = "<b>" & divTitle2.InnerHtml & "</b>" & oFilterList.ResultText

        ' Sets the PRINT flag on the session parameters object; this requires that object to
        ' already exist in session.
        CType(Session.Item("SessionParameters"), clPageSessionParameters).PRINT = True

        Return oFilterList.ResultFilter
    End Function
#End Region

#Region "wcCombo"

    ''' <summary>
    ''' A valid, non-empty date syncs the calendar and reloads the sessions for that date. An empty
    ''' date falls back to today but leaves the session list as it was. An invalid date only shows
    ''' an error.
    ''' </summary>
    Protected Sub btnAlege_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAlege.Click

        If WcData.isValid() Then

            If Not WcData.isEmpty Then
                Calendar1.SelectedDate = WcData.dDate
                Calendar1.VisibleDate = WcData.dDate
                fillComboboxComplet(WcData.sDate)
            Else
                WcData.dDate = Now
                Calendar1.SelectedDate = WcData.dDate
                Calendar1.VisibleDate = WcData.dDate
            End If

        Else
            WcMessagePlaceholder3.ErrorMessage = "Data şedinţei nu este corecta!"
        End If

    End Sub

    ''' <summary>
    ''' The calendar date is copied into WcData first, so the session query gets the same string
    ''' format as a typed date.
    ''' </summary>
    Protected Sub Calendar1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Calendar1.SelectionChanged
        WcData.dDate = Calendar1.SelectedDate
        fillComboboxComplet(WcData.sDate)
    End Sub

    ''' <summary>
    ''' Lists distinct sessions for the user's department on the given date. Private ones are marked
    ''' " [p]", and active sessions are sorted before inactive ones, then by name.
    ''' </summary>
    Private Sub fillComboboxComplet(ByVal data_sedinta As String)
        ' Items are cleared first so sessions from a previously chosen date do not remain in the
        ' list.
        WcComboIdComplet.combo.Items.Clear()
        WcComboIdComplet.ActiveColumnIsPresent = True
        WcComboIdComplet.AddDefaultItem = True
        WcComboIdComplet.BindWithSql( _
          "SELECT distinct id_sedinta, case when private=1 then complet + ' [p]' else complet end as complet, activ" & _
          " FROM v_Sedinta_Informatii_Complete WITH (NOLOCK) WHERE id_departament = " & Session.Item("id_departament") & " AND data = convert(datetime, '" & data_sedinta & "', 103)" & _
          " ORDER BY activ DESC, complet" _
        , Nothing)
    End Sub

#End Region

#Region "Aux selects "
    ''' <summary>
    ''' Returns at most one row: the latest session of the case strictly before current_date, found
    ''' by sorting dates in descending order and taking the first. The row goes into a table named
    ''' "dt".
    ''' </summary>
    Private Function GetTermenAnterior(ByVal id_dosar As Long, ByVal current_date As DateTime) As DataSet

        Dim commText As New StringBuilder

        commText.Append("SELECT TOP 1 data, complet FROM v_Sedinta_Dosar_Simplu ")
        commText.Append("WHERE id_dosar = " + id_dosar.ToString + " ")
        commText.Append("AND data < CONVERT(smalldatetime,'" + current_date.ToString + "',103)  ")
        commText.Append("ORDER BY data DESC ")

        Dim my_dset As New DataSet("ds")
        Microsoft.ApplicationBlocks.Data.SqlHelper.FillDataset(ConnectionString, CommandType.Text, commText.ToString, my_dset, New String() {"dt"})

        Return my_dset

    End Function

    ''' <summary>
    ''' Returns the name of the case's party with the lowest id_parte, or no rows if the case has no
    ''' parties.
    ''' </summary>
    Private Function GetParteInDosar(ByVal id_dosar As Long) As DataSet

        Dim commText As New StringBuilder

        commText.Append("SELECT TOP 1 nume FROM v_Parte ")
        commText.Append("WHERE id_dosar = " + id_dosar.ToString + " ")
        commText.Append("ORDER BY id_parte ASC ")

        Dim my_dset As New DataSet("dt")
        Microsoft.ApplicationBlocks.Data.SqlHelper.FillDataset(ConnectionString, CommandType.Text, commText.ToString, my_dset, New String() {"dt"})

        Return my_dset

    End Function

    ''' <summary>
    ''' Returns the case's own date row from v_dosar; the caller reads only the first row.
    ''' </summary>
    Private Function GetDataInregistrarii(ByVal id_dosar As Long) As DataSet

        Dim commText As New StringBuilder

        commText.Append("SELECT data FROM v_dosar ")
        commText.Append("WHERE id_dosar = " + id_dosar.ToString + " ")

        Dim my_dset As New DataSet("dt")
        Microsoft.ApplicationBlocks.Data.SqlHelper.FillDataset(ConnectionString, CommandType.Text, commText.ToString, my_dset, New String() {"dt"})

        Return my_dset

    End Function
#End Region

    ''' <summary>
    ''' Formats the previous hearing as "date - session", or " - " when the case had no earlier
    ''' hearing. Each call runs one query.
    ''' </summary>
    Protected Function TermenAnterior(ByVal id_dosar As Long, ByVal current_date As DateTime) As String

        Dim ds_termen As DataSet
        ds_termen = GetTermenAnterior(id_dosar, current_date)

        If ds_termen.Tables(0).Rows.Count > 0 Then
            Return ds_termen.Tables(0).Rows(0).Item("data") & " - " & ds_termen.Tables(0).Rows(0).Item("complet")
        Else
            Return " - "
        End If

    End Function

    ''' <summary>
    ''' Returns the first party's name, or " - " when there is none. Each call runs one query.
    ''' </summary>
    Protected Function ParteInDosar(ByVal id_dosar As Long) As String

        Dim ds_parte As DataSet
        ds_parte = GetParteInDosar(id_dosar)

        If ds_parte.Tables(0).Rows.Count > 0 Then
            Return ds_parte.Tables(0).Rows(0).Item("nume")
        Else
            Return " - "
        End If

    End Function

    ''' <summary>
    ''' Returns the registration date through FormatHelper with an empty null text, or " - " when
    ''' the case row is not found.
    ''' </summary>
    Protected Function DataInregistrarii(ByVal id_dosar As Long) As String

        Dim ds_data_inrg As DataSet
        ds_data_inrg = GetDataInregistrarii(id_dosar)

        If ds_data_inrg.Tables(0).Rows.Count > 0 Then
            Return FormatHelper(ds_data_inrg.Tables(0).Rows(0).Item("data"), "")
        Else
            Return " - "
        End If

    End Function
End Class
