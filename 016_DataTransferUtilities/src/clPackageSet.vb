''' <summary>
''' Pairs a clBodyData with a clMetaData so that one key unlocks both and they are handed out only
''' together. AssignEncryptionKey forwards the same key to each part that is still locked, metadata
''' first, so a failing metadata key stops before the body is tried. IsLocked is true while either
''' part is locked, and both getters throw until both parts are unlocked.
''' </summary>
Public Class clPackageSet

#Region "--- Private Data Members ---"

	Private _MetaData As clMetaData = Nothing
	Private _BodyData As clBodyData = Nothing

#End Region

#Region "--- Public Interface: Methods ---"

	Public Sub New(ByVal body_data As clBodyData, ByVal meta_data As clMetaData)

		' Neither argument is checked; a Nothing part makes IsLocked and AssignEncryptionKey fail
		' with a null reference.
		_MetaData = meta_data
		_BodyData = body_data

	End Sub

	Public Sub AssignEncryptionKey(ByVal EncryptionKey As String)

		If (_MetaData.isLocked) Then _MetaData.AssignEncryptionKey(EncryptionKey)
		If (_BodyData.isLocked) Then _BodyData.AssignEncryptionKey(EncryptionKey)
	End Sub

#End Region

#Region "--- Public Interface: Properties ---"

	Public ReadOnly Property IsLocked() As Boolean
		Get
			If (_MetaData.isLocked Or _BodyData.isLocked) Then Return True Else Return False
		End Get
	End Property

	Public ReadOnly Property MetaData() As clMetaData
		Get
			Return DirectCast(ConditionalVisibility(_MetaData), clMetaData)
		End Get
	End Property

	Public ReadOnly Property BodyData() As clBodyData
		Get
			Return DirectCast(ConditionalVisibility(_BodyData), clBodyData)
		End Get
	End Property

#End Region

#Region "--- Private Methods ---"

	Private Function ConditionalVisibility(ByVal value As Object) As Object
		If (Me.IsLocked) Then Throw New System.Exception("!error!:Data package is locked. Encryption key is not assigned")
		Return value
	End Function

#End Region


End Class
