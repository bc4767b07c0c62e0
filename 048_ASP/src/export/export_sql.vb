Imports System.Configuration
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data

' The export pages the grids' export links open (CourtsGridView, CTable): export_sql_html.aspx,
' export_sql_csv.aspx and export_sql_xml.aspx write the list the user last saw, whose query (or
' DataSet) its page left in Session("dataSetExport"), as a table, CSV or XML. The query runs on the
' connection string the link names by cs (CourtsGridView.ExportCustomCS), else on the courts database.
Public Class export_sql
    Inherits PageBase

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim data As Object = Session(Utilities.SessionKeys.EXPORT_DATASET)
        Dim ds As DataSet = TryCast(data, DataSet)
        If ds Is Nothing AndAlso Not String.IsNullOrEmpty(TryCast(data, String)) Then
            Dim cs As String = If(String.IsNullOrEmpty(Request.QueryString("cs")), ConnectionString, ConfigurationManager.ConnectionStrings(Request.QueryString("cs")).ConnectionString)
            ds = SqlHelper.ExecuteDataset(cs, CommandType.Text, CStr(data))
        End If
        Response.Clear()
        If ds Is Nothing OrElse ds.Tables.Count = 0 Then
            Response.Write("Nu există date de exportat.")
            Response.End()
        End If
        Dim t As DataTable = ds.Tables(0)
        Dim format As String = IO.Path.GetFileNameWithoutExtension(Request.Path).ToLowerInvariant()
        If format.EndsWith("_csv") Then
            Response.ContentType = "text/csv"
            Response.AddHeader("Content-Disposition", "attachment; filename=export.csv")
            Dim camp = Function(v As Object) """" & Convert.ToString(v).Replace("""", """""") & """"
            Response.Write(String.Join(",", t.Columns.Cast(Of DataColumn).Select(Function(c) camp(c.ColumnName))) & vbCrLf)
            For Each r As DataRow In t.Rows
                Response.Write(String.Join(",", r.ItemArray.Select(camp)) & vbCrLf)
            Next
        ElseIf format.EndsWith("_xml") Then
            Response.ContentType = "text/xml"
            Response.AddHeader("Content-Disposition", "attachment; filename=export.xml")
            ds.WriteXml(Response.Output)
        Else
            Response.Write("<html><body><table border=""1""><tr>")
            For Each c As DataColumn In t.Columns
                Response.Write("<th>" & Server.HtmlEncode(c.ColumnName) & "</th>")
            Next
            For Each r As DataRow In t.Rows
                Response.Write("</tr><tr>")
                For Each v As Object In r.ItemArray
                    Response.Write("<td>" & Server.HtmlEncode(Convert.ToString(v)) & "</td>")
                Next
            Next
            Response.Write("</tr></table></body></html>")
        End If
        Response.End()
    End Sub
End Class
