Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

' A document edited in Word: the editor (063, DocumentEditView.aspx) gives Word the
' document, and Word's editor, the host, sends the edited file back to DocumentUpload.aspx.
Public Module WordEditor
    ' Word's save of a document: a multipart form of its own, the document's id, its title and the
    ' file, on the user's session.
    Public Sub StoreFromWord(ByVal b As Browser, ByVal id_document As Object, ByVal file As Byte())
        b.Html = "<form action=""DocumentUpload.aspx""></form>"
        b.Upload(Nothing, "document", "document.doc", file, "id", CStr(id_document), "titlu", "Document " & CStr(id_document))
    End Sub
End Module

Public Class DocumentUploadTests

    <Fact>
    Public Sub DocumentsEditedInWordAreStoredAsSentAndOpenAgain()
        ' Two outgoing conclusions added at 074, each opened in the editor from its "Editare" button
        ' and saved by Word: a .doc's header and every byte value, stored byte for byte; a post
        ' without a file stores nothing.
        Const P As String = "ctl00$ContentPlaceHolder1$"
        Try
            Dim b As Browser = LogIn("admin")
            Dim d As Long = DosarPartiTests.Inregistreaza(b, "T9 document Word")
            For Each numar As String In {"21", "22"}
                b.Get("dosar_documente.aspx?id_dosar=" & d)
                b.PostBack(P & "rblDocument$1", "", P & "rblDocument", "1")
                b.Post(P & "btnAddDocument", P & "lbTipDocumente", "2", P & "txtNumar", numar)
                Dim doc As String = CStr(Db.Scalar("SELECT id_document FROM Document WHERE id_dosar = " & d & " AND numar = '" & numar & "'"))
                Dim editare As String = WebUtility.HtmlDecode(Regex.Match(b.Get("dosar_documente.aspx?id_dosar=" & d & "&id_document=" & doc), "(DocumentEditView\.aspx\?id_document=" & doc & "&[^""]*?)&#39;").Groups(1).Value)
                Assert.StartsWith("{\rtf1", b.Get(editare))
                StoreFromWord(b, doc, New Byte() {})
                Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Document WHERE DocumentContent IS NOT NULL AND id_document = " & doc)))
                Dim fisier As Byte() = New Byte() {&HD0, &HCF, &H11, &HE0, &HA1, &HB1, &H1A, &HE1}.Concat(Enumerable.Range(0, 256).Select(Function(i) CByte(i))).Concat(Text.Encoding.ASCII.GetBytes(numar)).ToArray()
                StoreFromWord(b, doc, fisier)
                Assert.Equal(fisier, CType(Db.Scalar("SELECT DocumentContent FROM Document WHERE id_document = " & doc), Byte()))
                Assert.Equal(".doc", CStr(Db.Scalar("SELECT Extension FROM Document WHERE id_document = " & doc)))
                b.Get(editare)
                Assert.Equal(fisier, b.Bytes)
            Next
        Finally
            DosarTests.Sterge()
        End Try
    End Sub
End Class
