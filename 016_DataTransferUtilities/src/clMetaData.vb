' Holds one row of transfer metadata, built from the five values passed to CreateMetaData, as a
' DataSet in unpacked form, packed form or both, and hides it until a key is supplied. The first
' constructor builds the unpacked DataSet from its arguments. The second accepts only a DataSet
' that IsImage reports as packed. AssignEncryptionKey derives whichever form is missing and then
' stores the key. ConditionalVisibility makes every getter throw while no key is stored.
Imports System.Data
Imports System.Exception
Imports Microsoft.ApplicationBlocks.Data

Public Class clMetaData

#Region "--- Private Data Members ---"

	Private _EncryptionKey As String = Nothing
	Private _UnpackedMetaData As DataSet = Nothing
	Private _PackedMetaData As DataSet = Nothing

#End Region

#Region "--- Public Interface: Methods ---"

	Public Sub New(ByVal DataIdentity As String, ByVal TargetIP As String, ByVal SourceIP As String, ByVal LogTimeStamp As DateTime, ByVal LogUniqueStamp As Guid, ByVal EncryptionKey As String)

		' _EncryptionKey keeps its Nothing initializer here, so the object starts locked, just as
		' with the other constructor.
		_UnpackedMetaData = DataEncryptionUtilities.CreateMetaData(DataIdentity, TargetIP, SourceIP, LogTimeStamp, LogUniqueStamp)
		_PackedMetaData = Nothing

		' When a key is given, the packed form is produced at once, so PackedMetaData is readable
		' right after construction.
		If (EncryptionKey IsNot Nothing) Then AssignEncryptionKey(EncryptionKey)

	End Sub

	Public Sub New(ByVal packed_meta_data As DataSet, ByVal EncryptionKey As String)

		_EncryptionKey = Nothing 'Data package is locked by default
		If (packed_meta_data Is Nothing) Then Throw New System.Exception("!error!:clMetaData:Dataset does not contain data (packed_meta_data = NULL)")

		'testing if we should assign  packed or unpacked dataset 
		If (DataEncryptionUtilities.IsImage(packed_meta_data)) Then
			_PackedMetaData = packed_meta_data
			_UnpackedMetaData = Nothing
		Else
			' Unpacked data is refused on this path; unpacked metadata must come through the first
			' constructor.
			Throw New System.Exception("!error!:clMetaData:Bad packed data!")
		End If

		If (EncryptionKey IsNot Nothing) Then AssignEncryptionKey(EncryptionKey)

	End Sub

	Public Sub AssignEncryptionKey(ByVal EncryptionKey As String)

		' Works only on locked objects: a second call after success changes nothing.
		If (Me.isLocked) Then
			Try
				If (_UnpackedMetaData Is Nothing And _PackedMetaData IsNot Nothing) Then
					'loked object which containse only packed data
					_UnpackedMetaData = DataEncryptionUtilities.UnpackDataSet(_PackedMetaData, EncryptionKey)
				ElseIf (_UnpackedMetaData IsNot Nothing And _PackedMetaData Is Nothing) Then
					'loked object which containse only unpacked data
					_PackedMetaData = DataEncryptionUtilities.PackDataSet(_UnpackedMetaData, EncryptionKey)
				Else
					Throw New System.Exception("Decryption failed. Enryption key is not correct!")
				End If
			Catch ex As System.Exception
				' Wraps failures from UnpackDataSet, PackDataSet or the Else branch. Because the
				' key assignment below is skipped, the object remains locked.
				Throw New System.Exception("!error!:clMetaData:" + ex.Message())
			End Try

			_EncryptionKey = EncryptionKey
		End If

	End Sub

#End Region

#Region "--- Public Interface: Properties ---"

	Public ReadOnly Property isLocked() As Boolean
		Get
			If (_EncryptionKey Is Nothing) Then Return True Else Return False
		End Get
	End Property

	Public ReadOnly Property UnpackedMetaData() As DataSet
		Get
			Return DirectCast(ConditionalVisibility(_UnpackedMetaData), DataSet)
		End Get
	End Property

	Public ReadOnly Property PackedMetaData() As DataSet
		Get
			Return DirectCast(ConditionalVisibility(_PackedMetaData), DataSet)
		End Get
	End Property

	Public ReadOnly Property DataIdentity() As String
		Get
			' Reads column DataIdentity of the first row of the first table. The cell is read
			' before the lock check, so a locked object built from packed data fails on the
			' Nothing unpacked field rather than with the lock message.
			Return ConditionalVisibility(_UnpackedMetaData.Tables(0).Rows(0)("DataIdentity"))
		End Get
	End Property

	Public ReadOnly Property TargetIP() As String
		Get
			Return ConditionalVisibility(_UnpackedMetaData.Tables(0).Rows(0)("TargetIP"))
		End Get
	End Property

	Public ReadOnly Property SourceIP() As String
		Get
			Return ConditionalVisibility(_UnpackedMetaData.Tables(0).Rows(0)("SourceIP"))
		End Get
	End Property

	Public ReadOnly Property LogTimeStamp() As DateTime
		Get
			' The cell Object is converted implicitly to DateTime on return, so the column must
			' hold a value convertible to that type.
			Return ConditionalVisibility(_UnpackedMetaData.Tables(0).Rows(0)("LogTimeStamp"))
		End Get
	End Property

	Public ReadOnly Property LogUniqueStamp() As Guid
		Get
			Return ConditionalVisibility(_UnpackedMetaData.Tables(0).Rows(0)("LogUniqueStamp"))
		End Get
	End Property

#End Region

#Region "--- Private Methods ---"

	''' <summary>
	''' Shared gate for all getters: it returns its argument unchanged when unlocked and throws
	''' otherwise.
	''' </summary>
	Private Function ConditionalVisibility(ByVal value As Object) As Object
		If (Me.isLocked) Then Throw New System.Exception("!error!:MetaData is locked. Encryption key is not assigned")
		Return value
	End Function

#End Region

End Class
