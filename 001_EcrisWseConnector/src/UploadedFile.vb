''' <summary>
''' One file of a multipart form read by FileUploader.Upload.
''' </summary>
Public Class UploadedFile
    Public DocID, DocTitlu As Object
    Public FilePath, FileName, FileType, ContentType, FileData As Object

    Public ReadOnly Property FileSize() As Integer
        Get
            Return Len(FileData)
        End Get
    End Property
End Class
