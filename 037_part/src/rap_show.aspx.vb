' Builds the opening and closing markup of an HTML report table, and stores a query's result set
' in session for later export. The table attributes come from the raport_ fields, and the column
' definitions come from arrC, with cntC giving how many of its rows are filled. These fields must
' be set before a begin method runs. Each begin method writes the table tag and a header row of
' visible columns. Body rows go between that call and the matching end method.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text


Public Class RAP_show
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState
    'Define the main menu
    Protected WithEvents uxMainMenu As _controls_TopMenu


    Protected raport_aliniere
    Protected raport_latime
    Protected raport_inaltime
    Protected raport_alinierev
    Protected raport_border
    Protected raport_cellspacing
    Protected raport_cellpadding
    Protected raport_bkimage
    Protected raport_bkcolor
    Protected raport_bordercolor
    Protected raport_html_code
    Protected idxC
    ''' <summary>
    ''' Number of filled rows in arrC; the header loops scan rows 0 through cntC-1.
    ''' </summary>
    Protected cntC
    Protected vizibil
    Protected val_max As Integer
    Protected id_raport
    ''' <summary>
    ''' Column definitions for up to 101 columns with 13 slots each; slot 4 is the visibility flag
    ''' and slot 5 the header caption, as the header methods read them.
    ''' </summary>
    Protected arrC(0 To 100, 0 To 12)
    Protected MyPos
    Protected raport_nume, raport_cale_model, raport_nr_parametrii, raport_descriere, raport_sql_text, raport_nr_randuri_tabel, raport_creat_de
    Protected raport_data_creare, raport_id_departament, raport_sql_text_cnt, raport_rand_par_stil, raport_rand_impar_stil
    Protected nr_randuri_tabel, sql_text
    Protected idxRand As Integer
    Protected valoare, tip_camp_baza, valoare_ante, html_code, aliniere, se_grupeaza, latime, inaltime, alinierev, bkimage, bkcolor
    Protected str_cmp As String
    Protected tp_camp As Object, Val As Object, nr_randuri As Integer
    Protected _exportButtonVisible As Boolean = True

#Region "RAP_HeaderTabel_begin"
    ''' <summary>
    ''' sbo must hold a StringBuilder, or the CType calls fail at runtime. Field values are placed
    ''' unchanged inside single-quoted attributes, and raport_html_code is appended raw to carry any
    ''' extra attributes.
    ''' </summary>
    Protected Sub RAP_HeaderTabel_begin(ByVal id_raport, ByRef sbo)
        idxC = 0
        CType(sbo, StringBuilder).Append("" & Chr(10) & "<table ")
        CType(sbo, StringBuilder).Append(" align='" & raport_aliniere & "'")
        CType(sbo, StringBuilder).Append(" width='" & raport_latime & "'")
        CType(sbo, StringBuilder).Append(" height='" & raport_inaltime & "'")
        CType(sbo, StringBuilder).Append(" valign='" & raport_alinierev & "'")
        CType(sbo, StringBuilder).Append(" border='" & raport_border & "'")
        CType(sbo, StringBuilder).Append(" cellspacing='" & raport_cellspacing & "'")
        CType(sbo, StringBuilder).Append(" cellpadding='" & raport_cellpadding & "'")
        CType(sbo, StringBuilder).Append(" background='" & raport_bkimage & "'")
        CType(sbo, StringBuilder).Append(" bgcolor='" & raport_bkcolor & "'")
        CType(sbo, StringBuilder).Append(" bordercolor='" & raport_bordercolor & "'")
        CType(sbo, StringBuilder).Append(" " & raport_html_code)
        CType(sbo, StringBuilder).Append(" >")
        CType(sbo, StringBuilder).Append("" & Chr(10) & "<tr>")
        ' Only a flag equal to 1 shows a column: with cntC = 3 and arrC(1, 4) = 0, only columns 0
        ' and 2 get th cells. idxC is a shared field and is left at 3 afterwards.
        While idxC < cntC
            vizibil = arrC(idxC, 4)
            If vizibil = 1 Then CType(sbo, StringBuilder).Append("<th>" & arrC(idxC, 5) & "</th>")
            idxC = idxC + 1
        End While
        CType(sbo, StringBuilder).Append("</tr>")
    End Sub

    ''' <summary>
    ''' Emits the same markup as the StringBuilder overload but writes straight to the response, so
    ''' output order follows call order.
    ''' </summary>
    Protected Sub RAP_HeaderTabel_begin(ByVal id_raport)
        idxC = 0
        Response.Write("" & Chr(10) & "<table ")
        Response.Write(" align='" & raport_aliniere & "'")
        Response.Write(" width='" & raport_latime & "'")
        Response.Write(" height='" & raport_inaltime & "'")
        Response.Write(" valign='" & raport_alinierev & "'")
        Response.Write(" border='" & raport_border & "'")
        Response.Write(" cellspacing='" & raport_cellspacing & "'")
        Response.Write(" cellpadding='" & raport_cellpadding & "'")
        Response.Write(" background='" & raport_bkimage & "'")
        Response.Write(" bgcolor='" & raport_bkcolor & "'")
        Response.Write(" bordercolor='" & raport_bordercolor & "'")
        Response.Write(" " & raport_html_code)
        Response.Write(" >")
        Response.Write("" & Chr(10) & "<tr>")
        While idxC < cntC
            vizibil = arrC(idxC, 4)
            If vizibil = 1 Then Response.Write("<th>" & arrC(idxC, 5) & "</th>")
            idxC = idxC + 1
        End While
        Response.Write("</tr>")
    End Sub

    ''' <summary>
    ''' Closes only the table, since the begin method already closed the header row.
    ''' </summary>
    Protected Sub RAP_HeaderTabel_end(ByVal id_raport, ByRef sbo)
        CType(sbo, StringBuilder).Append("</table>")
    End Sub

    Protected Sub RAP_HeaderTabel_end(ByVal id_raport)
        Response.Write("</table>")
    End Sub

    ''' <summary>
    ''' The query is opened first and its result then taken as a whole DataSet, which replaces any
    ''' earlier value under the "dataSetExport" session key. Later requests in the same session can
    ''' read it from there.
    ''' </summary>
    Protected Sub SetDataSetForExport(ByVal sql_query As String)
        Dim CSQL1 As New CSQL_sql(Me)
        CSQL1.OpenX(sql_query)
        Dim dsExport As DataSet = CSQL1.GetDataSet()
        Session("dataSetExport") = dsExport
    End Sub
#End Region

    ''' <summary>
    ''' Only the security check runs on load; the table markup is produced by calls to the header
    ''' methods.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' Call the security check.  This will check whether the user has a
        ' valid session, and if so, set global variables that indicate the
        ' user's info, as well as adjust the menu appropriately 
        libSecurity_load()


    End Sub 'Page_Load


End Class
