' A serializable record that holds two integer ids, a text value and two flags, each read and
' written through a plain property with no checks or conversion.
Imports System
Imports System.Web

''' <summary>
''' The attribute lets runtime serialization copy the private fields directly, so renaming or
''' retyping them changes the serialized form.
''' </summary>
<Serializable()> _
Public Class SecondaryObjects
    Private _uniqueId As Integer
    Private _secondObjectId As Integer
    ''' <summary>
    ''' This stays Nothing, not an empty string, until SecondObjectText is assigned.
    ''' </summary>
    Private _secondObjectText As String
    Private _secondObjectCheck As Boolean
    Private _familyViolence As Boolean


    ''' <summary>
    ''' Every field keeps its default: both ids 0, text Nothing, both flags False.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Property UniqueId() As Integer
        Get
            Return _uniqueId
        End Get
        Set(ByVal value As Integer)
            _uniqueId = value
        End Set
    End Property
    Public Property SecondObjectId() As Integer
        Get
            Return _secondObjectId
        End Get
        Set(ByVal value As Integer)
            _secondObjectId = value
        End Set
    End Property
    Public Property SecondObjectText() As String
        Get
            Return _secondObjectText
        End Get
        Set(ByVal value As String)
            _secondObjectText = value
        End Set
    End Property
    Public Property SecondObjectCheck() As Boolean
        Get
            Return _secondObjectCheck
        End Get
        Set(ByVal value As Boolean)
            _secondObjectCheck = value
        End Set
    End Property
    Public Property FamilyViolence() As Boolean
        Get
            Return _familyViolence
        End Get
        Set(ByVal value As Boolean)
            _familyViolence = value
        End Set
    End Property

End Class
