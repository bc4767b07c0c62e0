Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports Microsoft.ApplicationBlocks.Data

Imports System.Configuration
Imports System.Text

''' <summary>
''' Each member opens its own connection through SqlHelper, so none of these calls joins a caller's
''' transaction.
''' </summary>
Public Class Attachment

#Region "Proprietati"

    ''' <summary>
    ''' ConnectionString spre serverul bazei de date
    ''' </summary>
    Private Shared _connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString

#End Region

#Region "Metode"

    ''' <summary>
    ''' Insereaza ataerea
    ''' </summary>
    ''' <param name="documentId">Id-ul documentului</param>
    ''' <param name="attachmentName">Numele fisierului</param>
    ''' <param name="extension">Extensia</param>
    ''' <param name="mimeType">Tipul</param>
    ''' <param name="attachmentSize">Marimea</param>
    ''' <param name="attachmentContent">Continutul in format binar</param>
    ''' <param name="description">Descriere</param>
    Public Sub AttachFile(ByVal documentId As Long, ByVal attachmentName As String, ByVal extension As String, ByVal mimeType As String, ByVal attachmentSize As Long, ByVal attachmentContent As Byte(), ByVal description As String)
        ' Upper bound 6 gives seven slots, one for each parameter below. The names must match the
        ' parameters of InsertAttachment.
        Dim _paramName(6) As SqlParameter

        _paramName(0) = New SqlParameter("@AttachmentName", attachmentName)
        _paramName(1) = New SqlParameter("@Extension", extension)
        _paramName(2) = New SqlParameter("@MimeType", mimeType)
        _paramName(3) = New SqlParameter("@AttachmentSize", attachmentSize)
        ' The whole file content travels in this one parameter, so memory use grows with the file
        ' size.
        _paramName(4) = New SqlParameter("@AttachmentContent", attachmentContent)
        _paramName(5) = New SqlParameter("@Description", description)
        _paramName(6) = New SqlParameter("@DocumentId", documentId)

        Dim result As Integer
        result = SqlHelper.ExecuteNonQuery(_connectionString, CommandType.StoredProcedure, "InsertAttachment", _paramName)

    End Sub

    ''' <summary>
    ''' Sterge o atasarea pe baza attachmentid
    ''' </summary>
    ''' <param name="attachmentId">attachmentid al atasarii de sters</param>
    Public Sub DeleteFile(ByVal attachmentId As Long)
        Dim _paramName(0) As SqlParameter

        _paramName(0) = New SqlParameter("@AttachmentId", attachmentId)

        SqlHelper.ExecuteNonQuery(_connectionString, CommandType.StoredProcedure, "DeleteAttachment", _paramName)
    End Sub

    ''' <summary>
    ''' Returneaza atasarile asociate unui document
    ''' </summary>
    ''' <param name="documentId">Id-ul documentului</param>
    ''' <returns>Atasariile documentului in format DataSet</returns>
    Public Function GetAttachments(ByVal documentId As Long) As DataSet

        Dim _SQL As New StringBuilder

        ' The result holds one table. A document without attachments gives an empty table, not
        ' Nothing.
        _SQL.Append("SELECT * FROM v_Attachment ")
        _SQL.Append("WHERE documentId = @DocumentId ")

        Dim _paramName(0) As SqlParameter
        _paramName(0) = New SqlParameter("@DocumentId", documentId)

        Dim _dataSet As DataSet = SqlHelper.ExecuteDataset(_connectionString, CommandType.Text, _SQL.ToString, _paramName)

        Return _dataSet

    End Function

    ''' <summary>
    ''' Returneaza o atasare dupa id-ul acesteia
    ''' </summary>
    ''' <param name="attachmentId">Id-ul atasarii in cauza</param>
    ''' <returns>O atasare in format DataSet</returns>
    Public Function GetAttachFile(ByVal attachmentId As Long) As DataSet

        Dim _SQL As New StringBuilder

        ' Returns a whole DataSet even for a single row. An unknown id gives an empty table.
        _SQL.Append("SELECT * FROM v_Attachment ")
        _SQL.Append("WHERE AttachmentId = @attachmentId ")

        Dim _paramName(0) As SqlParameter
        _paramName(0) = New SqlParameter("@attachmentId", attachmentId)

        Dim _dataSet As DataSet = SqlHelper.ExecuteDataset(_connectionString, CommandType.Text, _SQL.ToString, _paramName)

        Return _dataSet

    End Function

    ''' <summary>
    ''' numara atasarile unui document
    ''' </summary>
    ''' <param name="documentId">id-ul documentului</param>
    ''' <returns>numarul de atasari ale documentului</returns>
    Public Shared Function GetAttachmentCount(ByVal documentId As Long) As Integer

        Dim _SQL As New StringBuilder

        ' COUNT always returns one row, with 0 when nothing matches, so CInt never receives a
        ' null.
        _SQL.Append("SELECT COUNT(AttachmentId) FROM v_Attachment ")
        _SQL.Append("WHERE documentId = @DocumentId ")

        Dim _paramName(0) As SqlParameter
        _paramName(0) = New SqlParameter("@DocumentId", documentId)

        Dim rowCount As Integer = CInt(SqlHelper.ExecuteScalar(_connectionString, CommandType.Text, _SQL.ToString, _paramName))

        Return rowCount

    End Function

    ''' <summary>
    ''' Verifica daca documentul cu id-ul transmis exista in baza de date
    ''' </summary>
    ''' <param name="documentId">Id-ul documentului in cauza</param>
    ''' <returns>True - documentul exista, False - documentul nu exista.</returns>
    Public Shared Function CheckDocument(ByVal documentId As Long) As Boolean

        Dim _SQL As New StringBuilder

        ' Returns the string '1' or '0', which CBool turns into True or False. The check runs
        ' against v_Document, so a document with no attachments still counts as existing.
        _SQL.Append("IF( EXISTS(SELECT id_document FROM v_Document WHERE id_document = @DocumentId))" & _
                    "SELECT '1'" & _
                    "ELSE " & _
                    "SELECT '0'")

        Dim _paramName(0) As SqlParameter
        _paramName(0) = New SqlParameter("@DocumentId", documentId)

        Dim _result As Boolean = CBool(SqlHelper.ExecuteScalar(_connectionString, CommandType.Text, _SQL.ToString, _paramName))

        Return _result

    End Function

#End Region

End Class
