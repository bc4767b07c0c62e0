Imports System.Collections.Specialized
Imports System.Configuration
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities

Partial Public Class Attachments
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Properties"
    ''' <summary>
    ''' Lists, uploads, downloads and deletes the attachments of one document, identified by the
    ''' "did" query value. Page_Load checks that id and redirects to the URL saved in session when
    ''' it is zero or the connector's CheckDocument returns False. When "aid" is present it streams
    ''' that file and ends the response. Otherwise it builds the entity, controller and file-type
    ''' settings, then rebinds the grid on every request. The upload and delete handlers then work
    ''' on the shared _attachment field and rebind the grid afterwards.
    ''' </summary>
    Private _attachmentController As AttachmentController
    Public _attachment As Attachment
    Private _documentId As Long
    Private _allowFileType As NameValueCollection

    ''' <summary>
    ''' 4 * 1024 * 1024 = 4,194,304 bytes. Uploads larger than this, or of zero length, are
    ''' rejected.
    ''' </summary>
    Private Const MaxAttachmentSize As Long = 4 * 1024 * 1024
#End Region

    Protected Sub Page_Load(ByVal sender As Object, _
                            ByVal e As System.EventArgs) Handles Me.Load

        ' TryParse leaves _documentId at 0 when "did" is missing or not numeric, so the check
        ' below redirects.
        Long.TryParse(Request("did"), _documentId)

        'Put user code to initialize the page here
        ' nếu không tồn tại url truy xuất đến trang thì tạo 
        If Session("url") Is Nothing AndAlso Request.UrlReferrer IsNot Nothing Then
            ' This is saved only once per session, so later visits keep the first referrer as the
            ' redirect target.
            Session("url") = Request.UrlReferrer.OriginalString
        End If

        If Me.Page.IsPostBack = False AndAlso Request.UrlReferrer IsNot Nothing Then
            ' It is set only on the first load, because on postbacks the referrer is this page
            ' itself.
            hlReturnToDocument.NavigateUrl = Request.UrlReferrer.OriginalString
        End If

        If _documentId = 0 Then
            Response.Redirect(Session("url"))
        End If

        If EcrisWseConnector.Attachment.CheckDocument(_documentId) = False Then
            Response.Redirect(Session("url"))
        End If

        ' The grid's file links (aid) download the attachment.
        If Request("aid") IsNot Nothing Then
            ' Uses the first row of the first table returned for the attachment id. Response.End
            ' stops the request before Initialize and Binding run.
            Dim r As DataRow = New EcrisWseConnector.Attachment().GetAttachFile(CLng(Request("aid"))).Tables(0).Rows(0)
            Response.ContentType = r("MimeType").ToString()
            Response.AddHeader("Content-Disposition", "attachment; filename=" & r("AttachmentName").ToString())
            Response.BinaryWrite(CType(r("AttachmentContent"), Byte()))
            Response.End()
        End If

        ' This runs on postbacks too, because the fields are not kept between requests and the
        ' click handlers, which fire after Load, depend on them.
        Initialize()

        Binding()

        Me.divError.Visible = False
        Me.divError.InnerHtml = ""
    End Sub

    Private Sub Initialize()
        _attachment = New Attachment()
        _attachmentController = New AttachmentController()
        _allowFileType = ConfigurationManager.GetSection("AllowFileType")
    End Sub

    Private Sub Binding()
        Dim selectComand As New StringBuilder()
        selectComand.Append("SELECT AttachmentId, ")
        selectComand.Append("DocumentId, ")
        selectComand.Append("AttachmentName, ")
        selectComand.Append("MimeType, ")
        selectComand.Append("AttachmentSize, ")
        selectComand.Append("AttachmentContent, ")
        selectComand.Append("Description, ")
        selectComand.Append("DateCreated, ")
        selectComand.Append("Extension ")
        selectComand.Append("FROM v_Attachment ")
        selectComand.Append("WHERE ")

        If Not String.IsNullOrEmpty(_documentId) Then
            ' For example, did=42 produces "... WHERE DocumentId =42".
            selectComand.Append("DocumentId =" & _documentId.ToString() & "")
        End If

        Me.SqlDataSource1.ConnectionString = ConnectionString
        Me.SqlDataSource1.SelectCommand = selectComand.ToString()
        Me.SqlDataSource1.DataBind()

        ' The grid is rebound after the select command is replaced, so it shows any insert or
        ' delete done earlier in the same request.
        Me.CourtsGridView1.DataBind()
    End Sub

    ''' <summary>
    ''' Copies the posted file's metadata and content into _attachment. An empty file makes ReDim
    ''' create a zero-length array, which the size check in btnUpload_Click then rejects.
    ''' </summary>
    Private Sub GetPostedFile(ByVal file As FileUpload)
        Dim file1 As HttpPostedFile = file.PostedFile

        _attachment.DocumentId = _documentId
        _attachment.Description = txtDescription.Text
        _attachment.AttachmentSize = file1.ContentLength
        _attachment.MimeType = file1.ContentType
        _attachment.AttachmentName = Path.GetFileName(file1.FileName)
        _attachment.Extension = Path.GetExtension(file1.FileName)

        If (file1.InputStream.CanRead) Then
            ReDim _attachment.AttachmentContent(_attachment.AttachmentSize - 1)
            file1.InputStream.Read(_attachment.AttachmentContent, 0, _attachment.AttachmentSize)
        End If
    End Sub

    Protected Sub btnUpload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpload.Click
        Dim found As Boolean = False

        GetPostedFile(uxFileUpload)
        ' When the AllowFileType section is absent, every extension is accepted. The Extension
        ' value keeps its leading dot, as in ".pdf", and is compared with each configured value,
        ' not with the keys.
        If _allowFileType IsNot Nothing Then
            Dim arrFileType As Collections.Specialized.NameObjectCollectionBase.KeysCollection = _allowFileType.Keys()
            found = False
            For count = 0 To _allowFileType.Count - 1
                If _attachment.Extension = _allowFileType(count) Then
                    found = True
                    Exit For
                End If
            Next
        Else
            found = True
        End If

        If found = False Then
            ' Joins the keys with ", " and adds no trailing separator, so keys a, b and c produce
            ' "a, b, c".
            Dim fileType As New System.Text.StringBuilder

            For count = 0 To _allowFileType.Count - 1
                If count <> _allowFileType.Count - 1 Then
                    fileType.AppendFormat("{0}, ", _allowFileType.Keys(count))
                Else
                    fileType.AppendFormat("{0}", _allowFileType.Keys(count))
                End If
            Next
            Me.divError.Visible = True
            Me.divError.InnerHtml = (String.Format("{0} {1}", Me.GetLocalResourceObject("AllowedFileType").ToString, fileType.ToString))

            Return
        End If

        ' The checks run in order: type, then size, then description length. Each failure shows a
        ' localized message and returns before Insert is called. Only the size failure also clears
        ' the description.
        If _attachment.AttachmentSize = 0 OrElse _attachment.AttachmentSize > MaxAttachmentSize Then
            Me.divError.Visible = True
            Me.divError.InnerHtml = Me.GetLocalResourceObject("MessageFileSize").ToString
            Me.txtDescription.Text = ""
            Return
        End If

        ' Descriptions are limited to 255 characters.
        If Me.txtDescription.Text.Length > 255 Then
            Me.divError.Visible = True
            Me.divError.InnerHtml = Me.GetLocalResourceObject("MessageTextLength").ToString
            Return
        End If

        Try
            _attachmentController.Insert(_attachment)
            ' Rebinds after the insert so the new row appears in this response.
            Binding()
            Me.txtDescription.Text = ""
        Catch ex As Exception
            ' A failed insert writes the exception message into the response, and the grid is not
            ' rebound.
            Response.Write(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Not wired in markup. RowCreated attaches this handler to each row's delete button. It acts
    ''' only when CommandName is "Delete", and takes the id from CommandArgument.
    ''' </summary>
    Protected Sub btnDeleteFile(ByVal sender As Object, ByVal e As EventArgs)
        Dim button As ECRIS.Court.Controls.CourtButton = CType(sender, ECRIS.Court.Controls.CourtButton)

        If button.CommandName = "Delete" Then
            _attachment.AttachmentId = button.CommandArgument.ToString()

            _attachmentController.Delete(_attachment)
            Binding()
            Me.txtDescription.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' RowCreated also runs when rows are recreated on postback, so the Click handler is attached
    ''' before the event is raised. Header and footer rows are skipped. When the user declines the
    ''' confirm dialog, the handler returns false and no postback is sent.
    ''' </summary>
    Protected Sub CourtsGridView1_RowCreated(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles CourtsGridView1.RowCreated
        If e.Row.RowType <> DataControlRowType.DataRow Then
            Return
        End If
        Dim button As ECRIS.Court.Controls.CourtButton = CType(e.Row.FindControl("btnDelete"), ECRIS.Court.Controls.CourtButton)
        If button Is Nothing Then
            Return
        End If
        Dim msgDelete As String = Me.GetLocalResourceObject("DeleteConfirmationText")
        button.Attributes.Add("onclick", String.Format("javascript:return confirm('{0}');", msgDelete))
        AddHandler button.Click, AddressOf btnDeleteFile

    End Sub

End Class
