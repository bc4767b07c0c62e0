' Looks up an evaluation request by the GUID passed in the request parameters and streams its
' stored report bytes back as a .doc file, or writes a not-found message when no row matches.
Imports System.Configuration.ConfigurationManager
Imports System.Text
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Partial Class lib_GetEvaluationReport
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Set in Page_Load and read in Render, which runs later in the page lifecycle.
    ''' </summary>
    Dim RequestGUID As Guid

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If (Not (Request.Params("RequestGUID")) Is Nothing AndAlso Not String.IsNullOrEmpty(Request.Params("RequestGUID").ToString())) Then
            Guid.TryParse(Request.Params("RequestGUID").ToString(), RequestGUID)

        End If


    End Sub

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)

        Dim SQLConn As String
        Dim DSet As DataSet
        Dim SQL As New StringBuilder

        SQLConn = ConnectionStrings("ConnectionString").ConnectionString

        SQL.Append("SELECT SolutionID, Report ")
        SQL.Append("FROM v_EvaluationRequests ")
        SQL.Append("WHERE RequestGUID = @RequestGUID ")

        DSet = SqlHelper.ExecuteDataset(SQLConn, CommandType.Text, SQL.ToString(), New SqlParameter("@RequestGUID", RequestGUID.ToString()))

        If DSet.Tables(0).Rows.Count > 0 Then
            ' The SolutionID is zero-padded to six digits, so 42 gives
            ' ReferatDeEvaluare_000042.doc; only the first matching row is used.
            Response.AddHeader("content-disposition", String.Format("inline; filename={0}", "ReferatDeEvaluare_" & CType(DSet.Tables(0).Rows(0).Item("SolutionID"), Long).ToString("000000") & ".doc"))
            Response.ContentType = "application/octet-stream"
            Response.BinaryWrite(CType(DSet.Tables(0).Rows(0).Item("Report"), Byte()))
            ' Ends the response so no page markup is appended after the binary content.
            Response.End()
        Else
            Response.Write("File not found!")
        End If

    End Sub


End Class
