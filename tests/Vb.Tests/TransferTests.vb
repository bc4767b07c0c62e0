Imports System.Data
Imports System.IO
Imports DataTransferUtilities
Imports Xunit

' Packing and unpacking of transfer packages (016): XML, GZip and DES with the package metadata.
Public Class TransferTests
    Private Const Key As String = "k3y!8chr"

    Private Shared Function Body() As DataSet
        Dim ds As New DataSet("dsBody")
        Dim t As DataTable = ds.Tables.Add("Dosar")
        t.Columns.Add("id", GetType(Long))
        t.Columns.Add("nume", GetType(String))
        t.Rows.Add(42L, "Popescu Ştefan 'a''b'")
        Return ds
    End Function

    <Fact>
    Public Sub PackageTravelsPackedAndOpensWithTheSameKey()
        Dim stamp As New DateTime(2024, 3, 5, 10, 20, 30)
        Dim id As Guid = Guid.NewGuid()
        Dim sent As New clPackageSet(New clBodyData(Body(), Nothing), New clMetaData("Court->Court:Test:", "127.0.0.2", "127.0.0.1", stamp, id, Nothing))
        Assert.True(sent.IsLocked)
        sent.AssignEncryptionKey(Key)
        Assert.True(DataEncryptionUtilities.IsImage(sent.BodyData.PackedDataSet))

        Dim received As New clPackageSet(New clBodyData(sent.BodyData.PackedDataSet, Nothing), New clMetaData(sent.MetaData.PackedMetaData, Nothing))
        Dim ex = Assert.Throws(Of Exception)(Function() received.MetaData)
        Assert.Contains("locked", ex.Message)
        received.AssignEncryptionKey(Key)

        Assert.Equal("Court->Court:Test:", received.MetaData.DataIdentity)
        Assert.Equal("127.0.0.2", received.MetaData.TargetIP)
        Assert.Equal("127.0.0.1", received.MetaData.SourceIP)
        Assert.Equal(stamp, received.MetaData.LogTimeStamp)
        Assert.Equal(id, received.MetaData.LogUniqueStamp)
        Dim row As DataRow = received.BodyData.UnpackedDataSet.Tables("Dosar").Rows(0)
        Assert.Equal(42L, row("id"))
        Assert.Equal("Popescu Ştefan 'a''b'", row("nume"))
    End Sub

    <Fact>
    Public Sub WrongKeyLeavesThePackageLocked()
        Dim packed As DataSet = DataEncryptionUtilities.PackDataSet(Body(), Key)
        Dim data As New clBodyData(packed, Nothing)
        Dim ex = Assert.Throws(Of Exception)(Sub() data.AssignEncryptionKey("otherkey"))
        Assert.StartsWith("!error!:clBodyData:", ex.Message)
        Assert.True(data.isLocked)
        data.AssignEncryptionKey(Key)
        Assert.Equal(42L, data.UnpackedDataSet.Tables(0).Rows(0)("id"))
    End Sub

    <Fact>
    Public Sub MessageOpensOnlyWhenItHasTheMessageFormat()
        Dim msg As New clPackedMessage(New clPackedMessage(7, "Primit", Key).PackedMessage, Key)
        Assert.Equal(7L, msg.MessageValue)
        Assert.Equal("Primit", msg.MessageText)

        Dim notMessage As DataSet = DataEncryptionUtilities.PackDataSet(Body(), Key)
        Dim ex = Assert.Throws(Of Exception)(Function() New clPackedMessage(notMessage, Key))
        Assert.Contains("not formated", ex.Message)
    End Sub

    <Fact>
    Public Sub BinaryEncryptedDataSetDecrypts()
        Dim image As DataSet = DataEncryptionUtilities.EncryptDataSet(Body(), Key)
        Assert.True(DataEncryptionUtilities.IsImage(image))
        Assert.Equal("Popescu Ştefan 'a''b'", DataEncryptionUtilities.DecryptDataSet(image, Key).Tables("Dosar").Rows(0)("nume"))
        ' The decrypted bytes are the plain ones, no more.
        Dim plain As Byte() = {1, 2, 3, 4, 5, 6, 7, 8, 9}
        Assert.Equal(plain, DataEncryptionUtilities.DecryptByteArray(DataEncryptionUtilities.EncryptByteArray(plain, Key), Key))
    End Sub

    <Fact>
    Public Sub EncryptedFileDecryptsToTheSameText()
        Dim plain As String = Path.GetTempFileName(), secret As String = Path.GetTempFileName(), back As String = Path.GetTempFileName()
        Try
            File.WriteAllText(plain, "citatie 2024" & vbCrLf & "linia a doua")
            DataEncryptionUtilities.EncryptFile(plain, secret, Key)
            Assert.NotEqual(File.ReadAllBytes(plain), File.ReadAllBytes(secret))
            DataEncryptionUtilities.DecryptFile(secret, back, Key)
            Assert.Equal(File.ReadAllText(plain), File.ReadAllText(back))
            ' A binary file comes back byte for byte.
            File.WriteAllBytes(plain, {0, 200, 255, 13, 10, 1})
            DataEncryptionUtilities.EncryptFile(plain, secret, Key)
            DataEncryptionUtilities.DecryptFile(secret, back, Key)
            Assert.Equal(File.ReadAllBytes(plain), File.ReadAllBytes(back))
        Finally
            File.Delete(plain) : File.Delete(secret) : File.Delete(back)
        End Try
    End Sub
End Class
