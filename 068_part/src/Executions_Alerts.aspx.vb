' Lists execution alerts in a grid and lets the user open one. Each load sets the page titles and
' rebinds the grid. The paging and sorting handlers also rebind it. The details button marks the
' alert read. It then either redirects to the linked execution (or to its procedure action) or
' shows the alert's message and system data on this page. GetSystemMessage relies on
' GetCaptioForSystemData swapping each data key for a display caption through its ByRef argument.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Caching
Imports System.Web.Security
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Utilities
Imports Microsoft.ApplicationBlocks.Data

Public Class Executions_Alerts
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Web Form Designer Generated Code "


    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
    Public Shadows ReadOnly Property Master() As ClientMasterPageForExecutions
        Get
            Return CType(MyBase.Master, ClientMasterPageForExecutions)
        End Get
    End Property

#End Region

#Region " Hidden inputs "

#End Region

#Region " Initialization and loading "

    ''' <summary>
    ''' Runs on every request, postbacks included, so the grid is already bound from the database
    ''' before any grid or button event handler runs.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        SetPageTitle(Resources.GlobalResources.Execution_Alerts)
        SetBrowserTitle(Resources.GlobalResources.Execution_Alerts)
        InitGrid()
    End Sub

    Private Sub InitGrid()
        ' Alerts belong to the current department, or have no execution at all (null or 0
        ' ExecutionID), so alerts without an execution appear for every department. Sorting on
        ' IsReaded first puts unread rows ahead of read ones, and newer dates come next.
        Dim strCommand As String = "SELECT     id_alert, ExecutionNumber, ExecutionNumberYear, Stage_Name, DossierNumarNational, HigherCourtDateReceived, Institution_Name, " & _
                                    "IsReaded, DateCreated, DateReaded, DateReceived, AlertStartDate, AlertType, Message, IsInternal, ExecutionID, Department_ID " & _
                                    "FROM v_Executions_Penal_Alerts_Grid " & _
                                    "WHERE Department_ID=@Department_ID OR ISNULL(ExecutionID,0)=0  " & _
                                    "ORDER BY IsReaded, DateReaded DESC, AlertStartDate DESC, DateCreated DESC"
        ' The department id goes in as a SQL parameter rather than being concatenated into the
        ' query text.
        CourtsGridView1.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, strCommand, New SqlParameter("@Department_ID", Utilities.Department_id))
        CourtsGridView1.DataBind()

    End Sub

    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
        Try
            InitGrid()
        Catch exc As Exception
            WriteErrorMessage(exc.Message)
        End Try
    End Sub

    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles CourtsGridView1.Sorting
        Try
            InitGrid()
        Catch exc As Exception
            WriteErrorMessage(exc.Message)
        End Try
    End Sub

    Protected Sub CourtsGridView1_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles CourtsGridView1.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow AndAlso e.Row.DataItem IsNot Nothing Then
            Dim strLink As String = ""
            Dim dr As DataRow = CType(e.Row.DataItem, DataRowView).Row
            ' Unread alerts have every cell bolded, while read alerts get a tinted row background
            ' instead.
            If (dr("IsReaded") Is Nothing) OrElse (Not dr("IsReaded")) Then
                For Each tc As TableCell In e.Row.Cells
                    tc.Style.Add("font-weight", "bold")
                Next
            Else
                e.Row.Style.Add("background-color", "#f5f7df")
            End If
            ' Centering applies to all data rows, whatever their read state.
            For Each tc As TableCell In e.Row.Cells
                tc.Style.Add("text-align", "center")
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns to the executions search page.
    ''' </summary>
    Protected Sub uxReturnBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxReturnBtn.Click
        Response.Redirect("~/Executions_CreateSearch.aspx")
    End Sub
    Protected Sub CourtsGridView1_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles CourtsGridView1.RowCommand
        If e.CommandName = "Navigate" Then
            Dim commandArgument As Object = e.CommandArgument
            Dim commandSource As Object = e.CommandSource
            Dim x As GridViewRow = CourtsGridView1.Rows(e.CommandArgument)
        End If
    End Sub

    Public Sub GridDetailsBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The argument is expected as "alertId|executionId". For example, "15|230" gives alert 15
        ' and execution 230. With "15|" the execution id stays 0, which leads to showing the
        ' details inline.
        Dim cmda As String = DirectCast(sender, Button).CommandArgument
        If cmda <> Nothing Then
            Dim id_alert As Long = cmda.Split("|")(0)
            Dim id_execution As Long
            If Not String.IsNullOrEmpty(cmda.Split("|")(1)) Then
                id_execution = cmda.Split("|")(1)
            End If
            Dim oAlert As New ExecutionAlert(id_alert)
            oAlert.Load()
            ' Navigation or inline display only happens when SetReadedState returns 0. Any other
            ' result leaves the page as it was bound in OnLoad.
            If oAlert.SetReadedState(True) = 0 Then
                If id_execution <> 0 Then
                    sql_temp = New CSQL(Me)
                    Dim isNcpp As Boolean = False
                    ' The IsNCPP flag picks which details page to open. If no row comes back,
                    ' isNcpp stays False and the plain page is used.
                    sql_temp.Open("select IsNCPP from v_Executions_Penal_FlatData (nolock) where id_execution = " & id_execution)
                    If Not sql_temp.EOF() Then
                        isNcpp = IIf(CInt(sql_temp.Da("IsNCPP")) = 0, False, True)
                    End If
                    ' For example, execution 230 with IsNCPP = 1 gives
                    ' "~\Executions_Details_ncpp.aspx?id_execution=230".
                    Dim redirectUrl As String = "~\Executions_Details" & IIf(isNcpp, "_ncpp", "") & ".aspx?id_execution=" & id_execution
                    'if this is procedure Alert, then redirect to the procedure
                    Select Case oAlert.AlertType
                        Case ExecutionAlertType.ProcedureAlert
                            Dim id_action As Long = 0
                            ' Procedure alerts carry the action id in SystemData. With "42" the
                            ' target becomes
                            ' Executions_Actions.aspx?id_execution=230&id_action=42. Unparsable or
                            ' empty data keeps the details URL.
                            If Not String.IsNullOrEmpty(oAlert.SystemData) AndAlso Long.TryParse(oAlert.SystemData, id_action) Then
                                redirectUrl = String.Format("Executions_Actions.aspx?id_execution={0}&id_action={1}", id_execution, id_action)
                            End If
                    End Select
                    ' Set before redirecting to either target. Redirect with True ends the current
                    ' request, so nothing after it runs.
                    Session("ExecutionsActionPageMode") = "NOEDIT"
                    Response.Redirect(redirectUrl, True)
                Else
                    ' Alerts with no execution are shown on this page. The grid is rebound
                    ' afterwards because OnLoad bound it before the alert was marked read, so the
                    ' row would otherwise still appear bold.
                    uxAlertDetailsSection.Visible = True
                    uxAlertDetailsCaption.Text = oAlert.Message
                    uxAlertDetailsData.Text = GetSystemMessage(oAlert)
                    InitGrid()
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Only suspect or victim identified alerts produce output; all other types return an empty
    ''' string. SystemData is split into "key=value" pairs on "|". For example,
    ''' "person_cnp=123|other=x" yields "CNP: 123&lt;br /&gt;", because keys without a caption are
    ''' skipped. Values are HTML-encoded, but captions come only from the fixed mapping.
    ''' </summary>
    Protected Function GetSystemMessage(ByRef alert As ExecutionAlert)
        Dim ret As String = String.Empty
        If alert.AlertType = ExecutionAlertType.SuspectPersonIdentfiedAlert Or alert.AlertType = ExecutionAlertType.VictimPersonIdentifiedAlert Then
            Dim sysDatas() As String = alert.SystemData.Split("|")
            For Each sysData As String In sysDatas
                Dim sysDataPart() As String = sysData.Split("=")
                Dim sysDataCaption As String = sysDataPart(0)
                If GetCaptioForSystemData(sysDataCaption) Then
                    ret += sysDataCaption
                    ret += ": "
                    ret += HttpUtility.HtmlEncode(sysDataPart(1))
                    ret += "<br />"
                End If
            Next

        End If
        Return ret
    End Function

    ''' <summary>
    ''' A known key is replaced in place with its display label and the function returns True. An
    ''' unknown key returns False and leaves the caption untouched.
    ''' </summary>
    Protected Function GetCaptioForSystemData(ByRef caption As String) As Boolean
        Select Case caption
            Case "evdet_institution_name"
                caption = "Instituţia"
                Return True
            Case "person_name"
                caption = "Prenume"
                Return True
            Case "person_surname"
                caption = "Nume"
                Return True
            Case "person_fathersname"
                caption = "Nume tata"
                Return True
            Case "person_mothersName"
                caption = "Nume mama"
                Return True
            Case "person_cnp"
                caption = "CNP"
                Return True
            Case "person_borndate"
                caption = "Data naşterii"
                Return True
        End Select
        Return False
    End Function

#End Region

End Class
