' Lists every department's id and name in a grid for administration. Page_Load binds the grid only
' on the first request, and the paging and sorting handlers each rebind it by running the same
' query again through GridDatabind. GridDatabind also stores the query text in session state under
' dataSetExport. All three handlers catch any exception and show its message through mpMessage, so
' the request does not fail.
Imports System
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.HtmlControls.HtmlControl
Imports EcrisControl
Imports ADODB
Imports Microsoft.ApplicationBlocks.Data
Imports ECRIS.Court.BusinessLogic

Public Class AdminDepartamente
    Inherits PageBase

    Protected rs, rs_cnt As CSQL_sql

    Protected cmb As CCombo

    Protected are_modul_repartizare_dosare_sectie
    Protected sql_header As CSQL_sql

    Protected id_dep_parinte, rc, fr, nidx, tipdepartament, tip_departament_arr, este_registratura, cu_info_nastere, semnatura_citatie, cu_intampinare, cu_amenda, cu_termen, cu_adresanecunoscuta, cu_copieactiune, cu_copiemotive, cu_nr_complet, cu_stampila_unitatii, text_stampila_unitatii, text_neprezentare, cu_text_neprezentare, nr_parti_adverse, adresa_departament, localitate_departament, cod_postal_departament, text_taxe, oidx, lc, lv, id_sef, i, id_departament_crt, tip, tip_departament
    Protected cmd As ADODB.Command
    Protected minori_arestati, phone_departament, fax_departament, email_departament, data_operator_code_departament, camera_ridicare_acte, ore_ridicare_acte, numar_minim_zile

    Protected _masterConfigController As New MasterConfigController

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The administration's check and log of the request, as its lost markup made them.
        str_date = GetDataAsStringForLogInfo() : LoadAdminSecurity() : CheckAdminSecurity()
        Try
            ' Postbacks skip binding here, so on postbacks only the paging and sorting handlers
            ' rebind the grid.
            If Not IsPostBack Then
                GridDatabind()
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Each page change runs the full query again.
    ''' </summary>
    Protected Sub grdDepartamente_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdDepartamente.PageIndexChanging
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub grdDepartamente_Sorting(sender As Object, e As GridViewSortEventArgs) Handles grdDepartamente.Sorting
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub GridDatabind()
        Dim connStr As String = ConnectionString
        ' NOLOCK reads without taking shared locks, so rows that other transactions are still
        ' changing may appear uncommitted.
        Dim sCriteriu As String = "SELECT id_departament, nume FROM v_Departament WITH(NOLOCK)"

        ' Session keeps the SQL text, not its result, so a reader of this key must run the query
        ' itself. Each bind overwrites the previous value.
        Session("dataSetExport") = sCriteriu

        ' ExecuteDataset manages its own connection from the connection string. The grid binds to
        ' the returned DataSet's first table.
        grdDepartamente.DataSource = SqlHelper.ExecuteDataset(connStr, CommandType.Text, sCriteriu)
        grdDepartamente.DataBind()
    End Sub
End Class
