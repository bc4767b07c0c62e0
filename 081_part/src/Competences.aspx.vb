' Shows the competence records from InfoKiosk.CompetenceController in a grid and lets an
' administrator add, change or delete one through a name box and a description box. Page_Load runs
' first on each request: it builds the field titles, reads the id and actiune request values, and
' binds the grid on a first visit. The button handlers then validate and call the controller, set
' id_competenta to 0 and rebind. Page_PreRender runs last, empties both boxes and refills them
' from the record id_competenta names.
Imports System.Data

Imports EcrisControl
Imports ECRIS.Court.Controls
Imports ECRIS.Court.BusinessLogic

Partial Class Admin_InfoKiosk_Competences
  Inherits PageBase
  Implements System.Web.SessionState.IRequiresSessionState

  Protected rs As CSQL_sql

  Protected c_nume As CTitlu_Camp_Form
  Protected c_descriere As CTitlu_Camp_Form

  Private sql As String = InfoKiosk.CompetenceController.SelectSQL

  ''' <summary>
  ''' Declared without a type, so it holds whatever ConvertToInt returns for the request's id value;
  ''' the change handlers set it to 0 before PreRender reads it.
  ''' </summary>
  Protected id_competenta

  Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
    Get
      Return Context.Profile
    End Get
  End Property

  Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
    Get
      Return Context.ApplicationInstance
    End Get
  End Property

  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    ' The administration's check and log of the request, as its lost markup made them.
    str_date = GetDataAsStringForLogInfo() : LoadAdminSecurity() : CheckAdminSecurity()
    ' Page fields do not persist between requests, so the titles are rebuilt on every load, before
    ' any click handler's ValidateInput sets eronat on them.
    c_nume = New CTitlu_Camp_Form(Me.Page)
    c_descriere = New CTitlu_Camp_Form(Me.Page)
    c_nume.text = "Numele parametru:"
    c_descriere.text = "Descriere:"
    ' The titles are written where the markup has their placeholders, red when eronat.
    FindControl("phNume").SetRenderMethodDelegate(Sub(w, c) c_nume.Scrie())
    FindControl("phDescriere").SetRenderMethodDelegate(Sub(w, c) c_descriere.Scrie())

    id_competenta = ConvertToInt(GetParamValue("id"))
    actiune = GetParamValue("actiune")

    If Not IsPostBack Then
      GridDatabind()
    End If
  End Sub

  Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
    ' Emptying runs after the click handlers have already read the boxes, so the form shows only
    ' what the stored record supplies.
    txtDescription.Text = ""
    txtName.Text = txtDescription.Text
    If HasValue(id_competenta, True) Then
      GetData(id_competenta)
    End If
  End Sub

  ''' <summary>
  ''' Points PageBase's data access at the InfoKioskConnectionString entry in the configuration.
  ''' </summary>
  Public Overrides ReadOnly Property ConnectionString() As String
    Get
      Return System.Configuration.ConfigurationManager.ConnectionStrings("InfoKioskConnectionString").ConnectionString
    End Get
  End Property

  Private Sub GridDatabind()

    ' The session keeps the list's select query under dataSetExport next to the grid's data.
    Session("dataSetExport") = InfoKiosk.CompetenceController.SelectSQL
    grdList.DataSource = InfoKiosk.CompetenceController.GetCompetences()
    grdList.DataBind()
  End Sub

  Private Function ValidateInput() As Boolean
    ' A field counts as missing when empty or blank, so "  " trims to length 0 and fails.
    c_nume.eronat = String.IsNullOrEmpty(txtName.Text) OrElse txtName.Text.Trim.Length = 0
    c_descriere.eronat = String.IsNullOrEmpty(txtDescription.Text) OrElse txtDescription.Text.Trim.Length = 0
    If c_nume.eronat OrElse c_descriere.eronat Then
      mpMessage.ErrorMessage = "Completaţi toate câmpurile obligatorii."
      Return False
    End If
    Return True
  End Function

  Private Sub GetData(ByVal id As Integer)
    Dim ds As DataSet = InfoKiosk.CompetenceController.GetCompetence(id)
    ' A dataset with no table or no row leaves both boxes as PreRender emptied them.
    If (ds.Tables.Count <> 0) AndAlso (ds.Tables(0).Rows.Count <> 0) Then
      txtName.Text = Inloc(ds.Tables(0).Rows(0)("nume"))
      txtDescription.Text = ds.Tables(0).Rows(0)("descriere")

    End If
  End Sub

  ''' <summary>
  ''' Paging rebinds the grid from the controller, and a failure shows its message through
  ''' mpMessage.
  ''' </summary>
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

  Protected Sub btnAdauga_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      If ValidateInput() Then
        ' Nothing goes in place of an id here, while the change handler passes id_competenta.
        InfoKiosk.CompetenceController.SaveCompetence(Nothing, txtName.Text.Trim(), txtDescription.Text.Trim())
        mpMessage.SuccesfulMessage = "Parametrul a fost adăugat."
        id_competenta = 0
        GridDatabind()
      End If
    Catch ex As Exception
      mpMessage.ErrorMessage = "Nu se poate adăuga parametrul."
      mpMessage.ErrorMessage = ex.Message
    End Try
  End Sub

  Protected Sub btnModifica_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      If ValidateInput() Then
        InfoKiosk.CompetenceController.SaveCompetence(id_competenta, txtName.Text.Trim(), txtDescription.Text.Trim())
        mpMessage.SuccesfulMessage = "Modificarea a fost salvat cu succes."
        id_competenta = 0
        GridDatabind()
      End If
    Catch ex As Exception
      mpMessage.ErrorMessage = "Nu se poate modifica parametrul."
      mpMessage.ErrorMessage = ex.Message
    End Try
  End Sub


  Protected Sub btnSterge_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      ' The delete uses the id from the request without first running ValidateInput.
      InfoKiosk.CompetenceController.DeleteCompetence(id_competenta)
      mpMessage.SuccesfulMessage = "Ştergerea s-a realizat cu succes."
      id_competenta = 0
      GridDatabind()
    Catch ex As Exception
      mpMessage.ErrorMessage = "Ştergerea a eşuat."
      mpMessage.ErrorMessage = ex.Message
    End Try
  End Sub

  Protected Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      ' The redirect drops the id and actiune values, so the page reloads with empty boxes and a
      ' freshly bound grid.
      Page.Response.Redirect("Competences.aspx")
    Catch ex As Exception
      mpMessage.ErrorMessage = ex.Message
    End Try
  End Sub
End Class
