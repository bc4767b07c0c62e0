' Maintains the rows of v_L_Sala through a grid and an edit form. On the first load the department
' combo and the grid are filled, and selecting a grid row copies its values into the form and
' enables the modify and delete buttons. Page_Load copies every posted form value into private
' fields and then blanks the form. The add, modify and delete handlers run after Load, so they
' read those fields rather than the controls. All three call the same stored procedure with an
' action letter, turn its output error code into a message and rebind the grid.
Imports EcrisControl.GridExportExcel
Imports EcrisControl.GridExportUtil
Imports ECRIS.Court.Controls
Imports System.Web.UI.WebControls
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data


Public Class AdminSala
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    '''<summary>
    '''TopMenu1 control.
    '''</summary>
    Protected WithEvents TopMenu1 As Global._controls_TopMenu

    '''<summary>
    '''WcMessagePlaceholder1 control.
    '''</summary>
    Protected WithEvents WcMessagePlaceholder1 As Global._controls_wcMessagePlaceholder

    '''<summary>
    '''hfSalaID control.
    '''</summary>
    Protected WithEvents hfSalaID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtNume control.
    '''</summary>
    Protected WithEvents txtNume As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WcComboDepartment control.
    '''</summary>
    Protected WithEvents WcComboDepartment As Global._controls_wcCombo

    '''<summary>
    '''txtSalaNumber control.
    '''</summary>
    Protected WithEvents txtSalaNumber As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkActiv control.
    '''</summary>
    Protected WithEvents chkActiv As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''btnModifica control.
    '''</summary>
    Protected WithEvents btnModifica As Global.ECRIS.Court.Controls.CourtButton

    '''<summary>
    '''btnAdauga control.
    '''</summary>
    Protected WithEvents btnAdauga As Global.ECRIS.Court.Controls.CourtButton

    '''<summary>
    '''btnSterge control.
    '''</summary>
    Protected WithEvents btnSterge As Global.ECRIS.Court.Controls.CourtButton

    '''<summary>
    '''CourtsGridView1 control.
    '''</summary>
    Protected WithEvents CourtsGridView1 As Global.EcrisControl.CourtsGridView

    '''<summary>
    '''formRunatServer control.
    '''</summary>
    Protected WithEvents formRunatServer As Global.System.Web.UI.HtmlControls.HtmlForm


    ''' <summary>
    ''' Posted form values are captured here by Page_Load before the controls are cleared, and the
    ''' button handlers read only these.
    ''' </summary>
    Private _LocaltxtNumeText As String = String.Empty
    Private _LocaltxtSalaID As String = String.Empty
    Private _LocalchkActiv As Boolean = False
    Private _LocalDepartmentID As String = String.Empty
    Private _LocalSalaNumber As String = String.Empty


    Dim zile_start, zile_stop, eroare

    '''<summary>
    '''Profile property.
    '''</summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' The capture must come before the clearing, because every click handler runs after Load and
    ''' would otherwise see empty controls.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The administration's check and log of the request, as its lost markup made them.
        str_date = GetDataAsStringForLogInfo() : LoadAdminSecurity() : CheckAdminSecurity()

        'Reinitializam chenarele de pe ecran

        _LocaltxtNumeText = txtNume.Text
        txtNume.Text = ""
        _LocaltxtSalaID = hfSalaID.Value
        hfSalaID.Value = ""
        _LocalchkActiv = chkActiv.Checked
        _LocalDepartmentID = WcComboDepartment.combo.SelectedValue
        _LocalSalaNumber = txtSalaNumber.Text
        txtSalaNumber.Text = ""
        ' Active is the default for a new entry, and RowCommand overwrites it when a row is
        ' selected.
        chkActiv.Checked = True

        ' Modify and delete start disabled on every request and only RowCommand enables them, so
        ' after any button action the form is back in add mode.
        btnModifica.Enabled = False
        btnAdauga.Enabled = True
        btnSterge.Enabled = False

        ' This is cleared on each request and set again only when GridDatabind runs later in the
        ' same request.
        Session("dataSetExport") = Nothing

        ' On postback the combo and grid are not queried here, and only the handlers rebind the
        ' grid.
        If IsPostBack Then

            Return
        End If

        ' RowCommand falls back to index 0 for rows without a department.
        WcComboDepartment.AddDefaultItem = True
        WcComboDepartment.BindWithSql("SELECT id_departament, nume FROM [v_Departament]", Nothing)

        Me.GridDatabind()

    End Sub

    ''' <summary>
    ''' Fills the edit form from the clicked row; the values reach the database only on a later
    ''' postback, through Page_Load's captured fields.
    ''' </summary>
    Protected Sub CourtsGridView1_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs)
        Dim rowSelected As GridViewRow
        Dim nIndex As Integer

        Try
            ' Pager clicks carry a pager argument rather than a row index, so this handler ignores
            ' them.
            If e.CommandName = "Page" Then Return
            ' Any other command must carry a row index within the current page, and a non-numeric
            ' or out-of-range argument ends the handler without touching the form.
            nIndex = CType(e.CommandArgument.ToString(), Integer)
            rowSelected = CourtsGridView1.Rows(Integer.Parse(e.CommandArgument.ToString()))

        Catch ex As Exception

            Return
        End Try

        ' The first data key is the row's id. It rides in the hidden field until the next
        ' postback, where Page_Load moves it into _LocaltxtSalaID.
        hfSalaID.Value = CType(CourtsGridView1.DataKeys(nIndex).Values(0), String)
        ' Bound cell text is HTML-encoded, so it is decoded before going back into the text boxes;
        ' cell 0 is the name and cell 1 the number.
        txtNume.Text = Server.HtmlDecode(rowSelected.Cells(0).Text())
        txtSalaNumber.Text = Server.HtmlDecode(rowSelected.Cells(1).Text())

        If CType(rowSelected.FindControl("lblDepartmentId"), Label).Text = "" Then
            WcComboDepartment.combo.SelectedIndex = 0
        Else
            WcComboDepartment.combo.SelectedValue = CType(rowSelected.FindControl("lblDepartmentId"), Label).Text
        End If

        ' Cell 3 holds activ, and only the exact text 1 checks the box.
        If Server.HtmlDecode(rowSelected.Cells(3).Text()) = "1" Then
            chkActiv.Checked = True
        Else
            chkActiv.Checked = False
        End If

        'De aici se deblocheaza butoanele Modifica si Sterge

        btnModifica.Enabled = True
        btnSterge.Enabled = True


    End Sub

    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Me.GridDatabind()
    End Sub

    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Me.GridDatabind()
    End Sub

    ''' <summary>
    ''' Reruns the full query on every call and binds the whole result.
    ''' </summary>
    Private Sub GridDatabind()

        Dim SqlSelect As String = String.Empty

        SqlSelect = "select SalaId, v_L_Sala.nume as SalaNume, activ, DepartmentId, v_Departament.nume as DepartmentNume, SalaNumber "

        SqlSelect = SqlSelect + "from v_L_Sala "
        ' The left outer join keeps rows whose DepartmentID matches no department, leaving
        ' DepartmentNume null for them.
        SqlSelect = SqlSelect + "left outer join v_Departament on v_Departament.id_departament = v_L_Sala.DepartmentID "

        ' The session keeps the query text, not the data, under the export key.
        Session("dataSetExport") = SqlSelect
        Dim ds As New DataSet()

        Dim sqlTables() As String = New String() {"dsSala"}
        SqlHelper.FillDataset(connectionStr, CommandType.Text, SqlSelect, ds, sqlTables)

        CourtsGridView1.DataSource = ds
        CourtsGridView1.DataBind()

    End Sub

    ''' <summary>
    ''' Updates the row selected on an earlier request, using the values captured by Page_Load.
    ''' </summary>
    Protected Sub btnModifica_Click(ByVal sender As Object, ByVal e As System.EventArgs)


        ViewState("actiune") = "modifica"

        ' A name that is empty or only spaces ends the handler silently, with no message, no
        ' database call and no rebind.
        If Trim(_LocaltxtNumeText).Equals(String.Empty) Then

            Return

        End If

        ' VB array bounds are upper bounds, so this holds seven parameters. SalaId is parsed from
        ' the captured hidden field, so a row must have been selected, and an empty value throws.
        Dim sqlParameters(6) As SqlParameter

        sqlParameters(0) = New SqlParameter("@SalaId", SqlDbType.Int, 4)
        sqlParameters(1) = New SqlParameter("@nume", SqlDbType.VarChar, 50)
        sqlParameters(2) = New SqlParameter("@activ", SqlDbType.TinyInt)

        sqlParameters(3) = New SqlParameter("@DepartmentId", SqlDbType.Int, 4)
        sqlParameters(4) = New SqlParameter("@SalaNumber", SqlDbType.VarChar, 50)

        sqlParameters(5) = New SqlParameter("@actiune", SqlDbType.Char)

        ' output parameters
        sqlParameters(6) = New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)

        'intput
        sqlParameters(0).Value = Int32.Parse(_LocaltxtSalaID)
        sqlParameters(1).Value = Trim(_LocaltxtNumeText)
        sqlParameters(2).Value = IIf(_LocalchkActiv, 1, 0)

        ' IIf evaluates both branches, so CInt runs every time. The text 0 sends NULL, 12 sends
        ' 12, and non-numeric text throws.
        sqlParameters(3).Value = IIf(_LocalDepartmentID.Equals("0"), System.DBNull.Value, CInt(_LocalDepartmentID))
        sqlParameters(4).Value = _LocalSalaNumber

        ' The three handlers differ in this letter: A in add, M here and S in delete.
        sqlParameters(5).Value = "M"

        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "L_Sala_AdaugaModificaSterge", sqlParameters)

        'Output
        Dim iErrorCode As Integer = Convert.ToInt32(sqlParameters(6).Value)

        ' A code of -1 shows the input-parameter message. A positive code shows the generic
        ' message with the code appended, so 3 gives the message followed by 3, and zero or other
        ' negatives show nothing.
        If iErrorCode = -1 Then
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Input_parameters_are_not_correct_Sala
        Else
            If iErrorCode > 0 Then
                WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Data_modify_error_Sala_AdaugaModificaSterge + iErrorCode.ToString
            End If
        End If

        ' Rebinding also sets the export session entry again after Page_Load cleared it.
        Me.GridDatabind()
    End Sub


    ''' <summary>
    ''' Follows the modify flow but sends no id: the same name check, action A and the same
    ''' error-code handling.
    ''' </summary>
    Protected Sub btnAdauga_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ViewState("actiune") = "adauga"

        If Trim(_LocaltxtNumeText).Equals(String.Empty) Then

            Return

        End If

        ' The parameter order differs from modify, but the stored procedure call binds
        ' SqlParameters by name.
        Dim sqlParameters(5) As SqlParameter

        sqlParameters(0) = New SqlParameter("@nume", SqlDbType.VarChar, 50)
        sqlParameters(1) = New SqlParameter("@activ", SqlDbType.TinyInt)
        sqlParameters(2) = New SqlParameter("@DepartmentId", SqlDbType.Int, 4)
        sqlParameters(3) = New SqlParameter("@SalaNumber", SqlDbType.VarChar, 50)
        sqlParameters(4) = New SqlParameter("@actiune", SqlDbType.Char)

        ' output parameters
        sqlParameters(5) = New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)

        'intput
        sqlParameters(0).Value = Trim(_LocaltxtNumeText)
        sqlParameters(1).Value = IIf(_LocalchkActiv, 1, 0)

        sqlParameters(2).Value = IIf(_LocalDepartmentID.Equals("0"), System.DBNull.Value, CInt(_LocalDepartmentID))
        sqlParameters(3).Value = _LocalSalaNumber

        sqlParameters(4).Value = "A"

        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "L_Sala_AdaugaModificaSterge", sqlParameters)

        'Output
        Dim iErrorCode As Integer = Convert.ToInt32(sqlParameters(5).Value)

        If iErrorCode = -1 Then
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Input_parameters_are_not_correct_Sala
        Else
            If iErrorCode > 0 Then
                WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Data_modify_error_Sala_AdaugaModificaSterge + iErrorCode.ToString
            End If
        End If

        Me.GridDatabind()
    End Sub

    ''' <summary>
    ''' Deletes by id alone and does no name check. Int32.Parse throws unless the previous request
    ''' left an id in the hidden field.
    ''' </summary>
    Protected Sub btnSterge_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ViewState("actiune") = "sterge"

        Dim sqlParameters(2) As SqlParameter

        sqlParameters(0) = New SqlParameter("@SalaId", SqlDbType.Int, 4)
        sqlParameters(1) = New SqlParameter("@actiune", SqlDbType.Char)
        sqlParameters(2) = New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)

        sqlParameters(0).Value = Int32.Parse(_LocaltxtSalaID)
        sqlParameters(1).Value = "S"

        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "L_Sala_AdaugaModificaSterge", sqlParameters)

        'Output
        Dim iErrorCode As Integer = Convert.ToInt32(sqlParameters(2).Value)

        ' Uses the same mapping as the other handlers: -1 gives the input message, a positive code
        ' gives the generic message plus the code, and anything else is silent.
        If iErrorCode = -1 Then
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Input_parameters_are_not_correct_Sala
        Else
            If iErrorCode > 0 Then
                WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Data_modify_error_Sala_AdaugaModificaSterge + iErrorCode.ToString
            End If
        End If

        Me.GridDatabind()
    End Sub

End Class
