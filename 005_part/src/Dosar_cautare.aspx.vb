Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities
Imports Utilities

Imports System.Web.SessionState
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ECRIS.Court.BusinessLogic.Misc

Partial Class DosarCautare
    Inherits PageBase
    Implements IRequiresSessionState

#Region "Variables"
    ''' <summary>
    ''' Grid binder that owns the result grid. OnInit links it to gvSearchResults, this page, a
    ''' session key and btnSearch. GetNewGridData gives it a fresh query and connection.
    ''' GridDatabind writes the query and connection straight into its GridState.
    ''' </summary>
    Protected gb As EcrisControl.GridBinder
    Private components As System.ComponentModel.Container

    ''' <summary>
    ''' LoadParams overwrites both defaults with request values. When mode comes back as "1",
    ''' Page_Load runs a direct search by unique number on the first load.
    ''' </summary>
    Protected search_operator As String = "AND", mode As String = ""
    ''' <summary>
    ''' Each of these fields holds a raw request value read by LoadParams. GenerateSQL turns the
    ''' non-empty ones into filter clauses, and ScrieCampuri writes them back as field values so the
    ''' criteria reappear after a postback. For the selection ids, "0" means no choice.
    ''' </summary>
    Protected numar_document As Object
    Protected numar_unic_contine As Object
    Protected numar_contine As Object
    Protected numar_dosar_inclus As Object
    Protected data_dosar_ziua As Object
    Protected data_dosar_luna As Object
    Protected data_dosar_anul As Object
    Protected id_stadiu_procesual As Object
    Protected data_sol_ziua As Object
    Protected data_sol_luna As Object
    Protected data_sol_anul As Object
    Protected nume_parte_in_dosar As Object
    Protected prenume_parte_in_dosar As Object
    Protected fathernume_parte_in_dosar As Object
    Protected nume_parte_in_dosar2 As Object
    Protected prenume_parte_in_dosar2 As Object
    Protected fathernume_parte_in_dosar2 As Object
    Protected nume_np2 As Object
    Protected id_tip_doc_generator As Object
    Protected attachment_keyword As Object
    Protected document_keyword As Object
    Protected id_departament_filter As Object, redactor_id As Object, id_tip_document As Object
    Protected infractiune_txt As Object, tip_solutie_txt As Object
    Protected id_categorie_caz As Object
    Protected document_src_id As Object
    Protected dosar_src_id As Object
    Protected document_src_text As Object
    Protected obiect As Object, nume_oc As Object, minori_arestati As Object
    Protected nume_np As Object, nume_src As Object, cautare_avansata_ As Object
    Protected id_tip_solutie As Object, id_tipnumaridentificare As Object, numar_identificare As Object
    Protected id_tipnumaridentificare2 As Object, numar_identificare2 As Object

    Protected style_cautare As Object
    ''' <summary>
    ''' temp is scratch space that GenerateSQL reuses for each sub-clause block. sqlHeader is
    ''' rebuilt from scratch on every GenerateSQL call.
    ''' </summary>
    Protected temp As Object, sqlHeader As Object
    Protected cmbt As Combo_Tree_Dinamic

    ''' <summary>
    ''' Used by the lista helper in ScrieCampuri, which calls FillCombo to emit each select list
    ''' with its current selection.
    ''' </summary>
    Protected combo_activ As New CComboActiv(Me.Page)
    Protected combo As New CCombo(Me.Page)
    Protected cbIerarhic As Combo_Ierarhic
    ''' <summary>
    ''' LoadParams sets this to 1 only when IsInsolvency() holds and the trimmed session values
    ''' sectie_insolventa and id_departament differ; otherwise it is 0.
    ''' </summary>
    Protected este_sectie_insolventa As Integer
    Protected control_var As Integer

    ''' <summary>
    ''' Supplies the three configuration strings below, read again on every Page_Load after
    ''' LoadParams.
    ''' </summary>
    Private _masterCtrl As New ECRIS.Court.BusinessLogic.MasterConfigController()
    Protected id_dep_sesizare As String
    Protected id_stadiu_sesizare As String
    Protected id_stadiu_ril As String

    Protected id_tipobiectsec As Object, obiectsec As Object, nume_ocSec As Object
#End Region

#Region "Page Setup"
    ''' <summary>
    ''' Shadows the base member so the page gets the profile already cast to DefaultProfile.
    ''' </summary>
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    ''' <summary>
    ''' Shadows the base member so the application object comes back typed as the site's global
    ''' class.
    ''' </summary>
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Builds the grid binder and hooks its events before the base initialisation runs, so the
    ''' binder is fully set up before Load and the postback events that use it.
    ''' </summary>
    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        components = New System.ComponentModel.Container()
        gb = New EcrisControl.GridBinder(components)
        gb.Grid = Me.gvSearchResults
        gb.Page = Me
        ' In ASP.NET the running page is a generated subclass of this code-behind class. BaseType
        ' therefore gives the code-behind class name, a single stable session key for this page.
        gb.SessionKey = Me.GetType().BaseType.ToString()
        gb.FilterButton = Me.btnSearch

        ' The binder raises NewGridData when it needs a query and OnGridBind when it has data to
        ' show; the two handlers below answer these.
        AddHandler gb.NewGridData, AddressOf GetNewGridData
        AddHandler gb.OnGridBind, AddressOf OnGridBind

        MyBase.OnInit(e)
    End Sub

    ''' <summary>
    ''' Builds the query from the current criteria and appends ORDER BY id_dosar DESC so the newest
    ''' dossiers come first. It names id_dosar as the key column. When chbSearchArchive is checked,
    ''' GenerateSQL has already rewritten the views to their archive forms, and this line also picks
    ''' the archive connection, so query and database always match.
    ''' </summary>
    Protected Function GetNewGridData(sender As Object, e As EventArgs) As DataFetcher.GridState
        Dim sql As String = GenerateSQL() & " ORDER BY id_dosar DESC"
        Return New DataFetcher.GridState(IIf(chbSearchArchive.Checked = True, ConnectionStringArchive, ConnectionString), sql, New String() {"id_dosar"})
    End Function

    ''' <summary>
    ''' A null source means nothing to show. The grid is then left without a new DataBind.
    ''' </summary>
    Protected Sub OnGridBind(sender As Object, source As Object)
        If IsNothing(source) Then
            Exit Sub
        End If
        gb.Grid.DataBind()
    End Sub

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The placeholder's markup is produced at render time by ScrieCampuri. That is after every
        ' event handler, so the fields show values as GenerateSQL leaves them, for example nume_np
        ' cleared or minori_arestati in pipe form.
        phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)
        ' Any exception from LoadParams, the configuration reads or the first-load setup is caught
        ' and dropped, so the penal-code handling below still runs.
        Try
            LoadParams()

            ' ScrieCampuri always writes a hidden cautare_avansata_ with value "1". Any post of
            ' that form therefore shows the advanced panel as block.
            If (cautare_avansata_ = "1") Then
                style_cautare = "block"
            Else
                style_cautare = "none"
            End If

            id_dep_sesizare = _masterCtrl.GetParameters("id_dep_sesizare_prealabila").Valoare_str
            id_stadiu_sesizare = _masterCtrl.GetParameters("id_stadiu_sesizare_prealabila").Valoare_str
            id_stadiu_ril = _masterCtrl.GetParameters("id_stadiu_ril").Valoare_str

            If Not IsPostBack Then
                ' On first load the section filter defaults to the user's own department.
                ' Convert.ToInt32 of a missing session value gives 0, so the filter becomes "0",
                ' meaning all sections.
                id_departament_filter = Convert.ToInt32(Session("id_departament")).ToString
                btnClear.Visible = False

                ' The ICCJ referral panel is shown only when the current institution id in session
                ' is "1".
                phSesizareICCJ.Visible = (Session("id_institutie_curenta").ToString = "1")

                ' A unique-number lookup clears the section filter so every department is
                ' searched. It takes the number from the dunic parameter and binds at once,
                ' without waiting for a button click.
                If mode = "1" Then
                    'cand cauta dosar cu numar unic in Link-uri din buton de verificare
                    id_departament_filter = "0"

                    numar_unic_contine = GetParamValue("dunic")
                    btnClear.Visible = True
                    GridDatabind()
                End If
            End If

        Catch ex As Exception

        End Try

        ' The list is rebound on every load, which drops the user's choice. The postback branch
        ' below and GetPenalCode both put the posted value back.
        FillPenalCodeCombo()

        If IsPostBack Then
            ' The penal-code list is enabled only when the case category is 1. LoadParams sets
            ' id_categorie_caz to "0" when none is chosen, which leaves it disabled.
            cbPenalCode.Enabled = (id_categorie_caz = 1)
            If (Request.Form.Get("cbPenalCode") IsNot Nothing) Then
                cbPenalCode.SelectedValue = Request.Form.Get("cbPenalCode")
            End If
        End If
    End Sub

    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            gvSearchResults.Visible = True
            ' The string "true" is converted to the Boolean True on assignment.
            btnClear.Visible = "true"

            ' GridDatabind only stores the rebuilt query and connection in the binder's grid state
            ' and sets the empty-data text; no data is read in this method itself.
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Only the archive box and grid visibility are reset. The criteria fields are read again from
    ''' the request on the next load.
    ''' </summary>
    Protected Sub btnClear_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        chbSearchArchive.Checked = False
        btnClear.Visible = False
        gvSearchResults.Visible = False
    End Sub

    ''' <summary>
    ''' The criteria are re-read from the request on every load, so rebuilding the query here keeps
    ''' the same filters across page changes.
    ''' </summary>
    Protected Sub gvSearchResults_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' As with paging, the query is rebuilt from the current criteria before the sorted view is
    ''' produced.
    ''' </summary>
    Protected Sub gvSearchResults_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

#Region "Functions"
    ''' <summary>
    ''' Copies every search criterion from GetParamValue into the page fields. It must run before
    ''' GenerateSQL and before ScrieCampuri renders, since both read only these fields. The
    ''' insolvency hand-off and section flag are handled first.
    ''' </summary>
    Private Sub LoadParams()
        Me.control_var = GetParamValueAsInt("controlvar")

        If ((IsInsolvency()) AndAlso (Me.control_var = 1)) Then
            ' With insolvency active and controlvar=1, the dossier id and the session's user,
            ' session and department are URL-encoded into a query string. This is passed to
            ' postVars along with FisaDosar.aspx under the session's url_app_insolventa.
            postVars("id_dosar=" & Server.UrlEncode(GetParamValue("id_dosar")) & _
                "&id_user=" & Server.UrlEncode(Session("id_user")) & _
                "&id_sesiune=" & Server.UrlEncode(Session("id_sesiune")) & _
                "&id_departament=" & Server.UrlEncode(Session("id_departament")), Session("url_app_insolventa") & "/" & "FisaDosar.aspx")
        End If


        ' Reset on every load so the flag never carries a value from an earlier request.
        Me.este_sectie_insolventa = 0

        If (IsInsolvency()) Then
            If (Trim(Session("sectie_insolventa")) <> Trim(Session("id_departament"))) Then
                Me.este_sectie_insolventa = 1
            End If
        End If

        mode = GetParamValue("mode")
        search_operator = GetParamValue("search_operator")

        ' Text criteria are trimmed, so a value of only spaces counts as empty in the Len checks
        ' of GenerateSQL.
        numar_unic_contine = GetParamValue("numar_unic_contine").Trim
        numar_contine = GetParamValue("numar_contine").Trim
        numar_dosar_inclus = GetParamValue("numar_dosar_inclus").Trim
        data_dosar_ziua = GetParamValue("data_dosar_ziua")
        data_dosar_luna = GetParamValue("data_dosar_luna")
        data_dosar_anul = GetParamValue("data_dosar_anul")

        data_sol_ziua = GetParamValue("data_sol_ziua")
        data_sol_luna = GetParamValue("data_sol_luna")
        data_sol_anul = GetParamValue("data_sol_anul")

        nume_parte_in_dosar = GetParamValue("nume_parte_in_dosar").Trim
        prenume_parte_in_dosar = GetParamValue("prenume_parte_in_dosar").Trim
        fathernume_parte_in_dosar = GetParamValue("fathernume_parte_in_dosar").Trim

        nume_parte_in_dosar2 = GetParamValue("nume_parte_in_dosar2").Trim
        prenume_parte_in_dosar2 = GetParamValue("prenume_parte_in_dosar2").Trim
        fathernume_parte_in_dosar2 = GetParamValue("fathernume_parte_in_dosar2").Trim

        document_keyword = GetParamValue("document_keyword").Trim
        attachment_keyword = GetParamValue("attachment_keyword").Trim

        numar_document = GetParamValue("numar_document").Trim
        ' Selection ids default to "0", which GenerateSQL reads as no filter. For example, an
        ' empty id_tip_doc_generator becomes "0" and adds no generator-document clause.
        If GetParamValue("id_tip_doc_generator") = "" Then
            id_tip_doc_generator = "0"
        Else
            id_tip_doc_generator = GetParamValue("id_tip_doc_generator")
        End If

        If GetParamValue("redactor_id") = "" Then
            redactor_id = "0"
        Else
            redactor_id = GetParamValue("redactor_id")
        End If

        If GetParamValue("id_stadiu_procesual") = "" Then
            id_stadiu_procesual = "0"
        Else
            id_stadiu_procesual = GetParamValue("id_stadiu_procesual")
        End If

        If GetParamValue("id_tip_document") = "" Then
            id_tip_document = "0"
        Else
            id_tip_document = GetParamValue("id_tip_document")
        End If

        If GetParamValue("id_tip_solutie") = "" Then
            id_tip_solutie = "0"
        Else
            id_tip_solutie = GetParamValue("id_tip_solutie")
        End If

        'daca nu se selecteaza nimic pentru id_tipobiect, ia valoarea numerica '0'
        If Len(GetParamValue("id_tipobiect")) = 0 Then
            Me.id_tipobiect = "0"
        Else
            Me.id_tipobiect = GetParamValue("id_tipobiect")
        End If
        'daca nu se selecteaza nimic pentru id_tipobiectsec, ia valoarea numerica '0'
        If Len(GetParamValue("id_tipobiectsec")) = 0 Then
            Me.id_tipobiectsec = "0"
        Else
            Me.id_tipobiectsec = GetParamValue("id_tipobiectsec")
        End If

        If Len(GetParamValue("id_tipnumaridentificare")) = 0 Then
            Me.id_tipnumaridentificare = "0"
        Else
            Me.id_tipnumaridentificare = GetParamValue("id_tipnumaridentificare")
        End If

        If Len(GetParamValue("id_tipnumaridentificare2")) = 0 Then
            Me.id_tipnumaridentificare2 = "0"
        Else
            Me.id_tipnumaridentificare2 = GetParamValue("id_tipnumaridentificare2")
        End If

        If Len(GetParamValue("id_categorie_caz")) = 0 Then
            Me.id_categorie_caz = "0"
        Else
            Me.id_categorie_caz = GetParamValue("id_categorie_caz")
        End If

        If Len(GetParamValue("dosar_src_id")) = 0 Then
            Me.dosar_src_id = "0"
        Else
            Me.dosar_src_id = GetParamValue("dosar_src_id")
        End If

        If Len(GetParamValue("document_src_id")) = 0 Then
            Me.document_src_id = "0"
        Else
            Me.document_src_id = GetParamValue("document_src_id")
        End If

        numar_identificare = GetParamValue("numar_identificare").Trim
        numar_identificare2 = GetParamValue("numar_identificare2").Trim

        ' Unlike the lists above, this one gets no "0" default here. On first load Page_Load
        ' replaces it with the session department, or with "0" in mode 1.
        id_departament_filter = GetParamValue("id_departament_filter")

        infractiune_txt = GetParamValue("infractiune_txt")
        tip_solutie_txt = GetParamValue("tip_solutie_txt")

        document_src_text = GetParamValue("document_src_text").Trim

        actiune = GetParamValue("actiune")

        obiect = GetParamValue("obiect").Trim
        nume_oc = GetParamValue("nume_oc")

        obiectsec = GetParamValue("obiectsec").Trim
        nume_ocSec = GetParamValue("nume_ocSec")

        ' GenerateSQL splits this value on ", " and ScrieCampuri looks for each flag digit in it
        ' with InStr.
        minori_arestati = GetParamValue("minori_arestati")

        nume_np = GetParamValue("nume_np")
        nume_np2 = GetParamValue("nume_np2")
        nume_src = GetParamValue("nume_src")

        ' Read last. Page_Load uses it right after this method returns to choose block or none for
        ' the advanced panel.
        cautare_avansata_ = GetParamValue("cautare_avansata_")
    End Sub

    ''' <summary>
    ''' Returneaza valoarea ca numar intreg pentru SQL, sau "0" daca nu este numar.
    ''' </summary>
    Private Function SqlNumber(ByVal value As Object) As String
        ' Turns any criterion into digits fit for the SQL text. The value is converted to a
        ' string, trimmed and parsed as a Long. For example " 12 " gives "12", while "abc", "3.5",
        ' "" or a null value (CStr gives "") give "0", as does a number too large for a Long.
        Dim number As Long
        If Long.TryParse(Trim(CStr(value)), number) Then Return number.ToString()
        Return "0"
    End Function

    ''' <summary>
    ''' Builds the full SELECT from sqlHeader plus the Filtru clauses gathered from the page fields
    ''' and a few text boxes. It is called by both GetNewGridData and GridDatabind. It also changes
    ''' fields: it clears the exact flags of empty criteria and turns minori_arestati into pipe
    ''' form, so the later render shows those values.
    ''' </summary>
    Private Function GenerateSQL() As String
        Dim sql As String = String.Empty
        ' The literal 'IsArchive'=0 is the exact text that ConvertSQLToArhiva swaps for
        ' 'IsArchive'=1.
        sqlHeader = "SELECT numar_chr, tipstadiuprocesual, id_dosar, id_departament, numar_national, data, tipstadiuprocesualobiectdosar, tipobiectdosar, obiect, obiectdosar, Year(data) as dosieryear, DepartamentNume, 'IsArchive'=0"
        sqlHeader = sqlHeader & " from v_Dosar_Creare WITH (NOLOCK) "

        ' Unless associated dossiers are wanted, each dossier is left-joined to the department of
        ' any parent it is associated with. The clause added near the end of this method uses the
        ' join to drop dossiers whose parent is in the same section.
        If Not chkAssociated.Checked Then
            sqlHeader = sqlHeader & "LEFT JOIN (SELECT DISTINCT DA.numar_national AS DA_numar_national, D.id_departament AS parent_id_departament FROM v_Dosar_Associated DA WITH (NOLOCK) JOIN [v_Dosar] D WITH (NOLOCK) ON D.numar_national = DA.ParentNumarNational) DA ON DA.DA_numar_national = numar_national"
        End If

        ' WHERE 1=1 lets every following filter start with " AND " whether or not any came before
        ' it.
        sqlHeader += " WHERE 1=1 "

        ' Filtru is emptied on each call so clauses from an earlier build are never repeated.
        Filtru = ""

        If id_departament_filter <> "0" Then
            sqlHeader = sqlHeader & " AND id_departament = " & SqlNumber(id_departament_filter) & " "
        End If

        ' A numeric entry is compared with the numar column through CDec, so "0012" becomes numar
        ' = 12. Any other text must equal numar_chr exactly, for example numar_chr = '123/2020'.
        ' Single quotes are doubled so the text stays inside the SQL literal.
        If Len(numar_contine) > 0 Then
            If IsNumeric(numar_contine) Then
                Filtru = Filtru & " AND numar = " & CDec(numar_contine).ToString(System.Globalization.CultureInfo.InvariantCulture)
            Else
                Filtru = Filtru & " AND numar_chr = '" & Replace(CType(numar_contine, String), "'", "''") & "'"
            End If
        End If

        ' A numeric unique number also matches on numar. Otherwise the text goes into LIKE with no
        ' % added, so it is an exact match unless the user types % or _ wildcards.
        If Len(numar_unic_contine) > 0 Then
            If IsNumeric(numar_unic_contine) Then
                Filtru = Filtru & " AND numar = " & CDec(numar_unic_contine).ToString(System.Globalization.CultureInfo.InvariantCulture)
            Else
                Filtru = Filtru & " AND numar_national LIKE '" & Replace(CType(numar_unic_contine, String), "'", "''") & "'"
            End If
        End If

        If id_stadiu_procesual <> "0" Then
            Filtru = Filtru & " AND id_tipstadiuprocesual=" & SqlNumber(id_stadiu_procesual)
        End If

        If id_categorie_caz <> "0" Then
            Filtru = Filtru & " AND id_tipcategoriecaz=" & SqlNumber(id_categorie_caz)
        End If

        ' With all three parts given and valid, the dossier date must equal that day. Style 103
        ' reads the string as dd/mm/yyyy, and convert(date, data) drops the time part. With only
        ' some parts, each is matched on its own: only year 2019 gives YEAR(data)=2019. An invalid
        ' full date shows a message and adds no date clause, and the query still runs.
        If (Len(data_dosar_ziua) > 0 And Len(data_dosar_luna) > 0 And Len(data_dosar_anul) > 0) Then
            If (VerifyDate(data_dosar_ziua, data_dosar_luna, data_dosar_anul)) Then
                Filtru = Filtru & " AND convert(date, data) = Convert(datetime, '" & SqlNumber(data_dosar_ziua) & "/" & SqlNumber(data_dosar_luna) & "/" & SqlNumber(data_dosar_anul) & "', 103)"
            Else
                mpMessage.ErrorMessage = "Data dosarului este incorectă."
            End If
        Else
            If (Len(data_dosar_ziua) > 0) Then Filtru = Filtru & " AND DAY(data)=" & SqlNumber(data_dosar_ziua)
            If (Len(data_dosar_luna) > 0) Then Filtru = Filtru & " AND MONTH(data)=" & SqlNumber(data_dosar_luna)
            If (Len(data_dosar_anul) > 0) Then Filtru = Filtru & " AND YEAR(data)=" & SqlNumber(data_dosar_anul)
        End If

        'Întocmirea filtrului si pentru textul actului normativ si continutul sesizarii
        If (txtLawTexts.Text.Length > 0) Then
            Filtru = Filtru & " AND texte_lege LIKE '%" & InlocSQL(txtLawTexts.Text) & "%'"
        End If

        If (txtContent.Text.Length > 0) Then
            Filtru = Filtru & " AND continut_sesizare LIKE '%" & InlocSQL(txtContent.Text) & "%'"
        End If

        If (txtKeyWords.Text.Length > 0) Then
            Filtru = Filtru & " AND cuvinte_cheie LIKE '%" & InlocSQL(txtKeyWords.Text) & "%'"
        End If

        ' The first party block runs when any name part, identification number or identification
        ' type is given. Each condition is added to temp.
        If (Len(nume_parte_in_dosar) > 0 Or Len(prenume_parte_in_dosar) > 0 Or Len(fathernume_parte_in_dosar) > 0 Or Len(Trim(numar_identificare)) > 0) Or id_tipnumaridentificare <> "0" Then
            temp = ""
            If Len(nume_parte_in_dosar) > 0 Then
                ' With the exact box ("on") the pattern has no surrounding %, so the whole value
                ' must match; otherwise it matches anywhere. The surname is tried against both
                ' pf_nume and nume.
                If nume_np = "on" Then
                    temp = temp & " AND (pf_nume LIKE '" & InlocSQL(nume_parte_in_dosar) & "' OR nume LIKE '" & InlocSQL(nume_parte_in_dosar) & "')"
                Else
                    temp = temp & " AND (pf_nume LIKE '%" & InlocSQL(nume_parte_in_dosar) & "%' OR nume LIKE '%" & InlocSQL(nume_parte_in_dosar) & "%')"
                End If
            End If
            If Len(prenume_parte_in_dosar) > 0 Then
                If nume_np = "on" Then
                    temp = temp & " AND pf_prenume LIKE '" & InlocSQL(prenume_parte_in_dosar) & "'"
                Else
                    temp = temp & " AND pf_prenume LIKE '%" & InlocSQL(prenume_parte_in_dosar) & "%'"
                End If
            End If
            If Len(fathernume_parte_in_dosar) > 0 Then
                If nume_np = "on" Then
                    temp = temp & " AND pf_initiala LIKE '" & InlocSQL(fathernume_parte_in_dosar) & "'"
                Else
                    temp = temp & " AND pf_initiala LIKE '%" & InlocSQL(fathernume_parte_in_dosar) & "%'"
                End If
            End If

            If Len(Trim(numar_identificare)) > 0 Then
                temp = temp & " AND numar_identificare = '" & InlocSQL(numar_identificare) & "'"
            End If
            If id_tipnumaridentificare <> "0" Then
                temp = temp & " AND id_tipnumaridentificare = " & SqlNumber(id_tipnumaridentificare)
            End If
            If Len(temp) > 0 Then
                ' All of this party's conditions sit in one subquery over the joined party rows.
                ' Name, identification number and type must therefore belong to the same party.
                Filtru = Filtru & " AND id_dosar IN (SELECT P.id_dosar FROM v_Parte P WITH (NOLOCK), v_Parte_detalii PD WITH (NOLOCK) WHERE P.id_parte = PD.id_parte "
                Filtru = Filtru & temp & ")"
            End If
        Else
            ' With no party criteria, the exact flag is cleared so its checkbox renders unchecked.
            nume_np = ""
        End If

        ' A separate subquery, so the second party may be a different person in the same dossier
        ' than the one matched by the first block.
        If (Len(nume_parte_in_dosar2) > 0 Or Len(prenume_parte_in_dosar2) > 0 Or Len(fathernume_parte_in_dosar2) > 0 Or Len(Trim(numar_identificare2)) > 0) Or id_tipnumaridentificare2 <> "0" Then
            temp = ""
            If Len(nume_parte_in_dosar2) > 0 Then
                If nume_np2 = "on" Then
                    temp = temp & " AND (pf_nume LIKE '" & InlocSQL(nume_parte_in_dosar2) & "' OR nume LIKE '" & InlocSQL(nume_parte_in_dosar2) & "')"
                Else
                    temp = temp & " AND (pf_nume LIKE '%" & InlocSQL(nume_parte_in_dosar2) & "%' OR nume LIKE '%" & InlocSQL(nume_parte_in_dosar2) & "%')"
                End If
            End If
            If Len(prenume_parte_in_dosar2) > 0 Then
                If nume_np2 = "on" Then
                    temp = temp & " AND pf_prenume LIKE '" & InlocSQL(prenume_parte_in_dosar2) & "'"
                Else
                    temp = temp & " AND pf_prenume LIKE '%" & InlocSQL(prenume_parte_in_dosar2) & "%'"
                End If
            End If
            If Len(fathernume_parte_in_dosar2) > 0 Then
                If nume_np2 = "on" Then
                    temp = temp & " AND pf_initiala LIKE '" & InlocSQL(fathernume_parte_in_dosar2) & "'"
                Else
                    temp = temp & " AND pf_initiala LIKE '%" & InlocSQL(fathernume_parte_in_dosar2) & "%'"
                End If
            End If

            If Len(Trim(numar_identificare2)) > 0 Then
                temp = temp & " AND numar_identificare = '" & InlocSQL(numar_identificare2) & "'"
            End If
            If id_tipnumaridentificare2 <> "0" Then
                temp = temp & " AND id_tipnumaridentificare = " & SqlNumber(id_tipnumaridentificare2)
            End If
            If Len(temp) > 0 Then
                Filtru = Filtru & " AND id_dosar IN (SELECT P.id_dosar FROM v_Parte P WITH (NOLOCK), v_Parte_detalii PD WITH (NOLOCK) WHERE P.id_parte = PD.id_parte "
                Filtru = Filtru & temp & ")"
            End If
        Else
            nume_np2 = ""
        End If

        'obiect principal
        If id_tipobiect <> "0" Then
            ' The object type matches only the dossier's principal object (principal=1).
            Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Dosar_Obiect WITH (NOLOCK) WHERE principal=1 and id_tipobiectdosar = " & SqlNumber(id_tipobiect) & ")"
        End If
        ' The object text is matched against the dossier's object columns and the object type name
        ' T.denumire, any of them being enough.
        If Len(obiect) > 0 Then
            temp = ""
            If nume_oc = "on" Then
                temp = temp & " obiect LIKE '" & InlocSQL(obiect) & "' OR obiectdosar LIKE '" & InlocSQL(obiect) & "' OR T.denumire LIKE '" & InlocSQL(obiect) & "' "
            Else
                temp = temp & " obiect LIKE '%" & InlocSQL(obiect) & "%' OR obiectdosar LIKE '%" & InlocSQL(obiect) & "%' OR T.denumire LIKE '%" & InlocSQL(obiect) & "%' "
            End If
            If Len(Trim(temp)) > 0 Then
                Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM [v_Dosar] AS D WITH (NOLOCK) LEFT OUTER JOIN N_TipObiectDosar AS T ON D.id_tipobiectdosar = T.id_tipobiectdosar WHERE " & temp & ")"
            End If
        Else
            nume_oc = ""
        End If

        'obiect secundar
        If id_tipobiectsec <> "0" Then
            ' The secondary object type matches only objects with principal=0.
            Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Dosar_Obiect WITH (NOLOCK) WHERE principal=0 and id_tipobiectdosar = " & SqlNumber(id_tipobiectsec) & ")"
        End If
        If Len(obiectsec) > 0 Then
            temp = ""
            If nume_ocSec = "on" Then
                temp = temp & " denumire LIKE '" & InlocSQL(obiectsec) & "' OR obiectdosar LIKE '" & InlocSQL(obiectsec) & "' OR T.denumire LIKE '" & InlocSQL(obiectsec) & "' "
            Else
                temp = temp & " denumire LIKE '%" & InlocSQL(obiectsec) & "%' OR obiectdosar LIKE '%" & InlocSQL(obiectsec) & "%' OR T.denumire LIKE '%" & InlocSQL(obiectsec) & "%' "
            End If
            If Len(Trim(temp)) > 0 Then
                ' The secondary text search is limited to non-principal objects. Its OR list is
                ' wrapped in parentheses so principal=0 applies to every alternative.
                Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Dosar_Obiect AS D WITH (NOLOCK) LEFT OUTER JOIN N_TipObiectDosar AS T ON D.id_tipobiectdosar = T.id_tipobiectdosar WHERE D.principal=0 AND (" & temp & "))"
            End If
        Else
            nume_ocSec = ""
        End If

        '// transform minorii arestati intr-o matrice pentru selectia ulterioara
        '// pentru a extrage si cei arestati pentru cazul in care sunt selectati cei arestati
        If Trim(minori_arestati) <> "" Then
            Dim results As Object = Split(minori_arestati, ", ")
            Dim upperBound As Object = UBound(results)
            For i As Integer = 0 To upperBound
                If i = 0 Then Filtru = Filtru & " AND ("
                Filtru = Filtru & "minori_arestati LIKE '%|" & Replace(CStr(results(i)), "'", "''") & "|%'"
                If (upperBound > 0 And i <> upperBound) Then Filtru = Filtru & " OR "
                If (i = upperBound) Then Filtru = Filtru & ") "
            Next
            ' After use the value is stored as "|1|3|". ScrieCampuri still finds each digit in
            ' this form with InStr.
            minori_arestati = "|" & Replace(minori_arestati, ", ", "|") & "|"
        End If

        ' When an included-dossier number is given, the institution, if chosen, is tested in the
        ' same subquery, so both must hold for one included dossier. An institution alone gets its
        ' own subquery.
        If Len(numar_dosar_inclus) > 0 Then
            Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Dosar_Inclus WITH (NOLOCK) WHERE numar = '" & Replace(CType(numar_dosar_inclus, String), "'", "''") & "'"
            If dosar_src_id <> "0" Then
                Filtru = Filtru & " AND id_institutie = " & SqlNumber(dosar_src_id)
            End If
            Filtru = Filtru & ")"
        Else
            If dosar_src_id <> "0" Then
                Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Dosar_Inclus WITH (NOLOCK) WHERE id_institutie = " & SqlNumber(dosar_src_id) & ")"
            End If
        End If


        ' Origin-document filter, split by whether a generator document type and a source
        ' institution are chosen. Source text is built by ConstruireFiltru when the exact box is
        ' "on", and otherwise matched with a contains LIKE on denumire.
        If id_tip_doc_generator <> "0" Then
            If (Len(document_src_id) > 0) And (document_src_id <> "0") Then
                If Len(document_src_text) > 0 Then
                    If nume_src = "on" Then
                        ' If ConstruireFiltru returns nothing, the clause falls back to type and
                        ' institution alone. In the branches without an institution, an empty
                        ' result adds no clause.
                        temp = ConstruireFiltru(document_src_text, "denumire")
                        If Len(temp) > 0 Then
                            Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document_Document_Flux_Extern WITH (NOLOCK) WHERE genereaza_dosar = 1 AND id_tipdocument = " & SqlNumber(id_tip_doc_generator) & " AND id_institutie = " & SqlNumber(document_src_id) & " AND " & temp & " )"
                        Else
                            Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document_Document_Flux_Extern WITH (NOLOCK) WHERE genereaza_dosar = 1 AND id_tipdocument = " & SqlNumber(id_tip_doc_generator) & " AND id_institutie = " & SqlNumber(document_src_id) & " )"
                        End If
                    Else
                        Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document_Document_Flux_Extern WITH (NOLOCK) WHERE genereaza_dosar = 1 AND id_tipdocument = " & SqlNumber(id_tip_doc_generator) & " AND id_institutie = " & SqlNumber(document_src_id) & " AND denumire LIKE '%" & Replace(CType(document_src_text, String), "'", "''") & "%' )"
                    End If
                Else
                    ' Without source text the exact flag is cleared, and only the type and
                    ' institution restrict the dossiers.
                    nume_src = ""
                    Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document_Document_Flux_Extern WITH (NOLOCK) WHERE genereaza_dosar = 1 AND id_tipdocument = " & SqlNumber(id_tip_doc_generator) & " AND id_institutie = " & SqlNumber(document_src_id) & ")"
                End If
            Else
                If Len(document_src_text) > 0 Then
                    If nume_src = "on" Then
                        temp = ConstruireFiltru(document_src_text, "denumire")
                        If Len(temp) > 0 Then
                            Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document_Document_Flux_Extern WITH (NOLOCK) WHERE genereaza_dosar = 1 AND id_tipdocument = " & SqlNumber(id_tip_doc_generator) & " AND " & temp & " )"
                        End If
                    Else
                        Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document_Document_Flux_Extern WITH (NOLOCK) WHERE genereaza_dosar = 1 AND id_tipdocument = " & SqlNumber(id_tip_doc_generator) & " AND denumire LIKE '%" & Replace(CType(document_src_text, String), "'", "''") & "%' )"
                    End If
                Else
                    nume_src = ""
                    Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document_Document_Flux_Extern NOLOCK WHERE genereaza_dosar = 1 AND id_tipdocument = " & SqlNumber(id_tip_doc_generator) & ")"
                End If

            End If
        Else
            If (Len(document_src_id) > 0) And (document_src_id <> "0") Then
                If Len(document_src_text) > 0 Then
                    If nume_src = "on" Then
                        temp = ConstruireFiltru(document_src_text, "denumire")
                        If Len(temp) > 0 Then
                            Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document_Document_Flux_Extern NOLOCK WHERE genereaza_dosar = 1 AND id_institutie = " & SqlNumber(document_src_id) & " AND " & temp & " )"
                        Else
                            Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document_Document_Flux_Extern NOLOCK WHERE genereaza_dosar = 1 AND id_institutie = " & SqlNumber(document_src_id) & " )"
                        End If
                    Else
                        Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document_Document_Flux_Extern NOLOCK WHERE genereaza_dosar = 1 AND id_institutie = " & SqlNumber(document_src_id) & " AND denumire LIKE '%" & Replace(CType(document_src_text, String), "'", "''") & "%' )"
                    End If
                Else
                    nume_src = ""
                    Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document_Document_Flux_Extern NOLOCK WHERE genereaza_dosar = 1 AND id_institutie = " & SqlNumber(document_src_id) & ")"
                End If
            Else
                If Len(document_src_text) > 0 Then
                    If nume_src = "on" Then
                        temp = ConstruireFiltru(document_src_text, "denumire")
                        If Len(temp) > 0 Then
                            Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document_Document_Flux_Extern NOLOCK WHERE genereaza_dosar = 1 AND " & temp & " )"
                        End If
                    Else
                        Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document_Document_Flux_Extern NOLOCK WHERE genereaza_dosar = 1 AND denumire LIKE '%" & Replace(CType(document_src_text, String), "'", "''") & "%' )"
                    End If
                Else
                    ' With no generator type, no institution and no text, no origin-document
                    ' clause is added.
                    nume_src = ""
                End If
            End If
        End If

        'filtru tip solutie
        If id_tip_solutie <> "0" Then
            ' Matches the dossier's final decision type, chosen in the tree list written by
            ' ScrieCampuri.
            Filtru = Filtru & " AND id_tipdecizie_finala=" & SqlNumber(id_tip_solutie)
        End If

        ' Same day/month/year logic as the dossier date, applied to data_solutionare.
        If (Len(data_sol_ziua) > 0 And Len(data_sol_luna) > 0 And Len(data_sol_anul) > 0) Then
            If VerifyDate(data_sol_ziua, data_sol_luna, data_sol_anul) Then
                Filtru = Filtru & " AND data_solutionare=convert(datetime, '" & SqlNumber(data_sol_ziua) & "/" & SqlNumber(data_sol_luna) & "/" & SqlNumber(data_sol_anul) & "', 103)"
            Else
                mpMessage.ErrorMessage = "Data dosarului este incorectă."
            End If
        Else
            If (Len(data_sol_ziua) > 0) Then Filtru = Filtru & " AND DAY(data_solutionare)=" & SqlNumber(data_sol_ziua)
            If (Len(data_sol_luna) > 0) Then Filtru = Filtru & " AND MONTH(data_solutionare)=" & SqlNumber(data_sol_luna)
            If (Len(data_sol_anul) > 0) Then Filtru = Filtru & " AND YEAR(data_solutionare)=" & SqlNumber(data_sol_anul)
        End If

        ' Each document criterion below is its own subquery. Number, type, redactor and keyword
        ' may therefore be met by different documents of the same dossier.
        If numar_document <> "" Then 'sau cauta dupa tip document in gen
            Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document WITH (NOLOCK) WHERE numar = '" & Replace(CType(numar_document, String), "'", "''") & "')"
        End If
        If id_tip_document <> "0" Then 'sau cauta dupa tip document in gen
            Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document WITH (NOLOCK) WHERE id_tipdocument = " & SqlNumber(id_tip_document) & ")"
        End If
        If redactor_id <> "0" Then 'sau cauta dupa tip document in gen
            Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document WITH (NOLOCK) WHERE RedactorID = " & SqlNumber(redactor_id) & ")"
        End If

        If Len(document_keyword) > 0 Then 'sau cauta dupa tip document in gen
            ' Full-text prefix search. For example, the keyword contract becomes the term
            ' "contract*", which matches words that begin with contract in document content.
            Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document WITH (NOLOCK) INNER JOIN CONTAINSTABLE([Document], [DocumentContent], '""" + Replace(CType(document_keyword, String), "'", "''") + "*""') AS ftiDocument ON ftiDocument.[KEY] = v_Document.id_document )"
        End If


        If Len(attachment_keyword) > 0 Then 'sau cauta dupa tip document in gen
            ' The same prefix search runs on attachment content, reaching the dossier through the
            ' attachment's document.
            Filtru = Filtru & " AND id_dosar IN (SELECT id_dosar FROM v_Document WITH (NOLOCK) INNER JOIN v_Attachment WITH (NOLOCK) ON v_Document.id_document = v_Attachment.DocumentId INNER JOIN CONTAINSTABLE([Attachment], [AttachmentContent], '""" + Replace(CType(attachment_keyword, String), "'", "''") + "*""') AS ftiAttachment ON ftiAttachment.[KEY] = v_Attachment.AttachmentId )"
        End If


        ' Drops dossiers that are associated to a parent in the same section. With a section
        ' filter of 5, a dossier whose parent is in section 5 is left out, while one whose parent
        ' is in section 7 stays. With no filter, the comparison is with the dossier's own section.
        If Not chkAssociated.Checked Then
            If id_departament_filter <> "0" Then
                Filtru = Filtru & " AND (DA.DA_numar_national IS NULL OR " & SqlNumber(id_departament_filter) & " <> DA.parent_id_departament) "
            Else
                Filtru = Filtru & " AND (DA.DA_numar_national IS NULL OR id_departament <> DA.parent_id_departament) "
            End If
        End If

        ' The prosecutor national number must match exactly, after trimming and quote doubling.
        If txtProsecutorNumarNational.Text.Length > 0 Then
            Filtru += String.Format(" AND id_dosar IN (SELECT id_dosar FROM v_ProsecutorDossiers WITH (NOLOCK) WHERE ProsecutorNumarNational = '{0}')", Replace(txtProsecutorNumarNational.Text.Trim, "'", "''"))
        End If

        sql = sqlHeader & Filtru
        ' The archive rewrite is applied to the finished text, so every view named above is
        ' renamed in one pass.
        If chbSearchArchive.Checked Then
            sql = ConvertSQLToArhiva(sql)
        End If
        Return sql
    End Function

    ''' <summary>
    ''' Points a finished query at the archive. The work is plain substring replacement: the
    ''' IsArchive marker and each live view, table and full-text alias get their archive names.
    ''' Because each name is replaced everywhere in the text, joins and column prefixes such as
    ''' v_Document.id_document are renamed together.
    ''' </summary>
    Private Function ConvertSQLToArhiva(ByVal sqlNormal As String) As String
        Dim sqlArhiva As String = String.Empty

        sqlNormal = sqlNormal.Replace("'IsArchive'=0", "'IsArchive'=1")
        sqlNormal = sqlNormal.Replace("v_Dosar_Creare", "v_Arhiva_Dosar_Cautare")
        sqlNormal = sqlNormal.Replace("v_Parte_Detalii", "v_Arhiva_Parte_Detalii")
        ' Every occurrence of v_Parte is renamed, including the start of the longer party-details
        ' view name as GenerateSQL writes it.
        sqlNormal = sqlNormal.Replace("v_Parte", "v_Arhiva_Parte")
        sqlNormal = sqlNormal.Replace("v_Dosar_Obiect", "v_Arhiva_Dosar_Obiect")
        sqlNormal = sqlNormal.Replace("v_Dosar_Inclus", "v_Arhiva_Dosar_Inclus")
        sqlNormal = sqlNormal.Replace("v_Document_Document_Flux_Extern", "v_Arhiva_Document_Document_Flux_Extern")
        sqlNormal = sqlNormal.Replace("v_Dosar_Associated", "v_Arhiva_Dosar_Associated")
        ' The brackets keep this from matching inside v_Dosar_Obiect, v_Dosar_Inclus or
        ' v_Dosar_Associated.
        sqlNormal = sqlNormal.Replace("[v_Dosar]", "[v_Arhiva_Dosar]")
        ' Runs after the flux view has been renamed. Its new name contains "a_Document", not
        ' "v_Document", so it is not renamed twice.
        sqlNormal = sqlNormal.Replace("v_Document", "v_Arhiva_Document")
        ' The brackets keep the [DocumentContent] column name unchanged.
        sqlNormal = sqlNormal.Replace("[Document]", "[Arhiva_Document]")
        sqlNormal = sqlNormal.Replace("ftiDocument", "ftiArhiva_Document")
        sqlNormal = sqlNormal.Replace("[Attachment]", "[Arhiva_Attachment]")
        sqlNormal = sqlNormal.Replace("v_Attachment", "v_Arhiva_Attachment")
        sqlNormal = sqlNormal.Replace("ftiAttachment", "ftiArhiva_Attachment")
        Return sqlNormal
    End Function


    ''' <summary>
    ''' Afiseaza rezultatele cautarii.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GridDatabind()
        Dim sql As String = GenerateSQL()
        Dim arhiva As DataSet

        If (chbSearchArchive.Checked) Then
            arhiva = New DataSet
            gvSearchResults.EmptyDataText = "Nu există inregistrări care să respecte condiţiile specificate."

            gb.GridState.SqlQuery = sql & " ORDER BY id_dosar DESC"
            gb.GridState.ConnectionString = ConnectionStringArchive
        Else
            gvSearchResults.EmptyDataText = "Nu există inregistrări care să respecte condiţiile specificate.<br/>Căutaţi şi în arhivă"

            gb.GridState.SqlQuery = sql & " ORDER BY id_dosar DESC"
            gb.GridState.ConnectionString = ConnectionString
        End If

        ' Empty results are shown with the mesajEroare style in both modes.
        gvSearchResults.EmptyDataRowStyle.CssClass = "mesajEroare"

    End Sub

    ''' <summary>
    ''' Returneaza valoarea selectata in dropdownlist-ul declarat pe pagina
    ''' </summary>
    ''' <returns></returns>
    Protected Function GetPenalCode() As Integer
        If (Request.Form.Get("cbPenalCode") IsNot Nothing) Then
            cbPenalCode.SelectedValue = Request.Form.Get("cbPenalCode")
        End If
        Dim penalCode As Integer = cbPenalCode.SelectedValue
        Return penalCode
    End Function

    ''' <summary>
    ''' Completeaza tipul de cod al derularii infractiunii.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub FillPenalCodeCombo()
        ' Value -1 means no code chosen, 0 is CPP and 1 is NCPP. ScrieCampuri relies on exactly
        ' these three values.
        Dim coll As New ListItemCollection()
        coll.Add(New ListItem("-- Alegeti --", "-1"))
        coll.Add(New ListItem("CPP", "0"))
        coll.Add(New ListItem("NCPP", "1"))

        cbPenalCode.DataTextField = "Text"
        cbPenalCode.DataValueField = "Value"
        cbPenalCode.DataSource = coll
        cbPenalCode.DataBind()
    End Sub
#End Region

    ''' <summary>
    ''' Filled by ScrieCampuri through the render delegate set in Page_Load.
    ''' </summary>
    Protected WithEvents phCampuri As Global.System.Web.UI.WebControls.PlaceHolder

    ' The search criteria, written at phCampuri as the lost markup wrote them inline (the lists write
    ' into the response).
    Private Sub ScrieCampuri(ByVal w As HtmlTextWriter, ByVal container As Control)
        Dim camp = Function(name As String, value As Object) "<input type=""text"" name=""" & name & """ value=""" & Inloc(value) & """ />"
        ' The box posts "on" when ticked and is rendered checked when the field already holds
        ' "on".
        Dim bifa = Function(name As String, value As Object, text As String) "<input type=""checkbox"" name=""" & name & """ value=""on""" & IIf(CStr(value) = "on", " checked", "") & " />" & text
        ' Gives three boxes named like data_dosar_ziua, _luna and _anul, the names LoadParams
        ' reads.
        Dim data = Function(name As String, z As Object, l As Object, a As Object) camp(name & "_ziua", z) & "/" & camp(name & "_luna", l) & "/" & camp(name & "_anul", a)
        Dim rand = Sub(titlu As String, html As String) w.Write("<tr><td>" & titlu & "</td><td>" & html & "</td></tr>" & vbLf)
        ' The row start and end are written around FillCombo, so the list lands inside the second
        ' cell.
        Dim lista = Sub(titlu As String, name As String, sql As String, sel As Object)
                        w.Write("<tr><td>" & titlu & "</td><td>") : combo.FillCombo(name, sql, sel) : w.Write("</td></tr>" & vbLf)
                    End Sub
        Const institutii As String = "SELECT id, nume FROM v_N_Institutie_InstantaParchetOrganCercetare ORDER BY nume"
        ' The hidden field makes Page_Load show the advanced panel after this form is posted.
        w.Write("<input type=""hidden"" name=""cautare_avansata_"" value=""1"" /><table>")
        rand("Număr dosar", camp("numar_contine", numar_contine))
        rand("Număr unic", camp("numar_unic_contine", numar_unic_contine))
        rand("Număr dosar inclus", camp("numar_dosar_inclus", numar_dosar_inclus))
        rand("Data dosarului", data("data_dosar", data_dosar_ziua, data_dosar_luna, data_dosar_anul))
        lista("Secţia (toate: nealeasă)", "id_departament_filter", "SELECT id_departament, nume FROM v_Departament ORDER BY nume", id_departament_filter)
        lista("Stadiu procesual", "id_stadiu_procesual", "SELECT id, nume FROM v_N_TipStadiuProcesual ORDER BY nume", id_stadiu_procesual)
        lista("Materie", "id_categorie_caz", "SELECT id, nume FROM v_N_TipCategorieCaz ORDER BY nume", id_categorie_caz)
        rand("Parte", camp("nume_parte_in_dosar", nume_parte_in_dosar) & camp("prenume_parte_in_dosar", prenume_parte_in_dosar) & camp("fathernume_parte_in_dosar", fathernume_parte_in_dosar) &
             bifa("nume_np", nume_np, "exact") & " număr de identificare " & camp("numar_identificare", numar_identificare))
        rand("Altă parte", camp("nume_parte_in_dosar2", nume_parte_in_dosar2) & camp("prenume_parte_in_dosar2", prenume_parte_in_dosar2) & camp("fathernume_parte_in_dosar2", fathernume_parte_in_dosar2) &
             bifa("nume_np2", nume_np2, "exact") & " număr de identificare " & camp("numar_identificare2", numar_identificare2))
        ' The objects of the penal code chosen (CPP: filtru1 1 or none, NCPP: above 1), as the other dossier pages list them.
        Dim obiecte As String = "SELECT id_tipobiectdosar, denumire FROM v_N_TipObiectDosar" & Choose(GetPenalCode() + 2, "", " WHERE ISNULL(filtru1, 1) = 1", " WHERE ISNULL(filtru1, 1) > 1") & " ORDER BY denumire"
        ' obiecte is built with Choose on GetPenalCode()+2. -1 picks the first, empty option and
        ' lists every object type; 0 picks filtru1 = 1, and 1 picks filtru1 > 1. Both object lists
        ' use it.
        lista("Obiect principal", "id_tipobiect", obiecte, id_tipobiect)
        rand("Obiect (text)", camp("obiect", obiect) & bifa("nume_oc", nume_oc, "exact"))
        lista("Obiect secundar", "id_tipobiectsec", obiecte, id_tipobiectsec)
        rand("Obiect secundar (text)", camp("obiectsec", obiectsec) & bifa("nume_ocSec", nume_ocSec, "exact"))
        w.Write("<tr><td>Dosar</td><td>")
        ' Four flag boxes share one name. Each is checked when InStr finds its digit in
        ' minori_arestati, which works for both the posted "1, 3" form and the "|1|3|" form.
        For Each m In {New String() {"1", "cu minori"}, New String() {"2", "cu arestaţi"}, New String() {"3", "de urmărire penală"}, New String() {"4", "camera preliminară"}}
            w.Write("<input type=""checkbox"" name=""minori_arestati"" value=""" & m(0) & """" & IIf(InStr(minori_arestati, m(0)) > 0, " checked", "") & " />" & m(1))
        Next
        w.Write("</td></tr>")
        lista("Instituţia dosarului inclus", "dosar_src_id", institutii, dosar_src_id)
        lista("Tipul documentului iniţial", "id_tip_doc_generator", "SELECT id, nume FROM v_N_TipDocument ORDER BY nume", id_tip_doc_generator)
        lista("Instituţia sursă", "document_src_id", institutii, document_src_id)
        rand("Sursa (text)", camp("document_src_text", document_src_text) & bifa("nume_src", nume_src, "exact"))
        w.Write("<tr><td>Soluţie</td><td>")
        ' The decision tree list is built for id_tip_solutie from v_N_TipDecizie. SqlNumber turns
        ' a missing choice into 0 before CInt. Create is called between the two writes of the
        ' cell.
        cmbt = New Combo_Tree_Dinamic(Me)
        cmbt.nume = "id_tip_solutie" : cmbt.tabela = "v_N_TipDecizie" : cmbt.valoare_cheie_selectata = CInt(SqlNumber(id_tip_solutie))
        cmbt.Create()
        w.Write("</td></tr>")
        rand("Data soluţiei", data("data_sol", data_sol_ziua, data_sol_luna, data_sol_anul))
        rand("Număr document", camp("numar_document", numar_document))
        lista("Tip document", "id_tip_document", "SELECT id, nume FROM v_N_TipDocument ORDER BY nume", id_tip_document)
        ' Each redactor is listed by surname and first name, with the personnel id as value.
        lista("Redactor", "redactor_id", "SELECT id_personal, nume + ' ' + prenume FROM v_Personal ORDER BY nume", redactor_id)
        rand("Cuvânt din documente", camp("document_keyword", document_keyword))
        rand("Cuvânt din ataşamente", camp("attachment_keyword", attachment_keyword))
        w.Write("</table>")
    End Sub

End Class
