' Declares the page's state as protected fields (SQL helper objects, a date editor, validity and
' error flags, a row count and query text) and adds typed wrappers over the request context's
' profile and application instance.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Public Class rap_dovezi_comunicari
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected sql As CSQL_sql
    Protected sql_adr, sqlx, sql_cnt As CSQL_sql
    Protected data As CEditDate
    Protected valid_data As Boolean

    Protected id_opis, nume_parte, numar_dosar, nume_np As Object
    Protected str_tmp As String
    Protected eroare As Boolean
    Protected rCount As Integer
    Protected srt_sqlx As String

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            ' CType on this reference casts rather than converts, so a profile of another type
            ' raises InvalidCastException.
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

End Class
