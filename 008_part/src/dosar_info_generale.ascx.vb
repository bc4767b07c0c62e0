#Region "Imports"
Imports System.Text

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.ClientScriptManager

Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities
Imports Microsoft.ApplicationBlocks.Data

Imports EcrisControl.CourtsGridView

Imports System.Web.SessionState
#End Region

Partial Public Class DosarInfoGenerale
    Inherits CommonPage
    Implements IRequiresSessionState

#Region "Member Declarations"

    ''' <summary>
    ''' Dossier loaded by Page_Load on every request from the id_dosar query value.
    ''' SetControlValues, BindMainObjectType, GetDossierControlValues, GridDatabind and the delete
    ''' handler all read it. GetDossierControlValues changes this same instance in place and returns
    ''' it. Page_Load returns early when it is Nothing, but the postback event handlers still run
    ''' after Page_Load in the page life cycle.
    ''' </summary>
    Dim _dossier As Dossier
    ''' <summary>
    ''' Primary object of the dossier. It is looked up by dossier id together with the dossier's own
    ''' Id_tipobiectdosar, so it stays Nothing when that id has no value.
    ''' </summary>
    Dim _dossierObjectPrimary As DossierObject
    ''' <summary>
    ''' Secondary object, loaded only when the request carries id_dosar_obiect_secondary.
    ''' SetControlValues uses it to prefill the secondary object fields and to enable the modify and
    ''' delete buttons.
    ''' </summary>
    Dim _dossierObjectSecondary As DossierObject
    Dim _dossierCtr As New DossierController
    Dim _dossierObjectCtr As New DossierObjectController
    ''' <summary>
    ''' Stays 0 when the query string has no id_dosar. The dossier lookup and the archive, delete
    ''' and secondary-object handlers then all use id 0.
    ''' </summary>
    Dim _id_dosar As Int64
    Dim _id_dosar_obiect_secondary As Long

    ''' <summary>
    ''' Source of the configuration parameters. Page_Load reads the department and procedural stage
    ''' ids through it, and also the department list for the preliminary referral.
    ''' </summary>
    Dim _masterCtrl As New MasterConfigController

    ''' <summary>
    ''' Configuration ids kept as strings. They are compared with dossier fields and with session
    ''' values in Page_Load, SetControlValues and GetDossierControlValues, so they are reloaded on
    ''' every request, postbacks included.
    ''' </summary>
    Protected id_dep_sesizare, id_stadiu_sesizare As String
    Protected id_dep_ril, id_stadiu_ril As String

    ''' <summary>
    ''' Date and time parts of the dossier date, held as Object. SetControlValues fills them with
    ''' integers from the dossier, or with empty strings when the dossier has no date. ValidateForm
    ''' fills them with trimmed request values. ScrieDataDosar renders them, and
    ''' GetDossierControlValues builds a DateTime from them. Only ValidateForm sets
    ''' data_dosar_secunde, so on first load the seconds field falls back to the request parameter.
    ''' </summary>
    Protected data_dosar_ziua, data_dosar_luna, data_dosar_anul, data_dosar_ora, data_dosar_minute, data_dosar_secunde, data_dosar As Object

#End Region

#Region "Page Events"
#Region "Page Load"
    ''' <summary>
    ''' Runs on every request in this order: render hook, dossier id, dossier load, early exit when
    ''' the dossier is missing, object loads, configuration, first-load binding, then per-request
    ''' button visibility and the penal code list. Control event handlers fire after this method, so
    ''' they see the state it leaves behind.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Utilities.ResetLabels(Me)
        ' The placeholder is rendered by ScrieDataDosar at render time, after the event handlers
        ' have run. The date fields therefore show whatever SetControlValues or ValidateForm
        ' stored in the data_dosar_* fields during this request.
        phDataDosar.SetRenderMethodDelegate(AddressOf ScrieDataDosar)

        'btnStergeDossar
        btnStergeDossar.Text = Resources.GlobalResources.dosar_info_generale_btn_sterge_Text

        ' get the current dosar ID from querystring parameter
        If Not IsNothing(Request.QueryString("id_dosar")) Then
            ' Convert.ToInt64 raises FormatException when the query value is not a whole number. A
            ' missing parameter leaves _id_dosar at 0.
            _id_dosar = Convert.ToInt64(Request.QueryString("id_dosar"))
        End If

        ' When no id_dosar was given, the lookup is made with id 0.
        _dossier = _dossierCtr.GetDossierObjectById(_id_dosar)

        WcMessagePlaceholder1.ClearMessage()

        ' Exit Sub skips all binding below, including the object loads and the configuration
        ' reads, but the postback handlers are still raised afterwards.
        If IsNothing(_dossier) Then
            ' The echoed NrDosar value is HTML-encoded so that it appears as text inside the
            ' message.
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.dosar_info_generale_message_Dossie_does_not_exists & " NrDosar=" & Server.HtmlEncode(GetParamValue("NrDosar"))
            Exit Sub
        End If

        ' A dossier without an object type id gets no primary object. SetControlValues then skips
        ' the primary object block and may show the free-text Obiect row instead.
        If _dossier.Id_tipobiectdosar.HasValue Then
            _dossierObjectPrimary = _dossierObjectCtr.GetByIDDosarAndObjectType(_dossier.Id_dosar, _dossier.Id_tipobiectdosar.Value)
        End If

        ' The id is converted only when the parameter is present. A non-numeric value raises
        ' FormatException in Convert.ToInt64.
        If GetParamValue("id_dosar_obiect_secondary") <> String.Empty Then
            _id_dosar_obiect_secondary = Convert.ToInt64(GetParamValue("id_dosar_obiect_secondary"))
            _dossierObjectSecondary = _dossierObjectCtr.GetByID(_id_dosar_obiect_secondary)
        End If

        ' Hidden on every request. btnCauta_Click shows it again only when the typed object id is
        ' not found in the combo.
        phPrimaryObjectError.Visible = False

        ' Visible only when the session institution id is "1", and editable only by the dossier's
        ' creator. Both session entries must exist, because calling ToString on a missing entry
        ' raises NullReferenceException.
        chkVisibleDossier.Visible = (Session("id_institutie_curenta").ToString = "1")
        chkVisibleDossier.Enabled = (_dossier.Creator.ToString = Session("id_user").ToString)

        ' Read on every request, not only on first load. ValidateForm's callers,
        ' GetDossierControlValues and SetControlValues all compare stage and department ids
        ' against these values.
        id_dep_sesizare = _masterCtrl.GetParameters("id_dep_sesizare_prealabila").Valoare_str
        id_stadiu_sesizare = _masterCtrl.GetParameters("id_stadiu_sesizare_prealabila").Valoare_str
        id_dep_ril = _masterCtrl.GetParameters("id_dep_ril").Valoare_str
        id_stadiu_ril = _masterCtrl.GetParameters("id_stadiu_ril").Valoare_str

        Dim dtDepartamente As String

        ' On postback the controls keep their values from view state and posted data. Rebinding
        ' here would overwrite the user's edits before the button handlers read them.
        If (Not Page.IsPostBack) Then
            Binding()

            ' The If returns False when its condition holds, so the panel is visible only for
            ' institution "1" when the dossier matches either the referral stage and department or
            ' the ril stage and department. And binds tighter than OrElse. Example: institution
            ' "1", stage equals id_stadiu_sesizare and department equals id_dep_sesizare, so the
            ' first And operand is False and the panel shows. CInt raises on non-numeric
            ' configuration values. Visibility is set on first load and persists through view
            ' state.
            phSesizareICCJ.Visible = If(Session("id_institutie_curenta").ToString() <> "1" OrElse
                                        (CInt(_dossier.Id_tipstadiuprocesual) <> CInt(id_stadiu_sesizare) OrElse CInt(_dossier.Id_departament) <> CInt(id_dep_sesizare)) And
                                        (CInt(_dossier.Id_tipstadiuprocesual) <> CInt(id_stadiu_ril) OrElse CInt(_dossier.Id_departament) <> CInt(id_dep_ril)), False, True)
            If phSesizareICCJ.Visible Then
                ' Comma-separated department ids from configuration, placed directly inside the IN
                ' list of the query.
                dtDepartamente = _masterCtrl.GetParameters("departamente_sesizare_prealabila").Valoare_str
                ' Len of an empty or Nothing string is 0, so a missing parameter leaves
                ' lstDepartments unbound and empty.
                If Len(dtDepartamente) > 0 Then
                    lstDepartments.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text,
                        String.Format("SELECT id_departament, nume FROM v_Departament WHERE id_departament in ({0})", dtDepartamente))
                    lstDepartments.DataValueField = "id_departament"
                    lstDepartments.DataTextField = "nume"
                    lstDepartments.DataBind()
                End If

            End If
            ' Must follow Binding and the department bind. It selects items in lstMinoriArestati
            ' and lstDepartments, which are filled above, and it reads phSesizareICCJ.Visible,
            ' which is set just before.
            SetControlValues()
            ' Loads the grid of secondary objects on first load. The add, modify and delete
            ' handlers and the grid paging and sorting events call it again.
            GridDatabind()
        End If

        ' Both flags are evaluated on every request from the page name and an action letter: "M"
        ' for modify and "S" for delete.
        btnDosarModifica.Visible = CBool(ControlVisibility(GetCurrentPageName, "M"))
        pnlDelete.Visible = CBool(ControlVisibility(GetCurrentPageName, "S"))

        ' Runs on every request, after first-load binding. Rebinding the three items discards the
        ' posted selection, which is why BindMainObjectType, BindBothFileObjectTypeLists and
        ' WcComboObiectulPrincipal_SelectedIndexChanged read the posted value back from
        ' Request.Form.
        FillPenalCodeCombo()
        ' Only case category "1" allows the penal code filter.
        ' WcComboIdCategorieCaz_SelectedIndexChanged applies the same rule when the category
        ' changes.
        cbPenalCode.Enabled = (Me.WcComboIdCategorieCaz.combo.SelectedValue = "1")

    End Sub

    ''' <summary>
    ''' Looks up the nomenclature type of the given object and, when its Activ value is "0", shows
    ''' the label with the type name. A Nothing object leaves the label unchanged. The check is made
    ''' on the object loaded from the database, not on the item currently selected in a combo.
    ''' </summary>
    Private Sub CheckStatusObject(ByVal obiect As DossierObject, ByVal lblInactiveObject As Label)
        If Not IsNothing(obiect) Then
            Dim masterController As New NationalNomenclatureController
            Dim tip As NationalNomenclature.N_TipObiectDosar
            tip = masterController.Get_N_TipObiectDosarById(obiect.Id_tipobiectdosar)
            ' The lookup result is dereferenced directly, so the type id must exist in the
            ' nomenclature.
            If tip.Activ = "0" Then
                lblInactiveObject.Text = "Inactive obiect: " & tip.Nume
                lblInactiveObject.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The value "-1" adds no filter, "0" keeps object types whose filtru1 is 1 (or null), and "1"
    ''' keeps those above 1. BindMainObjectType and BindBothFileObjectTypeLists apply these filters.
    ''' </summary>
    Protected Sub FillPenalCodeCombo()
        Dim lstItems As New ListItemCollection
        lstItems.Add(New ListItem("-- Alegeti --", "-1"))
        lstItems.Add(New ListItem("CPP", "0"))
        lstItems.Add(New ListItem("NCPP", "1"))

        cbPenalCode.DataTextField = "Text"
        cbPenalCode.DataValueField = "Value"
        cbPenalCode.DataSource = lstItems
        cbPenalCode.DataBind()
    End Sub

    ''' <summary>
    ''' First-load setup of lists and flags that do not depend on the dossier's stored values,
    ''' except for the dossier category used in the secondary object query. SetControlValues runs
    ''' after it and selects items in the lists it fills.
    ''' </summary>
    Private Sub Binding()
        lblInactiveObjectPrincipal.Visible = False
        lblInactiveObjectSecondary.Visible = False

        ' The sursa parameter is kept in a hidden field so that btnDosarModifica_Click, on a later
        ' postback, can redirect back to the new-dossiers page after a successful save.
        hfSource.Value = GetParamValue("sursa")
        If hfSource.Value = "dosare_nou_intrate.aspx" Then
            div4btn_dosarparti.Visible = True
        Else
            div4btn_dosarparti.Visible = False
        End If

        ' The permission decides only the initial enabled state. SetControlValues disables the
        ' checkbox again for dossiers without a creator or with a restricted object type, and
        ' SetConfidentialField may re-enable it.
        If CheckDosarVisibilityPermissions() Then
            chkConfidential.Enabled = True
        Else
            chkConfidential.Enabled = False
        End If

        ' Fills the secondary combo with the active object types of the dossier's stored category,
        ' without the penal code filter. BindBothFileObjectTypeLists later rebinds it with the
        ' filter whenever the category or the penal code changes.
        WcComboObiectulSec.combo.AutoPostBack = True
        WcComboObiectulSec.AddDefaultItem = True
        WcComboObiectulSec.combo.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text,
            String.Format("SELECT id_tipobiectdosar, denumire FROM v_N_TipObiectDosar WHERE activ=1 AND id_tipcategoriecaz={0} " &
                          " ORDER BY denumire",
            _dossier.Id_tipcategoriecaz))
        WcComboObiectulSec.combo.DataValueField = "id_tipobiectdosar"
        WcComboObiectulSec.combo.DataTextField = "denumire"
        WcComboObiectulSec.combo.DataBind()

        ' Values: "-1" means nothing chosen, which btnArchivare_Click rejects; "0" means
        ' permanent; 1 to 50 are years.
        cmbPerioadaArhivare.Items.Clear()
        cmbPerioadaArhivare.Items.Add(New ListItem("---Alegeţi---", "-1"))
        cmbPerioadaArhivare.Items.Add(New ListItem("Permanent", "0"))
        cmbPerioadaArhivare.Items.Add(New ListItem("1 an", "1"))
        ' Adds items 2 to 50 with the plural label, so the list holds 52 items in total.
        For index As Int32 = 2 To 50
            cmbPerioadaArhivare.Items.Add(New ListItem(index.ToString & " ani", index.ToString))
        Next

        ' Values 1 to 4 match the tokens "|1|" to "|4|" stored in Minori_arestati.
        ' SetControlValues selects Items(0) to Items(3) by those tokens, so this order must not
        ' change.
        lstMinoriArestati.Items.Clear()
        lstMinoriArestati.Items.Add(New ListItem("cu minori", "1"))
        lstMinoriArestati.Items.Add(New ListItem("cu arestaţi", "2"))
        lstMinoriArestati.Items.Add(New ListItem("de urmărire penală", "3"))
        lstMinoriArestati.Items.Add(New ListItem("camera preliminară", "4"))
    End Sub

    ''' <summary>
    ''' Copies the loaded dossier and its objects into the form on first load only. It also binds
    ''' the dossier-dependent lists (stages, judges, alertable persons, category, main object type)
    ''' with the stored values preselected.
    ''' </summary>
    Private Sub SetControlValues()
        lblNrUnicCaz.Text = _dossier.Numar_national
        hyperLinkSolutiaSedinteiPentruDosarul.Text = _dossier.Numar_national
        ' Both links carry the dossier id in their query string.
        hyperLinkSolutiaSedinteiPentruDosarul.NavigateUrl = "dosar_detalii.aspx?id_dosar=" & _dossier.Id_dosar
        hlRepartizare.NavigateUrl = "dosar_repartizare.aspx?id_dosar=" & _dossier.Id_dosar
        tbxCompletareObiect.Text = _dossier.Obiectdosar
        chkVisibleDossier.Checked = _dossier.DossierIsVisible

        chkRejudecare.Checked = _dossier.Rejudecare_ncpp
        ' A dossier with no creator, or creator 0, always has the confidential checkbox disabled,
        ' overriding the permission check in Binding.
        If (IsNothing(_dossier.Creator) OrElse
            _dossier.Creator = 0) Then
            'necompletat de mana
            chkConfidential.Enabled = False
        End If

        'calculeaza daca sunt corpuri de delict 
        chkCorpuriDelicte.Attributes.Add("onclick", "ToggleCorpuriDelicte()")

        ' The crime objects block is shown or hidden with an inline style matching the stored
        ' flag. The checkbox's onclick calls the client function ToggleCorpuriDelicte.
        If _dossier.CrimeObjects Then
            chkCorpuriDelicte.Checked = True
            divCorpuriDelicte.Attributes.Add("style", "display:'';")
        Else
            divCorpuriDelicte.Attributes.Add("style", "display:none;")
            chkCorpuriDelicte.Checked = False
        End If
        ' The text is loaded even when the flag is off. GetDossierControlValues saves it only
        ' while the checkbox is checked.
        txtCorpuriDelicte.Text = _dossier.CrimeObjectsText

        'calculeaza nr de pers
        txtNumberOfPersons.Text = IIf(_dossier.NumberOfParties.HasValue, _dossier.NumberOfParties.ToString, "0")

        'calculeaza nr volume din dosar
        txtNumberOfComponents.Text = IIf(_dossier.NumberOfComponents.HasValue, _dossier.NumberOfComponents.ToString, "0")

        ' Numar_chr is the full typed number. GetDossierControlValues also derives the numeric
        ' Numar from its first segment.
        tbxNumar.Text = _dossier.Numar_chr
        chkConfidential.Checked = _dossier.Confidential

        ' Minori_arestati holds pipe-delimited tokens. For example, "|1|3|" selects the first and
        ' third items. InStr returns 0 for a Nothing or empty string, so nothing is selected then.
        If (InStr(1, _dossier.Minori_arestati, "|1|") > 0) Then
            lstMinoriArestati.Items(0).Selected = True
        End If
        If (InStr(1, _dossier.Minori_arestati, "|2|") > 0) Then
            lstMinoriArestati.Items(1).Selected = True
        End If

        If (InStr(1, _dossier.Minori_arestati, "|3|") > 0) Then
            lstMinoriArestati.Items(2).Selected = True
        End If
        If (InStr(1, _dossier.Minori_arestati, "|4|") > 0) Then
            lstMinoriArestati.Items(3).Selected = True
        End If

        ' Without a stored date, the empty strings make ScrieDataDosar write empty day, month and
        ' year boxes and hour and minute selects with no preselected option.
        If Not _dossier.Data.HasValue Then
            data_dosar_anul = String.Empty
            data_dosar_luna = String.Empty
            data_dosar_ziua = String.Empty
            data_dosar_ora = String.Empty
            data_dosar_minute = String.Empty
        Else
            ' Integers are stored here. ScrieDataDosar compares CStr of these against option
            ' values, so an hour of 7 selects the option with value "7".
            data_dosar_anul = _dossier.Data.Value.Year
            data_dosar_luna = _dossier.Data.Value.Month
            data_dosar_ziua = _dossier.Data.Value.Day
            data_dosar_ora = _dossier.Data.Value.Hour
            data_dosar_minute = _dossier.Data.Value.Minute
        End If

        ' An empty sDate clears the initial date control. Otherwise the stored DateTime is
        ' assigned.
        If (Not _dossier.DataInitiala.HasValue) Then
            WcDataInitiala.sDate = String.Empty
        Else
            WcDataInitiala.dDate = _dossier.DataInitiala.Value
        End If

        ' The stored stage id is compared with the string configuration ids through implicit
        ' conversion. Law texts and question content are filled only for the referral or ril
        ' stage.
        If _dossier.Id_tipstadiuprocesual = id_stadiu_sesizare Or _dossier.Id_tipstadiuprocesual = id_stadiu_ril Then
            txtLawTexts.Text = _dossier.Texte_lege
            txtContent.Text = _dossier.Continut_sesizare
        End If

        ' Depends on the visibility set in Page_Load just before this call.
        If phSesizareICCJ.Visible Then
            txtKeyWords.Text = _dossier.Cuvinte_cheie

            ' Commas are wrapped around both sides so that ids match whole values. For example,
            ' "3,12" becomes ",3,12,": item "12" matches ",12,", while item "1" looks for ",1,"
            ' and does not match.
            If Len(_dossier.Id_departamente) > 0 Then
                Dim OtherDepartments As String = "," & _dossier.Id_departamente & ","
                For Each li As ListItem In lstDepartments.Items
                    If (OtherDepartments.Contains("," & li.Value & ",")) Then
                        li.Selected = True
                    End If
                Next
            End If
        End If

        ' The free-text object row appears only for dossiers with no object type id but a
        ' non-empty Obiect text.
        If _dossier.Id_tipobiectdosar Is Nothing AndAlso
            Not String.IsNullOrEmpty(_dossier.Obiect) Then

            rowObCauzei.Visible = True
            lblObCauzei.Text = _dossier.Obiect
        Else
            rowObCauzei.Visible = False
        End If

        ' The row is shown only for a non-zero second stage. GetDossierControlValues writes
        ' Id_tipstadiuprocesual2 back only while this row is visible.
        If _dossier.Id_tipstadiuprocesual2 IsNot Nothing AndAlso _dossier.Id_tipstadiuprocesual2 <> 0 Then
            trCompoundProceduralStage.Visible = True
        Else
            trCompoundProceduralStage.Visible = False
        End If

        ' tipuri stadiu procesual
        WcComboTipStadiuProcesual.ActiveColumnIsPresent = True
        ' The default item lets "0" stand for no stage. ValidateForm rejects "0".
        WcComboTipStadiuProcesual.AddDefaultItem = True
        WcComboTipStadiuProcesual.combo.Attributes("onchange") = "OnSelid_stadiuprocesual();"
        ' Each IIf adds a WHERE clause only for institution "1" users whose session department is
        ' the referral or ril department, limiting the list to that single stage. Example: session
        ' department equals id_dep_ril, so the query becomes the base SELECT, a blank, WHERE id =
        ' id_stadiu_ril, then ORDER BY. The stored stage is passed for preselection.
        WcComboTipStadiuProcesual.BindWithSql("SELECT id, nume, activ FROM v_N_TipStadiuProcesual " & _
            IIf(Session("id_institutie_curenta").ToString = "1" AndAlso Session("id_departament").ToString = id_dep_sesizare, " WHERE id = " & id_stadiu_sesizare, " ") & _
            IIf(Session("id_institutie_curenta").ToString = "1" AndAlso Session("id_departament").ToString = id_dep_ril, " WHERE id = " & id_stadiu_ril, " ") & _
            " ORDER BY activ DESC, nume ASC", _dossier.Id_tipstadiuprocesual)

        ' The union adds a placeholder row with id_personal 0 and id_functie 100. Sorting by
        ' id_functie descending places it ahead of any row with a lower id_functie.
        str_sql = "SELECT 0 as id_personal, ' Neselectat' as persoana, 100 As id_functie UNION " & _
            "SELECT id_personal,(functie + ' - ' + nume + ' ' + prenume) as persoana, id_functie FROM v_Personal_Informatii_Complete NOLOCK " & _
            "WHERE in_complet = 1 AND activ=1 ORDER by id_functie desc,persoana"
        Dim dst As DataSet = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, str_sql)
        id_presedinte.DataSource = dst
        id_presedinte.DataValueField = "id_personal"
        id_presedinte.DataTextField = "persoana"
        ' SelectedValue is applied only when the stored judge is among the returned rows. The
        ' DropDownList applies the cached value at DataBind and raises ArgumentOutOfRangeException
        ' for a value not in its items.
        If _dossier.JudecatorResponsabil IsNot Nothing Then
            If dst.Tables(0).Select("id_personal=" & _dossier.JudecatorResponsabil.Value).Length > 0 Then
                id_presedinte.SelectedValue = _dossier.JudecatorResponsabil
            End If
        End If
        id_presedinte.DataBind()

        ' persoane alertabile
        str_sql = "SELECT pic.id_personal, (pic.functie + ' - ' + pic.nume + ' ' + pic.prenume) as persoana " & _
            "FROM v_Personal_Informatii_Complete pic with(NOLOCK) JOIN Local_Personal_Cfg pc with(NOLOCK) ON pc.id_personal = pic.id_personal " & _
            " WHERE pc.id_departament = @id_departament AND pic.id_functie in (1,2) AND pic.activ=1 ORDER by pic.id_functie, persoana"
        ' The session department is passed as a SQL parameter. The list holds active staff with
        ' function 1 or 2 configured for that department.
        dst = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, str_sql, New SqlParameter("@id_departament", Session("id_departament")))
        lstAltePersAlertabile.DataSource = dst
        lstAltePersAlertabile.DataValueField = "id_personal"
        lstAltePersAlertabile.DataTextField = "persoana"
        lstAltePersAlertabile.DataBind()
        ' Stored ids are delimited as "|5|9|". Searching for "|" plus the value plus "|" avoids
        ' matching 5 inside 15.
        If (_dossier.AltePersoaneAlertabile IsNot Nothing AndAlso _dossier.AltePersoaneAlertabile.Length > 0) Then
            For Each lstItem As ListItem In lstAltePersAlertabile.Items
                If (_dossier.AltePersoaneAlertabile.Contains("|" & lstItem.Value & "|")) Then
                    lstItem.Selected = True
                End If
            Next
        End If

        ' These three flags are written back unchanged by GetDossierControlValues.
        acte_prealabile.Checked = _dossier.ActePrealabileFinalizate
        procedura_filtru.Checked = _dossier.ProceduraFiltruFinalizate
        camera_preliminara.Checked = _dossier.CameraPreliminaraFinalizate

        ' compound procedural stage
        WcComboCompoundProceduralStage.ActiveColumnIsPresent = True
        ' Unlike the main stage combo, the second stage combo lists every stage with no
        ' restriction and preselects Id_tipstadiuprocesual2.
        WcComboCompoundProceduralStage.AddDefaultItem = True
        WcComboCompoundProceduralStage.BindWithSql("SELECT id, nume, activ FROM v_N_TipStadiuProcesual " & _
            "ORDER BY activ DESC, nume ASC", _dossier.Id_tipstadiuprocesual2)

        ' AutoPostBack makes a category change post back at once, raising
        ' WcComboIdCategorieCaz_SelectedIndexChanged, which rebinds both object lists.
        WcComboIdCategorieCaz.combo.AutoPostBack = True
        WcComboIdCategorieCaz.ActiveColumnIsPresent = True
        WcComboIdCategorieCaz.AddDefaultItem = True
        WcComboIdCategorieCaz.BindWithSql("SELECT id, nume, activ FROM v_N_TipCategorieCaz ORDER BY activ DESC, nume ASC", _dossier.Id_tipcategoriecaz)

        ' On first load there is no posted form value, and FillPenalCodeCombo runs only later in
        ' Page_Load. The penal code filter therefore depends on whatever cbPenalCode holds at this
        ' point.
        BindMainObjectType()

        ' When the stored primary type is inactive in the nomenclature, it is flagged the same way
        ' CheckStatusObject does.
        If Not IsNothing(_dossierObjectPrimary) Then
            Dim masterController As New NationalNomenclatureController
            Dim tip As NationalNomenclature.N_TipObiectDosar
            tip = masterController.Get_N_TipObiectDosarById(_dossierObjectPrimary.Id_tipobiectdosar)
            If tip.Activ = "0" Then
                lblInactiveObjectPrincipal.Text = "Inactive obiect: " & tip.Nume
                lblInactiveObjectPrincipal.Visible = True
            End If

            ' The family violence checkbox is shown only for object types flagged in the
            ' nomenclature. Its value defaults to False when the stored flag is Nothing.
            If IsFamilyViolence(_dossierObjectPrimary.Id_tipobiectdosar) Then
                chkFamilyViolence.Visible = True
                chkFamilyViolence.Checked = False
                If _dossierObjectPrimary.Family_violence IsNot Nothing Then
                    chkFamilyViolence.Checked = _dossierObjectPrimary.Family_violence
                End If
            Else
                chkFamilyViolence.Checked = False
                chkFamilyViolence.Visible = False
            End If

            ' Overwrites the dossier-level Obiectdosar text set earlier with the primary object's
            ' own text.
            tbxCompletareObiect.Text = _dossierObjectPrimary.Obiectdosar
            If Not _dossierObjectPrimary.Obiectdosarart13cp Is Nothing Then
                chkCuAplicarea13Primary.Checked = _dossierObjectPrimary.Obiectdosarart13cp
            Else
                chkCuAplicarea13Primary.Checked = False
            End If

        End If
        ' Reads the selection that BindMainObjectType just made. The Integer conversion needs a
        ' numeric SelectedValue.
        Dim id_tipobiectdosar As Integer
        id_tipobiectdosar = WcComboObiectulPrincipal.combo.SelectedValue
        ' For these object types the confidential checkbox is locked. GetDossierControlValues
        ' forces Confidential to True and SetConfidentialField checks and locks the box for the
        ' same list, so the three lists must stay identical.
        Select Case id_tipobiectdosar
            Case PageBase.ID_CERERE_PRIVIND_INTERCEPTARI_SI_INREGISTRARI_AUDIOVIDEO,
                PageBase.ID_supravegherea_tehnică, PageBase.ID_confirmare_supraveghere_tehnica,
                PageBase.ID_prelungire_supraveghere_tehnica, PageBase.ID_retinerea_trimiterilor_postale,
                PageBase.ID_predarea_trimiterilor_postale, PageBase.ID_perchezitionarea_trimiterilor_postale,
                PageBase.ID_obtinere_date_comunicari_electronice, PageBase.ID_obtinere_date_financiare,
                PageBase.ID_conservare_transmitere_date, PageBase.ID_perchezitie,
                PageBase.ID_perchezitie_informatica, PageBase.ID_CERERE_PRIVIND_EFECTUAREA_DE_PERCHEZITII,
                PageBase.ID_adoptie, PageBase.ID_deschidere_procedura_adoptie,
                PageBase.ID_incredintare_pentru_adoptie, PageBase.ID_plasament, PageBase.ID_plasament_de_urgenta,
                PageBase.ID_prelungire_incredintare_pentru_adoptie, PageBase.ID_punere_sub_interdictie,
                PageBase.ID_revocare_incredintare_pentru_adoptie
                chkConfidential.Enabled = False
        End Select

        'aducere a datelor legate de obiectul secundar
        If Not IsNothing(_dossierObjectSecondary) Then
            ' Same inactive-type check as for the primary object, applied to the secondary object
            ' loaded from the query string.
            Dim masterController As New NationalNomenclatureController
            Dim tip As NationalNomenclature.N_TipObiectDosar
            tip = masterController.Get_N_TipObiectDosarById(_dossierObjectSecondary.Id_tipobiectdosar)
            If tip.Activ = "0" Then
                lblInactiveObjectSecondary.Text = "Inactive obiect: " & tip.Nume
                lblInactiveObjectSecondary.Visible = True
            End If

            ' Modify and delete are enabled only when a secondary object was loaded.
            ' ResetSecondaryObjectForm disables them again.
            btnModificaSecondaryObject.Enabled = True
            btnStergeSecondaryObject.Enabled = True

            ' The stored type must be among the items Binding loaded (active types of the
            ' dossier's category). Setting a value missing from bound items raises
            ' ArgumentOutOfRangeException.
            WcComboObiectulSec.combo.SelectedValue = _dossierObjectSecondary.Id_tipobiectdosar
            ' The hidden field carries the object id across postbacks.
            ' GetSecondaryObjectControlValues and the modify and delete handlers depend on it
            ' being non-empty.
            hfDosarObjectIDSecondary.Value = _dossierObjectSecondary.Id_dosar_obiect
            If IsFamilyViolence(_dossierObjectSecondary.Id_tipobiectdosar) Then
                chkFamilyViolenceSecondary.Visible = True
                chkFamilyViolenceSecondary.Checked = False
                If _dossierObjectSecondary.Family_violence IsNot Nothing Then
                    chkFamilyViolenceSecondary.Checked = _dossierObjectSecondary.Family_violence
                End If
            Else
                chkFamilyViolenceSecondary.Checked = False
                chkFamilyViolenceSecondary.Visible = False
            End If
            tbxCompletareObiectSecundar.Text = _dossierObjectSecondary.Obiectdosar
            If Not _dossierObjectSecondary.Obiectdosarart13cp Is Nothing Then
                chkCuAplicarea13Secondary.Checked = _dossierObjectSecondary.Obiectdosarart13cp
            Else
                chkCuAplicarea13Secondary.Checked = False
            End If

        End If
    End Sub

#End Region


#End Region

#Region "Private methods"
    ''' <summary>
    ''' Populates the object types from Nomenclatura Nationala based on the selected category objects
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BindBothFileObjectTypeLists()
        ' The posted value is taken straight from Request.Form because FillPenalCodeCombo, called
        ' earlier in Page_Load, rebinds cbPenalCode and loses the user's choice.
        Dim cbPenalCodeSelectedValue = Request.Form.Get(Me.cbPenalCode.UniqueID)
        If cbPenalCodeSelectedValue IsNot Nothing Then
            Me.cbPenalCode.SelectedValue = cbPenalCodeSelectedValue
        End If

        ' The category comes from the combo, not from the stored dossier. The penal code filter is
        ' added only when the category is "1", and "-1" adds nothing.
        Dim strSql = New StringBuilder(String.Format("SELECT id_tipobiectdosar, denumire FROM v_N_TipObiectDosar WHERE activ=1 AND id_tipcategoriecaz={0}", WcComboIdCategorieCaz.combo.SelectedValue))
        If WcComboIdCategorieCaz.combo.SelectedValue = "1" Then
            If cbPenalCode.SelectedValue.Equals("0") Then
                strSql.Append(" AND IsNull(filtru1,1)=1")
            ElseIf cbPenalCode.SelectedValue.Equals("1") Then
                strSql.Append(" AND IsNull(filtru1,1)>1")
            End If
        End If
        strSql.Append(" ORDER BY denumire")

        ' Items are cleared first so that BindWithSql does not append to the old list. Nothing is
        ' passed, so no type is preselected after a filter change.
        WcComboObiectulPrincipal.combo.Items.Clear()
        WcComboObiectulPrincipal.combo.AutoPostBack = True
        WcComboObiectulPrincipal.AddDefaultItem = True
        WcComboObiectulPrincipal.BindWithSql(strSql.ToString, Nothing)

        ' The secondary combo gets exactly the same filtered query as the primary combo.
        WcComboObiectulSec.combo.Items.Clear()

        WcComboObiectulSec.AddDefaultItem = True
        WcComboObiectulSec.BindWithSql(strSql.ToString, Nothing)
    End Sub

    ''' <summary>
    ''' Unlike BindBothFileObjectTypeLists, it uses the dossier's stored category, applies the penal
    ''' filter for any category, and preselects the stored object type.
    ''' </summary>
    Private Sub BindMainObjectType()
        Dim cbPenalCodeSelectedValue = Request.Form.Get(Me.cbPenalCode.UniqueID)
        If cbPenalCodeSelectedValue IsNot Nothing Then
            Me.cbPenalCode.SelectedValue = cbPenalCodeSelectedValue
        End If

        Dim strSql = New StringBuilder(String.Format("SELECT id_tipobiectdosar, denumire FROM v_N_TipObiectDosar WHERE activ=1 AND id_tipcategoriecaz={0}", _dossier.Id_tipcategoriecaz))
        If cbPenalCode.SelectedValue.Equals("0") Then
            strSql.Append(" AND IsNull(filtru1,1)=1")
        ElseIf cbPenalCode.SelectedValue.Equals("1") Then
            strSql.Append(" AND IsNull(filtru1,1)>1")
        End If

        strSql.Append(" ORDER BY denumire")

        WcComboObiectulPrincipal.combo.Items.Clear()
        WcComboObiectulPrincipal.combo.AutoPostBack = True
        WcComboObiectulPrincipal.AddDefaultItem = True
        WcComboObiectulPrincipal.BindWithSql(strSql.ToString, _dossier.Id_tipobiectdosar)
    End Sub
    ''' <summary>
    '''  sets the control values to Dosar entity for usage in update statements
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetDossierControlValues() As Dossier
        ' Writes the form values into the loaded _dossier and returns that same instance.
        ' ValidateForm must run first: it loads the data_dosar_* fields from the request, and on a
        ' postback those fields otherwise hold Nothing, so the DateTime constructor below would
        ' receive 0 for year, month and day.
        With _dossier
            .Id_tipcategoriecaz = WcComboIdCategorieCaz.combo.SelectedValue

            ' Numar_chr keeps the typed text. Numar gets the first segment only when it is
            ' numeric: "125/7/<year>" gives 125. An empty box clears Numar_chr but leaves Numar
            ' unchanged.
            If Not (tbxNumar.Text.Trim = String.Empty) Then
                .Numar_chr = tbxNumar.Text
                If (IsNumeric(Split(tbxNumar.Text.Trim, "/")(0))) Then
                    .Numar = Split(tbxNumar.Text, "/")(0)
                End If
            Else
                .Numar_chr = Nothing
            End If

            ' String parts such as "07" convert implicitly to Integer. Invalid combinations raise
            ' ArgumentOutOfRangeException, which ValidateForm's VerifyDate check is meant to
            ' prevent.
            Dim _data_dosar As New DateTime(data_dosar_anul, data_dosar_luna, data_dosar_ziua, data_dosar_ora, data_dosar_minute, data_dosar_secunde)
            Dim tmp As Object = _data_dosar
            Dim val As DateTime? = Nothing
            ' tmp boxes a DateTime and is never Nothing, so Data always receives the built date.
            .Data = If(tmp Is Nothing, val, CType(tmp, Global.System.Nullable(Of Global.System.DateTime)))
            .DataInitiala = WcDataInitiala.dDate
            .Id_tipcategoriecaz = WcComboIdCategorieCaz.combo.SelectedValue
            ' Combo values are strings converted to the entity property types. ValidateForm has
            ' already rejected stage "0".
            .Id_tipstadiuprocesual = WcComboTipStadiuProcesual.combo.SelectedValue
            .JudecatorResponsabil = id_presedinte.SelectedValue
            .ActePrealabileFinalizate = acte_prealabile.Checked()
            .ProceduraFiltruFinalizate = procedura_filtru.Checked()
            .CameraPreliminaraFinalizate = camera_preliminara.Checked()
            .Rejudecare_ncpp = chkRejudecare.Checked()

            ' The second stage is written only while its row is visible, with "0" meaning none. A
            ' hidden row leaves the loaded value as it was.
            If trCompoundProceduralStage.Visible Then
                If (WcComboCompoundProceduralStage.combo.SelectedValue <> "0") Then
                    .Id_tipstadiuprocesual2 = WcComboCompoundProceduralStage.combo.SelectedValue
                Else
                    .Id_tipstadiuprocesual2 = Nothing
                End If
            End If

            .DossierIsVisible = chkVisibleDossier.Checked
            .Confidential = chkConfidential.Checked
            .Rejudecare_ncpp = chkRejudecare.Checked

            ' For the restricted object types, Confidential is saved as True whatever the checkbox
            ' shows.
            Select Case CInt(WcComboObiectulPrincipal.combo.SelectedValue)
                Case PageBase.ID_CERERE_PRIVIND_INTERCEPTARI_SI_INREGISTRARI_AUDIOVIDEO,
                    PageBase.ID_supravegherea_tehnică, PageBase.ID_confirmare_supraveghere_tehnica,
                    PageBase.ID_prelungire_supraveghere_tehnica, PageBase.ID_retinerea_trimiterilor_postale,
                    PageBase.ID_predarea_trimiterilor_postale, PageBase.ID_perchezitionarea_trimiterilor_postale,
                    PageBase.ID_obtinere_date_comunicari_electronice, PageBase.ID_obtinere_date_financiare,
                    PageBase.ID_conservare_transmitere_date, PageBase.ID_perchezitie,
                    PageBase.ID_perchezitie_informatica, PageBase.ID_CERERE_PRIVIND_EFECTUAREA_DE_PERCHEZITII,
                    PageBase.ID_adoptie, PageBase.ID_deschidere_procedura_adoptie,
                    PageBase.ID_incredintare_pentru_adoptie, PageBase.ID_plasament, PageBase.ID_plasament_de_urgenta,
                    PageBase.ID_prelungire_incredintare_pentru_adoptie, PageBase.ID_punere_sub_interdictie,
                    PageBase.ID_revocare_incredintare_pentru_adoptie
                    .Confidential = True
            End Select

            ' Rebuilt from the selections. With items 1 and 3 selected it goes "|1", "|1|3", then
            ' "|1|3|". With no selection it becomes "|0|", which matches none of the tokens
            ' SetControlValues looks for.
            .Minori_arestati = String.Empty
            Dim Delimitator As String = "|"
            For i As Integer = 0 To lstMinoriArestati.Items.Count - 1
                If lstMinoriArestati.Items(i).Selected Then
                    .Minori_arestati &= Delimitator & lstMinoriArestati.Items(i).Value
                End If
            Next
            If .Minori_arestati <> String.Empty Then
                .Minori_arestati &= Delimitator
            Else
                .Minori_arestati = "|0|"
            End If

            ' Same pipe format as Minori_arestati, but no selection leaves an empty string rather
            ' than "|0|".
            .AltePersoaneAlertabile = String.Empty
            For Each li As ListItem In lstAltePersAlertabile.Items
                If (li.Selected()) Then
                    .AltePersoaneAlertabile &= Delimitator & li.Value()
                End If
            Next
            If (.AltePersoaneAlertabile <> String.Empty) Then
                .AltePersoaneAlertabile &= Delimitator
            End If

            ' Cleared first, so saving with a stage other than referral or ril removes previously
            ' stored law texts and content.
            .Texte_lege = Nothing
            .Continut_sesizare = Nothing
            .Cuvinte_cheie = Nothing
            If .Id_tipstadiuprocesual = id_stadiu_sesizare Or .Id_tipstadiuprocesual = id_stadiu_ril Then
                .Texte_lege = txtLawTexts.Text
                .Continut_sesizare = txtContent.Text
            End If

            ' The visibility set on first load persists through view state. While the panel is
            ' hidden, Id_departamente keeps its loaded value and key words are saved as Nothing.
            If phSesizareICCJ.Visible = True Then
                .Cuvinte_cheie = txtKeyWords.Text

                Dim DepartamenteSesizareICCJ As String = ""
                For Each li As ListItem In lstDepartments.Items
                    If li.Selected Then
                        ' Builds "3,12," and then removes the trailing comma, giving "3,12", the
                        ' format SetControlValues expects when it preselects departments.
                        DepartamenteSesizareICCJ = DepartamenteSesizareICCJ & li.Value & ","
                    End If
                Next

                If Len(DepartamenteSesizareICCJ) > 0 Then
                    _dossier.Id_departamente = DepartamenteSesizareICCJ.Substring(0, Len(DepartamenteSesizareICCJ) - 1)
                Else
                    _dossier.Id_departamente = Nothing
                End If

            End If

            ' The primary object type and its details are stored on the dossier entity itself. The
            ' secondary objects are saved separately through _dossierObjectCtr.
            .Id_tipobiectdosar = CInt(WcComboObiectulPrincipal.combo.SelectedValue)
            .Obiectdosar = tbxCompletareObiect.Text
            .Obiectdosarart13cp = chkCuAplicarea13Primary.Checked
            ' A hidden checkbox always saves False, so a value left checked from a previous object
            ' type is not kept.
            .Family_violence = If(chkFamilyViolence.Visible, chkFamilyViolence.Checked, False)

            .CrimeObjects = chkCorpuriDelicte.Checked
            ' The text is saved only while the checkbox is checked, otherwise it is cleared.
            If chkCorpuriDelicte.Checked Then
                .CrimeObjectsText = txtCorpuriDelicte.Text
            Else
                .CrimeObjectsText = Nothing
            End If
            ' ValidateForm checks only IsNumeric, so a value such as 40000 raises
            ' OverflowException here. btnDosarModifica_Click calls this method before its Try
            ' block.
            .NumberOfComponents = CType(txtNumberOfComponents.Text.Trim(), Int16)
            .NumberOfParties = CType(txtNumberOfPersons.Text.Trim(), Int16)
        End With

        Return _dossier
    End Function

    ''' <summary>
    ''' checks if the server side values entered by the user are valid before updating the table
    ''' </summary>
    ''' <remarks></remarks>
    Private Function ValidateForm() As Boolean
        ' Reads the six date parts from the request into the shared fields, then checks the inputs
        ' in order and returns False at the first error, leaving its message in
        ' WcMessagePlaceholder1. The year mismatch check only sets a warning and does not stop the
        ' save.
        Dim anulBaza As String

        data_dosar_ziua = Trim(GetParamValue("data_dosar_ziua"))
        data_dosar_luna = Trim(GetParamValue("data_dosar_luna"))
        data_dosar_anul = Trim(GetParamValue("data_dosar_anul"))
        data_dosar_ora = Trim(GetParamValue("data_dosar_ora"))
        data_dosar_minute = Trim(GetParamValue("data_dosar_minute"))
        data_dosar_secunde = Trim(GetParamValue("data_dosar_secunde"))

        ' Assembled as day/month/year hour:minute:second for CDate, which parses it using the
        ' current culture.
        data_dosar = data_dosar_ziua & "/" & data_dosar_luna & "/" & data_dosar_anul & " " & data_dosar_ora & ":" & data_dosar_minute & ":" & data_dosar_secunde

        noerror = 0

        ' Day, month and year are checked before any conversion, so an invalid date is reported
        ' here rather than raising in CDate or the Date constructor.
        If Not VerifyDate(data_dosar_ziua, data_dosar_luna, data_dosar_anul) Then
            noerror = 1
            WcMessagePlaceholder1.ErrorMessage = "Data specificată de dumneavoastră este incorectă."
            WcMessagePlaceholder1.ErrorLabel = lblDataComponenta
            Return False
        End If

        ' The limit is tomorrow at midnight, so any time on the current day passes, including
        ' 23:59.
        If (CDate(data_dosar) >= (DateTime.Now.Date.AddDays(1))) Then
            noerror = 1
            WcMessagePlaceholder1.ErrorMessage = "Data specificată de dumneavoastră trebuie să fie mai mică sau egală cu data curentă."
            WcMessagePlaceholder1.ErrorLabel = lblDataComponenta
            Return False
        End If


        ' The initial date must be both valid and non-empty. An empty initial date is rejected.
        If Not (WcDataInitiala.isValid() And Not WcDataInitiala.isEmpty()) Then
            WcMessagePlaceholder1.ErrorMessage = "Data initiala specificată de dumneavoastră este incorectă."
            WcMessagePlaceholder1.ErrorLabel = lblDataInitialaComponenta
            Return False
        End If

        'verificarea materie juridica

        If WcComboIdCategorieCaz.combo.SelectedValue = "0" Then
            ' Category "0" is the default item and counts as no legal matter selected.
            WcMessagePlaceholder1.ErrorMessage = "Nu aţi specificat materia juridică!"
            WcMessagePlaceholder1.ErrorLabel = lblMateriaJuridica
            Return False
        End If

        ' check if there are no errors
        Dim _data_dosar As New Date(data_dosar_anul, data_dosar_luna, data_dosar_ziua, data_dosar_ora, data_dosar_minute, data_dosar_secunde)

        ' The dossier date may equal the initial date but may not be earlier.
        If _data_dosar < WcDataInitiala.dDate Then
            noerror = 4
            WcMessagePlaceholder1.ErrorMessage = "Data dosarului trebuie sa fie cel putin egala cu data initiala a dosarului."
            WcMessagePlaceholder1.ErrorLabel = lblDataComponenta
            Return False
        End If


        ' Stage "0" is the default item of WcComboTipStadiuProcesual.
        If WcComboTipStadiuProcesual.combo.SelectedValue = "0" Then
            WcMessagePlaceholder1.ErrorMessage = "Nu aţi specificat stadiul procesual al dosarului."
            WcMessagePlaceholder1.ErrorLabel = lblTipStadiuProcesual
            Return False
        End If

        If WcComboIdCategorieCaz.combo.SelectedValue = "0" Then
            WcMessagePlaceholder1.ErrorMessage = "Nu aţi specificat materia juridică în care se încadrează dosarul."
            Return False
        End If

        ' Object "0" counts as no case object selected.
        If WcComboObiectulPrincipal.combo.SelectedValue = "0" Then
            WcMessagePlaceholder1.ErrorMessage = "Nu aţi specificat obiectul cauzei!"
            WcMessagePlaceholder1.ErrorLabel = lblObiectulPrincipal
            Return False
        End If

        Dim array_date() As String = Split(lblNrUnicCaz.Text, "/")
        anulBaza = array_date(0)
        ' A non-empty number needs at least two "/" parts, with the first and last numeric.
        ' "125/7/<year>" and "125/<year>" pass; "125" alone fails because UBound is 0;
        ' "A1/7/<year>" fails.
        If (Len(tbxNumar.Text.Trim) <> 0) Then
            Dim array_date_tbxNumar() As String = Split(tbxNumar.Text.Trim, "/")
            If (IsNumeric(array_date_tbxNumar(0))) Then
                anulBaza = array_date_tbxNumar(0)
            End If
            If (UBound(array_date_tbxNumar) < 1) Then
                WcMessagePlaceholder1.ErrorMessage = "Numărul de dosar specificat de dumneavoastră este incorect format.<br/>Formatul este: &lt;nr.&gt;/[cod registru]/&lt;an&gt;."
                Return False
            Else
                If Not IsNumeric(array_date_tbxNumar(0)) Or Not IsNumeric(array_date_tbxNumar(UBound(array_date_tbxNumar))) Then
                    WcMessagePlaceholder1.ErrorMessage = "Numărul de dosar specificat de dumneavoastră este incorect format.<br/>Formatul este: &lt;nr.&gt;/[cod registru]/&lt;an&gt;."
                    Return False
                End If
            End If
        End If

        ' Compares the last four characters of the number with the year field. For text shorter
        ' than four characters, Mid gets a start below 1 and raises ArgumentException; the Catch
        ' then empties both values, so the warning is shown. An empty year field also triggers the
        ' warning.
        If tbxNumar.Text <> String.Empty Then
            Dim anulNumarCar As String = String.Empty
            Dim anulDataDosar As String = String.Empty
            Try
                anulNumarCar = Mid(tbxNumar.Text, tbxNumar.Text.Length - 4 + 1)
                anulDataDosar = data_dosar_anul
            Catch ex As Exception
                anulNumarCar = String.Empty
                anulDataDosar = String.Empty
            End Try
            If anulDataDosar.Equals(String.Empty) Or Not anulNumarCar.Equals(anulDataDosar) Then
                WcMessagePlaceholder1.WarningMessage = "ATENTIE!<br /><br />Anul din numarul dosarului nu coincide cu<br />anul din data dosarului!"
            End If
        End If

        ' Both counts must be numeric. GetDossierControlValues converts them to Int16 afterwards.
        If Not IsNumeric(txtNumberOfComponents.Text.Trim) Then
            WcMessagePlaceholder1.ErrorMessage = "Numărul de volume este incorect."
            Return False
        End If
        If Not IsNumeric(txtNumberOfPersons.Text.Trim) Then
            WcMessagePlaceholder1.ErrorMessage = "Numărul de părţi este incorect."
            Return False
        End If

        ' The limits are checked even when the fields are not shown; the maxima are 500, 1000 and
        ' 500 characters.
        If (txtLawTexts.Text.Length > 500) Then
            WcMessagePlaceholder1.ErrorMessage = "Textele de lege de interpretat nu pot depăşi 500 caractere."
            Return False
        End If
        If (txtContent.Text.Length > 1000) Then
            WcMessagePlaceholder1.ErrorMessage = "Întrebarea prealabilă adresată nu poate depăşi 1000 caractere."
            Return False
        End If
        If (txtKeyWords.Text.Length > 500) Then
            WcMessagePlaceholder1.ErrorMessage = "Cuvintele cheie nu pot depăşi 500 caractere."
            Return False
        End If

        Return True

    End Function

#End Region

#Region "Control Events"

    ''' <summary>
    ''' Runs after Page_Load. Category "1" enables the penal code filter; any non-zero category
    ''' rebinds both object lists, and "0" empties both.
    ''' </summary>
    Protected Sub WcComboIdCategorieCaz_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles WcComboIdCategorieCaz.SelectedIndexChanged
        cbPenalCode.Enabled = IIf(WcComboIdCategorieCaz.combo.SelectedValue = "1", True, False)
        If WcComboIdCategorieCaz.combo.SelectedValue <> "0" Then
            BindBothFileObjectTypeLists()
        Else
            WcComboObiectulSec.combo.Items.Clear()
            WcComboObiectulPrincipal.combo.Items.Clear()
        End If
    End Sub


    ''' <summary>
    ''' Archives the dossier for the chosen period. A return value of 0 means success. Any outcome
    ''' that does not throw ends in a redirect to the archive search page, and the redirect ends the
    ''' response, so the success message set before it is not rendered.
    ''' </summary>
    Protected Sub btnArchivare_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnArchivare.Click
        Dim periodaDeArhivare As Integer

        If cmbPerioadaArhivare.SelectedValue = "-1" Then
            WcMessagePlaceholder1.ErrorMessage = "Nu aţi specificat perioada de arhivare."
            WcMessagePlaceholder1.ErrorLabel = lblPerioadaArhivare
            Exit Sub
        End If

        ' This local variable hides the _dossier field. Only Id_dosar is set on it before it is
        ' passed to Archive.
        Dim _dossier As New Dossier
        periodaDeArhivare = Convert.ToInt32(cmbPerioadaArhivare.SelectedValue)
        _dossier.Id_dosar = _id_dosar

        Try
            If _dossierCtr.Archive(_dossier, periodaDeArhivare) = 0 Then
                WcMessagePlaceholder1.SuccesfulMessage = "Dosarul a fost introdus în arhivă."
            End If
        Catch ex As Exception
            WcMessagePlaceholder1.ErrorMessage = "Eroare la arhivarea dosarului." & ex.Message
            Exit Sub
        End Try

        Response.Redirect("arhivare_dosar_cautare.aspx")
    End Sub
    ''' <summary>
    ''' Validation, then copying the form into the loaded dossier, then Update and UpdateComplexity.
    ''' Both calls must return 0 for the success message.
    ''' </summary>
    Protected Sub btnDosarModifica_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDosarModifica.Click
        If ValidateForm() Then
            Dim dossierToSave As Dossier = GetDossierControlValues()

            Try

                ' And does not short-circuit, so UpdateComplexity runs even when Update returns
                ' non-zero.
                If (_dossierCtr.Update(dossierToSave, Session("id_user")) = 0 And _dossierCtr.UpdateComplexity(dossierToSave) = 0) Then
                    WcMessagePlaceholder1.SuccesfulMessage = "Informaţiile au fost salvate."

                    If hfSource.Value = "dosare_nou_intrate.aspx" Then
                        ' Response.Redirect inside the Try raises ThreadAbortException. The Catch
                        ' sets the error message, but the runtime raises the exception again at
                        ' the end of the block, so the redirect still completes.
                        Response.Redirect("dosare_nou_intrate.aspx")
                    End If
                End If
            Catch ex As Exception
                WcMessagePlaceholder1.ErrorMessage = "Eroare la setarea informaţiilor."
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Deletion is refused when Version_History holds any row whose id_dosar_src is this dossier.
    ''' Otherwise the delete goes through with the typed reason and the action code "D".
    ''' </summary>
    Protected Sub btnStergeDossar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStergeDossar.Click
        Dim count_version_src As Object = Utilities.GetSomethingFromSomething("count(*) as nr", "Version_History", "id_dosar_src=" & _id_dosar)

        If Not count_version_src Is DBNull.Value And CInt(count_version_src) <> 0 Then
            WcMessagePlaceholder1.ErrorMessage = "Dosarul a fost versionat, ştergerea nu este permisă."
        Else
            Try
                ' A return of 0 redirects to the dossier creation page. The client script built in
                ' Page_PreRender has already required a reason of at least three characters and a
                ' confirmation.
                If (_dossierCtr.Delete(_dossier, Session("id_user"), txtMotivulStergerii.Text, "D") = 0) Then
                    Response.Redirect("dosar_creare.aspx")
                End If
            Catch ex As Exception
                ' Messages beginning with "Detalii:" are shown as they are; every other exception
                ' gets the generic deletion error.
                If ex.Message.StartsWith("Detalii:") Then
                    WcMessagePlaceholder1.ErrorMessage = ex.Message
                Else
                    WcMessagePlaceholder1.ErrorMessage = "Eroare la ştergerea dosarului."
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Value "0" means no object type is chosen. Otherwise a new object is built from the secondary
    ''' fields and inserted with the user id and the client address.
    ''' </summary>
    Protected Sub btnAdaugaSecondaryObject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAdaugaSecondaryObject.Click
        If WcComboObiectulSec.combo.SelectedValue = "0" Then
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.dosar_info_generale_message_Cannot_add_new_object_because
        Else
            Dim secondaryObject As DossierObject = GetSecondaryObjectControlValues()
            Try
                ' The grid is rebound after the Insert call whether or not it returned 0. It is
                ' not rebound when the call throws.
                If _dossierObjectCtr.Insert(secondaryObject, Convert.ToInt32(Session("id_user")), Page.Request.ServerVariables("REMOTE_ADDR")) = 0 Then
                    WcMessagePlaceholder1.SuccesfulMessage = "Obiectul dosarului a fost adaugat."
                End If
                GridDatabind()
            Catch ex As Exception
                WcMessagePlaceholder1.ErrorMessage = ex.Message
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Modifying needs both a chosen type and the object id kept in the hidden field. A failure
    ''' clears the secondary form.
    ''' </summary>
    Protected Sub btnModificaSecondaryObject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnModificaSecondaryObject.Click
        If WcComboObiectulSec.combo.SelectedValue = "0" OrElse hfDosarObjectIDSecondary.Value = String.Empty Then
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.dosar_info_generale_message_Cannot_modify_secondary_object
        Else
            Dim secondaryObject As DossierObject = GetSecondaryObjectControlValues()
            Try
                ' A return of 0 shows the success message. The grid is refreshed in either case,
                ' unless an exception occurs.
                If _dossierObjectCtr.Update(secondaryObject, Convert.ToInt32(Session("id_user")), Page.Request.ServerVariables("REMOTE_ADDR")) = 0 Then
                    WcMessagePlaceholder1.SuccesfulMessage = "Obiectul dosarului a fost modificat."
                End If
                GridDatabind()
            Catch ex As Exception
                WcMessagePlaceholder1.ErrorMessage = ex.Message
                ResetSecondaryObjectForm()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Deleting needs only the hidden object id. The form is reset after the call whether or not it
    ''' succeeds, and the grid is rebound unless an exception occurs.
    ''' </summary>
    Protected Sub btnStergeSecondaryObject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStergeSecondaryObject.Click
        If hfDosarObjectIDSecondary.Value = String.Empty Then
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.dosar_info_generale_message_Cannot_delete_secondary_object
        Else
            Dim secondaryObject As DossierObject = GetSecondaryObjectControlValues()
            Try
                If _dossierObjectCtr.Delete(secondaryObject, Convert.ToInt32(Session("id_user")), Page.Request.ServerVariables("REMOTE_ADDR")) = 0 Then
                    WcMessagePlaceholder1.SuccesfulMessage = "Obiectul dosarului a fost sters."
                End If
                ResetSecondaryObjectForm()
                GridDatabind()
            Catch ex As Exception
                WcMessagePlaceholder1.ErrorMessage = ex.Message
                ResetSecondaryObjectForm()
            End Try
        End If
    End Sub
#End Region

#Region "Private Events"
    ''' <summary>
    ''' Builds the delete button's client onclick in PreRender, after all control changes, so the
    ''' ClientID it embeds is final. Returning false from the script cancels the postback.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim jsScript As String = String.Empty

        jsScript += "javascript: "

        jsScript += "var Motivul = document.getElementById('" & txtMotivulStergerii.ClientID & "').value; "
        ' The two regular expressions trim leading and trailing whitespace. For example, "  ab "
        ' becomes "ab", whose length of 2 triggers the alert.
        jsScript += "Motivul = Motivul.replace( /^\s+/g, '' ); "
        jsScript += "Motivul = Motivul.replace( /\s+$/g, '' ); "
        jsScript += "if (Motivul.length < 3) " & _
                    "{ alert('" & Resources.GlobalResources.dosar_info_generale_alert_EnterReasonForDeletion & "'); return false; } "

        ' The confirm text lists everything deleted with the dossier. Cancelling returns false,
        ' which stops the postback.
        jsScript += "if (!confirm('Se va şterge dosarul împreună cu toate informaţiile legate de el\n" _
                    + "(părţi, participanţi, adrese ale acestora, documente, informaţii legate de circuitul dosarului, încheieri).\nSunteţi sigur că vreţi să ştergeţi acest dosar ?')) " _
                    + "return false; " _
                    + "else " _
                    + "return true;"

        btnStergeDossar.Attributes.Add("onclick", jsScript)
        txtMotivulStergerii.Attributes.Add("name", "txt_Motivul_Stergerii")
    End Sub

    ''' <summary>
    ''' Both grid events only reload the data through GridDatabind.
    ''' </summary>
    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
        GridDatabind()
    End Sub

    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles CourtsGridView1.Sorting
        GridDatabind()
    End Sub

    ''' <summary>
    ''' Resets the primary object checkboxes, restores the posted penal code (lost when
    ''' FillPenalCodeCombo rebound it), shows family violence for flagged types, and applies the
    ''' confidential rule for the new type.
    ''' </summary>
    Protected Sub WcComboObiectulPrincipal_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles WcComboObiectulPrincipal.SelectedIndexChanged
        chkFamilyViolence.Visible = False
        chkFamilyViolence.Checked() = False
        chkCuAplicarea13Primary.Checked() = False
        cbPenalCode.Enabled = (WcComboIdCategorieCaz.combo.SelectedValue = "1")

        ' Same Request.Form read as in the list binders, for the same reason.
        Dim cbPenalCodeSelectedValue = Request.Form.Get(Me.cbPenalCode.UniqueID)
        If cbPenalCodeSelectedValue IsNot Nothing Then
            Me.cbPenalCode.SelectedValue = cbPenalCodeSelectedValue
        End If

        ' The selected value string is passed directly. "0" skips the database query.
        If (IsFamilyViolence(WcComboObiectulPrincipal.combo.SelectedValue)) Then
            chkFamilyViolence.Visible = True
        Else
            chkFamilyViolence.Visible = False
        End If
        ' Checks and locks the confidential box for restricted types, and re-enables it for all
        ' other types.
        SetConfidentialField()

    End Sub

    ''' <summary>
    ''' Clears the secondary checkboxes on every change and shows the family violence box only for
    ''' flagged types.
    ''' </summary>
    Protected Sub WcComboObiectulSec_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles WcComboObiectulSec.SelectedIndexChanged
        chkFamilyViolenceSecondary.Visible = False
        chkFamilyViolenceSecondary.Checked() = False
        chkCuAplicarea13Secondary.Checked() = False


        If (IsFamilyViolence(WcComboObiectulSec.combo.SelectedValue)) Then
            chkFamilyViolenceSecondary.Visible = True
        Else
            chkFamilyViolenceSecondary.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Checks if the user has permissions to use the chkConfidential check box (marked as visible)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckDosarVisibilityPermissions() As Boolean
        ' Asks PermissionController about the visibility checkbox page key with action "A". Access
        ' requires both RetVal above 0 and UserIsAuthorised. A missing Hashtable key yields
        ' Nothing, which Convert turns into False or 0, so the result is then False.
        Dim RetVal As Integer
        Dim UserIsAuthorised As Boolean
        Dim UserHasObjectOrSectionPermission As Boolean = False
        Dim arp(6) As SqlParameter
        Dim PermissionsTable As Hashtable = PermissionController.CheckPermission("dosar_info_generale_visibilitycheckbox.aspx", "A", Session("id_user"), Session("id_departament"))

        UserIsAuthorised = Convert.ToBoolean(PermissionsTable("UserIsAuthorised"))
        RetVal = Convert.ToInt32(PermissionsTable("RetVal"))

        If RetVal > 0 And UserIsAuthorised Then
            UserHasObjectOrSectionPermission = True
        End If
        Return UserHasObjectOrSectionPermission
    End Function
#End Region

#Region "Secondary Object"

    ''' <summary>
    ''' Builds a new entity from the secondary fields on every call. The id comes from the hidden
    ''' field when it is set, and Principal is False so the row is treated as secondary.
    ''' </summary>
    Private Function GetSecondaryObjectControlValues() As DossierObject
        Dim _dossierObject_Sec As New DossierObject
        If hfDosarObjectIDSecondary.Value <> String.Empty Then
            _dossierObject_Sec.Id_dosar_obiect = hfDosarObjectIDSecondary.Value
        End If

        _dossierObject_Sec.Id_dosar = _id_dosar
        ' CInt needs a numeric selection. The add and modify handlers check for "0" first, but the
        ' delete handler does not.
        _dossierObject_Sec.Id_tipobiectdosar = CInt(WcComboObiectulSec.combo.SelectedValue)
        _dossierObject_Sec.Obiectdosarart13cp = chkCuAplicarea13Secondary.Checked
        _dossierObject_Sec.Family_violence = If(chkFamilyViolenceSecondary.Visible, chkFamilyViolenceSecondary.Checked, False)

        _dossierObject_Sec.Obiectdosar = tbxCompletareObiectSecundar.Text
        _dossierObject_Sec.Principal = False
        Return _dossierObject_Sec
    End Function

    ''' <summary>
    ''' Checks in the national nomenclature whether the object type is marked as family violence
    ''' </summary>
    ''' <remarks></remarks>
    Private Function IsFamilyViolence(ByVal obiectID As String) As Boolean
        ' Value "0" returns False without querying. When no row matches, ExecuteScalar yields
        ' Nothing and the result is False. A NULL family_violence column would make
        ' Convert.ToBoolean raise InvalidCastException.
        Dim isViolence As Boolean = False
        If obiectID <> "0" Then
            isViolence = Convert.ToBoolean(SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text,
                "SELECT family_violence FROM dbo.v_N_TipObiectDosar where id_tipobiectdosar = @id_tipobiectdosar",
                New SqlParameter("@id_tipobiectdosar", obiectID)))
        End If
        Return isViolence
    End Function

    ''' <summary>
    ''' Marks the dossier as confidential for the object types that require it
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetConfidentialField()
        ' Applies the same restricted type list used in SetControlValues and
        ' GetDossierControlValues. Any other type enables the checkbox, whatever Binding or
        ' SetControlValues decided before.
        Select Case CInt(WcComboObiectulPrincipal.combo.SelectedValue)
            Case PageBase.ID_CERERE_PRIVIND_INTERCEPTARI_SI_INREGISTRARI_AUDIOVIDEO,
                PageBase.ID_supravegherea_tehnică, PageBase.ID_confirmare_supraveghere_tehnica,
                PageBase.ID_prelungire_supraveghere_tehnica, PageBase.ID_retinerea_trimiterilor_postale,
                PageBase.ID_predarea_trimiterilor_postale, PageBase.ID_perchezitionarea_trimiterilor_postale,
                PageBase.ID_obtinere_date_comunicari_electronice, PageBase.ID_obtinere_date_financiare,
                PageBase.ID_conservare_transmitere_date, PageBase.ID_perchezitie,
                PageBase.ID_perchezitie_informatica, PageBase.ID_CERERE_PRIVIND_EFECTUAREA_DE_PERCHEZITII,
                PageBase.ID_adoptie, PageBase.ID_deschidere_procedura_adoptie,
                PageBase.ID_incredintare_pentru_adoptie, PageBase.ID_plasament, PageBase.ID_plasament_de_urgenta,
                PageBase.ID_prelungire_incredintare_pentru_adoptie, PageBase.ID_punere_sub_interdictie,
                PageBase.ID_revocare_incredintare_pentru_adoptie
                chkConfidential.Checked = True
                chkConfidential.Enabled = False
            Case Else
                chkConfidential.Enabled = True
        End Select
    End Sub

    ''' <summary>
    ''' Update grid data after changes to the Secondary Objects settings
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GridDatabind()
        ' Lists the dossier's non-primary objects (principal = 0), labelled with category and
        ' type. It needs _dossier to be loaded.
        Dim str_sql As String = String.Empty
        str_sql = str_sql & "SELECT tipcategoriecaz + ' - ' + denumire AS obiect, obiectdosar, id_dosar, id_tipobiectdosar, id_dosar_obiect, complexitate FROM v_Dosar_Obiect_Informatii_Complete nolock "
        str_sql = str_sql & String.Format("WHERE id_dosar={0} AND principal = 0", _dossier.Id_dosar)
        CourtsGridView1.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, str_sql)
        CourtsGridView1.DataBind()
    End Sub

    ''' <summary>
    ''' Returns the secondary section to its empty state. The modify and delete buttons stay
    ''' disabled until SetControlValues loads a secondary object again.
    ''' </summary>
    Private Sub ResetSecondaryObjectForm()
        btnModificaSecondaryObject.Enabled = False
        btnStergeSecondaryObject.Enabled = False
        ' The integer 0 becomes "0", the value of the default item.
        WcComboObiectulSec.combo.SelectedValue = 0
        chkCuAplicarea13Secondary.Checked = False
        tbxCompletareObiectSecundar.Text = String.Empty
        chkFamilyViolenceSecondary.Checked = False
        chkFamilyViolenceSecondary.Visible = False
    End Sub

#End Region

#Region "Primary Object search"
    ''' <summary>
    ''' Selects the primary object type whose id was typed. ClearSelection is needed first, because
    ''' a DropDownList raises an error at render when more than one item is selected. The change
    ''' handler is then called directly so that the family violence and confidential rules apply.
    ''' </summary>
    Protected Sub btnCauta_Click(sender As Object, e As EventArgs)
        Dim combo As DropDownList = WcComboObiectulPrincipal.combo
        combo.ClearSelection()
        Dim li As ListItem = combo.Items.FindByValue(txtObjectId.Text)
        If Not li Is Nothing Then
            li.Selected = True
            ' The status check uses the primary object loaded from the database, not the item just
            ' found.
            CheckStatusObject(_dossierObjectPrimary, lblInactiveObjectPrincipal)
            WcComboObiectulPrincipal_SelectedIndexChanged(WcComboObiectulPrincipal, New EventArgs)
            phPrimaryObjectError.Visible = False
        Else
            phPrimaryObjectError.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Same search for the secondary combo, with its own error placeholder and change handler.
    ''' </summary>
    Protected Sub btnSecondaryCauta_Click(sender As Object, e As EventArgs)
        Dim combo As DropDownList = WcComboObiectulSec.combo
        combo.ClearSelection()
        Dim li As ListItem = combo.Items.FindByValue(txtSecondaryObjectId.Text)
        If Not li Is Nothing Then
            li.Selected = True
            CheckStatusObject(_dossierObjectSecondary, lblInactiveObjectSecondary)
            WcComboObiectulSec_SelectedIndexChanged(WcComboObiectulSec, New EventArgs)
            phSecondaryObjectError.Visible = False
        Else
            phSecondaryObjectError.Visible = True
        End If
    End Sub
#End Region

    ''' <summary>
    '''  Selected Index changed for CPP/NCPP/OtherFiles DropDown
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub cbPenalCode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbPenalCode.SelectedIndexChanged
        ' Rebinds both object lists with the new penal code filter. BindBothFileObjectTypeLists
        ' reads the choice from the posted form.
        BindBothFileObjectTypeLists()
    End Sub

    ''' <summary>
    ''' The placeholder whose rendering Page_Load redirects to ScrieDataDosar.
    ''' </summary>
    Protected WithEvents phDataDosar As Global.System.Web.UI.WebControls.PlaceHolder

    ' The dossier's date and time, raw fields the lost markup wrote inline (read back by ValidateForm).
    Private Sub ScrieDataDosar(ByVal w As HtmlTextWriter, ByVal container As Control)
        ' The names produce data_dosar_ziua up to data_dosar_secunde, the same request keys
        ' ValidateForm reads.
        Dim parti() As String = {"ziua", "luna", "anul", "ora", "minute", "secunde"}
        Dim valori() As Object = {data_dosar_ziua, data_dosar_luna, data_dosar_anul, data_dosar_ora, data_dosar_minute, data_dosar_secunde}
        For i As Integer = 0 To 5
            ' If takes the field value unless it is Nothing, and only then falls back to the
            ' request parameter. An empty string counts as a value and is kept.
            Dim v As String = CStr(If(valori(i), GetParamValue("data_dosar_" & parti(i))))
            ' Day, month and year are free-text boxes. The value is passed through Inloc before
            ' being written into the attribute.
            If i < 3 Then
                w.Write("<input type=""text"" name=""data_dosar_" & parti(i) & """ value=""" & Inloc(v) & """ size=""4"" />")
            Else
                w.Write("<select name=""data_dosar_" & parti(i) & """>")
                ' Hour options run from 0 to 23, minute and second options from 0 to 59. An option
                ' is marked selected when v equals CStr(n), so "7" matches and "07" does not.
                For n As Integer = 0 To IIf(i = 3, 23, 59)
                    ' Option values are plain numbers while the labels are padded, so n = 7 writes
                    ' value "7" with the label "07".
                    w.Write("<option value=""" & n & """" & IIf(v = CStr(n), " selected", "") & ">" & n.ToString("00") & "</option>")
                Next
                w.Write("</select>")
            End If
            ' Writes the character at index i of the separator string. Day and month are followed
            ' by "/", year by a space, hour and minute by ":", and seconds by a space, giving the
            ' layout day/month/year hour:minute:second.
            w.Write("// :: "(i))
        Next
    End Sub

End Class
