' Builds a per-user dashboard page from the current session's user and department. Page_Load first
' caches two insolvency settings from MasterConfigController into Session when they are missing.
' It can then forward the request to the insolvency application, and it fills the alert, document
' and latest-dossier counters with single-value queries. Last, it binds two grids of recent
' records. The forward reads url_app_insolventa from Session, so the caching step must run before
' it. GridView_RowCreated and GetRepartizareFlag only shape how grid headers and cells are
' displayed.
Imports ECRIS.Court
Imports ECRIS.Court.DBUtils
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data


''' <summary>
''' IRequiresSessionState gives the page read and write access to Session, which every query below
''' reads for id_user and id_departament.
''' </summary>
Public Class Main
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents messagesPlaceHolder As Global._controls_wcMessagePlaceholder
    Protected WithEvents uxAlertsCountLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxAlertsCount As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents ltrDocumentsToBeEdited As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents ltrDocumentsDelayed As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents LatestDossierID As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents GridView1 As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents GridView2 As Global.System.Web.UI.WebControls.GridView

    ''' <summary>
    ''' Holds the "controlvar" request parameter read on each load; only the value 1 has an effect,
    ''' and only in insolvency mode.
    ''' </summary>
    Protected control_var As Integer
    Protected dosarVersionList As New Dictionary(Of String, String)

    ''' <summary>
    ''' Exposes the request's profile cast to the default profile type.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property  'Profile

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        control_var = Me.GetParamValueAsInt("controlvar")

        Dim crisData As ECRIS.Court.BusinessLogic.MasterConfigController = New ECRIS.Court.BusinessLogic.MasterConfigController

        ' Each value is loaded from configuration once per session, and later requests reuse the
        ' Session copy.
        If String.IsNullOrEmpty(Session("url_app_insolventa")) Then
            Session("url_app_insolventa") = crisData.GetParameters("url_app_insolventa").Valoare_str
        End If

        If String.IsNullOrEmpty(Session("sectie_insolventa")) Then
            Session("sectie_insolventa") = crisData.GetParameters("sectie_insolventa").Valoare_int
        End If

        If Utilities.IsInsolvency Then
            If control_var = 1 Then
                ' Every value is URL-encoded so that an "&" or "=" inside it cannot split the
                ' key=value pairs. The target is the cached base URL plus "/test.aspx".
                postVars("id_dosar=" & Server.UrlEncode(GetParamValue("id_dosar")) & "&id_user=" & Server.UrlEncode(CStr(Session("id_user"))) & "&id_sesiune=" & Server.UrlEncode(CStr(Session("id_sesiune"))) & "&id_departament=" & Server.UrlEncode(CStr(Session("id_departament"))), Session("url_app_insolventa") & "/" & "test.aspx")
            End If
        End If

        ' The stored procedure receives the department and the judge, both converted to integers
        ' from Session.
        Dim sparams(1) As SqlParameter
        sparams(0) = New SqlParameter("@DepartamentId", Convert.ToInt32(Session("id_departament")))
        sparams(1) = New SqlParameter("@JudecatorId", Convert.ToInt32(Session("id_user")))
        ' ExecuteScalar returns the first column of the first row as an Object, which is shown as
        ' text and then compared numerically.
        Dim count = SqlHelper.ExecuteScalar(connectionStr, CommandType.StoredProcedure, "ComunicarePrealabilaAlertsCount", sparams)
        uxAlertsCount.Text = count

        ' Example: a count of 3 makes the label bold and red, while 0 leaves its default style.
        If count > 0 Then
            uxAlertsCountLabel.Font.Bold = True
            uxAlertsCountLabel.ForeColor = Drawing.Color.Red
        End If

        ' The two views are cross-joined and the rows are ordered by year, then national number. The text is
        ' numar_national/v.id/an, e.g. 123, 45 and an → "123/45/an".
        LatestDossierID.Text = SqlHelper.ExecuteScalar(connectionStr, CommandType.Text, "SELECT TOP 1 CAST(d.numar_national as varchar) + '/' + CAST(v.id as varchar) + '/' + CAST(d.an as varchar) as ultimul_numar_national " & _
                                        "FROM v_Dosar_Registru_Unic d,v_Institutie_Curenta v " & _
                                        "ORDER BY an DESC, d.numar_national DESC", New SqlParameter())

        ' Both counters filter on the current user. The second also requires RemainingDays < 0, so
        ' it counts a subset of the first; for example, 5 pending documents with 2 overdue show 5
        ' and 2.
        ltrDocumentsToBeEdited.Text = SqlHelper.ExecuteScalar(connectionStr, CommandType.Text, "SELECT Count(*) FROM v_Document_PendingLegalEditTimes WHERE id_personal_redactare = @id_personal", New SqlParameter("@id_personal", Session("id_user")))
        ltrDocumentsDelayed.Text = SqlHelper.ExecuteScalar(connectionStr, CommandType.Text, "SELECT Count(*) FROM v_Document_PendingLegalEditTimes WHERE id_personal_redactare = @id_personal AND RemainingDays < 0", New SqlParameter("@id_personal", Session("id_user")))

        ' A "department_changed=1" parameter in the request shows an error message. Loading then
        ' continues as normal.
        If Me.GetParamValueAsInt("department_changed") = 1 Then
            messagesPlaceHolder.ErrorMessage = Resources.GlobalResources.Cannot_reload_after_department_change
        End If

        ' The grids are rebound on every load, postbacks included.
        BindGrigView1()
        BindGrigView2()
    End Sub

    Sub BindGrigView1()
        ' Returns the department's 20 newest dossiers by date, with equal dates ordered by
        ' descending id_dosar.
        Dim sqlStr As String = "SELECT TOP 20  [id_dosar], [numar_national], [numar_chr], [data], [tipstadiuprocesual], [obiect], [obiectdosar], [completare_obiectdosar] " _
        & "FROM [v_Dosar_Lista] DL WHERE ([id_departament] = @id_departament) ORDER BY [data] DESC, [id_dosar] DESC"
        Dim sparams(0) As SqlParameter
        sparams(0) = New SqlParameter("@id_departament", Session("id_departament"))
        Dim p_set As DataSet = SqlHelper.ExecuteDataset(connectionStr, CommandType.Text, sqlStr, sparams)
        GridView1.DataSource = p_set
        GridView1.DataBind()
    End Sub

    Sub BindGrigView2()
        ' Sorting uses data_inregistrare, a column that is not in the select list, so the newest
        ' registrations appear first.
        Dim sqlStr As String = "SELECT TOP 20 [id_dosar], [numar_national], [numar_chr], [data], [repartizat_automat], [complet] " _
            & "FROM [v_Sedinta_Dosar_Pagina_Principala] DL WHERE ([id_departament] = @id_departament) ORDER BY [data_inregistrare] DESC"
        Dim sparams(0) As SqlParameter
        sparams(0) = New SqlParameter("@id_departament", Session("id_departament"))
        Dim p_set As DataSet = SqlHelper.ExecuteDataset(connectionStr, CommandType.Text, sqlStr, sparams)
        GridView2.DataSource = p_set
        GridView2.DataBind()
    End Sub

    Public Sub GridView_RowCreated(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs)
        ' Only header rows get sort arrows, and data and footer rows return at once.
        If e.Row Is Nothing OrElse e.Row.RowType <> DataControlRowType.Header Then
            Return
        End If
        For Each cell As TableCell In e.Row.Cells
            If cell.HasControls Then
                ' The first control of each header cell is taken as the sort LinkButton, whose
                ' CommandArgument holds the column's sort expression.
                Dim lnkbtn As LinkButton = DirectCast(cell.Controls(0), LinkButton)
                If lnkbtn IsNot Nothing Then
                    Dim arrow As System.Web.UI.WebControls.Image = New Image()
                    ' Each sortable column starts with the neutral arrow. Only the column that
                    ' matches the grid's current SortExpression gets an ascending or descending
                    ' arrow.
                    arrow.ImageUrl = "~/imagesNEW/arrow_even.gif"
                    If (sender.SortExpression = lnkbtn.CommandArgument) Then
                        If (sender.SortDirection = SortDirection.Ascending) Then
                            arrow.ImageUrl = "~/imagesNEW/arrow_ascending.gif"
                        Else
                            arrow.ImageUrl = "~/imagesNEW/arrow_descending.gif"
                        End If
                    End If
                    cell.Controls.Add(arrow)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Turns a boolean into inline HTML, with green "DA" for True and red "NU" for False.
    ''' </summary>
    Protected Function GetRepartizareFlag(ByVal value As Boolean) As Object
        If value Then
            Return "<span align='center'><font color='green'>DA</font></span>"
        Else
            Return "<span align='center'><font color='red'>NU</font></span>"
        End If

    End Function
End Class
