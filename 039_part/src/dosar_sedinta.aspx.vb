Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.BusinessLogic.Utilities


Partial Public Class DosarSedinta
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Starts as the request's id_procuror parameter. On a first load it is replaced by the value
    ''' stored for this case and hearing, or by "0" when that value is NULL, and then used to
    ''' preselect cmbProcuror.
    ''' </summary>
    Private id_procuror As Object
    ''' <summary>
    ''' Used on every request to read the two configuration values that decide which
    ''' composition-edit page the button and table row lead to.
    ''' </summary>
    Private _masterCtrl As New MasterConfigController
    ''' <summary>
    ''' Configured department id, compared as a string with Session("id_departament").
    ''' </summary>
    Private id_dep_sesizare As String
    ''' <summary>
    ''' Configured case-stage id, compared as a string with the case's id_tipstadiuprocesual.
    ''' </summary>
    Private id_stadiu_sesizare As String

    ''' <summary>
    ''' The case's current stage id as text. It stays an empty string when the Dosar query returns
    ''' no row, and it is Protected so the markup can read it.
    ''' </summary>
    Protected stadiuproc_dosar As String

    ''' <summary>
    ''' Everything above the IsPostBack exit runs on every request, postbacks included. The queries
    ''' and data binding below it run only on the first request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Nr = New CNrDosar(Me)
        ' From here on, every unqualified sql call uses this local object. The stage lookup
        ' further down opens Me.sql instead.
        Dim sql As New CSQL_sql(Me)

        '' pregatire variabile  
        id_sedinta = GetParamValue(("id_sedinta"))
        id_procuror = GetParamValue(("id_procuror"))

        ' The case id comes from OutParam. It is stored in sessionParameters together with the
        ' hearing id, and Page_PreRender writes both into hidden fields so later postbacks carry
        ' them.
        id_dosar = Nr.OutParam
        Me.sessionParameters.id_dosar = id_dosar
        Me.sessionParameters.id_sedinta = id_sedinta

        ''pregatire elemente vizibile
        Dim showButtonAndSetHiddenFields As Boolean = Me.ControlVisibility(Me.GetCurrentPageName, "M") ' daca poate vedea acel div de modificare a procurorului
        btnModificaProcuror.Visible = showButtonAndSetHiddenFields
        btnModificaPresentaLaSedintaDJ.Visible = showButtonAndSetHiddenFields

        ' The solution panel depends on a separate "C" right.
        pnlSolutiaSedinteiDeJudecata.Visible = Me.ControlVisibility(Me.GetCurrentPageName, "C")

        ' These are read before the postback exit, so they are loaded on every request even though
        ' only the first-load branch compares them.
        Me.id_dep_sesizare = _masterCtrl.GetParameters("id_dep_sesizare_prealabila").Valoare_str
        Me.id_stadiu_sesizare = _masterCtrl.GetParameters("id_stadiu_sesizare_prealabila").Valoare_str

        ' Postbacks such as btnModificaProcuror_Click rely only on the fields set above this
        ' point.
        If Me.IsPostBack Then Exit Sub

        '' canalul de ok al sedintelor prezenta
        Me.btnModificaPresentaLaSedintaDJ.PostBackUrl = "~/dosar_sedinta_prezenta.aspx"

        ''verificare denumire buton modifica si legatura
        Me.sql = New CSQL(Me.Page)
        ' This query runs on Me.sql, not on the local sql object. Its result is used only to pick
        ' the edit page below.
        Me.sql.OpenX(String.Format("select id_tipstadiuprocesual from Dosar where id_dosar = {0}", id_dosar))
        stadiuproc_dosar = ""
        If Not Me.sql.EOF Then
            stadiuproc_dosar = Me.sql.Da("id_tipstadiuprocesual").ToString
        End If
        ' The sesizare variant of the page is chosen only when all three checks hold: the current
        ' institution is "1", the case stage equals the configured stage, and the session
        ' department equals the configured department. Any mismatch selects the standard page.
        If Me.Session("id_institutie_curenta").ToString = "1" AndAlso stadiuproc_dosar = id_stadiu_sesizare AndAlso Me.Session("id_departament").ToString = id_dep_sesizare Then
            btnModificaComponentaCompletuluiDJ.PostBackUrl = "~/dosar_complet_modifica_sesizare.aspx"
            ' The table row posts through the client-side submitform function to the same page as
            ' the button, so the row and the button lead to the same place.
            trModificaComponentaComplet.Attributes.Add("onclick", "submitform('dosar_complet_modifica_sesizare.aspx');")
        Else
            btnModificaComponentaCompletuluiDJ.PostBackUrl = "~/dosar_complet_modifica.aspx"
            trModificaComponentaComplet.Attributes.Add("onclick", "submitform('dosar_complet_modifica.aspx');")
        End If


        Dim idSedinta As Long
        ' The hearing id must parse as a Long. A missing or non-numeric value (Convert.ToString
        ' turns Nothing into "") shows an error and stops before any query uses it, although the
        ' raw value has already been stored in sessionParameters.
        If Not Long.TryParse(Convert.ToString(id_sedinta), idSedinta) Then
            Me.WcMessagePlaceholder1.ErrorMessage = "Şedinţa de judecată indicată nu este validă."
            Exit Sub
        End If

        '' luam id_procuror
        sql.OpenX("SELECT id_procuror FROM v_Sedinta_Dosar NOLOCK " & _
                   "WHERE id_sedinta = " & idSedinta & " AND id_dosar = " & id_dosar)
        ' If no case-hearing row matches, the page stops here, so the counts, lists and dropdown
        ' are not bound.
        If sql.EOF Then
            Me.WcMessagePlaceholder1.ErrorMessage = "Pentru acest dosar şi pentru această şedinţă de judecată nu există o înregistrare în tabela SED_X_DOS."
            Exit Sub
        Else
            If sql.Da("id_procuror") IsNot System.DBNull.Value Then
                id_procuror = sql.Da("id_procuror")
            Else
                ' "0" is used for a NULL prosecutor so that the dropdown selection below always
                ' receives a value.
                id_procuror = "0"
            End If
        End If

        '' luam data sedintei
        sql.OpenX("SELECT data, id_complet FROM v_Sedinta WHERE id_sedinta = " & idSedinta)
        If Not sql.EOF Then
            Me.lblDataSedinta.Text = Date2String(sql.Da("data"))
            ' The print link passes the hearing date as the already formatted label text, not as
            ' the raw database value.
            Me.hlListaSedintei.NavigateUrl = "sedinta_lista_print2.aspx?id_sedinta=" & idSedinta & "&id_complet=" & sql.Da("id_complet") & "&date=" & Me.lblDataSedinta.Text
            Me.hlRezultatSedinta.NavigateUrl = "dosar_sedinta_rezultat.aspx?id_dosar=" & id_dosar & "&id_sedinta=" & idSedinta
        Else
            ' When the hearing is missing, the label shows "-1" and both hyperlinks keep no URL.
            Me.lblDataSedinta.Text = "-1"
        End If

        '' luam numarul dosarului
        sql.OpenX("SELECT numar_national " & _
                   " FROM v_Dosar WITH(NOLOCK) WHERE id_dosar = " & id_dosar & _
                   " AND id_departament = " & Me.Session("id_departament"))
        ' The case number is filtered by the session department. For another department's case the
        ' link text becomes "-1", but the details URL is still built.
        If Not sql.EOF Then
            Me.hyperLinkDosarul.Text = Inloc(sql.Da("numar_national"))
        Else
            Me.hyperLinkDosarul.Text = "-1"
        End If
        Me.hyperLinkDosarul.NavigateUrl = "dosar_detalii.aspx?id_dosar=" & id_dosar.ToString

        '' daca nu mai exista acte pentru de solutie, avem voie sa modificam compunerea completului

        sql.OpenX("SELECT COUNT(id_tipdocument) AS nr FROM v_Sedinta_Dosar_Document_Informatii_Complete NOLOCK" & _
                   " WHERE id_dosar = " & id_dosar & _
                   " AND id_sedinta = " & idSedinta & _
                   " AND filtru4 LIKE '%|INCHEIERE|%'")
        ' The composition can be edited only while no document whose filtru4 contains |INCHEIERE|
        ' exists for this case and hearing, and the user has the "M" right. For example, a count
        ' of 1 hides the button even for editors.
        If sql.Da("nr") = 0 And Me.ControlVisibility(Me.GetCurrentPageName, "M") Then
            Me.btnModificaComponentaCompletuluiDJ.Visible = True
        Else
            Me.btnModificaComponentaCompletuluiDJ.Visible = False
        End If

        ''pregatire componenta completului 
        sql.OpenX("SELECT presedinte, nume + ' ' + prenume as nume , functie FROM v_Sedinta_Dosar_Componenta_Informatii_Complete NOLOCK" & _
                   " WHERE id_sedinta = " & idSedinta & _
                   " AND id_dosar = " & id_dosar & _
                   " ORDER BY ordine")

        ' Holds one ComponentaCompletului per member, in the order given by the query's ORDER BY
        ' ordine, and is bound to the repeater.
        Dim listaMembriiComplet As New System.Collections.ArrayList
        Dim componentaUnuiMembru As ComponentaCompletului
        Dim titluMembru As String

        While Not sql.EOF
            titluMembru = String.Empty
            ' Only the presiding member gets a title. All other members keep an empty Title.
            If sql.Da("presedinte") Then titluMembru = "Preşedinte"
            componentaUnuiMembru = New ComponentaCompletului( _
                            Inloc(sql.Da("nume")), _
                            sql.Da("functie"), _
                            titluMembru)


            listaMembriiComplet.Add(componentaUnuiMembru)
            sql.MoveNext()
        End While

        ''leg la repecater
        repComponentaCompletului.DataSource = listaMembriiComplet
        repComponentaCompletului.DataBind()

        ''luam daca exista si procuror 
        sql.OpenX("SELECT id_participant, nume FROM v_ParticipantCuTip WHERE id_dosar = " & id_dosar & " AND tipparticipant like '%procuror%'")
        ' The dropdown is filled only when at least one case participant's type contains
        ' "procuror". It is bound to the full dataset of that same query.
        If Not sql.EOF Then  ''daca exista procuror 
            cmbProcuror.DataTextField = "nume"
            cmbProcuror.DataValueField = "id_participant"
            cmbProcuror.DataSource = sql.GetDataSet
            cmbProcuror.DataBind()
            Utilities.SetItemAlegati(cmbProcuror)

            ' The preselected value must match one of the bound items, because a DropDownList
            ' rejects a SelectedValue that is not among its items after binding.
            cmbProcuror.SelectedValue = id_procuror

            tdProcuror.Visible = True
        Else
            ' With no prosecutor participant, the whole prosecutor cell is hidden and the dropdown
            ' stays unbound.
            tdProcuror.Visible = False
        End If

        ''luam numar parti in dosar 
        sql.OpenX("SELECT COUNT(id_parte) AS nr FROM v_Parte NOLOCK WHERE id_dosar = " & id_dosar)
        tdCountPartiInDosar.InnerText = sql.Da("nr")


        ''luam numar parti prezente la sedinta 
        sql.OpenX("SELECT COUNT(id_parte) AS nr FROM v_Prezenta NOLOCK" & _
                   " WHERE fizic_prezent = 1" & _
                   " AND id_dosar = " & id_dosar & _
                   " AND id_sedinta = " & idSedinta)
        ' This count and the one below run the same filter on v_Prezenta. They differ only in the
        ' counted column, and COUNT skips NULLs, so each counts the present rows where its own id
        ' column is filled.
        tdCountCarePrezente.InnerText = sql.Da("nr")


        ''luam numar participanti in dosar 
        sql.OpenX("SELECT COUNT(id_participant) AS nr FROM v_Participant NOLOCK WHERE id_dosar = " & id_dosar)
        tdCountParticipantiInDosar.InnerText = sql.Da("nr")

        ''luam numar participanti prezenti la sedinta 
        sql.OpenX("SELECT COUNT(id_participant) AS nr FROM v_Prezenta NOLOCK" & _
                   " WHERE fizic_prezent = 1" & _
                   " AND id_dosar = " & id_dosar & _
                   " AND id_sedinta = " & idSedinta)
        tdCountCarePrezenti.InnerText = sql.Da("nr")

        ''luam solutia sedintei de judecata
        sql.OpenX("SELECT tipdecizie_calea_completa, solutie_sumar FROM v_Sedinta_Dosar_Informatii_Complete NOLOCK " & _
                  "WHERE id_sedinta = " & idSedinta & _
                   " AND id_dosar = " & id_dosar)
        ' A NULL decision path is shown as "-". Otherwise every occurrence of "Soluţionat-" is
        ' removed, so "Soluţionat-X" is shown as "X".
        If Me.IsNull(sql.Da("tipdecizie_calea_completa")) Then
            tdSolutiaField.InnerText = "-"
        Else
            tdSolutiaField.InnerText = Replace(sql.Da("tipdecizie_calea_completa"), "Soluţionat-", "")
        End If
        tdSolutiaPeScurt.InnerText = sql.Da("solutie_sumar")

        ''luam data pronuntarii
        sql.OpenX("SELECT  data_pronuntare FROM v_Sedinta_Dosar NOLOCK WHERE id_dosar = " & id_dosar & _
                  " AND id_sedinta = " & idSedinta)
        ' A missing pronouncement date is written as &nbsp; through InnerHtml, so the cell is not
        ' left empty.
        If Not Me.IsNull(sql.Da("data_pronuntare")) Then
            tdSolutieDataPronuntarii.InnerText = Date2String(sql.Da("data_pronuntare"))
        Else
            tdSolutieDataPronuntarii.InnerHtml = "&nbsp;"
        End If

        '' documente de solutionare
        sql.OpenX("SELECT numar, numar_full, data, tipdocument, inchis, data_redactare, nume_personal_redactare + ' ' + prenume_personal_redactare as nume_redactor " & _
                   "FROM v_Sedinta_Dosar_Document_Informatii_Complete NOLOCK " & _
                   "WHERE  id_dosar = " & id_dosar & _
                   " AND id_sedinta = " & idSedinta & _
                   " AND filtru4 LIKE '%|INCHEIERE|%'" & _
                   " AND IsDocumentTransferred = 0 ")

        Dim listaDocumenteDeSolutionare As New System.Collections.ArrayList
        Dim documentSolutionare As DocumentDeSolutionare
        While Not sql.EOF
            ' Every field starts as the string "&nbsp;" and is overwritten only where its column
            ' is not null.
            documentSolutionare = New DocumentDeSolutionare("&nbsp;", "&nbsp;", "&nbsp;", "&nbsp;", "&nbsp;")

            If Not Me.IsNull(sql.Da("tipdocument")) Then
                documentSolutionare.DocumentDeSolutionare = Inloc(sql.Da("tipdocument"))
            End If

            If Not Me.IsNull(sql.Da("numar_full")) Then
                documentSolutionare.Numar = Inloc(sql.Da("numar_full"))
            End If

            If Not Me.IsNull(sql.Da("data")) Then
                documentSolutionare.DataDocument = Date2String(sql.Da("data"))
            End If


            ' The null check runs on the Inloc result of the combined redactor name, not on the
            ' raw column.
            If Not Me.IsNull(Inloc(sql.Da("nume_redactor"))) Then
                documentSolutionare.RedactatDe = Inloc(sql.Da("nume_redactor"))
            End If

            If Not Me.IsNull(sql.Da("data_redactare")) Then
                documentSolutionare.DataRedactarii = Date2String(sql.Da("data_redactare"))
            End If

            listaDocumenteDeSolutionare.Add(documentSolutionare)
            sql.MoveNext()
        End While
        repDocumentDeSolutionare.DataSource = listaDocumenteDeSolutionare
        repDocumentDeSolutionare.DataBind()

    End Sub

    ''' <summary>
    ''' Runs on postback, using id_sedinta and id_dosar reloaded at the top of Page_Load. A
    ''' selection that Utilities.HasValue rejects is sent as NULL, which clears the prosecutor for
    ''' this case and hearing.
    ''' </summary>
    Protected Sub btnModificaProcuror_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModificaProcuror.Click
        '' salvam procuror
        Dim id_procuror_nou As Object = Me.cmbProcuror.SelectedValue
        Dim spModificaProcuror As New CStoredProcSQL

        With spModificaProcuror
            .ProcedureName = "Sedinta_Dosar_Procuror_Modifica"
            .AddRetVal()
            .AddBigInt("id_sedinta", id_sedinta)
            .AddBigInt("id_dosar", id_dosar)
            If Not Utilities.HasValue(id_procuror_nou, True) Then
                .AddBigInt("id_procuror", DBNull.Value)
            Else
                .AddBigInt("id_procuror", id_procuror_nou)
            End If
            .Run()

            ' Any non-zero return value from the stored procedure is reported as a failure.
            If .Param("RetVal") <> 0 Then
                Me.WcMessagePlaceholder1.ErrorMessage = "Nu s-a putut aloca procuror la acest dosar pentru acest termen de judecată.'"
            Else
                ' A successful clear shows no message. Only a successful assignment of a real
                ' value shows one.
                If Utilities.HasValue(id_procuror_nou, True) Then Me.WcMessagePlaceholder1.SuccesfulMessage = "Alocarea procurorului efectuată cu succes."
            End If

        End With
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim hiddenParams As New clHiddenParametersList()
        ' The list is reset before adding, so the output contains only these three fields.
        hiddenParams.resetList()
        hiddenParams.add("actiune", "")
        hiddenParams.add("id_sedinta", sessionParameters.id_sedinta)
        hiddenParams.add("id_dosar", sessionParameters.id_dosar)

        ' PreRender runs after the event handlers, so every response, postbacks included, carries
        ' actiune (empty), id_sedinta and id_dosar in hidden fields.
        divHiddenFields.InnerHtml = hiddenParams.getHtmlHiddenFields
    End Sub

    ''' <summary>
    ''' A plain row object for the composition repeater. Title is either "Preşedinte" or empty.
    ''' </summary>
    Protected Class ComponentaCompletului
        Public Sub New()
        End Sub
        Public Sub New(ByVal sNume As String, ByVal sFunctie As String, ByVal sTitle As String)
            Nume = sNume
            Functie = sFunctie
            Title = sTitle
        End Sub
        Public Property Nume As String
        Public Property Functie As String
        Public Property Title As String

    End Class

    ''' <summary>
    ''' Holds display-ready strings for one decision document. Page_Load fills every field with
    ''' "&amp;nbsp;" and overwrites only the fields whose columns have values.
    ''' </summary>
    Protected Class DocumentDeSolutionare
        Public Sub New()
        End Sub
        Public Sub New(ByVal sDocumentDeSolutionare As String, ByVal sNumar As String, ByVal sDataDocument As String, ByVal sRedactatDe As String, ByVal sDataRedactarii As String)
            DocumentDeSolutionare = sDocumentDeSolutionare
            Numar = sNumar
            DataDocument = sDataDocument
            RedactatDe = sRedactatDe
            DataRedactarii = sDataRedactarii
        End Sub
        Public Property DocumentDeSolutionare As String
        Public Property Numar As String
        Public Property DataDocument As String
        Public Property RedactatDe As String
        Public Property DataRedactarii As String

    End Class
End Class
