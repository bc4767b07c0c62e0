Imports System.IO
Imports System.IO.Compression
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices.Marshal

''' <summary>
''' Data encryption routines in .Net with DataSets
''' </summary>
''' <remarks>
''' This module contains a set of functions and subroutines
''' that allow us to easily perform Encryption/Decryption 
''' on Binary and Text files and strings.  The String functions
''' allow us to read and write Text files in both Unicode and
''' Ansi formats.  Text files can therefore be encrypted and
''' decrypted without losing any of the formatting.
''' </remarks>
Public Class DataEncryptionUtilities

    Public Shared Function PackDataSet(ByVal ds As DataSet, ByVal sKey As String) As DataSet
        Dim str As String = SerializeDatasetToString(ds)                'Convert DataSet To String
        Dim ZippedByteArray() As Byte = ZipByteArray(StringToByteArray(str)) 'Convert String to Byte Array
        Dim EncryptedByteArray() As Byte = EncryptByteArray(ZippedByteArray, sKey)
        Return CreateImage(EncryptedByteArray)                          'Create Image DataSet
    End Function

    Public Shared Function UnpackDataSet(ByVal ds As DataSet, ByVal sKey As String) As DataSet
        Dim DecryptedByteArray() As Byte = DecryptByteArray(ds.Tables(0).Rows(0).Item("image"), sKey)
        Dim UnzippedByteArray() As Byte = UnzipByteArray(DecryptedByteArray) 'Unzip Byte Array
        Dim str As String = ByteArrayToString(UnzippedByteArray)              'Convert Byte Array into String
        Return DeserializeDatasetFromString(str)                        'Convert String to DataSet
    End Function

    ''' <summary>
    ''' Encrypts DataSet using specific key
    ''' </summary>
    ''' <param name="ds">DataSet to encrypt (as 'Raw' DataSet)</param>
    ''' <param name="sKey">Encryption Key</param>
    ''' <returns>Encrypted Image DataSet</returns>
    ''' <remarks>
    ''' This routine serializes DataSet into ByteArray,
    ''' Encrypts this Byte Array and inserts it into Image DataSet.
    ''' Resulting DataSet is ready for transfer
    ''' </remarks>
    Public Shared Function EncryptDataSet(ByVal ds As DataSet, ByVal sKey As String) As DataSet
        Dim DataSetByteArray() As Byte = SerializeDatasetToByteArray(ds)        'Serialize DataSet To byte Array
        Dim EncryptedByteArray() As Byte = EncryptByteArray(DataSetByteArray, sKey) 'Encrypt Byte Array
        Dim ZippedEncryptedArray() As Byte = EncryptedByteArray
        Return CreateImage(ZippedEncryptedArray)        'Create Image DataSet
    End Function

    ''' <summary>
    ''' Decrypts Image DataSet
    ''' </summary>
    ''' <param name="ds">Image DataSet to decrypt</param>
    ''' <param name="sKey">Decryption Key</param>
    ''' <returns>Decrypted 'Raw' DataSet</returns>
    ''' <remarks>
    ''' Deserializes Image DataSet into Byte Array,
    ''' decrypts it and deserializes into 'Raw' DataSet
    ''' </remarks>
    Public Shared Function DecryptDataSet(ByVal ds As DataSet, ByVal sKey As String) As DataSet
        Dim DataByteArray() As Byte = ds.Tables(0).Rows(0).Item("image")
        Dim DecryptedByteArray() As Byte = DecryptByteArray(DataByteArray, sKey) 'Decrypt Byte Array extracted

        Return DeserializeDatasetFromByteArray(DecryptedByteArray)     'deserialize To DataSet
    End Function

    ''' <summary>
    ''' Creates Image DataSet
    ''' </summary>
    ''' <param name="ByteArray">Byte Array to use as DataSet Image</param>
    ''' <returns>New Image DataSet</returns>
    ''' <remarks>
    ''' This DataSet contains one table with only one field called
    ''' 'image' - and only one row. 
    ''' Image DataSet can be used to transport its
    ''' single respective field as binary.  This is useful then field
    ''' has too many occurrences of single quote characters.  Reason
    ''' for existence of this routine is to preserve multiple single
    ''' quotes from modification, that happens when SQL command with 
    ''' field containing multiple single quotes is processed by SQL
    ''' command parser
    ''' </remarks>
    Public Shared Function CreateImage(ByVal ByteArray() As Byte) As DataSet
        Dim table As DataTable = New DataTable
        Dim column As DataColumn = New DataColumn
        Dim row As DataRow
        column = New DataColumn("image", (ByteArray.GetType))
        table.Columns.Add(column)
        row = table.NewRow()
        row("image") = ByteArray
        table.Rows.Add(row)
        Dim dsReturned As DataSet = New DataSet("dsIMAGE")
        dsReturned.Tables.Add(table)
        Return dsReturned
    End Function

    ''' <summary>
    ''' Checks if specified dataset is correct Image 
    ''' </summary>
    ''' <param name="ds">dataSet to be tested</param>
    ''' <returns>true, if dataset is Image DataSet</returns>
    ''' <remarks>
    ''' Use this function before using any image dataset for quick
    ''' DataSet identification
    ''' </remarks>
    Public Shared Function IsImage(ByVal ds As DataSet) As Boolean
        Dim arr() As Byte = {}
        Dim bResult As Boolean = False
        If Not (ds Is Nothing) Then
            If ds.DataSetName = "dsIMAGE" Then
                If ds.Tables.Count = 1 Then
                    If (ds.Tables().Item(0).Rows.Count = 1) Then
                        If ds.Tables().Item(0).Columns.Count = 1 Then
                            If ds.Tables().Item(0).Columns().Item(0).ColumnName = "image" Then
                                If ds.Tables().Item(0).Rows(0)("image").GetType Is arr.GetType() Then
                                    bResult = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Creates message-type dataset
    ''' </summary>
    ''' <param name="MessageID">Message value</param>
    ''' <param name="Message">Message Text</param>
    ''' <returns>New Message DataSet</returns>
    ''' <remarks>
    ''' Message DataSet used to transfer message (i.e. error message) 
    ''' encoded in its numerical 'MessageID' value
    ''' </remarks>
    Public Shared Function CreateMessage(ByVal MessageID As Int32, ByVal Message As String) As DataSet
        Dim table As DataTable = New DataTable
        Dim column As DataColumn = New DataColumn
        Dim row As DataRow
        column = New DataColumn("MessageValue", System.Type.GetType("System.Int64"))
        table.Columns.Add(column)
        column = New DataColumn("MessageText", System.Type.GetType("System.String"))
        table.Columns.Add(column)
        row = table.NewRow()
        row("MessageValue") = MessageID
        row("MessageText") = Message
        Dim DataSetReturn = New DataSet("dsMESSAGE")
        DataSetReturn.Tables.Add(table)
        DataSetReturn.Tables(0).Rows.Add(row)

        Return DataSetReturn
    End Function

    ''' <summary>
    ''' Checks if DataSet has correct Message format 
    ''' </summary>
    ''' <param name="ds">DataSet to be tested</param>
    ''' <returns>true, if DataSet Format is 'Message'</returns>
    ''' <remarks>
    ''' Use this function before processing any Message dataset
    ''' </remarks>
    Public Shared Function IsMessage(ByVal ds As DataSet) As Boolean
        Dim bResult As Boolean = False
        If Not (ds Is Nothing) Then
            If ds.DataSetName = "dsMESSAGE" Then
                If ds.Tables.Count = 1 Then
                    If (ds.Tables().Item(0).Rows.Count = 1) Then
                        If ds.Tables().Item(0).Columns.Count = 2 Then
                            If ds.Tables().Item(0).Columns().Item(0).ColumnName = "MessageValue" Then
                                If ds.Tables().Item(0).Columns().Item(1).ColumnName = "MessageText" Then
                                    bResult = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Creates Message Metadata DataSet
    ''' </summary>
    ''' <param name="DataIdentity">Reserved for future use</param>
    ''' <param name="TargetIP">Targer IP address</param>
    ''' <param name="SourceIP">Source IP address</param>
    ''' <param name="LogTimeStamp">TimeStamp used for Log record</param>
    ''' <param name="LogUniqueStamp">Unique Key (GUID) for log record</param>
    ''' <returns>Metadata DataSet</returns>
    Public Shared Function CreateMetaData(ByVal DataIdentity As String, ByVal TargetIP As String, ByVal SourceIP As String, _
    ByVal LogTimeStamp As DateTime, ByVal LogUniqueStamp As Guid) As DataSet

        Dim table As DataTable = New DataTable
        Dim column As DataColumn = New DataColumn
        Dim row As DataRow
        column = New DataColumn("LogUniqueStamp", System.Type.GetType("System.Guid"))
        table.Columns.Add(column)
        column = New DataColumn("LogTimeStamp", System.Type.GetType("System.DateTime"))
        table.Columns.Add(column)
        column = New DataColumn("SourceIP", System.Type.GetType("System.String"))
        table.Columns.Add(column)
        column = New DataColumn("TargetIP", System.Type.GetType("System.String"))
        table.Columns.Add(column)
        column = New DataColumn("DataIdentity", System.Type.GetType("System.String"))
        table.Columns.Add(column)

        row = table.NewRow()
        row("LogUniqueStamp") = LogUniqueStamp
        row("LogTimeStamp") = LogTimeStamp
        row("SourceIP") = SourceIP
        row("TargetIP") = TargetIP
        row("DataIdentity") = DataIdentity
        table.Rows.Add(row)

        Dim DataSetReturn = New DataSet("dsMetaData")
        DataSetReturn.Tables.Add(table)

        Return DataSetReturn
    End Function

    ''' <summary>
    ''' Checks if MetaData DataSet is valid
    ''' </summary>
    ''' <param name="ds">DataSet to check</param>
    ''' <returns>true, if DataSet is valid MetaData DataSet</returns>
    Public Shared Function IsMetaData(ByVal ds As DataSet) As Boolean
        Dim arr() As Byte = {}
        Dim bResult As Boolean = False
        If Not (ds Is Nothing) Then
            If ds.DataSetName = "dsMetaData" Then
                If ds.Tables.Count = 1 Then
                    If (ds.Tables().Item(0).Rows.Count = 1) Then
                        If ds.Tables().Item(0).Columns.Count = 5 Then
                            If ds.Tables().Item(0).Columns().Item(0).ColumnName = "LogUniqueStamp" Then
                                If ds.Tables().Item(0).Columns().Item(1).ColumnName = "LogTimeStamp" Then
                                    If ds.Tables().Item(0).Columns().Item(2).ColumnName = "SourceIP" Then
                                        If ds.Tables().Item(0).Columns().Item(3).ColumnName = "TargetIP" Then
                                            If ds.Tables().Item(0).Columns().Item(4).ColumnName = "DataIdentity" Then
                                                bResult = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Encrypts specified byte array
    ''' </summary>
    ''' <param name="ByteArrayInput">Byte Array to encrypt</param>
    ''' <param name="sKey">Encryption key</param>
    ''' <returns>Encrypted Byte Array</returns>
    Public Shared Function EncryptByteArray(ByVal ByteArrayInput() As Byte, ByVal sKey As String) As Byte()

        Dim DES As New System.Security.Cryptography.DESCryptoServiceProvider()

        'A 64 bit key and IV is required for this provider.
        'Set secret key For DES algorithm.
        DES.Key = System.Text.ASCIIEncoding.ASCII.GetBytes(sKey)
        'Set initialization vector.
        DES.IV = System.Text.ASCIIEncoding.ASCII.GetBytes(sKey)

        'Create a DES encryptor from this instance.
        Dim desencrypt As System.Security.Cryptography.ICryptoTransform = DES.CreateEncryptor()

        'Create memory stream object.
        Dim memstream As New System.IO.MemoryStream()
        'Create crypto stream using the CryptoStream class.
        Dim crptstream As New System.Security.Cryptography.CryptoStream(memstream, _
        desencrypt, System.Security.Cryptography.CryptoStreamMode.Write)

        'Write to the encrypted byte array to the crypto stream.
        crptstream.Write(ByteArrayInput, 0, ByteArrayInput.Length)
        crptstream.Close()

        'Write to the encrypted byte array to the crypto stream (from the memory stream).
        EncryptByteArray = memstream.ToArray
        memstream.Close()
    End Function

    ''' <summary>
    ''' Decrypts specified byte array with DES protocol
    ''' </summary>
    ''' <param name="ByteArrayInput">byte array to decrypt</param>
    ''' <param name="sKey">Decryption Key</param>
    ''' <returns>Decrypted byte array</returns>
    Public Shared Function DecryptByteArray(ByVal ByteArrayInput() As Byte, ByVal sKey As String) As Byte()

        Dim DES As New System.Security.Cryptography.DESCryptoServiceProvider()

        'A 64 bit key and IV is required for this provider.
        'Set secret key For DES algorithm.
        DES.Key = System.Text.ASCIIEncoding.ASCII.GetBytes(sKey)

        'Set initialization vector.
        DES.IV = System.Text.ASCIIEncoding.ASCII.GetBytes(sKey)

        Dim memstream As New System.IO.MemoryStream(ByteArrayInput)
        'Create DES Decryptor from this instance.
        Dim desdencrypt As System.Security.Cryptography.ICryptoTransform = DES.CreateDecryptor()
        'Create crypto stream by passing the crypto stream that contains the 
        'stream data, an instance of ICryptoTransform (desdencrypt), and mode.
        Dim crptstream As New System.Security.Cryptography.CryptoStream(memstream, _
        desdencrypt, System.Security.Cryptography.CryptoStreamMode.Read)

        'Holder DecryptArray count.
        Dim DecryptArrayCount As Integer
        'Create the DecryptArray to the same size as the encrypted byte array.
        ReDim DecryptByteArray(ByteArrayInput.Length)
        'Read the decrypted byte array from the crypto stream (by way of the memory stream).
        DecryptArrayCount = crptstream.Read(DecryptByteArray, 0, DecryptByteArray.Length)
        'Keep only the bytes read.
        ReDim Preserve DecryptByteArray(DecryptArrayCount - 1)
        Return DecryptByteArray
    End Function

    ''' <summary>
    ''' Encrypts specified file
    ''' </summary>
    ''' <param name="sInputFilename">Input file path\name</param>
    ''' <param name="sOutputFilename">Output file path\name</param>
    ''' <param name="sKey">encryption key</param>
    Public Shared Sub EncryptFile(ByVal sInputFilename As String, _
    ByVal sOutputFilename As String, _
    ByVal sKey As String)

        Dim fsInput As New System.IO.FileStream(sInputFilename, _
        System.IO.FileMode.Open, _
        System.IO.FileAccess.Read)

        Dim fsEncrypted As New System.IO.FileStream(sOutputFilename, _
        System.IO.FileMode.Create, _
        System.IO.FileAccess.Write)
        Dim DES As New System.Security.Cryptography.DESCryptoServiceProvider()

        'A 64 bit key and IV is required for this provider.
        'Set secret key For DES algorithm.
        DES.Key = System.Text.ASCIIEncoding.ASCII.GetBytes(sKey)

        'Set initialization vector.
        DES.IV = System.Text.ASCIIEncoding.ASCII.GetBytes(sKey)

        'Create a DES encryptor from this instance.
        Dim desencrypt As System.Security.Cryptography.ICryptoTransform = DES.CreateEncryptor()

        'Create crypto stream set To read And do a 
        'DES encryption transform on incoming bytes.
        Dim cryptostream As New System.Security.Cryptography.CryptoStream(fsEncrypted, _
        desencrypt, _
        System.Security.Cryptography.CryptoStreamMode.Write)

        'Read contents of file into the input stream.
        Dim arrInput(fsInput.Length - 1) As Byte
        fsInput.Read(arrInput, 0, arrInput.Length)
        fsInput.Close()

        'Write encrypted byte array to cryptography stream.
        cryptostream.Write(arrInput, 0, arrInput.Length)
        cryptostream.Close()
    End Sub

    ''' <summary>
    ''' Decrypts specified File and writes the result into the output file
    ''' </summary>
    ''' <param name="sInputFilename">Input File Name</param>
    ''' <param name="sOutputFilename">Output File Name</param>
    ''' <param name="sKey">key to decrypt</param>
    Public Shared Sub DecryptFile(ByVal sInputFilename As String, _
    ByVal sOutputFilename As String, _
    ByVal sKey As String)

        Dim DES As New System.Security.Cryptography.DESCryptoServiceProvider()

        'A 64 bit key And IV is required for this provider.
        'Set secret key For DES algorithm.
        DES.Key = System.Text.ASCIIEncoding.ASCII.GetBytes(sKey)
        'Set initialization vector.
        DES.IV = System.Text.ASCIIEncoding.ASCII.GetBytes(sKey)

        Dim fsread As New FileStream(sInputFilename, FileMode.Open, _
                                        FileAccess.Read)
        'Create a DES decryptor from this instance.
        Dim desdencrypt As System.Security.Cryptography.ICryptoTransform = DES.CreateDecryptor()

        Dim cryptostream As New System.Security.Cryptography.CryptoStream(fsread, _
        desdencrypt, System.Security.Cryptography.CryptoStreamMode.Read)

        Dim fsDecrypted As New FileStream(sOutputFilename, FileMode.Create, FileAccess.Write)
        cryptostream.CopyTo(fsDecrypted)
        fsDecrypted.Close()
        cryptostream.Close()
    End Sub

    ''' <summary>
    ''' Compresses Specified byte array with GZip compression
    ''' </summary>
    ''' <param name="ByteArray">Byte Array to compress</param>
    ''' <returns>Compressed Byte Array</returns>
    Public Shared Function ZipByteArray(ByVal ByteArray() As Byte) As Byte()

        Dim MemoryPresentation As New MemoryStream()
        Dim StreamCompress As New GZipStream(MemoryPresentation, _
        CompressionMode.Compress, True)

        'Write the byte array to the compression stream.
        StreamCompress.Write(ByteArray, 0, ByteArray.Length)
        StreamCompress.Close()

        'Get the compressed byte array
        'from the memory stream.
        ZipByteArray = MemoryPresentation.ToArray

    End Function

    ''' <summary>
    ''' Decompresses Gz-Compressed Byte Array
    ''' </summary>
    ''' <param name="ZippedByteArray">byte array to be decompressed</param>
    ''' <returns>Decompressed byte array</returns>
    Public Shared Function UnzipByteArray(ByVal ZippedByteArray() As Byte) As Byte()

        Dim MemStreamCompressed As New MemoryStream(ZippedByteArray)
        'Create the MemoryStream.
        Dim MemStreamDecompressed As New MemoryStream()

        'Create GZipStream instance from this instance.
        Dim DecompressionStream As New GZipStream(MemStreamCompressed, _
        CompressionMode.Decompress)

        'Declare variables.
        Dim rByteArray As Integer
        Dim ByteArray() As Byte

        rByteArray = 2048
        ReDim ByteArray(2048)

        'Read from GZipStream and decompress.
        Do

            'Read from GZipStream.
            rByteArray = DecompressionStream.Read(ByteArray, 0, ByteArray.Length)
            'Write to memory stream.
            MemStreamDecompressed.Write(ByteArray, 0, rByteArray)

        Loop While rByteArray > 0

        'Close GZipStream.
        DecompressionStream.Close()
        Return MemStreamDecompressed.ToArray
    End Function

    ''' <summary>
    ''' Serializes dataset into byte array
    ''' </summary>
    ''' <param name="ds">dataset to serialize</param>
    ''' <returns>Serialized byte array</returns>
    Public Shared Function SerializeDatasetToByteArray(ByVal ds As DataSet) As Byte()
        ds.RemotingFormat = Data.SerializationFormat.Binary
        Dim binary As Runtime.Serialization.IFormatter = New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Dim MemoryPresentation As New MemoryStream()
        binary.Serialize(MemoryPresentation, ds)
        Return MemoryPresentation.ToArray
    End Function

    ''' <summary>
    ''' Deserializes dataset from byte array
    ''' </summary>
    ''' <param name="ByteArray">Byte Array to deserialize</param>
    ''' <returns>Deserialized dataset</returns>
    Public Shared Function DeserializeDatasetFromByteArray(ByVal ByteArray() As Byte) As DataSet
        Dim MemoryPresentation As New MemoryStream(ByteArray)
        Dim DataSetReturn As New DataSet
        DataSetReturn.RemotingFormat = Data.SerializationFormat.Binary
        Dim binary As Runtime.Serialization.IFormatter = New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        DataSetReturn = binary.Deserialize(MemoryPresentation)
        Return DataSetReturn
    End Function

    ''' <summary>
    ''' Serializes dataset into String
    ''' </summary>
    ''' <param name="ds">Dataset to serialize</param>
    ''' <returns>String presentation of dataset</returns>
    Public Shared Function SerializeDatasetToString(ByVal ds As DataSet) As String
        Dim StringPresentation As New StringWriter()
        Dim serial As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(DataSet))
        serial.Serialize(StringPresentation, ds)
        Return StringPresentation.ToString
    End Function

    ''' <summary>
    ''' Deserializes dataset from string
    ''' </summary>
    ''' <param name="StringPresentation">String to deserialize dataset from</param>
    ''' <returns>Deserialized dataset</returns>
    Public Shared Function DeserializeDatasetFromString(ByVal StringPresentation As String) As DataSet
        Dim xmlString As New StringReader(StringPresentation)
        Dim serial As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(DataSet))
        Return serial.Deserialize(xmlString)
    End Function

    ''' <summary>
    ''' Creates new file and writes string into it
    ''' </summary>
    ''' <param name="FilePath">path to file to be created</param>
    ''' <param name="sText">Text of this file</param>
    Public Shared Sub WriteStringToFile(ByVal FilePath As String, ByVal sText As String)
        File.WriteAllText(FilePath, sText)
    End Sub

    ''' <summary>
    ''' Reads file content as a string (Ansi is used)
    ''' </summary>
    ''' <param name="FilePath">Input file path name</param>
    ''' <returns>String with file content</returns>
    Public Shared Function ReadStringFromFile(ByVal FilePath As String) As String
        Return File.ReadAllText(FilePath, System.Text.Encoding.Default)
    End Function

    ''' <summary>
    ''' Writes content of byte array into binary file
    ''' </summary>
    ''' <param name="FilePath">path to file to be created</param>
    ''' <param name="ByteArray">byte array to write</param>
    Public Shared Sub WriteByteArrayToFile(ByVal FilePath As String, ByVal ByteArray() As Byte)
        File.WriteAllBytes(FilePath, ByteArray)
    End Sub

    ''' <summary>
    ''' Reads binary file content into a byte array
    ''' </summary>
    ''' <param name="FilePath">path to file to read</param>
    ''' <returns>Byte array to be read</returns>
    Public Shared Function ReadByteArrayFromFile(ByVal FilePath As String) As Byte()
        Return File.ReadAllBytes(FilePath)
    End Function

    ''' <summary>
    ''' Converts string to UNICODE byte array
    ''' </summary>
    ''' <param name="sText">String to convert</param>
    ''' <returns>UNICODE byte array</returns>
    Public Shared Function StringToByteArray(ByVal sText As String) As Byte()
        Dim BaTransformer As New Text.UnicodeEncoding
        'convert the string To byte array
        Return BaTransformer.GetBytes(sText)
    End Function

    ''' <summary>
    ''' Converts byte array into string using UNCODE as text format
    ''' </summary>
    ''' <param name="ByteArray">text of string to convert to</param>
    ''' <returns>encoded text</returns>
    Public Shared Function ByteArrayToString(ByVal ByteArray() As Byte) As String
        Dim BaTransformer As New Text.UnicodeEncoding
        Return BaTransformer.GetString(ByteArray)
    End Function

    Private Declare Sub _zeroMemory Lib "kernel32.dll" Alias "RtlZeroMemory" _
                 (ByVal Destination As String, _
                 ByVal Length As Int32)

    Public Shared Sub ZeroMemory(ByVal Destination As String, ByVal Length As Int32)
        _zeroMemory(Destination, Length)
    End Sub

    ''' <summary>
    ''' generates key to encrypt string with DES algorithm
    ''' </summary>
    ''' <returns>Key string to use as input</returns>
    Public Shared Function GenerateKey() As String
        ' Create a new DES key.
        Dim desProvider As System.Security.Cryptography.DESCryptoServiceProvider = _
        DirectCast(System.Security.Cryptography.DES.Create(), _
        System.Security.Cryptography.DESCryptoServiceProvider)

        'Each byte keeps its random low 7 bits, as ASCII holds no byte above 127.
        Dim key() As Byte = desProvider.Key
        For i As Integer = 0 To key.Length - 1
            key(i) = key(i) And CByte(&H7F)
        Next
        Return System.Text.Encoding.ASCII.GetString(key)

    End Function

End Class
