' Admin page for listing and editing InfoKiosk configuration parameters, each with a name, title
' and description. Page_Load checks admin security, builds the three field titles and reads the
' parameter id from the request. The grid is bound from MasterConfigController on first load and
' again after each add, modify or delete. Page_PreRender then clears the form and refills it from
' the stored record when an id is present, so the form follows param_id as the button handlers
' leave it, and every handler reports its outcome through mpMessage.
Imports EcrisControl
Imports System.Data
Imports System.Linq
Imports ECRIS.Court
Imports System.Security.Permissions
Imports System.Web.UI.WebControls
Imports ECRIS.Court.DataAccess.Port
Imports ECRIS.Court.BusinessLogic.InfoKiosk
Imports PopupMessage
Imports System.Configuration.ConfigurationManager


Partial Class Admin_InfoKiosk_Settings
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected rs As CSQL_sql
    Protected actiune As String
    ''' <summary>
    ''' Titles of the three form fields; their eronat flag, set in ValidateInput, decides how Scrie
    ''' draws them.
    ''' </summary>
    Protected c_nume As CTitlu_Camp_Form
    Protected c_titlu As CTitlu_Camp_Form
    Protected c_descriere As CTitlu_Camp_Form

    Private sql As String = MasterConfigController.SelectSQL
    Protected param_id


    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' The administration's check and log of the request, as its lost markup made them.
        str_date = GetDataAsStringForLogInfo() : LoadAdminSecurity() : CheckAdminSecurity()

        c_nume = New CTitlu_Camp_Form(Me.Page)
        c_titlu = New CTitlu_Camp_Form(Me.Page)
        c_descriere = New CTitlu_Camp_Form(Me.Page)
        c_nume.text = "Numele parametru:"
        c_titlu.text = "Titlu:"
        c_descriere.text = "Descriere:"
        ' The titles are written where the markup has their placeholders, red when eronat.
        FindControl("phNume").SetRenderMethodDelegate(Sub(w, c) c_nume.Scrie())
        FindControl("phTitlu").SetRenderMethodDelegate(Sub(w, c) c_titlu.Scrie())
        FindControl("phDescriere").SetRenderMethodDelegate(Sub(w, c) c_descriere.Scrie())
        ' The request value id, passed through ConvertToInt; it selects the record that PreRender
        ' loads and that modify and delete act on.
        param_id = ConvertToInt(GetParamValue("id"))
        actiune = GetParamValue("actiune")

        ' On postbacks the grid is not rebound here; the paging, sorting and button handlers
        ' rebind it themselves.
        If Not Page.IsPostBack Then
            GridDatabind()
        End If

    End Sub

    Protected Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        ' The chained assignments empty all three text boxes on every render, so typed values are
        ' discarded unless GetData reloads a record below.
        Me.txtDescription.Text = ""
        Me.txtTitle.Text = Me.txtDescription.Text
        Me.txtName.Text = Me.txtTitle.Text

        If Utilities.HasValue(param_id, True) Then
            GetData(param_id)
        End If
    End Sub


    Public Overrides ReadOnly Property ConnectionString As String
        Get
            ' The base class's ConnectionString is replaced by the InfoKioskConnectionString entry
            ' from the configuration file.
            Return ConnectionStrings("InfoKioskConnectionString").ConnectionString
        End Get
    End Property


    Private Sub GridDatabind()
        ' Each rebind stores MasterConfigController.SelectSQL, the statement text, in session
        ' under dataSetExport.
        Session("dataSetExport") = MasterConfigController.SelectSQL
        Me.grdList.DataSource = MasterConfigController.GetParameters()
        grdList.DataBind()
    End Sub

    Private Function ValidateInput() As Boolean
        ' Length converts to Boolean, nonzero meaning True, so eronat is True for empty or
        ' whitespace-only text: "  " trims to length 0 and is flagged, while " a " trims to length
        ' 1 and passes.
        c_nume.eronat = Not (Not String.IsNullOrEmpty(Me.txtName.Text) AndAlso Me.txtName.Text.Trim.Length)
        c_titlu.eronat = Not (Not String.IsNullOrEmpty(Me.txtTitle.Text) AndAlso Me.txtTitle.Text.Trim.Length)
        c_descriere.eronat = Not (Not String.IsNullOrEmpty(Me.txtDescription.Text) AndAlso Me.txtDescription.Text.Trim.Length)

        If c_nume.eronat OrElse _
      c_titlu.eronat OrElse c_descriere.eronat Then
            mpMessage.ErrorMessage = "Completaţi toate câmpurile obligatorii."
            Return False
        End If

        Return True

    End Function

    Private Sub GetData(id As Integer)

        Dim dsParameter As DataSet = MasterConfigController.GetParameter(id)
        ' With no table or no row for the id, the fields stay as PreRender emptied them.
        If dsParameter.Tables.Count = 0 OrElse _
           dsParameter.Tables(0).Rows.Count = 0 Then
            Return
        End If


        Me.txtName.Text = Inloc(dsParameter.Tables(0).Rows(0)("nume_parametru"))
        Me.txtTitle.Text = dsParameter.Tables(0).Rows(0)("titlu")
        Me.txtDescription.Text = dsParameter.Tables(0).Rows(0)("descriere")
    End Sub


    Protected Sub grdList_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdList.PageIndexChanging
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub grdList_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grdList.Sorting
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnAdauga_Click(sender As Object, e As System.EventArgs)
        Try
            If Not ValidateInput() Then
                Return
            End If

            ' Passing Nothing as the id is what separates adding from modifying, which passes
            ' param_id.
            MasterConfigController.SaveParameter(Nothing, _
                                                 Me.txtName.Text.Trim, _
                                                 Me.txtTitle.Text.Trim, _
                                                 Me.txtDescription.Text.Trim)

            mpMessage.SuccesfulMessage = "Parametrul a fost adăugat."
            ' Resetting param_id to 0 means PreRender's HasValue check sees 0 instead of the
            ' request id.
            param_id = 0
            GridDatabind()

        Catch ex As Exception
            mpMessage.ErrorMessage = "Nu se poate adăuga parametrul."
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnModifica_Click(sender As Object, e As System.EventArgs)
        Try
            If Not ValidateInput() Then
                Return
            End If

            MasterConfigController.SaveParameter(param_id, _
                                               Me.txtName.Text.Trim, _
                                               Me.txtTitle.Text.Trim, _
                                               Me.txtDescription.Text.Trim)

            mpMessage.SuccesfulMessage = "Modificarea a fost salvat cu succes."
            param_id = 0
            GridDatabind()

        Catch ex As Exception
            mpMessage.ErrorMessage = "Nu se poate modifica parametrul."
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnSterge_Click(sender As Object, e As System.EventArgs)
        Try
            ' Unlike add and modify, ValidateInput is not called here; only param_id from the
            ' request is used.
            MasterConfigController.DeleteParameter(param_id)
            mpMessage.SuccesfulMessage = "Ştergerea s-a realizat cu succes."
            param_id = 0
            GridDatabind()

        Catch ex As Exception
            mpMessage.ErrorMessage = "Ştergerea a eşuat."
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnReset_Click(sender As Object, e As System.EventArgs)
        Try
            ' The target URL carries no id, so the reloaded page shows an empty form and a freshly
            ' bound grid.
            Page.Response.Redirect("Settings.aspx")
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub


End Class
