''' <summary>
''' A dossier found by its national number (Utilities.GetDossierInfo).
''' </summary>
Public Class DossierInfo
    Public id_dosar As Long
    Public id_departament As Integer
    Public id_tipstadiuprocesual As Integer
    Public numar_national As String
End Class

''' <summary>
''' An institution the dossier came through, with the dossier's number there (Utilities.GetInstitutionsHistoryList);
''' its text names both in the lists of institutions an execution can be sent to.
''' </summary>
<Serializable()> _
Public Class InstitutionDossierInfo
    Public id As Integer
    Public Institution_ID As Integer
    Public Institution_name As String
    Public Dossier_National_Number As String

    Public Overrides Function ToString() As String
        Return Institution_name & " - " & Dossier_National_Number
    End Function
End Class
