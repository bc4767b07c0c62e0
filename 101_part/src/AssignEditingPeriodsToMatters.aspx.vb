' The page shows and edits the number of days allowed for drafting a document for each combination
' of legal matter, procedural stage and main object. On the first request it fills the three
' combos from lookup views and binds the grid. Choosing a grid row copies that row's IDs and day
' count into the editing controls and records the IDs in hidden fields. The search button stores
' filters in a second set of hidden fields, which GridDatabind turns into WHERE conditions, so
' paging and sorting keep the current search. The modify button validates the input, calls a
' stored procedure and rebinds.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data

Public Class AssignEditingPeriodsToMatters
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents TopMenu1 As _controls_TopMenu
    ''' <summary>
    ''' These three hold the key of the row last chosen in the grid, and btnModifica_Click compares
    ''' them with the combos to stop the key from being changed.
    ''' </summary>
    Protected WithEvents hidMaterie As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hidStadiu As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hidObiect As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Search filters live here rather than in the combos, so choosing a row for editing does not
    ''' change what the grid is filtered by.
    ''' </summary>
    Protected WithEvents hidMaterieSearch As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hidStadiuSearch As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hidObiectSearch As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hidNrSearch As System.Web.UI.WebControls.HiddenField
    Protected WithEvents WcMessagePlaceholder1 As _controls_wcMessagePlaceholder
    Protected WithEvents ddlMaterie As _controls_wcCombo
    Protected WithEvents ddlStadiuProcesual As _controls_wcCombo
    Protected WithEvents ddlObiect As _controls_wcCombo
    Protected WithEvents txtInterRedactare As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnModifica As System.Web.UI.WebControls.Button
    Protected WithEvents btnCauta As System.Web.UI.WebControls.Button
    Protected WithEvents CourtsGridView1 As EcrisControl.CourtsGridView
    Protected WithEvents formRunatServer As System.Web.UI.HtmlControls.HtmlForm

#Region "local variables"
    Protected cb As CCombo
    Protected id_stadiuprocesual As Object
    Protected id_stadiuprocesual2 As Object
#End Region
    Protected Overloads ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property

    Protected Overloads ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

#Region "Page load"
    ''' <summary>
    ''' The security check runs on every request, but binding runs only on the first one, so
    ''' postbacks do not reset the user's selections.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The rights check its lost markup ran, as the menu's other pages make it.
        libSecurity_load() : libSecurity_check()
        If Not IsPostBack Then
            BindDLLs()
            GridDatabind()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Each lookup lists active entries first, then sorts by name, and each combo gets a default
    ''' item ahead of the bound rows.
    ''' </summary>
    Private Sub BindDLLs()

        ddlMaterie.ActiveColumnIsPresent = True
        ddlMaterie.AddDefaultItem = True
        ddlMaterie.BindWithSql("SELECT id, nume, activ FROM v_N_TipCategorieCaz WITH(NOLOCK) ORDER BY activ DESC, nume ASC", 0)

        ddlStadiuProcesual.ActiveColumnIsPresent = True
        ddlStadiuProcesual.AddDefaultItem = True
        ddlStadiuProcesual.BindWithSql("SELECT id, nume, activ FROM v_N_TipStadiuProcesual WITH(NOLOCK) ORDER BY activ DESC, nume ASC", 0)

        ddlObiect.ActiveColumnIsPresent = True
        ddlObiect.AddDefaultItem = True
        ddlObiect.BindWithSql("SELECT id_tipobiectdosar, denumire, activ FROM v_N_TipObiectDosar WITH(NOLOCK) ORDER BY activ DESC, denumire ASC", 0)

    End Sub

#Region "Grid RowCommand"
    Protected Sub CourtsGridView1_RowCommand(sender As Object, e As System.Web.UI.WebControls.GridViewCommandEventArgs)
        If e.CommandName = "SendButtonField" Then
            ' CommandArgument carries the row's index within the Rows collection of the current
            ' page, not within the whole result set.
            Dim currentrowIndex As Integer = Integer.Parse(e.CommandArgument.ToString())
            Dim row As GridViewRow = CourtsGridView1.Rows(currentrowIndex)
            ddlMaterie.combo.SelectedValue = CType(row.FindControl("lblGridMaterieId"), Label).Text
            ddlStadiuProcesual.combo.SelectedValue = CType(row.FindControl("lblGridStadiuId"), Label).Text
            ddlObiect.combo.SelectedValue = CType(row.FindControl("lblGridObiectId"), Label).Text
            txtInterRedactare.Text = CType(row.FindControl("lblNrZile"), Label).Text
            ' The hidden copies are taken after the combos are set, so they hold the exact values
            ' the combos accepted.
            hidMaterie.Value = ddlMaterie.combo.SelectedValue
            hidStadiu.Value = ddlStadiuProcesual.combo.SelectedValue
            hidObiect.Value = ddlObiect.combo.SelectedValue
        End If
    End Sub
#End Region

#Region "GridView - Paging"
    ''' <summary>
    ''' Re-runs the query with the filters kept in the hidden search fields, so the current search
    ''' survives a page change.
    ''' </summary>
    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        GridDatabind()
    End Sub
#End Region

#Region "GridView - Sorting"
    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        GridDatabind()
    End Sub
#End Region

#Region "GridView - Databind"
    ''' <summary>
    ''' The query is built from fixed text plus values that passed Integer.TryParse, and "WHERE 1=1"
    ''' lets every filter start with AND. For example, "3" in hidMaterieSearch and "15" in
    ''' hidNrSearch give "...WHERE 1=1  AND id=3 AND NoOfDays=15".
    ''' </summary>
    Private Sub GridDatabind()
        Dim strSQL As String
        Dim intSearch As Integer
        strSQL = String.Empty
        strSQL += "SELECT "
        strSQL += "   id,matter,TipStadiuProcesualId,Stadiu,TipObiectDosarID,Obiect,NoOfDays,activ "
        strSQL += "FROM dbo.v_PeriodOfTimeForEditing WHERE 1=1 "

        ' The matter filter is applied to the view's id column.
        If hidMaterieSearch.Value.Length > 0 AndAlso Integer.TryParse(hidMaterieSearch.Value, intSearch) Then
            strSQL += " AND id=" + intSearch.ToString()
        End If

        If hidStadiuSearch.Value.Length > 0 AndAlso Integer.TryParse(hidStadiuSearch.Value, intSearch) Then
            strSQL += " AND TipStadiuProcesualId=" + intSearch.ToString()
        End If

        If hidObiectSearch.Value.Length > 0 AndAlso Integer.TryParse(hidObiectSearch.Value, intSearch) Then
            strSQL += " AND TipObiectDosarID=" + intSearch.ToString()
        End If

        If hidNrSearch.Value.Length > 0 AndAlso Integer.TryParse(hidNrSearch.Value, intSearch) Then
            strSQL += " AND NoOfDays=" + intSearch.ToString()
        End If

        ' The final query text goes into session under dataSetExport, so any code that reads that
        ' key runs the same filtered query.
        Session("dataSetExport") = strSQL

        Dim ds As DataSet
        ds = SqlHelper.ExecuteDataset(connectionStr, CommandType.Text, strSQL)
        CourtsGridView1.DataSource = ds
        CourtsGridView1.DataBind()
    End Sub
#End Region

#Region "Button - Modifica"
    Protected Sub btnModifica_Click(sender As Object, e As EventArgs)
        Dim iReturn As Integer
        Dim intInterval As Integer = 0
        Dim intMaterie As Integer = 0
        Dim sqlParam() As SqlParameter

        'take here incoming values
        Try
            ' Any selected value that is not an integer ends here with a request to choose a
            ' matter.
            intMaterie = Integer.Parse(ddlMaterie.combo.SelectedValue)
        Catch ex As Exception
            WcMessagePlaceholder1.ErrorMessage = "Vă rugăm selectaţi materia!"
            Exit Sub
        End Try

        ' Only the day count may change: each combo must still hold the value copied from the
        ' chosen grid row, or the update is refused.
        If Not (hidMaterie.Value = ddlMaterie.combo.SelectedValue) Or Not (hidStadiu.Value = ddlStadiuProcesual.combo.SelectedValue) Or Not (hidObiect.Value = ddlObiect.combo.SelectedValue) Then
            WcMessagePlaceholder1.ErrorMessage = "Materia juridică, stadiul procesual şi obiectul principal nu pot fi modificate!"
            Exit Sub
        End If

        If txtInterRedactare.Text = String.Empty Then
            WcMessagePlaceholder1.ErrorMessage = "Vă rugăm selectaţi perioada legală pentru redactarea documentului!"
            Exit Sub
        End If

        Try
            intInterval = Integer.Parse(txtInterRedactare.Text)
            ' Values must fall between 1 and 60. "0" or "61" throws into the catch below, and text
            ' such as "abc" fails in Integer.Parse and shows the same message.
            If intInterval <= 0 Or intInterval > 60 Then
                Throw New Exception
            End If
        Catch ex As Exception
            WcMessagePlaceholder1.ErrorMessage = "Perioada trebuie să aibă valori între 1 şi 60 zile!"
            Exit Sub
        End Try

        ' ReDim with upper bound 4 gives five slots, indices 0 to 4, one for each procedure
        ' parameter.
        ReDim sqlParam(4)

        sqlParam(0) = New SqlParameter("@TipCategorieCazID", SqlDbType.Int)
        sqlParam(1) = New SqlParameter("@TipStadiuProcesualId", SqlDbType.Int)
        sqlParam(2) = New SqlParameter("@TipObiectDosarId", SqlDbType.Int)
        sqlParam(3) = New SqlParameter("@NoOfDays", SqlDbType.Int)
        ' This is an output parameter, and the procedure writes its error code into it.
        sqlParam(4) = New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
        sqlParam(0).Value = intMaterie
        sqlParam(1).Value = Integer.Parse(ddlStadiuProcesual.combo.SelectedValue)
        sqlParam(2).Value = Integer.Parse(ddlObiect.combo.SelectedValue)
        sqlParam(3).Value = intInterval

        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "N_TipCategorieCaz_Modifica", sqlParam)
        iReturn = Convert.ToInt32(sqlParam(4).Value)

        ' A positive code means the update failed. Zero or a negative value counts as success, and
        ' the grid is reloaded.
        If iReturn > 0 Then
            WcMessagePlaceholder1.ErrorMessage = "Eroare la modificarea perioadei legale de redactare!!"
            Exit Sub
        End If

        'reincarca datele
        GridDatabind()

    End Sub
#End Region

#Region "Button - Cauta"
    Protected Sub btnCauta_Click(sender As Object, e As EventArgs) Handles btnCauta.Click

        ' Only a value greater than 0 becomes a filter; anything else clears it. Integer.Parse
        ' throws if the selected value is not an integer.
        If Integer.Parse(ddlMaterie.combo.SelectedValue) > 0 Then
            hidMaterieSearch.Value = ddlMaterie.combo.SelectedValue
        Else
            hidMaterieSearch.Value = ""
        End If

        If Integer.Parse(ddlStadiuProcesual.combo.SelectedValue) > 0 Then
            hidStadiuSearch.Value = ddlStadiuProcesual.combo.SelectedValue
        Else
            hidStadiuSearch.Value = ""
        End If

        If Integer.Parse(ddlObiect.combo.SelectedValue) > 0 Then
            hidObiectSearch.Value = ddlObiect.combo.SelectedValue
        Else
            hidObiectSearch.Value = ""
        End If

        ' IsNumeric accepts forms such as "1.5", but GridDatabind's Integer.TryParse rejects them,
        ' so no day filter is applied in that case.
        If txtInterRedactare.Text.Trim.Length > 0 And IsNumeric(txtInterRedactare.Text) Then
            hidNrSearch.Value = txtInterRedactare.Text
        Else
            hidNrSearch.Value = ""
        End If

        ' Rebinding here applies the new filters immediately and also refreshes the query text
        ' kept in session.
        GridDatabind()
    End Sub
#End Region

End Class
