' Lists alerts about prior communications for the session's department, filtered by a judge
' dropdown and a panel dropdown. On the first request OnLoad fills both dropdowns from the
' database. On every request InitGrid calls the ComunicarePrealabilaAlerts stored procedure with
' the department, judge and panel ids and binds the result to the grid. Row binding shows unread
' alerts in bold and shades read ones. The details button handler marks an alert as read for the
' session user and then redirects to the communication page for its case and version.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Public Class Comunicari_Alerts
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    '''<summary>
    '''uxReturnBtn control.
    '''</summary>
    Protected WithEvents uxReturnBtn As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''mpMessage control.
    '''</summary>
    Protected WithEvents mpMessage As Global._controls_wcMessagePlaceholder

    '''<summary>
    '''errorLabel control.
    '''</summary>
    Protected WithEvents errorLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''id_presedinte control.
    '''</summary>
    Protected WithEvents id_presedinte As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''id_complet control.
    '''</summary>
    Protected WithEvents id_complet As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnSearch control.
    '''</summary>
    Protected WithEvents btnSearch As Global.ECRIS.Court.Controls.CourtButton

    '''<summary>
    '''CourtsGridView1 control.
    '''</summary>
    Protected WithEvents CourtsGridView1 As Global.EcrisControl.CourtsGridView

    '''<summary>
    '''SqlDataSource1 control.
    '''</summary>
    Protected WithEvents SqlDataSource1 As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''uxAlertDetailsCaption control.
    '''</summary>
    Protected WithEvents uxAlertDetailsCaption As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxAlertDetailsData control.
    '''</summary>
    Protected WithEvents uxAlertDetailsData As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''uxAlertDetailsSection control.
    '''</summary>
    Protected WithEvents uxAlertDetailsSection As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Gets a strongly typed representation of the Profile for the current ASP object.
    '''</summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Global.System.Web.HttpContext.Current.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''Gets a strongly typed representation of the ApplicationInstance for the current ASP page.
    '''</summary>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Global.System.Web.HttpContext.Current.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    '''<summary>
    '''Gets a strongly typed representation of the Master for the current ASP page.
    '''</summary>
    Public Overloads ReadOnly Property Master() As ClientMasterPageForExecutions
        Get
            Return CType(MyBase.Master, ClientMasterPageForExecutions)
        End Get
    End Property

    ''' <summary>
    ''' Dropdowns are bound only on the first request so postbacks keep the user's choice; the grid
    ''' is rebuilt on every request from whatever the dropdowns currently hold.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)
        If Not Page.IsPostBack Then
            ' The synthetic row with id 0 gets id_functie 100 so that the descending sort puts it
            ' ahead of rows with lower function ids. Real rows are active staff who sit on a
            ' panel, or who have function 1 or 2 and a configuration entry for the session
            ' department.
            str_sql = "SELECT 0 as id_personal, 'Toti judecatorii' as persoana, 100 As id_functie " &
                      "UNION ALL SELECT distinct id_personal,(functie + ' - ' + nume + ' ' + prenume) as persoana, id_functie " &
                      "FROM v_Personal_Informatii_Complete pic with(NOLOCK) WHERE activ=1 AND (in_complet = 1 or (id_functie in (1,2) and exists(select 1 from Local_Personal_Cfg nolock where id_personal=pic.id_personal and id_departament = @id_departament))) " &
                      "ORDER by id_functie desc, persoana"
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, str_sql, New SqlParameter("@id_departament", Session("id_departament")))
            id_presedinte.DataSource = ds
            id_presedinte.DataValueField = "id_personal"
            id_presedinte.DataTextField = "persoana"
            ' The current user is preselected only when their id is among the returned rows,
            ' because a SelectedValue missing from the bound items makes DataBind throw.
            If ds.Tables(0).Select("id_personal=" & Session("id_user")).Length > 0 Then
                id_presedinte.SelectedValue = Session("id_user")
            End If
            id_presedinte.DataBind()

            ' The leading space in the "all panels" label makes ORDER BY nume sort it before the
            ' real panel names. UNION also removes duplicate rows.
            str_sql = "SELECT 0 as id_complet, ' Toate completele' as nume " &
                      "UNION SELECT id_complet, nume FROM v_Complet NOLOCK WHERE id_departament = @id_departament ORDER BY nume"
            ds = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, str_sql, New SqlParameter("@id_departament", Session("id_departament")))
            id_complet.DataSource = ds
            id_complet.DataValueField = "id_complet"
            id_complet.DataTextField = "nume"
            id_complet.DataBind()
        End If
        SetPageTitle("Alerte comunicări")
        SetBrowserTitle("Alerte comunicări")
        ' This runs before postback event handlers, so on a search postback the grid is queried
        ' here and again in btnSearch_Click.
        InitGrid()
    End Sub

    ''' <summary>
    ''' Makes the grid visible and rebinds it; any exception text goes to the message placeholder
    ''' instead of propagating.
    ''' </summary>
    Protected Sub btnSearch_Click(sender As Object, e As EventArgs)
        Try
            CourtsGridView1.Visible = True
            InitGrid()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Passes 0 for the judge or the panel when nothing is selected or the "all" row (value "0") is
    ''' chosen. For example, a selected value of "17" becomes 17, while "" or "0" becomes 0. How 0
    ''' is interpreted is up to the stored procedure.
    ''' </summary>
    Private Sub InitGrid()
        Dim sql As String = "ComunicarePrealabilaAlerts"

        ' The upper bound 2 gives three slots: department, judge and panel.
        Dim cmdParams(2) As SqlParameter
        cmdParams(0) = New SqlParameter("@DepartamentId", Convert.ToInt32(Session("id_departament")))

        Dim judecatorId As Object = id_presedinte.SelectedValue
        ' Because this uses And rather than AndAlso, both tests always run, which is harmless for
        ' string comparisons.
        If Not String.IsNullOrEmpty(judecatorId) And judecatorId <> "0" Then
            cmdParams(1) = New SqlParameter("@JudecatorId", Convert.ToInt32(judecatorId))
        Else
            cmdParams(1) = New SqlParameter("@JudecatorId", 0)
        End If

        Dim completId As Object = id_complet.SelectedValue
        If Not String.IsNullOrEmpty(completId) And completId <> "0" Then
            cmdParams(2) = New SqlParameter("@CompletId", Convert.ToInt32(completId))
        Else
            cmdParams(2) = New SqlParameter("@CompletId", 0)
        End If

        ' The returned DataSet is bound directly, so the grid shows its first table, including the
        ' IsReaded column that RowDataBound reads.
        CourtsGridView1.DataSource = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.StoredProcedure, sql, cmdParams)
        CourtsGridView1.DataBind()
    End Sub

    ''' <summary>
    ''' Rebinds from a fresh query; failures are reported through WriteErrorMessage rather than the
    ''' message placeholder.
    ''' </summary>
    Protected Sub CourtsGridView1_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
        Try
            InitGrid()
        Catch ex As Exception
            WriteErrorMessage(ex.Message)
        End Try
    End Sub

    Protected Sub CourtsGridView1_Sorting(sender As Object, e As GridViewSortEventArgs) Handles CourtsGridView1.Sorting
        Try
            InitGrid()
        Catch ex As Exception
            WriteErrorMessage(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Converts DBNull to Nothing so callers can test a column with Is Nothing.
    ''' </summary>
    Protected Function SetCorrectValue(ByVal data As Object) As Object
        If TypeOf data Is DBNull Then
            Return Nothing
        Else
            Return data
        End If
    End Function

    Protected Sub CourtsGridView1_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles CourtsGridView1.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow AndAlso e.Row.DataItem IsNot Nothing Then
            Dim sText As String = ""
            Dim dr As DataRow = CType(e.Row.DataItem, DataRowView).Row

            ' A null or False IsReaded counts as unread and makes every cell bold, while True
            ' shades the whole row. Not is applied to the Object value through late binding, so
            ' the column must hold a Boolean-convertible value.
            Dim Readed As Object = SetCorrectValue(dr("IsReaded"))
            If Readed Is Nothing OrElse Not Readed Then
                For Each cell As TableCell In e.Row.Cells
                    cell.Style.Add("font-weight", "bold")
                Next
            Else
                e.Row.Style.Add("background-color", "#f5f7df")
            End If

            ' Centering applies to every data row, read or unread.
            For Each cell As TableCell In e.Row.Cells
                cell.Style.Add("text-align", "center")
            Next
        End If
    End Sub


    ''' <summary>
    ''' Leaves the page for the main page without saving anything.
    ''' </summary>
    Protected Sub uxReturnBtn_Click(sender As Object, e As EventArgs) Handles uxReturnBtn.Click
        Response.Redirect("~/Main.aspx")
    End Sub

    ''' <summary>
    ''' Expects a CommandArgument of the form "idComunicare|idDosar|idVersiune", with at least three
    ''' parts. For example, "42|1001|3" yields 42, 1001 and 3, and "42||" leaves the case and
    ''' version ids at 0.
    ''' </summary>
    Public Sub GridDetailsBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim button As Button = CType(sender, Button)
        Dim commandArgument As String = button.CommandArgument

        ' In VB, comparing a String with Nothing treats Nothing as "", so an empty argument is
        ' skipped too.
        If commandArgument <> Nothing Then
            Dim idComunicare As Long = commandArgument.Split("|"c)(0)
            Dim idDosarP As Long
            If (Not String.IsNullOrEmpty(commandArgument.Split("|"c)(1))) Then
                idDosarP = commandArgument.Split("|"c)(1)
            End If

            Dim idVersiune As Long
            If (Not String.IsNullOrEmpty(commandArgument.Split("|"c)(2))) Then
                idVersiune = commandArgument.Split("|"c)(2)
            End If

            ' Marks the communication as read for the session user; the procedure's return value
            ' is read back through RetVal.
            cmd = New CStoredProc(Page)
            cmd.ProcName = "ComunicarePrealabilaUpdateReaded"
            cmd.AddParam("RetVal", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamReturnValue)
            cmd.AddParam("id_comunicare_prealabila", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)
            cmd.Param("id_comunicare_prealabila") = idComunicare
            cmd.AddParam("JudecatorId", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput)
            cmd.Param("JudecatorId") = Convert.ToInt32(Session("id_user"))
            cmd.Run()
            ' Any non-zero return code keeps the user on this page and appends the code to the
            ' error text.
            If CStr(cmd.Param("RetVal")) <> "0" Then
                errorLabel.Text = "Eroare la crearea comunicării." & cmd.Param("RetVal")
            Else
                ' Acum procedam la deschidera Comunicarii create pentru Comunicare
                Dim redirUrl As String = String.Format("dosar_comunicarep_creare.aspx?id_dosar={0}&id_versiune={1}&ts={2}", idDosarP, idVersiune, DateTime.Now.Ticks)
                ' The ts tick value makes each redirect URL distinct. Passing True ends the
                ' current response immediately, so nothing after this line runs.
                Response.Redirect(redirUrl, True)
            End If
        End If
    End Sub


End Class
