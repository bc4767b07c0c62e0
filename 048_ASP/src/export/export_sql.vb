Imports System.Configuration
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data

' The export pages the grids' export links open (CourtsGridView, CTable): export_sql_html.aspx,
' export_sql_csv.aspx, export_sql_xml.aspx, export_sql_xls.aspx and export_sql_doc.aspx write the
' list the user last saw, whose query (or DataSet, as RAP_show.SetDataSetForExport leaves it) its
' page left in Session("dataSetExport"): CSV and XML here, a table for the browser, Excel or Word
' through the reports' own table (ReportsUtilities.DataSetToHtmlTable) and download
' (Utilities.exportReport). The query runs on the connection string the link names by cs
' (CourtsGridView.ExportCustomCS), else on the courts database.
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
        ' html, csv, xml, xls or doc, from the page's name.
        Dim format As String = IO.Path.GetFileNameWithoutExtension(Request.Path).ToLowerInvariant().Substring("export_sql_".Length)
        If format = "csv" Then
            Response.ContentType = "text/csv"
            Response.AddHeader("Content-Disposition", "attachment; filename=export.csv")
            Dim camp = Function(v As Object) """" & Convert.ToString(v).Replace("""", """""") & """"
            Response.Write(String.Join(",", t.Columns.Cast(Of DataColumn).Select(Function(c) camp(c.ColumnName))) & vbCrLf)
            For Each r As DataRow In t.Rows
                Response.Write(String.Join(",", r.ItemArray.Select(camp)) & vbCrLf)
            Next
        ElseIf format = "xml" Then
            Response.ContentType = "text/xml"
            Response.AddHeader("Content-Disposition", "attachment; filename=export.xml")
            ds.WriteXml(Response.Output)
        Else
            ' The reports' output types: radioHTM, radioXLS, radioDOC.
            Utilities.exportReport(Me, "radio" & Left(format, 3).ToUpperInvariant(), "export", ReportsUtilities.DataSetToHtmlTable(ds, "border=""1"""), CStr(Session("nume_user")), Nothing)
        End If
        Response.End()
    End Sub
End Class
