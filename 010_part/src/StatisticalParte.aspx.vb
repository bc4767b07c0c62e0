' Shows and edits the statistical details of one party in a court dossier, next to a grid of the
' dossier's statistical parties. On every request the dossier, party and grid page are read from
' the query string, and Initialize loads the dossier and the full party object. On the first load,
' Binding fills the lookup lists and GridBinding fills the grid. InitControls then decides which
' sections show, and WriteFields copies the stored values into them. On save, ReadFields copies
' the form back onto the freshly loaded party, ParteController.UpdateParteDetalii stores it, and
' the grid is rebound; errors in any handler are caught and shown in the error area.
Imports ECRIS.Court.Enums
Imports ECRIS.Court.Utils
Imports ECRIS.Court.Entities

Imports ECRIS.Court.BusinessLogic.Utils

Imports ECRIS.Court.BusinessLogic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Text

Partial Public Class DosarStatisticalParte
    Inherits CommonPage

    ''' <summary>
    ''' Column names used by every nomenclature list bound on this page: ID supplies the item values
    ''' and NUME the display text.
    ''' </summary>
    Private Const ID As String = "id"
    Private Const NUME As String = "nume"

    ''' <summary>
    ''' Keys read by ReadQueryString; each stays 0 when its parameter is absent. _page is the
    ''' zero-based grid page index to open on.
    ''' </summary>
    Private _id_dosar As Long
    Private _id_parte As Long
    Private _page As Long

    ''' <summary>
    ''' The dossier and party are reloaded from the controllers on every request, including
    ''' postbacks, so they hold stored data before ReadFields overlays the form values.
    ''' </summary>
    Private _dossier As Dossier
    Private _dossierController As DossierController
    Private _parte As Parte
    Private _parteController As ParteController
    Private _nomenclatureController As NationalNomenclatureController

    Public Property Ids As String

#Region "PageLoad"

    ''' <summary>
    ''' Order matters: the query string must be read before Initialize, which uses the ids to load
    ''' the dossier and party. Lists, grid and field values are filled only on the first request; on
    ''' postbacks the controls keep their posted state, so a save reads what the user entered rather
    ''' than the stored values.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            ClearMessages()

            ReadQueryString()

            Initialize()

            lblQualityOfAccusedPartyMandatory.Text = Resources.GlobalResources.Quality_of_Accused_Party
            If Not IsPostBack Then

                ' Restores the grid page from the query string; for example, page=2 opens on the
                ' third page because the index is zero-based.
                CourtsGridView1.PageIndex = _page

                ' The form stays hidden until InitControls shows it, so when no party object was
                ' loaded only the grid remains.
                divContent.Visible = False
                Binding()
                GridBinding()

                If Not _parte Is Nothing Then
                    InitControls()
                    WriteFields()
                End If
            End If

            ' The save button follows the permission check for the current page with the code "M",
            ' evaluated again on every request.
            btnModifica.Visible = ControlVisibility(GetCurrentPageName, "M")

        Catch ex As Exception
            DisplayError(ex.Message)
        End Try

    End Sub

#End Region

#Region "GridView"


    ''' <summary>
    ''' Sorting and paging only rebind the grid from the database so it has data for the event; the
    ''' party form is not touched.
    ''' </summary>
    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles CourtsGridView1.Sorting
        Try

            GridBinding()
        Catch ex As Exception
            DisplayError(ex.Message)
        End Try
    End Sub

    Protected Sub CourtsGridView1_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
        Try

            GridBinding()
        Catch ex As Exception
            DisplayError(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Validators run first. With a valid page, ReadFields writes the form onto the party loaded in
    ''' Page_Load and the update is stored. The grid is then rebound so its IsCompleted and Closed
    ''' columns show the saved state.
    ''' </summary>
    Protected Sub btnModifica_Click(sender As Object, e As EventArgs) Handles btnModifica.Click
        Try
            If Page.IsValid() Then
                ReadFields()
                _parteController.UpdateParteDetalii(_parte)

                GridBinding()
                DisplayInfo(GetLocalResourceObject("InfoMessage").ToString())
            Else
                DisplayError(DisplayErrorMessage())
            End If
        Catch ex As Exception
            DisplayError(ex.Message)
        End Try
    End Sub

#End Region

    'Language Controls
    Protected Sub rblInterpret_SelectedIndexChanged(sender As Object, e As EventArgs) Handles rblInterpret.SelectedIndexChanged
        ' The posted value is compared as a number: "0" hides the language choice and turns off
        ' its required validator, and any other value shows it and makes it required.
        If rblInterpret.SelectedValue = 0 Then
            ddlLimba.Visible = False
            lblLimba.Visible = False
            rfvLimba.Enabled = False
        Else
            ddlLimba.Visible = True
            lblLimba.Visible = True
            rfvLimba.Enabled = True
        End If

        ' In both cases the language list goes back to the value "0", so a language chosen earlier
        ' is dropped whenever the interpreter answer changes.
        ddlLimba.SelectedValue = "0"
    End Sub




    'Other methods
    Private Sub ReadQueryString()
        ' Example: ?id_dosar=15&page=2 gives _id_dosar 15, _id_parte 0 and _page 2. A value that
        ' isn't a number makes Long.Parse throw, and Page_Load shows that message.
        If Not String.IsNullOrEmpty(Request("id_dosar")) Then
            _id_dosar = Long.Parse(Request("id_dosar"))
        End If

        If Not String.IsNullOrEmpty(Request("id_parte")) Then
            _id_parte = Long.Parse(Request("id_parte"))
        End If

        If Not String.IsNullOrEmpty(Request("page")) Then
            _page = Long.Parse(Request("page"))
        End If
    End Sub

    ''' <summary>
    ''' Controllers are created once per page instance, while the dossier and party are fetched by
    ''' id every time this runs.
    ''' </summary>
    Private Sub Initialize()
        If _nomenclatureController Is Nothing Then
            _nomenclatureController = New NationalNomenclatureController()
        End If

        If _dossierController Is Nothing Then
            _dossierController = New DossierController()
        End If

        If _parteController Is Nothing Then
            _parteController = New ParteController()
        End If

        If _parte Is Nothing Then
            _parte = New Parte()
        End If

        _dossier = _dossierController.GetDossierObjectById(_id_dosar)
        _parte = _parteController.GetFullParteObject(_id_parte)
    End Sub

    ''' <summary>
    ''' All optional sections are hidden first and then shown according to the dossier category and
    ''' the party kind, so every request starts from the same state.
    ''' </summary>
    Private Sub InitControls()
        divContent.Visible = True

        phAntecedente.Visible = False
        phJudecat.Visible = False
        phOcupatie.Visible = False
        phNonCompany.Visible = False
        phOcupatie.Visible = False
        phOcupatieTxt.Visible = False
        lblAsistentaPenal.Visible = False
        lblAsistentaCivil.Visible = False
        pnlCompanyAntecedente.Visible = False
        phStudiiMandatory.Visible = False

        ' In penal dossiers, a natural person (type 1) gets the penal legal-aid label. Any other
        ' party kind only gets the company antecedents question, and only when it is an Inculpat.
        If _dossier.Id_tipcategoriecaz = PenalMaterial Then
            lblMinor.Text = "Minor la data săvârşirii faptei"

            If _parte.Parte_detalii.Id_tiporganizatieparte = TipParte.Persoana_fizica Then
                Dim isRelatedToProfession = False
                phNonCompany.Visible = True
                lblAsistentaPenal.Visible = True

                ' For a Parte_civila or Parte_vatamata, the occupation section depends on whether
                ' the dossier's object type is linked to a profession; without an object type it
                ' stays hidden.
                If _dossier.Id_tipobiectdosar.HasValue Then
                    isRelatedToProfession = _nomenclatureController.Get_N_TipObiectDosar_IsRelatedToProfessionById(_dossier.Id_tipobiectdosar.Value)
                End If

                ' Only a party with a quality set gets the class-specific sections. For an
                ' Inculpat, the occupation, studies, judged-in-arrest and antecedents sections
                ' appear, with the stored answers preselected.
                If (_parte.Id_tipcalitateparte.HasValue) Then
                    If _parte.Id_tipclass_fond = Classa.Inculpat Then
                        phOcupatie.Visible = True

                        SetStudiiMandatory()

                        phJudecat.Visible = True
                        phAntecedente.Visible = True

                        If _parte.Parte_detalii.Judecat_in_arest.HasValue Then
                            ' A stored True becomes 1 and False becomes 0, matching the radio
                            ' values; for example, Judecat_in_arest = True selects the item "1".
                            rblJudecatCauza.SelectedValue = Convert.ToInt32(_parte.Parte_detalii.Judecat_in_arest.Value)
                        End If

                        If _parte.Parte_detalii.JudecatInStareDeArestInAceastaCauza.HasValue Then
                            rblJudecat.SelectedValue = Convert.ToInt32(_parte.Parte_detalii.JudecatInStareDeArestInAceastaCauza.Value)
                        End If

                        If _parte.Parte_detalii.Id_tipantecedente.HasValue Then
                            ddlAntecedente.SelectedValue = _parte.Parte_detalii.Id_tipantecedente.Value.ToString()
                        End If

                    ElseIf _parte.Id_tipclass_fond = Classa.Parte_civila OrElse _parte.Id_tipclass_fond = Classa.Parte_vatamata Then


                        If (isRelatedToProfession) Then
                            phOcupatie.Visible = True
                        End If

                    End If
                End If
            Else


                If (_parte.Id_tipclass_fond = Classa.Inculpat) Then
                    pnlCompanyAntecedente.Visible = True

                    ' The stored three-state answer maps to "1", "0", or no selection when nothing
                    ' is stored; ReadFields maps these back the same way.
                    If Not _parte Is Nothing AndAlso Not _parte.Parte_detalii Is Nothing AndAlso _parte.Parte_detalii.CompanyAntecedente.HasValue Then
                        If _parte.Parte_detalii.CompanyAntecedente Then
                            rdlCompanyAntecedente.SelectedValue = "1"
                        Else
                            rdlCompanyAntecedente.SelectedValue = "0"
                        End If
                    Else
                        rdlCompanyAntecedente.SelectedValue = String.Empty
                    End If


                End If


            End If
        Else
            ' Non-penal dossiers show the civil legal-aid label, plus the natural-person fields
            ' for type 1 parties.
            lblAsistentaCivil.Visible = True
            If _parte.Parte_detalii.Id_tiporganizatieparte = TipParte.Persoana_fizica Then
                phNonCompany.Visible = True
            End If
        End If

        ' The citizenship message is set for natural persons first. For any other party kind, both
        ' it and the label text are replaced.
        rfvCetatenie.ErrorMessage = GetLocalResourceObject("rfvCetatenieResource1.ErrorMessage").ToString()

        If Not _parte Is Nothing AndAlso Not _parte.Parte_detalii Is Nothing AndAlso _parte.Parte_detalii.Id_tiporganizatieparte <> TipParte.Persoana_fizica Then
            lblCetatenie.Text = "Naţionalitate"
            rfvCetatenie.ErrorMessage = GetLocalResourceObject("rfvCetatenieResource1.ErrorMessageCompany").ToString()
        End If
    End Sub


    ''' <summary>
    ''' Values compared with the party's Id_tipclass_fond.
    ''' </summary>
    Private Enum Classa
        Inculpat = 1
        Parte_vatamata = 2
        Parte_civila = 3
    End Enum

    ''' <summary>
    ''' Shown only for an Inculpat in a penal dossier; ReadFields saves the choice only while this
    ''' placeholder is visible.
    ''' </summary>
    Private Sub SetStudiiMandatory()
        phStudiiMandatory.Visible = True

        ddlStudiiMandatory.DataSource = _nomenclatureController.Get_N_StudiiList()
        ddlStudiiMandatory.DataValueField = Me.ID
        ddlStudiiMandatory.DataTextField = Me.NUME
        ddlStudiiMandatory.DataBind()
        Utilities.SetItemAlegati(ddlStudiiMandatory)

        If (_parte.Parte_detalii.StudiesId.HasValue) Then
            ddlStudiiMandatory.SelectedValue = _parte.Parte_detalii.StudiesId.ToString()
        End If
    End Sub

    ''' <summary>
    ''' Id_tiporganizatieparte value for a natural person; any other value takes the
    ''' non-natural-person branches.
    ''' </summary>
    Private Enum TipParte
        Persoana_fizica = 1
    End Enum

    ''' <summary>
    ''' Fills the lookup lists on the first request only; on postbacks their items come back with
    ''' the page state.
    ''' </summary>
    Private Sub Binding()
        ddlAntecedente.DataSource = _nomenclatureController.Get_N_TipAntecedenteList()
        ddlAntecedente.DataValueField = Me.ID
        ddlAntecedente.DataTextField = Me.NUME
        ddlAntecedente.DataBind()
        Utilities.SetItemAlegati(ddlAntecedente)

        lbCetatenie.DataSource = _nomenclatureController.Get_N_TipCetatenieList()
        lbCetatenie.DataValueField = Me.ID
        lbCetatenie.DataTextField = Me.NUME
        lbCetatenie.DataBind()

        'roman works with differnt decriptores
        Dim item As ListItem = lbCetatenie.Items.FindByValue("2")
        ' The citizenship items with values "2" and "109" are taken out and put back at positions
        ' 0 and 1, so they head the list in that order.
        Dim item2 As ListItem = lbCetatenie.Items.FindByValue("109")

        lbCetatenie.Items.Remove(item)
        lbCetatenie.Items.Remove(item2)

        lbCetatenie.Items.Insert(0, item)
        lbCetatenie.Items.Insert(1, item2)

        ddlLimba.DataSource = _nomenclatureController.Get_N_LanguagesList()
        ddlLimba.DataValueField = Me.ID
        ddlLimba.DataTextField = Me.NUME
        ddlLimba.DataBind()
        Utilities.SetItemAlegati(ddlLimba)

        ddlOcupatie.DataSource = _nomenclatureController.Get_N_ProfessionsList
        ddlOcupatie.DataValueField = Me.ID
        ddlOcupatie.DataTextField = Me.NUME
        ddlOcupatie.DataBind()
        Utilities.SetItemAlegati(ddlOcupatie)
    End Sub

    'phQualityOfAccusedPartyMandatory
    Private Sub SetQualityOfAccusedPartyMandatory()
        ' Quality of the accused party is offered only on an CYLALIA installation and only for
        ' natural persons. ReadFields saves it whenever the placeholder is visible.
        If IsCYLALIAInstallation() Then

            If _parte.Parte_detalii.Id_tiporganizatieparte = TipParte.Persoana_fizica Then
                phQualityOfAccusedPartyMandatory.Visible = True

                ddlQualityOfAccusedPartyMandatory.DataSource = _nomenclatureController.Get_N_QualityOfAccusedPartyList()
                ddlQualityOfAccusedPartyMandatory.DataValueField = Me.ID
                ddlQualityOfAccusedPartyMandatory.DataTextField = Me.NUME
                ddlQualityOfAccusedPartyMandatory.DataBind()
                Utilities.SetItemAlegati(ddlQualityOfAccusedPartyMandatory)

                If (_parte.Parte_detalii.QualityOfAccusedPartyId.HasValue) Then
                    ' A stored id selects its item; otherwise the list keeps its default
                    ' selection.
                    ddlQualityOfAccusedPartyMandatory.SelectedValue = _parte.Parte_detalii.QualityOfAccusedPartyId.ToString()
                End If
            End If


        End If
    End Sub

    ''' <summary>
    ''' Lists the distinct statistical parties (IsStatistical = 1) of the dossier from the
    ''' v_Parte_Parte_Detalii view. The dossier id is the only value passed in, as a parameter, and
    ''' it is 0 when id_dosar was absent.
    ''' </summary>
    Private Sub GridBinding()
        Dim selectStatement As New StringBuilder()
        selectStatement.Append("SELECT DISTINCT id_parte, ")
        selectStatement.Append("tipparteindosar, ")
        selectStatement.Append("nume, ")
        selectStatement.Append("completare_tipcalitateparte, ")
        selectStatement.Append("id_dosar, ")
        selectStatement.Append("tipclassnume, ")
        selectStatement.Append("IsCompleted, ")
        selectStatement.Append("Closed ")
        selectStatement.Append("FROM v_Parte_Parte_Detalii ")
        selectStatement.Append("WHERE id_dosar = @id_dosar ")
        selectStatement.Append("AND IsStatistical = 1 ")

        CourtsGridView1.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, selectStatement.ToString(), _
                                                              New SqlParameter("@id_dosar", _id_dosar))
        CourtsGridView1.DataBind()
    End Sub




    ''' <summary>
    ''' Copies the stored party details into the controls. Only fields with a stored value change
    ''' their control; the others keep their defaults.
    ''' </summary>
    Private Sub WriteFields()
        ltrNume.Text = _parte.Nume

        If _parte.Parte_detalii.Sex.HasValue Then
            rblSex.SelectedValue = Convert.ToInt32(_parte.Parte_detalii.Sex)
        End If

        If _parte.Parte_detalii.Minor.HasValue Then
            rblMinor.SelectedValue = Convert.ToInt32(_parte.Parte_detalii.Minor)
        End If

        If _parte.Parte_detalii.AssistentaJuridicaDinOficiu.HasValue Then
            rblAsistentaJuridica.SelectedValue = Convert.ToInt32(_parte.Parte_detalii.AssistentaJuridicaDinOficiu.Value)
        End If

        ' The language defaults to "0" and is shown, with its validator, only when the stored
        ' interpreter answer is True.
        ddlLimba.SelectedValue = "0"

        If (Not _parte.Parte_detalii.Limba Is Nothing) Then
            ddlLimba.SelectedValue = _parte.Parte_detalii.Limba.Value.ToString()
        End If


        ddlLimba.Visible = False
        lblLimba.Visible = False
        rfvLimba.Enabled = False

        If _parte.Parte_detalii.Interpret.HasValue Then
            rblInterpret.SelectedValue = Convert.ToInt32(_parte.Parte_detalii.Interpret.Value)

            If Convert.ToInt32(_parte.Parte_detalii.Interpret.Value) = 1 Then
                ddlLimba.Visible = True
                lblLimba.Visible = True
                rfvLimba.Enabled = True
            End If
        End If

        ' VB treats Nothing as equal to an empty string here, so the free-text occupation stays
        ' hidden when none is stored.
        If _parte.Parte_detalii.Ocupatie <> String.Empty Then
            phOcupatieTxt.Visible = True
            txtOcupatie.Text = _parte.Parte_detalii.Ocupatie
        End If

        If _parte.Parte_detalii.Professions.HasValue Then
            ddlOcupatie.SelectedValue = _parte.Parte_detalii.Professions.Value.ToString
        End If

        ' Each stored citizenship selects its item by id in the multi-select list.
        If Not _parte.Parte_Cetatenie Is Nothing Then
            For Each parteCetatenieObject As Parte.ParteCetatenie In _parte.Parte_Cetatenie
                lbCetatenie.Items.FindByValue(parteCetatenieObject.Id_tipcetatenie.ToString()).Selected = True
            Next
        End If

        If Not _parte Is Nothing Then
            SetQualityOfAccusedPartyMandatory()
        End If

    End Sub

    ''' <summary>
    ''' Overlays the form on the party loaded in this request. A radio list counts only when
    ''' something is picked (index 0 or above), and a drop-down counts only past its first entry.
    ''' Unanswered fields keep their stored values.
    ''' </summary>
    Private Sub ReadFields()

        If phStudiiMandatory.Visible Then
            If (ddlStudiiMandatory.SelectedIndex > 0) Then
                _parte.Parte_detalii.StudiesId = Convert.ToInt32(ddlStudiiMandatory.SelectedValue)
            End If
        End If

        If rblSex.SelectedIndex >= 0 Then
            ' Radio values are parsed as integers and then turned into booleans: "1" gives True
            ' and "0" gives False.
            _parte.Parte_detalii.Sex = Convert.ToBoolean(Integer.Parse(rblSex.SelectedValue))
        End If

        If rblMinor.SelectedIndex >= 0 Then
            _parte.Parte_detalii.Minor = Convert.ToBoolean(Integer.Parse(rblMinor.SelectedValue))
        End If

        If rblAsistentaJuridica.SelectedIndex >= 0 Then
            _parte.Parte_detalii.AssistentaJuridicaDinOficiu = Convert.ToBoolean(Integer.Parse(rblAsistentaJuridica.SelectedValue))
        End If

        If rblJudecatCauza.SelectedIndex >= 0 Then
            _parte.Parte_detalii.Judecat_in_arest = Convert.ToBoolean(Integer.Parse(rblJudecatCauza.SelectedValue))
        End If

        If rblJudecat.SelectedIndex >= 0 Then
            _parte.Parte_detalii.JudecatInStareDeArestInAceastaCauza = Convert.ToBoolean(Integer.Parse(rblJudecat.SelectedValue))
        End If

        If rblInterpret.SelectedIndex >= 0 Then
            _parte.Parte_detalii.Interpret = Convert.ToBoolean(Integer.Parse(rblInterpret.SelectedValue))

            ' The language is saved only when the interpreter answer is "1" and a language past
            ' the first entry is chosen. With "0", the stored language is left as it was.
            If rblInterpret.SelectedValue = 1 And ddlLimba.SelectedIndex > 0 Then
                _parte.Parte_detalii.Limba = Integer.Parse(ddlLimba.SelectedValue)
            End If
        End If

        If ddlOcupatie.SelectedIndex > 0 Then
            _parte.Parte_detalii.Professions = Integer.Parse(ddlOcupatie.SelectedValue)
        End If

        ' Saved whenever the placeholder is visible, whichever entry is selected.
        If phQualityOfAccusedPartyMandatory.Visible Then
            _parte.Parte_detalii.QualityOfAccusedPartyId = Convert.ToInt32(ddlQualityOfAccusedPartyMandatory.SelectedValue)
        End If

        'parteCetatenie
        Dim cetatenieIndexes As Integer() = lbCetatenie.GetSelectedIndices()
        Dim nrOfElements As Integer

        ' The citizenship list is replaced only when at least one item is selected; with none
        ' selected, the stored citizenships stay unchanged. Example: selecting items 0 and 3 gives
        ' two records, both carrying this party's id.
        If cetatenieIndexes.Length > 0 Then

            _parte.Parte_Cetatenie.Clear()
            _parte.Parte_Cetatenie = New List(Of Parte.ParteCetatenie)(cetatenieIndexes.Length)
            For nrOfElements = 0 To cetatenieIndexes.Length - 1
                _parte.Parte_Cetatenie.Add(New Parte.ParteCetatenie)
                _parte.Parte_Cetatenie(nrOfElements).Id_parte = _parte.Id
                _parte.Parte_Cetatenie(nrOfElements).Id_tipcetatenie = lbCetatenie.Items(cetatenieIndexes(nrOfElements)).Value
            Next
        End If
        'End parteCetatenie

        If ddlAntecedente.SelectedIndex > 0 Then
            _parte.Parte_detalii.Id_tipantecedente = Integer.Parse(ddlAntecedente.SelectedValue)
        End If

        ' Unlike the other answers, an empty company-antecedents choice clears the stored value.
        If Not String.IsNullOrEmpty(rdlCompanyAntecedente.SelectedValue) Then
            _parte.Parte_detalii.CompanyAntecedente = Convert.ToBoolean(Integer.Parse(rdlCompanyAntecedente.SelectedValue))
        Else
            _parte.Parte_detalii.CompanyAntecedente = Nothing
        End If

        ' Every successful save marks the details as closed and completed, which the grid shows
        ' after rebinding.
        _parte.Parte_detalii.Closed = True
        _parte.Parte_detalii.IsCompleted = True

    End Sub

#Region "Display messages"

    ''' <summary>
    ''' The message is written as HTML into the area, which is then made visible.
    ''' </summary>
    Private Sub DisplayInfo(ByVal message As String)
        divInfo.InnerHtml = message
        divInfo.Visible = True
    End Sub

    Private Sub DisplayError(ByVal message As String)
        divError.InnerHtml = message
        divError.Visible = True
    End Sub

    ''' <summary>
    ''' Empties both message areas at the start of each request so text from an earlier request
    ''' isn't shown again.
    ''' </summary>
    Private Sub ClearMessages()
        divError.InnerHtml = String.Empty
        divInfo.InnerHtml = String.Empty
    End Sub

#End Region

End Class
