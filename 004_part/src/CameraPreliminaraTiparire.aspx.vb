' Prints the communications of a preliminary-chamber case as one repeated form per recipient.
' OnLoad fills page-wide fields: institution address, case numbers, object, category, stage, panel
' name, the printing user's initials with a timestamp and the postal-stamp settings. It then calls
' the CameraPreliminaraTiparire stored procedure for the requested index range and binds the
' result to the repeater. For each row, comunicariDataBound builds the recipient's address text
' from the location type and fills the item's labels, and ScrieAntet writes each item's heading at
' render time from the same fields. Because both read those fields, OnLoad sets them all before
' DataBind.
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Partial Public Class dosar_camerapreliminara_tiparire
    Inherits PageBase

    ''' <summary>
    ''' Bound at the end of OnLoad to the dsComunicari table, one item per communication row; each
    ''' item's controls are filled in comunicariDataBound.
    ''' </summary>
    Protected WithEvents comunicari As System.Web.UI.WebControls.Repeater
    Protected nume_complet_jud
    Protected nrDosar

    ''' <summary>
    ''' Institution address parts, taken from the department in session or the institution view, and
    ''' replaced by the secondary office's address when the first fetched row has one.
    ''' </summary>
    Protected cod_postal
    Protected adresa_inst
    Protected localitate_inst

    ''' <summary>
    ''' Raw query-string values NrPageStart and NrPageEnd, passed unchanged to the stored procedure
    ''' as its start and end indexes.
    ''' </summary>
    Private paginare_de_la, paginare_pana_la
    ''' <summary>
    ''' From the format query string; the value 1 hides completPanel on every item and the hide3 row
    ''' only on the last item, any other value hides hide3 on every item.
    ''' </summary>
    Protected format
    ''' <summary>
    ''' id_judet_Bucuresti comes from configuration and falls back to 0; rows in that county get no
    ''' county suffix in their address.
    ''' </summary>
    Private id_judet_Bucuresti, nume_utilizator, prenume_utilizator
    Private tipcomunicare As String = "1"
    ''' <summary>
    ''' Row count of the fetched range, set in OnLoad before DataBind so each item can print "i din
    ''' n".
    ''' </summary>
    Dim nr_comunicari As Integer = 0
    Protected info_utilizator
    ''' <summary>
    ''' Postal-stamp lines from configuration; if any of the three is empty, timbru_postal becomes
    ''' "-neconfigurat-", otherwise it is left unset.
    ''' </summary>
    Protected timbru_postal_citatie_rand_1
    Protected timbru_postal_citatie_rand_2
    Protected timbru_postal_citatie_rand_3
    Protected timbru_postal
    Protected obiect
    Protected categorie
    Protected stadiu_procesual
    Protected numar_vechi
    Protected id_tipstadiuprocesual
    Protected nume_complet
    Protected destinatar
    Protected Utils As New ExecutionsUtils

    ''' <summary>
    ''' Loads the case by id within the department held in session and returns its national number,
    ''' or Nothing when no case matches.
    ''' </summary>
    Private Function GetNumarNationalByIDDosar(ByVal idDosar As Long) As String
        Dim numarNational As String = Nothing
        Dim dosarController As New DossierController()
        Dim dosar As Dossier = dosarController.GetDosarByDosarIDDepartmentID(idDosar, Convert.ToInt32(Session("id_departament")))
        If Not dosar Is Nothing Then
            numarNational = dosar.Numar_national
        End If
        Return numarNational
    End Function

    ''' <summary>
    ''' Runs per repeater item; header, footer and separator items are skipped by the type check, so
    ''' only data rows are filled.
    ''' </summary>
    Protected Sub comunicariDataBound(ByVal Sender As Object, ByVal e As RepeaterItemEventArgs)
        If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem) Then
            Dim ds As DataTable
            ds = CType(comunicari.DataSource, DataTable)

            Dim Row As DataRowView = CType(e.Item.DataItem, DataRowView)

            Dim mamaTata As Object = ""
            If Not Utilities.IsNullValue(Row("sex")) And Not Utilities.IsNullValue(Row("nume_tata")) And Not Utilities.IsNullValue(Row("nume_mama")) Then
                If CBool(Row("sex")) = True Then
                    mamaTata = ", fiul lui <b>" + Inloc(Row("nume_tata")) + "</b> şi al lui <b>" + Inloc(Row("nume_mama")) + "</b>"
                    If Not Utilities.IsNullValue(Row("data_nastere")) Then
                        mamaTata += ", născut la <b>" + Date2StringEx(Row("data_nastere")) + "</b>"
                    End If
                Else
                    mamaTata = mamaTata & ", fiica lui <b>" & Inloc(Row("nume_tata")) & "</b> şi a lui <b>" & Inloc(Row("nume_mama")) & "</b> "
                    If Not Utilities.IsNullValue(Row("data_nastere")) Then
                        mamaTata += ", născută la <b>" + Date2StringEx(Row("data_nastere")) + "</b>"
                    End If
                End If
            End If

            Dim complement_adresa As String
            Dim domiciliu As String
            Dim adresa_complet_text As String

            complement_adresa = ""
            domiciliu = ""
            adresa_complet_text = ""
            Dim adresaDestinatar As String
            ' Data values are encoded here, while the fixed text joined to them keeps its raw <b>
            ' markup.
            Dim adresa_aux As Object = EncodeText(Row("Adresa"))
            Dim detalii_locatie As String = EncodeText(Row("tip_locatie_detalii"))


            ' Appends the county name unless the row is in the configured Bucharest county or has
            ' no county name, e.g. "Str. X 1" becomes "Str. X 1, judeţul Cluj".
            If Row("id_judet") <> id_judet_Bucuresti AndAlso (Utilities.HasValue(Row("NumeJudet"))) Then
                adresa_aux += ", judeţul " & EncodeText(Row("NumeJudet"))
            End If


            Dim tip As Object
            ' SetCorrectValue turns DBNull into Nothing, which compares unequal to every number
            ' below, so a missing location type takes the final Else branch with the plain
            ' domicile wording.
            tip = SetCorrectValue(Row.Item("tip_locatie_adresa"))
            If (tip = 1) Then
                domiciliu = " având ultim domiciliu în <b>" & adresa_aux
                adresa_complet_text = adresa_aux & " ultimul domiciliu al "
            ElseIf (tip = 2) Then
                domiciliu = " având reşedinţa în <b>" & adresa_aux
                adresa_complet_text = adresa_aux & " adresa de resedinta a "
            ElseIf (tip = 3) Then
                domiciliu = " având sediul în <b>" & adresa_aux
                adresa_complet_text = adresa_aux & " sediul "
            ElseIf (tip = 4) Then
                ' Hotel, hospital, military unit and harbour master types prefix the address with
                ' the place name; e.g. tip 4 with detail "Central" gives domiciliu " aflat în
                ' <b>Hotel Central, Str. X 1".
                complement_adresa = "Hotel " & detalii_locatie & ", "
                domiciliu = " aflat în <b>Hotel " & detalii_locatie & ", " & adresa_aux
                adresa_complet_text = " Hotel " & detalii_locatie & ", " & adresa_aux & " adresa a "
            ElseIf (tip = 5) Then
                complement_adresa = "Spital " & detalii_locatie & ", "
                domiciliu = " aflat în <b>Spital " & detalii_locatie & ", " & adresa_aux
                adresa_complet_text = " Spital " & detalii_locatie & ", " & adresa_aux & " adresa a "
            ElseIf (tip = 6) Then
                complement_adresa = "Unitatea militară " & detalii_locatie & ", "
                domiciliu = " aflat în <b>Unitatea militară " & detalii_locatie & ", " & adresa_aux
                adresa_complet_text = " Unitatea militară " & detalii_locatie & ", " & adresa_aux & " adresa a "
            ElseIf (tip = 7) Then
                ' For detention the penitentiary's own address is kept separately and, further
                ' down, placed after the person's address instead of before it.
                complement_adresa = "" & EncodeText(Row("adresa_penitenciar"))
                domiciliu = " prin administratia penitenciarului - " & adresa_aux
                adresa_complet_text = adresa_aux & ", adresa de detinere a "
            ElseIf (tip = 8) Then
                domiciliu = " având Adresa aleasă de corespondenţă <b>" & adresa_aux
                adresa_complet_text = adresa_aux & " adresa aleasă de corespondenţă  a "
            ElseIf (tip = 9) Then
                domiciliu = " având Loc de desfăşurare a activităţii <b>" & adresa_aux
                adresa_complet_text = adresa_aux & " locul de desfăşurare a activităţii a"
            ElseIf (tip = 10) Then
                complement_adresa = "Căpitănia Portului " & detalii_locatie & ", "
                domiciliu = " aflat în <b>Căpitănia Portului " & detalii_locatie & ", " & adresa_aux
                adresa_complet_text = " Căpitănia Portului " & detalii_locatie & ", " & adresa_aux & " adresa a "
            ElseIf (tip = 11) Then
                domiciliu = " având Domiciliu / Reşedinţă în străinătate în <b>" & adresa_aux
                adresa_complet_text = adresa_aux & " Domiciliu / Reşedinţă în străinătate a "
            Else
                complement_adresa = ""
                domiciliu = " având Domiciliu în <b>" & adresa_aux
                adresa_complet_text = adresa_aux & " domiciliu al "
            End If
            CType(e.Item.FindControl("domiciliuUpdated"), Label).Text = domiciliu
            ' The heading is not built now; the placeholder calls ScrieAntet when it renders,
            ' reading the page fields set in OnLoad.
            CType(e.Item.FindControl("phAntet"), PlaceHolder).SetRenderMethodDelegate(AddressOf ScrieAntet)

            CType(e.Item.FindControl("adresaNumitului"), Label).Text = adresa_complet_text
            CType(e.Item.FindControl("adresaNumitului2"), Label).Text = adresa_complet_text

            Dim tip_adresa
            tip_adresa = SetCorrectValue(Row.Item("tip_locatie_adresa"))
            ' Type 7 gives "address, penitentiary address"; all others give "complement address",
            ' e.g. "Hotel Central,  Str. X 1", or " Str. X 1" when there is no complement.
            If (tip_adresa = 7) Then
                adresaDestinatar = adresa_aux & ", " & complement_adresa
            Else
                adresaDestinatar = complement_adresa + " " & adresa_aux
            End If
            CType(e.Item.FindControl("adresaDestinatar"), Label).Text = adresaDestinatar

            ' ItemIndex is zero-based within the fetched range, so the third of five rows prints
            ' "nr. comunicare: 3 din 5"; if no user row was found, info_utilizator is Nothing and
            ' the text starts with the comma.
            CType(e.Item.FindControl("txtDetaliiDovadaPrimire"), Label).Text = info_utilizator & ", nr. comunicare: " & (e.Item.ItemIndex + 1) & " din " & nr_comunicari
            CType(e.Item.FindControl("txtDetaliiComunicare"), Label).Text = info_utilizator & ", nr. comunicare: " & (e.Item.ItemIndex + 1) & " din " & nr_comunicari

            ' A DBNull name becomes Nothing and then an empty string test, so the four name labels
            ' keep their markup default when the participant name is missing.
            If Not String.IsNullOrEmpty(CStr(SetCorrectValue(Row.Item("numeparticipant")))) Then
                Dim nume_participant As String = EncodeText(Row("numeparticipant"))
                CType(e.Item.FindControl("destinatar"), Label).Text = nume_participant
                CType(e.Item.FindControl("numeNumit"), Label).Text = nume_participant
                CType(e.Item.FindControl("numeNumit3"), Label).Text = nume_participant
                CType(e.Item.FindControl("destinatar3"), Label).Text = nume_participant
            End If


            If format = 1 Then
                CType(e.Item.FindControl("completPanel"), System.Web.UI.WebControls.Panel).Visible = False
            Else
                CType(e.Item.FindControl("hide3"), System.Web.UI.WebControls.TableRow).Visible = False
            End If
            ' The indictment table is shown only for rows flagged comunicareRechizitoriu, and
            ' those rows also get two forced page breaks after them.
            CType(e.Item.FindControl("rechizitoriuTable"), System.Web.UI.WebControls.Table).Visible = Row("comunicareRechizitoriu")
            If CBool(Row("comunicareRechizitoriu")) Then
                Dim page_break_label As System.Web.UI.WebControls.Label
                page_break_label = CType(e.Item.FindControl("pageBreakFin1"), System.Web.UI.WebControls.Label)
                page_break_label.Text = "<div style='page-break-after:always;'>&nbsp;</div>" & _
                                    "<div style='page-break-after:always;'>&nbsp;</div>"
            End If

            ' In format 1 the hide3 row is hidden only on the final item of the range.
            If (format = 1 And e.Item.ItemIndex = nr_comunicari - 1) Then
                CType(e.Item.FindControl("hide3"), System.Web.UI.WebControls.TableRow).Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only data values are HTML-encoded. The surrounding Romanian text deliberately contains
    ''' &lt;b&gt; markup that must reach the label unencoded. Nothing and DBNull become an empty
    ''' string.
    ''' </summary>
    ' The court's heading of each form, as the markup wrote it inline.
    Private Sub ScrieAntet(ByVal w As HtmlTextWriter, ByVal container As Control)
        ' Writes two paragraphs: the institution name and address with postal code, then the case
        ' number, old number, panel, category, stage and object, each value HTML-encoded.
        w.Write("<p>" & EncodeText(Session("nume_institutie")) & "<br />" & EncodeText(adresa_inst) & ", " & EncodeText(localitate_inst) & ", cod poştal " & EncodeText(cod_postal) & "</p>")
        w.Write("<p>Dosar nr. <b>" & EncodeText(nrDosar) & "</b> (" & EncodeText(numar_vechi) & "), complet " & EncodeText(nume_complet_jud) & ", " & EncodeText(categorie) & ", " & EncodeText(stadiu_procesual) & ", obiect: " & EncodeText(obiect) & "</p>")
    End Sub

    Private Function EncodeText(ByVal value As Object) As String
        If value Is Nothing OrElse TypeOf value Is DBNull Then
            Return ""
        End If
        Return Server.HtmlEncode(Convert.ToString(value))
    End Function

    ''' <summary>
    ''' Maps DBNull to Nothing so late-bound comparisons and CStr can handle missing column values.
    ''' </summary>
    Protected Function SetCorrectValue(ByVal data) As Object
        If TypeOf data Is DBNull Then
            Return Nothing
        Else
            Return data
        End If
    End Function

    ''' <summary>
    ''' Maps DBNull to the "....." placeholder and returns any other value unchanged.
    ''' </summary>
    Protected Function displayValue(ByVal data) As Object
        If TypeOf data Is DBNull Then
            Return "....."
        Else
            Return data
        End If
    End Function

    Protected ReadOnly Property CurrentIdDosar() As Long
        Get
            Return CLng(Request.QueryString("id_dosar"))
        End Get
    End Property

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        MyBase.OnPreRender(e)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' Runs the security loading before the base OnLoad and before any case data is read.
        libSecurity_load()
        MyBase.OnLoad(e)

        Dim mConfig As New MasterConfigController()

        nume_complet = "..."
        id_dosar = Request.QueryString("id_dosar")

        nrDosar = GetNumarNationalByIDDosar(id_dosar)



        paginare_de_la = Request.QueryString("NrPageStart")
        paginare_pana_la = Request.QueryString("NrPageEnd")
        format = Request.QueryString("format")
        sql_cnt = New CSQL(Page)

        Dim sql As New CSQL_sql(Page)

        ' Any non-empty department address part in session selects all three session values;
        ' otherwise the institution view supplies them, address and locality upper-cased.
        If (Len(Session("adresa_departament")) > 0) Or (Len(Session("localitate_departament")) > 0) Or (Len(Session("cod_postal_departament")) > 0) Then
            adresa_inst = Session("adresa_departament")
            localitate_inst = Session("localitate_departament")
            cod_postal = Session("cod_postal_departament")
        Else
            sql.OpenX("SELECT adresa, localitate, cod_postal FROM v_N_Institutie_Informatii_Complete NOLOCK WHERE id=" & Session("id_institutie_curenta"))
            If Not sql.EOF() Then
                adresa_inst = UCase(sql.Da("adresa"))
                localitate_inst = UCase(sql.Da("localitate"))
                cod_postal = sql.Da("cod_postal")
            End If
        End If

        ' The object is the free-text object when no object type is set, else the type name plus
        ' an optional space and detail; ISNULL drops the suffix when the detail is null.
        sql.OpenX("SELECT id_tipstadiuprocesual, CASE WHEN id_tipobiectdosar IS NULL THEN obiect ELSE tipobiectdosar + ISNULL(' ' + obiectdosar, '') END AS obiect, tipcategoriecaz, tipstadiuprocesual, id_tipcategoriecaz, numar_chr,nume_complet FROM v_Dosar_Informatii_Complete WITH(NOLOCK) WHERE id_dosar = " & CLng(id_dosar))
        If Not sql.EOF() Then
            obiect = sql.Da("obiect")
            categorie = sql.Da("tipcategoriecaz")
            stadiu_procesual = sql.Da("tipstadiuprocesual")
            id_tipcategoriecaz = sql.Da("id_tipcategoriecaz")
            If Not Utilities.IsNullValue(sql.Da("numar_chr")) Then
                numar_vechi = CStr(sql.Da("numar_chr"))
            End If
            id_tipstadiuprocesual = sql.Da("id_tipstadiuprocesual")
            nume_complet = UCase(Trim(sql.Da("nume_complet")))
        Else
            obiect = ""
            categorie = "-nedefinită-"
            stadiu_procesual = "-nedefinit-"
            id_tipcategoriecaz = 0
            id_tipstadiuprocesual = "0"
        End If


        ' Looks up the responsible panel's name, shown in the heading as complet, with "-" when
        ' none is linked.
        sql_cnt.OpenX("select b.nume as complet from Dosar a join complet b on a.complet_responsabil=b.id_complet where a.id_dosar= " & CLng(id_dosar))

        If Not sql_cnt.EOF() Then
            nume_complet_jud = sql_cnt.Da("complet")
            nrDosar = GetNumarNationalByIDDosar(id_dosar)
        Else
            nume_complet_jud = "-"
        End If

        sql_cnt.Open("SELECT nume, prenume, functie FROM v_Personal_Informatii_Complete NOLOCK WHERE id_personal=" & Session("id_user"))

        If Not sql_cnt.EOF() Then
            nume_utilizator = sql_cnt.Da("nume")
            prenume_utilizator = sql_cnt.Da("prenume")
            ' Builds initials plus the current time, e.g. prenume "Ana", nume "Pop" gives "A.P. "
            ' followed by Now.
            info_utilizator = Left(prenume_utilizator, 1) & "." & Left(nume_utilizator, 1) & ". " & Now
        End If

        'id judet Bucuresti

        Dim valoare As Object = mConfig.GetParameters("id_judet_Bucuresti").Valoare_int
        ' Falls back to 0 when the configured county id is null.
        If Not IsNull(valoare) Then
            id_judet_Bucuresti = valoare
        Else
            id_judet_Bucuresti = 0
        End If

        timbru_postal_citatie_rand_1 = mConfig.GetParameters("timbru_postal_citatie_rand_1").Valoare_str

        If timbru_postal_citatie_rand_1.ToString.Length = 0 Then
            timbru_postal = "-neconfigurat-"
        End If

        timbru_postal_citatie_rand_2 = mConfig.GetParameters("timbru_postal_citatie_rand_2").Valoare_str

        If timbru_postal_citatie_rand_2.ToString.Length = 0 Then
            timbru_postal = "-neconfigurat-"
        End If

        timbru_postal_citatie_rand_3 = mConfig.GetParameters("timbru_postal_citatie_rand_3").Valoare_str

        If timbru_postal_citatie_rand_3.ToString.Length = 0 Then
            timbru_postal = "-neconfigurat-"
        End If


        'se obtin datele

        Dim nume_procedura As String = "CameraPreliminaraTiparire"
        ' Declared with upper bound 3, so the array holds the four procedure parameters at indexes
        ' 0 to 3.
        Dim paramsp(3) As SqlParameter
        Dim ds As New DataSet

        paramsp(0) = New SqlParameter("@id_dosar", id_dosar)
        paramsp(1) = New SqlParameter("@tipcomunicare", tipcomunicare)
        paramsp(2) = New SqlParameter("@start_index", paginare_de_la)
        paramsp(3) = New SqlParameter("@end_index", paginare_pana_la)

        ' Names the first result table dsComunicari, which the binding below looks up by name and
        ' the checks below read as Tables(0).
        SqlHelper.FillDataset(ConnectionString, CommandType.StoredProcedure, nume_procedura, ds, New String() {"dsComunicari"}, paramsp)

        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                nr_comunicari = ds.Tables(0).Rows.Count

                ' Only the first row decides whether the secondary office's address and locality
                ' replace the institution's; the postal code is kept.
                If Not Utilities.IsNullValue(ds.Tables(0).Rows(0)("id_sediusecundar")) Then
                    adresa_inst = ds.Tables(0).Rows(0)("adresaSediuSec")
                    localitate_inst = ds.Tables(0).Rows(0)("localitateSediuSec")
                End If

            End If
        End If


        ' Binding here raises comunicariDataBound for each row, after nr_comunicari and all
        ' heading fields are already set.
        comunicari.DataSource = ds.Tables("dsComunicari")
        comunicari.DataBind()

    End Sub
End Class
