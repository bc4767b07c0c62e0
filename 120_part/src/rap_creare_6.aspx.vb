' Declares protected per-page state for a session-aware page class: text fields such as SQL
' strings and report settings, plus one CSQL_sql field and a flag.
Imports System.Web.UI.WebControls

Partial Public Class AdminRAPCreare6
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState


#Region "local - default"
    Protected fraza_sql As String
    Protected fraza_sql_cnt As String
    Protected tmp As String
    Protected vizibil As String
    Protected raport_nume As String
    Protected raport_tabele As String 'Tabelele raportului separate prin ,
    Protected raport_campuri As String
    Protected conditii As String
    Protected filtre As String
    Protected fromTable As String
    Protected nume_select As String
    Protected nume_tabela_orig As String

    Protected rs As CSQL_sql

    ''' <summary>
    ''' Shadows hides any PageBase member named allok, so code that reaches this page through a
    ''' PageBase reference uses the base member, not this field.
    ''' </summary>
    Protected Shadows allok As Boolean

#End Region

#Region "local - control"

#End Region
End Class
