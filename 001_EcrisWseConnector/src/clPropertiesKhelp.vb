' A page-properties holder built on clPropertiesPageBase. It keeps private file name and
' description fields and exposes public string fields that callers set directly.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient

Imports System.Web

Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities


Public Class clPropertiesKHelp
    Inherits clPropertiesPageBase

    Private _fileName As String
    Private _OriginalFileName As String
    Private _fileDescription As String

    'Sedinte FURT
    Public Session_id_sedinta As String
    Public NumeCompletInculpat As String
    Public Session_id_sedinta_minuta As String
End Class
