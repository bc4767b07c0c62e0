' Builds a civil-enforcement report page from a set of filter controls. On the first load it fills
' three dropdowns. When Generate is clicked, BindData turns the filters into one shared WHERE
' fragment, counts matching cases, and then runs a master query plus one query for each kind of
' detail. Each detail query re-selects its cases through an id_dosar IN subquery that uses the
' same fragment. All results are merged into one DataSet and linked by named DataRelations. Only
' the master table is bound directly; the ItemDataBound handlers bind nested repeaters from child
' views by relation name, so table and relation names must stay identical between BindData and
' those handlers.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Text

Public Class rap_executari_civile2
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Used as the TOP value in the master query and in every id_dosar subquery; the count check
    ''' compares against it too.
    ''' </summary>
    Private Const MAX_RESULTS As Integer = 3000000
    ''' <summary>
    ''' Set to False only in btbGenerate_Click after a report binds; btnBack_Click leaves it False
    ''' once it has been cleared.
    ''' </summary>
    Protected _ShowMenu As Boolean = True

    Protected WithEvents uxMainMenu As _controls_TopMenu
    Protected WithEvents dvPagetitle As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents rblExecutionMode As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents cddlBirouExecutor As Global.ECRIS.Court.Controls.CourtDropDownListActive
    Protected WithEvents cddlDenumire As Global.ECRIS.Court.Controls.CourtDropDownListActive
    Protected WithEvents dpDateFrom As _controls_wcDateInput
    Protected WithEvents dpDateTo As _controls_wcDateInput
    Protected WithEvents txbnumar_national As System.Web.UI.WebControls.TextBox
    Protected WithEvents cddlTipStadiu As Global.ECRIS.Court.Controls.CourtDropDownListActive
    Protected WithEvents btbGenerate As System.Web.UI.WebControls.Button
    Protected WithEvents tblFilters As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents mpMessage As _controls_wcMessagePlaceholder
    Protected WithEvents btnBack As System.Web.UI.WebControls.Button
    Protected WithEvents tblHeader As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents rptCivilReportOutput As System.Web.UI.WebControls.Repeater
    Protected WithEvents frmReport As System.Web.UI.HtmlControls.HtmlForm

    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            ' Shadows the base member so this page sees the profile as DefaultProfile; the
            ' DirectCast throws if the runtime profile is of another type.
            Return DirectCast(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            ' Same pattern as Profile: exposes the application instance typed as the site's global
            ' class.
            Return DirectCast(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Returns False only when the count is zero, after setting the page message. Otherwise it
    ''' returns True once the master repeater is bound. Exceptions from parsing or queries propagate
    ''' to the caller. Every later query reuses sWhere, so every filter must be appended before the
    ''' ORDER BY is added further down.
    ''' </summary>
    Protected Function BindData() As Boolean
        Dim sWhere As New StringBuilder()
        Dim ds As New DataSet
        Dim dsTmp As New DataSet

        ' The department from session is always appended first, so the fragment is never empty and
        ' always starts with " AND", which the later strip relies on.
        sWhere.AppendFormat(" AND id_departament = {0}", Session("id_departament"))

        ' The execution mode is kept out of sWhere as a prefix ending in "AND", so it can be
        ' placed in front of the fragment. It does not affect the count or the master query, only
        ' the queries that insert this string.
        Dim execution_mode_query As String = String.Empty
        If rblExecutionMode.SelectedValue <> String.Empty Then
            ' Parsing with the invariant culture turns the radio value into a plain integer, so
            ' only digits reach the SQL text; a non-numeric value throws FormatException.
            execution_mode_query = String.Format(" modalitate_executare = {0} AND ", Integer.Parse(rblExecutionMode.SelectedValue, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture))
        End If

        If txbnumar_national.Text <> String.Empty Then
            ' Doubling single quotes keeps a quote typed by the user from ending the SQL string
            ' literal.
            sWhere.AppendFormat(" AND numar_national = '{0}'", txbnumar_national.Text.Replace("'", "''"))
        End If

        Dim civil_query_detail As String 'Query for details
        Dim civil_query_partie As String
        Dim civil_query_document As String
        Dim civil_query_titlu As String
        Dim civil_query_plati As String
        Dim civil_query_termene_judecata As String
        Dim civil_query_termene As String
        Dim civil_query_termene_solutia As String
        Dim civil_query_cai_de_atac As String
        Dim civil_query_circuit_intern As String

        ' "0" is treated as the no-selection value. The selected value is the office name, because
        ' the dropdown's Id column is Name aliased.
        If cddlBirouExecutor.SelectedValue <> "0" Then
            Dim bir As Object = cddlBirouExecutor.SelectedValue.Replace("'", "''")
            sWhere.AppendFormat(" AND birou_executor ='{0}'", bir)
        End If

        If cddlDenumire.SelectedValue <> "0" Then
            Dim dnm As Object = cddlDenumire.SelectedValue.Replace("'", "''")
            ' Matches cases that have at least one title with the chosen name, through a subquery
            ' on Executare_Civila_Titlu.
            sWhere.AppendFormat(" AND id_executare_civila IN (Select id_executare_civila FROM Executare_Civila_Titlu where denumire = '{0}') ", dnm)
        End If

        If cddlTipStadiu.SelectedValue <> "0" Then
            ' Long.Parse throws on a non-numeric value; btbGenerate_Click catches that and shows
            ' its message.
            sWhere.AppendFormat(" AND id_tipstadiuprocesual ={0}", Long.Parse(cddlTipStadiu.SelectedValue, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture))
        End If

        ' And, not AndAlso, so isEmpty is evaluated even when the date is invalid. An invalid or
        ' empty date clears the control and adds no condition. Style 103 in CONVERT reads the text
        ' as dd/mm/yyyy, and the lower bound starts at midnight.
        If (dpDateFrom.isValid And Not dpDateFrom.isEmpty()) Then
            sWhere.Append(String.Format(" AND data  >= CONVERT(DATETIME, '{0} 00:00:00.000', 103) ", dpDateFrom.sDate.Replace("'", "''")))
        Else
            dpDateFrom.sDate = ""
        End If

        If (dpDateTo.isValid And Not dpDateTo.isEmpty()) Then
            ' 23:59:59.997 is the last value a SQL Server datetime can hold within the day,
            ' because .998 and .999 round up to the next midnight. The upper bound therefore
            ' covers the whole chosen day.
            sWhere.Append(String.Format(" AND data  <= CONVERT(DATETIME, '{0} 23:59:59.997', 103) ", dpDateTo.sDate.Replace("'", "''")))
        Else
            dpDateTo.sDate = ""
        End If

        ' Example: " AND id_departament = 5 AND numar_national = 'X'" loses its first four
        ' characters and becomes " id_departament = 5 AND numar_national = 'X'", which can follow
        ' WHERE or the mode prefix directly.
        If sWhere.ToString.StartsWith(" AND") Then
            sWhere.Remove(0, 4)
        End If

        '-------------------------------------------------------------

        Dim nr As Integer = CInt(SqlHelper.ExecuteScalar(Me.ConnectionString, CommandType.Text, "SELECT COUNT(*) FROM v_Executare_Civila_Informatii_Complete WHERE  " & sWhere.ToString()))

        If (nr > MAX_RESULTS) Then

        ElseIf (nr = 0) Then
            ' With no matching cases the method stops before any further query, and the caller
            ' keeps the filter view visible.
            mpMessage.ErrorMessage = "Nu există inregistrări care să respecte condiţiile specificate."
            Return (False)
        End If


        ' The ORDER BY becomes part of the fragment, so every subquery of the form "WHERE {0}"
        ' also ends in ORDER BY id_dosar. SQL Server accepts ORDER BY inside a subquery only
        ' together with TOP, which is why every subquery carries TOP {1}.
        sWhere.AppendFormat(" ORDER BY id_dosar")

        'Executam query care face TOP
        Dim civil_query_master As String = String.Format("SELECT DISTINCT TOP {0} id_dosar, numar_national, data FROM v_Executare_Civila_Informatii_Complete NOLOCK WHERE ", MAX_RESULTS)
        ' One row per distinct (id_dosar, numar_national, data) combination; this table drives the
        ' outer repeater.
        ds = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, civil_query_master & sWhere.ToString())
        ' Merge matches tables by name, and the relations and handlers look tables up by name, so
        ' each result table is renamed before merging.
        ds.Tables(0).TableName = "CivilReportMaster"

        'Executam query care NU mai face TOP
        civil_query_detail = String.Format("SELECT id_dosar, id_executare_civila, numar_national, data, birou_executor, numar_dosar_executor, tipexecutare, data_incetare_executor, modalitate_incetare_executor, modalitate_executare FROM v_Executare_Civila_Informatii_Complete NOLOCK WHERE " & execution_mode_query & " id_dosar IN (SELECT DISTINCT TOP {1} id_dosar FROM v_Executare_Civila_Informatii_Complete NOLOCK WHERE  {0}) ", sWhere.ToString(), MAX_RESULTS)
        ' Detail rows can be several per case. This is the first query that applies the
        ' execution-mode prefix, placed before the subquery.
        dsTmp = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, civil_query_detail)
        dsTmp.Tables(0).TableName = "CivilReportDetail"
        ds.Merge(dsTmp)

        ' Relations.Add also creates constraints by default. id_dosar must be unique in the master
        ' table, and every detail id_dosar must exist there, or Add throws. The shared subquery
        ' keeps the detail cases within the master set.
        ds.Relations.Add("ExecutariCivilaDetail", ds.Tables("CivilReportMaster").Columns("id_dosar"), ds.Tables("CivilReportDetail").Columns("id_dosar"))

        'titlul executarii , Pentru reportul detaliat se preia doar titlul executarii, iar pentru reportul parcurs da fara filtru
        If Not String.IsNullOrEmpty(execution_mode_query) Then
            civil_query_titlu = String.Format("SELECT id_executare_civila_titlu,id_executare_civila, tipexecutareobligatie, denumire, obligatia_de_executat, proces_verbal_contraventie, data_inregistrare, modalitate_executare FROM v_Executare_Civila_Titlu NOLOCK WHERE  " & execution_mode_query & " id_dosar IN (SELECT DISTINCT TOP {1} id_dosar FROM v_Executare_Civila_Informatii_Complete NOLOCK WHERE  {0})" & " " & " ORDER BY id_executare_civila_titlu DESC", sWhere.ToString(), MAX_RESULTS)
            dsTmp = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, civil_query_titlu)
            dsTmp.Tables(0).TableName = "CivilReportTitlu"
            ds.Merge(dsTmp)
            ds.Relations.Add("ExecutariCivilaTitlu", ds.Tables("CivilReportDetail").Columns("id_executare_civila"), ds.Tables("CivilReportTitlu").Columns("id_executare_civila"))
        Else

            ' With no mode chosen, titles are fetched twice, once for mode 1 and once for mode 0.
            ' Both results are named CivilReportTitlu, so merging puts them into one table.
            execution_mode_query = String.Format(" modalitate_executare = {0} AND ", 1)
            civil_query_titlu = String.Format("SELECT id_executare_civila_titlu,id_executare_civila, tipexecutareobligatie, denumire, obligatia_de_executat, proces_verbal_contraventie, data_inregistrare, modalitate_executare FROM v_Executare_Civila_Titlu NOLOCK WHERE  " & execution_mode_query & " id_dosar IN (SELECT DISTINCT TOP {1} id_dosar FROM v_Executare_Civila_Informatii_Complete NOLOCK WHERE  {0})" & " " & " ORDER BY id_executare_civila_titlu DESC", sWhere.ToString(), MAX_RESULTS)
            dsTmp = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, civil_query_titlu)
            dsTmp.Tables(0).TableName = "CivilReportTitlu"

            ' After this line execution_mode_query holds the mode-0 prefix. Every later query that
            ' inserts it (hearings, documents, summaries, appeals, circuit) filters its subquery
            ' with modalitate_executare = 0.
            execution_mode_query = String.Format(" modalitate_executare = {0} AND ", 0)
            civil_query_titlu = String.Format("SELECT id_executare_civila_titlu,id_executare_civila, tipexecutareobligatie, denumire, obligatia_de_executat, proces_verbal_contraventie, data_inregistrare, modalitate_executare FROM v_Executare_Civila_Titlu NOLOCK WHERE  " & execution_mode_query & " id_dosar IN (SELECT DISTINCT TOP {1} id_dosar FROM v_Executare_Civila_Informatii_Complete NOLOCK WHERE  {0})" & " " & " ORDER BY id_executare_civila_titlu DESC", sWhere.ToString(), MAX_RESULTS)
            Dim dsTmp1 As DataSet = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, civil_query_titlu)
            dsTmp1.Tables(0).TableName = "CivilReportTitlu"

            ' Both DataSets carry a table named CivilReportTitlu with the same columns, so the
            ' second Merge appends its rows to the table created by the first.
            ds.Merge(dsTmp)
            ds.Merge(dsTmp1)
            ds.Relations.Add("ExecutariCivilaTitlu", ds.Tables("CivilReportDetail").Columns("id_executare_civila"), ds.Tables("CivilReportTitlu").Columns("id_executare_civila"))

        End If


        'parti
        civil_query_partie = String.Format("SELECT id_dosar, nume, tipparteindosar FROM v_ParteInDosar NOLOCK WHERE id_dosar IN (SELECT DISTINCT TOP {1} id_dosar FROM v_Executare_Civila_Informatii_Complete NOLOCK WHERE  {0})", sWhere.ToString(), MAX_RESULTS)
        dsTmp = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, civil_query_partie)
        dsTmp.Tables(0).TableName = "CivilReportParte"
        ds.Merge(dsTmp)
        ds.Relations.Add("ExecutariCivilaParte", ds.Tables("CivilReportMaster").Columns("id_dosar"), ds.Tables("CivilReportParte").Columns("id_dosar"))


        'plati
        Dim civil_join_plati As String = String.Empty
        ' Builds a comma list of the title ids whose modalitate_executare reads as False. Example:
        ' titles 12 and 15 qualify, giving "12, 15", and payments are fetched only for them.
        For Each row As System.Data.DataRow In ds.Tables("CivilReportTitlu").Rows()
            If Utilities.GetValueAsBoolean(row.Item("modalitate_executare")) = False Then

                If Not (String.IsNullOrEmpty(civil_join_plati)) Then
                    civil_join_plati = civil_join_plati & ", "
                End If
                civil_join_plati = civil_join_plati & CStr(row.Item("id_executare_civila_titlu"))
            End If
        Next

        If String.IsNullOrEmpty(civil_join_plati) Then
            ' With no qualifying title the list becomes "0", so the IN clause stays valid SQL
            ' instead of being empty.
            civil_join_plati = "0"
        End If

        civil_query_plati = String.Format("SELECT id_executare_civila_titlu, suma, mentiuni FROM v_Executare_Civila_Plata NOLOCK WHERE id_executare_civila_titlu in (" & civil_join_plati & ")")
        dsTmp = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, civil_query_plati)
        dsTmp.Tables(0).TableName = "CivilReportPlati"
        ds.Merge(dsTmp)
        ' Parent key is id_executare_civila_titlu, so title ids must be unique across both merged
        ' title results for the constraint to hold.
        ds.Relations.Add("ExecutariCivilaPlati", ds.Tables("CivilReportTitlu").Columns("id_executare_civila_titlu"), ds.Tables("CivilReportPlati").Columns("id_executare_civila_titlu"))

        'Termene judecata
        civil_query_termene_judecata = String.Format("SELECT id_dosar, tipdecizie, data FROM v_Sedinta_Dosar_Informatii_Complete NOLOCK WHERE  id_dosar IN(SELECT DISTINCT TOP {1} id_dosar FROM v_Executare_Civila_Informatii_Complete NOLOCK WHERE " & execution_mode_query & " {0})", sWhere.ToString(), MAX_RESULTS)
        dsTmp = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, civil_query_termene_judecata)
        dsTmp.Tables(0).TableName = "CivilReportTermeneJudecata"
        ds.Merge(dsTmp)
        ds.Relations.Add("ExecutariCivilaTermeneJudecata", ds.Tables("CivilReportMaster").Columns("id_dosar"), ds.Tables("CivilReportTermeneJudecata").Columns("id_dosar"))

        'Documente
        civil_query_document = String.Format("SELECT id_dosar, id_document, tipdocument, numar, data, tip FROM v_Document_Informatii_Complete WHERE   id_dosar in (SELECT DISTINCT TOP {1} id_dosar FROM v_Executare_Civila_Informatii_Complete NOLOCK WHERE " & execution_mode_query & " {0}) ORDER BY data", sWhere.ToString(), MAX_RESULTS)
        dsTmp = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, civil_query_document)
        dsTmp.Tables(0).TableName = "CivilReportDocuments"
        ds.Merge(dsTmp)
        ds.Relations.Add("ExecutariCivilaDocuments", ds.Tables("CivilReportMaster").Columns("id_dosar"), ds.Tables("CivilReportDocuments").Columns("id_dosar"))


        'Termene
        civil_query_termene = String.Format("SELECT id_dosar, id_sedinta, tipdecizie, data, solutie_sumar, data_pronuntare FROM v_Sedinta_Dosar_Informatii_Complete NOLOCK WHERE   id_dosar IN (SELECT DISTINCT TOP {1} id_dosar FROM v_Executare_Civila_Informatii_Complete NOLOCK WHERE " & execution_mode_query & " {0}) ORDER BY data", sWhere.ToString(), MAX_RESULTS)
        dsTmp = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, civil_query_termene)
        dsTmp.Tables(0).TableName = "CivilReportTermene"
        ds.Merge(dsTmp)
        ds.Relations.Add("ExecutariCivilaTermene", ds.Tables("CivilReportMaster").Columns("id_dosar"), ds.Tables("CivilReportTermene").Columns("id_dosar"))


        ''Rezumat Termene->
        civil_query_termene_solutia = String.Format("SELECT id_dosar, id_sedinta, tipdocument, numar, data FROM v_Sedinta_Dosar_Document_Informatii_Complete NOLOCK WHERE   id_dosar IN (SELECT DISTINCT TOP {1} id_dosar FROM v_Executare_Civila_Informatii_Complete NOLOCK WHERE " & execution_mode_query & " {0}) ", sWhere.ToString(), MAX_RESULTS)
        dsTmp = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, civil_query_termene_solutia)
        dsTmp.Tables(0).TableName = "CivilReportTermeneSolutia"
        ds.Merge(dsTmp)

        'table relation
        Dim masterCol(1) As DataColumn, detailCol(1) As DataColumn
        masterCol(0) = ds.Tables("CivilReportTermene").Columns("id_dosar")
        masterCol(1) = ds.Tables("CivilReportTermene").Columns("id_sedinta")
        detailCol(0) = ds.Tables("CivilReportTermeneSolutia").Columns("id_dosar")
        detailCol(1) = ds.Tables("CivilReportTermeneSolutia").Columns("id_sedinta")
        ' The composite relation requires each (id_dosar, id_sedinta) pair to be unique in
        ' CivilReportTermene, and every summary pair to exist there.
        ds.Relations.Add("ExecutariCivilaTermeneSolutia", masterCol, detailCol)


        'Cai de atac
        civil_query_cai_de_atac = String.Format("SELECT id_dosar, ISNULL(nume_parte, sursa_declaratoare) as declarator, tipcaleatac, data_declarare, impotriva_tipdecizie, impotriva_institutie, impotriva_decizie_numar, impotriva_decizie_data, solutie_tipdecizie, solutie_institutie, solutie_numar, solutie_data, solutie_pe_scurt FROM v_Executare_Civila_Cale_Atac NOLOCK WHERE   id_dosar IN (SELECT DISTINCT TOP {1} id_dosar FROM v_Executare_Civila_Informatii_Complete NOLOCK WHERE " & execution_mode_query & " {0}) ORDER BY data_declarare", sWhere.ToString(), MAX_RESULTS)
        dsTmp = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, civil_query_cai_de_atac)
        dsTmp.Tables(0).TableName = "CivilReportCaiDeAtac"
        ds.Merge(dsTmp)
        ds.Relations.Add("ExecutariCivilaCaiDeAtac", ds.Tables("CivilReportMaster").Columns("id_dosar"), ds.Tables("CivilReportCaiDeAtac").Columns("id_dosar"))

        'Circuit Intern
        civil_query_circuit_intern = String.Format("SELECT id_dosar, institutie_sursa, data_iesire, institutie_destinatie, data_intrare, motiv FROM v_Dosar_Circuit_Extern_Informatii_Complete NOLOCK WHERE   id_dosar IN (SELECT DISTINCT TOP {1} id_dosar FROM v_Executare_Civila_Informatii_Complete NOLOCK WHERE " & execution_mode_query & " {0}) ORDER BY id_dosar_circuit_extern", sWhere.ToString(), MAX_RESULTS)
        dsTmp = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, civil_query_circuit_intern)
        dsTmp.Tables(0).TableName = "CivilReportCircuitIntern"
        ds.Merge(dsTmp)
        ds.Relations.Add("ExecutariCivilaCircuitIntern", ds.Tables("CivilReportMaster").Columns("id_dosar"), ds.Tables("CivilReportCircuitIntern").Columns("id_dosar"))

        ' Only the master table is bound here; each nested repeater is filled per master row by
        ' rptCivilReportOutput_ItemDataBound.
        rptCivilReportOutput.DataSource = ds.Tables("CivilReportMaster")
        rptCivilReportOutput.DataBind()

        Return (True)
    End Function

    ''' <summary>
    ''' The security calls run on every request, before the postback check. The dropdowns are filled
    ''' only on the first request; on postbacks their items and selections come back from ViewState.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The rights check its lost markup ran, as the menu's other pages make it.
        libSecurity_load() : libSecurity_check()
        Try

            ' Returning early on postback keeps the user's dropdown selections from being reset by
            ' rebinding.
            If Me.IsPostBack Then Return

            ''INfo: Results section is initially invisible
            rptCivilReportOutput.Visible = False

            '-------------------------------------------------------------------
            'PANELUL 1
            '-------------------------------------------------------------------            

            cddlBirouExecutor.DataSource = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, "SELECT Name as Id, Name, activ FROM N_Executions_Offices NOLOCK ORDER BY activ DESC, Name")
            cddlBirouExecutor.DataTextField = "Name"
            cddlBirouExecutor.DataValueField = "id"
            cddlBirouExecutor.DataActiveField = "activ"
            cddlBirouExecutor.DataBind()

            ' Same name-as-id pattern: BindData compares the selected text with denumire in the
            ' title table.
            cddlDenumire.DataSource = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, "SELECT Name as Id, Name, activ FROM N_Executions_TitleName NOLOCK ORDER BY activ DESC, Name")
            cddlDenumire.DataTextField = "Name"
            cddlDenumire.DataValueField = "id"
            cddlDenumire.DataActiveField = "activ"
            cddlDenumire.DataBind()

            ' This list keeps a numeric id as its value, which BindData parses with Long.Parse.
            cddlTipStadiu.DataSource = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, "SELECT id, nume, activ FROM v_N_TipStadiuProcesual NOLOCK ORDER BY activ DESC, nume")
            cddlTipStadiu.DataTextField = "nume"
            cddlTipStadiu.DataValueField = "id"
            cddlTipStadiu.DataActiveField = "activ"
            cddlTipStadiu.DataBind()


        Catch ex As Exception
            '-- display error message ---
            mpMessage.ErrorMessage = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Switches to the report view only when BindData returns True. An exception from any query or
    ''' parse is shown in mpMessage and leaves the filter view unchanged.
    ''' </summary>
    Protected Sub btbGenerate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btbGenerate.Click

        Try

            If (BindData() = True) Then
                uxMainMenu.Visible = False
                dvPagetitle.Visible = False
                tblFilters.Visible = False
                rptCivilReportOutput.Visible = True
                uxMainMenu.Visible = False
                _ShowMenu = False
                tblHeader.Visible = True
            End If

        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only where it is attached as a repeater's ItemDataBound
    ''' handler. Header and footer items have no DataItem, so only Item and AlternatingItem are
    ''' handled. Payments come from the ExecutariCivilaPlati child view of the bound title row.
    ''' </summary>
    Protected Sub rptCivilReportTitlu_ItemDataBound(sender As System.Object, e As System.Web.UI.WebControls.RepeaterItemEventArgs)
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim rptPlati As Repeater = CType(e.Item.FindControl("rptCivilReportPlati"), Repeater)
            If (rptPlati IsNot Nothing) Then
                rptPlati.DataSource = CType(e.Item.DataItem, DataRowView).CreateChildView("ExecutariCivilaPlati")
                rptPlati.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Chooses between two title repeaters according to the detail row's modalitate_executare.
    ''' CBool throws on a DBNull value in that column. A repeater is bound only when the title child
    ''' view has rows; otherwise it stays unbound.
    ''' </summary>
    Protected Sub rptCivilReportOutputDetail_ItemDataBound(sender As System.Object, e As System.Web.UI.WebControls.RepeaterItemEventArgs)

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim mode As Boolean = CBool(CType(e.Item.DataItem, DataRowView)("modalitate_executare"))
            If (mode = False) Then
                Dim rptTitlu0 As Repeater = CType(e.Item.FindControl("rptCivilReportTitlu0"), Repeater)
                If (rptTitlu0 IsNot Nothing) Then
                    If CType(e.Item.DataItem, DataRowView).CreateChildView("ExecutariCivilaTitlu").Count > 0 Then
                        rptTitlu0.DataSource = CType(e.Item.DataItem, DataRowView).CreateChildView("ExecutariCivilaTitlu")
                        rptTitlu0.DataBind()
                    End If
                End If
            Else
                Dim rptTitlu1 As Repeater = CType(e.Item.FindControl("rptCivilReportTitlu1"), Repeater)
                If (rptTitlu1 IsNot Nothing) Then
                    If CType(e.Item.DataItem, DataRowView).CreateChildView("ExecutariCivilaTitlu").Count > 0 Then
                        rptTitlu1.DataSource = CType(e.Item.DataItem, DataRowView).CreateChildView("ExecutariCivilaTitlu")
                        rptTitlu1.DataBind()
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs once per master row and fills each nested repeater from that row's child view. A
    ''' repeater missing from the item template gives Nothing from FindControl and is skipped.
    ''' </summary>
    Protected Sub rptCivilReportOutput_ItemDataBound(sender As System.Object, e As System.Web.UI.WebControls.RepeaterItemEventArgs)
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            '1)
            Dim rptDetail As Repeater = CType(e.Item.FindControl("rptCivilReportOutputDetail"), Repeater)
            If (rptDetail IsNot Nothing) Then
                rptDetail.DataSource = CType(e.Item.DataItem, DataRowView).CreateChildView("ExecutariCivilaDetail")
                rptDetail.DataBind()
            End If

            '2)
            rptDetail = CType(e.Item.FindControl("rptCivilReportParte"), Repeater)
            If (rptDetail IsNot Nothing) Then
                rptDetail.DataSource = CType(e.Item.DataItem, DataRowView).CreateChildView("ExecutariCivilaParte")
                rptDetail.DataBind()
            End If

            rptDetail = CType(e.Item.FindControl("rptCivilReportTermeneJudecata"), Repeater)
            If (rptDetail IsNot Nothing) Then
                Dim termeneJudecata As DataView = CType(e.Item.DataItem, DataRowView).CreateChildView("ExecutariCivilaTermeneJudecata")
                ' The DataView sort decides display order here, newest hearing first, whatever
                ' order the query returned.
                termeneJudecata.Sort = "data DESC"
                rptDetail.DataSource = termeneJudecata
                rptDetail.DataBind()
            End If

            rptDetail = CType(e.Item.FindControl("rptCivilReportDocuments"), Repeater)
            If (rptDetail IsNot Nothing) Then
                rptDetail.DataSource = CType(e.Item.DataItem, DataRowView).CreateChildView("ExecutariCivilaDocuments")
                rptDetail.DataBind()
            End If

            rptDetail = CType(e.Item.FindControl("rptCivilReportTermene"), Repeater)
            If (rptDetail IsNot Nothing) Then
                Dim dvTermene As DataView = CType(e.Item.DataItem, DataRowView).CreateChildView("ExecutariCivilaTermene")
                ' Same newest-first ordering for hearings; the ORDER BY data in the query does not
                ' carry over to this child view.
                dvTermene.Sort = "data DESC"
                rptDetail.DataSource = dvTermene
                rptDetail.DataBind()
            End If

            rptDetail = CType(e.Item.FindControl("rptCivilReportCaideatac"), Repeater)
            If (rptDetail IsNot Nothing) Then
                rptDetail.DataSource = CType(e.Item.DataItem, DataRowView).CreateChildView("ExecutariCivilaCaiDeAtac")
                rptDetail.DataBind()
            End If

            rptDetail = CType(e.Item.FindControl("rptCivilReportCircuitExtern"), Repeater)
            If (rptDetail IsNot Nothing) Then
                rptDetail.DataSource = CType(e.Item.DataItem, DataRowView).CreateChildView("ExecutariCivilaCircuitIntern")
                rptDetail.DataBind()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Uses the composite relation, so the bound hearing row must carry both id_dosar and
    ''' id_sedinta.
    ''' </summary>
    Protected Sub rptCivilReportTermene_ItemDataBound(sender As System.Object, e As System.Web.UI.WebControls.RepeaterItemEventArgs)
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim rptDetail = CType(e.Item.FindControl("rptCivilReportTermeneSolutia"), Repeater)
            If (rptDetail IsNot Nothing) Then
                rptDetail.DataSource = CType(e.Item.DataItem, DataRowView).CreateChildView("ExecutariCivilaTermeneSolutia")
                rptDetail.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the filter view by visibility alone, without rebinding, since the hidden repeater
    ''' is not shown. _ShowMenu is not set back to True.
    ''' </summary>
    Protected Sub btnBack_Click(sender As System.Object, e As System.EventArgs)
        uxMainMenu.Visible = True
        dvPagetitle.Visible = True
        tblFilters.Visible = True
        rptCivilReportOutput.Visible = False
        uxMainMenu.Visible = True
        tblHeader.Visible = False
    End Sub

    ''' <summary>
    ''' Joins the non-empty emitdest values with ", ". Example: rows "A", "", "B" give "A, B". The
    ''' CASE picks the institution when it is non-empty and otherwise the name. The result is passed
    ''' through nuNULL before it is returned.
    ''' </summary>
    Protected Function GetEmitdest(ByVal id_document As Long) As String
        Dim emitdest As String = String.Empty
        Dim rd As SqlClient.SqlDataReader
        Dim sql As New CSQL_sql(Me)
        rd = sql.OpenAndGetReader("SELECT 'emitdest' = CASE WHEN IsNull(institutie,'') = '' THEN ISNull(denumire,'') ELSE IsNull(institutie,'') END FROM v_Document_Flux_Extern_Informatii_Complete NOLOCK where(id_document = " & id_document & ")")
        While rd.Read
            ' A separator is added only when text has already been collected and the current value
            ' is non-empty, so empty values never produce stray commas.
            If (String.IsNullOrEmpty(emitdest) = False AndAlso String.IsNullOrEmpty(rd("emitdest").ToString()) = False) Then
                emitdest = emitdest & ", "
                emitdest = emitdest & rd("emitdest").ToString()
            ElseIf String.IsNullOrEmpty(rd("emitdest").ToString()) = False Then
                emitdest = emitdest & rd("emitdest").ToString()
            End If
        End While
        rd.Close()
        Return nuNULL(emitdest)
    End Function

    'Verifica daca continutul unui tabel este NULL - Este un clon dupa CivilReports
    Protected Function nuNULL(ByVal continut As Object) As Object
        If Utilities.IsNullValue(continut) Then
            Return "&ndash;"
        End If
        Return continut
    End Function

End Class
