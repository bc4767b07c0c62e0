' Carries page values as public string fields with no logic of their own. Most fields start as
' String.Empty, but date1, date2, date3 and the data_sedinta backing field start as Nothing, so
' callers must check those for Nothing.
Imports System.Data.SqlClient

Public Class clPropertiesDosarSedintaResultat : Inherits clPropertiesPageBase

    Public id_tipdecizie As String = String.Empty, id_redactor As String = String.Empty, id_document_salveaza As String = String.Empty, id_tipdocument As String = String.Empty
    Public nr_document As String = String.Empty, id_dactilograf As String = String.Empty, id_document As String = String.Empty, informatii As String = String.Empty, data_redactare As String = String.Empty, data_document As String = String.Empty, data_conceptei As String = String.Empty
    Public reasonForDelayedEditing As String = String.Empty
    Private _data_sedinta As String
    Public minutes As String = String.Empty
    Public testParameter As String = String.Empty

    Public date1 As String
    Public date2 As String
    Public date3 As String

    ''' <summary>
    ''' Passes the value straight to and from the private field, with no validation or conversion.
    ''' </summary>
    Public Property data_sedinta() As String
        Get
            Return _data_sedinta
        End Get
        Set(ByVal Value As String)
            _data_sedinta = Value
        End Set
    End Property

End Class
