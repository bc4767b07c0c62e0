Imports System.Data.SqlClient

''' <summary>
''' The page Word's document editor posts an edited document to (a multipart form: "id", the
''' document's id, "titlu" and the file), read by FileUploader: each file is stored as its
''' document's content and extension, which the editor (063), the mail (082) and the other pages read.
''' </summary>
Public Class DocumentUpload
    Inherits PageBase

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim uploader As New FileUploader(Server)
        uploader.Upload(Request)
        For Each fisier As UploadedFile In uploader.Files.Items()
            SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.Text, "UPDATE Document SET DocumentContent = @continut, Extension = @extensie WHERE id_document = @id_document",
                New SqlParameter("@continut", System.Text.Encoding.GetEncoding(28591).GetBytes(fisier.FileData)), New SqlParameter("@extensie", "." & fisier.FileType),
                New SqlParameter("@id_document", CLng(fisier.DocID)))
        Next
    End Sub

End Class
