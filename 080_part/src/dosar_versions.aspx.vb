' Lists the version history for the case number resolved on each load, binding the grid on first
' load, after the session flags a changed id, and on every paging or sorting event.
Option Explicit On

Partial Class DosarVersions
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        WcMessagePlaceholder1.ClearMessage()
        Nr = New CNrDosar(Me)
        id_dosar = Nr.OutParam()
        sessionParameters.id_dosar = id_dosar
        litTitle.Text = Nr.GetLink(Resources.GlobalResources.General_Versions)
        ' A postback with an unchanged id skips the query and the rebinding.
        If IsPostBack And Not sessionParameters.id_dosarChanged Then
        Else
            GridDatabind()
        End If
    End Sub

    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
        GridDatabind()
    End Sub

    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As Web.UI.WebControls.GridViewSortEventArgs) Handles CourtsGridView1.Sorting
        GridDatabind()
    End Sub

    Private Sub GridDatabind()
        ' Converting through Int64 makes a non-numeric id throw before it reaches the SQL text.
        Dim idDosar As String = System.Convert.ToInt64(id_dosar).ToString(System.Globalization.CultureInfo.InvariantCulture)
        ' Selects rows sharing the first-version number of one history row where this id is the
        ' source or the destination.
        Dim where As String = " national_no_firstversion = (select top 1 national_no_firstversion from Version_History where id_dosar_src = " & _
        idDosar & " OR id_dosar_dst = " & idDosar & ")"
        CourtsGridView1.DataSource = VersionsUtilities.GetVersionHistory(ConnectionString, where)
        CourtsGridView1.DataBind()
    End Sub

End Class
