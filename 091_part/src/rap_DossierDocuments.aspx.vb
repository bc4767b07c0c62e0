' Lets a user choose a dossier by its national number and an optional date range, lists that
' dossier's documents in a repeater, and saves the rendered list as a Word document that can be
' downloaded. The filter click calls GetFilterString, which builds a WHERE condition and fills
' filterParameters. If that step posted no error message, the click queries the documents view and
' switches from the filter panel to the preview panel. Later in the same request,
' Page_PreRenderComplete sees the visible preview, renders the repeater to HTML, adds a header,
' writes the file under a name built from the report stamp, and links to it. The back button
' restores the filter panel and empties the repeater.
Imports System.Collections.Generic
Imports System.Text
Imports Microsoft.ApplicationBlocks.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Web
Imports System.Data.SqlClient
Imports EcrisWseConnector.ReportsUtilities
Imports ECRIS.Court.Controls
Imports ECRIS.Court.Entities

Public Class rap_DossierDocuments
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Page controls"

    Protected WithEvents divTitle As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents WcMessagePlaceholder1 As _controls_wcMessagePlaceholder
    Protected WithEvents lblNumarNational As System.Web.UI.WebControls.Label
    Protected WithEvents txtNumarNational As System.Web.UI.WebControls.TextBox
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
    Protected WithEvents hypDownloadDocument As System.Web.UI.WebControls.HyperLink
    Protected WithEvents hiddenReportStamp As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Repeater1 As System.Web.UI.WebControls.Repeater
    Protected WithEvents divPreview As System.Web.UI.HtmlControls.HtmlGenericControl

#End Region

#Region "Constants"

    Private Const Rap_NAME As String = "DosarDocuments"
    Protected Const sNULLs As String = "<NULL>"

#End Region

#Region " Page members"

    ''' <summary>
    ''' Running row number for the report, starting at zero on each request because every request
    ''' gets a new page instance; ItemDataBound adds one per data row.
    ''' </summary>
    Private LIST_COUNTER As Integer = 0

    Private ReportsFolder As String = String.Empty 'folder where generated reports are 'stocked' on disk
    Private ReportsURL As String = String.Empty 'folder path where generated reports may be accessed through URL

    Private total_count As Integer = 0
    Private current_page As Integer = 0
    Private PAGE_SIZE = 1000

    Private filterParameters As New List(Of SqlParameter)

#End Region

#Region " Page properties"

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(HttpContext.Current.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(HttpContext.Current.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

#End Region

#Region " Page subs & functions"

    ''' <summary>
    ''' Runs on every request, postbacks included, so the title and report paths are set before any
    ''' click handler or PreRenderComplete uses them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Utilities.ResetLabels(Me)
        Me.divTitle.InnerText = Resources.GlobalResources.Report_on_dossier_documents
        Me.divTitle2.InnerText = divTitle.InnerText

        Me.WcMessagePlaceholder1.ClearMessage()

        ReportsFolder = Me.ApplicationPhysicalPath & "\Templates\Reports"
        ReportsURL = Me.ApplicationVirtualFolder & "/Templates/Reports"

        ' The client script disables the button against a second submit and clears old messages,
        ' then posts back explicitly, because a disabled button is not itself submitted and the
        ' server click would never fire.
        Me.btnFiltreaza.Attributes.Add("OnClick", "javascript:" & btnFiltreaza.ClientID & ".disabled=true; " & WcMessagePlaceholder1.ClientID & "_divSystemMessages.innerText = ''; " & Me.Page.ClientScript.GetPostBackEventReference(btnFiltreaza, "") & ";")
    End Sub

    Protected Sub btnFiltreaza_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFiltreaza.Click
        Dim filterString As String
        Dim ds As DataSet

        filterString = GetFilterString()
        ' GetFilterString returns an empty string whenever it sets an error, and an empty filter
        ' would leave a bare WHERE in the query, so the query runs only when no message was
        ' posted.
        If Not WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then
            Return
        End If

        ds = GetRegistryDataSet(filterString)

        Me.Repeater1.DataSource = ds
        Me.Repeater1.DataBind()

        ' Showing the preview panel is what makes Page_PreRenderComplete generate the Word file on
        ' this request.
        Me.divBasic.Visible = False
        Me.divPreview.Visible = True

        ' The stamp is a long string of decimal digits from a cryptographic random source.
        Me.hiddenReportStamp.Value = ReportsUtilities.NewReportStamp() 'The random number used to identify the report
    End Sub

    ''' <summary>
    ''' Selects the dossier's documents from the view; IsExecutionDocument is 1 when the same
    ''' id_document also appears in the penal executions view, otherwise 0.
    ''' </summary>
    Private Function GetRegistryDataSet(ByVal FilterString As String) As DataSet
        Dim SQLQuery As New StringBuilder
        Dim ds As DataSet

        SQLQuery.Append("SELECT ")
        SQLQuery.Append(vbTab & "id_document, id_dosar, id_tipdocument, numar, id_departament, ")
        SQLQuery.Append(vbTab & "data, genereaza_dosar, id_parte, inchis, descriere, data_redactare, ")
        SQLQuery.Append(vbTab & "id_personal_redactare, tip, numar_exemplare, IsDocumentTransferred, tipdocument, ")
        SQLQuery.Append(vbTab & "ISNULL(se_editeaza, 0) AS se_editeaza, SedintaID, ")
        SQLQuery.Append(vbTab & "CASE WHEN EXISTS(SELECT v_Document_Executions_Penal.id_document ")
        SQLQuery.Append(vbTab & vbTab & "FROM v_Document_Executions_Penal ")
        SQLQuery.Append(vbTab & vbTab & "WHERE v_Document_Informatii_Complete.id_document = v_Document_Executions_Penal.id_document) ")
        SQLQuery.Append(vbTab & "THEN 1 ")
        SQLQuery.Append(vbTab & "ELSE 0 ")
        SQLQuery.Append(vbTab & "END As IsExecutionDocument ")
        SQLQuery.Append("FROM v_Document_Informatii_Complete WITH (NOLOCK) ")

        ' FilterString is appended as text, so it must be the non-empty result of GetFilterString;
        ' the user's dates reach the server only through filterParameters.
        SQLQuery.Append("WHERE " & FilterString)

        ds = New DataSet()
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, SQLQuery.ToString(), ds, New String() {}, filterParameters.ToArray())
        Return ds
    End Function

    Protected Sub btnInapoi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInapoi.Click
        Me.divBasic.Visible = True
        Me.divPreview.Visible = False

        'clear repeater data 
        Dim ds As New DataSet
        ' A DataSet holding one empty table binds the repeater to zero rows, clearing the previous
        ' list, and the counter reset makes numbering restart at 1 on the next bind.
        ds.Tables.Add(New DataTable)
        Me.Repeater1.DataSource = ds
        LIST_COUNTER = 0
        Me.Repeater1.DataBind()
    End Sub

    ''' <summary>
    ''' Protected wrapper so the page can reach the shared formatter; sNullValue is the text used
    ''' when the value is missing.
    ''' </summary>
    Protected Function FormatHelper(ByVal mydata As Object, ByVal sNullValue As String) As String
        Return ReportsUtilities.FormatHelper(mydata, sNullValue)
    End Function

    Protected Sub Repeater1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles Repeater1.ItemDataBound
        ' Header, footer and separator items are skipped, so only data rows are numbered: three
        ' rows get the labels 1., 2. and 3.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim lblNrCrt As Label
            Dim ID As String

            LIST_COUNTER = LIST_COUNTER + 1
            lblNrCrt = CType(e.Item.FindControl("lblNrCrt"), Label)
            lblNrCrt.Text = CStr(LIST_COUNTER) & "."
            ID = CType(e.Item.FindControl("lblID"), Label).Text.ToString

        End If
    End Sub

    ''' <summary>
    ''' Runs after all control events, so it sees the panel visibility those events set on this
    ''' request; the file is built only while the preview panel is visible.
    ''' </summary>
    Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRenderComplete
        If Me.divPreview.Visible Then

            ' Remove temporary word files generated by other users
            ReportsUtilities.ClearOldTempFiles(ReportsFolder)

            Dim filename As String

            'Create the report #####################################################
            Dim sb As New StringBuilder
            ' Rendering into a StringWriter captures the repeater's HTML as a string instead of
            ' sending it to the response.
            Dim writer As New Web.UI.HtmlTextWriter(New System.IO.StringWriter(sb))
            Me.Repeater1.RenderControl(writer)
            Dim xHtml As String = CType(writer, System.Web.UI.HtmlTextWriter).InnerWriter.ToString

            xHtml = ReportsUtilities.CompressHtmlText(xHtml)

            'Include a header and footer
            Dim Institutie_curenta As String = UCase(Session("nume_institutie"))
            Dim Departament_curent As String = Session("nume_dep")
            Dim Denumire_Raport As String = Me.divTitle2.InnerText

            xHtml = ReportsUtilities.GetHeader(Institutie_curenta, Departament_curent, Denumire_Raport) & "<br />" & vbCrLf & xHtml
            xHtml = ReportsUtilities.FormatHtmlDocument(xHtml, CType(Session("nume_user"), String))

            filename = String.Empty

            ' A missing or malformed stamp in the hidden field is replaced, so the file name is
            ' always built from a valid stamp.
            If Not ReportsUtilities.IsReportStamp(Me.hiddenReportStamp.Value) Then
                Me.hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
            End If

            ' With a stamp of 12345 the file is named r12345DosarDocuments.doc inside
            ' ReportsFolder.
            filename = "r" & Me.hiddenReportStamp.Value & Rap_NAME & ".doc"
            ReportsUtilities.PutStringToFile(xHtml, ReportsFolder & "\" & filename)

            ' The radio choices pick A3 over the default paper size and landscape over portrait,
            ' and are applied to the file already written to disk.
            ReportsUtilities.FormatWordDocument(ReportsFolder & "\" & filename, Me.rbA3.Checked, Me.rbLandscape.Checked, 8, 0.7)
            Me.hypDownloadDocument.NavigateUrl = ReportsURL & "\" & filename
            Me.hypDownloadDocument.Text = filename
        End If
    End Sub

    ''' <summary>
    ''' Returns the SQL condition for the query and fills filterParameters; on any invalid input it
    ''' sets an error message and returns an empty string.
    ''' </summary>
    Private Function GetFilterString() As String
        Dim filters As New clFilterList()

        filters.resetList()
        filterParameters.Clear()

        ' The national number is mandatory; without it, or when no dossier matches it, an error is
        ' shown next to its label.
        If Not txtNumarNational.Text.Trim().Equals(String.Empty) Then
            'Daca s-a completat Numarul unic, atunci se afiseaza doar dosarul cu numar unic respectiv
            If Utilities.GetDossieByNumarNational(txtNumarNational.Text.Trim()) IsNot Nothing Then
                Dim id_dosar As Long = Utilities.GetDossieByNumarNational(txtNumarNational.Text.Trim()).Id_dosar

                ' id_dosar is a Long taken from the lookup and written into the filter text; the
                ' second argument is the description shown in the report title.
                filters.add(" id_dosar = " & id_dosar.ToString(), "Număr unic: " & Me.txtNumarNational.Text.Trim())
            Else
                Me.WcMessagePlaceholder1.ErrorMessage = " '" & Me.txtNumarNational.Text.Trim() & "' " & Resources.GlobalResources.Dosar_does_not_exist
                Me.WcMessagePlaceholder1.ErrorLabel = Me.lblNumarNational
                Return String.Empty
            End If
        Else
            Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Please_specify_dossier_numar_national  'Va rugam sa specificati numarul unic al dosarului!
            Me.WcMessagePlaceholder1.ErrorLabel = Me.lblNumarNational
            Return String.Empty
        End If

        ' Both date inputs must be valid; each may be empty, and the four combinations of empty
        ' and filled choose the condition below.
        If WcDateFrom.isValid() And WcDateTo.isValid Then
            If WcDateFrom.isEmpty() And WcDateTo.isEmpty() Then
                'if no date is selected, show registry data from all available periods
            ElseIf Not WcDateFrom.isEmpty And WcDateTo.isEmpty Then
                filters.add( _
                 " data >= convert(datetime,@dataFrom,103) ", _
                 "în perioada: " & WcDateFrom.sDate & " - ... ")
                filterParameters.Add(New SqlParameter("@dataFrom", WcDateFrom.sDate))
            ElseIf WcDateFrom.isEmpty() And Not WcDateTo.isEmpty Then
                ' Adding 1 to the converted date moves the upper bound to midnight of the
                ' following day, so a To date of day D matches rows timed anywhere within D; style
                ' 103 reads the text as dd/mm/yyyy.
                filters.add( _
                    " data < convert(datetime,@dataTo,103) + 1 ", _
                    "în perioada: ... - " & WcDateTo.sDate & " ")
                filterParameters.Add(New SqlParameter("@dataTo", WcDateTo.sDate))
            ElseIf WcDateFrom.dDate <= WcDateTo.dDate Then
                filters.add( _
                  " data >= convert(datetime,@dataFrom,103) and " & _
                  "data < convert(datetime,@dataTo,103) + 1 ", _
                  "în perioada: " & WcDateFrom.sDate & " - " & WcDateTo.sDate & " ")
                filterParameters.Add(New SqlParameter("@dataFrom", WcDateFrom.sDate))
                filterParameters.Add(New SqlParameter("@dataTo", WcDateTo.sDate))
            Else
                'from_date > to_date
                Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.From_date_must_be_before_To_date
                Return String.Empty
            End If
        Else
            Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Filter_dates_are_not_specified_correctly
            Return String.Empty
        End If

        ' Appends the filter description after the bold title; PreRenderComplete later reads this
        ' text as the report name in the Word header.
        Me.divTitle2.InnerHtml = "<b>" & Me.divTitle2.InnerHtml & "</b>" & filters.ResultText
        ' Requires a clPageSessionParameters object under SessionParameters in the session; the
        ' cast result is used directly to set PRINT.
        CType(Me.Session("SessionParameters"), clPageSessionParameters).PRINT = True
        Return filters.ResultFilter
    End Function

#End Region

End Class
