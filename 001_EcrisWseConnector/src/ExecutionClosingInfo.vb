Imports Microsoft.VisualBasic
Imports ECRIS.Court.Entities


''' <summary>
''' Data holder for the closing state of an execution: pardon and amnesty flags,
''' ResponsiblyJudicator_ID, closing comments, a Mention text and the closed flag. It has no load or
''' save logic of its own; the second constructor hands the execution ID to ExecutionBaseObject.
''' </summary>
Public Class ExecutionClosingInfo
    Inherits ExecutionBaseObject

    Sub New()
        MyBase.New()
    End Sub

    Sub New(ByVal executionID As Long)
        MyBase.New(executionID)
    End Sub

#Region "Properties"

    ''' <summary>
    ''' HasPardon, HasAmnesty and IsClosed start as False. ResponsiblyJudicator_ID starts at 0 and
    ''' the two strings start as Nothing until a caller sets them.
    ''' </summary>
    Private _HasPardon As Boolean = False
    Public Property HasPardon() As Boolean
        Get
            Return _HasPardon
        End Get
        Set(ByVal value As Boolean)
            _HasPardon = value
        End Set
    End Property

    Private _HasAmnesty As Boolean = False
    Public Property HasAmnesty() As Boolean
        Get
            Return _HasAmnesty
        End Get
        Set(ByVal value As Boolean)
            _HasAmnesty = value
        End Set
    End Property

    Private _ResponsiblyJudicator_ID As Integer
    Public Property ResponsiblyJudicator_ID() As Integer
        Get
            Return _ResponsiblyJudicator_ID
        End Get
        Set(ByVal value As Integer)
            _ResponsiblyJudicator_ID = value
        End Set
    End Property

    Private _ClosingComments As String
    Public Property ClosingComments() As String
        Get
            Return _ClosingComments
        End Get
        Set(ByVal value As String)
            _ClosingComments = value
        End Set
    End Property

    Private _Mention As String
    Public Property Mention() As String
        Get
            Return _Mention
        End Get
        Set(ByVal value As String)
            _Mention = value
        End Set
    End Property

    Private _IsClosed As Boolean = False
    Public Property IsClosed() As Boolean
        Get
            Return _IsClosed
        End Get
        Set(ByVal value As Boolean)
            _IsClosed = value
        End Set
    End Property

#End Region

End Class
