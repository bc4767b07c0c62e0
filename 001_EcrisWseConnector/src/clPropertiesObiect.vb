' A page-properties holder built on clPropertiesPageBase with public string fields. Each starts as
' String.Empty, so it reads as an empty string rather than Nothing unless a caller assigns
' Nothing.
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities

Public Class clPropertiesObiect
    Inherits clPropertiesPageBase

    Public id_tiptermen As String = String.Empty
    Public complexitate As String = String.Empty
    Public tipcategoriecaz As String = String.Empty
    Public id_tipcategoriecaz As String = String.Empty
    Public id_tipobiectdosar As String = String.Empty
    Public denumire As String = String.Empty
    Public perioda_archivare As String = String.Empty


End Class
