Imports System.Data
Imports System.Text

Imports ECRIS.Court.Entities
Imports System.Data.SqlClient
Imports ECRIS.Court.BusinessLogic
Imports Microsoft.ApplicationBlocks.Data
Imports ECRIS.Court.Controls
Imports System.Collections.Generic
Imports EcrisControl

Partial Public Class _contents_dossiers_dosar_documente
    Inherits CommonPage

#Region " Properties "

#Region " web controls "

    ''' <summary>
    ''' Holds the id of the open document across postbacks. SetDocument and SetDocumentFlux copy it
    ''' only when it is non-empty (SetDocument also requires it to be numeric). btnAddDocument_Click
    ''' writes each newly inserted id into it. The flux handlers treat an empty value as meaning no
    ''' document is open.
    ''' </summary>
    Protected WithEvents hId_document As HiddenField
    ''' <summary>
    ''' Holds the id of the external flux row (emitter or recipient) being worked on. SetControls
    ''' fills it from the query string, and btnAddFlux_Click clears it before inserting so that the
    ''' insert creates a new row.
    ''' </summary>
    Protected WithEvents hid_document_flux_extern As HiddenField
    ''' <summary>
    ''' Filled by SetControls with the dossier's statistical-completeness result as text, for an
    ''' existing document only; nothing in this class reads it back.
    ''' </summary>
    Protected WithEvents hStatisticComplete As HiddenField
    Protected WithEvents phHiddenReOpen As PlaceHolder
    Protected WithEvents WcAltNrDosar1 As _controls_wcAltNrDosar
    Protected WithEvents WcFMenu1 As _controls_wcFMenu
    Protected WithEvents divError As HtmlControls.HtmlGenericControl
    Protected WithEvents divInfo As HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Direction selector used throughout the page: index 0 is the incoming branch (emitter, source
    ''' number and date); any other index is the outgoing branch (recipient, exit, destination and
    ''' confirmation dates). Its SelectedIndex is also the first argument of every
    ''' DocumentTypeController.Get call.
    ''' </summary>
    Protected WithEvents rblDocument As RadioButtonList
    Protected WithEvents lblExecutionObjects As Label
    ''' <summary>
    ''' Lists the penal executions of the dossier. The add handler treats the value "0" as no
    ''' execution chosen, while the edit handler converts whatever value is selected whenever the
    ''' list is visible.
    ''' </summary>
    Protected WithEvents ddlExecutionObjects As DropDownList
    Protected WithEvents pnlExecutionObjects As Panel
    Protected WithEvents lblTypeDocument As Label
    Protected WithEvents rfvTipDocument As RequiredFieldValidator
    ''' <summary>
    ''' Multi-select list of document types. The add handler inserts one document per selected type,
    ''' but only in the incoming direction; outgoing and edit both reject more than one selection.
    ''' </summary>
    Protected WithEvents lbTipDocumente As ListBox
    Protected WithEvents btnTypeDocument As Button
    Protected WithEvents btnIncheiere As Button
    Protected WithEvents lblDocumentNumber As Label
    Protected WithEvents txtNumar As TextBox
    Protected WithEvents lblDate As Label
    Protected WithEvents dtData As _controls_wcDateInput
    Protected WithEvents lblRegistru As Label
    ''' <summary>
    ''' Registry combo bound by BindRegistru with a default item first. The edit handler reads index
    ''' 0 as "no registry", which deallocates an existing registry number.
    ''' </summary>
    Protected WithEvents ddlRegistru As _controls_wcCombo
    Protected WithEvents lblCodECLI As Label
    Protected WithEvents litCodECLI As Literal
    Protected WithEvents phRegistru As PlaceHolder
    Protected WithEvents lblParti As Label
    ''' <summary>
    ''' Selected parties are serialized by SetDocument into Id_parte as "|id|id|" and restored from
    ''' that format by SetControls.
    ''' </summary>
    Protected WithEvents lbParti As ListBox
    Protected WithEvents ddlHearings As DropDownList
    Protected WithEvents lblDescription As Label
    Protected WithEvents txtDescriere As TextBox
    Protected WithEvents lblSediu As Label
    Protected WithEvents ddlSediu As DropDownList
    Protected WithEvents lblRedacte As Label
    Protected WithEvents ddlRedacte As DropDownList
    Protected WithEvents lblDateRedacte As Label
    Protected WithEvents dtDataRedacte As _controls_wcDateInput
    Protected WithEvents phRedacte As PlaceHolder
    Protected WithEvents lblMotivul As Label
    Protected WithEvents txtMotivul As TextBox
    Protected WithEvents Img3 As HtmlControls.HtmlImage
    Protected WithEvents helpLink3 As HtmlControls.HtmlAnchor
    Protected WithEvents lblExample As Label
    Protected WithEvents rvNumarExemplare As RangeValidator
    Protected WithEvents txtNumarExemplare As TextBox
    Protected WithEvents Img4 As HtmlControls.HtmlImage
    Protected WithEvents helpLink2 As HtmlControls.HtmlAnchor
    Protected WithEvents chkInchis As CheckBox
    Protected WithEvents chkGenereazaDosar As CheckBox
    Protected WithEvents chkPrincipal As CheckBox
    Protected WithEvents chkComplementary As CheckBox
    Protected WithEvents chkComunicareaHotarari As CheckBox
    Protected WithEvents chkConfirmareaInceperii As CheckBox
    Protected WithEvents lblAttachment As Label
    Protected WithEvents phAttachment As PlaceHolder
    Protected WithEvents lblEmitent As Label
    Protected WithEvents lblDestinatar As Label
    Protected WithEvents rbEmitent1 As RadioButton
    Protected WithEvents ddlInstitution As DropDownList
    Protected WithEvents rfvInstitution As RequiredFieldValidator
    Protected WithEvents lblSau As Label
    Protected WithEvents rbEmitent2 As RadioButton
    Protected WithEvents txtSau As TextBox
    Protected WithEvents rfvInstManual As RequiredFieldValidator
    Protected WithEvents lblNumarLaSursa As Label
    Protected WithEvents txtNumarLaSursa As TextBox
    Protected WithEvents lblDataLaSursa As Label
    Protected WithEvents dtDataLaSursa As _controls_wcDateInput
    Protected WithEvents btnAddIntrare As CourtButton
    Protected WithEvents btnEditIntrare As CourtButton
    Protected WithEvents btnDeleteIntrare As CourtButton
    Protected WithEvents phEmitent As PlaceHolder
    Protected WithEvents lblDataIesire As Label
    Protected WithEvents dtDataIesire As _controls_wcDateInput
    Protected WithEvents lblDestinationDate As Label
    Protected WithEvents dtDestinationDate As _controls_wcDateInput
    Protected WithEvents lblDataConfirmare As Label
    Protected WithEvents dtDataConfirmare As _controls_wcDateInput
    Protected WithEvents btnAddIesire As CourtButton
    Protected WithEvents btnEditIesire As CourtButton
    Protected WithEvents btnDeleteIesire As CourtButton
    Protected WithEvents phDestinatar As PlaceHolder
    Protected WithEvents btnAddDocument As CourtButton
    Protected WithEvents btnEditDocument As CourtButton
    Protected WithEvents btnDeleteDocument As CourtButton
    Protected WithEvents btnReOpen As CourtButton
    Protected WithEvents phReason As PlaceHolder
    Protected WithEvents phSendMail As PlaceHolder
    Protected WithEvents phMailHistory As PlaceHolder
    Protected WithEvents lblReason As Label
    Protected WithEvents txtReason As TextBox
    Protected WithEvents phReasonText As PlaceHolder
    Protected WithEvents CourtsGridView1 As CourtsGridView

#End Region

    ''' <summary>
    ''' Named integer ids for document-related kinds. The only consumer in this class is the
    ''' _institutieValue field, which is exposed through SpecialInstitutie.
    ''' </summary>
    Private Enum InstitutieValue
        Hotarare = 3035
        IncheierePerchezitie = 764
        IncheiereFinalaDezinvestire = 765
        IncheiereIncuviintareAscultare = 769
        IncheiereDeExecutareSilita = 3486
        'incheiere fara drept de recurs
        IncheiereMasuriPreventiveFazaUP = 3030
        'incheieri cu drept de recurs
        IncheiereInvestirecuformulaexecutorie = 820
        IncheiereFinalaCameraConsiliu = 821
        RezolutieTrimitereCompletInitial = 822
        IncheiereAnulareCerere = 823
        IncheiereReexaminare = 824
        HotarareCameraConsiliu = 825
        IncheiereFinalaCameraPreliminara = 828
        IncheiereFinalaMasuriPreventive = 829 'Incheiere finala masuri preventive
    End Enum

    ''' <summary>
    ''' Read only by SpecialInstitutie; nothing in this class assigns it.
    ''' </summary>
    Private _institutieValue As InstitutieValue
    ''' <summary>
    ''' Set by checkTextValidation when the copies count is invalid. SetDocument skips
    ''' Numar_exemplare while it is True, and btnAddDocument_Click refuses the insert, so
    ''' checkTextValidation must run before both.
    ''' </summary>
    Private flag1 As Boolean
    Private _id_dosar As Long
    ''' <summary>
    ''' Document id from the query string; 0 means the page is creating a new document. It stays 0
    ''' after an insert, because the new id goes only to hId_document.
    ''' </summary>
    Private _id_document As Long
    ''' <summary>
    ''' External flux id from the query string; a non-zero value makes SetControls load that flux
    ''' row into the emitter and recipient controls.
    ''' </summary>
    Private _id_document_flux As Long
    ''' <summary>
    ''' Execution id from the query string. When non-zero, GridBinding lists the execution's
    ''' documents instead of the dossier's, and Page_Load switches the type list to the execution
    ''' filter.
    ''' </summary>
    Private _id_execution As Long
    ''' <summary>
    ''' Type-list filter passed to DocumentTypeController.Get: 0 shows all types, 1 is set by the
    ''' execution toggle, 2 by btnIncheiere. It is a plain field, so every postback starts at 0
    ''' until one of the filter handlers assigns it.
    ''' </summary>
    Private _filterType As Short
    ''' <summary>
    ''' Indices of the selected document types, captured by SetDocument; the add and edit handlers
    ''' must call SetDocument before reading it.
    ''' </summary>
    Private _tipDocItems As Integer()
    ''' <summary>
    ''' Loaded by Initialize from _id_document, then overwritten field by field from the form in
    ''' SetDocument before any insert, update or delete.
    ''' </summary>
    Protected _document As Document
    Private _documentController As DocumentController
    Private _documentType As DocumentType
    Private _documentTypeController As DocumentTypeController
    Private _userInfo As UserInfo
    Private _userInfoController As UserInfoController
    Private _insitutionController As InstitutionController
    Private _documentFluxExtern As DocumentFluxExtern
    ''' <summary>
    ''' Filled at the end of Binding with the dossier's flux rows; no other member of this class
    ''' reads it.
    ''' </summary>
    Private _documentFluxDataSet As DataSet
    Private _documentFluxExternController As DocumentFluxExternController
    Private _parteController As ParteController
    Private _dossierController As DossierController
    Private _dossier As Dossier
    Private _documentReopeningHistory As DocumentReopeningHistory
    Private _documentReopeningHistoryController As DocumentReopeningHistoryController
    Private _documentExecutionsPenalController As DocumentExecutionsPenalController
    Private _documentExecutionsPenal As DocumentExecutionsPenal
    ''' <summary>
    ''' Created eagerly because CourtsGridView1_RowCreated needs it for every row to look up the
    ''' typist function id.
    ''' </summary>
    Private _MasterConfigController As New MasterConfigController
    ''' <summary>
    ''' Set in SetControls for an existing document to the controller's solution-document answer. It
    ''' starts as False and is protected, so derived page code can read it.
    ''' </summary>
    Protected IsSolutionDocument As Object = False

#Region " properties "

    ''' <summary>
    ''' Typed access to the current request's profile, cast to the default profile class.
    ''' </summary>
    Protected ReadOnly Property Profile As System.Web.Profile.DefaultProfile
        Get
            Return DirectCast(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Typed access to the running application object, cast to the generated global class.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance As ASP.global_asax
        Get
            Return DirectCast(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

#End Region

#End Region

#Region " methods "

    ''' <summary>
    ''' Judges the copies-count box. Non-blank text longer than five characters, or text that
    ''' IsNumeric rejects, sets flag1 and turns the label red and bold; anything else resets the
    ''' label to black. For example, "123456" fails on length, "12a" fails IsNumeric, and an empty
    ''' box leaves flag1 False. A value such as "1.5" passes here but later fails Int16.TryParse in
    ''' SetDocument, so it is silently not stored.
    ''' </summary>
    Private Sub checkTextValidation()
        flag1 = False

        If Not Trim(Me.txtNumarExemplare.Text) = "" Then
            If Len(Me.txtNumarExemplare.Text) > 5 Or Not IsNumeric(Me.txtNumarExemplare.Text) Then
                flag1 = True
            End If
        End If

        If flag1 Then
            Me.lblExample.Style.Add("color", "red")
            Me.lblExample.Font.Bold = True
        Else
            Me.lblExample.Style.Add("color", "black")
            Me.lblExample.Font.Bold = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the id read from the query string, not the id of a document inserted during this
    ''' request; btnEditDocument_Click hands it to SolutionTransferUtil.
    ''' </summary>
    Protected ReadOnly Property Id_document() As Long
        Get
            Return Me._id_document
        End Get
    End Property

    ''' <summary>
    ''' Dossier id kept in ViewState. ReadQueryString assigns it on every load before any event
    ''' handler runs, so the Long.Parse in the getter always has a value to parse.
    ''' </summary>
    Protected Property dosarId() As Long
        Get
            Return Long.Parse(CStr(Me.ViewState("dosarId")))
        End Get
        Set(ByVal value As Long)
            Me.ViewState("dosarId") = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the four ids from the query string, using 0 for any that are missing or empty. The
    ''' first two checks test QueryString but read through Request, which also searches form, cookie
    ''' and server variables.
    ''' </summary>
    Private Sub ReadQueryString()
        If Not String.IsNullOrEmpty(Request.QueryString("id_document")) Then
            Me._id_document = Utilities.GetValueAsLong(Request("id_document"))
        Else
            Me._id_document = 0
        End If

        If Not String.IsNullOrEmpty(Request.QueryString("id_dosar")) Then
            Me._id_dosar = Utilities.GetValueAsLong(Request("id_dosar"))
        Else
            Me._id_dosar = 0
        End If

        If Not String.IsNullOrEmpty(Request.QueryString("id_document_flux_extern")) Then
            Me._id_document_flux = Utilities.GetValueAsLong(Request.QueryString("id_document_flux_extern"))
        Else
            Me._id_document_flux = 0
        End If

        If Not String.IsNullOrEmpty(Request.QueryString("id_execution")) Then
            Me._id_execution = Utilities.GetValueAsLong(Request.QueryString("id_execution"))
        Else
            Me._id_execution = 0
        End If

        ' Copies the dossier id into ViewState so that the dosarId property survives into postback
        ' handlers.
        Me.dosarId = Me._id_dosar
    End Sub

    ''' <summary>
    ''' Creates any controller or entity that is still Nothing, loads the user named by
    ''' Session("id_user") once, then loads the dossier and document for the current ids. It runs on
    ''' every request, after ReadQueryString, so _document always starts from the stored record
    ''' before SetDocument overlays form values.
    ''' </summary>
    Private Sub Initialize()
        If Me._document Is Nothing Then Me._document = New Document
        If Me._documentController Is Nothing Then Me._documentController = New DocumentController
        If Me._documentTypeController Is Nothing Then Me._documentTypeController = New DocumentTypeController
        If Me._userInfoController Is Nothing Then Me._userInfoController = New UserInfoController
        If Me._insitutionController Is Nothing Then Me._insitutionController = New InstitutionController
        If Me._documentFluxExtern Is Nothing Then Me._documentFluxExtern = New DocumentFluxExtern
        If Me._documentFluxExternController Is Nothing Then Me._documentFluxExternController = New DocumentFluxExternController
        If Me._parteController Is Nothing Then Me._parteController = New ParteController
        If Me._dossierController Is Nothing Then Me._dossierController = New DossierController
        If Me._dossier Is Nothing Then Me._dossier = New Dossier
        If Me._documentReopeningHistoryController Is Nothing Then Me._documentReopeningHistoryController = New DocumentReopeningHistoryController
        If Me._documentExecutionsPenalController Is Nothing Then Me._documentExecutionsPenalController = New DocumentExecutionsPenalController
        If Me._documentExecutionsPenal Is Nothing Then Me._documentExecutionsPenal = New DocumentExecutionsPenal

        If Me._userInfo Is Nothing Then
            Me._userInfo = Me._userInfoController.GetUserInfoById(CType(Session("id_user"), Integer))
        End If

        ' Re-reads id_dosar straight from the query string, replacing the value ReadQueryString
        ' set; the string-to-Long conversion here is implicit.
        Me._id_dosar = Request.QueryString("id_dosar")

        Me._dossier = Me._dossierController.GetDossierObjectById(Me._id_dosar)
        ' For a new document _id_document is 0. Later code tells new from existing by testing
        ' _document.Id_document > 0.
        Me._document = Me._documentController.GetById(Me._id_document)

        ' Penalty details exist only for a saved document, so the lookup is skipped for a new one.
        If Not Me._id_document = 0 Then
            Me._documentExecutionsPenal = Me._documentExecutionsPenalController.GetByDocumentID(Me._id_document)
        End If
    End Sub

    ''' <summary>
    ''' Binds the registry combo to the redactors of the session department that are linked to the
    ''' current document's type, listing active ones first. It reads _document.Id_tipdocument, so
    ''' Initialize must have loaded the document. Page_Load calls it only for an existing document.
    ''' </summary>
    Private Sub BindRegistru()
        Dim strSql As New System.Text.StringBuilder
        strSql.Append("SELECT dbo.v_L_Redactors.ID,dbo.v_L_Redactors.Name,dbo.v_L_Redactors.activ ")
        strSql.Append("FROM dbo.v_L_Redactors ")
        strSql.Append("RIGHT OUTER JOIN dbo.v_RedactorXSolutionDocument ON dbo.v_RedactorXSolutionDocument.RedactorID = dbo.v_L_Redactors.ID ")
        strSql.Append("WHERE dbo.v_L_Redactors.DepartmentID = " & Session("id_departament") & " ")
        strSql.Append("AND dbo.v_RedactorXSolutionDocument.TipDocumentID = " + Me._document.Id_tipdocument.ToString + " ")
        strSql.Append("ORDER BY dbo.v_L_Redactors.activ desc ")
        ' The default item occupies index 0, which the edit handler reads as "no registry
        ' selected".
        Me.ddlRegistru.AddDefaultItem = True
        Me.ddlRegistru.ActiveColumnIsPresent = True

        Me.ddlRegistru.BindWithSql(strSql.ToString(), Nothing, "id", "name", "activ")
    End Sub

    ''' <summary>
    ''' Binds every lookup control on first load or when the dossier changes. The lists must be
    ''' filled before SetControls, which selects stored values by FindByValue or SelectedValue.
    ''' Types use the current direction and _filterType (0 on a fresh load), then receive
    ''' PrepareListBox styling.
    ''' </summary>
    Private Sub Binding()
        'added _filterType param for filtration
        Me.lbTipDocumente.DataSource = Me._documentTypeController.Get(Me.rblDocument.SelectedIndex, Me._filterType)
        Me.lbTipDocumente.DataValueField = "Id"
        Me.lbTipDocumente.DataTextField = "Nume"
        Me.lbTipDocumente.DataBind()

        Me.PrepareListBox()

        Me.ddlRedacte.DataSource = Me._userInfoController.GetUsers()
        Me.ddlRedacte.DataTextField = "FullName"
        Me.ddlRedacte.DataValueField = "id_personal"
        Me.ddlRedacte.DataBind()

        ' The SelectedIndex > 0 checks in SetDocument and SetDocumentFlux treat the first entry of
        ' this list and the other lists marked the same way as "nothing chosen".
        Utilities.SetItemAlegati(Me.ddlRedacte)

        ' Puts a synthetic row with id -1, labelled as the main seat, ahead of the active
        ' secondary seats of the current institution. Because that row is index 0, SetDocument
        ' never stores it; a document without a seat simply keeps Id_sediu_instanta unset.
        Dim sql As String = ("select -1 as id_sediusecundar, 'Sediu principal' as nume union all " + "select id_sediusecundar, nume from v_N_SediuSecundar with(nolock) where activ = 1 and id_institutie = " & Session("id_institutie_curenta"))

        Me.ddlSediu.DataSource = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset( _
            Me.ConnectionString, _
            CommandType.Text, _
             sql)
        Me.ddlSediu.DataTextField = "nume"
        Me.ddlSediu.DataValueField = "id_sediusecundar"
        Me.ddlSediu.DataBind()

        Me.ddlInstitution.DataSource = Me._insitutionController.GetAll()
        Me.ddlInstitution.DataTextField = "Nume"
        Me.ddlInstitution.DataValueField = "id"
        Me.ddlInstitution.DataBind()
        Utilities.SetItemAlegati(Me.ddlInstitution)

        Me.lbParti.DataSource = Me._parteController.GetParteInDosar(Me._id_dosar)
        Me.lbParti.DataTextField = "parte"
        Me.lbParti.DataValueField = "id_parte"
        Me.lbParti.DataBind()

        ' Lists the dossier's hearings in date order. Each label holds the hearing date in
        ' dd/mm/yyyy form (convert style 103), followed by the panel name in brackets; ISNULL
        ' keeps a missing panel name from blanking the whole label. The vbTab pieces only separate
        ' SQL tokens.
        Dim item As String = "select " + vbTab + _
         "v_sedinta_dosar.id_sedinta, " + vbTab + _
         "convert(varchar(20), v_sedinta_dosar.data, 103) + ' - ' + " + vbTab + _
         "+ ' [' + " + vbTab + _
         "ISNULL(v_complet.nume,'') + ']' as nume " + _
         "from v_sedinta_dosar" + _
         " inner join v_complet on v_sedinta_dosar.id_complet = v_complet.id_complet" + _
         " inner join v_departament on v_sedinta_dosar.id_departament = v_departament.id_departament" + _
         " where id_dosar = " + Me._id_dosar.ToString + " order by v_sedinta_dosar.data "

        Me.ddlHearings.DataSource = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset( _
            Me.ConnectionString, _
            CommandType.Text, _
             item)
        Me.ddlHearings.DataValueField = "id_sedinta"
        Me.ddlHearings.DataTextField = "nume"
        Me.ddlHearings.DataBind()
        Utilities.SetItemAlegati(Me.ddlHearings)

        ' Each execution is labelled "number - person full name" and keyed by id_execution, the
        ' value later passed to Insert or Update as executionID.
        Me.ddlExecutionObjects.DataSource = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Me.ConnectionString, _
          CommandType.Text, _
          "SELECT id_execution, Convert(varchar(20),ExecutionNumber) + ' - ' + Person_FullName as Name FROM v_Executions_Penal_FlatData_Ext WHERE Dossier_ID = " & CStr(Me._id_dosar))
        Me.ddlExecutionObjects.DataValueField = "id_execution"
        Me.ddlExecutionObjects.DataTextField = "Name"
        Me.ddlExecutionObjects.DataBind()
        Utilities.SetItemAlegati(Me.ddlExecutionObjects)

        ' Only a saved document can have attachments. The label distinguishes exactly one
        ' attachment, several (formatted with the count) and none, and the link to the attachments
        ' page is added in every one of these cases.
        If Not Me._id_document = 0 Then
            Dim attCount As Integer = EcrisWseConnector.Attachment.GetAttachmentCount(Me._id_document)
            If attCount > 0 Then
                If attCount = 1 Then lblAttachment.Text = Resources.GlobalResources.dosar_document_OneAttachment_Text Else lblAttachment.Text = String.Format(Resources.GlobalResources.dosar_document_numberOfAttachments_Text, attCount)
            Else
                lblAttachment.Text = Resources.GlobalResources.dosar_document_thereAreNoAttachments_Text
            End If
            Me.phAttachment.Visible = True
            Me.phAttachment.Controls.Add(New HyperLink With {.Text = "Ataşamente", .NavigateUrl = String.Format("attachments.aspx?did={0}&id_dosar={1}", Me._id_document, Me._id_dosar)})
        End If

        Me._documentFluxDataSet = Me._documentFluxExternController.GetFluxByDosarId(Me._id_dosar)
    End Sub

    ''' <summary>
    ''' Fills the document grid, by execution when the page was opened for one and otherwise by
    ''' dossier. The page number from the query string is applied only on the first load. Every
    ''' event handler ends by calling this, because Page_Load does not rebind on postbacks and
    ''' RowCreated builds its per-row controls only while data is being bound.
    ''' </summary>
    Private Sub GridBinding()

        If Me._id_execution <> 0 Then
            Me.CourtsGridView1.DataSource = Me._documentController.GetDataSetByExecutionId(Me._id_execution)
        Else
            Me.CourtsGridView1.DataSource = Me._documentController.GetDataSetByDossierId(Me._id_dosar)
        End If

        If (Me.Request.QueryString("page") IsNot Nothing) And Not IsPostBack Then
            Me.CourtsGridView1.PageIndex = Int32.Parse(Me.Request.QueryString("page"))
        End If
        Me.CourtsGridView1.DataBind()

    End Sub

    ''' <summary>
    ''' Copies the form into _document and records the selected type indices in _tipDocItems. It
    ''' leaves Id_tipdocument alone; the add and edit handlers set that per selected type.
    ''' </summary>
    Private Sub SetDocument()
        If Not Me.hId_document.Value = String.Empty And IsNumeric(Me.hId_document.Value) Then
            Me._document.Id_document = Int64.Parse(Me.hId_document.Value)
        End If

        ' Byte.Parse needs a selected direction; with no selection SelectedValue is empty and the
        ' parse throws.
        Me._document.Tip = Byte.Parse(Me.rblDocument.SelectedValue)
        ' The dossier comes from the query string, not from the loaded document.
        Me._document.Id_dosar = CType(Request.QueryString("id_dosar"), Long)

        Me._tipDocItems = Me.lbTipDocumente.GetSelectedIndices()

        Dim count As Integer
        If Me.lbParti.SelectedIndex >= 0 Then ' Mono's GetSelectedIndices throws on a list without items
            Me._document.Id_parte = String.Empty
            ' Parties are joined as "|id|id|": selecting ids 12 and 40 gives "|12|40|", and with
            ' nothing selected Id_parte is set to Nothing.
            For Each count In Me.lbParti.GetSelectedIndices
                Me._document.Id_parte += "|" + Me.lbParti.Items(count).Value
            Next count
            Me._document.Id_parte += "|"
        Else
            Me._document.Id_parte = Nothing
        End If

        ' The department always comes from the session, whatever the stored document held.
        Me._document.Id_departament = CInt(Session("id_departament"))

        Dim numarInt As Short = 0

        Me._document.Numar = Me.txtNumar.Text

        ' The copies count is stored only when the text parses as Int16 and flag1 is False. For
        ' example, "40000" passes checkTextValidation (five digits, numeric) but overflows Int16,
        ' so Numar_exemplare keeps its loaded value.
        If Not Me.txtNumarExemplare.Text = String.Empty Then
            Dim s As String = Me.txtNumarExemplare.Text
            numarInt = 0
            If Int16.TryParse(s, numarInt) Then
                If flag1 = False Then
                    Me._document.Numar_exemplare = Short.Parse(Me.txtNumarExemplare.Text)
                End If
            End If
        End If

        'this may appear as 'else' at the 'if' statement above, but it represents the field that has to be set 
        'to DateTime.Now when added, at controls binding
        If Not Me.dtData.isEmpty Then
            Me._document.Data = dtData.dDate
        End If

        Me._document.Genereaza_dosar = Me.chkGenereazaDosar.Checked

        Me._document.Inchis = Me.chkInchis.Checked

        Me._document.Principal_penalty = Me.chkPrincipal.Checked
        Me._document.Complementary_penalty = Me.chkComplementary.Checked

        Me._document.ComunicareaHotarari = chkComunicareaHotarari.Checked
        Me._document.ConfirmareaInceperii = chkConfirmareaInceperii.Checked
        ' An empty drafting date keeps whatever date was loaded, so clearing the box does not
        ' erase a stored date.
        If Not Me.dtDataRedacte.isEmpty Then
            Me._document.Data_redactare = Me.dtDataRedacte.dDate
        End If

        Me._document.ReasonForDelayedEditing = Me.txtMotivul.Text
        Me._document.Descriere = Me.txtDescriere.Text
        ' Index 0 is the placeholder, so the drafter is written only when a real user is chosen;
        ' otherwise the loaded value stays.
        If Me.ddlRedacte.SelectedIndex > 0 Then
            Me._document.Id_personal_redactare = Integer.Parse(Me.ddlRedacte.SelectedValue)
        End If

        If Me.ddlSediu.SelectedIndex > 0 Then
            Me._document.Id_sediu_instanta = Integer.Parse(Me.ddlSediu.SelectedValue)
        End If

        ' The creator is set to the current session user on every save, edits included.
        Me._document.Creator_id_personal = Session("id_user")

        ' Unlike the drafter and seat, the hearing is explicitly reset to Nothing when the
        ' placeholder is selected, so edits can unlink a hearing.
        If Me.ddlHearings.SelectedIndex > 0 Then
            Me._document.SedintaID = Long.Parse(Me.ddlHearings.SelectedValue)
        Else
            Me._document.SedintaID = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fills _documentFluxExtern from the emitter or recipient section. The incoming direction
    ''' stores the source date in Data_confirmare and the source number in Numar_adresa. The
    ''' outgoing direction stores the exit, destination and confirmation dates. Only dates that are
    ''' both non-empty and valid are copied.
    ''' </summary>
    Private Sub SetDocumentFlux()
        'set id_document
        If Not Me.hId_document.Value = String.Empty And IsNumeric(Me.hId_document.Value) Then
            Me._documentFluxExtern.Id_document = CType(Me.hId_document.Value, Int64)
        End If

        'set id_document_flux_extern
        If Not Me.hid_document_flux_extern.Value = String.Empty Then
            Me._documentFluxExtern.Id_document_flux_extern = CType(Me.hid_document_flux_extern.Value, Int64)
        End If

        ' Data_adresa is cleared on every call, so saving a flux never keeps an address date.
        Me._documentFluxExtern.Data_adresa = Nothing

        If Me.rblDocument.SelectedIndex = 0 Then
            If Not Me.dtDataLaSursa.isEmpty() And Me.dtDataLaSursa.isValid() Then
                Me._documentFluxExtern.Data_confirmare = Me.dtDataLaSursa.dDate
            End If

            Me._documentFluxExtern.Numar_adresa = Me.txtNumarLaSursa.Text
        Else
            'Document de iesire
            If Not Me.dtDataIesire.isEmpty() And Me.dtDataIesire.isValid() Then
                Me._documentFluxExtern.Data = Me.dtDataIesire.dDate
            End If

            If Not Me.dtDestinationDate.isEmpty() And Me.dtDestinationDate.isValid() Then
                Me._documentFluxExtern.Destination_Date = Me.dtDestinationDate.dDate
            End If

            If Not Me.dtDataConfirmare.isEmpty() And Me.dtDataConfirmare.isValid() Then
                Me._documentFluxExtern.Data_confirmare = Me.dtDataConfirmare.dDate
            End If
        End If


        ' A listed institution wins when the first radio is checked and a real entry is selected;
        ' otherwise a non-empty manual name is used. The validator for the unused alternative is
        ' forced valid so that Page.IsValid, checked after this call in the flux handlers, does
        ' not fail on an empty field the user deliberately skipped.
        If (Me.rbEmitent1.Checked = True) And (ddlInstitution.SelectedIndex > 0) Then
            Me._documentFluxExtern.Id_institutie = Int32.Parse(Me.ddlInstitution.SelectedValue)
            Me.rfvInstManual.IsValid = True
        ElseIf Not Me.txtSau.Text = String.Empty Then
            Me._documentFluxExtern.Denumire = Me.txtSau.Text
            Me.rfvInstitution.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Pushes _document and, when requested, a flux row into the controls. It first fixes the
    ''' direction, then rebuilds the type list for that direction through
    ''' rblDocument_SelectedIndexChanged, and only then selects the stored type and values.
    ''' Reversing that order would look values up in a list bound for the wrong direction.
    ''' </summary>
    Private Sub SetControls()
        ' An existing document with no stored direction gets one derived from its document type.
        If Me._document.Tip Is Nothing AndAlso Me._document.Id_document > 0 Then
            Me._document.Tip = Me._documentTypeController.GetDocumentIncomingOutgoingType(CType(Me._document.Id_tipdocument, Long))
        End If

        If Not Me._document.Tip Is Nothing Then
            ' The list has only incoming (0) and outgoing (1) entries, so a stored direction of 2
            ' is shown as outgoing.
            If Me._document.Tip = CType(2, Byte) Then
                Me.rblDocument.SelectedValue = CStr(1)
            Else
                Me.rblDocument.SelectedValue = Me._document.Tip.ToString()
            End If
        End If
        ' Called directly, not raised by the control, to reset the emitter radios, toggle the
        ' panels and rebind the type list before the stored type is selected below.
        Me.rblDocument_SelectedIndexChanged(Me, New EventArgs)

        'document
        If Me._document.Id_document > 0 Then

            'SET THE VARIABLE "IsSolutionDocument"
            Me.IsSolutionDocument = Me._documentController.IsSolutionDocument(Me._document.Id_document)

            Me.hId_document.Value = CStr(Me._document.Id_document)

            ' The direction of a saved document cannot be changed.
            Me.rblDocument.Enabled = False
            Me.hStatisticComplete.Value = Me._dossierController.IsStatisticalComplete(Me._dossier, Me.IsHCCJInstallation).ToString

            ' The stored type is selected only if it appears in the current filtered list; if it
            ' does not, nothing is selected and the edit handler stops with its missing-type
            ' error.
            If Not Me.lbTipDocumente.Items.FindByValue(Me._document.Id_tipdocument.ToString()) Is Nothing Then
                Me.lbTipDocumente.SelectedValue = Me._document.Id_tipdocument.ToString()
            End If

            Me.txtNumar.Text = Me._document.Numar_full


            ' Reverses SetDocument's format: "|12|40|" splits into "", "12", "40" and "". The
            ' empty pieces match no item and are skipped.
            If Not String.IsNullOrEmpty(Me._document.Id_parte) Then
                Dim data_split As String() = Me._document.Id_parte.Split(New Char() {CType("|", Char)})
                For Each a As String In data_split
                    If Not Me.lbParti.Items.FindByValue(a) Is Nothing Then
                        Me.lbParti.Items.FindByValue(a).Selected = True
                    End If
                Next
            End If

            ' A number tied to a registry redactor is shown read-only in blue; the edit handler
            ' changes it only through the registry combo.
            If Me._document.RedactorID IsNot Nothing Then
                Me.txtNumar.ReadOnly = True
                Me.txtNumar.Style("color") = "blue"
            Else
                Me.txtNumar.ReadOnly = False
                Me.txtNumar.Style("color") = "black"
            End If

            Me.btnAddDocument.Enabled = True
            Me.btnEditDocument.Enabled = True

            ' For solution documents, the delete button depends on the per-user permission lookup;
            ' any other saved document can be deleted.
            If Me._documentController.IsSolutionDocument(Me._document.Id_document) Then
                Dim canDelete As Boolean = False
                Dim canEdit As Boolean = False
                HasUserDocumentPermissions(Me._document.Id_document, CType(Session("id_user"), Integer), canEdit, canDelete)
                If canDelete Then
                    Me.btnDeleteDocument.Enabled = True
                Else
                    Me.btnDeleteDocument.Enabled = False
                End If
            Else
                Me.btnDeleteDocument.Enabled = True
            End If

            'this code will set the filters if we opened an execution document which was not selected
            Dim ntdm As New NationalNomenclatureController
            Dim n_td As NationalNomenclature.N_TipDocument
            n_td = ntdm.Get_N_TipDocumentById(Me._document.Id_tipdocument)
            ' Switching to the execution filter rebinds the type list and also calls GridBinding
            ' again.
            If n_td.Filtru_rezervat = "|EXECUTARI|" Then
                Me.btnTypeDocument_Click(Me.btnTypeDocument, New CommandEventArgs("", FilterType.ExecutionRelated))
                If Me._documentExecutionsPenal IsNot Nothing Then
                    Me.ddlExecutionObjects.SelectedValue = CStr(Me._documentExecutionsPenal.Id_execution)
                End If
            End If


        Else
            Me.rblDocument.Enabled = True
            Me.btnAddDocument.Enabled = True
            Me.btnEditDocument.Enabled = False
            Me.btnDeleteDocument.Enabled = False
        End If

        ' A closed document that is also a closing document shows the reopen reason area and hides
        ' the edit button. The transfer check below can hide that area again.
        If Not Me._document.Inchis Is Nothing AndAlso Me._document.Inchis.Value AndAlso Me._documentController.IsClosingDocument(Me._document.Id_document) Then
            Me.phReason.Visible = True
            Me.phReasonText.Visible = True
            btnEditDocument.Visible = False
        Else
            Me.phReason.Visible = False
            Me.phReasonText.Visible = False
            btnEditDocument.Visible = True
        End If

        If (Not Me._document.CodECLI Is Nothing) AndAlso Me._document.CodECLI.Length > 0 Then
            Me.litCodECLI.Text = Me._document.CodECLI
        End If

        ' CType to String turns the stored short into the text shown in the copies box.
        If Not Me._document.Numar_exemplare Is Nothing Then
            Me.txtNumarExemplare.Text = CType(Me._document.Numar_exemplare, String)
        End If

        Me.chkGenereazaDosar.Checked = Me._document.Genereaza_dosar

        If Not Me._document.Inchis Is Nothing Then
            Me.chkInchis.Checked = CType(Me._document.Inchis, Boolean)
        End If

        Me.chkPrincipal.Checked = Me._document.Principal_penalty
        Me.chkComplementary.Checked = Me._document.Complementary_penalty

        If Not Me._document.ComunicareaHotarari Is Nothing Then
            Me.chkComunicareaHotarari.Checked = CType(Me._document.ComunicareaHotarari, Boolean)
        End If

        If Not Me._document.ConfirmareaInceperii Is Nothing Then
            Me.chkConfirmareaInceperii.Checked = CType(Me._document.ConfirmareaInceperii, Boolean)
        End If

        If Not Me._document.Data Is Nothing Then
            Me.dtData.dDate = CType(Me._document.Data, Date)
        End If

        If Not Me._document.Data_redactare Is Nothing Then
            Me.dtDataRedacte.dDate = CType(Me._document.Data_redactare, Date)
        End If

        Me.txtMotivul.Text = Me._document.ReasonForDelayedEditing
        Me.txtDescriere.Text = Me._document.Descriere

        If Not Me._document.Id_personal_redactare Is Nothing Then
            Me.ddlRedacte.SelectedValue = CType(Me._document.Id_personal_redactare, Integer).ToString()
        End If

        If Not Me._document.Id_sediu_instanta Is Nothing Then
            Me.ddlSediu.SelectedValue = CType(Me._document.Id_sediu_instanta, Integer).ToString()
        End If

        If Not Me._document.SedintaID Is Nothing Then
            Me.ddlHearings.SelectedValue = CType(Me._document.SedintaID, Long).ToString()
        End If

        'documentul a fost transferat la o alta instanta
        If Me._document.IsDocumentTransferred Then
            Me.btnEditDocument.Enabled = False
            Me.phReason.Visible = False
            Me.phReasonText.Visible = False
            Me.btnAddIesire.Enabled = False
            Me.btnEditIesire.Enabled = False
            Me.btnDeleteIesire.Enabled = False
            Me.btnAddIntrare.Enabled = False
            Me.btnEditIntrare.Enabled = False
            Me.btnDeleteIntrare.Enabled = False
        End If

        ' Only an existing incoming document shows the emitter section here; a new document shows
        ' neither section until a direction change or save.
        If Me._document.Id_document > 0 Then
            If Me.rblDocument.SelectedIndex = 0 Then
                Me.phEmitent.Visible = True
            Else
                Me.phEmitent.Visible = False
            End If
        Else
            Me.phEmitent.Visible = False
            Me.phDestinatar.Visible = False
        End If

        ' Loads the flux row named in the query string for the open document. It parses
        ' hId_document, which is filled earlier in this method only for an existing document.
        If Me._id_document_flux <> 0 Then
            Me.hid_document_flux_extern.Value = Me._id_document_flux.ToString()
            Me._documentFluxExtern = Me._documentFluxExternController.GetByFluxAndDocId(Int64.Parse(Me.hid_document_flux_extern.Value), Int64.Parse(Me.hId_document.Value))
            Me.hid_document_flux_extern.Value = Me._documentFluxExtern.Id_document_flux_extern.ToString()

            If Not Me._documentFluxExtern.Data_confirmare Is Nothing Then
                Me.dtDataConfirmare.dDate = CType(Me._documentFluxExtern.Data_confirmare, Date)
                ' The same Data_confirmare value feeds both the outgoing confirmation date and the
                ' incoming source date, matching how SetDocumentFlux stores the incoming source
                ' date.
                Me.dtDataLaSursa.dDate = CType(Me._documentFluxExtern.Data_confirmare, Date)
            End If

            If Not Me._documentFluxExtern.Data Is Nothing Then
                Me.dtDataIesire.dDate = CType(Me._documentFluxExtern.Data, Date)
            End If

            If Not Me._documentFluxExtern.Destination_Date Is Nothing Then
                Me.dtDestinationDate.dDate = CType(Me._documentFluxExtern.Destination_Date, Date)
            End If

            If Not Me._documentFluxExtern.Id_institutie Is Nothing Then
                Me.ddlInstitution.SelectedValue = CType(Me._documentFluxExtern.Id_institutie, Integer).ToString()
            End If

            ' In Visual Basic, Nothing compares equal to String.Empty, so a flux with no manual
            ' name leaves the first emitter radio checked.
            If Me._documentFluxExtern.Denumire <> String.Empty Then
                Me.txtSau.Text = Me._documentFluxExtern.Denumire
                Me.rbEmitent2.Checked = True
            End If

            Me.txtNumarLaSursa.Text = Me._documentFluxExtern.Numar_adresa
        End If

    End Sub

    ''' <summary>
    ''' Resets the emitter choice to the institution list and clears the manual name; called on
    ''' every direction change.
    ''' </summary>
    Private Sub SelectFirstRadioButton()
        Me.rbEmitent1.Checked = True
        Me.rbEmitent2.Checked = False
        Me.txtSau.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Incoming layout: emitter section shown; recipient section and drafting fields hidden.
    ''' </summary>
    Private Sub DisplayEmitent()
        Me.phEmitent.Visible = True
        Me.lblEmitent.Visible = True
        Me.phRedacte.Visible = False
        Me.lblDestinatar.Visible = False
        Me.phDestinatar.Visible = False
    End Sub

    ''' <summary>
    ''' Outgoing layout: recipient section and drafting fields shown; emitter section hidden.
    ''' </summary>
    Private Sub DisplayDestinatar()
        Me.lblDestinatar.Visible = True
        Me.phDestinatar.Visible = True
        Me.phEmitent.Visible = False
        Me.lblEmitent.Visible = False
        Me.phRedacte.Visible = True
    End Sub

    ''' <summary>
    ''' Redirects to this page for the same dossier, dropping the document and flux ids so the form
    ''' opens empty. Any message travels in msg, which Page_Load HTML-encodes before showing it.
    ''' </summary>
    Private Sub ReloadPage(ByVal message As String)
        If String.IsNullOrEmpty(message) Then
            'do not display a message
            Response.Redirect(String.Format("{0}?id_dosar={1}", Request.AppRelativeCurrentExecutionFilePath, Me._id_dosar))
        Else
            'display a message
            Response.Redirect(String.Format("{0}?id_dosar={1}&msg={2}", Request.AppRelativeCurrentExecutionFilePath, Me._id_dosar, message))
        End If


    End Sub

    ''' <summary>
    ''' Clears both message areas at the start of every request.
    ''' </summary>
    Private Sub ClearMessage()
        Me.divError.InnerHtml = String.Empty
        Me.divInfo.InnerHtml = String.Empty
    End Sub

    Private Sub DisplayError(ByVal message As String)
        ' Clearing first means only the latest error is shown, even when several checks fail in
        ' one click.
        Me.divError.InnerHtml = String.Empty
        Me.divError.InnerHtml += "<br />" + message
        Me.divError.Visible = True
    End Sub

    Private Sub DisplayInfo(ByVal message As String)
        Me.divInfo.InnerHtml = message
        Me.divInfo.Visible = True
    End Sub

    ''' <summary>
    ''' Inserts the prepared flux and reports success as a Boolean, swallowing any exception, so
    ''' callers choose their own message.
    ''' </summary>
    Private Function AdaugaFlux() As Boolean
        Try
            Me._documentFluxExternController.Insert(Me._documentFluxExtern)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Updates the prepared flux and redirects with a direction-specific success message; on an
    ''' exception it shows the matching error without redirecting.
    ''' </summary>
    Private Sub ModificaFlux()
        Try
            Me._documentFluxExternController.Update(Me._documentFluxExtern)

            If Me.rblDocument.SelectedIndex = 0 Then
                Me.ReloadPage(Me.GetLocalResourceObject("EditDocFluxIncOk").ToString())
            Else
                Me.ReloadPage(Me.GetLocalResourceObject("EditDocFluxOutOk").ToString())
            End If
        Catch ex As Exception
            If Me.rblDocument.SelectedIndex = 0 Then
                Me.DisplayError(Me.GetLocalResourceObject("EditDocFluxIncError").ToString())
            Else
                Me.DisplayError(Me.GetLocalResourceObject("EditDocFluxOutError").ToString())
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the flux identified by the ids that SetDocumentFlux copied from the hidden fields,
    ''' with the same direction-specific messages as ModificaFlux.
    ''' </summary>
    Private Sub DeleteFlux()
        Try
            Me._documentFluxExternController.Delete(Me._documentFluxExtern)

            If Me.rblDocument.SelectedIndex = 0 Then
                Me.ReloadPage(Me.GetLocalResourceObject("DeleteDocFluxIncOk").ToString())
            Else
                Me.ReloadPage(Me.GetLocalResourceObject("DeleteDocFluxOutOk").ToString())
            End If
        Catch ex As Exception
            If Me.rblDocument.SelectedIndex = 0 Then
                Me.DisplayError(Me.GetLocalResourceObject("DeleteDocFluxIncError").ToString())
            Else
                Me.DisplayError(Me.GetLocalResourceObject("DeleteDocFluxOutError").ToString())
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Saves one new document per selected type. The steps must run in this order:
    ''' checkTextValidation sets flag1, SetDocument reads flag1 and captures _tipDocItems, then the
    ''' page, copies, multi-select, type and warrant checks run, and only then the inserts. For
    ''' example, an incoming save with three selected types inserts three documents that share every
    ''' other field, each followed by its own flux row when an emitter is given.
    ''' </summary>
    Protected Sub btnAddDocument_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddDocument.Click
        Dim reloadMessage As String = String.Empty 'the message displayed when the page reloads; filled when counters are reset

        Me.checkTextValidation()
        Me.SetDocument()
        Dim newDocumentID As Long

        If Me.Page.IsValid() Then
            If flag1 = False Then
                ' Several types at once are allowed only for incoming documents (index 0).
                If Me.rblDocument.SelectedIndex > 0 And Me._tipDocItems.Length > 1 Then
                    Me.DisplayError(Me.GetLocalResourceObject("MultiSelNotAllow").ToString())
                ElseIf Me.lbTipDocumente.SelectedIndex < 0 Then
                    Me.DisplayError(Me.GetLocalResourceObject("TipDocumentError").ToString())
                Else
                    Try

                        Dim executionID As Nullable(Of Long) = Nothing ' optional (document is not execution-related)
                        Dim IsValid As Boolean = True

                        Dim _dosarController As New DossierController
                        Dim _dosarObject As Dossier = _dosarController.GetDossierObjectById(Me._document.Id_dosar)
                        ' PenalMaterial is the case-category value that marks a penal dossier;
                        ' warrant document types are accepted only there.
                        Dim isPenal As Boolean = (_dosarObject.Id_tipcategoriecaz = PenalMaterial)
                        Dim _documentTypeController As New DocumentTypeController

                        ' In a non-penal dossier, the first selected warrant type stops the whole
                        ' save before anything is inserted.
                        If Not isPenal Then
                            For Each _listItem As ListItem In lbTipDocumente.Items
                                If _listItem.Selected = True Then
                                    Dim _documentTypeID As Long = -1
                                    _documentTypeID = Convert.ToInt64(_listItem.Value)

                                    If _documentTypeController.IsWarrantDocumentType(_documentTypeID) Then
                                        Me.DisplayError(Me.GetLocalResourceObject("InsertWarrantDocInOtherThanPenal").ToString())
                                        IsValid = False
                                        Exit For
                                    End If
                                End If
                            Next
                        End If

                        If IsValid Then
                            For Each itemIndex As Integer In Me._tipDocItems
                                ' The execution link applies only while the execution panel is
                                ' visible, and the value "0" leaves it unset.
                                If Me.ddlExecutionObjects.Visible Then
                                    If Not Me.ddlExecutionObjects.SelectedValue = "0" Then
                                        executionID = Convert.ToInt64(Me.ddlExecutionObjects.SelectedValue)
                                    End If
                                Else
                                    executionID = Nothing
                                End If

                                Me._document.Id_tipdocument = CType(Me.lbTipDocumente.Items(itemIndex).Value, Integer)

                                ' For a warrant type in a penal dossier, the helper is asked for a
                                ' matching registry redactor. With no result, the insert still
                                ' happens and an information message is prepared. With a result,
                                ' the typed number is cleared so that a fresh number is allocated
                                ' for that registry.
                                If isPenal AndAlso _documentTypeController.IsWarrantDocumentType(CType(Me._document.Id_tipdocument, Long)) Then
                                    Dim dsParamout As String = String.Empty
                                    Dim ds1 As DataSet = Utilities.FindProperRedactorID(Me._document.Id_tipdocument, _dosarObject.Id_tipcategoriecaz, _dosarObject.Id_departament, _dosarObject.Id_tipstadiuprocesual, dsParamout)
                                    Dim redactorId As Integer = 0
                                    If ds1.Tables.Count = 0 Then
                                        'nu a gasit nimic
                                        reloadMessage = Resources.GlobalResources.Document_of_warrant_type_is_succefully_added_but_has_no_assigned_warrant
                                        DisplayInfo(reloadMessage)
                                    Else
                                        Me._document.Numar = String.Empty 'so that it will take another number for the new registered warrant
                                        redactorId = CInt(ds1.Tables(0).Rows(0).Item("ID"))
                                        Me._document.RedactorID = redactorId
                                    End If
                                End If

                                ' Types returned by fn_BL_GetDocumentTypesFromHearingAdding must
                                ' be added from the hearing page. Such a type sets IsValid False,
                                ' which suppresses the final redirect, while documents inserted
                                ' for earlier selected types remain saved.
                                If Not Utilities.IsNullValue(Me._document.Tip, True) AndAlso CType(Utilities.GetSomethingFromSomething("count(*)", "fn_BL_GetDocumentTypesFromHearingAdding()", "id=" + CStr(Me._document.Id_tipdocument)), Integer) > 0 Then
                                    IsValid = False
                                    Me.DisplayError("Acest tip de document nu poate fi adaugat din pagina curenta. Va rugam sa il adaugati din pagina de sedinte pe dosar.")
                                Else
                                    ' Insert returns the new id through newDocumentID. Writing it
                                    ' to hId_document lets SetDocumentFlux link the flux row to
                                    ' the document just created.
                                    Me._documentController.Insert(Me._document, executionID, newDocumentID)
                                    Me.hId_document.Value = newDocumentID.ToString
                                    Me.SetDocumentFlux()

                                    ' A flux row is inserted only when an institution or a manual
                                    ' name was provided; a failed flux insert does not stop the
                                    ' loop.
                                    If (Me.ddlInstitution.SelectedIndex > 0) Or (Not (Me.txtSau.Text = String.Empty)) Then
                                        Me.AdaugaFlux()
                                    End If
                                End If
                            Next

                            If IsValid Then
                                If Not String.IsNullOrEmpty(reloadMessage) Then
                                    Me.ReloadPage(reloadMessage)
                                Else
                                    Me.ReloadPage(Me.GetLocalResourceObject("InsertDocOk").ToString())
                                End If

                            End If
                        End If

                    Catch ex As Exception
                        ' The full exception text is appended to the localized error message.
                        Me.DisplayError(Me.GetLocalResourceObject("InsertDocError").ToString() & ex.ToString())
                    End Try
                End If
            Else

                ' Reached when the copies count failed validation: the label is highlighted again
                ' and the number error is shown instead of saving.
                flag1 = True
                Me.checkTextValidation()

                Me.DisplayError(Me.GetLocalResourceObject("InsertNumberError").ToString())
            End If
        Else
            Me.DisplayError(Me.DisplayErrorMessage)
        End If

        ' Shown only when no redirect happened, for example when a later type in the loop was
        ' refused.
        If Not reloadMessage.Equals(String.Empty) Then
            Me.DisplayInfo(reloadMessage)
        End If

        Me.GridBinding()
    End Sub

    ''' <summary>
    ''' Saves changes to the open document for exactly one selected type. It rejects warrant types
    ''' outside penal dossiers, then handles registry numbering, refreshes the ECLI code of closing
    ''' documents, updates the document and its flux, and logs a closing entry when a closed
    ''' solution is saved.
    ''' </summary>
    Protected Sub btnEditDocument_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditDocument.Click
        Dim reloadMessage As String = String.Empty

        If Me.Page.IsValid() Then
            If Me.lbTipDocumente.SelectedIndex < 0 Then
                Me.DisplayError(Me.GetLocalResourceObject("TipDocumentError").ToString())
            Else
                Me.SetDocument()

                Try

                    If Me._tipDocItems.Length > 1 Then
                        Me.DisplayError(Me.GetLocalResourceObject("MultiSelNotAllow").ToString())
                    Else
                        Dim executionID As Nullable(Of Long) = Nothing ' optional (document is not execution-related)
                        ' When the execution panel is visible, its value is converted as is, so
                        ' the selection must hold a numeric value.
                        If Me.ddlExecutionObjects.Visible = True Then
                            executionID = Convert.ToInt64(Me.ddlExecutionObjects.SelectedValue)
                        End If

                        Me._document.Id_tipdocument = CType(Me.lbTipDocumente.Items(Me._tipDocItems(0)).Value, Integer)

                        Dim _isOk As Boolean = True
                        Dim _dosarObject As Dossier
                        Dim _dosarController As DossierController
                        Dim _isPenal As Boolean = False
                        Dim _documentTypeController As DocumentTypeController
                        Dim _isWarrant As Boolean = False

                        _dosarController = New DossierController()
                        _dosarObject = _dosarController.GetDossierObjectById(Me._document.Id_dosar)
                        _isPenal = (_dosarObject.Id_tipcategoriecaz = PenalMaterial)
                        _documentTypeController = New DocumentTypeController

                        _isWarrant = _documentTypeController.IsWarrantDocumentType(CType(Me._document.Id_tipdocument, Long))

                        If Not _isPenal AndAlso _isWarrant Then
                            Me.DisplayError(Me.GetLocalResourceObject("InsertWarrantDocInOtherThanPenal").ToString())
                            _isOk = False
                        End If


                        ' Registry handling applies only to types that use a registry. Choosing
                        ' the placeholder for a document that already has a registry redactor
                        ' releases its number through Document_DeallocateNumar and clears the
                        ' number on the document.
                        If _isOk And Me._documentTypeController.IsWithRegistryType(CType(Me._document.Id_tipdocument, Long)) Then
                            If Me._document.RedactorID IsNot Nothing And Me.ddlRegistru.combo.SelectedIndex = 0 Then
                                Me._document.RedactorID = Nothing
                                Me._document.Numar = ""

                                Dim paramDeallocateNumar() As SqlParameter = New SqlParameter(0) {}
                                paramDeallocateNumar(0) = New SqlParameter("@id_document", SqlDbType.BigInt, 4)
                                paramDeallocateNumar(0).Value = Me._document.Id_document

                                SqlHelper.ExecuteNonQuery( _
                                Me.ConnectionString, _
                                CommandType.StoredProcedure, _
                                "Document_DeallocateNumar", paramDeallocateNumar)
                            End If

                            ' Assigning a registry to a typed number requires the form "nr/year".
                            ' For "42/7", pos is 2, _numar_int is 42 and _numar_year is 7. The
                            ' year must then equal the pronouncement year found for the document,
                            ' and the pair must be unused in that registry.
                            If Me.ddlRegistru.combo.SelectedIndex > 0 And Me._document.Numar.Length > 0 Then

                                Me._document.RedactorID = CType(Me.ddlRegistru.combo.SelectedValue, Integer)

                                'Numar = {nr}/{an}

                                If Not Me._document.Numar.Contains("/") Then
                                    _isOk = False
                                    Me.DisplayError("Numarul documentului introdus nu are formatul corect.Trebuie sa fie de forma nr/an.")
                                End If

                                Dim _numar_int As Integer
                                Dim _numar_year As Integer

                                Try
                                    Dim pos As Integer = Me._document.Numar.IndexOf("/")
                                    _numar_int = CInt(Me._document.Numar.Substring(0, pos))
                                    _numar_year = CInt(Me._document.Numar.Substring(pos + 1, Me._document.Numar.Length - pos - 1))
                                Catch ex As Exception
                                    _isOk = False
                                    Me.DisplayError("Numarul documentului introdus nu are formatul corect.Trebuie sa fie de forma nr/an.")
                                End Try

                                If _isOk Then
                                    Dim YYYY As Integer = 0
                                    ' Takes the pronouncement year of the hearing linked to this
                                    ' document. With no linked row, or an empty date, YYYY stays 0
                                    ' and the check below rejects the number.
                                    sql.OpenX("select isnull(year(data_pronuntare),0) an from dbo.Sedinta_Dosar INNER JOIN dbo.Sedinta_Dosar_Document WITH (NOLOCK) ON dbo.Sedinta_Dosar.id_sedinta = dbo.Sedinta_Dosar_Document.id_sedinta   AND dbo.Sedinta_Dosar.id_dosar = dbo.Sedinta_Dosar_Document.id_dosar where id_document=" & Me._document.Id_document)
                                    If Not sql.EOF Then
                                        YYYY = CType(sql.Da("an"), Integer)
                                    End If

                                    If YYYY = 0 Or (Not YYYY = _numar_year) Then
                                        _isOk = False
                                        Me.DisplayError("Numarul documentului trebuie sa fie alocat in anul pronuntarii solutiei sau anul pronuntarii nu e completat.")
                                    End If

                                    If _isOk Then
                                        ' Checks uniqueness among the other documents of the
                                        ' chosen registry, excluding this one.
                                        If Not Me.IsUnique(Me._document.RedactorID, _numar_int, _numar_year) Then
                                            _isOk = False
                                            Me.DisplayError("Numarul documentului introdus a mai fost alocat la registrul ales.")
                                        Else
                                            ' Document_UpdateNumar writes the registry, number and
                                            ' year, and reports problems through the output
                                            ' @iErrorCode.
                                            Dim paramUpdateNumar() As SqlParameter = New SqlParameter(4) {}
                                            paramUpdateNumar(0) = New SqlParameter("@id_document", SqlDbType.BigInt, 4)
                                            paramUpdateNumar(1) = New SqlParameter("@RedactorID", SqlDbType.Int, 4)
                                            paramUpdateNumar(2) = New SqlParameter("@numar_int", SqlDbType.Int, 4)
                                            paramUpdateNumar(3) = New SqlParameter("@numar_year", SqlDbType.Int, 4)
                                            paramUpdateNumar(4) = New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Default, 0)

                                            paramUpdateNumar(0).Value = Me._document.Id_document
                                            paramUpdateNumar(1).Value = Me._document.RedactorID
                                            paramUpdateNumar(2).Value = _numar_int
                                            If YYYY > 0 Then
                                                paramUpdateNumar(3).Value = _numar_year
                                            Else
                                                paramUpdateNumar(3).Value = DBNull.Value
                                            End If

                                            SqlHelper.ExecuteNonQuery( _
                                            Me.ConnectionString, _
                                            CommandType.StoredProcedure, _
                                            "Document_UpdateNumar", paramUpdateNumar)

                                            Dim iErrCode As Integer = Convert.ToInt32(paramUpdateNumar(4).Value)

                                            ' A positive error code stops the handler at once, so
                                            ' neither the document update nor the grid rebind
                                            ' runs.
                                            If iErrCode > 0 Then
                                                Me.DisplayError("Eroare:SP:Redactors_RefreshCounters:" + iErrCode.ToString())
                                                Exit Sub
                                            Else
                                                'apelam sp cu anul
                                                If YYYY > 0 Then
                                                    ' Recomputes the registry counters for the year of
                                                    ' the number just written.
                                                    Dim paramRefreshCounters() As SqlParameter = New SqlParameter(1) {}
                                                    paramRefreshCounters(0) = New SqlParameter("@Year", SqlDbType.Int, 4)
                                                    paramRefreshCounters(1) = New SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Default, 0)

                                                    paramRefreshCounters(0).Value = YYYY

                                                    SqlHelper.ExecuteNonQuery( _
                                                    Me.ConnectionString, _
                                                     CommandType.StoredProcedure, _
                                                    "Redactors_RefreshCounters", paramRefreshCounters)

                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            ' A registry chosen with an empty number only records the redactor on
                            ' the document.
                            If Me.ddlRegistru.combo.SelectedIndex > 0 And Me._document.Numar.Length = 0 Then
                                Me._document.RedactorID = CType(Me.ddlRegistru.combo.SelectedValue, Integer)
                            End If

                            ' For a closing document, the ECLI code is rebuilt from the session's
                            ' base code and replaced only when it differs.
                            If Me._documentController.IsClosingDocument(Me._document.Id_document) Then
                                Dim codECLI As String = Me._document.GetECLICode(CType(Me.Session("codECLI"), String))
                                If Not Me._document.CodECLI = codECLI Then
                                    Me._document.CodECLI = codECLI
                                End If
                            End If
                        End If

                        If _isOk Then
                            Me._documentController.Update(Me._document, executionID)
                            Me.SetDocumentFlux()

                            ' The flux row is updated only when an institution or manual name is
                            ' filled; it keeps the flux id from the hidden field.
                            If (Me.ddlInstitution.SelectedIndex > 0) Or (Not (Me.txtSau.Text = String.Empty)) Then
                                Me._documentFluxExternController.Update(Me._documentFluxExtern)
                            End If

                            ' Saving a closing document marked closed sends the dossier's
                            ' solutions through SolutionTransferUtil and records a closing entry
                            ' with the current user and time in the reopening history.
                            If Me._documentController.IsClosingDocument(Me._document.Id_document) = True Then
                                If Me._document.Inchis = True Then
                                    Dim solutionTransfer As New SolutionTransferUtil(dosarId, Id_document)
                                    solutionTransfer.ReadStateAndSendSolutions()
                                    Me._documentReopeningHistory = New DocumentReopeningHistory
                                    'populate _documentReopeningHistory
                                    Me._documentReopeningHistory.Id_Document = Me._document.Id_document
                                    Me._documentReopeningHistory.Id_personal_Inchidere = CType(Session("id_user"), Integer?)
                                    Me._documentReopeningHistory.Data_Inchidere = System.DateTime.Now
                                    Me._documentReopeningHistory.IsReopening = False
                                    Me._documentReopeningHistoryController.Insert(Me._documentReopeningHistory)
                                End If
                            End If

                            If Not String.IsNullOrEmpty(reloadMessage) Then
                                Me.ReloadPage(reloadMessage)
                            Else
                                Me.ReloadPage(Me.GetLocalResourceObject("EditDocOk").ToString())
                            End If

                        End If

                    End If 'If Me._tipDocItems.Length > 1 Then


                Catch ex As Exception
                    Me.DisplayError(Me.GetLocalResourceObject("EditDocError").ToString() & ex.ToString())
                End Try
            End If
        Else
            Me.DisplayError(Me.DisplayErrorMessage)
        End If

        Me.GridBinding()
    End Sub

    'verify if document's number is unique
    Private Function IsUnique(ByVal redactorID As Long, ByVal numar_int As Long, ByVal numar_year As Long) As Boolean
        Dim bReturnValue As Boolean
        sql.OpenX("select count(*) as nr from document where numar_year=" + CStr(numar_year) + " and numar_int=" + CStr(numar_int) + " and RedactorID = " + CStr(redactorID) + " and id_document != " + CStr(Me._document.Id_document))
        If Not sql.EOF Then
            bReturnValue = IIf(CType(sql.Da("nr"), Integer) = 0, True, False)
        End If
        Return bReturnValue
    End Function

    ''' <summary>
    ''' Rebuilds _document from the form, so the id comes from hId_document, then deletes it.
    ''' Success redirects to an empty form; failure shows the exception message under the localized
    ''' error.
    ''' </summary>
    Protected Sub btnDeleteDocument_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.SetDocument()

        Try
            Me._documentController.Delete(Me._document)
            Me.ReloadPage(Me.GetLocalResourceObject("DeleteDocOk").ToString())
        Catch ex As Exception
            Me.DisplayError(Me.GetLocalResourceObject("DeleteDocError").ToString() + "<br />" + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reopens the document named in the query string. For solution documents it also logs who
    ''' reopened it, when, and the reason typed in txtReason; the client check added in OnPreRender
    ''' demands at least three characters there.
    ''' </summary>
    Protected Sub btnReOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReOpen.Click
        Try
            Me._documentController.ReopenDocument(Me._id_document)

            'add a row in the DocumentReopeningHistory table
            If Me._documentController.IsSolutionDocument(Me._document.Id_document) Then
                Me._documentReopeningHistory = New DocumentReopeningHistory
                'populate _documentReopeningHistory
                Me._documentReopeningHistory.Id_Document = Me._document.Id_document
                Me._documentReopeningHistory.Id_personal_ReDeschidere = CType(Session("id_user"), Integer?)
                Me._documentReopeningHistory.Data_Redeschidere = System.DateTime.Now
                Me._documentReopeningHistory.Motiv_Redeschidere = Me.txtReason.Text
                Me._documentReopeningHistory.IsReopening = True

                Me._documentReopeningHistoryController.Insert(Me._documentReopeningHistory)
            End If

            ' Success and failure messages are fixed Romanian text rather than resource strings.
            Me.ReloadPage("Documentul este redeschis.")
        Catch ex As Exception
            Me.DisplayError("Documentul nu este deschis.")
        End Try
    End Sub

    ''' <summary>
    ''' Highlights type entries whose text starts with "*" or a space in bold green and replaces
    ''' every "*" in the text with a space. "*Sentinta" becomes " Sentinta", so a later pass still
    ''' matches it on the leading space. It then colours the second entry green, so the list must
    ''' hold at least two items.
    ''' </summary>
    Private Sub PrepareListBox()
        For count = 0 To Me.lbTipDocumente.Items.Count - 1
            If Me.lbTipDocumente.Items(count).Text.StartsWith("*") Or Me.lbTipDocumente.Items(count).Text.StartsWith(" ") Then
                Me.lbTipDocumente.Items(count).Attributes.Add("style", "color:green;font-weight:bold")
                Me.lbTipDocumente.Items(count).Text = Me.lbTipDocumente.Items(count).Text.Replace("*", " ")
            End If
        Next count
        Me.lbTipDocumente.Items(1).Attributes.Add("style", "color:green")
    End Sub

    ''' <summary>
    ''' Toggles the execution-related filter from the button's command argument. Argument 1 shows
    ''' the execution panel and penalty checkboxes and sets the button to "all" with argument 0; any
    ''' other value hides them and restores argument 1. btnIncheiere is always reset to its own
    ''' default.
    ''' </summary>
    Protected Sub btnTypeDocument_Click(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs) Handles btnTypeDocument.Command
        Me._filterType = Short.Parse(CStr(e.CommandArgument))
        Me._documentTypeController.Get(Integer.Parse(Me.rblDocument.SelectedValue), Me._filterType)
        ' The type list is bound with the radio list's SelectedIndex as the direction, like the
        ' other bindings.
        Me.lbTipDocumente.DataSource = Me._documentTypeController.Get(Me.rblDocument.SelectedIndex, Me._filterType)
        Me.lbTipDocumente.DataValueField = "Id"
        Me.lbTipDocumente.DataTextField = "Nume"

        Me.lbTipDocumente.DataBind()

        Me.PrepareListBox()

        Me.btnIncheiere.Text = Me.GetLocalResourceObject("btnIncheiere").ToString()
        Me.btnIncheiere.CommandArgument = CType(2, String)

        If Me._filterType = 1 Then
            Me.btnTypeDocument.Text = Me.GetLocalResourceObject("Toate").ToString()
            Me.btnTypeDocument.CommandArgument = CType(0, String)
            Me.pnlExecutionObjects.Visible = True
            Me.chkPrincipal.Visible = True
            Me.chkComplementary.Visible = True
            Me.chkComunicareaHotarari.Visible = True
            Me.chkConfirmareaInceperii.Visible = True
        Else
            Me.btnTypeDocument.Text = Me.GetLocalResourceObject("btnExecutari").ToString()
            Me.btnTypeDocument.CommandArgument = CType(1, String)
            Me.pnlExecutionObjects.Visible = False
            Me.chkPrincipal.Visible = False
            Me.chkComplementary.Visible = False
            Me.chkComunicareaHotarari.Visible = False
            Me.chkConfirmareaInceperii.Visible = False
        End If

        Me.GridBinding()
    End Sub

    ''' <summary>
    ''' Toggles the filter behind btnIncheiere (2 versus 0) and always hides the execution controls,
    ''' resetting the execution toggle. The value and text fields of the list come from an earlier
    ''' binding, which the list control keeps in view state.
    ''' </summary>
    Protected Sub btnIncheiere_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnIncheiere.Click
        Me._filterType = Short.Parse(CType(sender, Button).CommandArgument)
        Me.lbTipDocumente.DataSource = Me._documentTypeController.Get(Me.rblDocument.SelectedIndex, Me._filterType)
        Me.lbTipDocumente.DataBind()
        Me.PrepareListBox()

        Me.pnlExecutionObjects.Visible = False
        Me.chkPrincipal.Visible = False
        Me.chkComplementary.Visible = False
        Me.chkComunicareaHotarari.Visible = False
        Me.chkConfirmareaInceperii.Visible = False
        Me.btnTypeDocument.Text = Me.GetLocalResourceObject("btnExecutari").ToString()
        Me.btnTypeDocument.CommandArgument = CType(1, String)

        If Me._filterType = 2 Then
            Me.btnIncheiere.Text = Me.GetLocalResourceObject("Toate").ToString()
            Me.btnIncheiere.CommandArgument = CType(0, String)
        Else
            Me.btnIncheiere.Text = Me.GetLocalResourceObject("btnIncheiere").ToString()
            Me.btnIncheiere.CommandArgument = CType(2, String)
        End If

        Me.GridBinding()
    End Sub

    ''' <summary>
    ''' Shared by the incoming and outgoing add buttons. SetDocumentFlux runs before Page.IsValid so
    ''' its validator overrides take effect. Clearing the flux id makes the insert create a new row.
    ''' Nothing is saved unless a document is open.
    ''' </summary>
    Protected Sub btnAddFlux_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddIntrare.Click, btnAddIesire.Click
        Me.SetDocumentFlux()

        If Me.Page.IsValid() Then
            If Not Me.hId_document.Value = String.Empty Then
                Me.hid_document_flux_extern.Value = String.Empty

                If Me.AdaugaFlux() Then
                    If Me.rblDocument.SelectedIndex = 0 Then
                        Me.ReloadPage(Me.GetLocalResourceObject("InsertDocFluxIncOk").ToString())
                    Else
                        Me.ReloadPage(Me.GetLocalResourceObject("InsertDocFluxOutOk").ToString())
                    End If
                Else
                    If Me.rblDocument.SelectedIndex = 0 Then
                        Me.DisplayError(Me.GetLocalResourceObject("InsertDocFluxIncError").ToString())
                    Else
                        Me.DisplayError(Me.GetLocalResourceObject("InsertDocFluxOutError").ToString())
                    End If
                End If
            End If
        Else
            Me.DisplayError(Me.DisplayErrorMessage)
        End If

        Me.GridBinding()
    End Sub

    ''' <summary>
    ''' Shared by both edit buttons; updates the flux row whose id is in the hidden field, provided
    ''' a document is open and the page validates.
    ''' </summary>
    Protected Sub btnEditFlux_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditIntrare.Click, btnEditIesire.Click
        Me.SetDocumentFlux()

        If Me.Page.IsValid() Then
            If Not Me.hId_document.Value = String.Empty Then
                Me.ModificaFlux()
            End If
        Else
            Me.DisplayError(Me.DisplayErrorMessage)
        End If

        Me.GridBinding()
    End Sub

    ''' <summary>
    ''' Shared by both delete buttons; it skips page validation and requires only an open document.
    ''' </summary>
    Protected Sub btnDeleteFlux_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeleteIntrare.Click, btnDeleteIesire.Click
        If Not Me.hId_document.Value = String.Empty Then
            Me.SetDocumentFlux()
            Me.DeleteFlux()
        Else
            Me.DisplayError(Me.DisplayErrorMessage)
        End If

        Me.GridBinding()
    End Sub

    ''' <summary>
    ''' Runs on a user direction change and directly from SetControls. It resets the emitter choice,
    ''' switches the visible section, and rebinds the type list for the new direction with the
    ''' current _filterType.
    ''' </summary>
    Protected Sub rblDocument_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rblDocument.SelectedIndexChanged
        Me.SelectFirstRadioButton()

        If Me.rblDocument.SelectedIndex = 0 Then
            Me.DisplayEmitent()
        Else
            Me.DisplayDestinatar()
        End If

        Me.lbTipDocumente.DataSource = Me._documentTypeController.Get(Me.rblDocument.SelectedIndex, Me._filterType)
        Me.lbTipDocumente.DataValueField = "Id"
        Me.lbTipDocumente.DataTextField = "Nume"
        Me.lbTipDocumente.DataBind()

        Me.PrepareListBox()

        Me.GridBinding()
    End Sub

#End Region

#Region "grid html"

    ''' <summary>
    ''' Adds per-row content while the grid is bound: the "[e]" marker for execution documents, one
    ''' link and one institution label per flux row, and Edit and View buttons. It runs only during
    ''' data binding, where DataItem is set, so these dynamic controls exist only when GridBinding
    ''' has run in the same request. Each row makes its own flux lookup.
    ''' </summary>
    Protected Sub CourtsGridView1_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles CourtsGridView1.RowCreated
        If e.Row.RowType = DataControlRowType.DataRow AndAlso Not e.Row.DataItem Is Nothing Then

            Dim r As DataRow
            r = CType(e.Row.DataItem, DataRowView).Row

            Dim id_document As Long = Utilities.GetValueAsLong(r.Item("id_document"))
            Dim isDocTransferred As Boolean = Utilities.GetValueAsBoolean(r.Item("IsDocumentTransferred"))
            Dim isExecutionDocument As Boolean = Utilities.GetValueAsBoolean(r.Item("IsExecutionDocument"))

            'mark an execution document with '[e]' text
            If isExecutionDocument Then
                Dim _lit As Literal = CType(e.Row.FindControl("ltrIsExecutionDocument"), Literal)
                _lit.Text = "[e]"
            End If

            Dim documentFluxExternList As List(Of DocumentFluxExtern) = Me._documentFluxExternController.Get(id_document)
            Dim link As String = "?id_document_flux_extern={0}&id_document={1}&id_dosar={2}"

            Dim phFlux As PlaceHolder = CType(e.Row.FindControl("phFlux"), PlaceHolder)
            Dim phInst As PlaceHolder = CType(e.Row.FindControl("phInst"), PlaceHolder)

            If documentFluxExternList.Count > 0 Then
                For Each doc As DocumentFluxExtern In documentFluxExternList
                    Dim a As New HtmlControls.HtmlAnchor
                    Dim litTip As New Literal
                    Dim litInst As New Literal

                    a.HRef = String.Format(link, doc.Id_document_flux_extern, doc.Id_document, Me._id_dosar)

                    ' A row whose tip is null gets an empty label; tip 0 is labelled as emitter
                    ' and any other value as recipient.
                    If Not r.IsNull("tip") Then
                        If Utilities.GetValueAsInt(r.Item("tip")) = 0 Then 'incoming document
                            litTip.Text = "Emitent: "
                        Else 'outgoing document
                            litTip.Text = "Destinatar: "
                        End If
                    End If

                    ' A manual name takes precedence over the linked institution's name; a flux
                    ' row with neither adds nothing.
                    If Not String.IsNullOrEmpty(doc.Denumire) Then
                        a.InnerHtml = doc.Denumire
                        phFlux.Controls.Add(litTip)
                        phFlux.Controls.Add(a)
                        phFlux.Controls.Add(New LiteralControl("<br />"))
                        litInst.Text = doc.Denumire
                        phInst.Controls.Add(litInst)
                        phInst.Controls.Add(New LiteralControl("<br />"))
                    ElseIf Not String.IsNullOrEmpty(doc.N_institutie.Nume) Then
                        a.InnerHtml = doc.N_institutie.Nume
                        phFlux.Controls.Add(litTip)
                        phFlux.Controls.Add(a)
                        phFlux.Controls.Add(New LiteralControl("<br />"))
                        litInst.Text = doc.N_institutie.Nume
                        phInst.Controls.Add(litInst)
                        phInst.Controls.Add(New LiteralControl("<br />"))
                    End If
                Next
            End If

            ' Buttons appear only for rows flagged se_editeaza.
            If Convert.ToBoolean(r.Item("se_editeaza")) Then
                Dim phButtons As PlaceHolder = CType(e.Row.FindControl("phButtons"), PlaceHolder)

                Dim id_parte As String = String.Empty
                Dim inchis_doc As Boolean = False

                If Not r.IsNull("inchis") Then
                    inchis_doc = Convert.ToBoolean(r.Item("inchis"))
                End If

                'initialize rights for current user
                Dim canEdit As Boolean = False
                Dim canDelete As Boolean = False
                Dim hasRightsOnDocument As Boolean = False
                ' Users whose function matches the configured typist function get edit and delete
                ' rights outright; everyone else goes through the permission lookup.
                If Me._userInfo.Id_functie = Me._MasterConfigController.GetParameters("id_functie_dactilograf").Valoare_int Then
                    canEdit = True
                    canDelete = True
                Else
                    Me.HasUserDocumentPermissions(CType(r.Item("id_document"), Long), CType(Session("id_user"), Integer), canDelete, canEdit)
                End If

                ' Closed or transferred documents never get the Edit button, whatever the user's
                ' rights.
                If Not inchis_doc And Not isDocTransferred Then
                    If canEdit Then
                        If Not Me.IsNull(r.Item("id_parte")) Then
                            id_parte = r.Item("id_parte").ToString()
                            ' Turns "|12|40|" (length 7) into Substring(1, 5) = "12|40" and then
                            ' "12,40" for the editor URL; "|" or "||" gives an empty list.
                            If id_parte.Length - 2 > 0 Then
                                id_parte = Replace(id_parte.Substring(1, id_parte.Length - 2), "|", ",")
                            Else
                                id_parte = String.Empty
                            End If
                        End If
                        Dim btnedit1 As New HtmlControls.HtmlButton()
                        btnedit1.Attributes.Add("class", "but")
                        btnedit1.InnerText = "Editare"
                        btnedit1.Attributes.Add("onclick", _
                                                String.Format("javascript:document.location='DocumentEditView.aspx?id_document={0}&id_dosar={1}&id_parte={2}&asp_finalizare=document_print_preview.aspx&return_to_page=dosar_sedinta_rezultat.aspx&id_user={3}&id_sedinta={4}';return false;", _
                                                              r.Item("id_document"), r.Item("id_dosar"), id_parte, Session("id_user"), r.Item("SedintaID")))
                        phButtons.Controls.Add(btnedit1)
                    End If
                End If

                ' Every editable row gets a preview button, closed and transferred rows included.
                Dim btnprev As New HtmlControls.HtmlButton()
                btnprev.Attributes.Add("class", "but")
                btnprev.InnerText = "Vizualizare"
                btnprev.Attributes.Add("onclick", _
                                        String.Format("javascript:document.location='DocumentEditView.aspx?preview=1&id_document={0}&id_dosar={1}&return_to_page=dosar_sedinta_rezultat.aspx&id_user={2}&id_sedinta={3}';return false;", _
                                                      r.Item("id_document"), r.Item("id_dosar"), Session("id_user"), r.Item("SedintaID")))
                phButtons.Controls.Add(btnprev)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sorting and paging only rebind the grid; no sort expression or new page index is applied
    ''' here.
    ''' </summary>
    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles CourtsGridView1.Sorting
        Me.GridBinding()
    End Sub

    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
        Me.GridBinding()
    End Sub

#End Region

#Region "Page Load"
    ''' <summary>
    ''' Exposes _institutieValue boxed as Object.
    ''' </summary>
    Protected ReadOnly Property SpecialInstitutie As Object
        Get
            Return Me._institutieValue
        End Get
    End Property

    ''' <summary>
    ''' On every request it clears messages, reads the ids, resolves the dossier through CNrDosar
    ''' into the shared session parameters, and loads entities through Initialize. Binding and form
    ''' filling run only on the first load or when the session reports a dossier change, so
    ''' postbacks keep the user's input. Binding must precede SetControls so the stored values can
    ''' be selected.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.ClearMessage()

        Me.ReadQueryString()
        Me.Nr = New CNrDosar(Me)
        Me.id_dosar = Me.Nr.OutParam()
        Me.sessionParameters.id_dosar = Me.id_dosar
        Me.Initialize()

        If Not Page.IsPostBack And Not Me.Request.QueryString("msg") Is Nothing Then
            ' The message from ReloadPage is HTML-encoded before display.
            Me.DisplayInfo(Server.HtmlEncode(Me.Request.QueryString("msg").ToString()))
        End If

        If Not Page.IsPostBack Or sessionParameters.id_dosarChanged Then
            Me.Binding()
            ' Opened for an execution: switch to the execution filter and preselect that
            ' execution.
            If _id_execution <> 0 Then
                btnTypeDocument_Click(btnTypeDocument, New CommandEventArgs("", FilterType.ExecutionRelated))
                ddlExecutionObjects.SelectedValue = CStr(_id_execution)
            End If
            Me.GridBinding()
            Me.SetControls()

            ' For an existing document, this shows the registry section for registry types and
            ' binds the registry combo. It also adds the mail links. The combo is then set to the
            ' document's redactor, and the emitter or recipient section is chosen by direction.
            If Me._document.Id_document > 0 Then
                Me.phRegistru.Visible = Me._documentTypeController.IsWithRegistryType(Me._document.Id_tipdocument)
                Me.BindRegistru()
                ' Mail sending is offered only for types configured for the dossier's object type
                ' (-1 when the dossier has none) and only for outgoing documents.
                Me.phSendMail.Visible = Me._documentTypeController.IsForMailSending(Me._document.Id_tipdocument, If(Not Me._dossier.Id_tipobiectdosar.HasValue, -1L, Convert.ToInt64(Me._dossier.Id_tipobiectdosar.Value))) AndAlso Me.rblDocument.SelectedValue = "1"
                ' The mail history link shows only when sending is offered and the document
                ' already has mail.
                Me.phMailHistory.Visible = Me.phSendMail.Visible And Me._documentController.IsHavingMail(Me._document.Id_document)
                Me.phSendMail.Controls.Add(New HyperLink With {.Text = "Trimite e-mail", .NavigateUrl = String.Format("SendMail.aspx?id_dosar={0}&id_document={1}", Me._id_dosar, Me._id_document)})
                Me.phMailHistory.Controls.Add(New HyperLink With {.Text = "Istoric e-mail", .NavigateUrl = String.Format("dosar_istoric_mail.aspx?id_dosar={0}&id_document={1}", Me._id_dosar, Me._id_document)})

                If Me._document.RedactorID IsNot Nothing Then
                    Me.ddlRegistru.combo.SelectedValue = Me._document.RedactorID.ToString()
                End If

                If Me.rblDocument.SelectedIndex = 0 Then
                    Me.DisplayEmitent()
                Else
                    Me.DisplayDestinatar()
                End If

            Else
                ' A new document defaults its date to today; SetDocument copies it because the box
                ' is no longer empty.
                Me.dtData.dDate = DateTime.Today()
            End If
        End If


    End Sub

#End Region

#Region "Page Pre Render"
    ''' <summary>
    ''' Attaches client handlers every render. A startup script re-applies the manual-emitter state
    ''' when the flux has a name, and the reopen button gets a guard. The guard trims the reason and
    ''' cancels the postback if fewer than three characters remain: "  ab " trims to "ab", length 2,
    ''' so it alerts and returns false.
    ''' </summary>
    Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
        Me.lbTipDocumente.Attributes.Add("onchange", "OnChangeTipDocument();")
        Me.lbParti.Attributes.Add("onchange", "SetEmitent()")
        Me.rbEmitent1.Attributes.Add("onclick", "DisabledInstitution(0)")
        Me.rbEmitent2.Attributes.Add("onclick", "DisabledInstitution(1)")


        ' Nothing compares equal to String.Empty here as well, so the script is registered only
        ' for a real manual name.
        If Not Me._documentFluxExtern.Denumire = String.Empty Then
            Dim sb As StringBuilder = New StringBuilder()
            sb.Append("<script type=""text/javascript"" language=""javascript"">")
            sb.Append("DisabledInstitution(1)")
            sb.Append("</script>")
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "checked", sb.ToString())
        End If

        Dim validString As String = String.Empty
        validString = validString + "javascript: "
        validString = validString + "var Motivul = document.getElementById('" + Me.txtReason.ClientID + "').value; "
        validString = validString + "Motivul = Motivul.replace( /^\s+/g, '' ); "
        validString = validString + "Motivul = Motivul.replace( /\s+$/g, '' ); "
        validString = validString + "if (Motivul.length < 3) "
        validString = validString + "{ alert('" + Resources.GlobalResources.dosar_documente_alert_EnterReasonForReopening + "'); return false; } "
        validString = validString + "return true;"
        Me.btnReOpen.Attributes.Add("onclick", validString)


        MyBase.OnPreRender(e)
    End Sub
#End Region

End Class
