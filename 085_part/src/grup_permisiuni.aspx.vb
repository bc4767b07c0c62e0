Imports System.Data
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Text


Public Class AdminGrupPermisiuni
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents TopMenu1 As _controls_TopMenu
    Protected WithEvents CourtsGridView1 As EcrisControl.CourtsGridView

    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Protected toate As Boolean
    Protected rc, fr, nidx, oidx, lc, lv, descriere, nume_vechi, sel, str_sql_cnt, numar, id_grup As Object
    Protected i, ii, j As Integer
    Protected id_interfaces As Object
    Protected ok As Object
    Protected bifate_toate As Object
    Protected permisiuni As Object
    Protected nr_inregistrari As Object
    Protected cmd1 As ADODB.Command
    Protected lungime As Object
    Protected blnChecked As Boolean
    Protected temp As Object
    Protected verticala_1, verticala_2, verticala_3, verticala_4, verticala_5 As Boolean
    Protected rs, rs2 As CSQL_sql
    Protected valoare As Object


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any error is caught here, so the page still renders.
        Try
            ' The grid is bound only on the first request. On postbacks it keeps its rows from
            ' view state, and only paging or sorting binds it again.
            If Not IsPostBack Then
                GridDatabind()
            End If
        Catch ex As Exception
        End Try
    End Sub
    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            Me.GridDatabind()
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            Me.GridDatabind()
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub GridDatabind()
        Dim strSql As StringBuilder = New StringBuilder()

        ' The description is truncated to 500 characters. The subquery gives 0 for a group with no
        ' interfaces. Rows always come back ordered by name, whatever sort the grid asks for.
        strSql.Append("SELECT l_g.nume_grup as nume, l_g.id , CAST(l_g.descriere as varchar(500)) as descriere,(select count(id_interface) FROM v_Local_Groups_Interfaces_Local_Interfaces WHERE id_grup = l_g.id) as nr FROM v_local_groups as l_g ORDER BY nume ASC")

        ' Only the SQL text goes into the session, not the rows, so the export runs the query
        ' again. Each bind overwrites it with the same text.
        Session("dataSetExport") = strSql.ToString()
        Me.CourtsGridView1.DataSource = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(connectionStr, System.Data.CommandType.Text, strSql.ToString())
        Me.CourtsGridView1.DataBind()
    End Sub
End Class
