Imports System.Web.HttpServerUtility

Public Class FileUploader
    ''' <summary>
    ''' Holds one UploadedFile for each file part of the last upload, keyed by its lowercased form
    ''' field name.
    ''' </summary>
    Public Files As Scripting.Dictionary = New Scripting.Dictionary
    ''' <summary>
    ''' Holds the data of the last uploaded part whose file name contains .txt or .htm.
    ''' </summary>
    Public Text

    ''' <summary>
    ''' Holds the values of plain form fields, keyed by lowercased name; for a repeated name, only
    ''' the first value is kept.
    ''' </summary>
    Private mcolFormElem As Scripting.Dictionary = New Scripting.Dictionary


    Public Sub New(ByRef Server As System.Web.HttpServerUtility)
    End Sub


    Public Sub Upload(ByRef Request As System.Web.HttpRequest)

        Dim FormData As String
        Dim RequestBin, DocID As Object
        DocID = Nothing
        Dim BoundPos, PosFile, PosBegin, PosBound, PosEnd, FilePos, ElemBegin, ElemEnd As Integer
        Dim Name, FileNm, DocTitle As Object
        Dim sTest As String
        DocTitle = Nothing
        RequestBin = Request.BinaryRead(Request.TotalBytes)
        ' Latin-1 gives one character per byte, so string positions match byte offsets in the
        ' body.
        FormData = CWideString(RequestBin)
        PosBegin = 1

        PosEnd = InStr(PosBegin, FormData, vbCr)

        ' The first line of the body is the boundary; an empty first line or a body with no CR
        ' stops parsing.
        If PosEnd - PosBegin <= 0 Then Exit Sub
        sTest = Mid(FormData, PosBegin, PosEnd - PosBegin)
        BoundPos = InStr(1, FormData, sTest)
        ' Walks each boundary in turn and stops at the closing one, which is followed by "--".
        Do Until BoundPos = InStr(FormData, sTest & "--")


            PosFile = InStr(BoundPos, FormData, "Content-Disposition")
            PosFile = InStr(PosFile, FormData, "name=")
            ElemBegin = PosFile + 6
            ElemEnd = InStr(ElemBegin, FormData, Chr(34))
            Name = Mid(FormData, ElemBegin, ElemEnd - ElemBegin)
            If Name = "id" Then
                ElemBegin = ElemEnd + 4
                ' The value runs from after the CRLFCRLF to just before the CRLF and next
                ' boundary, e.g. ElemBegin 100 and boundary at 110 give Mid(…, 101, 7).
                ElemEnd = InStr(ElemBegin, FormData, sTest)
                DocID = Mid(FormData, ElemBegin + 1, ElemEnd - ElemBegin - 3)
            End If
            If Name = "titlu" Then
                ElemBegin = ElemEnd + 4
                ElemEnd = InStr(ElemBegin, FormData, sTest)
                DocTitle = Mid(FormData, ElemBegin + 1, ElemEnd - ElemBegin - 3)
            End If

            PosFile = InStr(BoundPos, FormData, "Content-Disposition")
            PosFile = InStr(PosFile, FormData, "name=")
            PosBegin = PosFile + 6
            PosEnd = InStr(PosBegin, FormData, Chr(34))
            FileNm = Mid(FormData, PosBegin, PosEnd - PosBegin)

            FilePos = InStr(BoundPos, FormData, "filename=")
            PosBound = InStr(PosEnd, FormData, sTest)

            ' A filename= found after the next boundary belongs to a later part, so the part is
            ' treated as a plain field.
            If (Not FilePos = 0) And (FilePos < PosBound) Then

                Dim objFile As Object = New UploadedFile
                ' The id and titlu fields must come before a file part in the form for their
                ' values to be attached to it.
                objFile.DocID = DocID
                objFile.DocTitlu = DocTitle
                PosBegin = FilePos + 10
                PosEnd = InStr(PosBegin, FormData, Chr(34))
                Dim FileName As Object
                FileName = Mid(FormData, PosBegin, PosEnd - PosBegin)
                objFile.FilePath = FileName
                ' The name is taken after the last backslash, e.g. C:\docs\A.PDF gives A.PDF and
                ' type pdf; with no backslash or dot, the whole path is used.
                objFile.FileName = Right(FileName, Len(FileName) - InStrRev(FileName, "\"))
                objFile.FileType = LCase(Microsoft.VisualBasic.Right(FileName, Len(FileName) - InStrRev(FileName, ".")))

                PosFile = InStr(PosEnd, FormData, "Content-Type:")
                PosBegin = PosFile + 14
                PosEnd = InStr(PosBegin, FormData, vbCr)
                objFile.ContentType = Mid(FormData, PosBegin, PosEnd - PosBegin)

                ' Skips the CRLFCRLF after the Content-Type line, and the -2 below drops the CRLF
                ' before the boundary.
                PosBegin = PosEnd + 4
                PosEnd = InStr(PosBegin, FormData, sTest) - 2
                objFile.FileData = Mid(FormData, PosBegin, PosEnd - PosBegin)

                If InStr(LCase(objFile.FileName), ".txt") Or _
                    InStr(LCase(objFile.FileName), ".htm") Or _
                    InStr(LCase(objFile.FileName), ".html") Then

                    Text = objFile.FileData
                End If
                If objFile.FileSize > 0 Then Files.Add(LCase(FileNm), objFile)

            Else

                ' PosFile is still at name= here, so this finds the end of the header line.
                PosFile = InStr(PosFile, FormData, vbCr)
                PosBegin = PosFile + 4
                PosEnd = InStr(PosBegin, FormData, sTest) - 2
                If Not mcolFormElem.Exists(LCase(FileNm)) Then _
                  mcolFormElem.Add(LCase(FileNm), Mid(FormData, PosBegin, PosEnd - PosBegin))

            End If

            BoundPos = InStr(BoundPos + Len(sTest), FormData, sTest)
        Loop
    End Sub


    Private Function CByteString(ByVal sString As String)
        Dim i As Object
        Dim ascii As New System.Text.ASCIIEncoding
        i = ascii.GetBytes(sString)
        CByteString = i
    End Function

    ' Latin-1 maps each byte to the character of the same code, so a file's bytes above 127 come through.
    Private Function CWideString(ByVal bsString As Byte()) As Object
        Dim s As Object
        Dim latin1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)
        s = latin1.GetString(bsString)
        CWideString = s
    End Function

End Class
