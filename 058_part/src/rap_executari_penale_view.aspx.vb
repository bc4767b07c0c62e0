' Backs a report page that needs session state: it exposes typed access to the request's profile
' and application instance, and two helpers that turn null values into HTML entities for display.
' Its protected fields hold filter strings, flags, counters and row values that the page markup
' can read.
Imports System.Data.Odbc
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Configuration

Public Class rap_executari_penale_view
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' CType throws if Context.Profile is not a DefaultProfile.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' When Utilities.IsNullValue accepts the value it returns the en dash entity, so a missing
    ''' value shows as "–"; for example "abc" comes back unchanged.
    ''' </summary>
    Public Function nuNULL(ByVal continut) As Object
        If Utilities.IsNullValue(continut) Then
            Return "&ndash;"
        Else
            Return continut
        End If
    End Function
    ''' <summary>
    ''' Same test as nuNULL, but returns a non-breaking space so an empty table cell still has
    ''' content and keeps its layout.
    ''' </summary>
    Public Function nuNULLtb(ByVal continut) As Object
        If Utilities.IsNullValue(continut) Then
            Return "&nbsp;"
        Else
            Return continut
        End If
    End Function

    ''' <summary>
    ''' Declared as Object, so they can hold database values, nulls or flags without conversion.
    ''' </summary>
    Protected numar_national As Object, parte As Object, chk_numar_data_hotarare As Object, _
    chk_tip_pedeapsa_sanctiune As Object, chk_modalitate_executare_pedeapsa As Object, _
    chk_masuri_pedepse_altesolutii As Object, chk_unitate As Object, _
    chk_cuantum_amenda_penala As Object, chk_despagubiri_civile_lastat As Object, _
    chk_cheltuieli_judiciare As Object, chk_data_solutionarii As Object, _
    chk_mentiuni As Object, chk_hotarare As Object, chk_institutia As Object, _
    chk_in_dosarul As Object, chk_durata_actiunii As Object, chk_data_punerii_in_executare As Object, _
    chk_ramanerii_definitive As Object, chk_intreruperii_executarii_actiune As Object, actiuni_toate As Object, _
    chk_DOCUMENTElaDOSAR As Object, chk_CAIdeATAC As Object, id_tippedeapsacomplimentara As Object, _
    id_parte_in_actiuni As Object, id_parte_in_plati As Object, id_parte_in_pedepsecomplimentare As Object

    ''' <summary>
    ''' Integer counters start at zero for each page instance.
    ''' </summary>
    Protected contor_id_tippedeapsacomplimentara As Integer, contor As Integer, contorq As Integer
    Protected cod_postal As Object, adresa_inst As Object, localitate_inst As Object

    Protected contor_mare As Integer, id_parte As Object

    Protected stil_prim_antet As String, continut As String, Hotarare As Object, solutia As Object, _
    Parti As Object, cetatenia As Object, StadiuProc As Object, PedeapsaSanct As Object, _
    ModalitateExec As Object, Masuri As Object, pedeapsa As Object, Durata As Object, flux As Object, _
    imagine As Object, emitdest As Object, solutie_pe_scurt As Object, solutie_nrdata As Object

    ''' <summary>
    ''' Filter strings, one per report section: the main report, payments, actions and complementary
    ''' penalties.
    ''' </summary>
    Protected filtru_executari_penale As String, filtru_executari_penale_plati As String, _
    filtru_executari_penale_actiuni As String, filtru_executari_penale_pedepsecomplimentare As String

End Class
