' Shows a statistical form for one party of a dossier and saves the edited details back through
' ParteController. On each request, Page_Load reads the dossier, party and address ids from the
' request, creates the controllers and reloads all three entities. On the first request only,
' Binding chooses which placeholders to show. The choice depends on whether the dossier category
' equals PenalMaterial, whether the party's organization type is TipParte.Persoana_fizica, and the
' party's Classa. Binding then fills the lists and preselects the stored values. When btnModifica
' is clicked and validation passes, ReadControls copies the control values onto the freshly loaded
' _parte, partly according to which placeholders are visible, and then UpdateParteDetalii persists
' it.
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI.WebControls
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities


Partial Public Class DosarParteStatistica
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Declarations"

    ''' <summary>
    ''' ID and NUME name the data fields used as value and text on every list bound in this page, so
    ''' each nomenclature list the controller returns must expose both fields.
    ''' </summary>
    Private Const ID As String = "id"
    Private Const NUME As String = "nume"

    ''' <summary>
    ''' These ids are parsed from the request in ReadQueryString. Each stays 0 when its parameter is
    ''' missing or empty, and Initialize still loads by that 0.
    ''' </summary>
    Private _id_dosar As Int64
    Private _id_parte As Int64
    Private _id_adresa As Int64
    ''' <summary>
    ''' The entities and controllers are instance fields of a page object that exists for one
    ''' request only, so they are rebuilt on every request, postbacks included.
    ''' </summary>
    Private _dossier As Dossier
    Private _dossierController As DossierController
    Private _address As Address
    Private _addressController As AddressController
    Private _parte As Parte
    Private _parteController As ParteController
    Private _nomenclatureController As NationalNomenclatureController
    Private _ids As String

    ''' <summary>
    ''' Only the natural-person value 1 is defined. Every comparison in this page is "=
    ''' Persoana_fizica" or "&lt;&gt; Persoana_fizica", so any other organization type takes the
    ''' company branch.
    ''' </summary>
    Private Enum TipParte
        Persoana_fizica = 1
    End Enum

    ''' <summary>
    ''' The members are numbered in order from 1: Inculpat 1, Parte_vatamata 2, Parte_civila 3,
    ''' Reclamant 4, Parat 5. They are compared with the party's Id_tipclass_fond.
    ''' </summary>
    Private Enum Classa
        Inculpat = 1
        Parte_vatamata
        Parte_civila
        Reclamant
        Parat
    End Enum

    ''' <summary>
    ''' Casts the current request's profile to DefaultProfile, the profile type used when no custom
    ''' profile class is configured.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(HttpContext.Current.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Casts the running application object to the class compiled from global.asax.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(HttpContext.Current.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Public Property Ids() As String
        Get
            Return _ids
        End Get
        Set(ByVal value As String)
            _ids = value
        End Set
    End Property

    ''' <summary>
    ''' No As clause is given, so under VB's default typing the property is Object, holding the
    ''' boxed Int64 dossier id.
    ''' </summary>
    Protected ReadOnly Property IdDosar()
        Get
            Return _id_dosar
        End Get
    End Property

#End Region

#Region "Page Events"

    ''' <summary>
    ''' The order matters. Messages are cleared first, and the ids must be read before Initialize
    ''' loads entities by them. Binding runs only on the first request, so values posted back are
    ''' not overwritten before btnModifica_Click reads them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try

            ClearMessages()
            ReadQueryString()
            Initialize()

            If Not IsPostBack Then
                Binding()
            End If

            ' The edit button's visibility is recomputed on every request from the current page
            ' name and the "M" right, so it is never carried over from an earlier request.
            btnModifica.Visible = ControlVisibility(Me.GetCurrentPageName(), "M")

        Catch ex As Exception
            ' Any exception from reading ids, loading entities or binding ends up here as a
            ' message, and the rest of the load is skipped.
            DisplayError(ex.Message)
        End Try
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Request(name) looks in the query string, form, cookies and server variables in turn.
    ''' Int64.Parse throws on text such as "abc" or on values beyond the Int64 range, and Page_Load
    ''' then shows that message.
    ''' </summary>
    Private Sub ReadQueryString()
        If Not String.IsNullOrEmpty(Request("id_dosar")) Then
            _id_dosar = Int64.Parse(Request("id_dosar"))
        End If

        If Not String.IsNullOrEmpty(Request("id_parte")) Then
            _id_parte = Int64.Parse(Request("id_parte"))
        End If

        If Not String.IsNullOrEmpty(Request("id_adresa")) Then
            _id_adresa = Int64.Parse(Request("id_adresa"))
        End If
    End Sub

    ''' <summary>
    ''' The Is Nothing checks always succeed on a new page object, so every request creates the
    ''' controllers anew.
    ''' </summary>
    Private Sub Initialize()
        If _nomenclatureController Is Nothing Then
            _nomenclatureController = New NationalNomenclatureController
        End If

        If _dossierController Is Nothing Then
            _dossierController = New DossierController
        End If

        If _addressController Is Nothing Then
            _addressController = New AddressController
        End If

        If _parteController Is Nothing Then
            _parteController = New ParteController
        End If

        If _parte Is Nothing Then
            _parte = New Parte
        End If

        ' Loaded on every request, so each postback works on the data as the controllers return it
        ' now, not on a copy cached from the first request.
        _dossier = _dossierController.GetDossierObjectById(_id_dosar)
        _address = _addressController.GetAddressObjectWithDetails(_id_adresa)

        ' This is the object that ReadControls modifies and btnModifica_Click passes to
        ' UpdateParteDetalii.
        _parte = _parteController.GetFullParteObject(_id_parte)
    End Sub

    ''' <summary>
    ''' Runs only on the first request. It fills the name label, decides section visibility by
    ''' category, organization type and class, then binds and preselects the citizenship list.
    ''' </summary>
    Private Sub Binding()
        If Not _parte Is Nothing Then
            If Not _parte.Parte_detalii Is Nothing Then
                Dim fullName As String = String.Empty

                ' The name is built as Pf_nume, then " " and Pf_initiala when the initial is not
                ' empty, then " " and Pf_prenume. For example, "A", "B", "C" gives "A B C", and
                ' "A", empty, "C" gives "A C".
                fullName = _parte.Parte_detalii.Pf_nume

                If Not String.IsNullOrEmpty(_parte.Parte_detalii.Pf_initiala) Then
                    fullName = fullName & " " & _parte.Parte_detalii.Pf_initiala
                End If

                fullName = fullName & " " & _parte.Parte_detalii.Pf_prenume

                ' When all three parts are empty, the result is a single space. Trim turns that
                ' into an empty string, so the party's Nume is shown instead.
                If String.IsNullOrEmpty(fullName.Trim) Then
                    fullName = _parte.Nume
                End If

                uxPersonName.Text = fullName
            End If
        End If

        ' Every optional section is hidden first, so that only the branches below switch on the
        ' ones that apply to this party.
        phCompany.Visible = False
        phAntecedente.Visible = False
        phFacultative.Visible = False
        phJudecat.Visible = False
        phNonCompany.Visible = False
        phOcupatieMandatory.Visible = False
        phTextOcupatieMandatory.Visible = False
        phOcupatieFacultative.Visible = False
        phTextOcupatieFacultative.Visible = False
        phStudiiMandatory.Visible = False
        phQualityOfAccusedPartyMandatory.Visible = False
        phStudiFacultative.Visible = False
        lblAsistentaPenal.Visible = False
        lblAsistentaCivil.Visible = False
        pnlCompanyAntecedente.Visible = False

        'verificate daca cauza este din materia Penal Material
        If _dossier.Id_tipcategoriecaz = PenalMaterial Then
            'persoana != company
            lblMinor.Text = "Minor la data săvârşirii faptei"
            ' In the penal category, a natural person gets the non-company and facultative
            ' sections and the penal assistance label. SetMandatoryFields and then
            ' SetFacultativeFields fill them.
            If _parte.Parte_detalii.Id_tiporganizatieparte.Value = TipParte.Persoana_fizica Then
                phNonCompany.Visible = True
                phFacultative.Visible = True
                lblAsistentaPenal.Visible = True
                SetMandatoryFields()
                SetFacultativeFields()
            Else
                'pentru persoane juridice in materia penal material unui inculpat nu se adauga minor
                If _parte.Id_tipclass_fond.HasValue AndAlso _parte.Id_tipclass_fond.Value = Classa.Inculpat Then
                    ' Only a company whose class is Inculpat gets the antecedent radio list. A
                    ' stored True selects "1", False selects "0", and no value or no details
                    ' leaves the selection empty.
                    pnlCompanyAntecedente.Visible = True
                    If Not _parte Is Nothing AndAlso Not _parte.Parte_detalii Is Nothing Then
                        If _parte.Parte_detalii.CompanyAntecedente.HasValue Then
                            If _parte.Parte_detalii.CompanyAntecedente Then
                                rdlCompanyAntecedente.SelectedValue = "1"
                            Else
                                rdlCompanyAntecedente.SelectedValue = "0"
                            End If
                        Else
                            rdlCompanyAntecedente.SelectedValue = String.Empty
                        End If
                    Else
                        rdlCompanyAntecedente.SelectedValue = String.Empty
                    End If
                End If
                ' Every company in the penal category gets the company section, whatever its
                ' class.
                phCompany.Visible = True
                SetCompanyFacultativeFields()
            End If
        Else
            ' For any other category, the civil assistance label is shown. The same person/company
            ' split follows, but without the company antecedent panel.
            lblAsistentaCivil.Visible = True
            If _parte.Parte_detalii.Id_tiporganizatieparte.Value = TipParte.Persoana_fizica Then
                phNonCompany.Visible = True
                phFacultative.Visible = True
                SetMandatoryFields()
                SetFacultativeFields()
            Else
                'persoane juridice in civil, comercial
                phCompany.Visible = True
                SetCompanyFacultativeFields()
            End If
        End If


        ' After binding, the items with values "2" and "109" are removed and reinserted at
        ' positions 0 and 1. The same ListItem objects are reused, so those two entries head the
        ' list.
        lbCetatenie.DataSource = _nomenclatureController.Get_N_TipCetatenieList()

        lbCetatenie.DataValueField = ID
        lbCetatenie.DataTextField = NUME
        lbCetatenie.DataBind()
        Dim item As ListItem = lbCetatenie.Items.FindByValue("2")
        Dim item1 As ListItem = lbCetatenie.Items.FindByValue("109")
        lbCetatenie.Items.Remove(item)
        lbCetatenie.Items.Remove(item1)
        lbCetatenie.Items.Insert(0, item)
        lbCetatenie.Items.Insert(1, item1)

        ' Each stored citizenship id selects its item. When the list exists but is empty, the item
        ' with value "2" is preselected. When Parte_Cetatenie is Nothing, nothing is selected.
        If (Not _parte.Parte_Cetatenie Is Nothing) Then

            For Each objParteCetatenie As Parte.ParteCetatenie In _parte.Parte_Cetatenie
                lbCetatenie.Items.FindByValue(objParteCetatenie.Id_tipcetatenie.ToString).Selected = True
            Next

            If (_parte.Parte_Cetatenie.Count <= 0) Then
                item.Selected = True
            End If
        End If
        ' The person wording is the default. The block below swaps in the label text and the
        ' company error message for any non-natural person.
        rfvCetatenie.ErrorMessage = GetLocalResourceObject("rfvCetatenieResource1.ErrorMessage").ToString()

        If Not _parte Is Nothing Then
            If Not _parte.Parte_detalii Is Nothing Then
                If _parte.Parte_detalii.Id_tiporganizatieparte.Value <> TipParte.Persoana_fizica Then
                    lblCetatenie.Text = "Naţionalitate"
                    rfvCetatenie.ErrorMessage = GetLocalResourceObject("rfvCetatenieResource1.ErrorMessageCompany").ToString()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows and fills the mandatory studies list. Because the placeholder is then visible,
    ''' ReadControls reads the studies from this list instead of the facultative one.
    ''' </summary>
    Private Sub SetStudiiMandatory()

        phStudiiMandatory.Visible = True
        ddlStudiiMandatory.DataSource = _nomenclatureController.Get_N_StudiiList()
        ddlStudiiMandatory.DataValueField = ID
        ddlStudiiMandatory.DataTextField = NUME
        ddlStudiiMandatory.DataBind()
        Utilities.SetItemAlegati(ddlStudiiMandatory)

        If _parte.Parte_detalii.StudiesId.HasValue Then
            ' Setting SelectedValue to an id that is not among the bound items throws
            ' ArgumentOutOfRangeException, which Page_Load then displays.
            ddlStudiiMandatory.SelectedValue = _parte.Parte_detalii.StudiesId.ToString
        End If
    End Sub

    Private Sub SetQualityOfAccusedPartyMandatory()
        ' The quality of the accused party appears only when IsCYLALIAInstallation is set and the
        ' party is a natural person. ReadControls reads it only when this placeholder is visible.
        If IsCYLALIAInstallation Then
            If _parte.Parte_detalii.Id_tiporganizatieparte.Value = TipParte.Persoana_fizica Then
                phQualityOfAccusedPartyMandatory.Visible = True
                ddlQualityOfAccusedPartyMandatory.DataSource = _nomenclatureController.Get_N_QualityOfAccusedPartyList()
                ddlQualityOfAccusedPartyMandatory.DataValueField = ID
                ddlQualityOfAccusedPartyMandatory.DataTextField = NUME

                ddlQualityOfAccusedPartyMandatory.DataBind()
                Utilities.SetItemAlegati(ddlQualityOfAccusedPartyMandatory)
                If _parte.Parte_detalii.QualityOfAccusedPartyId.HasValue Then
                    ddlQualityOfAccusedPartyMandatory.SelectedValue = _parte.Parte_detalii.QualityOfAccusedPartyId.ToString
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The free-text occupation box appears only when Ocupatie is non-empty. VB's string comparison
    ''' treats Nothing as equal to String.Empty, so a Nothing value keeps the box hidden too.
    ''' </summary>
    Private Sub SetOcupatieMandatory()
        phOcupatieMandatory.Visible = True
        If _parte.Parte_detalii.Ocupatie <> String.Empty Then
            phTextOcupatieMandatory.Visible = True
            txtOcupatieMandatory.Text = _parte.Parte_detalii.Ocupatie
        End If
        ' The profession list is bound after the text box is handled. The stored Professions id,
        ' when present, is then preselected.
        ddlOcupatieMandatory.DataSource = _nomenclatureController.Get_N_ProfessionsList()
        ddlOcupatieMandatory.DataValueField = ID
        ddlOcupatieMandatory.DataTextField = NUME
        ddlOcupatieMandatory.DataBind()
        Utilities.SetItemAlegati(ddlOcupatieMandatory)

        If _parte.Parte_detalii.Professions.HasValue Then
            ddlOcupatieMandatory.SelectedValue = _parte.Parte_detalii.Professions.Value.ToString
        End If
    End Sub

    ''' <summary>
    ''' Works the same way as SetOcupatieMandatory, but on the facultative controls. ReadControls
    ''' reads this list only when the mandatory occupation section is hidden and an entry past index
    ''' 0 is chosen.
    ''' </summary>
    Private Sub SetOcupatieFacultative()
        phOcupatieFacultative.Visible = True
        If _parte.Parte_detalii.Ocupatie <> String.Empty Then
            phTextOcupatieFacultative.Visible = True
            txtOcupatieFacultative.Text = _parte.Parte_detalii.Ocupatie
        End If
        ddlOcupatieFacultative.DataSource = _nomenclatureController.Get_N_ProfessionsList()
        ddlOcupatieFacultative.DataValueField = ID
        ddlOcupatieFacultative.DataTextField = NUME
        ddlOcupatieFacultative.DataBind()
        Utilities.SetItemAlegati(ddlOcupatieFacultative)

        If _parte.Parte_detalii.Professions.HasValue Then
            ddlOcupatieFacultative.SelectedValue = _parte.Parte_detalii.Professions.Value.ToString
        End If
    End Sub

    ''' <summary>
    ''' The radio lists use the values "0" and "1". Convert.ToInt32 turns a stored True into 1 and
    ''' False into 0, and the Integer is converted implicitly to the string SelectedValue.
    ''' </summary>
    Private Sub SetMandatoryFields()
        Dim relatedToProfession As Boolean = False

        If _parte.Parte_detalii.Sex.HasValue Then
            rblSex.SelectedValue = Convert.ToInt32(_parte.Parte_detalii.Sex)
        End If

        If _parte.Parte_detalii.Minor.HasValue Then
            rblMinor.SelectedValue = Convert.ToInt32(_parte.Parte_detalii.Minor)
        End If

        If _parte.Parte_detalii.AssistentaJuridicaDinOficiu.HasValue Then
            rblAsistentaJuridica.SelectedValue = Convert.ToInt32(_parte.Parte_detalii.AssistentaJuridicaDinOficiu.Value)
        End If

        ddlLimba.DataSource = _nomenclatureController.Get_N_LanguagesList()
        ddlLimba.DataValueField = ID
        ddlLimba.DataTextField = NUME
        ddlLimba.DataBind()
        Utilities.SetItemAlegati(ddlLimba)

        If _parte.Parte_detalii.Limba.HasValue Then
            ddlLimba.SelectedValue = _parte.Parte_detalii.Limba.Value.ToString
        End If

        ' The language list and its validator are active only when Interpret is True. Otherwise
        ' the list is hidden, reset to index 0 and its validator is disabled, so a hidden list
        ' cannot make Page.IsValid fail.
        If _parte.Parte_detalii.Interpret.HasValue Then
            rblInterpret.SelectedValue = Convert.ToInt32(_parte.Parte_detalii.Interpret.Value)
            If Convert.ToInt32(_parte.Parte_detalii.Interpret.Value) = 1 Then
                ddlLimba.Visible = True
                lblLimba.Visible = True
                rfvLimba.Enabled = True
            Else
                ddlLimba.Visible = False
                lblLimba.Visible = False
                ddlLimba.SelectedIndex = 0
                rfvLimba.Enabled = False
            End If

        Else
            ddlLimba.Visible = False
            lblLimba.Visible = False
            ddlLimba.SelectedIndex = 0
            rfvLimba.Enabled = False

        End If

        ' relatedToProfession stays False when the dossier has no object type. Otherwise the
        ' nomenclature controller decides it from that type id.
        If _dossier.Id_tipobiectdosar.HasValue Then
            relatedToProfession = _nomenclatureController.Get_N_TipObiectDosar_IsRelatedToProfessionById(_dossier.Id_tipobiectdosar.Value)
        End If

        'mandatory tabs
        'tip penal material
        If _dossier.Id_tipcategoriecaz = PenalMaterial Then
            If _parte.Parte_detalii.Id_tiporganizatieparte.Value = TipParte.Persoana_fizica Then
                If _parte.Id_tipclass_fond.HasValue Then
                    If _parte.Id_tipclass_fond.Value = Classa.Inculpat Then
                        ' A natural-person Inculpat in the penal category gets the trial and
                        ' antecedent sections, plus mandatory occupation and studies.
                        phJudecat.Visible = True
                        phAntecedente.Visible = True
                        If _parte.Parte_detalii.JudecatInStareDeArestInAceastaCauza.HasValue Then
                            rblJudecatAltaCauza.SelectedValue = Convert.ToInt32(_parte.Parte_detalii.JudecatInStareDeArestInAceastaCauza. _
                                                                 Value)
                        End If

                        If _parte.Parte_detalii.Judecat_in_arest.HasValue Then
                            rblJudecatCauzaCurenta.SelectedValue = Convert.ToInt32(_parte.Parte_detalii.Judecat_in_arest.Value)
                        End If
                        ddlAntecedente.DataSource = _nomenclatureController.Get_N_TipAntecedenteList()
                        ddlAntecedente.DataValueField = ID
                        ddlAntecedente.DataTextField = NUME
                        ddlAntecedente.DataBind()
                        Utilities.SetItemAlegati(ddlAntecedente)
                        If _parte.Parte_detalii.Id_tipantecedente.HasValue Then
                            ddlAntecedente.SelectedValue = _parte.Parte_detalii.Id_tipantecedente.Value.ToString
                        End If

                        SetOcupatieMandatory()
                        SetStudiiMandatory()
                    ElseIf _parte.Id_tipclass_fond.HasValue AndAlso ( _
                        _parte.Id_tipclass_fond.Value = Classa.Parte_vatamata OrElse _
                        _parte.Id_tipclass_fond.Value = Classa.Parte_civila) Then
                        ' For Parte_vatamata or Parte_civila, occupation becomes mandatory only
                        ' when the dossier's object type is related to a profession. Otherwise no
                        ' mandatory occupation section is shown.
                        If relatedToProfession = True Then
                            SetOcupatieMandatory()
                        End If
                    End If
                End If
            End If
        End If

        'calitatea partii inculpate - mandatory - proprietate a unitatii
        'numai pentru tip persoana fizica
        SetQualityOfAccusedPartyMandatory()
    End Sub

    ''' <summary>
    ''' Fills the birth, parent, fiscal-record, mandate-date and military-service fields for a
    ''' natural person, and adds facultative studies and occupation outside the penal category.
    ''' </summary>
    Private Sub SetFacultativeFields()
        If _parte.Parte_detalii.Data_nastere.HasValue Then
            wcDataNasterii.dDate = _parte.Parte_detalii.Data_nastere.Value
        End If

        txtLocalitate.Text = _parte.Parte_detalii.Loc_nastere

        ddlJudetNastere.DataSource = _nomenclatureController.Get_N_JudetList()
        ddlJudetNastere.DataValueField = ID
        ddlJudetNastere.DataTextField = NUME
        ddlJudetNastere.DataBind()
        Utilities.SetItemAlegati(ddlJudetNastere)
        If _parte.Parte_detalii.Id_judet_nastere.HasValue Then
            ddlJudetNastere.SelectedValue = _parte.Parte_detalii.Id_judet_nastere.Value.ToString
        End If

        txtNumeTata.Text = _parte.Parte_detalii.Nume_tata
        txtNumeMama.Text = _parte.Parte_detalii.Nume_mama

        If _parte.Parte_detalii.FiscalCriminalRecord.HasValue Then
            chkFiscalPerson.Checked = _parte.Parte_detalii.FiscalCriminalRecord
        End If
        If _parte.Parte_detalii.DataEmiteriiMandatulu.HasValue Then
            dtStartPerson.dDate = _parte.Parte_detalii.DataEmiteriiMandatulu
        End If
        If _parte.Parte_detalii.DataExpirariiMandatulu.HasValue Then
            dtExpPerson.dDate = _parte.Parte_detalii.DataExpirariiMandatulu
        End If
        If _parte.Parte_detalii.Stagiu_militar.HasValue Then
            ddlMilitar.SelectedValue = _parte.Parte_detalii.Stagiu_militar
        End If

        ' Outside the penal category, facultative studies are shown when the party has no class or
        ' a class other than Inculpat. Facultative occupation also needs a class that is neither
        ' Parte_vatamata nor Parte_civila. For example, Reclamant (4) gets both, Parte_civila (3)
        ' gets studies only, and no class gets studies only.
        If _dossier.Id_tipcategoriecaz <> PenalMaterial Then
            'recunatificat tip_class_fond
            If Not _parte.Id_tipclass_fond.HasValue OrElse _
                    (_parte.Id_tipclass_fond.HasValue AndAlso _
                    _parte.Id_tipclass_fond.Value <> Classa.Inculpat) Then
                phStudiFacultative.Visible = True
                ddlStudiiFacultative.DataSource = _nomenclatureController.Get_N_StudiiList()
                ddlStudiiFacultative.DataValueField = ID
                ddlStudiiFacultative.DataTextField = NUME
                ddlStudiiFacultative.DataBind()

                Utilities.SetItemAlegati(ddlStudiiFacultative)

                If _parte.Parte_detalii.StudiesId.HasValue Then
                    ddlStudiiFacultative.SelectedValue = _parte.Parte_detalii.StudiesId.Value.ToString
                End If

                If Not _parte.Id_tipclass_fond Is Nothing AndAlso _
                  (_parte.Id_tipclass_fond.Value <> Classa.Parte_vatamata AndAlso _
                  _parte.Id_tipclass_fond.Value <> Classa.Parte_civila) Then
                    SetOcupatieFacultative()
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the company-only fields. The fiscal-record flag and mandate dates have separate
    ''' company controls, which ReadControls reads when the party is not a natural person.
    ''' </summary>
    Private Sub SetCompanyFacultativeFields()
        txtRegNumber.Text = _parte.Parte_detalii.RegistrationNumber
        txtFiscalCode.Text = _parte.Parte_detalii.FiscalCode
        txtIBAN.Text = _parte.Parte_detalii.IBAN
        If _parte.Parte_detalii.FiscalCriminalRecord.HasValue Then
            chkFiscalCompany.Checked = _parte.Parte_detalii.FiscalCriminalRecord
        End If
        If _parte.Parte_detalii.DataEmiteriiMandatulu.HasValue Then
            dtStartCompany.dDate = _parte.Parte_detalii.DataEmiteriiMandatulu
        End If
        If _parte.Parte_detalii.DataExpirariiMandatulu.HasValue Then
            dtExpCompany.dDate = _parte.Parte_detalii.DataExpirariiMandatulu
        End If
    End Sub

    'citeste valorile din controale
    Private Sub ReadControls()
        'Sex -> mandatory
        If rblSex.SelectedIndex >= 0 Then
            ' SelectedIndex >= 0 means a radio is chosen. Integer.Parse followed by
            ' Convert.ToBoolean maps "1" to True and "0" to False. With no choice, the stored
            ' value is kept.
            _parte.Parte_detalii.Sex = Convert.ToBoolean(Integer.Parse(rblSex.SelectedValue))
        End If

        'Minor
        If rblMinor.SelectedIndex >= 0 Then
            _parte.Parte_detalii.Minor = Convert.ToBoolean(Integer.Parse(rblMinor.SelectedValue))
        End If

        'Asistenta juridica
        If rblAsistentaJuridica.SelectedIndex >= 0 Then
            _parte.Parte_detalii.AssistentaJuridicaDinOficiu = Convert.ToBoolean(Integer.Parse(rblAsistentaJuridica.SelectedValue))
        End If

        'De mentionat ca nu sunt sectiuni pentru judecat, antecedente, studii facultative, studii si ocupatie in cauze apartinand materiei
        '"Familie si minori" si "Civil". In cazul Civil daca parte.Parte_detalii.Id_tiporganizatieparte.Value = 1 -> persoana fizica
        'sunt sectiunile obligatorii
        If _dossier.Id_tipcategoriecaz = PenalMaterial Then
            ' Trial values are read under the same conditions in which SetMandatoryFields shows
            ' them: penal category, natural person and class Inculpat.
            If _parte.Parte_detalii.Id_tiporganizatieparte.Value = TipParte.Persoana_fizica Then
                If _parte.Id_tipclass_fond.HasValue Then
                    If _parte.Id_tipclass_fond.Value = Classa.Inculpat Then
                        'Judecat in arest
                        If rblJudecatCauzaCurenta.SelectedIndex >= 0 Then
                            _parte.Parte_detalii.Judecat_in_arest = Convert.ToBoolean(Integer.Parse(rblJudecatCauzaCurenta.SelectedValue))
                        End If

                        'Judecat - era in stare de arest in aceasta cauza
                        If rblJudecatAltaCauza.SelectedIndex >= 0 Then
                            _parte.Parte_detalii.JudecatInStareDeArestInAceastaCauza = _
                            Convert.ToBoolean(Integer.Parse(rblJudecatAltaCauza.SelectedValue))
                        End If

                    End If
                End If

            End If
        End If

        'Interpret
        If rblInterpret.SelectedIndex >= 0 Then
            ' Limba is written only when "1" is chosen and a language past index 0 is selected.
            ' Choosing "0" leaves the previously stored Limba unchanged.
            _parte.Parte_detalii.Interpret = Convert.ToBoolean(Integer.Parse(rblInterpret.SelectedValue))
            If rblInterpret.SelectedValue = 1 And ddlLimba.SelectedIndex > 0 Then
                _parte.Parte_detalii.Limba = Integer.Parse(ddlLimba.SelectedValue)
            End If
        End If

        'Ocupatie
        If phOcupatieMandatory.Visible = True Then
            ' A visible mandatory occupation list is always read, even at index 0. Otherwise the
            ' facultative list is read only past index 0. This relies on the visibility that
            ' Binding set on the first request still holding on this postback.
            _parte.Parte_detalii.Professions = ddlOcupatieMandatory.SelectedValue
        Else
            If ddlOcupatieFacultative.SelectedIndex > 0 Then
                _parte.Parte_detalii.Professions = ddlOcupatieFacultative.SelectedValue
            End If
        End If

        'Studii
        If phStudiiMandatory.Visible = True Then
            ' Studies follow the same rule as occupation. The mandatory list's value is converted
            ' with Convert.ToInt32 whatever item is selected.
            _parte.Parte_detalii.StudiesId = Convert.ToInt32(ddlStudiiMandatory.SelectedValue)
        Else
            If ddlStudiiFacultative.SelectedIndex > 0 Then
                _parte.Parte_detalii.StudiesId = Convert.ToInt32(ddlStudiiFacultative.SelectedValue)
            End If
        End If

        'calitatea partii inculpate - mandatory - proprietate a unitatii
        'numai pentru tip persoana fizica
        If phQualityOfAccusedPartyMandatory.Visible Then
            ' Read only when SetQualityOfAccusedPartyMandatory made the section visible, which
            ' mirrors its installation and natural-person checks.
            _parte.Parte_detalii.QualityOfAccusedPartyId = Convert.ToInt32(ddlQualityOfAccusedPartyMandatory.SelectedValue)
        End If


        'Cetatenie
        Dim indices As Integer() = lbCetatenie.GetSelectedIndices
        ' When at least one citizenship is selected, the list is rebuilt with one entry per
        ' selected item, tagged with the party id. For example, indices {0, 3} give two entries.
        ' With no selection, the existing citizenships are left untouched.
        If indices.Length > 0 Then
            If Not _parte.Parte_Cetatenie Is Nothing Then _parte.Parte_Cetatenie.Clear()
            _parte.Parte_Cetatenie = New List(Of Parte.ParteCetatenie)(indices.Length)
            For i = 0 To indices.Length - 1
                _parte.Parte_Cetatenie.Add(New Parte.ParteCetatenie)
                _parte.Parte_Cetatenie(i).Id_parte = _parte.Id
                _parte.Parte_Cetatenie(i).Id_tipcetatenie = lbCetatenie.Items(indices(i)).Value
            Next
        End If

        'Antecedente
        If ddlAntecedente.SelectedIndex > 0 Then
            ' Antecedents, birth county and military service are written only when an entry past
            ' index 0 is chosen. Birthplace and parent names, by contrast, are always overwritten
            ' with the text boxes' contents, even when empty.
            _parte.Parte_detalii.Id_tipantecedente = Integer.Parse(ddlAntecedente.SelectedValue)
        End If

        'Date nastere
        If wcDataNasterii.isValid And Not wcDataNasterii.isEmpty() Then
            ' The birth date is written only when the date control is valid and not empty, so
            ' clearing it keeps the old date.
            _parte.Parte_detalii.Data_nastere = wcDataNasterii.dDate
        End If

        'Loc nastere
        _parte.Parte_detalii.Loc_nastere = txtLocalitate.Text

        'Judet nastere
        If ddlJudetNastere.SelectedIndex > 0 Then
            _parte.Parte_detalii.Id_judet_nastere = Integer.Parse(ddlJudetNastere.SelectedValue)
        End If

        'Nume mama
        _parte.Parte_detalii.Nume_mama = txtNumeMama.Text

        'Nume tata
        _parte.Parte_detalii.Nume_tata = txtNumeTata.Text

        'Militar
        If ddlMilitar.SelectedIndex > 0 Then
            _parte.Parte_detalii.Stagiu_militar = Integer.Parse(ddlMilitar.SelectedValue)
        End If

        ' Unlike the other radio lists, an empty company-antecedent choice writes Nothing, so a
        ' stored value can be cleared.
        If Not String.IsNullOrEmpty(rdlCompanyAntecedente.SelectedValue) Then
            _parte.Parte_detalii.CompanyAntecedente = Convert.ToBoolean(Integer.Parse(rdlCompanyAntecedente.SelectedValue))
        Else
            _parte.Parte_detalii.CompanyAntecedente = Nothing
        End If

        'registration number
        _parte.Parte_detalii.RegistrationNumber = txtRegNumber.Text
        'fiscal
        _parte.Parte_detalii.FiscalCode = txtFiscalCode.Text
        'IBAN
        _parte.Parte_detalii.IBAN = txtIBAN.Text
        ' The fiscal flag and mandate dates come from the person controls or the company controls,
        ' according to the organization type. A valid, empty date clears the stored value, and an
        ' invalid date leaves it unchanged.
        If _parte.Parte_detalii.Id_tiporganizatieparte.Value = TipParte.Persoana_fizica Then
            _parte.Parte_detalii.FiscalCriminalRecord = chkFiscalPerson.Checked
            If dtStartPerson.isValid Then
                If dtStartPerson.isEmpty Then
                    _parte.Parte_detalii.DataEmiteriiMandatulu = Nothing
                Else
                    _parte.Parte_detalii.DataEmiteriiMandatulu = dtStartPerson.dDate
                End If
            End If
            If dtExpPerson.isValid Then
                If dtExpPerson.isEmpty Then
                    _parte.Parte_detalii.DataExpirariiMandatulu = Nothing
                Else
                    _parte.Parte_detalii.DataExpirariiMandatulu = dtExpPerson.dDate
                End If
            End If
        Else
            _parte.Parte_detalii.FiscalCriminalRecord = chkFiscalCompany.Checked
            If dtStartCompany.isValid Then
                If dtStartCompany.isEmpty Then
                    _parte.Parte_detalii.DataEmiteriiMandatulu = Nothing
                Else
                    _parte.Parte_detalii.DataEmiteriiMandatulu = dtStartCompany.dDate
                End If
            End If
            If dtExpCompany.isValid Then
                If dtExpCompany.isEmpty Then
                    _parte.Parte_detalii.DataExpirariiMandatulu = Nothing
                Else
                    _parte.Parte_detalii.DataExpirariiMandatulu = dtExpCompany.dDate
                End If
            End If
        End If

        ' Every save marks the details as completed and not closed, whatever fields were filled.
        _parte.Parte_detalii.IsCompleted = True
        _parte.Parte_detalii.Closed = False
    End Sub

    Private Sub DisplayInfo(ByVal message As String)
        divInfo.InnerHtml = message
        divInfo.Visible = True
    End Sub

    ''' <summary>
    ''' Errors and information messages use separate divs and are set as HTML. ClearMessages empties
    ''' both on each load.
    ''' </summary>
    Private Sub DisplayError(ByVal message As String)
        divError.InnerHtml = message
        divError.Visible = True
    End Sub

    Private Sub ClearMessages()
        divError.InnerHtml = String.Empty
        divInfo.InnerHtml = String.Empty
    End Sub

#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Page.IsValid reflects the validators, including rfvLimba and rfvCetatenie. ReadControls runs
    ''' outside the Try, so only exceptions from UpdateParteDetalii are reported by this handler's
    ''' catch.
    ''' </summary>
    Protected Sub btnModifica_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnModifica.Click
        If Page.IsValid Then
            ReadControls()

            Try
                _parteController.UpdateParteDetalii(_parte)
                DisplayInfo(GetLocalResourceObject("InfoMessage").ToString)
            Catch ex As Exception
                DisplayError(ex.Message)
            End Try
        Else
            DisplayError(Me.DisplayErrorMessage)
        End If
    End Sub

    ''' <summary>
    ''' Choosing "0" hides the language list and disables its validator, and any other choice shows
    ''' both. In either case the selection then resets to the item whose value is "0".
    ''' </summary>
    Protected Sub rblInterpret_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rblInterpret.SelectedIndexChanged
        If rblInterpret.SelectedValue = 0 Then
            ddlLimba.Visible = False
            lblLimba.Visible = False
            rfvLimba.Enabled = False
        Else
            ddlLimba.Visible = True
            lblLimba.Visible = True
            rfvLimba.Enabled = True
        End If
        ddlLimba.SelectedValue = "0"
    End Sub

#End Region

End Class
