' Builds a report of the active institutions read from v_N_Institutie_Instanta, as an HTML table
' with an id column and a name column, followed by a footer naming the printing user. The markup
' is collected in a StringBuilder, then shown on the page. It is also wrapped with a header and
' document formatting and saved as a .doc file under Templates/Reports, with a download link.
Imports System.Text

Partial Public Class rap_institutie
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents tdHyperlink As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents divOutput As System.Web.UI.HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' Collects all report markup; the same text feeds both the on-page view and the saved file.
    ''' </summary>
    Private ResponseWriteComplete As StringBuilder = New StringBuilder()

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The rights check its lost markup ran, as the menu's other pages make it.
        libSecurity_load() : libSecurity_check()

        Dim database_conn As New CSQL(Me)
        ResponseWriteComplete.Append("<table width=100% cellspacing=0 cellpadding=0 bordercolorlight=#d6dff7 bordercolordark=#ffffff border=1px ID=""Table4"">")
        ResponseWriteComplete.Append("<tr>")
        ResponseWriteComplete.Append("<td align=""center"" width=""3%"" class=""RowWiz""><b>Identificator instituţie</b></td>")
        ResponseWriteComplete.Append("<td align=""center"" width=""10%"" class=""RowWiz""><b>Nume instituţie</b></td>")
        ResponseWriteComplete.Append("</tr>")

        ' Only rows with activ=1 are read, in ascending id order.
        database_conn.Open("SELECT nume, id FROM v_N_Institutie_Instanta WHERE activ=1 ORDER BY id ASC")
        While (database_conn.EOF() = False)

            ResponseWriteComplete.Append("<tr class=RowWizO>")
            ResponseWriteComplete.Append("<td ><b>" & database_conn.Da("id") & "</b></td>")
            ResponseWriteComplete.Append("<td ><b>" & Inloc(database_conn.Da("nume")) & "</b></td>")
            ResponseWriteComplete.Append("</tr>")
            Response.Flush()

            ' Advancing the cursor is what lets EOF() eventually end the loop.
            database_conn.MoveNext()
        End While
        ResponseWriteComplete.Append("<tr></tr>")

        ResponseWriteComplete.Append("</table>")
        ResponseWriteComplete.Append("<div style =""width:100%; text-align:right; font-size:x-small;"">Imprimat de " & Session.Item("nume_user") & " la data de " & Now.ToString("dd/MM/yyyy") & " </div>" & vbNewLine)

        database_conn = Nothing

        Dim conent As Object
        conent = ResponseWriteComplete.ToString()

        ' At the site root ApplicationPath is "/", so it is cleared to avoid "//Templates" in the
        ' link. An app at "/x" gives "/x/Templates/Reports", and the root gives
        ' "/Templates/Reports".
        Dim templateFolder As String = Request.ApplicationPath
        If (templateFolder.Equals("/")) Then
            templateFolder = String.Empty
        End If

        Dim appPath As String = request.MapPath(templateFolder)


        Dim nume_fisier_template As String = String.Empty

        Dim nume_pagina As String = "rap_institutie"
        ' A random number, so each generated report gets its own file name.
        Dim nr_fisier_raport As String = ReportsUtilities.NewReportStamp()

        Dim destinationFolder As String = appPath & "\Templates\Reports"
        Dim destinationFolderUrl As String = templateFolder & "/Templates/Reports"

        ' The name is "r", the stamp, then "_rap_institutie.doc".
        nume_fisier_template = "r" & nr_fisier_raport & "_" & nume_pagina & ".doc"
        Dim strIn As String = ReportsUtilities.CompressHtmlText(conent)
        ' The header with the upper-cased institution name, department and title goes before the
        ' compressed table, and the whole text is then wrapped as a document.
        strIn = ReportsUtilities.GetHeader(UCase(Session.Item("nume_institutie")), Session.Item("nume_dep"), "Lista instanţelor de judecată<br />" & vbCrLf) & strIn
        strIn = ReportsUtilities.FormatHtmlDocument(strIn, Session.Item("nume_user"))

        ReportsUtilities.PutStringToFile(strIn, destinationFolder & "\" & nume_fisier_template)

        ' The link reuses the same folder and name the file was written to.
        tdHyperlink.InnerHtml = "<a href='" & destinationFolderUrl & "/" & nume_fisier_template & "' >Descărcare Document Word</a>"

        ' The page shows only the table and footer, without the header added for the file.
        divOutput.InnerHtml = conent

    End Sub
End Class
