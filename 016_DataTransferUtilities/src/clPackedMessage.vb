' Carries a message made of a numeric value and a text, as a DataSet that is packed, unpacked or
' both, and keeps it hidden until a key is supplied. One constructor builds the unpacked message
' with CreateMessage; the other takes a DataSet that IsImage accepts as packed.
' AssignEncryptionKey fills in the missing form and stores the key. When unpacking, it also
' requires IsMessage to accept the result. Getters go through ConditionalVisibility, which throws
' while the message is locked.
Imports System.Data
Imports System.Exception
Imports Microsoft.ApplicationBlocks.Data

Public Class clPackedMessage

#Region "--- Private Data Members ---"

	Private _EncryptionKey As String = Nothing
	Private _UnpackedDataSet As DataSet = Nothing
	Private _PackedDataSet As DataSet = Nothing

#End Region

#Region "--- Public Interface: Methods ---"

	Public Sub New(ByVal MessageValue As Long, ByVal MessageText As String, ByVal EncryptionKey As String)

		'create unpackedmessage 
		_UnpackedDataSet = DataEncryptionUtilities.CreateMessage(MessageValue, MessageText)
		' Without a key the new message stays locked, so even its creator cannot read it back
		' until AssignEncryptionKey runs.
		_PackedDataSet = Nothing

		'assign key to encrypt the package
		If (EncryptionKey IsNot Nothing) Then AssignEncryptionKey(EncryptionKey)

	End Sub

	Public Sub New(ByVal packed_message As DataSet, ByVal EncryptionKey As String)

		_EncryptionKey = Nothing 'Data package is locked by default
		If (packed_message Is Nothing) Then Throw New System.Exception("!error!:clPackedMessage:Dataset does not contain data (packed_message = NULL)")

		'testing if we have packed or unpacked dataset 
		If (DataEncryptionUtilities.IsImage(packed_message)) Then
			_PackedDataSet = packed_message
			_UnpackedDataSet = Nothing
		Else
			' Only packed input is accepted on this path.
			Throw New System.Exception("!error!:clPackedMessage:Bad packed data!")
		End If

		If (EncryptionKey IsNot Nothing) Then AssignEncryptionKey(EncryptionKey)

	End Sub

	Public Sub AssignEncryptionKey(ByVal EncryptionKey As String)


		' Does nothing once a key is stored; the first accepted key stays in effect.
		If (Me.isLocked) Then
			Try
				If (_UnpackedDataSet Is Nothing And _PackedDataSet IsNot Nothing) Then
					'locked object which contains only packed data
					Dim message_unpacked As DataSet
					' The result goes into a local first, so a DataSet that fails the IsMessage
					' check is never stored. The object then stays locked with only packed data
					' and can be retried with another key.
					message_unpacked = DataEncryptionUtilities.UnpackDataSet(_PackedDataSet, EncryptionKey)

					'check if packed message is formated correctly
					If Not (DataEncryptionUtilities.IsMessage(message_unpacked)) Then Throw New System.Exception("Packed message is not formated corectly!")

					_UnpackedDataSet = message_unpacked
				ElseIf (_UnpackedDataSet IsNot Nothing And _PackedDataSet Is Nothing) Then
					'locked object which contains only unpacked data
					_PackedDataSet = DataEncryptionUtilities.PackDataSet(_UnpackedDataSet, EncryptionKey)
				Else
					' Reached only when both forms or neither form is present.
					Throw New System.Exception("Decryption failed. Enryption key is not correct!")
				End If
			Catch ex As System.Exception
				' Only the inner message text is carried into the rethrown exception, prefixed
				' with the class name.
				Throw New System.Exception("!error!:clPackedMessage:" + ex.Message())
			End Try

			' Set last, so the object unlocks only when the steps above succeed.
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

	Public ReadOnly Property UnpackedMessage() As DataSet
		Get
			Return DirectCast(ConditionalVisibility(_UnpackedDataSet), DataSet)
		End Get
	End Property

	Public ReadOnly Property PackedMessage() As DataSet
		Get
			Return DirectCast(ConditionalVisibility(_PackedDataSet), DataSet)
		End Get
	End Property

	Public ReadOnly Property MessageValue() As Long
		Get
			' The lock check runs before the row is read, so a locked message built from
			' packed data fails with the lock message.
			Return DirectCast(ConditionalVisibility(_UnpackedDataSet), DataSet).Tables(0).Rows(0)("MessageValue")
		End Get
	End Property

	Public ReadOnly Property MessageText() As String
		Get
			' Needs a column named MessageText in the first row of the first table; the cell is
			' converted implicitly to String.
			Return DirectCast(ConditionalVisibility(_UnpackedDataSet), DataSet).Tables(0).Rows(0)("MessageText")
		End Get
	End Property

#End Region

#Region "--- Private Methods ---"

	''' <summary>
	''' Returns its argument untouched when a key is stored; otherwise it throws with the
	''' PackedMessage lock message.
	''' </summary>
	Private Function ConditionalVisibility(ByVal value As Object) As Object
		If (Me.isLocked) Then Throw New System.Exception("!error!:PackedMessage is locked. Encryption key is not assigned")
		Return value
	End Function

#End Region

End Class
