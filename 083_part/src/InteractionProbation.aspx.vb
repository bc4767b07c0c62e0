' Lets a user send evaluation requests for a party in a court case to a probation office, and
' tracks the requests already sent. On the first load the page fills the probation office and
' party combos, the request date, the case objects and a grid of the case's earlier requests. When
' a party is picked or a grid row is chosen, GetDataForEvaluationReport builds a four-table
' DataSet from the database and the current form controls, and BindInfoData shows it. The submit
' button checks the form, rebuilds that DataSet, hands it to InitiateDataTransfer, saves the
' request through EvaluationRequestInsert and redirects back to the page. A RenewRequest row
' command sends a synchronous renewal and stores its result through
' EvaluationRequestRenewalUpdate.
Imports ECRIS.Court.BusinessLogic
Imports System.Text
Imports System.IO
Imports System.Web.UI.WebControls
Imports EcrisControl
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

''' <summary>
''' Every handler depends on _id_dosar, which Page_Load sets on each request, GET or postback,
''' before any control event runs.
''' </summary>
Public Class InteractionProbation
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Control fields tied by name to the controls in the page markup. WithEvents lets the Handles
    ''' clauses below attach to their events.
    ''' </summary>
    Protected WithEvents divTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents WcAltNrDosar1 As Global._controls_wcAltNrDosar
    Protected WithEvents WcFMenu1 As Global._controls_wcFMenu
    Protected WithEvents WcMessagePlaceholder1 As Global._controls_wcMessagePlaceholder
    Protected WithEvents lblParte As Global.System.Web.UI.WebControls.Label
    Protected WithEvents WcComboParte As Global._controls_wcCombo
    Protected WithEvents lblTemeiulCererii As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlTemeiulCererii As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblProbationOffice As Global.System.Web.UI.WebControls.Label
    Protected WithEvents WcComboProbationOffice As Global._controls_wcCombo
    Protected WithEvents lblObiectulCererii As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtObiectulCererii As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblDateOfRequest As Global.System.Web.UI.WebControls.Label
    Protected WithEvents WcDateOfRequest As Global._controls_wcDateInput
    Protected WithEvents lblAttachAdresa As Global.System.Web.UI.WebControls.Label
    Protected WithEvents WcComboAttachAdresa As Global._controls_wcCombo
    Protected WithEvents tdPrimaryObiect As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdSecondaryObiects As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdDetentionPlace As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdParteName As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdPlaceOfBirth As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdParteSurname As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdDateOfBirth As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdAddress As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdCNP As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdInitiator As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdDateOfRequest As Global.System.Web.UI.HtmlControls.HtmlTableCell
    ''' <summary>
    ''' The submit button. Its Click handler checks the form and sends a new evaluation request.
    ''' </summary>
    Protected WithEvents btnFiltreaza As Global.ECRIS.Court.Controls.CourtButton
    Protected WithEvents tdDateOfResponse As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdModalitateSolutionare As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdSolutieIntermediara As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdNotes As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdSecondaryProbationServices As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents hypReferatDeEvaluare As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents Td1 As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tblReferatDeEvaluare As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents CourtsGridView1 As Global.EcrisControl.CourtsGridView

    ''' <summary>
    ''' Case id as text, reset from Nr.OutParam on each load. It is both joined into SQL strings and
    ''' parsed with Long.Parse or CLng, so it must hold a whole number.
    ''' </summary>
    Private _id_dosar As String = String.Empty
    ''' <summary>
    ''' National case number, looked up on each load. It is used in the title link and copied into
    ''' the numar_national column of the request data.
    ''' </summary>
    Private _numar_national As String = String.Empty

    ''' <summary>
    ''' Typed accessor that casts the request's Profile to DefaultProfile.
    ''' </summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Typed accessor that casts the running application object to the global_asax class.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Operatii la load pagina
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Initializeaza un user control reutilizabil pentru gestionarea numarului de dosar afisat
        Nr = New CNrDosar(Me)

        ' Preia numarul dosarului selectat
        _id_dosar = Nr.OutParam
        ' Long.Parse throws before anything is rendered if OutParam is not a whole number.
        _numar_national = Utilities.GetDossieById(Long.Parse(_id_dosar)).Numar_national

        ' Completeaza zona de titlu, cu date specifice dosarului
        divTitle.InnerHtml = Resources.GlobalResources.Interaction_with_Probation_offices & _
            "&nbsp;<a href=""" & "dosar_detalii.aspx?id_dosar=" & _id_dosar.ToString & """>" & _
            _numar_national & "</a>"

        ' Runs on every request. ASP.NET raises control events such as the button click and row
        ' commands after Page_Load, so whatever those handlers set on labels comes after this
        ' reset.
        Utilities.ResetLabels(Me)

        ' Combos, grid and cells are filled only on the first GET. On postbacks they keep their
        ' contents through view state.
        If Not Page.IsPostBack Then

            WcComboProbationOffice.ActiveColumnIsPresent = False
            WcComboProbationOffice.AddDefaultItem = True
            ' Each office item has the value "id|appserver" (for example "12|" followed by that
            ' office's ECRIS_appserver text) and the office name as its text. Later code splits or
            ' prefix-matches on the "|", and treats "0" as no selection.
            WcComboProbationOffice.BindWithSql("SELECT convert(varchar(10),id) + '|' + ECRIS_appserver, nume FROM v_N_Institutie_Probation", Nothing)

            Dim sqlSelectPerson As New System.Text.StringBuilder
            sqlSelectPerson.Append("select distinct ")
            sqlSelectPerson.Append("	id_parte, nume + ' - ' + tipparteindosar as ParteNume ")
            sqlSelectPerson.Append("from v_Parte_Adresa_Informatii_Complete ")
            sqlSelectPerson.Append("where id_tiporganizatieparte = 1 ")
            ' Lists only parties with organisation type 1 in this case. DISTINCT keeps one entry
            ' per id and name pair, even when a party has several address rows in the view.
            sqlSelectPerson.Append("and id_dosar = " & _id_dosar & " ")

            ' AutoPostBack makes a party choice post back at once, which raises
            ' WcComboParte_SelectedIndexChanged.
            WcComboParte.combo.AutoPostBack = True
            WcComboParte.AddDefaultItem = True
            WcComboParte.BindWithSql(sqlSelectPerson.ToString, Nothing)

            ' Defaults the request date to now. GetRequestDate falls back to now as well when the
            ' input is invalid.
            WcDateOfRequest.dDate = Now()

            ' Afiseaza obiectul primar si obiectele cauzei
            Dim dsObjects As New DataSet("dsObjects")
            ' getDosarObjects sorts principal objects first. So row 0 is the primary object and
            ' rows 1 onward are the others.
            getDosarObjects(CLng(_id_dosar), dsObjects)
            If dsObjects.Tables(0).Rows.Count > 0 Then
                ' With no object rows, both cells keep their markup content.
                tdPrimaryObiect.InnerHtml = dsObjects.Tables(0).Rows(0).Item("object")
            End If
            If dsObjects.Tables(0).Rows.Count > 1 Then
                Dim strSecondaryObjects As String = String.Empty
                ' Builds one "- name<br />" line per secondary object. Three rows give two lines,
                ' for rows 1 and 2.
                For i As Integer = 1 To dsObjects.Tables(0).Rows.Count - 1
                    strSecondaryObjects += "- " + dsObjects.Tables(0).Rows(i).Item("object") + "<br />"
                Next
                tdSecondaryObiects.InnerHtml = strSecondaryObjects
            End If

            ' Aduce datele din grid
            GridDatabind()
        End If
    End Sub

    ''' <summary>
    ''' Clears the request fields (date, office, basis, object text) whenever the party changes, so
    ''' values from a previous party are not reused.
    ''' </summary>
    Protected Sub WcComboParte_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WcComboParte.SelectedIndexChanged
        WcDateOfRequest.dDate = Now()
        WcComboProbationOffice.combo.SelectedValue = "0"
        ddlTemeiulCererii.SelectedValue = "0"
        txtObiectulCererii.Text = ""
        Dim ds As New DataSet
        ' SelectedValue is a string compared with a number, so VB converts it. The default item
        ' "0" skips the loading block.
        If WcComboParte.combo.SelectedValue > 0 Then
            ' Date despre persoana juridica initiatoare
            Dim id_parte As Long = Long.Parse(WcComboParte.combo.SelectedValue)
            WcComboProbationOffice.combo.SelectedValue = "0"

            ' Incarca lista atasamentelor disponibile
            Dim dc As New DocumentController
            WcComboAttachAdresa.combo.Items.Clear()
            WcComboAttachAdresa.AddDefaultItem = True
            ' Rebinds the attachment list for the chosen party, keeping a default item at the top.
            ' GetDataForEvaluationReport reads this combo's selection.
            WcComboAttachAdresa.BindWithDataSet(GetDocumentListForAttachment(_id_dosar, id_parte), Nothing, "id_document", "DocumentName", Nothing)

            ' Preiau si afisez datele de evaluare
            ds = GetDataForEvaluationReport(WcComboParte.combo.SelectedValue, _id_dosar)
            ' Only fills the display cells. Nothing is sent or saved here.
            BindInfoData(ds)
        End If
        ' Hides the saved-request panel, since no grid row is selected.
        ' BindEvaluationRequestDetails shows it again.
        tblReferatDeEvaluare.Visible = False
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order, and the first failure sets the message and its label and stops:
    ''' party, office, basis, then object text. The object text must have at least 2 characters
    ''' after trimming, so "a " (1 character) is refused.
    ''' </summary>
    Protected Sub btnFiltreaza_Click(sender As Object, e As EventArgs) Handles btnFiltreaza.Click
        If WcComboParte.combo.SelectedValue = 0 Then
            WcMessagePlaceholder1.ErrorMessage = " Selectaţi o parte!"
            WcMessagePlaceholder1.ErrorLabel = Me.lblParte
            Exit Sub
        ElseIf WcComboProbationOffice.combo.SelectedValue.Equals("0") Then
            WcMessagePlaceholder1.ErrorMessage = "Vă rugăm să specificaţi Biroul de Probaţiune destinaţie!"
            WcMessagePlaceholder1.ErrorLabel = Me.lblProbationOffice
            Exit Sub
        ElseIf ddlTemeiulCererii.SelectedValue.Equals("0") Then
            WcMessagePlaceholder1.ErrorMessage = "Vă rugăm să specificaţi temeiul cererii!"
            WcMessagePlaceholder1.ErrorLabel = Me.lblTemeiulCererii
            Exit Sub
        ElseIf txtObiectulCererii.Text.Trim.Length < 2 Then
            WcMessagePlaceholder1.ErrorMessage = "Vă rugăm să specificaţi obiectul cererii"
            WcMessagePlaceholder1.ErrorLabel = Me.lblObiectulCererii
            Exit Sub
        ElseIf WcComboParte.combo.SelectedValue > 0 And Not WcComboProbationOffice.combo.SelectedValue.Equals("0") Then
            '*************************************************************************************************
            ' Dosarul a fost selectat, incercam sa transmitem cererea spre biroul de probatiune
            '*************************************************************************************************

            ' Parte: Inputul
            Dim id_parte As Long = CLng(WcComboParte.combo.SelectedValue)

            ' Validam data completata manual
            If Not WcDateOfRequest.isValidStrict Then
                ' A date typed in the wrong form stops the send here. Without this check,
                ' GetRequestDate would silently replace it with now.
                WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Date_is_not_specified_correctly
                WcMessagePlaceholder1.ErrorLabel = lblDateOfRequest
                Exit Sub
            End If

            Dim ds As DataSet
            ' Rebuilt from the form controls at click time. So the attachment, basis, object text
            ' and date that get sent are the ones on screen now.
            ds = GetDataForEvaluationReport(WcComboParte.combo.SelectedValue, _id_dosar)

            ' Initiem transferul cererii prin intermediul DataTransferService
            Dim RequestGUID As Guid = InitiateDataTransfer.ToTargetDestination(ds, "Court->Probation:EvaluationRequest:", _
                CStr(CInt(ds.Tables("dtInfoAboutProbationOffice").Rows(0).Item("probation_office_id"))))

            ' Inregistram detaliile cererii curente
            Dim sqlParameters() As SqlParameter = {New SqlParameter("@return_value", SqlDbType.Int, 4, ParameterDirection.ReturnValue, False, 0, 0, String.Empty, DataRowVersion.Default, 0), _
                New SqlParameter("@RequestGUID", SqlDbType.UniqueIdentifier), _
                New SqlParameter("@ProbationOfficeID", SqlDbType.Int), _
                New SqlParameter("@ProbationOfficeNume", SqlDbType.VarChar, 200), _
                New SqlParameter("@ParteID", SqlDbType.BigInt), _
                New SqlParameter("@DosarID", SqlDbType.BigInt), _
                New SqlParameter("@AttachedAdresaID", SqlDbType.BigInt), _
                New SqlParameter("@ParteNume", SqlDbType.VarChar, 100), _
                New SqlParameter("@PartePrenume", SqlDbType.VarChar, 100), _
                New SqlParameter("@Gender", SqlDbType.Int), _
                New SqlParameter("@TemeiulCererii", SqlDbType.Int), _
                New SqlParameter("@ObiectulCererii", SqlDbType.Text), _
                New SqlParameter("@DateOfRequest", SqlDbType.DateTime), _
                New SqlParameter("@DateOfResponse", SqlDbType.DateTime), _
                New SqlParameter("@Status", SqlDbType.Int)}

            ' Values are assigned by array position and must match the order of the SqlParameter
            ' list above; index 0 is the return value.
            sqlParameters(1).Value = RequestGUID
            sqlParameters(2).Value = ds.Tables("dtInfoAboutProbationOffice").Rows(0).Item("probation_office_id")
            sqlParameters(3).Value = ds.Tables("dtInfoAboutProbationOffice").Rows(0).Item("probation_office_nume")
            sqlParameters(4).Value = id_parte
            sqlParameters(5).Value = _id_dosar
            ' document_name holds the attachment id as text, "0" when none was attached, so CLng
            ' turns it back into a number.
            sqlParameters(6).Value = CLng(ds.Tables("dtInfoAboutAccused").Rows(0).Item("document_name"))
            sqlParameters(7).Value = ds.Tables("dtInfoAboutAccused").Rows(0).Item("person_name")
            sqlParameters(8).Value = ds.Tables("dtInfoAboutAccused").Rows(0).Item("person_surname")
            sqlParameters(9).Value = ds.Tables("dtInfoAboutAccused").Rows(0).Item("Gender")
            sqlParameters(10).Value = ds.Tables("dtInfoAboutAccused").Rows(0).Item("TemeiulCererii")
            sqlParameters(11).Value = ds.Tables("dtInfoAboutAccused").Rows(0).Item("ObiectulCererii")
            sqlParameters(12).Value = ds.Tables("dtInfoAboutInitiator").Rows(0).Item("date_of_request")
            ' A new request has no response date yet, and status 0 appears in the grid as
            ' 'Transfering...'.
            sqlParameters(13).Value = DBNull.Value
            sqlParameters(14).Value = 0

            ' Runs after the transfer has already been started. A failure here does not undo the
            ' transfer.
            SqlHelper.ExecuteNonQuery(Me.ConnectionString, CommandType.StoredProcedure, "EvaluationRequestInsert", sqlParameters)
            Dim RetVal As Integer = Convert.ToInt32(sqlParameters(0).Value)
            ' Any non-zero return code from the stored procedure becomes an exception, which skips
            ' the redirect.
            If RetVal <> 0 Then Throw New Exception("!error!::EvaluationRequestInsert::")

            ' Se reincarca pagina
            Page.Response.Redirect("InteractionProbation.aspx?id_dosar=" & _id_dosar.ToString)

        End If
    End Sub

    ''' <summary>
    ''' Reads row 0 of dtInfoAboutAccused and dtInfoAboutInitiator, so it needs a DataSet shaped by
    ''' GetDataForEvaluationReport.
    ''' </summary>
    Private Sub BindInfoData(ByVal ds As DataSet)
        '*************************************************************************************************'
        ' Afisarea de date, capetele: dos, oinstanta, target ba/ Directia de probatiune
        '*************************************************************************************************'
        tdParteName.InnerHtml = ds.Tables("dtInfoAboutAccused").Rows(0).Item("person_name") + " | " + _
            ds.Tables("dtInfoAboutAccused").Rows(0).Item("person_surname") + " | " + _
            ds.Tables("dtInfoAboutInitiator").Rows(0).Item("court_office_nume")

        ' A missing detention place shows as an empty cell rather than DBNull.
        Dim detention_place As Object = ds.Tables("dtInfoAboutAccused").Rows(0).Item("detention_place")
        If detention_place IsNot DBNull.Value Then
            tdDetentionPlace.InnerText = detention_place
        Else
            tdDetentionPlace.InnerText = String.Empty
        End If

        ' Replaces the "name | surname | court" text set just above with the name alone, so only
        ' this value reaches the page.
        tdParteName.InnerText = ReportsUtilities.FormatHelper(ds.Tables("dtInfoAboutAccused").Rows(0).Item("person_name"), "")
        tdParteSurname.InnerText = ReportsUtilities.FormatHelper(ds.Tables("dtInfoAboutAccused").Rows(0).Item("person_surname"), "")
        tdDateOfBirth.InnerText = ReportsUtilities.FormatHelper(ds.Tables("dtInfoAboutAccused").Rows(0).Item("date_of_birth"), "")
        tdPlaceOfBirth.InnerText = ReportsUtilities.FormatHelper(ds.Tables("dtInfoAboutAccused").Rows(0).Item("place_of_birth"), "")
        tdCNP.InnerText = ReportsUtilities.FormatHelper(ds.Tables("dtInfoAboutAccused").Rows(0).Item("CNP"), "")
        tdAddress.InnerText = ReportsUtilities.FormatHelper(ds.Tables("dtInfoAboutAccused").Rows(0).Item("last_known_address"), "")

        ' The initiator is the current court institution from getInstitutieCurrenta, not the
        ' party.
        tdInitiator.InnerText = ReportsUtilities.FormatHelper(ds.Tables("dtInfoAboutInitiator").Rows(0).Item("court_office_nume"), "")
        tdDateOfRequest.InnerText = ReportsUtilities.FormatHelper(ds.Tables("dtInfoAboutInitiator").Rows(0).Item("date_of_request"), "")
    End Sub

    ''' <summary>
    ''' Returns DataSet "dsCourtRequestEvaluation" with four tables: dtObjects, and three one-row
    ''' tables for the accused, the initiator and the target office. It reads the database and the
    ''' attachment, basis, object text, date and office controls, so its result depends on the
    ''' form's current state. It also sends both values and names to InitiateDataTransfer.
    ''' GetParteDetalii must return at least one row for the party.
    ''' </summary>
    Private Function GetDataForEvaluationReport(ByVal id_parte As Long, ByVal id_dosar As Long) As DataSet
        ' Only its type (Byte()) is used, to set the type of the document_image column.
        Dim dtImage As Byte() = New Byte() {1, 2}
        ' Date despre acuzat: id_parte
        Dim dtInfoAboutAccused As New DataTable("dtInfoAboutAccused")
        ' Column names are part of the data handed to InitiateDataTransfer, and btnFiltreaza reads
        ' several of them by name. Renaming any of them means changing both places.
        Dim DC As DataColumn
        DC = New DataColumn("id_dosar", Type.GetType("System.Int64"))
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("numar_national", Type.GetType("System.String"))
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("detention_place", Type.GetType("System.String"))
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("next_hearing_date", Type.GetType("System.DateTime"))
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("person_name", Type.GetType("System.String"))
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("person_surname", Type.GetType("System.String"))
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("person_initials", Type.GetType("System.String"))
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("document_image", dtImage.GetType)
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("document_name", Type.GetType("System.String"))
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("date_of_birth", Type.GetType("System.DateTime"))
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("underaged", Type.GetType("System.Int32"))
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("tip_adresa", Type.GetType("System.Int32"))
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("place_of_birth", Type.GetType("System.String"))
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("CNP", Type.GetType("System.String"))
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("last_known_address", Type.GetType("System.String"))
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("Gender", Type.GetType("System.Int32"))
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("TemeiulCererii", Type.GetType("System.Int32"))
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("ObiectulCererii", Type.GetType("System.String"))
        dtInfoAboutAccused.Columns.Add(DC)
        DC = New DataColumn("DosarFisa", Type.GetType("System.String"))
        dtInfoAboutAccused.Columns.Add(DC)

        ' Operatii pe randul curent corespunzator acuzatului
        Dim DR As DataRow
        ' Row 0 of GetParteDetalii's result is the one with the highest id_adresa, because of that
        ' query's ORDER BY.
        DR = dtInfoAboutAccused.NewRow

        ' Detalii despre parte
        Dim dsParte As DataSet = GetParteDetalii(id_dosar, id_parte)

        DR("id_dosar") = id_dosar
        DR("numar_national") = _numar_national
        DR("detention_place") = GetDetentionPlace(id_parte)
        DR("next_hearing_date") = GetNextHearingDate(id_dosar)
        ' Rows(0) throws if the party has no organisation-type-1 row in this case.
        DR("person_name") = dsParte.Tables(0).Rows(0).Item("pf_nume")
        DR("person_surname") = dsParte.Tables(0).Rows(0).Item("pf_prenume")
        DR("person_initials") = dsParte.Tables(0).Rows(0).Item("pf_initiala")

        ' Defaults for when no attachment is chosen: no content, and "0" as the document id text.
        DR("document_image") = Nothing
        DR("document_name") = "0"
        If Not WcComboAttachAdresa.combo.SelectedValue.Equals("0") Then
            ' Any failure (a non-numeric value or a failed query) is swallowed, which keeps the
            ' defaults. If the document has no row, the defaults are kept too.
            Try
                Dim AttachedDocumentID As Long = Long.Parse(WcComboAttachAdresa.combo.SelectedValue)
                Dim dsAttachment As DataSet = GetAdresaAttachment(AttachedDocumentID)
                If dsAttachment.Tables(0).Rows.Count > 0 Then
                    DR("document_image") = dsAttachment.Tables(0).Rows(0).Item("DocumentContent")
                    DR("document_name") = AttachedDocumentID.ToString
                End If
            Catch ex As Exception
                ' nu s-a ales un adresa in calitate de atas
            End Try
        End If

        DR("date_of_birth") = dsParte.Tables(0).Rows(0).Item("data_nastere")
        DR("underaged") = dsParte.Tables(0).Rows(0).Item("minor")
        DR("tip_adresa") = dsParte.Tables(0).Rows(0).Item("tip_adresa")
        DR("place_of_birth") = dsParte.Tables(0).Rows(0).Item("loc_nastere")
        ' GetCNP returns the identification number only when its type id is 1, and an empty string
        ' otherwise.
        DR("CNP") = GetCNP(dsParte.Tables(0).Rows(0).Item("numar_identificare"), dsParte.Tables(0).Rows(0).Item("id_tipnumaridentificare"))

        ' Composing last_known_address field
        Dim JudetString As String = String.Empty
        Dim tip_adresa As Object = dsParte.Tables(0).Rows(0).Item("tip_adresa")
        ' adresa is read as a String, then possibly prefixed or cleared by the rules below.
        Dim adresa As String = dsParte.Tables(0).Rows(0).Item("adresa")
        ' With no address type and an id_judet present, the county name from v_N_Judet is
        ' prefixed. For example, a county name and "Str. X 1" become "<county name>, Str. X 1".
        If Utilities.IsNullValue(tip_adresa, True) Then
            ' No address type is defined
            If Utilities.HasValue(dsParte.Tables(0).Rows(0).Item("id_judet"), True) Then
                ' Adresa continue judetul, prepend it now
                Dim sSqlJudet As String = _
                    "SELECT nume FROM v_N_Judet WHERE id=@idJudet"
                Dim sqlParJudet() As SqlParameter = {New SqlParameter("idJudet", dsParte.Tables(0).Rows(0).Item("id_judet"))}
                JudetString = Utilities.GetScalarValueAsString(sSqlJudet, sqlParJudet)
                adresa = JudetString & ", " & adresa
            End If
        ElseIf Utilities.HasValue(tip_adresa, True) AndAlso Utilities.GetValueAsInt(tip_adresa) = 2 Then
            ' Institutions have their address called "sediul institutiei"
            adresa = ""
        End If

        DR("last_known_address") = adresa
        DR("Gender") = dsParte.Tables(0).Rows(0).Item("sex")

        ' CInt of the basis dropdown. "0" passes through unchanged when nothing is chosen yet, as
        ' after a party change.
        DR("TemeiulCererii") = CInt(ddlTemeiulCererii.SelectedValue)
        DR("ObiectulCererii") = txtObiectulCererii.Text

        ' Preia datele din fisa dosarului
        DR("DosarFisa") = GetBodyStart(GetFisaContent("dosar_fisa", id_dosar.ToString))

        ' The accused table always gets exactly one row, even if optional fields are DBNull.
        dtInfoAboutAccused.Rows.Add(DR)

        ' Date despre cerere: InitiatorID, TargetProbationOfficeID
        Dim dtInfoAboutInitiator As New DataTable("dtInfoAboutInitiator")
        DC = New DataColumn("court_office_id", Type.GetType("System.Int32"))
        dtInfoAboutInitiator.Columns.Add(DC)
        DC = New DataColumn("court_office_nume", Type.GetType("System.String"))
        dtInfoAboutInitiator.Columns.Add(DC)
        DC = New DataColumn("date_of_request", Type.GetType("System.DateTime"))
        dtInfoAboutInitiator.Columns.Add(DC)
        ' One row describes the current institution as the initiator.
        DR = dtInfoAboutInitiator.NewRow

        ' Obtinem informatii despre institutia curenta, care va fi initiatorul
        Dim dsInstitutieCurenta As DataSet = getInstitutieCurrenta()

        ' Completam datele despre institutia curenta - initiatorul in cadrul cererii de evaluare
        DR("court_office_id") = dsInstitutieCurenta.Tables(0).Rows(0).Item("id")
        DR("court_office_nume") = dsInstitutieCurenta.Tables(0).Rows(0).Item("nume")
        ' GetRequestDate may also overwrite an invalid date input with now, as a side effect.
        DR("date_of_request") = GetRequestDate()
        dtInfoAboutInitiator.Rows.Add(DR)

        ' Date despre biroul de probatiune initiator: id_tip
        Dim dtInfoAboutProbationOffice As New DataTable("dtInfoAboutProbationOffice")
        DC = New DataColumn("probation_office_id", Type.GetType("System.Int32"))
        dtInfoAboutProbationOffice.Columns.Add(DC)
        DC = New DataColumn("probation_office_nume", Type.GetType("System.String"))
        dtInfoAboutProbationOffice.Columns.Add(DC)
        DC = New DataColumn("probation_office_IP", Type.GetType("System.String"))
        dtInfoAboutProbationOffice.Columns.Add(DC)
        DR = dtInfoAboutProbationOffice.NewRow
        ' An office value "12|srv" gives id 12 and IP "srv". The default "0" splits into one part,
        ' so the row is added with null id, name and IP.
        If Split(WcComboProbationOffice.combo.SelectedValue, "|").Length = 2 Then
            DR("probation_office_id") = Split(WcComboProbationOffice.combo.SelectedValue, "|")(0)
            DR("probation_office_nume") = WcComboProbationOffice.combo.SelectedItem.Text
            DR("probation_office_IP") = Split(WcComboProbationOffice.combo.SelectedValue, "|")(1)
        End If
        ' The row is always added, so Rows(0) exists. Its columns may be DBNull, though, when no
        ' valid office is selected.
        dtInfoAboutProbationOffice.Rows.Add(DR)

        ' Se pregateste si se expedie pachetul de date:
        ' dtInfoAboutObiects, dtInfoAboutAccused, dtInfoAboutInitiator, dtInfoAboutProbationOffice

        ' Creaza un nou DataSet, si umple-l cu date conform cerintelor
        Dim ds As New DataSet("dsCourtRequestEvaluation")

        ' Preaducem datele despre obiectele dosarului, in tabela dtInfoAboutObiects
        getDosarObjects(id_dosar, ds)

        ' Adaugam detaliile pregatite pentru expediere
        ds.Tables.Add(dtInfoAboutAccused)
        ' The order of the tables does not matter to readers here; they look tables up by name,
        ' except dtObjects, which Page_Load reads as Tables(0).
        ds.Tables.Add(dtInfoAboutInitiator)
        ds.Tables.Add(dtInfoAboutProbationOffice)

        Return ds
    End Function

    'Pregateste structura tabelara continand date despre objectel dosarului spre a fi trimise ca date generatoare a contentului
    Private Sub getDosarObjects(ByVal DossierID As Long, ByVal ds As DataSet)
        ' Loads the case's objects into table "dtObjects" of the given DataSet. Page_Load displays
        ' them, and GetDataForEvaluationReport sends them with the request.
        Dim sb As New StringBuilder
        sb.Append("select ")
        sb.Append("	TCC.nume as matter, ")
        sb.Append("	TOD.denumire as object, ")
        sb.Append("  TOD.id_tipobiectdosar as DeedIdentity, ")
        sb.Append("  TOD.denumire + ' - ' + isnull(TCC.nume,'') as DeedCodeName, ")
        ' Turns principal into 0 or 1 so that sorting DESC puts principal objects first. Ties keep
        ' whatever order SQL Server returns.
        sb.Append("	case when OD.principal = 0 then 0 else 1 end as principal ")
        sb.Append("from v_Dosar_Obiect OD ")
        sb.Append("inner join v_N_TipObiectDosar TOD on OD.id_tipobiectdosar = TOD.id_tipobiectdosar ")
        sb.Append("inner join v_N_TipCategorieCaz TCC on TOD.id_tipcategoriecaz = TCC.id ")
        sb.Append("where id_dosar = " & DossierID.ToString & " ")
        sb.Append("order by principal DESC ")

        ' Always fills a table named "dtObjects". Page_Load reads it as Tables(0) because its
        ' DataSet starts empty.
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, sb.ToString, ds, New String() {"dtObjects"})
    End Sub

    ''' <summary>
    ''' Returns the latest session date linked to the case, past or future, as Object so that DBNull
    ''' can be stored in a DataRow.
    ''' </summary>
    Private Function GetNextHearingDate(ByVal iddosar As Long) As Object
        Dim dRet As Object
        Dim result As Object

        'crearea comenzii SQL
        Dim cmdText As New StringBuilder
        cmdText.Append("SELECT TOP 1 v_sedinta.data ")
        cmdText.Append("FROM v_Sedinta_Dosar ")
        cmdText.Append("INNER JOIN v_Sedinta on v_Sedinta_dosar.id_sedinta = v_Sedinta.id_sedinta ")
        cmdText.Append("WHERE id_dosar = " & iddosar.ToString & " ")
        cmdText.Append("ORDER BY v_sedinta.data DESC ")

        'executia query-ului pentru obtinerea datei
        result = SqlHelper.ExecuteScalar(Me.ConnectionString, CommandType.Text, cmdText.ToString)
        ' ExecuteScalar gives Nothing when no session exists. Turning that into DBNull lets the
        ' value go straight into the DateTime column.
        If (result Is Nothing) Then
            dRet = DBNull.Value
        Else
            dRet = result
        End If

        Return dRet
    End Function

    ''' <summary>
    ''' Returns the address text of the party's first address with tip_adresa 1, or Nothing when the
    ''' party has none.
    ''' </summary>
    Private Function GetDetentionPlace(ByVal ParteID As Long) As String
        Dim cmdText As New StringBuilder
        cmdText.Append("select A.id_parte,A.adresa, AD.* ")
        cmdText.Append("from v_Adresa_Detalii AD WITH (NOLOCK) ")
        cmdText.Append("inner join v_Adresa A WITH (NOLOCK) on AD.id_adresa = A.id_adresa ")
        cmdText.Append("where id_parte = " & ParteID.ToString & " and tip_adresa = 1 ")
        Dim ds As New DataSet("ds")
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, cmdText.ToString, ds, New String() {"dt"})
        If ds.Tables(0).Rows.Count > 0 Then
            ' Only the adresa column is used, although the query selects more.
            Return ds.Tables(0).Rows(0).Item("adresa")
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns every address row of one organisation-type-1 party in the case, newest id_adresa
    ''' first, in a table named "dt".
    ''' </summary>
    Private Function GetParteDetalii(ByVal DossierID As Long, ByVal ParteID As Long) As DataSet
        Dim cmdText As New StringBuilder
        cmdText.Append("SELECT ")
        cmdText.Append("	id_parte, id_dosar, nume, id_tipcalitateparte, numar_identificare, ")
        cmdText.Append("	id_tipnumaridentificare, completare_tipcalitateparte, adresa, ")
        cmdText.Append("	localitate, id_tara, id_judet, id_adresa, pf_nume, pf_initiala, ")
        cmdText.Append("	pf_prenume, nume_tata, nume_mama, data_nastere, loc_nastere, id_judet_nastere, ")
        cmdText.Append("	judecat_in_arest, id_tiporganizatieparte, numar, strada, bloc, scara, ")
        cmdText.Append("	etaj, tip_adresa, apartament, sector, nume_penitenciar, ")
        cmdText.Append("	id_institutie_penitenciar, este_domiciliu, se_emit_citatii, tipparteindosar, ")
        cmdText.Append("	ordine, ordine_parte, sex, ")
        ' A null minor flag is reported as 0, so the Int32 "underaged" column always gets a
        ' number.
        cmdText.Append("	case when minor is null then 0 else minor end as minor ")
        cmdText.Append("FROM v_Parte_Adresa_Informatii_Complete ")
        cmdText.Append("WHERE id_tiporganizatieparte = 1 ")
        cmdText.Append("AND id_dosar = " & DossierID.ToString & " ")
        cmdText.Append("AND id_parte = " & ParteID.ToString & " ")
        cmdText.Append("ORDER BY id_adresa DESC ")

        Dim ds As New DataSet("ds")
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, cmdText.ToString, ds, New String() {"dt"})
        Return ds
    End Function

    'Obtinerea CNP-ului unei parti
    Private Function GetCNP(ByVal numar_identificare As Object, ByVal id_tipnumaridentificare As Object) As String
        ' A DBNull number, or a type id that is not 1, both give an empty string. Only type 1
        ' numbers are passed on.
        If (numar_identificare Is DBNull.Value) Then
            Return String.Empty
        Else
            If (Not id_tipnumaridentificare Is DBNull.Value AndAlso CInt(id_tipnumaridentificare) = 1) Then
                Return numar_identificare
            Else
                Return String.Empty
            End If
        End If
    End Function

    ''' <summary>
    ''' Callers use only row 0 (id and nume) as the requesting court. The query does not limit the
    ''' view to one row.
    ''' </summary>
    Private Function getInstitutieCurrenta() As DataSet
        Dim cmdText As New StringBuilder
        cmdText.Append("select ")
        cmdText.Append("id, nume ")
        cmdText.Append("from v_Institutie_Curenta ")
        Dim ds As New DataSet("ds")
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, cmdText.ToString, ds, New String() {"dt"})
        Return ds
    End Function

    ''' <summary>
    ''' Not a pure getter: an invalid date input is reset to now before the date is read back.
    ''' </summary>
    Private Function GetRequestDate() As Date
        If (Not WcDateOfRequest.isValidStrict) Then
            WcDateOfRequest.dDate = Now()
        End If
        Return CDate(WcDateOfRequest.dDate)
    End Function

    '   05.07.2010 , lista de documente existente ale unei parti in dosar.
    '                   scenariul este acela in care putem selecta dintr-o lista un adresa 
    '                   care existent la tribunal
    'Obtine lista de documente atasate (adrese primite) unei parti dintr-un dosar anume
    Private Function GetDocumentListForAttachment(ByVal DossierID As Long, ByVal ParteID As Long) As DataSet
        ' Lists the party's documents of type id 10007 in the case for the attachment combo. The
        ' party id is matched as "|id|" inside the pipe-delimited id_parte column, so 5 matches
        ' "|3|5|" but not "|15|".
        Dim cmdText As New StringBuilder
        cmdText.Append("SELECT ")
        cmdText.Append("	id_document, ")
        ' Display text is the type name followed by the date in style 103 (dd/mm/yyyy) in
        ' brackets. The date part is left out when the date is null.
        cmdText.Append("	isnull(tipdocument,'') + case when data is null then '' else ' (' + convert(varchar(20),data,103) + ')' end as DocumentName, ")
        cmdText.Append("	tipdocument, id_dosar, id_parte, data ")
        cmdText.Append("FROM v_Document_Informatii_Complete ")
        cmdText.Append("WHERE id_tipdocument = 10007 ")
        cmdText.Append("AND id_dosar = " & DossierID.ToString & " ")
        cmdText.Append("AND id_parte like '%|" & ParteID.ToString & "|%' ")
        Dim ds As New DataSet("ds")
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, cmdText.ToString, ds, New String() {"dt"})
        Return ds
    End Function

    'Obtine continut de adresa de fiel
    Private Function GetAdresaAttachment(ByVal DocumentID As Long) As DataSet
        ' Returns the stored DocumentContent of one document. GetDataForEvaluationReport uses row
        ' 0 as the attachment content.
        Dim cmdText As New StringBuilder
        cmdText.Append("SELECT DocumentContent FROM v_document ")
        cmdText.Append("WHERE id_document = " & DocumentID.ToString & " ")
        Dim ds As New DataSet("ds")
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, cmdText.ToString, ds, New String() {"dt"})
        Return ds
    End Function

    ''' <summary>
    ''' Proceseaza inainte de incarcarea gridului
    '''     (aici se face legatura intre proprietarul cererii de eval si prop de reinnoire - EvalInitiator)
    ''' </summary>
    Protected Sub CourtsGridView1_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles CourtsGridView1.RowDataBound
        'verificari in cazul in care exista o solutie dosar cu privire la calitatea de initiator al cererii de eval.
        'in cazul ca exista date_actualizari atunci se opreste posibilitatea reinnoirii prin setarea proprietatii enable a butonului de reinnoire la false
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' A non-empty solution id label in the row disables the whole cell at index 7 for that
            ' row.
            If Not CType(e.Row.FindControl("lblSolutionID"), Label).Text.Equals(String.Empty) Then
                e.Row.Cells(7).Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Operatii la schimbarea sortarii
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles CourtsGridView1.Sorting
        ' Reloads the same query. Rows come back ordered by DateOfRequest DESC whatever the sort.
        GridDatabind()
    End Sub

    ''' <summary>
    ''' Operatii la schimbarea paginii
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
        ' Reloads the data only; this handler itself does not set a new page index.
        GridDatabind()
    End Sub

    ''' <summary>
    ''' Loads all evaluation requests of the current case, newest first, into table "dsRequests" and
    ''' binds the grid. It relies on _id_dosar set in Page_Load.
    ''' </summary>
    Private Sub GridDatabind()
        Dim sqlSelect As String = String.Empty


        ' ------------------------------------------------------------
        sqlSelect += "SELECT "
        sqlSelect += "	RequestGUID, ProbationOfficeID, ProbationOfficeNume, ParteID, DosarID, AttachedAdresaID, "
        sqlSelect += "	ParteNume, PartePrenume, DateOfRequest, DateOfResponse, Status, "
        ' text de status
        sqlSelect += "  case status"
        ' Status 2 and any value not listed give a null StatusName.
        sqlSelect += "	    when 0 then 'Transfering...' "
        sqlSelect += "	    when 1 then 'Transfered' "
        sqlSelect += "	    when 3 then 'Failed to transfer' "
        sqlSelect += "	    when 4 then 'Processed' "
        sqlSelect += "  end as StatusName, "
        ' ultimele date din procesul de reinnoire
        sqlSelect += "  RenewalDate, RenewalCount, SolutionID "
        sqlSelect += "FROM v_EvaluationRequests "
        sqlSelect += "WHERE DosarID = " & _id_dosar & " "
        sqlSelect += "ORDER BY DateOfRequest DESC"
        ' ------------------------------------------------------------

        'Creaza dataset
        Dim ds As New DataSet
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, sqlSelect, ds, New String() {"dsRequests"})

        'Asociaza sursele de date cu controalele
        CourtsGridView1.DataSource = ds
        CourtsGridView1.DataBind()
    End Sub

    Protected Sub CourtsGridView1_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles CourtsGridView1.RowCommand
        ' GridView also raises RowCommand for its own sort and page commands. A page command's
        ' argument is a page number, so it returns here; a sort expression fails to parse and the
        ' handler returns, leaving those commands to the Sorting and PageIndexChanging handlers.
        Dim row As GridViewRow = Nothing
        Try
            If e.CommandName = "Page" Then Return
            ' The command argument is read as a grid row index on the current page.
            row = CourtsGridView1.Rows(Integer.Parse(e.CommandArgument.ToString))
        Catch ex As Exception
            Return
        End Try

        ' Operam pe randul curent
        Dim RequestGUID As New Guid(CType(row.FindControl("lblRequestGUID"), Label).Text)
        ' These labels are in the row template. A missing or non-numeric label throws here,
        ' because only the attachment id below has a fallback.
        Dim id_parte As Long = Long.Parse(CType(row.FindControl("lblParteID"), Label).Text)
        Dim DosarID As Long = Long.Parse(CType(row.FindControl("lblDosarID"), Label).Text)
        ' An empty or non-numeric attachment label, such as one from a null AttachedAdresaID,
        ' leaves 0, which means no attachment.
        Dim AttachedAdresaID As Long = 0L
        Try
            AttachedAdresaID = Long.Parse(CType(row.FindControl("lblAttachedAdresaID"), Label).Text)
        Catch ex As Exception
        End Try
        Dim ProbationOfficeID As Integer = Integer.Parse(CType(row.FindControl("lblProbationOfficeID"), Label).Text)

        ' Find probation office ID OK
        Dim PosInList As Integer = -1
        ' Finds the office item whose value starts with "id|" at position 1. For id 12, "12|srv"
        ' matches, while "112|srv" (wrong position) and "123|srv" (no "12|") do not. If nothing
        ' matches, SelectedIndex -1 clears the selection.
        Dim Counter As Integer = 0
        For Each item As ListItem In WcComboProbationOffice.combo.Items
            If InStr(item.Value, ProbationOfficeID.ToString & "|", CompareMethod.Binary) = 1 Then
                PosInList = Counter
                Exit For
            End If
            Counter = Counter + 1
        Next
        WcComboProbationOffice.combo.SelectedIndex = PosInList

        Try
            ' Setting a value that is not in the list throws, so a party no longer listed falls
            ' back to the default "0".
            WcComboParte.combo.SelectedValue = id_parte.ToString
        Catch ex As Exception
            WcComboParte.combo.SelectedValue = "0"
        End Try

        ' Incarca lista atasamentelor disponibile
        Dim dc As New DocumentController
        WcComboAttachAdresa.combo.Items.Clear()
        WcComboAttachAdresa.AddDefaultItem = True
        ' Rebinds attachments for the stored party, so the stored attachment id can be selected
        ' next.
        WcComboAttachAdresa.BindWithDataSet(GetDocumentListForAttachment(DosarID, id_parte), Nothing, "id_document", "DocumentName", Nothing)

        ' Selecteaza documentele atasate
        Try
            WcComboAttachAdresa.combo.SelectedValue = AttachedAdresaID.ToString
        Catch ex As Exception
            WcComboAttachAdresa.combo.SelectedValue = "0"
        End Try


        Dim ds As DataSet
        ' Preiau si afisez datele de evaluare
        ds = GetDataForEvaluationReport(id_parte, DosarID)
        BindInfoData(ds)


        ' Preia si afiseaza detaliile cererii de evaluare selectate
        BindEvaluationRequestDetails(RequestGUID)

        ' Preia si afiseaza data cererii de evaluare
        tdDateOfRequest.InnerHtml = CType(row.FindControl("lblDateRequest"), Label).Text
        ' Copies the stored request date text into the date input, so a later resend uses it.
        WcDateOfRequest.sDate = tdDateOfRequest.InnerHtml

        ' Only RenewRequest contacts the probation office. Any other row command just shows the
        ' stored request.
        If (e.CommandName.Equals("RenewRequest")) Then
            Dim ExtendedMessage As String = "Renew " & RequestGUID.ToString & vbCrLf & "<br />"
            ' The renewal message is a one-row table holding only the request GUID.
            Dim ds1 As New DataSet("dsRenewEvaluationRequest")
            ds1.Tables.Add("dtRenewEvaluationRequest")
            ds1.Tables(0).Columns.Add("RequestGUID", Type.GetType("System.Guid"))
            ds1.Tables(0).Rows.Add(New Object() {RequestGUID})

            ' Echivalenta InitiateDataTransfer din CourtDataTransfer.
            Try
                ' A synchronous call: the result must contain a "dtRenewalResult" table with a row
                ' giving the new RenewalDate and RenewalCount.
                Dim result As DataSet = _
                    InitiateDataTransfer.SynchronousLogic(ds1, "Court->Probation:RenewEvaluationRequest:", CStr(ProbationOfficeID))

                ' Actualizam detaliile cererii
                Dim sqlParameters() As SqlParameter = {New SqlParameter("@return_value", SqlDbType.Int, 4, ParameterDirection.ReturnValue, False, 0, 0, String.Empty, DataRowVersion.Default, 0), _
                    New SqlParameter("@RequestGUID", SqlDbType.UniqueIdentifier), _
                    New SqlParameter("@RenewalDate", SqlDbType.DateTime), _
                    New SqlParameter("@RenewalCount", SqlDbType.Int, 4), _
                    New SqlParameter("@RenewalState", SqlDbType.Int, 4)}
                sqlParameters(1).Value = RequestGUID
                sqlParameters(2).Value = result.Tables("dtRenewalResult").Rows(0).Item("RenewalDate")
                sqlParameters(3).Value = result.Tables("dtRenewalResult").Rows(0).Item("RenewalCount")
                ' prin trimiterea RenewalState = 1 se semnaleza ca s-a produs prima reinnoire de catre clientul curent(tribunal)
                sqlParameters(4).Value = 1
                ' The return value is not checked here, unlike the insert path.
                SqlHelper.ExecuteNonQuery(Me.ConnectionString, CommandType.StoredProcedure, "EvaluationRequestRenewalUpdate", sqlParameters)

                ' Actualizam interfata
                GridDatabind()
                ' Shown only after the update and grid reload succeed.
                WcMessagePlaceholder1.SuccesfulMessage = "Cererea de evaluare a fost reînnoită."
            Catch ex As Exception
                ' Any failure in the call, in reading the result or in the update lands here.
                ' Renewal steps that already ran are not undone.
                WcMessagePlaceholder1.ErrorMessage = "Eroare în comunicare. " & _
                    "Cererea de evaluare nu a putut fi reînnoită!"
                Return
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Binding cerere de evaluare (int-o cerere se afla toate datele dosarului si nu mai exista interes de a cauta datele dosarului atunci cand avem
    ''' cererea de evaluare)
    ''' </summary>
    Private Sub BindEvaluationRequestDetails(ByVal RequestGUID As Guid)

        ' Se salveaza RequestGUID in memorie
        ViewState("RequestGUID") = RequestGUID

        ' Se afiseaza partea de binding cerere evaluare
        tblReferatDeEvaluare.Visible = True

        ' Stores the GUID in ViewState, shows the panel and fills it from the v_EvaluationRequests
        ' row for that GUID. It also sets the basis dropdown and object text from the stored
        ' request.
        Dim sql As New StringBuilder

        Dim ds As DataSet
        Dim SolutionID As String ' ultim document de solutie din referat
        Dim SecondaryProbOfficeIDs As String

        ' Preluam datele pentru formular
        sql.Append("SELECT ")
        sql.Append("	RequestGUID, ProbationOfficeID, ProbationOfficeNume, ParteID, DosarID, ParteNume, PartePrenume, Gender, ")
        sql.Append("	TemeiulCererii, ObiectulCererii, DateOfRequest, RenewalDate, RenewalCount, RenewalState, ")
        sql.Append("	DateOfResponse, DataPrimirii, SolutionID, Report, Notes, SolutionNume, ")
        sql.Append("	SecondaryProbOfficeIDs, Status, IntermediateSolution ")
        sql.Append("FROM v_EvaluationRequests ")
        sql.Append("WHERE RequestGUID = '" & RequestGUID.ToString & "' ")

        ' Rows(0) below requires the GUID to exist in the view.
        ds = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, sql.ToString)

        ' Afisam datele pentru formular
        tdDateOfResponse.InnerText = Utilities.FormatHelper(ds.Tables(0).Rows(0).Item("DateOfResponse"), "")
        tdModalitateSolutionare.InnerText = Utilities.FormatHelper(ds.Tables(0).Rows(0).Item("SolutionNume"), "")
        tdNotes.InnerText = Utilities.FormatHelper(ds.Tables(0).Rows(0).Item("Notes"), "")
        tdSolutieIntermediara.InnerHtml = Utilities.FormatHelper(ds.Tables(0).Rows(0).Item("IntermediateSolution"), "")
        tdSecondaryProbationServices.InnerHtml = String.Empty
        ' Secondary office ids are stored pipe-delimited. "3|7" becomes "IN (3,7)" in the query
        ' below.
        SecondaryProbOfficeIDs = Utilities.FormatHelper(ds.Tables(0).Rows(0).Item("SecondaryProbOfficeIDs"), "")

        ' Obtinem numele fiecarui birou de probatiune secundar la care a fost transmisa cererea de evaluare
        If Not SecondaryProbOfficeIDs.Equals(String.Empty) Then
            Dim dsSecondaryProbOfficeIDs As DataSet = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, _
                "SELECT nume FROM v_N_Institutie WHERE id IN (" & Replace(SecondaryProbOfficeIDs, "|", ",") & ") ")
            For Each row As DataRow In dsSecondaryProbOfficeIDs.Tables(0).Rows
                ' Adds one " - name<br />" line per secondary office found, in the order SQL
                ' Server returns them.
                tdSecondaryProbationServices.InnerHtml += " - " + row.Item("nume") + "<br />"
            Next
        End If

        ' The link always points to the report page for this GUID, even when there is no solution
        ' yet.
        hypReferatDeEvaluare.NavigateUrl = "lib/GetEvaluationReport.aspx?RequestGUID=" & RequestGUID.ToString
        SolutionID = Utilities.FormatHelper(ds.Tables(0).Rows(0).Item("SolutionID"), String.Empty)
        If Not SolutionID.Equals(String.Empty) Then
            ' A solution id of 42 gives the link text "ReferatDeEvaluare_000042.doc". With no
            ' solution the text stays empty.
            SolutionID = "ReferatDeEvaluare_" & CLng(SolutionID).ToString("000000") & ".doc"
        End If
        hypReferatDeEvaluare.Text = SolutionID

        ' A null basis selects "0". A stored value missing from the dropdown makes this assignment
        ' throw.
        ddlTemeiulCererii.SelectedValue = Utilities.FormatHelper(ds.Tables(0).Rows(0).Item("TemeiulCererii"), "0")
        txtObiectulCererii.Text = Utilities.FormatHelper(ds.Tables(0).Rows(0).Item("ObiectulCererii"), String.Empty)

        tblReferatDeEvaluare.Visible = True
        ' Sfarsit preluam datele pentru formular

    End Sub

    ''' <summary>
    ''' Formats the renewal column: the date as dd/MM/yyyy, where "/" becomes the current culture's
    ''' date separator, then the count in brackets on a new line, for example "...&lt;br /&gt;( 2
    ''' )". If either value is DBNull, it returns an empty string.
    ''' </summary>
    Protected Function GetRenewal(ByVal RenewalDate As Object, ByVal RenewalCount As Object) As String
        If Not RenewalDate Is DBNull.Value AndAlso Not RenewalCount Is DBNull.Value Then
            Return CDate(RenewalDate).ToString("dd/MM/yyyy") & "<br />( " & CInt(RenewalCount).ToString & " )"
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Renders another page of the application into a string with Server.Execute. "dosar_fisa" and
    ''' 15 give "dosar_fisa.aspx?id_dosar=15". Any failure returns an empty string.
    ''' </summary>
    Public Function GetFisaContent(ByVal pageName As String, ByVal id_dosar As String) As String
        Dim RetVal As String
        Try
            Dim result As New StringWriter
            Dim Link As String = String.Format("{0}.aspx?id_dosar={1}", pageName, id_dosar)
            Server.Execute(Link, result)
            RetVal = result.ToString
        Catch ex As Exception
            RetVal = String.Empty
        End Try
        Return RetVal
    End Function

    'Returns a text string that contains the content within the <body> tag from a html
    Public Function GetBodyStart(ByVal text As String) As String
        ' Extracts what lies between the end of the opening body tag and "</body". If either is
        ' missing, it returns the whole text. After that, input and img tags are renamed.
        Dim RetVal As String = String.Empty
        Dim pos As Integer

        ' InStr is 1-based. In "<html><body class=x>ABC</body>", "<body" is at 7 and its ">" at
        ' 20, so pos becomes 21. "</body" is at 24, and Mid(text, 21, 3) returns "ABC".
        pos = InStr(text, "<body")
        If (pos > 0) Then pos = InStr(pos + 1, text, ">")
        If (pos > 0) Then pos = pos + 1
        Dim posEnd As Integer = 0
        If (pos > 0) Then posEnd = InStr(pos, text, "</body")
        If posEnd > pos Then
            RetVal = Mid(text, pos, posEnd - pos)
        Else
            RetVal = text
        End If

        'replace INPUT tags to nullify JS
        RetVal = Replace(RetVal, "<input", "<not_input")
        ' The renamed tags are unknown elements to the browser, so no form inputs or images from
        ' the embedded page are rendered inside the request data.
        RetVal = Replace(RetVal, "<img", "<not_img")

        Return RetVal
    End Function


End Class
