' Wraps one DataSet that arrives either in packed form or in unpacked form, and keeps it locked
' until a key is supplied. The constructor calls DataEncryptionUtilities.IsImage to decide which
' form it holds. AssignEncryptionKey then fills in the other form with UnpackDataSet or
' PackDataSet and stores the key. Every public getter passes its value through
' ConditionalVisibility, which throws while no key is stored, so callers must assign a key, in the
' constructor or later, before reading anything.
Imports System.Data
Imports System.Exception
Imports Microsoft.ApplicationBlocks.Data

Public Class clBodyData

#Region "--- Private Data Members ---"

	''' <summary>
	''' Doubles as the lock flag: Nothing means locked, and it is set only after AssignEncryptionKey
	''' has produced the missing form.
	''' </summary>
	Private _EncryptionKey As String = Nothing
	''' <summary>
	''' Exactly one of these two is set after construction; both are set once a key has been
	''' accepted.
	''' </summary>
	Private _UnpackedDataSet As DataSet = Nothing
	Private _PackedDataSet As DataSet = Nothing

#End Region

#Region "--- Public Interface: Methods ---"

	Public Sub New(ByVal ds As DataSet, ByVal EncryptionKey As String)

		_EncryptionKey = Nothing 'Data package is locked by default
		If (ds Is Nothing) Then Throw New System.Exception("!error!:clBodyData:Dataset does not contain data (ds = NULL)")

		'testing if we should assign  packed or unpacked dataset 
		If (DataEncryptionUtilities.IsImage(ds)) Then
			_PackedDataSet = ds
			_UnpackedDataSet = Nothing
		Else
			_PackedDataSet = Nothing
			_UnpackedDataSet = ds
		End If

		' A Nothing key leaves the object locked; the caller can supply the key later through
		' AssignEncryptionKey.
		If (EncryptionKey IsNot Nothing) Then AssignEncryptionKey(EncryptionKey)



	End Sub

	Public Sub AssignEncryptionKey(ByVal EncryptionKey As String)

		' Only a locked object does any work here; once a key is stored, later calls are ignored
		' even if they pass a different key.
		If (Me.isLocked) Then
			Try
				If (_UnpackedDataSet Is Nothing And _PackedDataSet IsNot Nothing) Then
					'loked object which containse only packed data
					_UnpackedDataSet = DataEncryptionUtilities.UnpackDataSet(_PackedDataSet, EncryptionKey)
				ElseIf (_UnpackedDataSet IsNot Nothing And _PackedDataSet Is Nothing) Then
					'loked object which containse only unpacked data
					_PackedDataSet = DataEncryptionUtilities.PackDataSet(_UnpackedDataSet, EncryptionKey)
				Else
					' Reached when both forms are present or neither is.
					Throw New System.Exception("Decryption failed. Enryption key is not correct!")
				End If
			Catch ex As System.Exception
				' Failures are rethrown with the class prefix and only the inner message text. The
				' key is not stored, so the object stays locked and the call can be retried.
				Throw New System.Exception("!error!:clBodyData:" + ex.Message())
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

	Public ReadOnly Property PackedDataSet() As DataSet
		Get
			Return DirectCast(ConditionalVisibility(_PackedDataSet), DataSet)
		End Get
	End Property

	Public ReadOnly Property UnpackedDataSet() As DataSet
		Get
			Return DirectCast(ConditionalVisibility(_UnpackedDataSet), DataSet)
		End Get
	End Property

	Public ReadOnly Property DataImage() As Byte()
		Get
			' The cell is read before the lock check runs. A locked object built from unpacked
			' data has a Nothing packed field, so it fails with a null reference instead of the
			' lock message.
			Return ConditionalVisibility(_PackedDataSet.Tables(0).Rows(0)("image"))
		End Get
	End Property

	Public ReadOnly Property XMLSerializedData() As String
		Get
			Return ConditionalVisibility(DataEncryptionUtilities.SerializeDatasetToString(_UnpackedDataSet))
		End Get
	End Property

#End Region

#Region "--- Private Methods ---"

	Private Function ConditionalVisibility(ByVal value As Object) As Object
		If (Me.isLocked) Then Throw New System.Exception("!error!:BodyData package is locked. Encryption key is not assigned")
		Return value
	End Function

#End Region

End Class
