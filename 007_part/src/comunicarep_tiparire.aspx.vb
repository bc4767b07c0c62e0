' Prints a batch of prior court communications for one dossier, one form per row returned by the
' ComunicarePrealabilaTiparire stored procedure. OnLoad reads the query string, the session and
' several queries to fill page fields: court address, dossier details, user initials, county
' parameter and postage stamp rows. It then binds the Repeater, which raises comunicariDataBound
' once per row. That handler builds the address, documents and venue wording for the row and
' toggles sections by the row's flags and the print format. Each form's heading is written later,
' at render time, by ScrieAntet from the same page fields, so every field must be set before
' DataBind and rendering.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data

Imports ECRIS.Court.BusinessLogic

Imports ECRIS.Court.Entities

Partial Public Class dosar_comunicarep_tiparire
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Each data row bound here becomes one printed communication form, and its item template holds
    ''' the labels filled by comunicariDataBound.
    ''' </summary>
    Protected WithEvents comunicari As Repeater
    Protected nume_complet_jud
    Protected nrDosar
    Protected cod_postal
    Protected adresa_inst
    Protected localitate_inst

    Private paginare_de_la
    Private paginare_pana_la
    ''' <summary>
    ''' Print mode read from the query string: 1 shows the completion date rows and hides the panel
    ''' and disclaimer, 0 hides sections whose filing fields already hold a value.
    ''' </summary>
    Private format
    ''' <summary>
    ''' County id compared with each row's id_judet so the county name is added only for other
    ''' counties; 0 when the parameter is missing.
    ''' </summary>
    Private id_judet_Bucuresti
    Private nume_utilizator
    Private prenume_utilizator
    Dim tipcomunicare As String = "1"
    Protected id_versiune As Int64
    ''' <summary>
    ''' Row count of the bound table, set in OnLoad before DataBind so each form can print "nr.
    ''' comunicare: k din n".
    ''' </summary>
    Dim nr_comunicari As Integer = 0

    Protected info_utilizator
    Protected timbru_postal_citatie_rand_1
    Protected timbru_postal_citatie_rand_2
    Protected timbru_postal_citatie_rand_3
    ''' <summary>
    ''' Stays Nothing unless one of the three stamp rows is empty; ScrieAntet prints it instead of
    ''' the rows when it is set.
    ''' </summary>
    Protected timbru_postal

    Protected obiect
    Protected categorie
    Protected stadiu_procesual
    Protected numar_vechi
    Protected id_tipstadiuprocesual
    Protected destinatar

    Protected Utils As New ExecutionsUtils

    ''' <summary>
    ''' Looks up the dossier only within the department held in the session, so an id from another
    ''' department, or an unknown id, returns Nothing and the heading shows an empty number.
    ''' </summary>
    Private Function GetNumarNationalByIDDosar(ByVal idDosar As Long) As String
        Dim numar_national As String = Nothing
        Dim dosarC As New DossierController
        Dim dosar As Dossier = dosarC.GetDosarByDosarIDDepartmentID(idDosar, Convert.ToInt32(Session("id_departament")))

        If dosar IsNot Nothing Then
            numar_national = dosar.Numar_national
        End If

        Return numar_national
    End Function

    ''' <summary>
    ''' Runs once per bound row during DataBind; header, footer and separator items fail the type
    ''' check and are left untouched.
    ''' </summary>
    Protected Sub comunicariDataBound(ByVal Sender As System.Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs)
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim acte As System.Text.StringBuilder
            Dim prefixLocatie, domiciliu, adresaNumit, adresaDestinatar As String
            Dim adresa As Object
            Dim row As DataRowView
            ' The bound table is read back only to know the last item index, which decides page
            ' breaks and the final-form row hiding.
            Dim dt As DataTable = CType(comunicari.DataSource, DataTable)
            Dim introdus As Object
            Dim locatie As String
            Dim valLocatie As Object
            Dim acteIds As String
            Dim lblPageBreak As Label

            ' Every form except the last is wrapped in a div with page-break-after, so each prints
            ' on its own page without a blank trailing page; with 3 rows, items 0 and 1 are
            ' wrapped and item 2 hides both labels.
            If e.Item.ItemIndex <> dt.Rows.Count - 1 Then
                lblPageBreak = CType(e.Item.FindControl("pageBreakFin1"), Label)
                lblPageBreak.Text = "<div style='page-break-after:always;'>"
                lblPageBreak = CType(e.Item.FindControl("pageBreakFin2"), Label)
                lblPageBreak.Text = "</div>"
            Else
                lblPageBreak = CType(e.Item.FindControl("pageBreakFin1"), Label)
                lblPageBreak.Visible = False
                lblPageBreak = CType(e.Item.FindControl("pageBreakFin2"), Label)
                lblPageBreak.Visible = False
            End If

            row = CType(e.Item.DataItem, DataRowView)
            introdus = ""
            ' The parentage phrase needs all three of sex, father and mother; if any is null,
            ' introdus stays empty and only the address wording follows the name.
            If Not Utilities.IsNullValue(row("sex")) And Not Utilities.IsNullValue(row("nume_tata")) And Not Utilities.IsNullValue(row("nume_mama")) Then
                ' A true sex value selects the masculine wording "fiul" and "născut", false the
                ' feminine "fiica" and "născută"; the birth date is added only when present.
                If CBool(row("sex")) Then
                    introdus = ", fiul lui <b>" & Inloc(row("nume_tata")) & "</b> şi al lui <b>" & Inloc(row("nume_mama")) & "</b>"
                    If Not Utilities.IsNullValue(row("data_nastere")) Then
                        introdus += ", născut la <b>" & Date2StringEx(row("data_nastere")) & "</b>"
                    End If
                Else
                    introdus = introdus & ", fiica lui <b>" & Inloc(row("nume_tata")) & "</b> şi a lui <b>" & Inloc(row("nume_mama")) & "</b> "
                    If Not Utilities.IsNullValue(row("data_nastere")) Then
                        introdus += ", născută la <b>" & Date2StringEx(row("data_nastere")) & "</b>"
                    End If
                End If
            End If

            prefixLocatie = ""
            domiciliu = ""
            adresaNumit = ""
            adresa = EncodeText(row("Adresa"))
            ' With the parameter missing, id_judet_Bucuresti is 0, so the county is appended for
            ' every row that has a county name and a nonzero id_judet.
            If row("id_judet") <> id_judet_Bucuresti AndAlso Utilities.HasValue(row("NumeJudet")) Then
                adresa += ", judeţul " & EncodeText(row("NumeJudet"))
            End If

            ' SetCorrectValue turns DBNull into Nothing, which matches none of the numbered cases
            ' and falls to the default domicile wording.
            Dim tipLocatie As Object = SetCorrectValue(row("tip_locatie_adresa"))
            ' Each location type sets two texts: domiciliu, which opens a bold span for the
            ' sentence about the recipient, and adresaNumit, where the address comes first. Types
            ' 4, 5, 6, 7 and 10 also set prefixLocatie with the detail text, so the recipient
            ' address carries the place name.
            If tipLocatie = 1 Then
                domiciliu = " având ultim domiciliu în <b>" & adresa
                adresaNumit = adresa & " ultimul domiciliu al "
            ElseIf tipLocatie = 2 Then
                domiciliu = " având reşedinţa în <b>" & adresa
                adresaNumit = adresa & " adresa de resedinta a "
            ElseIf tipLocatie = 3 Then
                domiciliu = " având sediul în <b>" & adresa
                adresaNumit = adresa & " sediul "
            ElseIf tipLocatie = 4 Then
                prefixLocatie = "Hotel " & EncodeText(row("tip_locatie_detalii")) & ", "
                domiciliu = " aflat în <b>Hotel " & EncodeText(row("tip_locatie_detalii")) & ", " & adresa
                adresaNumit = " Hotel " & EncodeText(row("tip_locatie_detalii")) & ", " & adresa & " adresa a "
            ElseIf tipLocatie = 5 Then
                prefixLocatie = "Spital " & EncodeText(row("tip_locatie_detalii")) & ", "
                domiciliu = " aflat în <b>Spital " & EncodeText(row("tip_locatie_detalii")) & ", " & adresa
                adresaNumit = " Spital " & EncodeText(row("tip_locatie_detalii")) & ", " & adresa & " adresa a "
            ElseIf tipLocatie = 6 Then
                prefixLocatie = "Unitatea militară " & EncodeText(row("tip_locatie_detalii")) & ", "
                domiciliu = " aflat în <b>Unitatea militară " & EncodeText(row("tip_locatie_detalii")) & ", " & adresa
                adresaNumit = " Unitatea militară " & EncodeText(row("tip_locatie_detalii")) & ", " & adresa & " adresa a "
            ElseIf tipLocatie = 7 Then
                prefixLocatie = "Penitenciar " & EncodeText(row("tip_locatie_detalii")) & ", "
                domiciliu = " aflat în <b>Penitenciar " & EncodeText(row("tip_locatie_detalii")) & ", " & adresa
                adresaNumit = " Penitenciar " & EncodeText(row("tip_locatie_detalii")) & ", " & adresa & " adresa a "
            ElseIf tipLocatie = 8 Then
                domiciliu = " având Adresa aleasă de corespondenţă <b>" & adresa
                adresaNumit = adresa & " adresa aleasă de corespondenţă  a "
            ElseIf tipLocatie = 9 Then
                domiciliu = " având Loc de desfăşurare a activităţii <b>" & adresa
                adresaNumit = adresa & " locul de desfăşurare a activităţii a"
            ElseIf tipLocatie = 10 Then
                prefixLocatie = "Căpitănia Portului " & EncodeText(row("tip_locatie_detalii")) & ", "
                domiciliu = " aflat în <b>Căpitănia Portului " & EncodeText(row("tip_locatie_detalii")) & ", " & adresa
                adresaNumit = " Căpitănia Portului " & EncodeText(row("tip_locatie_detalii")) & ", " & adresa & " adresa a "
            ElseIf tipLocatie = 11 Then
                domiciliu = " având Domiciliu / Reşedinţă în străinătate în <b>" & adresa
                adresaNumit = adresa & " Domiciliu / Reşedinţă în străinătate a "
            Else
                prefixLocatie = ""
                domiciliu = " având Domiciliu în <b>" & adresa
                adresaNumit = adresa & " domiciliu al "
            End If

            ' An empty venue value is treated as "1", so a row with no venue gets "sediul
            ' Primăriei "; "2" gives "sediul instanţei ", and any other value leaves locatie
            ' empty.
            valLocatie = Inloc(row("val_LocatiePrezentare"))
            locatie = ""
            If String.IsNullOrEmpty(CStr(valLocatie)) Then
                valLocatie = "1"
            End If
            If valLocatie = "1" Then
                locatie = "sediul Primăriei "
            End If
            If valLocatie = "2" Then
                locatie = "sediul instanţei "
            End If

            ' A DBNull list becomes "" through CStr(Nothing), which prints "-"; the empty string
            ' then splits to one empty element and matches no code below.
            acteIds = CStr(SetCorrectValue(row("val_ActeTrimitere")))
            acte = New System.Text.StringBuilder
            If String.IsNullOrEmpty(acteIds) Then
                acte.Append("-")
                acteIds = ""
            End If
            ' Codes are matched as whole items after spaces are removed, so "1, 16" becomes
            ' "1,16", splits to {"1","16"} and yields "adresa, cerere de apel, "; "16" does not
            ' match "1". Output follows the order of these checks, not the stored order, and each
            ' text keeps its trailing ", ".
            If Array.IndexOf(acteIds.Replace(" ", "").Split(","c), "16") >= 0 Then
                acte.Append("adresa, ")
            End If
            If Array.IndexOf(acteIds.Replace(" ", "").Split(","c), "1") >= 0 Then
                acte.Append("cerere de apel, ")
            End If
            If Array.IndexOf(acteIds.Replace(" ", "").Split(","c), "2") >= 0 Then
                acte.Append("cerere de apel – incident, ")
            End If
            If Array.IndexOf(acteIds.Replace(" ", "").Split(","c), "3") >= 0 Then
                acte.Append("cerere de apel – provocat, ")
            End If
            If Array.IndexOf(acteIds.Replace(" ", "").Split(","c), "4") >= 0 Then
                acte.Append("cerere de chemare în garanţie, ")
            End If
            If Array.IndexOf(acteIds.Replace(" ", "").Split(","c), "5") >= 0 Then
                acte.Append("cerere de interogare, ")
            End If
            If Array.IndexOf(acteIds.Replace(" ", "").Split(","c), "6") >= 0 Then
                acte.Append("cerere de recurs, ")
            End If
            If Array.IndexOf(acteIds.Replace(" ", "").Split(","c), "7") >= 0 Then
                acte.Append("cerere intervenţie, ")
            End If
            If Array.IndexOf(acteIds.Replace(" ", "").Split(","c), "8") >= 0 Then
                acte.Append("cerere modificată, ")
            End If
            If Array.IndexOf(acteIds.Replace(" ", "").Split(","c), "9") >= 0 Then
                acte.Append("cerere principală, ")
            End If
            If Array.IndexOf(acteIds.Replace(" ", "").Split(","c), "10") >= 0 Then
                acte.Append("cerere reconvenţională, ")
            End If
            If Array.IndexOf(acteIds.Replace(" ", "").Split(","c), "11") >= 0 Then
                acte.Append("citaţie, ")
            End If
            If Array.IndexOf(acteIds.Replace(" ", "").Split(","c), "12") >= 0 Then
                acte.Append("expertiza, ")
            End If
            If Array.IndexOf(acteIds.Replace(" ", "").Split(","c), "13") >= 0 Then
                acte.Append("interogatoriu, ")
            End If
            If Array.IndexOf(acteIds.Replace(" ", "").Split(","c), "14") >= 0 Then
                acte.Append("înscrisuri, ")
            End If
            If Array.IndexOf(acteIds.Replace(" ", "").Split(","c), "15") >= 0 Then
                acte.Append("întâmpinare, ")
            End If
            If Array.IndexOf(acteIds.Replace(" ", "").Split(","c), "17") >= 0 Then
                acte.Append("Raport art. 493 NCPC (raport de admisibilitate în principiu), ")
            End If
            ' The same condition, institution 1 and a civil case in appeal, also drives
            ' acteProcedura4 and the comunicareProcFiltru section below.
            If Session("id_institutie_curenta") = 1 AndAlso IsCivilCaseInAppeal(CLng(id_dosar)) Then
                acte.Append("în câte un exemplar, ")
            End If

            ' Joined with a space even when there is no prefix, so a plain address prints with one
            ' leading space.
            adresaDestinatar = prefixLocatie & " " & adresa

            CType(e.Item.FindControl("introdusL1"), Label).Text = introdus
            CType(e.Item.FindControl("introdusL2"), Label).Text = introdus
            CType(e.Item.FindControl("introdusL3"), Label).Text = introdus
            CType(e.Item.FindControl("introdusL4"), Label).Text = introdus
            CType(e.Item.FindControl("adresaDestinatar"), Label).Text = adresaDestinatar
            CType(e.Item.FindControl("adresaNumitului"), Label).Text = adresaNumit
            CType(e.Item.FindControl("adresaNumitului2"), Label).Text = adresaNumit
            CType(e.Item.FindControl("adresaDestinatar2"), Label).Text = adresaDestinatar
            CType(e.Item.FindControl("adresaDestinatar3"), Label).Text = adresaDestinatar
            CType(e.Item.FindControl("adresa2"), Label).Text = adresaDestinatar
            CType(e.Item.FindControl("lblDestinatarFiltru"), Label).Text = adresaDestinatar
            CType(e.Item.FindControl("domiciliuUpdated"), Label).Text = domiciliu
            ' The heading is not written here: the placeholder calls ScrieAntet when it renders,
            ' so it uses the page fields as they stand at render time.
            CType(e.Item.FindControl("phAntet"), PlaceHolder).SetRenderMethodDelegate(AddressOf ScrieAntet)
            CType(e.Item.FindControl("acteProcedura"), Label).Text = acte.ToString
            CType(e.Item.FindControl("acteProcedura2"), Label).Text = acte.ToString
            CType(e.Item.FindControl("acteProcedura3"), Label).Text = acte.ToString
            ' Only in the institution 1 civil appeal case does this label get the documents list,
            ' with ": " before it; otherwise it is empty.
            CType(e.Item.FindControl("acteProcedura4"), Label).Text = IIf(Session("id_institutie_curenta") = 1 AndAlso IsCivilCaseInAppeal(CLng(id_dosar)), ": " & acte.ToString, "")
            CType(e.Item.FindControl("locatieDetalii"), Label).Text = locatie & " " & Inloc(row("val_LocatieDetalii"))
            CType(e.Item.FindControl("locatieDetalii2"), Label).Text = locatie & " " & Inloc(row("val_LocatieDetalii"))
            CType(e.Item.FindControl("locatieDetalii3"), Label).Text = locatie & " " & Inloc(row("val_LocatieDetalii"))
            CType(e.Item.FindControl("locatieDetalii4"), Label).Text = locatie & " " & Inloc(row("val_LocatieDetalii"))
            ' Drops the word "sediul" from the venue for this label, so "sediul Primăriei " prints
            ' as " Primăriei " before the details.
            CType(e.Item.FindControl("locatieDetalii5"), Label).Text = locatie.Replace("sediul", "") & " " & Inloc(row("val_LocatieDetalii"))

            ' For the court venue, the first label also gets court and department names, the room
            ' and the hours for collecting documents; locatieDetalii4 gets only the names.
            If valLocatie = "2" Then
                Dim lblLocatie As Label = CType(e.Item.FindControl("locatieDetalii"), Label)
                ' The court name comes uppercased and trimmed from the session, while the
                ' department name and the room and hours values are added without HTML encoding.
                lblLocatie.Text += UCase(Trim(Session("nume_institutie"))) & ", " & Session("nume_dep") & ", " & Inloc(row("camera_ridicare_acte")) & ", în zilele lucrătoare, între orele " & Inloc(row("ore_ridicare_acte"))
                lblLocatie = CType(e.Item.FindControl("locatieDetalii4"), Label)
                lblLocatie.Text += UCase(Trim(Session("nume_institutie"))) & ", " & Session("nume_dep")
            End If

            ' A participant name marks a represented party: its name fills the recipient labels
            ' and the three "prin" labels read as representative type, party name and party role.
            ' Without one, only the party role is shown in bold and the recipient labels keep
            ' their markup text.
            If Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("numeparticipant")))) Then
                CType(e.Item.FindControl("destinatar"), Label).Text = EncodeText(row("numeparticipant"))
                CType(e.Item.FindControl("numeNumit"), Label).Text = EncodeText(row("numeparticipant"))
                CType(e.Item.FindControl("numeNumit2"), Label).Text = EncodeText(row("numeparticipant"))
                CType(e.Item.FindControl("numeNumit3"), Label).Text = EncodeText(row("numeparticipant"))
                CType(e.Item.FindControl("destinatar2Label"), Label).Text = EncodeText(row("numeparticipant"))
                CType(e.Item.FindControl("destinatar2"), Label).Text = EncodeText(row("numeparticipant"))
                CType(e.Item.FindControl("destinatar3"), Label).Text = EncodeText(row("numeparticipant"))
                CType(e.Item.FindControl("prinReclamant"), Label).Text = "<b>" + EncodeText(row("TipReprezentant")) + "</b> al " + EncodeText(row("NumeParte")) + " cu calitatea de " + EncodeText(row("tipparteindosar"))
                CType(e.Item.FindControl("prinReclamant1"), Label).Text = "<b>" + EncodeText(row("TipReprezentant")) + "</b> al " + EncodeText(row("NumeParte")) + " cu calitatea de " + EncodeText(row("tipparteindosar"))
                CType(e.Item.FindControl("prinReclamant2"), Label).Text = "<b>" + EncodeText(row("TipReprezentant")) + "</b> al " + EncodeText(row("NumeParte")) + " cu calitatea de " + EncodeText(row("tipparteindosar"))
            Else
                CType(e.Item.FindControl("prinReclamant"), Label).Text = "<b>" + EncodeText(row("tipparteindosar")) + "</b>"
                CType(e.Item.FindControl("prinReclamant1"), Label).Text = "<b>" + EncodeText(row("tipparteindosar")) + "</b>"
                CType(e.Item.FindControl("prinReclamant2"), Label).Text = "<b>" + EncodeText(row("tipparteindosar")) + "</b>"
            End If

            ' Format 1 drops the panel and disclaimer; hide4 then depends on the row's flag for
            ' the admissibility report communication.
            If format = 1 Then
                CType(e.Item.FindControl("completPanel"), Panel).Visible = False
                CType(e.Item.FindControl("disclaimer"), Label).Visible = False
                CType(e.Item.FindControl("hide4"), TableRow).Visible = row("comunicareRaportAdmisibilitate")
            End If

            ' The regularisation table is shown when any one of its three flags is set, while each
            ' line inside it follows its own flag below.
            CType(e.Item.FindControl("regularizareTable"), Table).Visible = row("depuneActe") OrElse row("indicaDetalii") OrElse row("achitareTaxa")
            CType(e.Item.FindControl("depuneRow"), TableRow).Visible = row("depuneActe")
            CType(e.Item.FindControl("cerereChemareRow"), Label).Visible = row("cerereChemare")
            CType(e.Item.FindControl("inscrisuri"), Label).Visible = row("inscrisuriDoveditoare")
            CType(e.Item.FindControl("reprezentant"), Label).Visible = row("calitateReprezentant")
            CType(e.Item.FindControl("extras"), Label).Visible = row("extrasCarte")
            CType(e.Item.FindControl("indeplinireProcedura"), Label).Visible = row("dovadaIndeplinire")
            CType(e.Item.FindControl("indica"), TableRow).Visible = row("indicaDetalii")
            CType(e.Item.FindControl("numeParat"), Label).Visible = row("numeParat")
            CType(e.Item.FindControl("detaliiParti"), Label).Visible = row("domiciliuParti")
            CType(e.Item.FindControl("CNP"), Label).Visible = row("codParte")
            CType(e.Item.FindControl("domiciliu"), Label).Visible = row("domiciliuComunicari")
            CType(e.Item.FindControl("reprezentantDetalii"), Label).Visible = row("numeReprezentant")
            CType(e.Item.FindControl("obiect"), Label).Visible = row("obiectCerere")
            CType(e.Item.FindControl("valoare"), Label).Visible = row("valoareObiect")
            CType(e.Item.FindControl("detaliiImobil"), Label).Visible = row("adresaImobil")
            CType(e.Item.FindControl("motive"), Label).Visible = row("motivCerere")
            CType(e.Item.FindControl("dovezi"), Label).Visible = row("doveziCerere")
            CType(e.Item.FindControl("taxaTimbru"), TableRow).Visible = row("achitareTaxa")
            CType(e.Item.FindControl("sanctiuneObligatie"), Label).Visible = row("sanctiuneObligatie")

            ' A completion date row is shown only when its column has a value and the format is 1,
            ' so format 0 prints these tables without their date rows.
            CType(e.Item.FindControl("dataEmitereComunicare"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("dataEmitereComunicare")))) And format = 1
            CType(e.Item.FindControl("dataComunicare"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("dataComunicare")))) And format = 1
            CType(e.Item.FindControl("dataRestituirii"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("dataRestituirii")))) And format = 1
            CType(e.Item.FindControl("termenLipsuri"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("termenComunicare")))) And format = 1
            CType(e.Item.FindControl("indeplinireObligatii"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("indeplinireObligatii")))) And format = 1
            CType(e.Item.FindControl("neindeplinireObligatii"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("neindeplinireObligatii")))) And format = 1

            ' The filter report section needs the institution 1 civil appeal condition and the row
            ' flag; its date rows are set only when the condition holds, so otherwise they keep
            ' their markup defaults.
            CType(e.Item.FindControl("comunicareProcFiltru"), Table).Visible = Session("id_institutie_curenta") = 1 AndAlso IsCivilCaseInAppeal(CLng(id_dosar)) AndAlso row("comunicareRaportAdmisibilitate")
            If Session("id_institutie_curenta") = 1 AndAlso IsCivilCaseInAppeal(CLng(id_dosar)) Then
                CType(e.Item.FindControl("trFiltruDataEmitere"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("dataEmitereRaport")))) And format = 1
                CType(e.Item.FindControl("trFiltruDataComunicare"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("dataComunicareaRaport")))) And format = 1
                CType(e.Item.FindControl("trFiltruDataRestituire"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("dataRestituireRaport")))) And format = 1
                CType(e.Item.FindControl("trFiltruDataTermenComunicare"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("dataTermenDepunereRaport")))) And format = 1
                CType(e.Item.FindControl("trFiltruDataDepunere"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("dataDepusReclamantRaport")))) And format = 1
                CType(e.Item.FindControl("trFiltruDataNedepunere"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("dataNedepusReclamantRaport")))) And format = 1
            End If

            ' The defendant and claimant sections follow the same pattern: the table by its flag,
            ' each date row by a filled column and format 1.
            CType(e.Item.FindControl("comunicareParat"), Table).Visible = row("comunicareParat")
            CType(e.Item.FindControl("dataEmitereParat"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("dataEmitereParat")))) And format = 1
            CType(e.Item.FindControl("restituireParat"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("restituireParat")))) And format = 1
            CType(e.Item.FindControl("dataParat"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("dataParat")))) And format = 1
            CType(e.Item.FindControl("termenParat"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("termenParat")))) And format = 1
            CType(e.Item.FindControl("depusParat"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("depusParat")))) And format = 1
            CType(e.Item.FindControl("nedepusParat"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("nedepusParat")))) And format = 1

            CType(e.Item.FindControl("comunicareReclamant"), Table).Visible = row("comunicareReclamant")
            CType(e.Item.FindControl("dataEmitereReclamant"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("dataEmitereReclamant")))) And format = 1
            CType(e.Item.FindControl("restituireReclamant"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("restituireReclamant")))) And format = 1
            CType(e.Item.FindControl("dataReclamant"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("dataReclamant")))) And format = 1
            CType(e.Item.FindControl("termenReclamant"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("termenReclamant")))) And format = 1
            CType(e.Item.FindControl("depusReclamant"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("depusReclamant")))) And format = 1
            CType(e.Item.FindControl("nedepusReclamant"), TableRow).Visible = Not String.IsNullOrEmpty(CStr(SetCorrectValue(row("nedepusReclamant")))) And format = 1

            Dim lblInfoUtilizator As Label = CType(e.Item.FindControl("info_utilizator"), Label)
            ' Every footer label gets first-name and last-name initials, the current time and a
            ' 1-based counter; item index 1 of 5 rows ends with "nr. comunicare: 2 din 5".
            lblInfoUtilizator.Text = Left(prenume_utilizator, 1) & "." & Left(nume_utilizator, 1) & ". " & Now & ", nr. comunicare: " & e.Item.ItemIndex + 1 & " din " & nr_comunicari
            Dim lblComAdresaEnd As Label = CType(e.Item.FindControl("lblComAdresaEnd"), Label)
            lblComAdresaEnd.Text = Left(prenume_utilizator, 1) & "." & Left(nume_utilizator, 1) & ". " & Now & ", nr. comunicare: " & e.Item.ItemIndex + 1 & " din " & nr_comunicari
            Dim lblComAdresaEnd2 As Label = CType(e.Item.FindControl("lblComAdresaEnd2"), Label)
            lblComAdresaEnd2.Text = Left(prenume_utilizator, 1) & "." & Left(nume_utilizator, 1) & ". " & Now & ", nr. comunicare: " & e.Item.ItemIndex + 1 & " din " & nr_comunicari
            Dim lblComAdresaEnd3 As Label = CType(e.Item.FindControl("lblComAdresaEnd3"), Label)
            lblComAdresaEnd3.Text = Left(prenume_utilizator, 1) & "." & Left(nume_utilizator, 1) & ". " & Now & ", nr. comunicare: " & e.Item.ItemIndex + 1 & " din " & nr_comunicari
            Dim lblComAdresaEnd4 As Label = CType(e.Item.FindControl("lblComAdresaEnd4"), Label)
            lblComAdresaEnd4.Text = Left(prenume_utilizator, 1) & "." & Left(nume_utilizator, 1) & ". " & Now & ", nr. comunicare: " & e.Item.ItemIndex + 1 & " din " & nr_comunicari

            ' In format 0, a section whose filing column is filled is hidden, overriding the flag
            ' set above; the hide1 to hide3 rows are then hidden by which of the three later
            ' sections remain, and hide4 is always hidden.
            If format = 0 Then
                If Not TypeOf row("indeplinireObligatii") Is DBNull Then
                    CType(e.Item.FindControl("regularizareTable"), Table).Visible = False
                End If
                If Not TypeOf row("depusParat") Is DBNull Then
                    CType(e.Item.FindControl("comunicareParat"), Table).Visible = False
                End If
                If Not TypeOf row("depusReclamant") Is DBNull Then
                    CType(e.Item.FindControl("comunicareReclamant"), Table).Visible = False
                End If
                If Not TypeOf row("dataDepusReclamantRaport") Is DBNull Then
                    CType(e.Item.FindControl("comunicareProcFiltru"), Table).Visible = False
                End If
                ' hide1 stays only if at least one of the defendant, claimant or filter sections
                ' is still visible, hide2 if the claimant or filter section is, and hide3 if the
                ' filter section is.
                If Not CType(e.Item.FindControl("comunicareParat"), Table).Visible And Not CType(e.Item.FindControl("comunicareReclamant"), Table).Visible And Not CType(e.Item.FindControl("comunicareProcFiltru"), Table).Visible Then
                    CType(e.Item.FindControl("hide1"), TableRow).Visible = False
                End If
                If Not CType(e.Item.FindControl("comunicareReclamant"), Table).Visible And Not CType(e.Item.FindControl("comunicareProcFiltru"), Table).Visible Then
                    CType(e.Item.FindControl("hide2"), TableRow).Visible = False
                End If
                If Not CType(e.Item.FindControl("comunicareProcFiltru"), Table).Visible Then
                    CType(e.Item.FindControl("hide3"), TableRow).Visible = False
                End If
                CType(e.Item.FindControl("hide4"), TableRow).Visible = False
            End If

            ' On the last form in format 1, the sections are checked in reverse page order,
            ' filter, claimant, defendant, regularisation, and only the hide row matching the
            ' first visible one is hidden.
            If format = 1 And e.Item.ItemIndex = dt.Rows.Count - 1 Then
                If CType(e.Item.FindControl("comunicareProcFiltru"), Table).Visible Then
                    CType(e.Item.FindControl("hide4"), TableRow).Visible = False
                ElseIf CType(e.Item.FindControl("comunicareReclamant"), Table).Visible Then
                    CType(e.Item.FindControl("hide3"), TableRow).Visible = False
                ElseIf CType(e.Item.FindControl("comunicareParat"), Table).Visible Then
                    CType(e.Item.FindControl("hide2"), TableRow).Visible = False
                ElseIf CType(e.Item.FindControl("regularizareTable"), Table).Visible Then
                    CType(e.Item.FindControl("hide1"), TableRow).Visible = False
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' Runs before the query string and session are read for the queries below.
        libSecurity_load()

        Dim MC As New MasterConfigController()

        ' id_dosar is read from the query string here and reused by every query and by
        ' IsCivilCaseInAppeal in the row handler.
        id_dosar = Me.Request.QueryString("id_dosar")
        id_versiune = Me.Request.QueryString("id_versiune")
        nrDosar = GetNumarNationalByIDDosar(id_dosar)
        paginare_de_la = Me.Request.QueryString("NrPageStart")
        paginare_pana_la = Me.Request.QueryString("NrPageEnd")
        format = Me.Request.QueryString("format")

        sql_cnt = New CSQL(Me.Page)
        Dim sql As New CSQL_sql(Me.Page)

        ' Session values are used as a set when any one of the three is non-empty, so a missing
        ' one prints empty. Only when all three are empty is the institution view queried, which
        ' uppercases address and locality but not the postal code.
        If Len(Session("adresa_departament")) > 0 Or Len(Session("localitate_departament")) > 0 Or Len(Session("cod_postal_departament")) > 0 Then
            adresa_inst = Session("adresa_departament")
            localitate_inst = Session("localitate_departament")
            cod_postal = Session("cod_postal_departament")
        Else
            sql.OpenX("SELECT adresa, localitate, cod_postal FROM v_N_Institutie_Informatii_Complete NOLOCK WHERE id=" & Session("id_institutie_curenta"))
            If Not sql.EOF Then
                adresa_inst = UCase(sql.Da("adresa"))
                localitate_inst = UCase(sql.Da("localitate"))
                cod_postal = sql.Da("cod_postal")
            End If
        End If

        ' The object text is the free-text obiect when no object type is set; otherwise it is the
        ' type name plus " " and the detail, and a null detail makes ' ' + detail null so ISNULL
        ' turns it into nothing. A type "X" with a null detail prints as "X".
        sql.OpenX("SELECT id_tipstadiuprocesual, " & _
                  "CASE WHEN id_tipobiectdosar IS NULL THEN obiect ELSE tipobiectdosar + ISNULL(' ' + obiectdosar, '') END AS obiect, " & _
                  "tipcategoriecaz, tipstadiuprocesual, id_tipcategoriecaz, numar_chr " & _
                        "FROM v_Dosar_Informatii_Complete WITH(NOLOCK) " & _
                  "WHERE id_dosar = " & CLng(id_dosar))
        ' When the dossier is not in the view, the heading falls back to an empty object and
        ' undefined category and stage, with both type ids set to 0.
        If Not sql.EOF Then
            obiect = sql.Da("obiect")
            categorie = sql.Da("tipcategoriecaz")
            stadiu_procesual = sql.Da("tipstadiuprocesual")
            id_tipcategoriecaz = sql.Da("id_tipcategoriecaz")

            If Not Utilities.IsNullValue(sql.Da("numar_chr")) Then
                numar_vechi = CStr(sql.Da("numar_chr"))
            End If

            id_tipstadiuprocesual = sql.Da("id_tipstadiuprocesual")
        Else
            obiect = ""
            categorie = "-nedefinită-"
            stadiu_procesual = "-nedefinit-"
            id_tipcategoriecaz = 0
            id_tipstadiuprocesual = "0"
        End If


        ' Names the panel of judges responsible for the dossier, or "-" when the join finds none.
        sql_cnt.OpenX("select b.nume as complet from Dosar a join complet b on a.complet_responsabil=b.id_complet where a.id_dosar= " & CLng(id_dosar))
        If Not sql_cnt.EOF Then
            nume_complet_jud = sql_cnt.Da("complet")
        Else
            nume_complet_jud = "-"
        End If

        'info utilizator
        sql_cnt.Open("SELECT nume, prenume, functie FROM v_Personal_Informatii_Complete NOLOCK WHERE id_personal=" & Session("id_user"))
        ' Surname and first name are kept for the per-form footer, which repeats the initials with
        ' its own timestamp.
        If Not sql_cnt.EOF Then
            nume_utilizator = sql_cnt.Da("nume")
            prenume_utilizator = sql_cnt.Da("prenume")
            info_utilizator = Left(prenume_utilizator, 1) & "." & Left(nume_utilizator, 1) & ". " & Now
        End If


        ' The parameter is read through MasterConfigController and must be set before DataBind,
        ' since the row handler compares against it.
        Dim id_judet_Bucuresti_tmp As Object = MC.GetParameters("id_judet_Bucuresti").Valoare_int
        If Not IsNull(id_judet_Bucuresti_tmp) Then
            id_judet_Bucuresti = id_judet_Bucuresti_tmp
        Else
            id_judet_Bucuresti = 0
        End If

        ' Each of the three stamp rows is fetched separately; if any is empty, timbru_postal is
        ' set and the heading shows "-neconfigurat-" instead of all three rows.
        timbru_postal_citatie_rand_1 = MC.GetParameters("timbru_postal_citatie_rand_1").Valoare_str
        If timbru_postal_citatie_rand_1.ToString.Length = 0 Then
            timbru_postal = "-neconfigurat-"
        End If

        timbru_postal_citatie_rand_2 = MC.GetParameters("timbru_postal_citatie_rand_2").Valoare_str
        If timbru_postal_citatie_rand_2.ToString.Length = 0 Then
            timbru_postal = "-neconfigurat-"
        End If

        timbru_postal_citatie_rand_3 = MC.GetParameters("timbru_postal_citatie_rand_3").Valoare_str
        If timbru_postal_citatie_rand_3.ToString.Length = 0 Then
            timbru_postal = "-neconfigurat-"
        End If

        Dim storedProcName As String = "ComunicarePrealabilaTiparire"
        Dim ds As New DataSet

        ' Holds the five procedure parameters, all taken as received from the query string or the
        ' page field.
        Dim sqlParam(5) As SqlParameter

        '@id_dosar
        sqlParam(0) = New SqlParameter("@id_dosar", id_dosar)

        '@id_versiune
        sqlParam(1) = New SqlParameter("@id_versiune", id_versiune)

        '@tipcomunicare
        sqlParam(2) = New SqlParameter("@tipcomunicare", tipcomunicare)

        '@start_index
        sqlParam(3) = New SqlParameter("@start_index", paginare_de_la)

        '@end_index
        sqlParam(4) = New SqlParameter("@end_index", paginare_pana_la)

        ' The result table is named dsComunicari so it can be bound by name below.
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.StoredProcedure, storedProcName, ds, New String() {"dsComunicari"}, sqlParam)

        ' The count must be known before binding for the "k din n" footer. A secondary seat on the
        ' first row replaces address and locality in every heading, while the postal code keeps
        ' the earlier value.
        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                nr_comunicari = ds.Tables(0).Rows.Count
                If Not Utilities.IsNullValue(ds.Tables(0).Rows(0).Item("id_sediusecundar")) Then
                    adresa_inst = ds.Tables(0).Rows(0).Item("adresaSediuSec")
                    localitate_inst = ds.Tables(0).Rows(0).Item("localitateSediuSec")
                End If
            End If
        End If

        ' DataBind raises comunicariDataBound for each row synchronously, so all fields used there
        ' have to be set above this point.
        comunicari.DataSource = ds.Tables("dsComunicari")
        comunicari.DataBind()


        ' The base OnLoad is called only after binding, so handlers attached to the page's Load
        ' event run with the forms already built.
        MyBase.OnLoad(e)

    End Sub

    ''' <summary>
    ''' Convert.ToString gives "" for Nothing and DBNull, so missing columns print as empty text
    ''' rather than failing.
    ''' </summary>
    ' The court's heading of each form and the postage stamp, as the markup wrote them inline.
    Private Sub ScrieAntet(ByVal w As HtmlTextWriter, ByVal container As Control)
        ' Writes the heading as three paragraphs: court and department with address and postal
        ' code, the postage text, and the dossier line with panel, category, stage and object.
        ' Every value goes through EncodeText.
        w.Write("<p>" & EncodeText(Session("nume_institutie")) & ", " & EncodeText(Session("nume_dep")) & "<br />" & EncodeText(adresa_inst) & ", " & EncodeText(localitate_inst) & ", cod poştal " & EncodeText(cod_postal) & "</p>")
        ' The two-argument If returns timbru_postal when it is not Nothing, otherwise the three
        ' stamp rows joined by spaces.
        w.Write("<p>" & EncodeText(If(timbru_postal, timbru_postal_citatie_rand_1 & " " & timbru_postal_citatie_rand_2 & " " & timbru_postal_citatie_rand_3)) & "</p>")
        w.Write("<p>Dosar nr. <b>" & EncodeText(nrDosar) & "</b>, complet " & EncodeText(nume_complet_jud) & ", " & EncodeText(categorie) & ", " & EncodeText(stadiu_procesual) & ", obiect: " & EncodeText(obiect) & "</p>")
    End Sub

    ''' <summary>
    ''' Values from rows and the session go through Server.HtmlEncode, so only the literal tags
    ''' written by this code act as markup inside the labels.
    ''' </summary>
    Private Function EncodeText(ByVal value As Object) As String
        Return Server.HtmlEncode(Convert.ToString(value))
    End Function

    ''' <summary>
    ''' Maps DBNull to Nothing so callers can use CStr, which turns Nothing into "", and
    ''' String.IsNullOrEmpty instead of testing for DBNull; any other value is returned unchanged.
    ''' </summary>
    Protected Function SetCorrectValue(ByVal data) As Object
        If TypeOf (data) Is DBNull Then
            Return Nothing
        Else
            Return data
        End If
    End Function

End Class
