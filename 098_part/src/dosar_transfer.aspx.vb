' Lets a user whose session holds a department request the transfer of a dossier, identified by
' its national number, from a chosen institution into the current one, and shows pending and
' completed transfers read from v_Dosar_Transfer. On every request Page_Load reads the query
' string and calls Initialize, which creates the controllers and rebuilds the secondary-object
' rows from the list kept in ViewState. Those rebuilt rows are what btnAddSecObj_Click,
' btnRemoveSecondaryObject_Click and PrepareSecondaryObject read and change later in the same
' request. btnTransfer_Click validates the form, can require a second click through the
' ViewState("checked") flag, inserts the transfer and its secondary objects, and dispatches it
' through InitiateDataTransfer or the remote connector depending on the target institution. It
' then logs the operation and redirects back to the page; a timer rebinds both lists in between.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.SessionState
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities.NationalNomenclature
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.HtmlControls
Imports Microsoft.ApplicationBlocks.Data
Imports ECRIS.Court.Entities
Imports System.Collections.Generic

Partial Class _contents_dossiers_dosar_transfer
    Inherits CommonPage
    Implements IRequiresSessionState

#Region " Constants"

    ''' <summary>
    ''' Column names used both as DataValueField/DataTextField for every bound list and as sort
    ''' expressions passed to the nomenclature controller.
    ''' </summary>
    Private Const ID As String = "id"
    Private Const NUME As String = "nume"
    ''' <summary>
    ''' CSS class put on a label when its field becomes required; clearing it to String.Empty marks
    ''' the field optional again.
    ''' </summary>
    Private Const CSS_MANDATORY As String = "Mandatory"

#End Region

#Region " Properties "

    ''' <summary>
    ''' Only the error path of btnTransfer_Click writes to this logger; inside LogTransferOperation
    ''' a local string variable also named log hides it.
    ''' </summary>
    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Filled only when the query string carries id_dosar; otherwise it stays 0.
    ''' </summary>
    Private _id_dosar As Long

    Protected ReadOnly Property IdDosar() As Long
        Get
            Return _id_dosar
        End Get

    End Property

    Private _nomenclatureController As NationalNomenclatureController

    Private _dossierTransferController As DossierTransferController
    Private _dossierTransfer As DossierTransfer


    ''' <summary>
    ''' Filled from the dynamic rows right before Insert in btnTransfer_Click and read afterwards by
    ''' LogTransferOperation; it is an empty list on every other postback.
    ''' </summary>
    Private _dossierSecondaryObjects As List(Of DossierTransferObject)


#End Region

    ''' <summary>
    ''' Runs before any control event, so a session without a department never reaches Page_Load or
    ''' the handlers.
    ''' </summary>
    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        If Session("id_departament") Is Nothing Then
            ' Response.Redirect with the default endResponse ends the request here, so the code
            ' below does not run for such sessions.
            Response.Redirect("~/Index.aspx")
        End If

        ' Logging configuration is reloaded on every request, before the base page initialises.
        log4net.Config.XmlConfigurator.Configure()
        MyBase.OnInit(e)

    End Sub

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Initialize must run on every request, postbacks included, because the controller fields
        ' are per page instance and the dynamic rows have to exist before click events fire.
        ReadQueryString()
        Initialize()
        ' Reset on every load, so the not-found message appears only in the request where
        ' btnObjectCauta_Click sets it.
        phPrimaryObjectError.Visible = False

        If Not IsPostBack Then
            ' Lists are filled only on the first GET; postbacks keep their items through
            ' ViewState. Binding is called again explicitly after a successful transfer.
            Binding()
        End If

        btnTransfer.Visible = CBool(ControlVisibility(GetCurrentPageName(), "A"))

    End Sub

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)

        ' Attributes are added at PreRender so they are present on every render, including after
        ' postbacks that rebuilt the controls.
        lbSecondaryObject.Attributes.Add("onclick", "EnableButton();")
        ddlObiectDosar.Attributes.Add("onchange", "return CheckPrimaryObject();")

        Dim myScript As String = "<script type='text/javascript' language='javascript'>EnableButton();</script>"

        ' Registering under a fixed type and key makes sure EnableButton runs exactly once when
        ' the rendered page starts.
        If Not Me.ClientScript.IsStartupScriptRegistered(Me.GetType(), "btnenable") Then
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "btnenable", myScript)
        End If

        MyBase.OnPreRender(e)
    End Sub

#Region "Private methods"

    Private Sub Initialize()

        If _nomenclatureController Is Nothing Then
            _nomenclatureController = New NationalNomenclatureController()
        End If

        If _dossierTransferController Is Nothing Then
            _dossierTransferController = New DossierTransferController
        End If

        If _dossierTransfer Is Nothing Then
            _dossierTransfer = New DossierTransfer
        End If

        If _dossierSecondaryObjects Is Nothing Then
            _dossierSecondaryObjects = New List(Of DossierTransferObject)
        End If

        'daca se paraseste aceasta pagina in timp ce se asteapta raspunsul, la postback de la pagin de raspuns obiectele secundare sunt insa setate in view
        'state.
        'aceste obiecte sunt randate pe pagina.
        For Each secondary As SecondaryObjects In Me.SecondaryObjectsList
            ' Rows are recreated with the same IDs as before, so posted text, checkbox and radio
            ' values are restored into them. The delete buttons' Click handlers are also
            ' re-attached before postback events are raised.
            GenerateControls(secondary)
        Next
    End Sub

    Private Sub ReadQueryString()
        If Not String.IsNullOrEmpty(Request("id_dosar")) Then
            ' Long.Parse throws on a non-numeric id_dosar; a missing or empty value leaves the
            ' field at 0.
            _id_dosar = Long.Parse(Request("id_dosar"))
        End If
    End Sub

    Private Sub Binding()
        ' Legal matters are sorted by name; procedural stages below are sorted by id.
        Me.ddlMateriaJuridica.DataSource = Me._nomenclatureController.Get_N_TipCategorieCazListActive(New String() {NUME + " ASC"})
        Me.ddlMateriaJuridica.DataValueField = ID
        Me.ddlMateriaJuridica.DataTextField = NUME
        Me.ddlMateriaJuridica.DataBind()
        Utilities.SetItemAlegati(Me.ddlMateriaJuridica)

        Me.ddlStadiuProcesual.DataSource = Me._nomenclatureController.Get_N_TipStadiuProcesualList(True, New String() {ID + " ASC"})
        Me.ddlStadiuProcesual.DataValueField = ID
        Me.ddlStadiuProcesual.DataTextField = NUME
        Me.ddlStadiuProcesual.DataBind()
        Utilities.SetItemAlegati(Me.ddlStadiuProcesual)

        ' The FindAll predicate keeps only institutions whose judicial-entity type is 1 or 2, and
        ' drops those with no type.
        Me.ddlInstanta.DataSource = Me._nomenclatureController.Get_N_InstitutieListActive(New String() {NUME}).FindAll(AddressOf TipEntitateJudiciaraInstanta)
        Me.ddlInstanta.DataValueField = ID
        Me.ddlInstanta.DataTextField = NUME
        Me.ddlInstanta.DataBind()
        Utilities.SetItemAlegati(ddlInstanta)

        ' The object lists stay disabled until SetObjects runs for a chosen legal matter.
        Utilities.SetItemAlegati(ddlObiectDosar)
        ddlObiectDosar.Enabled = False
        lbSecondaryObject.Enabled = False

        BindingRepeater()

        BindingGridView()
    End Sub

    ''' <summary>
    ''' Fills the request list with every transfer whose stare is 0 or 2, most recently initiated
    ''' first; rptRequest_ItemDataBound decides how each row is shown.
    ''' </summary>
    Private Sub BindingRepeater()

        Dim sb As New Text.StringBuilder()

        sb.Append("SELECT * FROM v_Dosar_Transfer NOLOCK ")
        sb.Append("WHERE stare = 0 OR stare = 2 ")
        sb.Append("ORDER BY data_initiere_transfer DESC")

        Dim ds As DataSet = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sb.ToString())
        rptRequest.DataSource = ds
        rptRequest.DataBind()

    End Sub

    ''' <summary>
    ''' Fills the received grid with at most 5000 transfers whose stare is 1, most recently finished
    ''' first. The paging, sorting and timer handlers reuse this same query.
    ''' </summary>
    Private Sub BindingGridView()
        Dim sb As New Text.StringBuilder
        sb.Append("SELECT TOP 5000 numar_national, ")
        sb.Append("id_institutie, ")
        sb.Append("institutie, ")
        sb.Append("stare, ")
        sb.Append("mesaj, ")
        sb.Append("automat, ")
        sb.Append("data_finalizare_transfer, ")
        sb.Append("departament ")
        sb.Append("FROM v_Dosar_Transfer NOLOCK ")
        sb.Append("WHERE (stare = 1) ")
        sb.Append("ORDER BY data_finalizare_transfer DESC ")

        Me.gvReceived.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sb.ToString())
        Me.gvReceived.DataBind()
    End Sub

    ''' <summary>
    ''' Copies the form and session values into _dossierTransfer. It must run after Page.IsValid and
    ''' before Insert and LogTransferOperation, which read these fields. Each Integer.Parse throws
    ''' if its selected value or session entry is not a number.
    ''' </summary>
    Private Sub ReadControls()
        _dossierTransfer.GenerateUniqueId = Me.chkUniqueNumNat.Checked
        _dossierTransfer.Numar_national = txtNumarNational.Text.Trim()
        _dossierTransfer.Id_departament = Integer.Parse(Me.Session("id_departament"))
        _dossierTransfer.Id_institutie = Integer.Parse(Me.ddlInstanta.SelectedValue)
        'currennt logged will become the destination user
        _dossierTransfer.Id_institutie_destination = Integer.Parse(Me.Session("id_institutie_curenta"))
        _dossierTransfer.Id_stadiuprocesual = Integer.Parse(Me.ddlStadiuProcesual.SelectedValue)
        _dossierTransfer.Id_tipcategoriecaz = Integer.Parse(Me.ddlMateriaJuridica.SelectedValue)
        _dossierTransfer.Id_tipobiect = Integer.Parse(Me.ddlObiectDosar.SelectedValue)
        _dossierTransfer.Id_personal = Integer.Parse(Me.Session("id_user"))
        _dossierTransfer.Automat = chkAutomat.Checked
        _dossierTransfer.RejudecareNcpp = chkRejudecare.Checked

    End Sub

    ''' <summary>
    ''' Removes every rendered secondary-object row and empties both object lists. The placeholder
    ''' is made visible again for the next rows.
    ''' </summary>
    Private Sub ClearControls()
        Me.phSecondaryObjects.Controls.Clear()
        Me.phSecondaryObjects.Visible = True

        ddlObiectDosar.Items.Clear()
        lbSecondaryObject.Items.Clear()

    End Sub

    ''' <summary>
    ''' Adapts the required fields to the judicial-entity type of the chosen institution.
    ''' ViewState("entitate") holds the type seen on the previous call. For example, switching from
    ''' a type 2 institution to a type 1 one finds 2 &lt;&gt; 1, so it resets the legal matter to
    ''' the first item, clears the objects, stores 1, and then makes both fields required.
    ''' </summary>
    Private Sub SetProsecutorMandatoryFields(ByVal institutie As N_Institutie)

        If ViewState("entitate") Is Nothing Then
            ' The first call only records the type, so the reset below cannot fire on the first
            ' selection.
            ViewState("entitate") = institutie.Id_tipentitatejudiciara.Value
        End If

        If Convert.ToInt32(ViewState("entitate")) <> institutie.Id_tipentitatejudiciara.Value Then
            ddlMateriaJuridica.SelectedIndex = 0
            ClearControls()
            ViewState("entitate") = institutie.Id_tipentitatejudiciara.Value
        End If

        If institutie.Id_tipentitatejudiciara.HasValue AndAlso institutie.Id_tipentitatejudiciara.Value = 1 Then 'prosecutor

            lblMateriaJuridica.CssClass = CSS_MANDATORY
            rfvMateriaJuridica.Enabled = True

            lblObiectDosar.CssClass = CSS_MANDATORY
            rfvObiectDosar.Enabled = True

        Else
            lblMateriaJuridica.CssClass = String.Empty
            rfvMateriaJuridica.Enabled = False

            'setez doar varainta populare, celelalte controale ce se modifica vor ramane daca rejudecare e selectata.
            If ddlMateriaJuridica.SelectedIndex <= 0 Then
                lblObiectDosar.CssClass = String.Empty
                rfvObiectDosar.Enabled = False

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns True when a dossier with the trimmed national number exists in the main database.
    ''' Setting ViewState("checked") here is what lets btnTransfer_Click show the existence warning
    ''' once and then accept the next click.
    ''' </summary>
    Private Function CheckNumar() As Boolean
        ViewState("checked") = True
        Dim result As Boolean
        Dim dosarController As New DossierController
        Dim dosar_obiect As Dossier = dosarController.GetDossierObjectByNumarNational(txtNumarNational.Text.Trim)

        If dosar_obiect IsNot Nothing Then
            result = True
        Else
            result = False
        End If

        Return result

    End Function

    ''' <summary>
    ''' Archive counterpart of CheckNumar; it sets the same ViewState flag and checks the same
    ''' trimmed number.
    ''' </summary>
    Private Function CheckNumberInArchiveDB() As Boolean
        ViewState("checked") = True
        Dim result As Boolean
        Dim dosarController As New DossierController

        If dosarController.CheckArchiveDossierObjectByNumarNationalIfExists(txtNumarNational.Text.Trim) Then
            result = True
        Else
            result = False
        End If
        Return result
    End Function

    Private Function CheckNewDossierExists() As Boolean

        Dim result As Boolean
        Dim dosarController As New DossierController
        ' The trimmed number with "*" appended is the number the new dossier would receive, as the
        ' warning in btnTransfer_Click shows. This asks whether that number is already taken.
        Dim checkNewDossier As Boolean = (dosarController.CheckNewDossierExists(txtNumarNational.Text.Trim & "*"))
        If checkNewDossier Then
            result = True
        Else
            result = False
        End If
        Return result
    End Function

    Private Function CheckNewDossierExistsInArchiveDB() As Boolean

        Dim result As Boolean
        Dim dosarController As New DossierController
        ' Same "*" suffixed check against the archive database.
        Dim checkNewDossier As Boolean = (dosarController.CheckNewDossierExistsInArchiveDB(txtNumarNational.Text.Trim & "*"))
        If checkNewDossier Then
            result = True
        Else
            result = False
        End If
        Return result
    End Function

    Private Function CheckDossierAllreadySent() As Boolean

        Dim result As Boolean
        Dim dosarController As New DossierController
        ' When this returns True, btnTransfer_Click refuses the transfer before any other check.
        result = dosarController.CheckDossierAllreadySent(txtNumarNational.Text.Trim)
        Return result
    End Function

    ''' <summary>
    ''' Writes an audit entry as key=value pairs joined by "&amp;". The entry describes the local
    ''' dossier with the requested national number and the transfer just made, and is passed to
    ''' Security_Check.LogOperation. It depends on _dossierTransfer and _dossierSecondaryObjects, so
    ''' it must run after ReadControls and PrepareSecondaryObject.
    ''' </summary>
    Protected Sub LogTransferOperation()
        Dim o_db As New CSQL_sql(Page), o_db2 As CSQL_sql


        o_db.OpenX("SELECT d.*, sp.nume as stadiuprocesual, m.nume as materie, o.denumire as obiect_principal, do.obiectdosar as completare_obiect_principal, " _
            + "sp2.nume as stadiuprocesual2, iSrc.id_institutie as id_institutie_src,  iSrc.numar as nr_dosar_src, dfe.denumire as persoana, doc.id_tipdocument " _
            + " FROM v_Dosar d (NOLOCK) " _
            + " JOIN  dbo.v_N_TipStadiuProcesual sp (NOLOCK) ON d.id_tipstadiuprocesual = sp.id" _
            + " JOIN  dbo.v_N_TipCategorieCaz m (NOLOCK) ON d.id_tipcategoriecaz = m.id" _
            + " JOIN dbo.v_N_TipObiectDosar o (NOLOCK) ON d.id_tipobiectdosar = o.id_tipobiectdosar" _
            + " JOIN dbo.v_Dosar_Obiect do (NOLOCK) ON d.id_tipobiectdosar = do.id_tipobiectdosar and d.id_dosar = do.id_dosar" _
            + " LEFT JOIN dbo.v_N_TipStadiuProcesual sp2 (NOLOCK) ON d.id_tipstadiuprocesual2 = sp2.id" _
            + " LEFT JOIN dbo.v_Dosar_Inclus iSrc (NOLOCK) ON iSrc.id_dosar = d.id_dosar" _
            + " LEFT OUTER JOIN v_Document doc (NOLOCK) ON d.id_dosar = doc.id_dosar AND doc.genereaza_dosar = 1 " _
            + " LEFT OUTER JOIN v_Document_Flux_Extern dfe (NOLOCK) ON doc.id_document = dfe.id_document " _
            + " WHERE numar_national= '" & _dossierTransfer.Numar_national.Replace("'", "''") & "'")
        ' With no matching local dossier nothing is logged.
        If o_db.eof = True Then
            Return
        End If
        ' Boolean columns are written as DA/NU; for example automat = 1 gives
        ' "&numar_generat_automat=DA".
        Dim log As String = "id_departament=" & id_departament & "&numar_dosar=" & _dossierTransfer.Numar_national & "&id_dosar=" & o_db.DaAsString("id_dosar") _
            & "&numar_format_vechi=" & o_db.DaAsString("numar_chr") _
            & "&numar_generat_automat=" & IIf(o_db.DaBitAsBoolean("automat"), "DA", "NU") _
            & "&data_inregistrare_dosar=" & o_db.DaAsDateString("data") _
            & "&dosar_confidential=" & IIf(o_db.DaBitAsBoolean("confidential"), "DA", "NU") _
            & "&dosar_vizibil=" & IIf(o_db.DaBitAsBoolean("DossierIsVisible"), "DA", "NU") _
            & "&materia_juridica=" & o_db.DaAsString("materie") _
            & "&stadiu_procesual=" & o_db.DaAsString("stadiuprocesual") _
            & "&la_stadiu_procesual=" & o_db.DaAsString("stadiuprocesual2") _
            & "&obiect_principal=" & o_db.DaAsString("obiect_principal") _
            & "&cu_aplicarea_art13_cp=" & IIf(o_db.DaBitAsBoolean("obiectdosarart13cp"), "DA", "NU") _
            & "&completare_obiect_principal=" & o_db.DaAsString("completare_obiect_principal")

        log &= "&id_tipobiect_sec="
        o_db2 = New CSQL_sql(Page)
        ' Non-principal objects of the local dossier are listed as a comma-separated list. Rows 12
        ' and 15 give "id_tipobiect_sec=12,15,", and the trailing comma is cut below. With no rows
        ' the key stays with an empty value.
        o_db2.OpenX("SELECT id_tipobiectdosar FROM v_Dosar_Obiect_Informatii_Complete (NOLOCK) WHERE id_dosar = " & o_db.DaAsString("id_dosar") + " AND principal=0")
        Do Until o_db2.eof = True
            log &= o_db2.DaAsString("id_tipobiectdosar") & ","
            o_db2.MoveNext()
        Loop

        If log.EndsWith(",") Then
            log = log.Remove(log.Length - 1)
        End If

        log &= "&nr_parti=" & o_db.DaAsString("NumberOfParties") & "&nr_volume=" & o_db.DaAsString("NumberOfComponents")

        ' sursa_neprecizata is DA only when both the source institution id and the external person
        ' are empty.
        log &= "&id_institutie_src=" & o_db.DaAsString("id_institutie_src") & "&nr_dosar_sosit=" & o_db.DaAsString("nr_dosar_src") & "&persoana=" & o_db.DaAsString("persoana") _
            & "&sursa_neprecizata=" & IIf((String.IsNullOrEmpty(o_db.DaAsString("id_institutie_src")) And String.IsNullOrEmpty(o_db.DaAsString("persoana"))) = True, "DA", "NU") _
            & "&id_tip_document=" & o_db.DaAsString("id_tipdocument")

        log &= "&genereaza_automat_numar_unic=" & IIf(_dossierTransfer.GenerateUniqueId, "DA", "NU") & _
            "&numar_dosar_sursa=" & _dossierTransfer.Numar_national & "&automat=" & IIf(_dossierTransfer.Automat, "DA", "NU") & _
            "&id_stadiu_procesual=" & _dossierTransfer.Id_stadiuprocesual & _
            "&id_instanta=" & _dossierTransfer.Id_institutie & "&id_materie=" & _dossierTransfer.Id_tipcategoriecaz _
            & "&id_obiect_principal=" & _dossierTransfer.Id_tipobiect

        ' Unlike the database list above, this key is written only when the request carried
        ' secondary objects.
        If _dossierSecondaryObjects.Count > 0 Then
            log &= "&id_tipobiect_secundar="
            For Each objectSecondary As DossierTransferObject In _dossierSecondaryObjects
                log &= objectSecondary.Id_tipobiectdosar & ","
            Next

            If log.EndsWith(",") Then
                log = log.Remove(log.Length - 1)
            End If

        End If

        Security_Check.LogOperation(Me, id_dosar, log)

    End Sub

    ''' <summary>
    ''' Predicate for List.FindAll in Binding; a null judicial-entity type returns False.
    ''' </summary>
    Private Shared Function TipEntitateJudiciaraInstanta(ByVal inst As N_Institutie) As Boolean

        If inst.Id_tipentitatejudiciara IsNot Nothing AndAlso (inst.Id_tipentitatejudiciara.Value = 2 Or inst.Id_tipentitatejudiciara.Value = 1) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub DisplayError(ByVal message As String)
        ' Messages accumulate within one request, each followed by a line break, and are inserted
        ' as HTML.
        divError.InnerHtml &= message & "<br />"
        divError.Visible = True
    End Sub

    Private Sub DisplayInfo(ByVal message As String)
        ' Info messages are appended without a separator.
        divInfo.InnerHtml &= message
        divInfo.Visible = True
    End Sub

    Private Sub SetObjects()
        ' Index 0 is treated as no legal matter chosen.
        If Me.ddlMateriaJuridica.SelectedIndex <> 0 Then
            Dim Penal As Integer = Integer.Parse(Me.ddlMateriaJuridica.SelectedValue)

            Dim _masterConfigController As New MasterConfigController()
            Dim id_materie_penala = _masterConfigController.GetParameters("id_materie_penala").Valoare_int

            ' The primary list and the secondary list are filled from the same query, using the
            ' selected matter id, and both are ordered by denumire.
            Me.ddlObiectDosar.DataSource = Me._nomenclatureController.Get_N_TipObiectDosarContaining(Penal, New String() {"denumire"})
            Me.ddlObiectDosar.DataValueField = ID
            Me.ddlObiectDosar.DataTextField = NUME
            Me.ddlObiectDosar.DataBind()
            Utilities.SetItemAlegati(ddlObiectDosar)

            ' Choosing any matter makes the primary object required, for every institution type.
            lblObiectDosar.CssClass = CSS_MANDATORY
            rfvObiectDosar.Enabled = True

            Me.lbSecondaryObject.DataSource = Me._nomenclatureController.Get_N_TipObiectDosarContaining(Penal, New String() {"denumire"})
            Me.lbSecondaryObject.DataValueField = ID
            Me.lbSecondaryObject.DataTextField = NUME
            Me.lbSecondaryObject.DataBind()
            ddlObiectDosar.Enabled = True
            lbSecondaryObject.Enabled = True
        Else
            ' Going back to no matter empties and disables both object lists and makes the primary
            ' object optional again.
            Me.ddlObiectDosar.Items.Clear()
            'adaugat 19.05
            Me.lbSecondaryObject.Items.Clear()
            'adaugat 19.05
            lblObiectDosar.CssClass = String.Empty
            rfvObiectDosar.Enabled = False
            Utilities.SetItemAlegati(ddlObiectDosar)
            ddlObiectDosar.Enabled = False
            lbSecondaryObject.Enabled = False

        End If
    End Sub

#End Region

#Region " Remote Call"

    ''' <summary>
    ''' Sends the transfer id through the WSE connector. Exceptions are not caught here:
    ''' btnTransfer_Click records them on the transfer, and rptRequest_ItemCommand shows them.
    ''' </summary>
    Private Sub CallRemoteObject(ByVal id_dosar_transfer As Long)
        Dim wse As New EcrisWseConnector.WseConnect()
        wse.[Call](id_dosar_transfer)
        wse = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' Builds a one-row "Settings" table for the prosecutor path of btnTransfer_Click. requesterId
    ''' is the current session institution, and sourceId is the institution selected as source.
    ''' </summary>
    Private Function PrepareParameters(ByVal id_dosar_transfer As Long, ByVal sourceId As Integer) As DataSet

        Dim dsRES As New DataSet()

        Dim numarNational As New DataColumn("numar_national", Type.GetType("System.String"))
        Dim idDepatrament As New DataColumn("id_departament", Type.GetType("System.Int32"))
        Dim requester As New DataColumn("requesterId", Type.GetType("System.Int32"))
        Dim idTransfer As New DataColumn("id_dosar_transfer", Type.GetType("System.Int64"))
        Dim sourceIdColumn As New DataColumn("sourceId", Type.GetType("System.Int32"))

        Dim idTipCategorieCaz As New DataColumn("id_tipcategoriecaz", Type.GetType("System.Int32"))
        Dim idTipObiect As New DataColumn("id_tipobiect", Type.GetType("System.Int32"))
        Dim idPersonal As New DataColumn("id_personal", Type.GetType("System.Int32"))
        Dim idStadiuProcesual As New DataColumn("id_stadiuprocesual", Type.GetType("System.Int32"))

        Dim _table As New DataTable("Settings")

        _table.Columns.Add(numarNational)
        _table.Columns.Add(idDepatrament)
        _table.Columns.Add(requester)
        _table.Columns.Add(idTransfer)
        _table.Columns.Add(sourceIdColumn)
        _table.Columns.Add(idTipCategorieCaz)
        _table.Columns.Add(idTipObiect)
        _table.Columns.Add(idPersonal)
        _table.Columns.Add(idStadiuProcesual)
        Dim _row As DataRow

        _row = _table.NewRow()
        _row("numar_national") = Me.txtNumarNational.Text
        _row("id_departament") = Convert.ToInt32(Me.Session("id_departament"))
        _row("requesterId") = Convert.ToInt32(Me.Session("id_institutie_curenta"))
        _row("id_dosar_transfer") = id_dosar_transfer
        _row("sourceId") = sourceId
        _row("id_tipcategoriecaz") = Convert.ToInt32(Me.ddlMateriaJuridica.SelectedValue)
        _row("id_tipobiect") = Convert.ToInt32(Me.ddlObiectDosar.SelectedValue)
        _row("id_personal") = Convert.ToInt32(Me.Session("id_user"))
        _row("id_stadiuprocesual") = Convert.ToInt32(Me.ddlStadiuProcesual.SelectedValue)

        _table.Rows.Add(_row)

        dsRES.Tables.Add(_table)
        Return dsRES

    End Function

#Region " Timer"

    ''' <summary>
    ''' Refreshes only the two status lists; the form and the dynamic rows are left as they are.
    ''' </summary>
    Protected Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)

        BindingRepeater()
        BindingGridView()

    End Sub

#End Region

#Region " Button Click "

    Protected Sub btnTransfer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTransfer.Click

        WcMessagePlaceholder1.ClearMessage()

        ' Page.IsValid also covers the family-violence validators in the dynamic rows, which
        ' validate only on the server.
        If Page.IsValid Then


            'daca exista paragraful 6.8
            If CheckDossierAllreadySent() Then
                WcMessagePlaceholder1.WarningMessage = "Un dosar cu acest număr a fost transferat de cel putin 10 minute."
                Return
            End If

            'schimbat 18.09.2013
            If Me.ViewState("checked") Is Nothing AndAlso (CheckNumar() = True Or CheckNumberInArchiveDB()) AndAlso Me.chkUniqueNumNat.Checked = False Then

                If txtNumarNational.Text.Trim().Length >= 24 Then
                    ' Clearing the flag makes the next click run the existence checks again
                    ' instead of passing straight through.
                    Me.ViewState("checked") = Nothing
                    WcMessagePlaceholder1.WarningMessage = "Viitorul numar national('" & Server.HtmlEncode(txtNumarNational.Text.Trim) & "*') setat, depaseste 25 de caractere.Transferul este blocat."
                    Return
                End If

                If CheckNewDossierExists() OrElse CheckNewDossierExistsInArchiveDB() Then
                    Me.ViewState("checked") = Nothing
                    WcMessagePlaceholder1.WarningMessage = "Viitorul numar national('" & Server.HtmlEncode(txtNumarNational.Text.Trim) & "*') setat, exista deja in baza de date.Transferul este blocat."
                    Return

                End If
                WcMessagePlaceholder1.WarningMessage = "Un dosar cu acest număr există înregistrat în sistem sau in Arhiva; Acesta va fi generat ca dosar nou !<br />Pentru confirmare, şi iniţierea transferului apăsaţi  butonul  'Iniţiază transferul'."
                Return

            End If

            ' If the existence checks ran and found nothing, they still set the flag; it is
            ' cleared here so a later attempt starts fresh.
            Me.ViewState("checked") = Nothing
            WcMessagePlaceholder1.ClearMessage()

            ReadControls()
            Dim id_dossier_transfer As Long = 0
            Try

                ' Reads the dynamic rows, which Initialize recreated earlier in this request; this
                ' must happen before Insert.
                _dossierSecondaryObjects = PrepareSecondaryObject()

                ' Only a False result from Insert is treated as success. id_dossier_transfer is
                ' set to 0 beforehand and is later used as the transfer id for dispatch or for the
                ' error update.
                If _dossierTransferController.Insert(_dossierTransfer, _dossierSecondaryObjects, id_dossier_transfer) Then

                    DisplayError("Transferul nu poate fi iniţiat.")

                Else

                    Dim institutie = _nomenclatureController.Get_N_InstitutieById(Convert.ToInt32(ddlInstanta.SelectedValue))

                    ' A type 1 target, the type SetProsecutorMandatoryFields marks as prosecutor,
                    ' is sent through InitiateDataTransfer with the parameter DataSet. Any other
                    ' type goes through the remote connector.
                    If institutie.Id_tipentitatejudiciara.Value() = 1 Then

                        Dim dsParameters As DataSet = PrepareParameters(id_dossier_transfer, Convert.ToInt32(ddlInstanta.SelectedValue))

                        InitiateDataTransfer.ToTargetDestination(dsParameters, "Court->Prosecutor:GetFisaDosar", ddlInstanta.SelectedValue)

                    Else
                        CallRemoteObject(id_dossier_transfer)
                    End If


                    ' Logging runs only after a successful dispatch, because an exception there
                    ' jumps straight to the Catch.
                    LogTransferOperation()
                    ClearControls()
                    DisplayInfo("Transferul a fost iniţiat.")
                    Binding()

                End If

            Catch ex As Exception

                ' Any failure after ReadControls marks the transfer record with a communication
                ' error for the department. If the failure came before Insert, the id passed is
                ' still 0.
                _dossierTransferController.ErrorUpdate(id_dossier_transfer, "Eroare la stabilirea comunicării. Vă rugăm verificaţi corectitudinea adresei IP a instituţiei.", Convert.ToInt32(Me.Session("id_departament")))
                DisplayError("Transferul dosarului nu poate fi efectuat.")
                log.Error("Error in btnTransfer_Click. Details: " & ex.Message, ex)
                btnTransfer.Enabled = True

                Try
                    ' Redirect with endResponse True ends the request by aborting the thread. The
                    ' empty Catch keeps a failed redirect from replacing the error already shown.
                    Response.Redirect("dosar_transfer.aspx", True)
                Catch ex1 As Exception
                End Try

            End Try

            Try
                ' Reloading the page with a GET discards ViewState, including the secondary-object
                ' list, the "checked" flag and the stored entity type.
                Response.Redirect("dosar_transfer.aspx", True)
            Catch ex As Exception
            End Try

        Else
            ' The message comes from DisplayErrorMessage, defined outside this class.
            DisplayError(DisplayErrorMessage())
            btnTransfer.Enabled = True
        End If

    End Sub

    Protected Sub btnAddSecObj_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddSecObj.Click

        ' Initialize has already drawn the existing rows, so only the new row is generated here.
        Dim secondary As New SecondaryObjects

        ' Each read of GeneratedUniqueID uses up one id. The first object gets 0, so its controls
        ' are divRow0, secTxt0 and so on, and the counter moves to 1.
        secondary.UniqueId = GeneratedUniqueID
        secondary.SecondObjectId = Integer.Parse(lbSecondaryObject.SelectedValue)
        secondary.SecondObjectText = lbSecondaryObject.SelectedItem.Text

        Dim nomenclator = _nomenclatureController.Get_N_TipObiectDosarById(secondary.SecondObjectId)
        ' The nomenclature flag decides whether GenerateControls adds the family-violence radio
        ' list and its validator.
        secondary.FamilyViolence = nomenclator.Family_violence

        GenerateControls(secondary)
        Dim secondaries As List(Of SecondaryObjects) = Me.SecondaryObjectsList
        secondaries.Add(secondary)
        ' Assigning the list back is required: when nothing is stored yet, SecondaryObjectsList
        ' returns a new list that lives only until it is saved. The same object type can be added
        ' more than once, each time with its own UniqueId.
        Me.SecondaryObjectsList = secondaries

    End Sub

    Protected Sub btnRemoveSecondaryObject_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim clickedBtn As Button = DirectCast(sender, Button)
        ' CommandArgument holds the row's UniqueId, not the object type id.
        Dim id As Integer = Integer.Parse(clickedBtn.CommandArgument)
        RemoveSecondaryObject(id)

        Dim secondariese As List(Of SecondaryObjects) = Me.SecondaryObjectsList
        For Each secondaryObject In secondariese
            If secondaryObject.UniqueId = id Then
                ' Also drops the object id from the hidden field's semicolon list; for example
                ' "12;15;" becomes "15;" when object 12 is removed. Replace removes every
                ' occurrence of "12;".
                hObjectId.Value = hObjectId.Value.Replace(secondaryObject.SecondObjectId.ToString & ";", String.Empty)
                secondariese.Remove(secondaryObject)
                Me.SecondaryObjectsList = secondariese
                ' Exit For right after Remove stops the For Each before it would move on over the
                ' changed list.
                Exit For
            End If
        Next

    End Sub

    Protected Sub rptRequest_ItemCommand(ByVal source As Object, ByVal e As RepeaterCommandEventArgs)

        Try

            If e.CommandName = "Delete" Then
                _dossierTransfer.Id_dosar_transfer = Long.Parse(e.CommandArgument.ToString)
                ' Delete removes the transfer record; Request sends the same transfer id through
                ' the remote connector again. Neither rebinds the repeater; the timer does that.
                _dossierTransferController.Delete(_dossierTransfer.Id_dosar_transfer)
            ElseIf e.CommandName = "Request" Then
                CallRemoteObject(Long.Parse(e.CommandArgument))
            End If


        Catch ex As Exception
            DisplayError(ex.Message)
        End Try
    End Sub

    Protected Sub rptRequest_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs)
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            Dim btnDelete As ECRIS.Court.Controls.CourtButton = CType(e.Item.FindControl("btnDelete"), ECRIS.Court.Controls.CourtButton)
            Dim row As DataRow = CType(CType(e.Item.DataItem, DataRowView).Row, DataRow)

            ' A stare 0 row initiated within the last 10 minutes is shown as waiting and cannot be
            ' deleted. For example, a row initiated at 10:00 is waiting at 10:07 and shows the
            ' error state at 10:11. Rows with any other stare always show the error state.
            If row("stare") = 0 Then
                If (CDate(row("data_initiere_transfer")).AddMinutes(10) >= DateTime.Now) Then
                    Dim phWaiting As PlaceHolder = CType(e.Item.FindControl("phWaiting"), PlaceHolder)
                    phWaiting.Visible = True
                    btnDelete.Enabled = False
                Else
                    Dim placeHolder As PlaceHolder = CType(e.Item.FindControl("phError"), PlaceHolder)
                    placeHolder.Visible = True
                    btnDelete.Enabled = True
                End If
            Else
                Dim placeHolder As PlaceHolder = CType(e.Item.FindControl("phError"), PlaceHolder)
                placeHolder.Visible = True
                btnDelete.Enabled = True
            End If

            ' The confirmation dialog is attached only to delete buttons that are enabled.
            If btnDelete IsNot Nothing AndAlso btnDelete.Enabled Then
                Dim deleteConfirmation As String = Resources.GlobalResources.DeleteConfirmationText
                btnDelete.Attributes.Add("onclick", String.Format("javascript:return confirm('{0}');", deleteConfirmation))
            End If

            ' The DBNull check comes first, and AndAlso keeps the string comparison from running
            ' on a null column.
            If row("mesaj") IsNot DBNull.Value AndAlso row("mesaj") <> String.Empty Then
                Dim placeHolder As PlaceHolder = CType(e.Item.FindControl("phMessage"), PlaceHolder)
                placeHolder.Visible = True
            End If

        End If
    End Sub

#End Region

#Region "GridView Received"

    Protected Sub gvReceived_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim row As DataRow = CType(CType(e.Row.DataItem, DataRowView).Row, DataRow)

            ' BindingGridView selects only stare = 1, so every data row gets the department
            ' message.
            If row("stare") = 1 Then
                Dim phMessage As PlaceHolder = CType(e.Row.FindControl("phMesaj"), PlaceHolder)
                Dim mesaj As New Literal
                mesaj.Text = String.Format("Dosarul a fost repartizat la {0} <br />", row("departament").ToString())
                phMessage.Controls.Add(mesaj)
                phMessage.Visible = True
            End If
        End If
    End Sub

    Protected Sub gvReceived_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        ' Rebinds the grid from the same query.
        BindingGridView()
    End Sub

    Protected Sub gvReceived_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        BindingGridView()
    End Sub

#End Region

#Region "Dynamic Controls"

    ''' <summary>
    ''' Reading this property changes state: it returns the stored counter (0 when unset) and stores
    ''' the counter plus one in ViewState.
    ''' </summary>
    Private ReadOnly Property GeneratedUniqueID() As Integer
        Get
            Dim localId As Integer = ReadViewState(Of Integer)("UniqueID", 0)
            ViewState("UniqueID") = localId + 1
            Return localId
        End Get
    End Property

    ''' <summary>
    ''' Returns def when ViewState or the key is absent. CType throws if the stored value has
    ''' another type.
    ''' </summary>
    Private Function ReadViewState(Of T)(ByVal name As String, ByVal def As T) As T
        If ViewState Is Nothing Then Return def
        Dim o As Object = ViewState(name)
        If o Is Nothing Then Return def
        Return CType(o, T)
    End Function

    ''' <summary>
    ''' ID prefixes joined with UniqueId. GenerateControls, RemoveSecondaryObject and
    ''' PrepareSecondaryObject must use the same prefixes, or FindControl returns Nothing.
    ''' </summary>
    Private ReadOnly _divRow As String = "divRow"
    Private ReadOnly _textBox As String = "secTxt"
    Private ReadOnly _checkBox As String = "secChk"
    Private ReadOnly _radiButtonList As String = "secRbl"
    Private ReadOnly _rfvFamilyViolence As String = "secRfv"
    Private ReadOnly _button As String = "secBtn"

    ''' <summary>
    ''' Builds one row per secondary object. Its IDs derive only from UniqueId, so the row rebuilt
    ''' on each postback matches the one posted and gets its values back.
    ''' </summary>
    Private Sub GenerateControls(ByVal secondaryObject As SecondaryObjects)

        Dim uniqueId As String = secondaryObject.UniqueId.ToString

        Dim div As HtmlGenericControl
        div = New HtmlGenericControl("div")
        div.Attributes.Add("class", "divRow")
        div.ID = _divRow & uniqueId

        Dim divMain As HtmlGenericControl
        divMain = New HtmlGenericControl("div")
        divMain.Attributes.Add("class", "divFirst")

        Dim divSecond As HtmlGenericControl
        divSecond = New HtmlGenericControl("div")
        divSecond.Attributes.Add("class", "divSecond")

        Dim txt As New TextBox
        txt.ID = _textBox & uniqueId

        Dim objectText As New Literal
        objectText.Text = secondaryObject.SecondObjectText

        Dim apply13 As New CheckBox
        apply13.ID = _checkBox & uniqueId

        apply13.Text = "cu aplicarea art 13 CP"


        Dim k_label As New Label
        k_label.CssClass = CSS_MANDATORY
        k_label.Text = "family violence"
        k_label.AssociatedControlID = _radiButtonList & uniqueId

        Dim familyValidator As New RequiredFieldValidator
        familyValidator.ControlToValidate = _radiButtonList & uniqueId
        familyValidator.ID = _rfvFamilyViolence & uniqueId
        ' With client script off, this validator runs only on the server, through Page.IsValid in
        ' btnTransfer_Click.
        familyValidator.EnableClientScript = False
        familyValidator.ErrorMessage = "*"

        Dim k_value As New RadioButtonList
        k_value.ID = _radiButtonList & uniqueId
        k_value.RepeatDirection = RepeatDirection.Horizontal
        k_value.RepeatLayout = RepeatLayout.Flow
        ' Values 1 and 0 are later turned into True and False by PrepareSecondaryObject.
        k_value.Items.Add(New ListItem("Yes", 1))
        k_value.Items.Add(New ListItem("No", 0))

        Dim button As New Button
        button.ID = _button & uniqueId
        button.Text = "Şterge"
        button.CssClass = "butSterge"
        button.CommandArgument = uniqueId
        ' Removing a row must work even while other fields are invalid, so this button skips
        ' validation.
        button.CausesValidation = False

        AddHandler button.Click, AddressOf btnRemoveSecondaryObject_Click


        divMain.Controls.Add(objectText)
        divMain.Controls.Add(New LiteralControl("<br />"))
        divMain.Controls.Add(txt)
        divMain.Controls.Add(apply13)

        ' The radio list and its validator are added only for objects flagged as family violence.
        ' PrepareSecondaryObject checks for the missing control.
        If secondaryObject.FamilyViolence Then

            divMain.Controls.Add(New LiteralControl("<br />"))
            divMain.Controls.Add(k_label)
            divMain.Controls.Add(familyValidator)
            divMain.Controls.Add(k_value)

        End If

        divSecond.Controls.Add(button)
        div.Controls.Add(divMain)
        div.Controls.Add(divSecond)
        Me.phSecondaryObjects.Controls.Add(div)
    End Sub

    Private Sub RemoveSecondaryObject(ByVal uniqueID As Integer)
        ' Removes only the rendered row; the caller also removes the entry from
        ' SecondaryObjectsList so Initialize does not draw it again.
        Me.phSecondaryObjects.Controls.Remove(Me.phSecondaryObjects.FindControl(_divRow & uniqueID.ToString()))
    End Sub

    Private Property SecondaryObjectsList() As List(Of SecondaryObjects)
        Get

            ' An absent list yields a new empty list that is not stored. Callers that change it
            ' must assign it back through the setter, and items must be serializable to stay in
            ' ViewState.
            Dim myList As List(Of SecondaryObjects) = ReadViewState(Of List(Of SecondaryObjects))("SecondaryObjects", (New List(Of SecondaryObjects)))

            Return myList
        End Get
        Set(ByVal value As List(Of SecondaryObjects))
            ViewState("SecondaryObjects") = value
        End Set

    End Property

    ''' <summary>
    ''' Turns each saved secondary object into a DossierTransferObject, using values read from its
    ''' rebuilt row. Order follows SecondaryObjectsList.
    ''' </summary>
    Private Function PrepareSecondaryObject() As List(Of DossierTransferObject)

        Dim secondaryObjects As List(Of DossierTransferObject) = New List(Of DossierTransferObject)
        Dim dbSecondaryObject As DossierTransferObject
        Dim k_value As RadioButtonList
        For Each secondary As SecondaryObjects In Me.SecondaryObjectsList

            dbSecondaryObject = New DossierTransferObject
            dbSecondaryObject.Id_tipobiectdosar = secondary.SecondObjectId

            dbSecondaryObject.Obiectdosar = DirectCast(phSecondaryObjects.FindControl(_textBox & secondary.UniqueId.ToString), TextBox).Text
            dbSecondaryObject.Obiectdosarart13cp = DirectCast(phSecondaryObjects.FindControl(_checkBox & secondary.UniqueId.ToString), CheckBox).Checked
            k_value = DirectCast(phSecondaryObjects.FindControl(_radiButtonList & secondary.UniqueId.ToString), RadioButtonList)

            If k_value IsNot Nothing Then
                ' A selected value of "1" gives True and "0" gives False. The row's validator has
                ' already required a selection when Page.IsValid passed.
                dbSecondaryObject.Family_violence = Convert.ToBoolean(Integer.Parse(k_value.SelectedValue))
            End If

            secondaryObjects.Add(dbSecondaryObject)
        Next
        Return secondaryObjects

    End Function

#End Region

    Protected Sub ddlMateriaJuridica_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlMateriaJuridica.SelectedIndexChanged
        ' Refills both object lists for the newly chosen legal matter.
        SetObjects()
    End Sub

    Protected Sub ddlInstanta_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' An id that matches no institution leaves the required-field state unchanged.
        Dim institutie = _nomenclatureController.Get_N_InstitutieById(Convert.ToInt32(ddlInstanta.SelectedValue))

        If institutie IsNot Nothing Then
            SetProsecutorMandatoryFields(institutie)
        End If

    End Sub

    Protected Sub ScriptManager1_AsyncPostBackError(ByVal sender As Object, ByVal e As System.Web.UI.AsyncPostBackErrorEventArgs)
        ' Shows the exception's own message to the client after a failed partial postback.
        ScriptManager1.AsyncPostBackErrorMessage = e.Exception.Message
    End Sub

    Protected Sub btnTransfer_Load(ByVal sender As Object, ByVal e As EventArgs) Handles btnTransfer.Load

    End Sub

    Protected Sub btnObjectCauta_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Selects the primary object whose list value equals the typed id exactly. If there is no
        ' match, nothing stays selected and the not-found placeholder is shown.
        ddlObiectDosar.ClearSelection()

        Dim i As ListItem = ddlObiectDosar.Items.FindByValue(txtObjectId.Text)
        If Not i Is Nothing Then
            i.Selected = True
        Else
            phPrimaryObjectError.Visible = True
        End If

    End Sub
End Class
