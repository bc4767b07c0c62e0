' Turns report content into an export for the user. A page either passes ready-made content or has
' a GridView rendered to HTML. GenerateReport then writes Word, Excel or HTML output through a
' shared helper. Any other output type is stored in session, and a separate generator page is
' opened in a new window. OutputType is read only on postback, so exports depend on that postback
' load having run first.
Imports System.IO
Imports System.EventArgs
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI

Partial Public Class _controls_wcRaportExport
    Inherits System.Web.UI.UserControl

    Protected WithEvents btnSubmit As Button
    Protected WithEvents txtTopLimit As TextBox

    Protected OutputType

    ''' <summary>
    ''' The xlsText class uses the Office text number format, so spreadsheet programs keep the
    ''' values of cells carrying that class as typed text rather than converting them to numbers.
    ''' </summary>
    Private Shared _msoCSSStyle As String = "<style type=""text/css"">" & _
                                               " .xlsText { " & _
                                                        "mso-number-format: ""\@""; " & _
                                                        "} " & _
                                           "</style>"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            ' On first load the setter copies the default limit of 3000 into the text box.
            maxRecordNumber = _maxRecordNumber
        Else
            Dim _Page As PageBase = Page
            OutputType = _Page.GetParamValue("OutputType")
        End If
    End Sub

    Protected _reportFilename As String
    Property reportFilename() As String
        Get
            Return _reportFilename
        End Get
        Set(ByVal value As String)
            _reportFilename = value
        End Set
    End Property

    Protected _usernameKey As String = "nume_user"

    Protected _destinationURL As String = "export.aspx"
    Property reportGenerator() As String
        Get
            Return _destinationURL
        End Get
        Set(ByVal value As String)
            _destinationURL = value
        End Set
    End Property

    Protected _maxRecordNumber As Integer = 3000
    Property maxRecordNumber() As Integer
        Get
            ' Empty, non-numeric or too large text in the box falls back to the stored value.
            Try
                Return CInt(txtTopLimit.Text)
            Catch ex As InvalidCastException
                Return _maxRecordNumber
            Catch ex As OverflowException
                Return _maxRecordNumber
            End Try
        End Get
        Set(ByVal value As Integer)
            _maxRecordNumber = value
            txtTopLimit.Text = _maxRecordNumber
        End Set
    End Property

    Public Sub GenerateReportContentFromGridView(gridView As GridView)
        Dim reportContentSb As New System.Text.StringBuilder
        Dim stringWriter As New System.IO.StringWriter(reportContentSb)
        Dim htmlWriter As New HtmlTextWriter(stringWriter)

        gridView.RenderControl(htmlWriter)
        ' The style block goes in front of the rendered table so it appears before the markup it
        ' applies to.
        reportContentSb.Insert(0, _msoCSSStyle)
        Dim reportContent As String = reportContentSb.ToString()

        GenerateReport(reportContent)
    End Sub

    Public Sub GenerateReport(reportContent As String)
        ' These three values are exported in this response. Any other value, including one the
        ' export page must handle, goes through session and a new window.
        If OutputType.Equals("radioDOC") OrElse OutputType.Equals("radioXLS") OrElse OutputType.Equals("radioHTM") Then
            Utilities.exportReport(Page, OutputType, reportFilename, reportContent, Session("nume_user"), Nothing)
        Else
            ' The session key is fixed, so a later export in the same session overwrites this
            ' content. The generator page receives only the key name.
            Session.Add("exportKey", reportContent)
            Dim destinationURLwIsParameters As String = _destinationURL & "?OutputType=" & OutputType & "&EXPORT_DATA_KEY=" & "exportKey" & "&Filename=" & _reportFilename

            ' Keying the script on the control ID registers at most one window-open script per
            ' control per response.
            If Not (Page.ClientScript.IsStartupScriptRegistered(ID)) Then
                Dim scriptSB As New System.Text.StringBuilder
                scriptSB.Append("<script type=""text/javascript"">").Append("window.open(""" & System.Web.HttpUtility.JavaScriptStringEncode(destinationURLwIsParameters) & """)").Append("</script>")
                Page.ClientScript.RegisterStartupScript(Me.GetType, ID, scriptSB.ToString)
            End If
        End If
    End Sub

    Protected Sub btnSubmit_Click(sender As Object, e As EventArgs)
        ' Handlers receive the limit currently in the text box, or the stored default if that text
        ' does not convert.
        RaiseEvent ReportGenerationRequested(maxRecordNumber)
    End Sub

    Public Event ReportGenerationRequested(ByRef maxRows As Integer)
End Class
