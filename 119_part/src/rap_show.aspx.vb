' Writes the frame of an HTML report table straight into the page response. RAP_HeaderTabel_begin
' builds a table tag from the raport_* layout fields and writes one header row of visible columns
' taken from arrC. RAP_HeaderTabel_end closes the table. The two methods share the class's
' protected fields: cntC, arrC and the layout strings must be filled before begin is called, and
' end must follow begin so that the table tag is closed.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

'----------------------------------------------------------------------------------
Partial Public Class AdminRAPShow
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents TopMenu1 As _controls_TopMenu
    ''' <summary>
    ''' Hides the base member and returns the profile of the current HTTP context.
    ''' </summary>
    Protected Overloads ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return HttpContext.Current.Profile
        End Get
    End Property
    ''' <summary>
    ''' Hides the base member and returns the current application instance as the typed global_asax
    ''' class.
    ''' </summary>
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return HttpContext.Current.ApplicationInstance
        End Get
    End Property
    Protected Sub RAP_HeaderTabel_begin(ByVal id_raport)
        ' Resets the shared column cursor, so each call starts again from column 0.
        idxC = 0
        Response.Write(vbLf & "<table ")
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
        ' This raw markup goes inside the opening tag after the fixed attributes, so it can add
        ' more attributes.
        Response.Write(" " & raport_html_code)
        Response.Write(" >")
        Response.Write(vbLf & "<tr>")
        ' Walks columns 0 to cntC-1. With cntC = 3 and arrC(1,4) = 0, only columns 0 and 2 get a
        ' header cell.
        While idxC < cntC
            vizibil = arrC(idxC, 4)
            ' The header text is written as it is stored, without HTML encoding.
            If vizibil = 1 Then Response.Write("<th>" & arrC(idxC, 5) & "</th>")
            idxC = idxC + 1
            ' Flushes after each column, so the output reaches the client while the row is still
            ' being built.
            Response.Flush()
        End While
        Response.Write("</tr>")
    End Sub
    Protected Sub RAP_HeaderTabel_end(ByVal id_raport)
        ' Writes only the closing tag, so any data rows must be written between the begin and end
        ' calls.
        Response.Write("</table>")
    End Sub

    Protected idxC As Integer
    '------------------------------------------------------
    ' setarile pentru raport
    Protected raport_aliniere, raport_latime, raport_inaltime, raport_alinierev, raport_border As String
    Protected raport_cellspacing, raport_cellpadding, raport_bkimage, raport_bkcolor As String
    Protected raport_bordercolor As String
    Protected cntC As Integer
    Protected raport_html_code As String     'zona de introducere a codului html
    '-------------------------------------

    Protected vizibil As Integer             ' daca coloana este vizibila
    Protected val_max As Integer             ' valoarea maxima afisata pentru eficienta
    Protected id_raport As Integer
    Protected sql_text As String

    Protected raport_nume, raport_cale_model, raport_nr_parametrii, raport_descriere, raport_sql_text As Object
    Protected raport_nr_randuri_tabel As Integer
    Protected raport_creat_de, raport_data_creare As Object
    Protected raport_id_departament, raport_sql_text_cnt, raport_rand_impar_stil, raport_rand_par_stil As Object

    Protected db As CSQL_sql
    Protected nr_randuri_tabel As Integer
    Protected rsc, rsRap, rsRapCount As CSQL_sql
    '--------------------------------------------------------------------------------------------------------------------------

    Protected idxRand As Integer
    ''' <summary>
    ''' Column table with 101 rows and 13 fields. Field 4 holds the visibility flag and field 5 the
    ''' header text, so cntC must stay at or below 101.
    ''' </summary>
    Protected arrC(100, 12)
    Protected valoare As Object
    Protected tip_camp_baza As System.Type
    Protected valoare_ante As Object
    Protected html_code, aliniere As Object
    Protected se_grupeaza As Integer
    Protected latime, inaltime, alinierev, bkimage, bkcolor As Object
    Protected nr_randuri As Integer
    Protected str_cmp As String
    Protected tp_camp As Object
    Protected MyPos As Integer

    Protected val As String
    Protected val_tmp As Object
    Protected sql_order_by As String

    Protected idxC2 As Integer
    Protected sql_text_count As String
    Protected rCount As Integer

End Class
