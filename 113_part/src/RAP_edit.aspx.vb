' ASP.NET page class whose shown code only declares protected state for a report and its columns,
' plus properties that cast the current request's profile and application instance to concrete
' types.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports RAP.DB
Imports eMarketService.Settings
Imports eRap.Functii

Public Class RAP_edit
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents uxMainMenu As _controls_TopMenu

    Protected identificator_form As Integer
    ''' <summary>
    ''' These fields are typed Object, so callers must convert values before using them as specific
    ''' types.
    ''' </summary>
    Protected id_raport, raport_nume, raport_sql_text, raport_sql_text_cnt, raport_descriere, raport_cale_model, raport_nr_randuri_tabel, raport_aliniere, raport_alinierev, raport_latime, raport_inaltime, raport_cellspacing, raport_cellpadding, raport_bkcolor, raport_bordercolor, raport_border, raport_bkimage, raport_html_code, raport_rand_par_stil, raport_rand_impar_stil As Object
    Protected id_camp, vizibil, nr_ordSQL, aliniere, html_code, caption, latime, inaltime, alinierev, bkimage, bkcolor, idxC, cntC, nr_randuri_tabel As Object
    Protected index As Integer

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            ' CType throws InvalidCastException if the context's profile is not a DefaultProfile.
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

End Class
