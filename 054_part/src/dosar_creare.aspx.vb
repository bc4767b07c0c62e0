Imports System.Data.SqlClient
Imports System.Text
Imports System.Web.UI.WebControls
Imports ECRIS.Court.BusinessLogic
Imports Microsoft.ApplicationBlocks.Data

Partial Class DosarCreare
    Inherits PageBase

#Region "Declarations"
    Protected id_tipstarecaz
    ''' <summary>
    ''' Title and date editor for the previous dossier's registration date in the block written by
    ''' DosareComp. InitFormCode creates both on every request, ValidateMainFrom reads the posted
    ''' dt_DC value into data_DC_in, and it sets eronat on data_DC when a typed date is invalid.
    ''' </summary>
    Protected data_DC As CTitlu_Camp_Form
    Protected data_DC_in As CEditDate
    Protected stadiu_proc_DC As CTitlu_Camp_Form
    Protected decizie_DC As CTitlu_Camp_Form
    ''' <summary>
    ''' Tree combo for the decision type of the previous dossier. InitFormCode names it
    ''' id_tip_decizie_DC, so its posted value comes back through GetParamValueAsLong. goleste
    ''' resets its selected key and GetDataFromDB sets it.
    ''' </summary>
    Protected combo As Combo_Tree_Dinamic
    Protected numar_DC As CTitlu_Camp_Form
    Protected data_dec_DC As CTitlu_Camp_Form
    Protected data_dec_DC_in As CEditDate
    Protected sectia_DC As String
    Protected numar_decizie_DC As String
    Protected id_tipstadiuprocesual_DC
    ''' <summary>
    ''' Dossier number in the old format as typed, for example 125/2021. _Check_Numar_Chr splits it
    ''' on slashes, and Numar_Chr_Exists looks for it in v_Dosar before a save.
    ''' </summary>
    Protected numar_chr As String
    Protected nr_dosar_src As String
    Protected nr_document As String
    Protected data_document_ziua
    Protected data_document_luna
    Protected data_document_anul
    ''' <summary>
    ''' National number returned by Dosar_Adauga. It is shown in the success message and passed as
    ''' nn in the redirect that AfterSaved reads.
    ''' </summary>
    Protected numar_unic_caz_out
    Protected numar_in_registru As String
    ''' <summary>
    ''' National number typed by the user as number/institution/year. It is validated and sent to
    ''' the procedure only when genereaza_numar_unic is "2".
    ''' </summary>
    Protected numar_unic_caz

    Protected id_dosar_din_reg
    Protected id_tip_decizie_DC
    Protected style_DC
    Protected completare_obiect
    ''' <summary>
    ''' Posted values of the four dossier checkboxes, joined by ", ". SaveDossier rewrites them
    ''' between pipes, and ScrieCampuri tests them digit by digit.
    ''' </summary>
    Protected minori_arestati
    Protected obiect

    ''' <summary>
    ''' Title labels of the main form fields. InitFormCode rebuilds each of them on every request,
    ''' ValidateMainFrom sets eronat on the ones whose field failed, and ScrieCampuri writes them
    ''' next to their inputs.
    ''' </summary>
    Protected c_numar_unic_caz As CTitlu_Camp_Form
    Protected c_data As CTitlu_Camp_Form
    Protected c_data_initiala As CTitlu_Camp_Form
    Protected c_numar_chr As CTitlu_Camp_Form
    Protected c_id_tipcategoriecaz As CTitlu_Camp_Form
    Protected c_stadiuprocesual As CTitlu_Camp_Form
    Protected c_tipdocument As CTitlu_Camp_Form
    Protected c_tiptermen As CTitlu_Camp_Form
    Protected c_sursa_document As CTitlu_Camp_Form
    Protected c_data_document As CTitlu_Camp_Form
    Protected c_data_primire_document As CTitlu_Camp_Form
    Protected c_nr_dosar_src As CTitlu_Camp_Form
    Protected c_id_tipstarecaz As CTitlu_Camp_Form
    Protected c_id_tipobiectdosar As CTitlu_Camp_Form
    Protected c_violentObject As CTitlu_Camp_Form
    Protected c_secondaryObjects As CTitlu_Camp_Form

    Protected cbIerarhic As Combo_Ierarhic
    Protected cbactiv As CComboActiv

    ''' <summary>
    ''' Parts of the dossier date and time as posted. InitFormCode defaults them to now when all
    ''' three date parts are empty, and ValidateMainFrom joins them as day/month/year h:m:s for the
    ''' save.
    ''' </summary>
    Protected data_dosar_ziua
    Protected data_dosar_luna
    Protected data_dosar_anul
    Protected data_dosar_ora
    Protected data_dosar_minute
    Protected data_dosar_secunde

    Protected data_initiala_dosar_ziua
    Protected data_initiala_dosar_luna
    Protected data_initiala_dosar_anul

    Protected data_dosar
    Protected data_initiala_dosar
    ''' <summary>
    ''' "1" lets the save run without a typed national number. "2" validates numar_unic_caz and
    ''' sends it. InitFormCode uses "1" when nothing is posted, and GetDataFromDB uses "2".
    ''' </summary>
    Protected genereaza_numar_unic

    ''' <summary>
    ''' Numeric first part of the old-format number, or of the national number when the old one gave
    ''' none. It is sent as the numar_int parameter.
    ''' </summary>
    Protected numar_int
    Protected id_stadiuprocesual
    Protected id_stadiuprocesual2

    Protected id_tipdocument
    ''' <summary>
    ''' Source type of the incoming document. "0" or empty means an institution, "1" a person and
    ''' "2" no source. It decides which source values InitFormCode keeps, which ones
    ''' ValidateMainFrom requires and which parameter SaveDossier fills.
    ''' </summary>
    Protected tip_sursa
    Protected id_institutie_src
    Protected text_src

    ''' <summary>
    ''' Markup fragments ("checked", "block" or "none") that ScrieCampuri uses to preset the source
    ''' radios and to show only the block that matches the chosen source.
    ''' </summary>
    Protected checked_institutie
    Protected checked_persoana
    Protected style_institutie
    Protected style_persoana

    Protected data_document
    Protected cb As CCombo

    Protected data_primire_document_ziua
    Protected data_primire_document_luna
    Protected data_primire_document_anul
    Protected data_primire_document
    ''' <summary>
    ''' Posted controlvar value. On an insolvency installation a value of 1 makes InitFormCode
    ''' forward the dossier to the insolvency application.
    ''' </summary>
    Protected control_var As Integer
#End Region

    ''' <summary>
    ''' Binder that feeds CourtsGridView1 from the GridState returned by GetNewGridData. It is
    ''' created in OnInit.
    ''' </summary>
    Protected gb As EcrisControl.GridBinder

    Private components As System.ComponentModel.Container
    Private _isDossierSaved As Boolean

    Protected checked_nosource As String

    Protected uxNumberOfPersonsLabel As CTitlu_Camp_Form
    Protected uxNumberOfComponentsLabel As CTitlu_Camp_Form

    Protected numar_ordonata_DC As CTitlu_Camp_Form
    Protected data_ordonata_DC As CTitlu_Camp_Form
    Protected data_ordonata_DC_in As CEditDate
    Protected numar_ordonata_val_DC As String

    Private dosar_creare_numarChr_alreadyExistInDBWarning As String = "'Număr în format vechi' all"

#Region "Class constants"
    ''' <summary>
    ''' Only active materials, ordered by name. InitMaterialCombo binds them, and ValidateMainFrom
    ''' treats index 0 of the combo as no material chosen.
    ''' </summary>
    Private Const Query_SelectMaterials As String = "SELECT id, nume FROM v_N_TipCategorieCaz WHERE activ=1  ORDER BY nume ASC"
    Private id_materie_penala As Integer
    ''' <summary>
    ''' {0} takes the material id. FillMainAndSecondObjectsItems appends the penal code condition
    ''' and ORDER BY, so the text has to end with a WHERE condition.
    ''' </summary>
    Private Const Query_SelectObjectsFromMaterial As String = _
        "SELECT id_tipobiectdosar, denumire" & _
        " FROM v_N_TipObiectDosar" & _
        " WHERE activ=1" & _
        " AND id_tipcategoriecaz={0}"

    ''' <summary>
    ''' Secondary objects of the dossier in {0}: rows with principal=0, joined with their active
    ''' type name. When they are reselected in the list, only the id column is used.
    ''' </summary>
    Private Const Query_SelectSecondaryObjectFromDossierID As String = _
        "SELECT v_N_TipObiectDosar.denumire as Name, v_Dosar_Obiect.id_tipobiectdosar as id,v_Dosar_Obiect.obiectdosar as TextInfo, v_Dosar_Obiect.obiectdosarart13cp as art13, " & _
            "v_Dosar_Obiect.family_violence as family_violence FROM v_N_TipObiectDosar , v_Dosar_Obiect WHERE v_N_TipObiectDosar.id_tipobiectdosar = v_Dosar_Obiect.id_tipobiectdosar AND v_Dosar_Obiect.principal=0 AND v_N_TipObiectDosar.activ=1 AND v_Dosar_Obiect.id_dosar={0}"


    ''' <summary>
    ''' All three queries return id, nume and activ, with active rows first. The ProsFirst pair
    ''' splits institutions by judicial entity type {0}. ScrieCampuri lists the matching ones first
    ''' and the rest after them when the matter is the penal one.
    ''' </summary>
    Protected Const Query_InstitutionsDefault As String = "SELECT id, nume, activ FROM v_N_Institutie_InstantaParchetOrganCercetare ORDER BY activ DESC, nume ASC"
    Protected Const Query_InstitutionsProsFirst1 As String = "SELECT id, nume, activ FROM v_N_Institutie_InstantaParchetOrganCercetare WHERE id_tipentitatejudiciara={0} ORDER BY activ DESC, nume ASC"
    Protected Const Query_InstitutionsProsFirst2 As String = "SELECT id, nume, activ FROM v_N_Institutie_InstantaParchetOrganCercetare WHERE id_tipentitatejudiciara<>{0} ORDER BY activ DESC, nume ASC"

    ''' <summary>
    ''' SaveDossier runs Dosar_Adauga inside its transaction. SaveSecondaryObjetcs runs
    ''' Dosar_Obiect_Adauga once per selected secondary object, in that same transaction.
    ''' </summary>
    Private Const StoredProc_Insert_Dosar As String = "Dosar_Adauga"
    Private Const StoredProc_Add_Dossier_Object As String = "Dosar_Obiect_Adauga"
#End Region

    ''' <summary>
    ''' Judicial entity type of prosecutors' offices, read from the master configuration on every
    ''' load and formatted into the ProsFirst queries.
    ''' </summary>
    Protected _prosecutorInstitutionsID As Integer


#Region "Data grid queries"
    ''' <summary>
    ''' {0} is the session department. GetNewGridData appends ORDER BY id_dosar DESC, so the newest
    ''' dossiers come first.
    ''' </summary>
    Protected GridQueryNormal = "SELECT numar_chr, tipstadiuprocesual, Year(data) as DYear, id_dosar, data, numar, numar_national, tipstadiuprocesualobiectdosar, tipobiectdosar, obiect, obiectdosar, DepartamentNume " & _
        " FROM v_Dosar_Creare nolock" & _
        " WHERE id_departament={0}"

    ''' <summary>
    ''' {0} is the session user id, and only rows with automat = 1 are listed. The department column
    ''' is aliased to DepartamentNume so the grid finds that name under both queries.
    ''' </summary>
    Protected GridQueryDepartment = "SELECT numar_chr, tipstadiuprocesual, Year(data) as DYear, id_dosar, data, numar_national, tipstadiuprocesualobiectdosar, tipobiectdosar, obiect, obiectdosar, departament as DepartamentNume" & _
        " FROM v_Dosar_Repartizare_Departament nolock" & _
        " WHERE id_personal = {0}" & _
        " AND automat = 1"

#End Region
    Protected _masterConfigController As New MasterConfigController

    ''' <summary>
    ''' Department and stage ids for sesizare and ril, read as strings from the configuration.
    ''' Page_Load compares the departments with the session to show phSesizareICCJ. SaveDossier and
    ''' LogDossierAddOperation compare the stages with id_stadiuprocesual to decide whether the
    ''' referral texts are sent and logged.
    ''' </summary>
    Protected id_dep_sesizare As String
    Protected id_stadiu_sesizare As String
    Protected id_dep_ril As String
    Protected id_stadiu_ril As String

    ''' <summary>
    ''' Typed view of the request profile. CType throws if the profile is of another type.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' The grid binder is wired before MyBase.OnInit runs. Its session key is the name of this
    ''' page's base type; for an ASP.NET page compiled from this code-behind, that is this class's
    ''' name. NewGridData calls GetNewGridData whenever the binder needs fresh rows.
    ''' </summary>
    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        components = New System.ComponentModel.Container()
        gb = New EcrisControl.GridBinder(components)
        gb.Grid = CourtsGridView1
        gb.Page = Me
        gb.SessionKey = Me.GetType().BaseType.ToString
        AddHandler gb.NewGridData, AddressOf GetNewGridData

        MyBase.OnInit(e)
    End Sub

    ''' <summary>
    ''' Chooses the query from chbDistributionPerDepartment. When checked, it lists the dossiers
    ''' distributed automatically to the current user; when unchecked, the dossiers of the session
    ''' department. Either way rows come newest first, and id_dosar is the key column of the
    ''' returned GridState.
    ''' </summary>
    Protected Function GetNewGridData(ByVal sender As Object, ByVal e As EventArgs) As ECRIS.Court.BusinessLogic.Misc.DataFetcher.GridState

        Dim showDepartmentDossiers = chbDistributionPerDepartment.Checked

        Dim ConditionQuery As String = CType(IIf(showDepartmentDossiers, String.Format(GridQueryDepartment, Session("id_user")), String.Format(GridQueryNormal, Session("id_departament"))), String)
        ConditionQuery &= " ORDER BY id_dosar DESC"
        Dim returnGridState As ECRIS.Court.BusinessLogic.Misc.DataFetcher.GridState

        returnGridState = New ECRIS.Court.BusinessLogic.Misc.DataFetcher.GridState( _
            ConnectionString, ConditionQuery, New String() {"id_dosar"})

        Return returnGridState
    End Function

    ''' <summary>
    ''' Order matters here. InitFormCode fills the fields from the post and creates the titles
    ''' before anything reads them. The two render delegates defer validation, saving and field
    ''' output to render time, after this request's change and click handlers. On a first GET the
    ''' lists, grid and departments are set up, and a dossier named in the request is loaded.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The rights check the lost markup ran before the form (adauga: the right to add).
        libSecurity_load() : libSecurity_check()
        InitFormCode()
        phMesaje.SetRenderMethodDelegate(AddressOf ScrieMesaje)
        phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)

        _prosecutorInstitutionsID = CInt(_masterConfigController.GetParameters("id_institutie_parchet").Valoare_int)
        id_materie_penala = CInt(_masterConfigController.GetParameters("id_materie_penala").Valoare_int)
        phPrimaryObjectError.Visible = False

        id_dep_sesizare = _masterConfigController.GetParameters("id_dep_sesizare_prealabila").Valoare_str
        id_stadiu_sesizare = _masterConfigController.GetParameters("id_stadiu_sesizare_prealabila").Valoare_str

        id_dep_ril = _masterConfigController.GetParameters("id_dep_ril").Valoare_str
        id_stadiu_ril = _masterConfigController.GetParameters("id_stadiu_ril").Valoare_str
        ' The sesizare panel shows only when the session institution is "1" and the session
        ' department is either the sesizare or the ril department from the configuration.
        phSesizareICCJ.Visible = (Session("id_institutie_curenta").ToString = "1" AndAlso _
                                (Session("id_departament").ToString = id_dep_sesizare Or Session("id_departament").ToString = id_dep_ril))

        If Not Page.IsPostBack Then
            ResetValues()
            setDistributionPerDepartment()
            InitGrid()

            If Me.phSesizareICCJ.Visible Then
                Dim departieIDS As String
                ' The configuration value is a comma-separated list of department ids that goes
                ' straight into the IN clause. An empty value leaves the list unbound.
                departieIDS = _masterConfigController.GetParameters("departamente_sesizare_prealabila").Valoare_str
                If Len(departieIDS) > 0 Then
                    lstDepartments.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, String.Format("SELECT id_departament, nume FROM v_Departament WHERE id_departament in ({0})", departieIDS))
                    lstDepartments.DataValueField = "id_departament"
                    lstDepartments.DataTextField = "nume"
                    lstDepartments.DataBind()
                End If
            End If

            LoadDetalii()
        End If
        ' These calls also run on postbacks. The confidential checkbox follows the main object
        ' selected now. The penal code combo is rebound each time, which is why
        ' FillMainAndSecondObjectsItems and the object change handler take its choice from
        ' Request.Form.
        setConfidentialField()
        FillPenalCodeCombo()
    End Sub


    ''' <summary>
    ''' Users with the distribution right see the checkbox, preset from the este_registratura flag
    ''' of their department. Everyone else gets it hidden and unchecked. That makes GetNewGridData
    ''' use the department query and SaveDossier send DepartmentDistribute as False.
    ''' </summary>
    Private Sub setDistributionPerDepartment()
        If CheckDosarDepartmentDistributionPermissions() Then
            chbDistributionPerDepartment.Visible = True
            chbDistributionPerDepartment.Checked = CBool(SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, "SELECT este_registratura FROM v_departament WHERE id_departament=" & Session("id_departament")))
        Else
            chbDistributionPerDepartment.Visible = False
            chbDistributionPerDepartment.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Forces the confidential checkbox on when the selected main object is one of the listed
    ''' kinds. Other objects leave its state alone, so a box checked for an earlier object stays
    ''' checked. The checkbox is editable only with the visibility right. With the placeholder
    ''' selected the value is -1, which matches no case.
    ''' </summary>
    Private Sub setConfidentialField()
        Select Case CInt(Me.id_tipobiect_cnt.SelectedItem.Value)
            Case ID_CERERE_PRIVIND_INTERCEPTARI_SI_INREGISTRARI_AUDIOVIDEO, ID_supravegherea_tehnică, _
                 ID_confirmare_supraveghere_tehnica, ID_prelungire_supraveghere_tehnica, _
                 ID_retinerea_trimiterilor_postale, ID_predarea_trimiterilor_postale, _
                 ID_perchezitionarea_trimiterilor_postale, ID_obtinere_date_comunicari_electronice, _
                 ID_obtinere_date_financiare, ID_conservare_transmitere_date, ID_perchezitie, _
                 ID_perchezitie_informatica, ID_CERERE_PRIVIND_EFECTUAREA_DE_PERCHEZITII, ID_adoptie, _
                 ID_deschidere_procedura_adoptie, ID_incredintare_pentru_adoptie, ID_plasament, _
                 ID_plasament_de_urgenta, ID_prelungire_incredintare_pentru_adoptie, ID_punere_sub_interdictie, _
                 ID_revocare_incredintare_pentru_adoptie
                uxPrivateDossierCheckBox.Checked = True
        End Select

        If CheckDosarVisibilityPermissions() Then
            uxPrivateDossierCheckBox.Enabled = True
        Else
            uxPrivateDossierCheckBox.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Asks PermissionController for right "A" on dosar_info_generale_visibilitycheckbox.aspx for
    ''' the session user and department. The result is True only when RetVal is above 0 and
    ''' UserIsAuthorised is true, so a RetVal of 0 denies even an authorised user.
    ''' </summary>
    Private Function CheckDosarVisibilityPermissions() As Boolean
        Dim returnValue As Boolean = False

        Dim sqlParameters(6) As SqlClient.SqlParameter
        Dim rightsCol As Hashtable = PermissionController.CheckPermission("dosar_info_generale_visibilitycheckbox.aspx", "A", Session("id_user"), Session("id_departament"))
        Dim userIsAuthorised As Boolean = Convert.ToBoolean(rightsCol("UserIsAuthorised"))

        ' doar daca e ok
        Dim retVal As Integer = Convert.ToInt32(rightsCol("RetVal"))

        If retVal > 0 And userIsAuthorised = True Then
            returnValue = True
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Returns the entry part of the form to its first-load state. No stage is selected, no
    ''' old-format number is remembered in Session, the materials are rebound, and both object lists
    ''' hold only the placeholder with value -1.
    ''' </summary>
    Protected Sub ResetValues()
        id_stadiuprocesual = 0
        Session("OldNumarChar") = Nothing
        InitMaterialCombo()
        DisableDossierObjectsCombo()
        DisableDossierSecondaryObjectsList()
    End Sub

    ''' <summary>
    ''' Reselects the secondary objects of an existing dossier. It needs the secondary list already
    ''' filled for the dossier's material, which GetDataFromDB does just before calling it.
    ''' </summary>
    Protected Sub _SetControlValues()
        If Utilities.IsNullValue(id_dosar, True) = False Then
            SetSecondObjectsDSFromExistingDossier()
        End If
    End Sub

    ''' <summary>
    ''' Reloads both object lists for the posted material. The penal code combo is enabled only when
    ''' the posted material value is 1; otherwise it keeps its items but cannot be changed.
    ''' </summary>
    Protected Sub id_tipcategoriecaz_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
    Handles id_tipcategoriecaz_cnt.SelectedIndexChanged
        UpdateMainAndSecondObjects(GetParamValue("id_tipcategoriecaz_cnt"))
        cbPenalCode.Enabled = (GetParamValue("id_tipcategoriecaz_cnt") = 1)
    End Sub

    ''' <summary>
    ''' Binds three fixed choices on every request. -1 means no filter, and 0 (CPP) and 1 (NCPP)
    ''' choose the filtru1 condition in FillMainAndSecondObjectsItems.
    ''' </summary>
    Protected Sub FillPenalCodeCombo()
        Dim items = New ListItemCollection
        items.Add(New ListItem("-- Alegeti --", "-1"))
        items.Add(New ListItem("CPP", "0"))
        items.Add(New ListItem("NCPP", "1"))
        cbPenalCode.DataTextField = "Text"
        cbPenalCode.DataValueField = "Value"
        cbPenalCode.DataSource = items
        cbPenalCode.DataBind()
    End Sub

    ''' <summary>
    ''' A positive material id empties both lists, hides and clears the family violence answer, and
    ''' refills the lists from the database. Zero or less shows the placeholders instead. Any
    ''' earlier selection in either list is lost in both cases.
    ''' </summary>
    Protected Sub UpdateMainAndSecondObjects(ByRef MaterialID As Integer)
        If MaterialID > 0 Then
            id_tipobiect_cnt.SelectedIndex = -1
            id_tipobiect_cnt.Items.Clear()
            id_tipobiect_cnt.Enabled = True
            DisableFamilyViolenceFields()

            uiSecondaryObjectsList.Items.Clear()
            uiSecondaryObjectsList.Enabled = True

            FillMainAndSecondObjectsItems(MaterialID)
        Else
            DisableDossierObjectsCombo()
            DisableDossierSecondaryObjectsList()
        End If
    End Sub

    ''' <summary>
    ''' Both lists come from one query result. The penal code filter treats a null filtru1 as 1.
    ''' With rows whose filtru1 is null, 1 and 2, CPP (0) keeps the first two, NCPP (1) keeps only
    ''' the third, and the -1 placeholder keeps all three.
    ''' </summary>
    Private Sub FillMainAndSecondObjectsItems(ByVal category_id As Integer)
        If category_id > 0 Then
            Dim mainObjectResultSet As DataSet

            Dim sql As New StringBuilder(String.Format(Query_SelectObjectsFromMaterial, category_id))
            ' The combo was rebound in Page_Load, so the posted choice is restored from the raw
            ' form before its value decides the filter.
            Dim s = Request.Form.Get("cbPenalCode")
            If s IsNot Nothing Then
                cbPenalCode.SelectedValue = s
            End If

            If cbPenalCode.SelectedValue.Equals("0") Then
                sql.Append(" AND IsNull(filtru1,1)=1")
            ElseIf cbPenalCode.SelectedValue.Equals("1") Then
                sql.Append(" AND IsNull(filtru1,1)>1")
            End If

            sql.Append(" ORDER BY denumire")

            mainObjectResultSet = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sql.ToString())

            id_tipobiect_cnt.DataValueField = "id_tipobiectdosar"
            id_tipobiect_cnt.DataTextField = "denumire"

            uiSecondaryObjectsList.DataValueField = "id_tipobiectdosar"
            uiSecondaryObjectsList.DataTextField = "denumire"

            ' For the penal matter the main combo takes the rows in the order SQL returned them.
            ' For other matters, a DataView sorted by denumire is copied into a new table. The
            ' secondary list always gets the query result unchanged.
            id_tipobiect_cnt.DataSource = IIf(category_id = id_materie_penala, mainObjectResultSet, New DataView(mainObjectResultSet.Tables(0), "", "denumire ASC", DataViewRowState.CurrentRows).ToTable)
            uiSecondaryObjectsList.DataSource = mainObjectResultSet

            id_tipobiect_cnt.DataBind()
            uiSecondaryObjectsList.DataBind()
            ' ValidateMainFrom treats index 0 of this combo as no object chosen.
            Utilities.SetItemAlegati(id_tipobiect_cnt)
        End If
    End Sub

    Private Sub DisableDossierSecondaryObjectsList()
        uiSecondaryObjectsList.Items.Clear()
        uiSecondaryObjectsList.Items.Add(New ListItem(Resources.GlobalResources.Please_Select_a_Material, CType(-1, String)))
        uiSecondaryObjectsList.Enabled = False
    End Sub

    ''' <summary>
    ''' The placeholder carries value -1. IsFamilyViolenceObject rejects it, it matches none of the
    ''' confidential object ids, and SaveSecondaryObjetcs skips it because it is not above -1.
    ''' </summary>
    Private Sub DisableDossierObjectsCombo()
        id_tipobiect_cnt.Items.Clear()
        id_tipobiect_cnt.Items.Add(New ListItem(Resources.GlobalResources.Please_Select_a_Material, CType(-1, String)))
        id_tipobiect_cnt.Enabled = False
    End Sub

    ''' <summary>
    ''' The material combo is rebound from the database each time ResetValues runs, so its selection
    ''' returns to the first item.
    ''' </summary>
    Private Sub InitMaterialCombo()
        id_tipcategoriecaz_cnt.DataSource = SqlHelper.ExecuteDataset(ConnectionString, _
                CommandType.Text, Query_SelectMaterials, New SqlParameter())
        id_tipcategoriecaz_cnt.DataTextField = "nume"
        id_tipcategoriecaz_cnt.DataValueField = "id"
        id_tipcategoriecaz_cnt.DataBind()
        Utilities.SetItemAlegati(id_tipcategoriecaz_cnt)
    End Sub

    ''' <summary>
    ''' Loads a dossier only for a non-empty numeric id_dosar. Request searches the query string,
    ''' form, cookies and server variables in turn, so a posted field with that name also counts.
    ''' </summary>
    Public Sub LoadDetalii()
        If Not String.IsNullOrEmpty(Request("id_dosar")) AndAlso IsNumeric(Request("id_dosar")) Then
            id_dosar = Request("id_dosar")
            GetDataFromDB()
        End If
    End Sub

    ''' <summary>
    ''' The columns added below are replaced together with the whole DataSet by the query result.
    ''' The loop reads only the id column of each returned row.
    ''' </summary>
    Private Sub SetSecondObjectsDSFromExistingDossier()

        Dim sql As String = String.Format(Query_SelectSecondaryObjectFromDossierID, id_dosar)
        Dim resultset As New DataSet

        resultset.Tables.Add("Table1")
        resultset.Tables(0).Columns.Add("Name")
        resultset.Tables(0).Columns.Add("id")
        resultset.Tables(0).Columns.Add("TextInfo")
        resultset.Tables(0).Columns.Add("art13")

        Dim dccolumn As DataColumn = resultset.Tables(0).Columns.Add("family_violence")
        dccolumn.DataType = GetType(Integer)

        ' Rows come from v_Dosar_Obiect for this dossier with principal=0. Each id is looked up
        ' among the list items filled for the current material and penal code.
        resultset = SqlHelper.ExecuteDataset(connectionStr, CommandType.Text, sql)

        For Each dataRow As DataRow In resultset.Tables(0).Rows
            'We do not compare old secondary object further, so the order is not a problem as mention ecris-248
            ' An object the list does not hold (another matter, or filtered out) is not selected.
            Dim item As ListItem = uiSecondaryObjectsList.Items.FindByValue(CStr(dataRow("id")))
            If item IsNot Nothing Then item.Selected = True
        Next
    End Sub

    ''' <summary>
    ''' Inserts one dossier-object row per selected secondary item, inside the caller's transaction,
    ''' so the rows are committed or rolled back together with the dossier. It returns True when
    ''' every insert succeeds. A failed insert throws instead of returning.
    ''' </summary>
    Protected Function SaveSecondaryObjetcs(ByVal dossierID As Long, ByVal transaction As SqlTransaction) As Boolean
        Dim dossierObjectID As Long = -1

        'Cicle through all list items and check if each of them are selected or not
        Dim indicesSelected() As Integer = uiSecondaryObjectsList.GetSelectedIndices
        ' GetSelectedIndices already gives only selected items. The value is parsed into a Long,
        ' and the placeholder's -1 fails the test below.
        For Each itemIndex As Integer In indicesSelected
            If uiSecondaryObjectsList.Items(itemIndex).Selected Then
                'Get the item's value
                Long.TryParse(uiSecondaryObjectsList.Items(itemIndex).Value, dossierObjectID)

                'If was id not in first loop, insert new dosar object
                If dossierObjectID > -1 Then

                    ' Each insert sends only the dossier and the object type, with null text,
                    ' article 13 flag, family violence and numar_national_sursa, and addStatistics
                    ' set to 0. The user and client address travel with every row.
                    Dim retVal As Integer
                    Dim retValParameter As New SqlParameter("RetVal", SqlDbType.Int)
                    retValParameter.Direction = ParameterDirection.ReturnValue

                    Dim idDosarParameter As New SqlParameter("id_dosar", SqlDbType.BigInt)
                    Dim idTipobiectdosarParameter As New SqlParameter("id_tipobiectdosar", SqlDbType.Int)
                    Dim obiectdosarParameter As New SqlParameter("obiectdosar", SqlDbType.VarChar) : obiectdosarParameter.Size = 200
                    Dim obiectdosararticolulParameter As New SqlParameter("obiectdosarart13cp", SqlDbType.Bit)
                    Dim family_violenceParameter As New SqlParameter("family_violence", SqlDbType.Bit)
                    Dim userIDParameter As New SqlParameter("userID", SqlDbType.Int)
                    Dim ipParameter As New SqlParameter("ip", SqlDbType.VarChar)

                    ' ETAPA 1
                    idDosarParameter.Value = dossierID
                    idTipobiectdosarParameter.Value = dossierObjectID
                    obiectdosararticolulParameter.Value = DBNull.Value
                    obiectdosarParameter.Value = DBNull.Value
                    userIDParameter.Value = Convert.ToInt32(Session("id_user"))
                    ipParameter.Value = Request.ServerVariables("REMOTE_ADDR")
                    family_violenceParameter.Value = DBNull.Value

                    Dim parameters As SqlClient.SqlParameter() = New SqlClient.SqlParameter() _
                    {retValParameter, idDosarParameter, _
                    idTipobiectdosarParameter, _
                    obiectdosarParameter, _
                    obiectdosararticolulParameter, _
                    family_violenceParameter, _
                    userIDParameter, _
                    ipParameter, _
                    New SqlParameter("numar_national_sursa", SqlDbType.VarChar, 20), _
                    New SqlParameter("addStatistics", SqlDbType.Int, 1)}
                    ' Positions 8 and 9 are the two parameters created inline at the end of the
                    ' array.
                    parameters(8).Value = DBNull.Value
                    parameters(9).Value = 0 'Repartizare_Adauga will add by default statistics, no other info is available now for collaboration

                    SqlHelper.ExecuteNonQuery(transaction, CommandType.StoredProcedure, StoredProc_Add_Dossier_Object, parameters)

                    retVal = CType(retValParameter.Value, Integer)

                    ' A return value that Utilities.IsNullValue with True does not take as empty
                    ' counts as a failure. The ApplicationException is not a SqlException, so
                    ' SaveDossier's catch does not take it. It leaves through SaveDossier's
                    ' Finally, which disposes the uncommitted transaction.
                    If Utilities.IsNullValue(retVal, True) = False Then
                        Response.Write("<div class=mesajEroare>Eroare la adaugarea obiectului dosarului.</div>")
                        ' clear action, in order to show dosar_creare with values taken from db
                        actiune = ""
                        Throw New ApplicationException("SECONDARY OBJECT FAILED TO SAVE")
                    End If
                End If
            End If
        Next

        Return True
    End Function


    ''' <summary>
    ''' Inserts the dossier through Dosar_Adauga and its secondary objects in one transaction, then
    ''' commits and logs. It returns False when the procedure's return value is 0 and True
    ''' otherwise, including the 99 set after a SqlException. So False means the dossier was
    ''' created.
    ''' </summary>
    Protected Function SaveDossier() As Boolean
        Dim insInstitutionController As New InstitutionController

        Dim transaction_cmd As SqlTransaction
        Dim savecon As SqlConnection
        Dim _save_sps As CStoredProcSQL
        Dim retVal As Integer
        Dim tipObiectID As Integer

        Dim resultSetFromArchive As DataSet
        'Get number from archive against which we check only for  insert
        Dim SaveAgainstArchive As Boolean = CBool(IIf( _
           genereaza_numar_unic = "2" AndAlso
           Split(numar_unic_caz, "/")(1) <> Session("id_institutie_curenta").ToString AndAlso
           tip_sursa = 0 AndAlso
           insInstitutionController.GetTipEntitateJudiciara(CInt(id_institutie_src)) = 2, True, False))

        ' The archive lookup runs only for a typed national number whose institution part differs
        ' from the current institution, with an institution source whose judicial entity type is
        ' 2. For example, 123/45/2020 gives Split(...)(1) = "45". If the current institution is
        ' 12, the parts differ and the source tests decide.
        If SaveAgainstArchive Then
            Try
                'here save with number from Archive
                resultSetFromArchive = New DataSet()
                ' The number goes to the source institution as a one-row table. The first cell of
                ' the answer is written later to Dosar.CreatedDossiersNumber. If the call fails, a
                ' warning is written and the save goes on without that value.
                resultSetFromArchive.Tables.Add()
                resultSetFromArchive.Tables(0).Columns.Add("numar_national", GetType(String))
                resultSetFromArchive.Tables(0).Rows.Add(numar_unic_caz)

                'retrun the number of the new created dossier with the number from resultSetFromArchive
                resultSetFromArchive = InitiateDataTransfer.SynchronousLogic(resultSetFromArchive, "Court->Court:GetCreatedDossiersNumber", CStr(id_institutie_src))

            Catch ex As Exception
                resultSetFromArchive = Nothing
                Response.Write("<div class=""mesajAvertizare"">Eroare în comunicare. Nu s-a putut conecta la instanţa sursă pentru a obţine informaţia despre numărul de dosare asociate.</div>")
            End Try
        End If


        _save_sps = New CStoredProcSQL(Me)
        _save_sps.AddRetVal()
        _save_sps.ProcedureName = StoredProc_Insert_Dosar

        ' adaugare parametri
        _save_sps.AddParam("id_departament", SqlDbType.Int, ParameterDirection.InputOutput)
        ' id_departament is InputOutput. After the run, the procedure's value replaces the field
        ' and is used for the log, the success message and the redirect.
        _save_sps.Param("id_departament") = id_departament
        _save_sps.AddVarCharNotEmpty("data_dosar", data_dosar, 20)
        _save_sps.AddVarCharNotEmpty("data_initiala_dosar", data_initiala_dosar, 20)
        _save_sps.AddBigInt("numar_int", numar_int)
        _save_sps.AddVarCharNotEmpty("numar_chr", numar_chr, 20)
        _save_sps.AddIntAsID("id_tipcategoriecaz", id_tipcategoriecaz_cnt.SelectedValue)
        _save_sps.AddIntAsID("Id_StadiuProcesual", id_stadiuprocesual)
        _save_sps.AddIntAsID("Id_StadiuProcesual2", id_stadiuprocesual2)
        _save_sps.AddIntAsID("id_tipdocument", id_tipdocument)
        _save_sps.AddVarChar("text_src", 100)
        _save_sps.AddInt("id_institutie_src")
        _save_sps.AddVarChar("texte_lege", 500)
        _save_sps.AddVarChar("continut_sesizare", 1000)
        _save_sps.AddVarChar("cuvinte_cheie", 500)
        _save_sps.AddVarChar("id_departamente", 50)

        ' Only one of the two source parameters carries a value. An institution source (tip_sursa
        ' 0 or empty) sends the institution id and a null text. A person or no-source sends a null
        ' institution and text_src, which InitFormCode sets to Nothing for no-source.
        If ConvertToInt(tip_sursa) = 0 Then
            _save_sps.ParamAsID("id_institutie_src") = id_institutie_src
            _save_sps.Param("text_src") = DBNull.Value
        Else
            _save_sps.Param("id_institutie_src") = DBNull.Value
            _save_sps.ParamNotEmptyString("text_src") = text_src
        End If
        _save_sps.AddVarCharNotEmpty("nr_dosar_src", nr_dosar_src, 50)
        _save_sps.AddVarCharNotEmpty("nr_document", nr_document, 50)
        _save_sps.AddVarCharNotEmpty("data_document", data_document, 20)
        _save_sps.AddVarCharNotEmpty("numar_in_registru", numar_in_registru, 20)
        _save_sps.AddVarCharNotEmpty("data_primire_document", data_primire_document, 20)
        _save_sps.AddVarChar("numar_unic_caz", 25)
        ' The typed national number is sent only in "2" mode and only when it has a value. The
        ' number shown after the save is the one the procedure returns in numar_unic_caz_out.
        If genereaza_numar_unic = "2" And Utilities.HasValue(numar_unic_caz) Then
            _save_sps.Param("numar_unic_caz") = numar_unic_caz
        Else
            _save_sps.Param("numar_unic_caz") = DBNull.Value
        End If

        _save_sps.AddBigIntOut("id_dosar")
        _save_sps.AddVarCharNotEmpty("dt_DC", data_DC_in.ToStr, 20)
        _save_sps.AddBigIntAsID("id_tipstadiuprocesual_DC", id_tipstadiuprocesual_DC)
        _save_sps.AddBigIntAsID("id_tip_decizie_DC", id_tip_decizie_DC)
        _save_sps.AddVarChar("numar_decizie_DC", numar_decizie_DC, 15)
        _save_sps.AddVarCharNotEmpty("dt_dec_DC", data_dec_DC_in.ToStr, 10)
        _save_sps.AddBigIntAsID("id_tipobiect", id_tipobiect_cnt.SelectedValue)

        _save_sps.AddVarCharNotEmpty("obiectdosar", completare_obiect, 20)
        _save_sps.AddVarChar("minori_arestati", 20)

        ' Posted checkbox values arrive joined by ", " and are stored between pipes. For example,
        ' "1, 3" becomes "|1|3|", and no box checked gives "|0|". ScrieCampuri checks a box when
        ' its digit occurs anywhere in this string.
        If Utilities.HasValue(minori_arestati) Then
            minori_arestati = "|" & Replace(minori_arestati, ", ", "|") & "|"
            _save_sps.ParamNotEmptyString("minori_arestati") = minori_arestati
        Else
            _save_sps.Param("minori_arestati") = "|0|"
        End If

        _save_sps.AddBigInt("id_tiptermen", DBNull.Value)

        _save_sps.AddIntAsID("id_user", Session("id_user"))
        _save_sps.AddVarcharOut("numar_unic_caz_out", 25)
        _save_sps.AddVarCharNotEmpty("sectia_DC", sectia_DC, 20)
        _save_sps.AddBoolean("obiectdosarart13cp", obiectdosarart13cp.Checked)
        _save_sps.AddSmallInt("number_of_parties", uxNumberOfPersonsText.Text)
        _save_sps.AddSmallInt("number_of_components", uxNumberOfComponentsText.Text)
        ' Only the database name from the archive connection string is passed. The connection
        ' object is never opened.
        Dim archiveCon As SqlConnection = New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionStringArchive").ConnectionString)
        _save_sps.AddVarChar("DBArchiveName", archiveCon.Database, 200)
        _save_sps.AddVarChar("numar_national_sursa", DBNull.Value, 25)
        _save_sps.AddBoolean("addStatistics", False)
        _save_sps.AddVarChar("numar_national_versionare", DBNull.Value, 25)
        _save_sps.AddBoolean("isVersionedNeedNewId", False)
        _save_sps.AddVarChar("IdenticalDossiers", DBNull.Value, 4000)

        'ECRIS-1847
        tipObiectID = CInt(Me.id_tipobiect_cnt.SelectedItem.Value)

        ' Dossiers whose main object is one of these ids are saved as confidential whatever the
        ' checkbox shows; other objects take the checkbox. This list is separate from the one in
        ' setConfidentialField. CInt of SelectedItem needs an item to be selected.
        Select Case tipObiectID
            Case 2720, 2681, 2691, 2701, 2706, 2711, 2721, 2731, _
                 2741, 2744, 2746, 3053, 2730, _
                 5450, 5490, 5530, 5600, 5610, 5617, 5618, _
                 5672
                _save_sps.AddBoolean("confidential", True)
            Case Else
                _save_sps.AddBoolean("confidential", uxPrivateDossierCheckBox.Checked)
        End Select
        _save_sps.AddBoolean("rejudecare_ncpp", chkRejudecare.Checked)
        _save_sps.AddVarCharNotEmpty("numar_ordonata", numar_ordonata_val_DC, 20)
        _save_sps.AddSmallDateTime("data_ordonata")
        ' The order date is sent only when its editor holds a valid date. ValidateMainFrom does
        ' not check this editor, so an invalid entry is stored as null.
        If data_ordonata_DC_in.IsValid Then
            _save_sps.Param("data_ordonata") = data_ordonata_DC_in.ToDateTime
        Else
            _save_sps.Param("data_ordonata") = DBNull.Value
        End If

        ' family violence -------------------------------------------------------
        _save_sps.AddBoolean("family_violence")
        ' family_violence is added without a value. It is set from the Yes radio only while the
        ' violence fields are shown.
        If IsVioledDossierObjectSelected() Then
            _save_sps.Param("family_violence") = Me.ViolentYes.Checked
        End If
        ' end family violence ----------------------------------------------------

        If chbDistributionPerDepartment.Visible Then
            _save_sps.AddBoolean("DepartmentDistribute", chbDistributionPerDepartment.Checked)
        Else
            ' A hidden distribution checkbox always sends False. This matches
            ' setDistributionPerDepartment, which also unchecks it.
            _save_sps.AddBoolean("DepartmentDistribute", False)
        End If

        ' Referral texts and departments are sent only for the sesizare or ril stage. Any other
        ' stage sends nulls even if the boxes hold text. For example, departments 3 and 7 selected
        ' build "3,7,", and the trailing comma is cut to give "3,7".
        If id_stadiuprocesual = id_stadiu_sesizare _
            Or id_stadiuprocesual = id_stadiu_ril Then
            If txtLawTexts.Text.Trim.Length > 0 Then
                _save_sps.Param("texte_lege") = txtLawTexts.Text.Trim
            Else
                _save_sps.Param("texte_lege") = DBNull.Value
            End If
            If txtContent.Text.Trim.Length > 0 Then
                _save_sps.Param("continut_sesizare") = txtContent.Text.Trim
            Else
                _save_sps.Param("continut_sesizare") = DBNull.Value
            End If
            If txtKeyWords.Text.Length > 0 Then
                _save_sps.Param("cuvinte_cheie") = txtKeyWords.Text
            Else
                _save_sps.Param("cuvinte_cheie") = DBNull.Value
            End If

            Dim SPSDepartments As String = ""
            Dim item As ListItem
            For Each item In lstDepartments.Items
                If item.Selected Then
                    SPSDepartments &= item.Value & ","
                End If
            Next
            If Len(SPSDepartments) > 0 Then
                _save_sps.Param("id_departamente") = SPSDepartments.Substring(0, Len(SPSDepartments) - 1)
            Else
                _save_sps.Param("id_departamente") = DBNull.Value
            End If
        Else
            _save_sps.Param("texte_lege") = DBNull.Value
            _save_sps.Param("continut_sesizare") = DBNull.Value
            _save_sps.Param("cuvinte_cheie") = DBNull.Value
            _save_sps.Param("id_departamente") = DBNull.Value
        End If

        savecon = Nothing
        transaction_cmd = Nothing

        Try

            savecon = New SqlConnection(ConnectionString)

            savecon.Open()
            transaction_cmd = savecon.BeginTransaction
            _save_sps.RunNoCheck(transaction_cmd)

            ' The outputs are read before the return value is checked, so id_dosar, the department
            ' and the generated number are taken whatever the procedure returned.
            id_dosar = _save_sps.Param("id_dosar")
            id_departament = _save_sps.Param("id_departament")
            numar_unic_caz_out = _save_sps.Param("numar_unic_caz_out")

            retVal = _save_sps.GetRetVal()

            ' Secondary objects are written only when the procedure returned 0, in the same
            ' transaction. The remembered old-format number is cleared only when that write
            ' succeeds too.
            If retVal = 0 AndAlso SaveSecondaryObjetcs(CType(id_dosar, Long), transaction_cmd) Then
                Session("OldNumarChar") = Nothing
            End If


            ' The archive count is written in the same transaction, and only when the lookup
            ' answered with a non-null first cell in a first row.
            If SaveAgainstArchive Then
                'We will record the created dossier number from archive , we will use this information when is necessary for some application result (UNJ) 
                'in: it is called in ObiecteDosar.aspx.vb / ObiecteDosar_individual.aspx.vb / dosard_detalii.aspx.vb
                If Not resultSetFromArchive Is Nothing AndAlso resultSetFromArchive.Tables.Count > 0 AndAlso resultSetFromArchive.Tables(0).Rows.Count > 0 AndAlso Not Utilities.IsNullValue(resultSetFromArchive.Tables(0).Rows(0).Item(0)) Then
                    'Populez tabela [CreatedDossiersNumber]
                    Dim responseParameters(1) As SqlParameter
                    responseParameters(0) = New SqlParameter("nr", SqlDbType.Int, 4)
                    responseParameters(1) = New SqlParameter("id", SqlDbType.BigInt)

                    Dim parameters = responseParameters
                    parameters(0).Value = CInt(resultSetFromArchive.Tables(0).Rows(0).Item(0).ToString)
                    parameters(1).Value = id_dosar
                    SqlHelper.ExecuteNonQuery(transaction_cmd, CommandType.Text, " update Dosar set CreatedDossiersNumber=@nr where id_dosar=@id", parameters)
                End If
            End If

            ' Commit runs for any return value from Dosar_Adauga; that value only decides what
            ' SaveDossier reports. The log entry is written after the commit.
            transaction_cmd.Commit()
            'salvez log operatie
            LogDossierAddOperation()

            txtObjectId.Text = String.Empty
        Catch sqlex As SqlException
            ' After the rollback the return value is read again. When it is still 0, 99 is used so
            ' the function reports failure.
            transaction_cmd.Rollback()
            retVal = _save_sps.GetRetVal()
            If retVal = 0 Then


                retVal = 99

            End If

            ' Only errors numbered 50001 are written to the page. Others leave only the generic
            ' failure message from IfAdaugaAndNoErrorCheck.
            For Each sqlErr As SqlError In sqlex.Errors
                If sqlErr.Number = 50001 Then
                    Response.Write("<div class=""mesajEroare"">" + sqlErr.Message + "</div>")
                End If

            Next

        Finally
            ' The transaction and connection are released on every path, including when the
            ' exception from SaveSecondaryObjetcs passes through.
            If Not transaction_cmd Is Nothing Then
                transaction_cmd.Dispose()
            End If
            If Not savecon Is Nothing Then
                If savecon.State <> ConnectionState.Closed Then
                    savecon.Close()
                End If
            End If
        End Try

        Return Not (retVal = 0)
    End Function

    ''' <summary>
    ''' Builds an ampersand-joined key=value string of the saved form and passes it, with the new
    ''' id_dosar, to Security_Check.LogOperation. Values are written as they are, unencoded, and
    ''' yes/no flags appear as DA or NU.
    ''' </summary>
    Protected Sub LogDossierAddOperation()
        Dim log_info As String

        log_info = "id_dosar=" & id_dosar & "&id_departament=" & id_departament & "&numar_format_vechi=" & numar_chr & "&nr_generat_automat="
        If genereaza_numar_unic = 1 Then
            log_info &= "DA"
        Else
            log_info &= "NU"
        End If
        log_info &= "&data_dosar=" & data_dosar & "&dosar_confidential="
        If uxPrivateDossierCheckBox.Checked Then
            log_info &= "DA"
        Else
            log_info &= "NU"
        End If
        log_info &= "&dosar_rejudecare_ncpp="
        If chkRejudecare.Checked Then
            log_info &= "DA"
        Else
            log_info &= "NU"
        End If
        log_info &= "&id_tipcategoriecaz=" & id_tipcategoriecaz_cnt.SelectedValue & "&Id_StadiuProcesual=" & id_stadiuprocesual
        ' The second stage is logged only when stadii_procesuale_combinate equals 2. ScrieCampuri
        ' uses the same condition to show the second stage combo.
        If Utilities.CompareValues(Utilities.GetMasterConfigParameterINT("stadii_procesuale_combinate"), 2) Then
            log_info &= "&Id_StadiuProcesual2=" & id_stadiuprocesual2
        End If
        If id_stadiuprocesual = id_stadiu_sesizare _
        Or id_stadiuprocesual = id_stadiu_ril Then
            log_info &= "&texte_lege=" & txtLawTexts.Text
            log_info &= "&continut_sesizare=" & txtContent.Text
            log_info &= "&cuvinte_cheie=" & txtKeyWords.Text
        End If

        log_info &= "&id_tipobiect=" & id_tipobiect_cnt.SelectedValue & "&aplicare_art13="
        If obiectdosarart13cp.Checked Then
            log_info &= "DA"
        Else
            log_info &= "NU"
        End If

        'secondary objects "&id_tipobiectdosar_sec=
        Dim idObject As Object = 0
        log_info &= "&id_tipobiect_sec="

        ' Selected secondary object ids are joined by commas and the last comma is dropped. For
        ' example, ids 12 and 40 give &id_tipobiect_sec=12,40. With none selected, the key stays
        ' empty.
        Dim indicesSelected() As Integer = uiSecondaryObjectsList.GetSelectedIndices
        For Each itemIndex As Integer In indicesSelected
            If uiSecondaryObjectsList.Items(itemIndex).Selected Then
                'Get the item's value
                Long.TryParse(uiSecondaryObjectsList.Items(itemIndex).Value, idObject)
                log_info = log_info & idObject & ","
            End If
        Next

        If log_info.EndsWith(",") Then
            log_info = log_info.Remove(log_info.Length - 1)
        End If


        log_info &= "&completare_obiect=" & completare_obiect & "&nr_parti=" & Me.uxNumberOfPersonsText.Text & "&nr_volume=" & Me.uxNumberOfComponentsText.Text

        If chbDistributionPerDepartment.Visible Then
            log_info &= "&repartizare_pe_sectii="
            If chbDistributionPerDepartment.Checked Then
                log_info &= "DA"
            Else
                log_info &= "NU"
            End If
        End If

        ' Source details are logged by tip_sursa. A person logs the name and document type,
        ' no-source logs a flag, and an institution (0 or empty) logs the institution, incoming
        ' dossier number and document type.
        If tip_sursa = "1" Then
            log_info &= "&persoana=" & text_src & "&tip_document=" & id_tipdocument
        ElseIf tip_sursa = "2" Then
            log_info &= "&sursa_neprecizata=DA"
        ElseIf tip_sursa = "0" Or String.IsNullOrEmpty(tip_sursa) Then
            log_info &= "&institutie=" & id_institutie_src & "&nr_dosar_sosit=" & nr_dosar_src & "&tip_document=" & id_tipdocument
        End If

        Security_Check.LogOperation(Me, id_dosar, log_info)
    End Sub

    ''' <summary>
    ''' Returns True when any dossier in v_Dosar already has this old-format number. An empty number
    ''' returns False without a query. The number is passed as a SQL parameter.
    ''' </summary>
    Protected Function Numar_Chr_Exists() As Boolean

        ' se verifica daca nr. chr deja introdus in DB
        If Len(numar_chr) > 0 Then

            Using dosare_gasite As SqlDataReader = SqlHelper.ExecuteReader(connectionStr, CommandType.Text, _
                            "SELECT id_dosar FROM v_Dosar WHERE numar_chr=@numar_chr", New SqlParameter("@numar_chr", numar_chr))
                If dosare_gasite.HasRows Then
                    Return True
                End If
            End Using
        End If

        Return False
    End Function

    ''' <summary>
    ''' Checks the old-format number only when one was typed. It needs two or more slash-separated
    ''' parts, numeric first and last parts, and a last part equal to the dossier year. For example,
    ''' 125/2021 with year 2021 passes and sets numar_int to 125. 125/ab/2020 with year 2021 reports
    ''' the year error but still sets numar_int to 125.
    ''' </summary>
    Protected Sub _Check_Numar_Chr()
        If Len(numar_chr) > 0 Then
            Dim TmpArr
            TmpArr = Split(numar_chr, "/")

            If UBound(TmpArr) < 1 Then
                c_numar_chr.eronat = True
                noerror = 1
                Response.Write("<div class=""mesajEroare"">Numărul de dosar specificat de dumneavoastră este incorect format.<br>Formatul este: &lt;nr.&gt;/[cod]/&lt;an&gt;.</div>")
            ElseIf Not IsNumeric(TmpArr(0)) Or Not IsNumeric(TmpArr(UBound(TmpArr))) Then
                c_numar_chr.eronat = True
                noerror = 1
                Response.Write("<div class=""mesajEroare"">Numărul de dosar specificat de dumneavoastră este incorect format.<br>Formatul este: &lt;nr.&gt;/[cod]/&lt;an&gt;.</div>")
            Else
                If TmpArr(UBound(TmpArr)) <> data_dosar_anul Then
                    c_numar_chr.eronat = True
                    noerror = 1
                    Response.Write("<div class=""mesajEroare"">Anul din componenţa numărului de dosar diferă de cel din data dosarului.</div>")
                End If
                numar_int = TmpArr(0)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Writes the previous-dossier block as a table straight into the response. The input names
    ''' dt_DC, sectia_DC, id_tipstadiuprocesual_DC, id_tip_decizie_DC, numar_decizie_DC, dt_dec_DC,
    ''' numar_ordonata_val_DC and dt_ordonata_DC are the ones InitFormCode and ValidateMainFrom read
    ''' back. Text values pass through Inloc before going into value attributes.
    ''' </summary>
    Protected Sub DosareComp()
        Response.Write("<table border=0 cellpadding=2 cellspacing=0 rules=none width=100% >")
        Response.Write("<tr>")
        Response.Write("<td width=""170px"">")
        data_DC.Scrie()
        Response.Write("</td>")
        Response.Write("<td>")
        data_DC_in.Write("dt_DC")
        Response.Write("</td>")
        Response.Write("</tr>" & vbLf)

        Response.Write("<tr>")
        Response.Write("<td width=""170px"">")
        Response.Write("Secţia la sursă</td>")
        Response.Write("<td>")
        Response.Write("<input type=text name=""sectia_DC"" value=""" & Inloc(sectia_DC) & """ maxlength=""50""></td>")
        Response.Write("</tr>" & vbLf)

        Response.Write("<tr>")
        Response.Write("<td>")
        stadiu_proc_DC.Scrie()
        Response.Write("</td>")
        Response.Write("<td>")

        ' Fills the stage combo with active stages first and preselects id_tipstadiuprocesual_DC.
        cbactiv.NotifySelect = False
        cbactiv.FillCombo("id_tipstadiuprocesual_DC", "SELECT id, nume, activ FROM v_N_TipStadiuProcesual ORDER BY activ DESC, nume ASC", id_tipstadiuprocesual_DC)
        cbactiv.NotifySelect = False
        Response.Write("</tr>" & vbLf)

        Response.Write("<tr>")
        Response.Write("<td>")
        decizie_DC.Scrie()
        Response.Write("</td>")
        Response.Write("<td>")
        combo.Create()
        Response.Write("</td>")
        Response.Write("</tr>" & vbLf)
        Response.Write("<tr>")
        Response.Write("<td>")
        numar_DC.Scrie()
        Response.Write("</td>")
        Response.Write("<td><input type=""text"" name=""numar_decizie_DC"" value='" & Inloc(numar_decizie_DC) & "'  maxlength=""15""></td>")
        Response.Write("</tr>" & vbLf)

        Response.Write("<tr>")
        Response.Write("<td>")
        data_dec_DC.Scrie()
        Response.Write("</td>")
        Response.Write("<td>")
        data_dec_DC_in.Write("dt_dec_DC")
        Response.Write("</td>")
        Response.Write("</tr>" & vbLf)

        Response.Write("<tr>")
        Response.Write("<td>")
        numar_ordonata_DC.Scrie()
        Response.Write("</td>")
        Response.Write("<td><input type=""text"" name=""numar_ordonata_val_DC"" value='" & Inloc(numar_ordonata_val_DC) & "'  maxlength=""15""></td>")
        Response.Write("</tr>" & vbLf)

        Response.Write("<tr>")
        Response.Write("<td>")
        data_ordonata_DC.Scrie()
        Response.Write("</td>")
        Response.Write("<td>")
        data_ordonata_DC_in.Write("dt_ordonata_DC")
        Response.Write("</td>")
        Response.Write("</tr>" & vbLf)

        Response.Write("</table>" & vbLf)

    End Sub

    ''' <summary>
    ''' Clears the form after a successful save. Defaults are 1 for components and 2 for persons.
    ''' ResetValues at the end rebinds the materials and puts the placeholders back in the object
    ''' lists, replacing the index set here.
    ''' </summary>
    Protected Sub goleste()
        id_dosar = 0
        numar_chr = ""
        nr_dosar_src = ""
        nr_document = ""

        data_document_ziua = ""
        data_document_luna = ""
        data_document_anul = ""
        numar_in_registru = ""

        numar_unic_caz = ""

        id_dosar_din_reg = 0
        id_tipstadiuprocesual_DC = 0
        id_tip_decizie_DC = 0


        numar_decizie_DC = ""
        numar_ordonata_val_DC = ""
        data_DC_in.SetNull()
        data_dec_DC_in.SetNull()
        data_ordonata_DC_in.SetNull()
        combo.valoare_cheie_selectata = 0
        style_DC = "none"
        sectia_DC = ""
        completare_obiect = ""
        minori_arestati = ""
        ' obiect survives only while actiune is still "adauga", so this test has to come before
        ' actiune is emptied on the next line.
        If actiune <> "adauga" Then
            obiect = ""
        End If
        actiune = ""

        id_tipobiect_cnt.SelectedIndex = 0
        uxNumberOfComponentsText.Text = 1
        uxNumberOfPersonsText.Text = 2
        uxPrivateDossierCheckBox.Checked = False
        chkRejudecare.Checked = False
        obiectdosarart13cp.Checked = False
        Session("OldNumarChar") = Nothing
        DisableFamilyViolenceFields()

        ResetValues()
    End Sub


    Protected Sub ShowNumarChOverrideOption()
        uxNumarChWarning.Visible = True
    End Sub

    ''' <summary>
    ''' Runs only for a posted add (actiune = "adauga"). It rereads the posted fields, writes a
    ''' message for each failed rule and sets eronat on the matching title. IfAdaugaAndNoErrorCheck
    ''' refuses to save on any nonzero noerror, so the values 1, 4, 5 and 6 all block the save
    ''' alike.
    ''' </summary>
    Protected Sub ValidateMainFrom()
        Dim data_temp1 As Date
        Dim data_temp2 As Date

        If actiune = "adauga" Then
            data_dosar_ziua = Trim(GetParamValue("data_dosar_ziua"))
            data_dosar_luna = Trim(GetParamValue("data_dosar_luna"))
            data_dosar_anul = Trim(GetParamValue("data_dosar_anul"))

            data_dosar_ora = Trim(GetParamValue("data_dosar_ora"))
            data_dosar_minute = Trim(GetParamValue("data_dosar_minute"))
            data_dosar_secunde = Trim(GetParamValue("data_dosar_secunde"))

            ' The dossier date carries the time as day/month/year h:m:s. The initial date has no
            ' time.
            data_dosar = data_dosar_ziua & "/" & data_dosar_luna & "/" & data_dosar_anul & " " & data_dosar_ora & ":" & data_dosar_minute & ":" & data_dosar_secunde

            data_initiala_dosar_ziua = Trim(GetParamValue("data_initiala_dosar_ziua"))
            data_initiala_dosar_luna = Trim(GetParamValue("data_initiala_dosar_luna"))
            data_initiala_dosar_anul = Trim(GetParamValue("data_initiala_dosar_anul"))
            data_initiala_dosar = data_initiala_dosar_ziua & "/" & data_initiala_dosar_luna & "/" & data_initiala_dosar_anul

            data_document_ziua = Trim(GetParamValue("data_document_ziua"))
            data_document_luna = Trim(GetParamValue("data_document_luna"))
            data_document_anul = Trim(GetParamValue("data_document_anul"))

            ' A document date is kept only when all three parts are given. A partial entry leaves
            ' it empty here and is reported further down.
            If data_document_ziua = "" Or data_document_luna = "" Or data_document_anul = "" Then
                data_document = ""
            Else
                data_document = data_document_ziua & "/" & data_document_luna & "/" & data_document_anul
            End If


            data_primire_document_ziua = Trim(GetParamValue("data_primire_document_ziua"))
            data_primire_document_luna = Trim(GetParamValue("data_primire_document_luna"))
            data_primire_document_anul = Trim(GetParamValue("data_primire_document_anul"))

            If data_primire_document_ziua = "" Or data_primire_document_luna = "" Or data_primire_document_anul = "" Then
                data_primire_document = ""
            Else
                data_primire_document = data_primire_document_ziua & "/" & data_primire_document_luna & "/" & data_primire_document_anul
            End If

            noerror = 0
            ' An invalid dossier or initial date ends the check at once, because the later CDate
            ' and New Date calls on these parts would fail.
            If Not VerifyDate(data_dosar_ziua, data_dosar_luna, data_dosar_anul) Then
                c_data.eronat = True
                noerror = 1
                Response.Write("<div class=""mesajEroare"">Data specificată de dumneavoastră pentru dosar este incorectă.</div>")
                Exit Sub
            End If

            If Not VerifyDate(data_initiala_dosar_ziua, data_initiala_dosar_luna, data_initiala_dosar_anul) Then
                c_data_initiala.eronat = True
                noerror = 1
                Response.Write("<div class=""mesajEroare"">Data initiala specificată de dumneavoastră pentru dosar este incorectă.</div>")
                Exit Sub
            End If


            If DateTime.Compare(CDate(data_dosar), DateTime.Now) > 0 Then
                c_data.eronat = True
                noerror = 1
                Response.Write("<div class=""mesajEroare"">Data specificată de dumneavoastră pentru dosar este mai mare decât data curentă.</div>")
            End If

            _Check_Numar_Chr()

            'CHECK IF Numar_Chr JUST INTRODUCED EXISTS IN DATABASE
            If Numar_Chr_Exists() AndAlso (Not uxOverrideNumarChar.Checked Or (Session("OldNumarChar") <> numar_chr)) Then
                ' A duplicate old-format number is refused until the override is ticked for that
                ' same number. For example, the first submit of 10/2021 stores it in Session and
                ' warns. A resubmit with the override and 10/2021 passes, while 11/2021 warns
                ' again if it exists.
                Session("OldNumarChar") = numar_chr
                ShowNumarChOverrideOption()
                Response.Write("<div class=""mesajEroare"">" & Resources.GlobalResources.dosar_creare_DublicateOldNumarCh_Warning & "</div>")
                noerror = 1
                c_numar_chr.eronat = True
            End If

            ' These limits match the sizes SaveDossier declares for texte_lege (500),
            ' continut_sesizare (1000) and cuvinte_cheie (500).
            If txtLawTexts.Text.Length > 500 Then
                noerror = 1
                Response.Write("<div class=""mesajEroare"">Textele de lege de interpretat nu pot depăşi 500 caractere.</div>")
            End If
            If txtContent.Text.Length > 1000 Then
                noerror = 1
                Response.Write("<div class=""mesajEroare"">Întrebarea prealabilă adresată nu poate depăşi 1000 caractere.</div>")
            End If
            If txtKeyWords.Text.Length > 500 Then
                noerror = 1
                Response.Write("<div class=""mesajEroare"">Cuvintele cheie nu pot depăşi 500 caractere.</div>")
            End If

            ' In "2" mode the national number must be three integer parts:
            ' number/institution/year. For example, 57/3/2022 with a document year of 2021 fails
            ' the year rule. Without a four-digit document year, only the year part's length is
            ' checked.
            If genereaza_numar_unic = "2" Then
                Dim TmpArr
                TmpArr = Split(numar_unic_caz, "/")
                If Len(numar_unic_caz) > 0 Then
                    If UBound(TmpArr) <> 2 Then
                        c_numar_unic_caz.eronat = True
                        noerror = 1
                        Response.Write("<div class=""mesajEroare"">Numărul naţional de dosar specificat de dumneavoastră este incorect format (1).<br>Formatul este: &lt;nr.&gt;/&lt;identificator instituţie&gt;/&lt;an&gt;.</div>")
                    ElseIf Not Utilities.IsInteger(TmpArr(0)) Or Not Utilities.IsInteger(TmpArr(1)) Or Not Utilities.IsInteger(TmpArr(2)) Then
                        c_numar_unic_caz.eronat = True
                        noerror = 1
                        Response.Write("<div class=""mesajEroare"">Numărul de dosar specificat de dumneavoastră este incorect format (2).<br>Formatul este: &lt;nr.&gt;/&lt;identificator instituţie&gt;/&lt;an&gt;.</div>")
                    Else
                        If Len(data_document_anul) = 4 Then
                            If TmpArr(2) <> data_document_anul Then
                                c_numar_unic_caz.eronat = True
                                noerror = 1
                                Response.Write("<div class=""mesajEroare"">Anul din componenţa numărului naţional de dosar diferă de cel din data dosarului de la sursă.</div>")
                            End If
                        Else
                            If Len(TmpArr(2)) > 0 And Len(TmpArr(2)) <> 4 Then
                                c_numar_unic_caz.eronat = True
                                noerror = 1
                                Response.Write("<div class=""mesajEroare"">Anul din componenţa numărului naţional de dosar este incorect.</div>")
                            End If
                        End If

                        ' The institution part must match exactly one v_Institutie row. The first
                        ' part also fills numar_int when the old-format number left it empty.
                        Dim sql = New CSQL_sql(Page)
                        sql.Open("SELECT COUNT(*) FROM v_Institutie WHERE id = " & TmpArr(1))
                        If sql.EOF Or Not (sql.Da(0) = "1") Then
                            c_numar_unic_caz.eronat = True
                            noerror = 1
                            Response.Write("<div class=""mesajEroare"">Identificatorul de instituţie din componenţa numărului unic de dosar nu corespunde nomenclatorului de instituţii.</div>")
                        End If

                        If Len(Trim(numar_int)) = 0 Then
                            numar_int = TmpArr(0)
                        End If

                    End If
                Else
                    c_numar_unic_caz.eronat = True
                    noerror = 1
                    Response.Write("<div class=""mesajEroare"">Numărul unic de dosar nu este specificat (3).<br>Formatul este: &lt;nr.&gt;/&lt;identificator instituţie&gt;/&lt;an&gt;.</div>")
                End If
            End If

            ' The time parts are converted here as well. The dossier moment must not fall before
            ' the initial date. For example, an initial date of 5/3/2021 with a dossier date of
            ' 4/3/2021 fails.
            data_temp1 = New Date(CInt(data_dosar_anul), CInt(data_dosar_luna), CInt(data_dosar_ziua), CInt(data_dosar_ora), CInt(data_dosar_minute), CInt(data_dosar_secunde))
            data_temp2 = New Date(CInt(data_initiala_dosar_anul), CInt(data_initiala_dosar_luna), CInt(data_initiala_dosar_ziua))
            If data_temp1 < data_temp2 Then
                c_data.eronat = True
                c_data_initiala.eronat = True
                noerror = 4
                Response.Write("<div class=""mesajEroare"">Data dosarului trebuie sa fie cel putin egala cu data initiala a dosarului.</div>")
            End If

            ' Index 0 of either combo is the first item, which counts as no choice. A stage of 0
            ' or empty also counts as none chosen.
            If id_tipcategoriecaz_cnt.SelectedIndex < 1 Then
                c_id_tipcategoriecaz.eronat = True
                noerror = 4
                Response.Write("<div class=""mesajEroare"">Nu aţi specificat materia juridică dosarului.</div>")
            End If

            If (CStr(id_stadiuprocesual) = "0") Or (CStr(id_stadiuprocesual) = "") Then
                c_stadiuprocesual.eronat = True
                noerror = 4
                Response.Write("<div class=""mesajEroare"">Nu aţi specificat stadiul procesual al dosarului.</div>")
            End If

            If id_tipobiect_cnt.SelectedIndex < 1 Then
                c_id_tipobiectdosar.eronat = True
                noerror = 5
                Response.Write("<div class=""mesajEroare"">Specificaţi obiectul dosarului.</div>")
            End If

            ' An institution source needs a source dossier number with a slash at position 2 or
            ' later and at least five characters, so 1/2/3 passes and /12/2021 does not. It also
            ' needs an institution id other than 0. A person source needs a non-blank name, and
            ' no-source (2) has no rule here.
            If ConvertToInt(tip_sursa) = 0 Then
                If InStr(nr_dosar_src, "/") < 2 Or Len(nr_dosar_src) < 5 Then
                    c_nr_dosar_src.eronat = True
                    noerror = 1
                    Response.Write("<div class=""mesajEroare"">Numărul dosarului sursă introdus nu este în formatul corect. Formatul este: &lt;nr.&gt;/[cod]/&lt;an&gt;.</div>")
                End If

                If id_institutie_src = 0 Then
                    c_sursa_document.eronat = True
                    noerror = 6
                    Response.Write("<div class=""mesajEroare"">Nu aţi specificat instituţia de provenienţă a documentului asociat dosarului.</div>")
                End If
            ElseIf ConvertToInt(tip_sursa) = 1 Then ' persoana
                If Len(Trim(text_src)) = 0 Then
                    c_sursa_document.eronat = True
                    noerror = 6
                    Response.Write("<div class=""mesajEroare"">Nu aţi specificat persoana care a depus documentul.</div>")
                End If
            End If

            ' The three date editors take their posted values here. An editor is an error only
            ' when something was typed and it is not a valid date, and that also opens the
            ' previous-dossier block.
            data_DC_in.ReadParamValue("dt_DC")
            data_dec_DC_in.ReadParamValue("dt_dec_DC")
            data_ordonata_DC_in.ReadParamValue("dt_ordonata_DC")


            If Not data_DC_in.Is_all_null Then
                If Not data_DC_in.IsValid Then
                    data_DC.eronat = True
                    noerror = 6
                    style_DC = "block"
                End If
            End If

            If Not data_dec_DC_in.Is_all_null Then
                If Not data_dec_DC_in.IsValid Then
                    data_dec_DC.eronat = True
                    noerror = 6
                    style_DC = "block"
                End If
            End If


            ' The incoming document type is required for every source type.
            If id_tipdocument = 0 Then
                c_tipdocument.eronat = True
                noerror = 5
                Response.Write("<div class=""mesajEroare"">Nu ati specificat tipul documentului asociat dosarului.</div>")
            End If

            ' Document and receipt dates are optional, but one that is partly or wrongly filled is
            ' an error.
            If ((Len(data_document_ziua) > 0) Or (Len(data_document_luna) > 0) Or (Len(data_document_anul) > 0)) And Not VerifyDate(data_document_ziua, data_document_luna, data_document_anul) Then
                c_data_document.eronat = True
                noerror = 6
                Response.Write("<div class=""mesajEroare"">Data specificată de dumneavoastră pentru document este incorectă.</div>")
            End If

            If ((Len(data_primire_document_ziua) > 0) Or (Len(data_primire_document_luna) > 0) Or (Len(data_primire_document_anul) > 0)) And Not VerifyDate(data_primire_document_ziua, data_primire_document_luna, data_primire_document_anul) Then
                c_data_primire_document.eronat = True
                noerror = 6
                Response.Write("<div class=""mesajEroare"">Data specificată de dumneavoastră pentru primirea documentului este incorectă.</div>")
            End If
            Dim NumericalValue As Integer
            ' Empty counts become "0"; anything else must parse as Int32, because SaveDossier
            ' sends these texts as small integers.
            If String.IsNullOrEmpty(uxNumberOfPersonsText.Text) = True Then
                uxNumberOfPersonsText.Text = "0"
            End If
            If Int32.TryParse(uxNumberOfPersonsText.Text, NumericalValue) = False Then
                Me.uxNumberOfPersonsLabel.eronat = True
                noerror = 1
                Response.Write("<div class=""mesajEroare"">" & Resources.GlobalResources.dosar_creare_NumberOfPersons_InvalidValueWarning & "</div>")
            End If
            If String.IsNullOrEmpty(uxNumberOfComponentsText.Text) = True Then
                uxNumberOfComponentsText.Text = "0"
            End If
            If Int32.TryParse(uxNumberOfComponentsText.Text, NumericalValue) = False Then
                Me.uxNumberOfComponentsLabel.eronat = True
                noerror = 1
                Response.Write("<div class=""mesajEroare"">" & Resources.GlobalResources.dosar_creare_NumberOfComponents_InvalidValueWarning & "</div>")
            End If

            Dim violableObjectCheck As Boolean = True

            'Check If a Violent Object is Selected and Respectivey the radio buttons


            If Me.IsVioledDossierObjectSelected() = True _
                AndAlso Me.ViolentNo.Checked = False _
                AndAlso Me.ViolentYes.Checked = False Then
                ' While the violence fields are shown, one of the two radios must be chosen. The
                ' label turns red and the update panel is refreshed so the mark appears.
                Me.lblViolance.Attributes.Add("style", "color:Red")
                Me.ajaxPanelPrimaryObject.Update()
                noerror = 1
                violableObjectCheck = False
            End If

            If violableObjectCheck = False Then
                Response.Write("<div class=""mesajEroare"">" & Me.GetLocalResourceObject("FamilyViolent_MissingValue_Warning") & "</div>")
            End If

            ' After any error, the previous-dossier block is reopened if any of its fields holds a
            ' value, so those values stay visible for correction.
            If noerror <> 0 Then
                If Not data_DC_in.Is_all_null Then
                    style_DC = "block"
                End If

                If id_tip_decizie_DC <> 0 Then
                    style_DC = "block"
                End If

                If id_tipstadiuprocesual_DC <> 0 Then
                    style_DC = "block"
                End If

                If numar_decizie_DC <> "" Then
                    style_DC = "block"
                End If

                If Not data_dec_DC_in.Is_all_null Then
                    style_DC = "block"
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Shows the result of a save after the redirect from IfAdaugaAndNoErrorCheck. Once saved is
    ''' present, gen, dist, nn and id_dep are read from the request as well. The national number is
    ''' HTML-encoded before it is written. The form is then cleared and the grid reset.
    ''' </summary>
    Protected Sub AfterSaved()
        If Not String.IsNullOrEmpty(Request("saved")) Then
            Dim dossierSaved As String = Request.QueryString("saved").ToString
            Dim dossierGenerated As String = Request("gen").ToString
            Dim dossierDeptSelection As Boolean = Convert.ToBoolean(Request.QueryString("dist").ToString)
            Dim dossierNumber As String = Request("nn").ToString
            Dim departmentID As String = Request("id_dep").ToString

            If dossierSaved = "1" Then
                Response.Write("<div class=mesajInformare>Dosarul a fost creat.")
                If dossierGenerated = "1" Then
                    Response.Write(String.Format("<br/>Numărul unic al dosarului este:&nbsp;&nbsp;<font class=mesajGenerareNumarUnic>{0}</font>", Server.HtmlEncode(dossierNumber)))
                End If

                ' The department name is looked up with a parameter. Whether it is shown follows
                ' the checkbox on this request, not the dist value.
                If chbDistributionPerDepartment.Checked Then
                    Response.Write(String.Format(" din departamentul:  <font class=mesajGenerareNumarUnic>{0}</font>", SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, "SELECT nume FROM v_Departament WHERE id_departament=@id_departament", New SqlParameter("@id_departament", departmentID))))
                End If

                Response.Write("</div>")

                goleste()
                style_DC = "none"
                InitGrid()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves only for a posted add with no validation errors. SaveDossier returns False on success,
    ''' and its result reaches the success branch through Utilities.IsNullValue.
    ''' </summary>
    Protected Sub IfAdaugaAndNoErrorCheck()
        If actiune = "adauga" And noerror = 0 Then
            If Utilities.IsNullValue(SaveDossier(), True) Then
                Response.Write("<div class=mesajInformare>Dosarul a fost creat.")
                If genereaza_numar_unic = "1" Then
                    Response.Write(String.Format("<br/>Numărul unic al dosarului este:&nbsp;&nbsp;<font class=mesajGenerareNumarUnic>{0}</font>", numar_unic_caz_out))
                End If

                If chbDistributionPerDepartment.Checked Then
                    Response.Write(String.Format(" din departamentul:  <font class=mesajGenerareNumarUnic>{0}</font>", SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, "SELECT nume FROM v_Departament WHERE id_departament=" & id_departament)))
                End If

                Response.Write("</div>")

                goleste()
                style_DC = "none"
                InitGrid()

                'daca a fost salvat dosarul redirectez la aceeasi pagina pentru a preveni problemele cu Page.Reload()
                Dim newLocation As String = String.Format("dosar_creare.aspx?saved=1&gen={0}&dist={1}&nn={2}&id_dep={3}", genereaza_numar_unic, chbDistributionPerDepartment.Checked.ToString, numar_unic_caz_out, id_departament)
                ' The redirect carries the mode, the distribution state, the generated number and
                ' the department, so AfterSaved can write the message on the GET that follows.
                Response.Redirect(newLocation)
            Else
                Response.Write("<div class=mesajEroare>Dosarul nu a putut fi creat.</div>")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs first on every request. It reads the posted fields into the page fields, applies
    ''' defaults, derives the source radio state, and creates all titles and date editors that
    ''' validation and rendering use. noerror and actiune are reset from the post, so each request
    ''' is judged on its own input.
    ''' </summary>
    Protected Sub InitFormCode()
        noerror = 0

        actiune = Trim(GetParamValue("actiune"))


        control_var = GetParamValueAsInt("controlvar")
        ' On an insolvency installation, controlvar 1 passes the dossier id, user, session and
        ' department, URL-encoded, to postVars with the insolvency application's FisaDosar.aspx
        ' address.
        If Utilities.IsInsolvency AndAlso control_var = 1 Then
            postVars("id_dosar=" + Server.UrlEncode(GetParamValue("id_dosar")) + "&id_user=" + Server.UrlEncode(Session("id_user")) + _
               "&id_sesiune=" + Server.UrlEncode(Session("id_sesiune")) + "&id_departament=" + Server.UrlEncode(Session("id_departament")), Session("url_app_insolventa") & "/" & "FisaDosar.aspx")

        End If


        ' Without a department in the session, the fixed id 155 is used.
        If (Session("id_departament") = Nothing) Or (Utilities.IsNullValue(Session("id_departament"))) Then
            id_departament = 155
        Else
            id_departament = CType(ConvertToInt(Session("id_departament")), Integer)
        End If

        Dim pLstDepartments As String = GetParamValue("lstDepartments")
        ' Posted department ids are matched with commas on both sides so one id cannot match
        ' inside another. For example, posted "3, 17" becomes ",3,17," and selects items 3 and 17
        ' but not 1 or 7.
        If pLstDepartments.Length > 0 Then
            Dim SelectString As String = "," & pLstDepartments.Replace(" ", "") & ","
            For Each lstItem As ListItem In lstDepartments.Items
                If SelectString.Contains("," & lstItem.Value & ",") Then
                    lstItem.Selected = True
                End If
            Next
        End If

        data_dosar_ziua = GetParamValue("data_dosar_ziua")
        data_dosar_luna = GetParamValue("data_dosar_luna")
        data_dosar_anul = GetParamValue("data_dosar_anul")

        data_initiala_dosar_ziua = GetParamValue("data_initiala_dosar_ziua")
        data_initiala_dosar_luna = GetParamValue("data_initiala_dosar_luna")
        data_initiala_dosar_anul = GetParamValue("data_initiala_dosar_anul")

        ' The dossier date defaults to now only when all three parts are empty, and only then are
        ' the time parts set. Otherwise the time parts stay Nothing and ScrieCampuri falls back to
        ' the posted time values.
        If String.IsNullOrEmpty(data_dosar_ziua) AndAlso String.IsNullOrEmpty(data_dosar_luna) AndAlso String.IsNullOrEmpty(data_dosar_anul) Then
            data_dosar_ziua = Day(Now)
            data_dosar_luna = Month(Now)
            data_dosar_anul = Year(Now)

            data_dosar_ora = Hour(Now)
            data_dosar_minute = Minute(Now)
            data_dosar_secunde = Second(Now)
        End If

        ' No time part here. ValidateMainFrom rebuilds data_dosar with the time before a save.
        data_dosar = data_dosar_ziua & "/" & data_dosar_luna & "/" & data_dosar_anul

        If String.IsNullOrEmpty(data_initiala_dosar_ziua) AndAlso String.IsNullOrEmpty(data_initiala_dosar_luna) AndAlso String.IsNullOrEmpty(data_initiala_dosar_anul) Then
            data_initiala_dosar_ziua = Day(Now)
            data_initiala_dosar_luna = Month(Now)
            data_initiala_dosar_anul = Year(Now)
        End If

        data_initiala_dosar = data_initiala_dosar_ziua & "/" & data_initiala_dosar_luna & "/" & data_initiala_dosar_anul

        ' An empty or missing choice means generate ("1"). Any posted value is kept as given.
        If Len(Trim(GetParamValue("genereaza_numar_unic"))) = 0 Then
            genereaza_numar_unic = "1"
        Else
            genereaza_numar_unic = GetParamValue("genereaza_numar_unic")
        End If

        numar_chr = Trim(GetParamValue("numar_chr"))
        numar_int = Nothing
        id_stadiuprocesual = GetParamValueAsLong("id_stadiuprocesual")
        id_stadiuprocesual2 = GetParamValueAsLong("id_stadiuprocesual2")
        id_tipdocument = GetParamValueAsLong("id_tipdocument")
        tip_sursa = Trim(GetParamValue("tip_sursa"))
        id_institutie_src = GetParamValueAsLong("id_institutie_src")
        text_src = Trim(GetParamValue("text_src"))

        completare_obiect = Trim(GetParamValue("completare_obiect"))
        If Len(Trim(GetParamValue("minori_arestati"))) = 0 Then
            minori_arestati = ""
        Else
            minori_arestati = GetParamValue("minori_arestati")
        End If

        nr_dosar_src = Trim(GetParamValue("nr_dosar_src"))

        id_tipstadiuprocesual_DC = GetParamValueAsLong("id_tipstadiuprocesual_DC")
        id_tip_decizie_DC = GetParamValueAsLong("id_tip_decizie_DC")

        numar_decizie_DC = Trim(GetParamValue("numar_decizie_DC"))
        numar_ordonata_val_DC = Trim(GetParamValue("numar_ordonata_val_DC"))

        ' The article 13 checkbox is read from the post only when a main object was posted, so a
        ' first load keeps the control's own state. An unchecked box posts nothing and reads as
        ' off.
        If Len(Trim(GetParamValue("id_tipobiect_cnt"))) > 0 Then
            If Not String.IsNullOrEmpty(GetParamValue("obiectdosarart13cp")) AndAlso GetParamValue("obiectdosarart13cp").ToString.ToUpper = "ON" Then
                obiectdosarart13cp.Checked = True
            Else
                obiectdosarart13cp.Checked = False
            End If
        End If


        ' A person source clears the institution and its dossier number. No-source clears the
        ' person text. An institution source (0 or empty) clears the person text.
        If tip_sursa = "1" Then
            id_institutie_src = 0
            nr_dosar_src = ""
            checked_institutie = ""
            checked_persoana = "checked"
            style_institutie = "none"
            style_persoana = "block"
        ElseIf tip_sursa = "2" Then
            checked_nosource = "checked"
            checked_institutie = ""
            checked_persoana = ""
            text_src = Nothing
            style_institutie = "none"
            style_persoana = "none"
        ElseIf tip_sursa = "0" Or String.IsNullOrEmpty(tip_sursa) Then
            text_src = Nothing
            checked_institutie = "checked"
            checked_persoana = ""
            style_institutie = "block"
            style_persoana = "none"
        End If

        nr_document = Trim(GetParamValue("nr_document"))
        If nr_document = "" Then
            nr_document = Nothing
        End If

        ' The document date parts are emptied here, which makes data_document "//". The posted
        ' parts are read only in ValidateMainFrom, and GetDataFromDB refills them for a loaded
        ' dossier.
        data_document_ziua = ""
        data_document_luna = ""
        data_document_anul = ""
        data_document = data_document_ziua & "/" & data_document_luna & "/" & data_document_anul

        numar_in_registru = Trim(GetParamValue("numar_in_registru"))

        ' The receipt date defaults to today on every request. On an add, ValidateMainFrom
        ' replaces it with the posted parts.
        data_primire_document_ziua = Day(Now)
        data_primire_document_luna = Month(Now)
        data_primire_document_anul = Year(Now)
        data_primire_document = data_primire_document_ziua & "/" & data_primire_document_luna & "/" & data_primire_document_anul

        numar_unic_caz = Trim(GetParamValue("numar_unic_caz"))

        If Trim(GetParamValue("id_dosar")) = "" Then
            id_dosar = "0"
        Else
            id_dosar = Trim(GetParamValue("id_dosar"))
        End If

        sectia_DC = Trim(GetParamValue("sectia_DC"))

        ' If the current institution is not configured, the response stops here with an error
        ' message.
        Dim id_inst As Object = _masterConfigController.GetParameters("id_institutie_curenta").Valoare_int
        If IsNull(id_inst) Then
            Response.Write("<div class=mesajEroare>Sistem neconfigurat. Nu se cunoaste ID-ul pentru institutia curenta.</div>")
            Response.End()
        End If

        ' All titles and date editors are created here on each request. This happens before
        ' ValidateMainFrom marks them and before the render writes them.
        uxNumberOfPersonsLabel = New CTitlu_Camp_Form(Page)
        uxNumberOfPersonsLabel.text = Resources.GlobalResources.dosar_creare_NumberOfPersons_Text
        uxNumberOfComponentsLabel = New CTitlu_Camp_Form(Page)
        uxNumberOfComponentsLabel.text = Resources.GlobalResources.dosar_creare_NumberOfComponents_Text

        data_DC = New CTitlu_Camp_Form(Page)
        data_DC.text = Resources.GlobalResources.dosar_creare_PreviousDossierRegDate_Text
        data_DC_in = New CEditDate(Page)

        numar_ordonata_DC = New CTitlu_Camp_Form(Page)
        numar_ordonata_DC.text = Me.GetLocalResourceObject("numar_ordonata_Text").ToString()
        data_ordonata_DC = New CTitlu_Camp_Form(Page)
        data_ordonata_DC.text = Me.GetLocalResourceObject("data_ordonata_Text").ToString()
        data_ordonata_DC_in = New CEditDate(Page)

        stadiu_proc_DC = New CTitlu_Camp_Form(Page)
        stadiu_proc_DC.text = "Stadiul procesual avut"
        decizie_DC = New CTitlu_Camp_Form(Page)
        decizie_DC.text = "Tip decizie pronunţată"
        combo = New Combo_Tree_Dinamic(Page)
        combo.nume = "id_tip_decizie_DC"
        combo.tabela = "v_N_TipDecizie"
        combo.inaltime = 200
        combo.latime = 400
        combo.valoare_cheie_selectata = id_tip_decizie_DC

        numar_DC = New CTitlu_Camp_Form(Page)
        numar_DC.text = "Număr decizie"
        data_dec_DC = New CTitlu_Camp_Form(Page)
        data_dec_DC.text = "Data deciziei"
        data_dec_DC_in = New CEditDate(Page)

        style_DC = "none"

        cb = New CCombo(Page)
        cbactiv = New CComboActiv(Page)

        c_numar_unic_caz = New CTitlu_Camp_Form(Page)
        c_numar_unic_caz.text = "<b>Introduceţi numărul unic</b>"
        c_data = New CTitlu_Camp_Form(Page)
        c_data.text = "<b>Data dosarului</b>"
        c_data_initiala = New CTitlu_Camp_Form(Page)
        c_data_initiala.text = "<b>Data iniţială a dosarului</b>"
        c_numar_chr = New CTitlu_Camp_Form(Page)
        c_numar_chr.text = "Număr în format vechi"
        c_id_tipcategoriecaz = New CTitlu_Camp_Form(Page)
        c_id_tipcategoriecaz.text = "<b>Materie juridică</b>"
        c_stadiuprocesual = New CTitlu_Camp_Form(Page)
        c_stadiuprocesual.text = "<b>Stadiu procesual</b>"
        c_tipdocument = New CTitlu_Camp_Form(Page)
        c_tipdocument.text = "<b>Tip de document</b>"
        c_tiptermen = New CTitlu_Camp_Form(Page)
        c_tiptermen.text = "<b>Termen de distribuire</b>"
        c_sursa_document = New CTitlu_Camp_Form(Page)
        c_sursa_document.text = "<b>Sursa:</b>"
        c_data_document = New CTitlu_Camp_Form(Page)
        c_data_document.text = "Dată adresă"
        c_data_primire_document = New CTitlu_Camp_Form(Page)
        c_data_primire_document.text = "Dată document"
        c_nr_dosar_src = New CTitlu_Camp_Form(Page)
        c_nr_dosar_src.text = "<b>Număr dosar sosit</b>"
        c_id_tipstarecaz = New CTitlu_Camp_Form(Page)
        c_id_tipstarecaz.text = "<b>Stare caz (anterioară sosirii):</b>"
        c_id_tipobiectdosar = New CTitlu_Camp_Form(Page)

        c_id_tipobiectdosar.text = "<b>" & Resources.GlobalResources.dosar_creare_MainObject_Text & "</b>"

        lbPenalCode.Text = Resources.GlobalResources.dosar_cod_penal


        c_violentObject = New CTitlu_Camp_Form(Page)
        c_violentObject.text = "<b>" & Me.GetLocalResourceObject("FamilyViolent_Text").ToString() & "</b>"

        c_secondaryObjects = New CTitlu_Camp_Form(Page)
        c_secondaryObjects.text = "<u>" & Me.GetLocalResourceObject("SecondaryObjects_Text").ToString() & "</u>"
        cbIerarhic = New Combo_Ierarhic(Page)

    End Sub

    Protected Sub id_tipobiect_cnt_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles id_tipobiect_cnt.SelectedIndexChanged

        'A principal object can be selected only from this control, because this is the filling event of the controls id_tipcategoriecaz_dinamic

        If Me.id_tipobiect_cnt.SelectedItem IsNot Nothing Then

            ' The selected value is the object type id, which drives both the violence question
            ' and the confidential rule.
            Dim index As Integer = CInt(Me.id_tipobiect_cnt.SelectedItem.Value)
            'new index is set in control object

            DisplayViolance(index)

            setConfidentialField()
            Dim s = Request.Form.Get("cbPenalCode")
            If s IsNot Nothing Then
                cbPenalCode.SelectedValue = s
            End If

        End If


    End Sub

    ''' <summary>
    ''' Ids below 1, including the -1 placeholder, are never family violence objects. Otherwise the
    ''' object type's family_violence column decides, and null means no.
    ''' </summary>
    Protected Function IsFamilyViolenceObject(ByVal id As Long) As Boolean
        If id < 1 Then
            Return False
        End If

        Dim isFamilyViolence As Object = GetScalarValue("SELECT family_violence FROM v_N_TipObiectDosar WHERE id_tipobiectdosar = " & id)
        If Utilities.IsNullValue(isFamilyViolence) = True Then
            Return False
        Else
            Return CBool(isFamilyViolence)
        End If
    End Function

    ''' <summary>
    ''' Both showing and hiding clear the two radios, so choosing a main object again always asks
    ''' the question afresh.
    ''' </summary>
    Protected Sub EnableFamilyViolenceFields()
        phViolanceLabel.Visible = True
        phViolanceRadio.Visible = True
        ViolentYes.Checked = False
        ViolentNo.Checked = False
    End Sub

    Protected Sub DisableFamilyViolenceFields()
        phViolanceLabel.Visible = False
        phViolanceRadio.Visible = False
        ViolentYes.Checked = False
        ViolentNo.Checked = False
    End Sub

    ''' <summary>
    ''' The label's visibility is the only record of whether the current main object needs the
    ''' violence answer. ValidateMainFrom and SaveDossier both rely on it.
    ''' </summary>
    Protected Function IsVioledDossierObjectSelected() As Boolean
        Return phViolanceLabel.Visible
    End Function

    ''' <summary>
    ''' Returns True for any non-null value, including False and 0.
    ''' </summary>
    Protected Function CheckViolenceVisible(ByVal val) As Object
        If val Is DBNull.Value OrElse val Is Nothing Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Link text for the grid: the national number in bold and, when present, the old-format number
    ''' in parentheses on a second line.
    ''' </summary>
    Protected Function GetGridRowLinkText(ByVal numar_national, ByVal numar_chr) As String
        Dim linkText As String = ""
        linkText = "<b>" & numar_national & "</b>"
        If Not Utilities.IsNullValue(numar_chr, True) Then
            linkText &= "<br/>" & Inloc("(" & Inloc(numar_chr) & ")")
        End If
        Return linkText
    End Function

    ''' <summary>
    ''' Builds the grid's object line. With an object type it reads stage - type, plus - text when a
    ''' text exists, for example S - X - Y. Without a type it shows the free obiect value, followed
    ''' by - text when present.
    ''' </summary>
    Protected Function GetObjectGridLineText(ByVal tipstadiuobiectdosar As Object, ByVal tipobiectdosar As Object, ByVal obiectdosar As Object, ByVal obiect As Object) As String

        Dim objectLine As String = ""

        If Utilities.HasValue(tipobiectdosar) = True Then
            If Not Utilities.HasValue(obiectdosar) Then
                objectLine &= Inloc(tipstadiuobiectdosar) & " - " & Inloc(tipobiectdosar)
            Else
                objectLine &= Inloc(tipstadiuobiectdosar) & " - " & Inloc(tipobiectdosar) & " - " & Inloc(obiectdosar)
            End If
        Else
            If Not Utilities.HasValue(obiectdosar) Then
                objectLine += obiect
            Else
                objectLine += obiect & " - " & Inloc(obiectdosar)
            End If
        End If

        Return objectLine
    End Function

    ''' <summary>
    ''' Loads the clicked dossier into the form from the button's CommandArgument and reapplies the
    ''' grid columns. Empty or non-numeric arguments are ignored.
    ''' </summary>
    Public Sub GridLinkBtn_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim valueToSet As Object = CType(sender, LinkButton).CommandArgument
        If valueToSet <> Nothing AndAlso IsNumeric(valueToSet) Then
            id_dosar = valueToSet

            GetDataFromDB()

            InitGrid()

        End If

    End Sub

    ''' <summary>
    ''' Opens the details page for the clicked dossier. Redirect with True ends the response.
    ''' </summary>
    Public Sub GridDetailsBtn_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim valueToSet As Object = CType(sender, Button).CommandArgument
        If valueToSet <> Nothing AndAlso IsNumeric(valueToSet) Then
            id_dosar = valueToSet


            Response.Redirect("~/dosar_detalii.aspx" & "?" & "id_dosar=" & valueToSet, True)

        End If

    End Sub

    ''' <summary>
    ''' The fifth grid column is shown only when the distribution checkbox is checked.
    ''' </summary>
    Private Sub InitGrid()
        CourtsGridView1.PagerSettings.Visible = True

        CourtsGridView1.Columns(4).Visible = chbDistributionPerDepartment.Checked
    End Sub

    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging

        ' Paging reapplies the column visibility. Any exception is ignored, and sorting does the
        ' same below.
        Try
            InitGrid()

        Catch ex As Exception

        End Try
    End Sub


    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles CourtsGridView1.Sorting
        Try
            InitGrid()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Fills the form from an existing dossier. One query reads the dossier with its generating
    ''' document (genereaza_dosar = 1) and that document's external-flow row. A second query reads
    ''' its first included dossier. The form is put in "2" mode with the dossier's national number.
    ''' </summary>
    Protected Sub GetDataFromDB()
        Dim data_dos As Date
        Dim data_ini, data_doc, data_primire As Object


        Dim secondary_objects As Object
        Dim src_organ As Boolean
        Dim sql As CSQL_sql
        Dim item As System.Web.UI.WebControls.ListItem

        If Not este_null(id_dosar) Then

            sql = New CSQL_sql(Page)

            sql.Open("SELECT TOP 1 d.data, d.data_initiala, numar_chr, d.id_tipobiectdosar, d.confidential, id_tipcategoriecaz, d.obiectdosarart13cp, d.family_violence, d.id_tipstadiuprocesual, d.id_tipstadiuprocesual2, doc.id_tipdocument, dfe.id_institutie as id_institutie_src," &
                     " dfe. denumire as text_src, dfe.numar_adresa as numar_document, dfe.data_adresa as data_document, doc.data as data_primire, doc.numar as numar_in_registru, d.numar_national, d.obiectdosar, d.minori_arestati, d.rejudecare_ncpp, d.NumberOfParties, d.NumberOfComponents, d.texte_lege, d.continut_sesizare, d.cuvinte_cheie, d.id_departamente" &
                     " FROM v_Dosar d" &
                     " LEFT OUTER JOIN v_Document doc ON d.id_dosar = doc.id_dosar AND doc.genereaza_dosar = 1" &
                     " LEFT OUTER JOIN v_Document_Flux_Extern dfe ON doc.id_document = dfe.id_document" &
                     " WHERE d.id_dosar=" & id_dosar)

            ' No row means the dossier no longer exists. A message is written and the fields keep
            ' their values.
            If sql.EOF Then
                Response.Write("<div class=mesajEroare>Atentie!<br/>" & _
                    "Dosarul a fost deja şters din baza!<br/>" & _
                    Err.Description & "</div>")

            Else

                data_dos = sql.Da("data")

                data_dosar_ziua = Day(data_dos)
                data_dosar_luna = Month(data_dos)
                data_dosar_anul = Year(data_dos)


                data_ini = sql.Da("data_initiala")

                data_initiala_dosar_ziua = Day(data_ini)
                data_initiala_dosar_luna = Month(data_ini)
                data_initiala_dosar_anul = Year(data_ini)

                If Not Utilities.IsNullValue(sql.Da("confidential")) Then
                    uxPrivateDossierCheckBox.Checked = sql.Da("confidential")
                End If


                If Not Utilities.IsNullValue(sql.Da("rejudecare_ncpp")) Then
                    chkRejudecare.Checked = sql.Da("rejudecare_ncpp")
                End If

                If Not Utilities.IsNullValue(sql.Da("numar_chr")) Then
                    numar_chr = sql.Da("numar_chr")
                End If

                ' The material is set and its object lists refilled before the secondary objects
                ' and the main object are selected, because both selections need the lists filled.
                If Utilities.IsNullValue(sql.Da("id_tipcategoriecaz")) Then
                    id_tipcategoriecaz_cnt.SelectedIndex = 0
                Else
                    id_tipcategoriecaz_cnt.SelectedValue = ConvertToInt(sql.Da("id_tipcategoriecaz"))

                    UpdateMainAndSecondObjects(CType(ConvertToInt(sql.Da("id_tipcategoriecaz")), Integer))
                End If

                ' Runs after UpdateMainAndSecondObjects so the saved secondary ids can be found
                ' among the list items.
                _SetControlValues()

                If Utilities.IsNullValue(sql.Da("NumberOfParties")) Then
                    Me.uxNumberOfPersonsText.Text = "0"
                Else
                    Me.uxNumberOfPersonsText.Text = CStr(Int32.Parse(sql.Da("NumberOfParties")))
                End If
                If Utilities.IsNullValue(sql.Da("NumberOfComponents")) Then
                    Me.uxNumberOfComponentsText.Text = "0"
                Else
                    Me.uxNumberOfComponentsText.Text = CStr(Int32.Parse(sql.Da("NumberOfComponents")))
                End If

                If Utilities.IsNullValue(sql.Da("id_tipobiectdosar")) Then
                    id_tipobiect_cnt.SelectedIndex = 0
                Else
                    id_tipobiect_cnt.SelectedValue = sql.Da("id_tipobiectdosar")
                End If

                ' The violence answer is Yes when Utilities.HasValue accepts the stored
                ' family_violence value, and No otherwise.
                If IsFamilyViolenceObject(CLng(sql.Da("id_tipobiectdosar"))) Then
                    EnableFamilyViolenceFields()

                    If Utilities.HasValue(sql.Da("family_violence"), True) = True Then
                        Me.ViolentYes.Checked = True
                    Else
                        Me.ViolentNo.Checked = True
                    End If

                End If


                If Not Utilities.IsNullValue(sql.Da("minori_arestati")) Then
                    minori_arestati = sql.Da("minori_arestati")
                Else
                    minori_arestati = ""
                End If


                If Not Utilities.IsNullValue(sql.Da("obiectdosarart13cp")) Then
                    obiectdosarart13cp.Checked = sql.Da("obiectdosarart13cp")
                Else
                    obiectdosarart13cp.Checked = False
                End If

                If Utilities.IsNullValue(sql.Da("id_tipstadiuprocesual")) Then
                    id_stadiuprocesual = 0
                Else
                    id_stadiuprocesual = ConvertToInt(sql.Da("id_tipstadiuprocesual"))
                End If

                If Utilities.IsNullValue(sql.Da("id_tipstadiuprocesual2")) Then
                    id_stadiuprocesual2 = 0
                Else
                    id_stadiuprocesual2 = ConvertToInt(sql.Da("id_tipstadiuprocesual2"))
                End If

                txtLawTexts.Text = sql.Da("texte_lege")
                txtContent.Text = sql.Da("continut_sesizare")
                txtKeyWords.Text = sql.Da("cuvinte_cheie")

                ' Stored department ids are matched with commas on both sides, as in InitFormCode,
                ' so an id cannot match inside a longer one.
                If Len(sql.DaAsString("id_departamente")) > 0 Then
                    Dim SelectString As String = "," & sql.DaAsString("id_departamente") & ","
                    For Each item In lstDepartments.Items
                        If SelectString.Contains("," & item.Value & ",") Then
                            item.Selected = True
                        End If
                    Next
                End If


                If Utilities.IsNullValue(sql.Da("id_tipdocument")) Then
                    id_tipdocument = 0
                Else
                    id_tipdocument = sql.Da("id_tipdocument")
                End If

                If Utilities.IsNullValue(sql.Da("id_institutie_src")) Then
                    id_institutie_src = 0
                Else
                    id_institutie_src = ConvertToInt(sql.Da("id_institutie_src"))
                End If

                If Utilities.HasValue(sql.Da("numar_document")) Then
                    nr_document = sql.Da("numar_document")
                End If

                If Utilities.HasValue(sql.Da("numar_in_registru")) Then
                    numar_in_registru = sql.Da("numar_in_registru")
                End If

                If Not Utilities.IsNullValue(sql.Da("obiectdosar")) Then
                    completare_obiect = sql.Da("obiectdosar")
                End If

                If Not Utilities.IsNullValue(sql.Da("data_document")) Then
                    data_doc = CDate(sql.Da("data_document"))

                    data_document_ziua = Day(data_doc)
                    data_document_luna = Month(data_doc)
                    data_document_anul = Year(data_doc)
                Else
                    data_document_ziua = ""
                    data_document_luna = ""
                    data_document_anul = ""
                End If

                If Not Utilities.IsNullValue(sql.Da("data_primire")) Then
                    data_primire = CDate(sql.Da("data_primire"))

                    data_primire_document_ziua = Day(data_primire)
                    data_primire_document_luna = Month(data_primire)
                    data_primire_document_anul = Year(data_primire)
                Else
                    data_primire_document_ziua = ""
                    data_primire_document_luna = ""
                    data_primire_document_anul = ""
                End If

                ' A loaded dossier always shows its existing national number in "2" mode.
                genereaza_numar_unic = "2"

                numar_unic_caz = sql.Da("numar_national")

                text_src = sql.Da("text_src")

                ' Only the first row of v_dosar_inclus, by id_dosar_inclus, fills the
                ' previous-dossier block. Its presence also marks the source as an institution.
                secondary_objects = "SELECT numar,data,sectia,id_tipstadiuprocesual,id_tip_decizie,numar_decizie,data_decizie,numar_ordonata, data_ordonata" & _
                    " FROM v_dosar_inclus" & _
                    " WHERE id_dosar = " & id_dosar & _
                    " ORDER BY id_dosar_inclus ASC"
                sql.Open(secondary_objects)

                src_organ = False
                If Not sql.EOF Then
                    src_organ = True

                    nr_dosar_src = sql.Da("numar")

                    data_DC_in.Init(Day(sql.Da("data")), Month(sql.Da("data")), Year(sql.Da("data")))
                    data_ordonata_DC_in.Init(Day(sql.Da("data_ordonata")), Month(sql.Da("data_ordonata")), Year(sql.Da("data_ordonata")))

                    If Utilities.HasValue(sql.Da("sectia")) Then
                        sectia_DC = sql.Da("sectia")
                    End If

                    id_tipstadiuprocesual_DC = sql.Da("id_tipstadiuprocesual")

                    If Utilities.HasValue(sql.Da("id_tip_decizie")) Then
                        combo.valoare_cheie_selectata = sql.Da("id_tip_decizie")
                    End If
                    numar_decizie_DC = sql.Da("numar_decizie")
                    numar_ordonata_val_DC = sql.Da("numar_ordonata")
                    If Utilities.HasValue(sql.Da("data_decizie")) Then
                        data_dec_DC_in.Init(Day(sql.Da("data_decizie")), Month(sql.Da("data_decizie")), Year(sql.Da("data_decizie")))
                    End If

                End If

                ' Without an included dossier, a source text means a person source and no text
                ' means no source.
                If src_organ Then
                    checked_institutie = "checked"
                    checked_persoana = ""
                    style_institutie = "block"
                    style_persoana = "none"
                Else
                    If Utilities.IsNullValue(text_src) Or text_src Is Nothing Then
                        checked_persoana = ""
                        style_persoana = "none"
                        checked_institutie = ""
                        style_institutie = "none"
                        checked_nosource = "checked"
                    Else
                        checked_institutie = ""
                        checked_persoana = "checked"
                        style_institutie = "none"
                        style_persoana = "block"
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Shows or hides the department column. GetNewGridData reads the same checkbox to choose the
    ''' query.
    ''' </summary>
    Protected Sub chbDistributionPerDepartment_CheckedChanged(sender As Object, e As EventArgs) Handles chbDistributionPerDepartment.CheckedChanged
        Try
            InitGrid()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Finds the main object by the id typed in txtObjectId among the loaded items, so only ids of
    ''' the current material and penal code can match. A match is selected and the violence question
    ''' updated; an unknown id shows the error placeholder.
    ''' </summary>
    Protected Sub btnObjectCauta_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        id_tipobiect_cnt.ClearSelection()
        Dim selectedItem As System.Web.UI.WebControls.ListItem = id_tipobiect_cnt.Items.FindByValue(txtObjectId.Text)
        If selectedItem IsNot Nothing Then
            selectedItem.Selected = True
            DisplayViolance(Convert.ToInt32(selectedItem.Value))
        Else
            phPrimaryObjectError.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Refilters both object lists for the posted material with the new penal code. Selections made
    ''' before are lost.
    ''' </summary>
    Protected Sub cbPenalCode_SelectedIndexChanged(sender As Object, e As EventArgs) _
    Handles cbPenalCode.SelectedIndexChanged
        UpdateMainAndSecondObjects(GetParamValue("id_tipcategoriecaz_cnt"))
    End Sub

    ''' <summary>
    ''' Shows the violence question for family violence objects and hides it otherwise; both paths
    ''' clear the answer.
    ''' </summary>
    Private Sub DisplayViolance(ByVal index As Integer)
        'Display or Hide (and Reset) The Violance Fields
        If IsFamilyViolenceObject(index) = True Then
            EnableFamilyViolenceFields()
        Else
            DisableFamilyViolenceFields()
        End If
    End Sub
    ''' <summary>
    ''' Placeholders whose render delegates, set in Page_Load, write the messages and the raw form
    ''' fields.
    ''' </summary>
    Protected WithEvents phMesaje As Global.System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents phCampuri As Global.System.Web.UI.WebControls.PlaceHolder

    ' What the lost markup ran inline at the top of the form: the check and the save of a posted
    ' dossier (actiune = adauga) and the message after the redirect that follows a save.
    Private Sub ScrieMesaje(ByVal w As HtmlTextWriter, ByVal container As Control)
        ' Runs at render time, after the change and click handlers. Validation comes first because
        ' saving depends on noerror. The message after a redirect comes last.
        ValidateMainFrom()
        IfAdaugaAndNoErrorCheck()
        AfterSaved()
    End Sub

    ' The form's raw fields, written at phCampuri as the lost markup wrote them inline (the titles,
    ' dates and lists write into the response).
    Private Sub ScrieCampuri(ByVal w As HtmlTextWriter, ByVal container As Control)
        ' camp writes a text input whose value passes through Inloc. radio writes a radio button,
        ' checked when asked. rand writes a table row with the title control and the given HTML.
        Dim camp = Function(name As String, value As Object, size As Integer) "<input type=""text"" name=""" & name & """ value=""" & Inloc(value) & """ size=""" & size & """ />"
        Dim radio = Function(name As String, value As String, checked As Boolean, text As String) "<input type=""radio"" name=""" & name & """ value=""" & value & """" & IIf(checked, " checked", "") & " />" & text
        Dim rand = Sub(c As CTitlu_Camp_Form, html As String)
                       w.Write("<tr><td>") : c.Scrie() : w.Write("</td><td>" & html & "</td></tr>" & vbLf)
                   End Sub
        w.Write("<input type=""hidden"" name=""actiune"" /><table>")
        ' The time inputs show the values InitFormCode set, or the posted time values when those
        ' are Nothing.
        rand(c_data, camp("data_dosar_ziua", data_dosar_ziua, 2) & "/" & camp("data_dosar_luna", data_dosar_luna, 2) & "/" & camp("data_dosar_anul", data_dosar_anul, 4) & " " &
             camp("data_dosar_ora", If(data_dosar_ora, GetParamValue("data_dosar_ora")), 2) & ":" & camp("data_dosar_minute", If(data_dosar_minute, GetParamValue("data_dosar_minute")), 2) & ":" & camp("data_dosar_secunde", If(data_dosar_secunde, GetParamValue("data_dosar_secunde")), 2))
        rand(c_data_initiala, camp("data_initiala_dosar_ziua", data_initiala_dosar_ziua, 2) & "/" & camp("data_initiala_dosar_luna", data_initiala_dosar_luna, 2) & "/" & camp("data_initiala_dosar_anul", data_initiala_dosar_anul, 4))
        ' Generate is checked for any mode other than "2", so an empty or unknown mode displays as
        ' generate.
        rand(c_numar_unic_caz, radio("genereaza_numar_unic", "1", genereaza_numar_unic <> "2", "Generează") & radio("genereaza_numar_unic", "2", genereaza_numar_unic = "2", "Număr existent: ") & camp("numar_unic_caz", numar_unic_caz, 20))
        rand(c_numar_chr, camp("numar_chr", numar_chr, 20))
        w.Write("<tr><td>") : c_stadiuprocesual.Scrie() : w.Write("</td><td>")
        cbactiv.FillCombo("id_stadiuprocesual", "SELECT id, nume, activ FROM v_N_TipStadiuProcesual ORDER BY activ DESC, nume ASC", id_stadiuprocesual)
        ' The second stage combo appears only when stadii_procesuale_combinate equals 2.
        If Utilities.CompareValues(Utilities.GetMasterConfigParameterINT("stadii_procesuale_combinate"), 2) Then
            cbactiv.FillCombo("id_stadiuprocesual2", "SELECT id, nume, activ FROM v_N_TipStadiuProcesual ORDER BY activ DESC, nume ASC", id_stadiuprocesual2)
        End If
        w.Write("</td></tr><tr><td>") : c_tipdocument.Scrie() : w.Write("</td><td>")
        cb.FillCombo("id_tipdocument", "SELECT id, nume FROM v_N_TipDocument WHERE incoming = 1 AND activ = 1 ORDER BY nume", id_tipdocument)
        w.Write("</td></tr><tr><td>") : c_sursa_document.Scrie()
        w.Write("</td><td>" & radio("tip_sursa", "0", checked_institutie = "checked", "Instituţie") & radio("tip_sursa", "1", checked_persoana = "checked", "Persoană") & radio("tip_sursa", "2", checked_nosource = "checked", "Nespecificată"))
        w.Write("<div style=""display:" & style_institutie & """>")
        ' For the penal matter, institutions of the prosecutor entity type are listed first and
        ' all others after them, using the two ProsFirst queries.
        If CStr(id_tipcategoriecaz_cnt.SelectedValue) = CStr(id_materie_penala) Then
            cbactiv.FillComboTwoQueries("id_institutie_src", String.Format(Query_InstitutionsProsFirst1, _prosecutorInstitutionsID), String.Format(Query_InstitutionsProsFirst2, _prosecutorInstitutionsID), id_institutie_src)
        Else
            cbactiv.FillCombo("id_institutie_src", Query_InstitutionsDefault, id_institutie_src)
        End If
        w.Write("<br/>") : c_nr_dosar_src.Scrie() : w.Write(" " & camp("nr_dosar_src", nr_dosar_src, 20) & " Număr adresă " & camp("nr_document", nr_document, 20) & " ") : c_data_document.Scrie()
        w.Write(" " & camp("data_document_ziua", data_document_ziua, 2) & "/" & camp("data_document_luna", data_document_luna, 2) & "/" & camp("data_document_anul", data_document_anul, 4))
        ' The previous-dossier block sits inside the institution block, so it is hidden for a
        ' person or no-source.
        w.Write("<div style=""display:" & style_DC & """>") : DosareComp() : w.Write("</div></div>")
        w.Write("<div style=""display:" & style_persoana & """>" & camp("text_src", text_src, 50) & "</div></td></tr>")
        rand(c_data_primire_document, camp("data_primire_document_ziua", data_primire_document_ziua, 2) & "/" & camp("data_primire_document_luna", data_primire_document_luna, 2) & "/" & camp("data_primire_document_anul", data_primire_document_anul, 4) & " Număr în registru " & camp("numar_in_registru", numar_in_registru, 20))
        w.Write("<tr><td>Completare obiect</td><td>" & camp("completare_obiect", completare_obiect, 50) & "</td></tr><tr><td>Dosar</td><td>")
        ' The four dossier flags post as minori_arestati. A box is checked when its digit occurs
        ' in minori_arestati; for example, "|1|3|" checks the first and third.
        For Each m In {New String() {"1", "cu minori"}, New String() {"2", "cu arestaţi"}, New String() {"3", "de urmărire penală"}, New String() {"4", "camera preliminară"}}
            w.Write("<input type=""checkbox"" name=""minori_arestati"" value=""" & m(0) & """" & IIf(InStr(minori_arestati, m(0)) > 0, " checked", "") & " />" & m(1))
        Next
        w.Write("</td></tr></table>")
    End Sub

End Class
