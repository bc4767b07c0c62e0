' Holds page identifiers as strings for a page base (id_user, actiune, id_dosar, id_sedinta,
' id_tipobiect, id_departament, numar_national). It also tracks whether the most recent assignment
' to id_dosar changed its value. Most properties are plain pass-through accessors over private
' fields.
Option Strict On
Public Class clPropertiesPageBase

    ''' <summary>
    ''' Every field except _numar_national starts as an empty string; _numar_national starts as
    ''' Nothing.
    ''' </summary>
    Private _id_user As String = String.Empty
    Private _actiune As String = String.Empty
    Private _id_dosar As String = String.Empty
    Private _id_sedinta As String = String.Empty
    Private _id_tipobiect As String = String.Empty
    Private _id_departament As String = String.Empty
    Private _id_dosar_changed As Boolean = False
    Private _numar_national As String

    Public Property id_user() As String
        Get
            Return Me._id_user
        End Get
        Set(ByVal Value As String)
            Me._id_user = Value
        End Set
    End Property

    Public Property actiune() As String
        Get
            Return Me._actiune
        End Get
        Set(ByVal Value As String)
            Me._actiune = Value
        End Set
    End Property

    ''' <summary>
    ''' The flag reflects only the latest set: assigning "5" over "" sets it True, and assigning "5"
    ''' again sets it False. VB string comparison treats Nothing as equal to "", so assigning
    ''' Nothing over "" leaves it False.
    ''' </summary>
    Public Property id_dosar() As String

        Get
            Return Me._id_dosar
        End Get
        Set(ByVal Value As String)
            If Me._id_dosar <> Value Then
                Me._id_dosar_changed = True
            Else
                Me._id_dosar_changed = False
            End If

            Me._id_dosar = Value
        End Set
    End Property

    Public Property id_sedinta() As String
        Get
            Return Me._id_sedinta
        End Get
        Set(ByVal Value As String)
            Me._id_sedinta = Value
        End Set
    End Property

    Public Property id_tipobiect() As String
        Get
            Return Me._id_tipobiect
        End Get
        Set(ByVal Value As String)
            Me._id_tipobiect = Value
        End Set
    End Property

    Public Property id_departament() As String
        Get
            Return Me._id_departament
        End Get
        Set(ByVal Value As String)
            Me._id_departament = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only; only the id_dosar setter changes this flag.
    ''' </summary>
    Public ReadOnly Property id_dosarChanged() As Boolean
        Get
            Return Me._id_dosar_changed
        End Get
    End Property

    Public Property numar_national() As String
        Get
            Return Me._numar_national
        End Get
        Set(ByVal Value As String)
            Me._numar_national = Value
        End Set
    End Property
End Class
