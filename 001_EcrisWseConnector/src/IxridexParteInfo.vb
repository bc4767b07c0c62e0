Imports Microsoft.VisualBasic

''' <summary>
''' Holds four values: IdParte as a Long, and Nume, adresa and TipParte as Strings. Each is a
''' read-write property over its own private field, with no checks or conversions. Until set,
''' IdParte is 0 and the strings are Nothing.
''' </summary>
Public Class IxridexParteInfo

#Region "Properties"
    Private _id_parte As Long
    Public Property IdParte() As Long
        Get
            Return _id_parte
        End Get
        Set(ByVal value As Long)
            _id_parte = value
        End Set
    End Property

    Private _nume As String
    Public Property Nume() As String
        Get
            Return _nume
        End Get
        Set(ByVal value As String)
            _nume = value
        End Set
    End Property

    Private _adresa As String
    Public Property adresa() As String
        Get
            Return _adresa
        End Get
        Set(ByVal value As String)
            _adresa = value
        End Set
    End Property

    Private _tipParte As String
    Public Property TipParte() As String
        Get
            Return _tipParte
        End Get
        Set(ByVal value As String)
            _tipParte = value
        End Set
    End Property

#End Region
End Class
