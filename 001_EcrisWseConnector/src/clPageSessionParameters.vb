' Holds page parameters as public string fields that start empty, plus two one-shot flags. Reading
' PageUseExtensions or PRINT returns the stored value and then resets it to False, so only the
' first read after a Set sees True. Callers that need the flag twice must keep the first result.
Imports System.Web
Imports System.Web.SessionState

Public Class clPageSessionParameters
    Inherits clPropertiesPageBase

    Public id_procuror As String = String.Empty
    Public id_document_salveaza As String = String.Empty
    Public id_tipstadiuprocesual As String = String.Empty
    Public id_document As String = String.Empty
    Public tipActiune As String = String.Empty
    Public id_dosar_obiect As String = String.Empty
    Public sursa As String = String.Empty
    Public numar_unic_caz As String = String.Empty


    Dim _pageUseExtensions As Boolean = False
    Dim _PRINT As Boolean = False

    Public Property PageUseExtensions() As Boolean
        Get
            Dim a As Boolean
            a = _pageUseExtensions
            ' The flag is reset after it is copied, so a second Get returns False until Set is
            ' called again.
            _pageUseExtensions = False
            Return a
        End Get
        Set(ByVal value As Boolean)
            Me._pageUseExtensions = value
        End Set
    End Property

    Public Property PRINT() As Boolean
        Get
            Dim a As Boolean
            a = _PRINT
            _PRINT = False
            Return a
        End Get
        Set(ByVal value As Boolean)
            Me._PRINT = value
        End Set
    End Property
    Public test_parameter As String = String.Empty

    Public Sub New()
        _pageUseExtensions = False
        _PRINT = False
    End Sub


End Class
