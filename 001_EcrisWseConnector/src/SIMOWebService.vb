Imports System.Web.Services
Imports System.Web.Services.Protocols

<System.Web.Services.WebService(Namespace:="http://service.example/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class SIMOWebService
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Converts each field and stores the proof through AdaugaDovada. Any exception, whether from a
    ''' conversion, a malformed GUID or Base64, or the storage call, becomes a Respins with code
    ''' -1000 and the exception message, so a response is returned rather than a SOAP fault.
    ''' </summary>
    <WebMethod()> _
    Public Function DovadaPublicareOperation(ByVal request As SIMODovadaPublicare.DovadaPublicare) As SIMODovadaPublicare.Raspuns

        Dim response As New SIMODovadaPublicare.Raspuns
        Try

            Dim nr_inregistrare As Int32 = CInt(request.NumarInregistrare)
            ' CDate and CInt parse with the server's current culture, so the date strings must
            ' match its format.
            Dim data_inregistrare As DateTime = CDate(request.DataInregistrare)

            Dim nr_buletin As Int32 = CInt(request.Buletin.NumarBuletin)
            Dim data_buletin As DateTime = CDate(request.Buletin.DataBuletin)


            Dim data_transmitere As DateTime = CDate(request.DataTransmiterii)
            Dim nr_dovada As Int32 = CInt(request.NumarDovada)
            Dim data_dovada As DateTime = CDate(request.DataDovada)
            Dim id_initial As Guid = New Guid(request.IDMesajInitial)

            ECRIS.Court.BusinessLogic.IxridexController.AdaugaDovada(nr_inregistrare, data_inregistrare, _
                                                                  nr_buletin, data_buletin, _
                                                                  data_transmitere, nr_dovada, _
                                                                  data_dovada, id_initial, _
                                                                  System.Convert.FromBase64String(request.Dovada))

            response.Admis = New SIMODovadaPublicare.RaspunsAdmis
            response.Admis.DataPrimire = Date.Now

        Catch ex As Exception
            ReturnError(response, -1000, ex.Message)
        End Try
        Return response
    End Function

    ''' <summary>
    ''' Sets Respins on the response object passed in, which the caller then returns; Admis is left
    ''' as it was.
    ''' </summary>
    Private Sub ReturnError(ByVal response As SIMODovadaPublicare.Raspuns, ByVal codEroare As Integer, ByVal mesaj As String)
        response.Respins = New SIMODovadaPublicare.RaspunsRespins
        response.Respins.CodEroare = codEroare.ToString
        response.Respins.DetaliiEroare = mesaj
    End Sub

End Class
