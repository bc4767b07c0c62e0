Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Public Class ProsecutorFisa
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Dossier key read from the id_dosar request value; it stays 0 when that value is missing or
    ''' empty.
    ''' </summary>
    Private _id_dosar As Long
#Region "Events"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Must run before Initialize, which binds _id_dosar into the query.
        ReadQueryString()
        Initialize()
    End Sub
#End Region

#Region "Functions"
    Private Sub Initialize()
        Dim parameters(1) As SqlParameter
        parameters(0) = New SqlParameter
        parameters(0).ParameterName = "@id_dosar"
        parameters(0).SourceColumn = "id_dosar"
        parameters(0).SqlDbType = SqlDbType.BigInt
        parameters(0).Size = 8
        parameters(0).Value = _id_dosar

        Dim sqlText As String = "SELECT XmlContent FROM v_ProsecutorDossiers WHERE id_dosar = @id_dosar"
        ' If no row matches, Convert.ToString yields an empty string, so the div is left empty.
        Dim str As String = Convert.ToString(SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, sqlText, parameters))
        ' The stored content is decoded first, so divContent gets markup rather than escaped text.
        str = Utilities.GetHtmlDecodeString(str)
        divContent.InnerHtml = str
    End Sub

    Private Sub ReadQueryString()
        If Not String.IsNullOrEmpty(Request("id_dosar")) Then
            ' A non-numeric value makes Long.Parse throw.
            _id_dosar = Long.Parse(CType(Request("id_dosar"), String))
        Else
            _id_dosar = 0
        End If
    End Sub
#End Region

End Class
