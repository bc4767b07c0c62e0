' Searches dosar records of the user's department that have a dated allocation history row and no
' Sedinta_dosar row, filtered by the form's number, judge, complet, date-range and category
' inputs. GridDatabind builds one SQL query and binds the same DataSet to the on-screen grid and
' the print grid. On the first request Page_Load fills the three dropdowns, presets the
' allocation-from date and runs an initial search. Later postbacks re-run the search from the
' search, paging and sorting handlers, while the print and back buttons only swap which panel is
' visible.
Imports System.Text
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

''' <summary>
''' IRequiresSessionState gives the page read/write session access, which the queries need to read
''' Session("id_departament").
''' </summary>
Public Class RepartizareDosareComplet
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents uxMainMenu As Global._controls_TopMenu
    Protected WithEvents mpMessage As Global._controls_wcMessagePlaceholder
    Protected WithEvents nrDosar As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents id_complet As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents id_materie As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents id_presedinte As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents dpRepartizareDateFrom As Global._controls_wcDateInput
    Protected WithEvents dpRepartizareDateTo As Global._controls_wcDateInput
    Protected WithEvents dpDataAlocareFrom As Global._controls_wcDateInput
    Protected WithEvents dpDataAlocareTo As Global._controls_wcDateInput
    Protected WithEvents btnSearch As Global.ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnPrint As Global.ECRIS.Court.Controls.CourtButton
    Protected WithEvents gvSearchResults As Global.EcrisControl.NewCourtGridView
    Protected WithEvents pnlNormal As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btnBack As Global.System.Web.UI.WebControls.Button
    Protected WithEvents gvPrint As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents pnlPrint As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents frmRepartizareDosare As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Set to True by btnPrint_Click and to False by btnBack_Click.
    ''' </summary>
    Protected _PrintMode As Boolean = False
    ''' <summary>
    ''' Lists the active categories by name to fill id_materie.
    ''' </summary>
    Const Query_SelectMaterials As String = "SELECT id,nume FROM v_N_TipCategorieCaz WHERE activ=1 ORDER BY nume ASC"

#Region "Data binding"
    Private Sub GridDatabind()
        Dim dsDosare As DataSet
        Dim sb As New StringBuilder
        Dim val_id_presedinte, val_id_complet, val_nr_dosar As Object
        Dim val_id_materie As String
        Dim parameters As New List(Of SqlParameter)

        sb.Append("select d.automat, cmp.nume NumeComplet, d.data_recomandata, dac.data data_alocare, p.functie + ' ' + p.nume + ' ' + p.prenume PresedinteDosar,")
        sb.Append("d.id_dosar, d.numar_national, dpt.nume NumeDepartament , d.data, tip.nume TipStadiu,obj.denumire DenumireObiect")
        sb.Append(",d.tipcategoriecaz from v_Dosar_Informatii_Complete d ")
        ' A left join keeps dosar rows that have no responsible judge, while the inner joins below
        ' drop rows missing a complet, department, stage, object or allocation history row.
        sb.Append("left outer join v_Personal_Informatii_Complete p on p.id_personal=d.judecator_responsabil ")
        sb.Append("inner join complet cmp on cmp.id_complet=d.complet_responsabil ")
        sb.Append("inner join Departament dpt on d.id_departament=dpt.id_departament ")
        sb.Append("inner join N_TipStadiuProcesual tip on d.id_tipstadiuprocesual = tip.id ")
        sb.Append("inner join N_TipObiectDosar obj on d.id_tipobiectdosar=obj.id_tipobiectdosar ")
        ' A dosar with several allocation history rows appears once per row, and the
        ' date-is-not-null condition below keeps only dated ones.
        sb.Append("inner join DosareAlocateCompletIstoric dac on dac.id_dosar = d.id_dosar ")
        sb.Append(" where d.id_dosar not in (select id_dosar from Sedinta_dosar) and d.id_departament=" & Session.Item("id_departament"))

        'se cauta in dosare ce sunt alocate complet
        sb.Append(" and dac.data is not null ")

        val_nr_dosar = nrDosar.Text
        If Not String.IsNullOrEmpty(val_nr_dosar) Then
            ' The typed value is passed unchanged, so the match is exact unless the user includes
            ' SQL wildcards such as %.
            sb.Append(" and d.numar_national LIKE @nr_dosar ")
            parameters.Add(New SqlParameter("@nr_dosar", val_nr_dosar))
        End If

        val_id_presedinte = id_presedinte.SelectedValue
        ' "0" is the value of the placeholder row added in Page_Load, so choosing it applies no
        ' judge filter.
        If Not String.IsNullOrEmpty(val_id_presedinte) And val_id_presedinte <> "0" Then
            sb.Append(" and d.judecator_responsabil = @id_presedinte ")
            parameters.Add(New SqlParameter("@id_presedinte", val_id_presedinte))
        End If

        val_id_complet = id_complet.SelectedValue
        ' "0" is the placeholder row from CompletBind, meaning no complet filter.
        If Not String.IsNullOrEmpty(val_id_complet) And val_id_complet <> "0" Then
            sb.Append(" and d.complet_responsabil = @id_complet ")
            parameters.Add(New SqlParameter("@id_complet", val_id_complet))
        End If

        If dpRepartizareDateFrom.isValid And Not dpRepartizareDateFrom.isEmpty Then
            ' Style 103 reads the text as day/month/year, and the from-bound starts at midnight of
            ' that day.
            sb.Append(String.Format("AND d.data_recomandata  >= CONVERT(DATETIME, '{0} 00:00:00.000', 103) ", dpRepartizareDateFrom.sDate))
        Else
            ' Invalid or empty input is cleared, so the control shows that no filter was applied.
            dpRepartizareDateFrom.sDate = ""
        End If

        If dpRepartizareDateTo.isValid And Not dpRepartizareDateTo.isEmpty() Then
            ' Adding 23:59:59.997 makes the whole end day count, because .997 is the last datetime
            ' value before the next midnight; .999 would round up to the following day.
            sb.Append(String.Format("AND d.data_recomandata   <= CONVERT(DATETIME, '{0} 23:59:59.997', 103) ", dpRepartizareDateTo.sDate))
        Else
            dpRepartizareDateTo.sDate = ""
        End If

        If dpDataAlocareFrom.isValid And Not dpDataAlocareFrom.isEmpty Then
            sb.Append(String.Format("AND dac.data  >= CONVERT(DATETIME, '{0} 00:00:00.000', 103) ", dpDataAlocareFrom.sDate))
        Else
            dpDataAlocareFrom.sDate = ""
        End If

        If dpDataAlocareTo.isValid And Not dpDataAlocareTo.isEmpty() Then
            sb.Append(String.Format("AND dac.data   <= CONVERT(DATETIME, '{0} 23:59:59.997', 103) ", dpDataAlocareTo.sDate))
        Else
            dpDataAlocareTo.sDate = ""
        End If

        'id_materie
        val_id_materie = id_materie.SelectedValue
        ' SelectedIndex -1 means the list has no selection, so no category filter is added.
        If id_materie.SelectedIndex <> -1 Then
            If Not String.IsNullOrEmpty(val_id_materie) And val_id_materie <> "0" Then
                sb.Append(" AND d.id_tipcategoriecaz =").Append("@id_materie")
                parameters.Add(New SqlParameter("@id_materie", val_id_materie))
            End If
        End If

        dsDosare = New DataSet
        ' Parameters are added only for filters that were used, so the array matches the
        ' placeholders appended above.
        dsDosare = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sb.ToString, parameters.ToArray())
        gvSearchResults.EmptyDataText = "Nu există inregistrări care să respecte condiţiile specificate."
        gvSearchResults.DataSource = dsDosare
        gvSearchResults.DataBind()

        ' gvPrint is filled from the same DataSet so the print panel shows the rows of the latest
        ' search.
        gvPrint.DataSource = dsDosare
        gvPrint.DataBind()
    End Sub

    ''' <summary>
    ''' Re-runs the query with the current filter values on a paging postback. Errors appear in the
    ''' message placeholder.
    ''' </summary>
    Protected Sub gvSearchResults_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Makes the grid visible before binding so results from a search are shown.
            gvSearchResults.Visible = True
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub gvSearchResults_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Lists only complets that have a dosar allocated in the user's department, headed by a
    ''' placeholder row with id 0.
    ''' </summary>
    Private Sub CompletBind()
        Dim sql_query As String = "SELECT 0 As id_complet, '-- Alegeţi din listă --' As nume_complet " & _
        "UNION SELECT DISTINCT c.id_complet, c.nume as nume_complet FROM DosareAlocatecomplet a " & _
        "inner join Complet c on a.CompletId=c.id_complet inner join Dosar d on a.DosarId=d.id_dosar WHERE d.id_departament =" & Session.Item("id_departament") & _
        " ORDER BY nume_complet"

        ' CStr has no effect here, since sql_query is already a String.
        id_complet.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, CStr(sql_query))
        id_complet.DataTextField = "nume_complet"
        id_complet.DataValueField = "id_complet"
        id_complet.DataBind()
    End Sub

    Private Sub BindMaterialCombo()
        id_materie.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, Query_SelectMaterials, New SqlParameter)
        id_materie.DataTextField = "nume"
        id_materie.DataValueField = "id"
        id_materie.DataBind()
        ' Called after DataBind, so whatever it changes in the list is not overwritten by binding.
        Utilities.SetItemAlegati(id_materie)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The rights check its lost markup ran, as the menu's other pages make it.
        libSecurity_load() : libSecurity_check()
        ' Runs only on the first request. On postbacks the dropdowns and the date input keep their
        ' state and values.
        If Not IsPostBack Then
            Dim ds As DataSet
            ' The placeholder gets id_functie 100, so ordering by id_functie descending ranks it
            ' above any person with a lower id_functie.
            str_sql = "SELECT 0 as id_personal, 'Toti judecatorii' as persoana, 100 As id_functie " & _
                "UNION SELECT id_personal,(functie + ' - ' + nume + ' ' + prenume) as persoana, id_functie FROM v_Personal_Informatii_Complete NOLOCK " & _
                "WHERE in_complet = 1 AND activ=1 ORDER by id_functie desc, persoana"

            ds = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, str_sql)
            id_presedinte.DataSource = ds
            id_presedinte.DataValueField = "id_personal"
            id_presedinte.DataTextField = "persoana"
            id_presedinte.DataBind()


            CompletBind()

            BindMaterialCombo()

            ' Presets the allocation-from input to the current moment, so the initial search below
            ' starts its allocation range at that day.
            dpDataAlocareFrom.dDate = DateTime.Now

            GridDatabind()
        End If
    End Sub

    ''' <summary>
    ''' Restores the normal layout with its menu and hides the print panel.
    ''' </summary>
    Protected Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        _PrintMode = False
        uxMainMenu.Visible = True
        pnlNormal.Visible = True
        pnlPrint.Visible = False
    End Sub

    ''' <summary>
    ''' Hides the menu and search panel and shows pnlPrint, whose grid was bound in the last
    ''' GridDatabind call, without running the query again.
    ''' </summary>
    Protected Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            _PrintMode = True
            uxMainMenu.Visible = False
            pnlNormal.Visible = False
            pnlPrint.Visible = True
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

End Class
