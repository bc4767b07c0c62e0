' Records, for each party-address pair of a case, the settings of a prior communication: documents
' to file, details to indicate, stamp tax, defendant and claimant communications, summons notes
' and a report section. OnLoad runs the security checks, reads request values and sets the
' pagination bounds. When the request carries no action, it binds the party list, and
' RepeaterDataBound configures each row as it is bound. On postback, saveForm validates the rows,
' creates a version if there is none, and sends one add or delete call per row, while deleteForm
' removes the whole version and leaves the page. OnPreRender then reloads the saved communications
' through SetExistingData, unless addAnotherUser asked it not to, and HideData sets which sections
' of each row are shown.
Imports ROComponents.Forms
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ADODB.DataTypeEnum
Imports ADODB.ParameterDirectionEnum
Imports ROModules

''' <summary>
''' A page object serves one request, so id_versiune, doNotExecute, partiArrl and the other fields
''' are set again on every request, by OnLoad, by the event handlers and by OnPreRender.
''' </summary>
Public Class dosar_comunicarep_creare
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents uxMainMenu As _controls_TopMenu
    Protected WithEvents errorLabel As Label
    Protected WithEvents partiRepeater As Repeater
    Protected WithEvents submitButton As Button
    Protected WithEvents deleteButton As Button
    Protected WithEvents form_comunicarip As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Raw "actiune" request value. When it is empty, OnLoad rebinds the party list from the
    ''' database; otherwise the repeater keeps the items it restores on postback.
    ''' </summary>
    Private _RealActiune As String

    ''' <summary>
    ''' Read in OnLoad, with "9pt" as the default when the request omits it.
    ''' </summary>
    Dim marime_stil_4
    ''' <summary>
    ''' Read in OnLoad, with 6 as the default when the request omits it.
    ''' </summary>
    Dim nr_randuri_goale
    ''' <summary>
    ''' Communication type passed to every stored procedure this page calls (add, delete, and the
    ''' saved-data query), fixed at "1" here.
    ''' </summary>
    Private tipcomunicare As String = "1"
    ''' <summary>
    ''' Start and end of the row window passed to the party list procedure; OnLoad fills in missing
    ''' or zero values from numar_maxim.
    ''' </summary>
    Protected paginare_de_la
    Protected paginare_pana_la
    ''' <summary>
    ''' Number of party-address rows for the case, counted in OnLoad and used to cap the default end
    ''' of the row window.
    ''' </summary>
    Protected numar_maxim
    Dim temp_id_participant
    Protected id_tipstadiuprocesual
    ''' <summary>
    ''' Party ids already bound, in binding order; a repeated id means the row is another address of
    ''' the same party. RepeaterDataBound reads it, so OnLoad creates it just before DataBind.
    ''' </summary>
    Private partiArrl As ArrayList
    Private Utils As New ExecutionsUtils
    ''' <summary>
    ''' Set by addAnotherUser so that OnPreRender skips SetExistingData for that request; otherwise
    ''' the saved values would be written back over the row that was just cleared.
    ''' </summary>
    Private doNotExecute As Boolean = False
    ''' <summary>
    ''' Secondary seat id. It comes from ddlSediuSec in OnLoad and saveForm, and SetExistingData
    ''' replaces it with the saved value when one exists. A value of 0 means none and is sent to the
    ''' add procedure as NULL.
    ''' </summary>
    Protected id_sediusecundar As Long
    Public sql_dosar As CSQL
    ''' <summary>
    ''' Version that groups this case's communications. It is read from the request in OnLoad,
    ''' created by saveForm when it is not positive, used by SetExistingData and deleteForm, and
    ''' written back into the form in OnPreRender.
    ''' </summary>
    Protected id_versiune As Integer

    ''' <summary>
    ''' Typed view of the request's profile; the cast fails if the configured profile is not a
    ''' DefaultProfile.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Typed view of the running application object, cast to the site's global class.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Deletes the communications of the current version and type in one call, naming no single
    ''' communication, then goes back to the case's citation page. A return value other than "0"
    ''' keeps the user here and appends the code to the message, so a return of 3 shows the text
    ''' followed by 3.
    ''' </summary>
    Protected Sub deleteForm(ByVal Sender As Object, ByVal e As System.EventArgs)
        cmd = New CStoredProc(Page)
        cmd.ProcName = "ComunicarePrealabila_Sterge"

        cmd.AddParam("RetVal", adInteger, adParamReturnValue)
        cmd.AddParam("id_versiune", adBigInt, adParamInput)
        cmd.AddParam("tipcomunicare", adInteger, adParamInput)

        cmd.Param("id_versiune") = id_versiune
        cmd.Param("tipcomunicare") = tipcomunicare

        cmd.Run()

        Dim vRet As String = cmd.Param("RetVal")
        If vRet <> "0" Then
            errorLabel.Text = "Eroare la crearea comunicării." & cmd.Param("RetVal")
            Exit Sub
        End If

        ' Redirect with a single argument ends the request, so OnPreRender does not run and does
        ' not try to reload the deleted data.
        Response.Redirect("dosar_citative.aspx?id_dosar=" & id_dosar)
    End Sub
    ''' <summary>
    ''' Works depth-first, so children are cleared before the control itself. The type test is
    ''' exact, so a class derived from CheckBox or TextBox, such as RadioButton, is left as it is.
    ''' Hidden fields, drop-downs and list boxes are not touched either, which is why addAnotherUser
    ''' resets its hidden fields by hand.
    ''' </summary>
    Private Sub ClearControls(ByVal c As Control)
        If c.HasControls Then
            For Each child As Control In c.Controls
                ClearControls(child)
            Next
        End If

        If c.GetType() Is GetType(CheckBox) Then
            DirectCast(c, CheckBox).Checked = False
        End If

        If c.GetType() Is GetType(TextBox) Then
            DirectCast(c, TextBox).Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Turns the clicked row into a blank entry with default terms, so the same party-address row
    ''' can start a new communication on the next save.
    ''' </summary>
    Protected Sub addAnotherUser(ByVal Sender As Object, ByVal e As System.EventArgs)
        ' The button must sit exactly four containers below its RepeaterItem in the markup; any
        ' other nesting makes this cast fail.
        Dim currentRepeaterItem As RepeaterItem = DirectCast(DirectCast(Sender, System.Web.UI.WebControls.Button).Parent.Parent.Parent.Parent, RepeaterItem)
        ClearControls(DirectCast(currentRepeaterItem, Control))

        Dim imageElm As Image = DirectCast(currentRepeaterItem.FindControl("repImage"), Image)
        imageElm.ImageUrl = "images/uncheck.gif"

        DirectCast(currentRepeaterItem.FindControl("citare_reprezentant"), HiddenField).Value = ""

        ' Defaults are 25 days for the defendant and 10 days each for the claimant, the
        ' communication and the report. The sanction box starts checked, which matches the value
        ' saveForm sends when the communication box is off.
        DirectCast(currentRepeaterItem.FindControl("txtZileParat"), TextBox).Text = "25"
        DirectCast(currentRepeaterItem.FindControl("txtZileReclamant"), TextBox).Text = "10"
        DirectCast(currentRepeaterItem.FindControl("txtZileComunicare"), TextBox).Text = "10"
        DirectCast(currentRepeaterItem.FindControl("txtReportTerm"), TextBox).Text = "10"
        DirectCast(currentRepeaterItem.FindControl("chkSanctiune"), CheckBox).Checked = True

        ' -1 replaces the saved communication id. saveForm sends this hidden value as
        ' id_comunicare_prealabila for the row, whether the row is added or deleted.
        DirectCast(currentRepeaterItem.FindControl("idComunicarePrealabila"), HiddenField).Value = CStr(-1)

        ' Clearing changed the boxes, so the show or hide state of the row's sections is worked
        ' out again from the new state.
        HideRowData(currentRepeaterItem)
        ' The other rows then render as they were posted back, because no saved data is reloaded
        ' on this request.
        doNotExecute = True
    End Sub

    ''' <summary>
    ''' Saves every repeater row in one pass, each as its own stored procedure call in repeater
    ''' order. Selected rows go to ComunicarePrealabila_Adauga and unselected rows go to
    ''' ComunicarePrealabila_Sterge.
    ''' </summary>
    Protected Sub saveForm(ByVal Sender As Object, ByVal e As System.EventArgs)
        errorLabel.Text = ""
        ' Every selected row is checked before anything is written, so a row without a communication
        ' or document box of its own stops the save with no row saved. The sanction box alone does
        ' not count.
        Dim casete() As String = {"chkComunicare", "depuneInExemplare", "chkCerereChemare", "chkInscris", "chkReprezentant", "chkExtras", "chkIndeplinireProcedura", "chkIndica", "chkNumeParat", "chkDetaliiParti", "chkCNP", "chkDomiciliu",
            "chkReprezentantDetalii", "chkObiect", "chkValoare", "chkDetaliiImobil", "chkMotive", "chkDovezi", "chkTaxaTimbru", "comunicareParat", "comunicareReclamant", "chkCitare", "chkReport"}
        ' Every name in casete must exist as a CheckBox in each row's template, because the lookup
        ' result is used directly.
        For Each item As RepeaterItem In partiRepeater.Items
            If DirectCast(item.FindControl("parteSelected"), CheckBox).Checked AndAlso Not casete.Any(Function(c) DirectCast(item.FindControl(c), CheckBox).Checked) Then
                errorLabel.Text = "Nu ati selectat nicio comunicare pentru cel putin una din parti!"
                Exit Sub
            End If
        Next

        ' Same rule as in OnLoad: an empty value means 0, and any other value is converted to
        ' Long, so a non-numeric value throws.
        If GetParamValue("ddlSediuSec") = String.Empty Then
            id_sediusecundar = 0
        Else
            id_sediusecundar = GetParamValue("ddlSediuSec")
        End If

        Dim vId_dosar As String = GetParamValue("id_dosar")

        ' On a first save there is no version yet, so one is created for the case and its output
        ' id is used for every row below. OnPreRender writes it into the form, so later saves from
        ' this page reuse it.
        If id_versiune <= 0 Then
            cmd = New CStoredProc(Page)
            cmd.ProcName = "ComunicarePrealabilaVersiune_Adauga"
            cmd.AddParam("id_dosar", adBigInt, adParamInput)
            cmd.AddParam("id_versiune", adBigInt, adParamOutput)
            cmd.Param("id_dosar") = vId_dosar
            cmd.Run()
            id_versiune = cmd.Param("id_versiune")
        End If

        Dim adresaId As String
        Dim parteId As String
        Dim citare_reprezentant As String
        Dim idComunicarePrealabila As String
        ' Every row is visited, selected or not. Both branches build a command, and the two lines
        ' at the end of the loop give it the row's hidden communication id and run it.
        For Each item As RepeaterItem In partiRepeater.Items

            Dim checkBoxElm = DirectCast(item.FindControl("parteSelected"), CheckBox)
            ' Party, address, representative and communication ids come from hidden fields that
            ' RepeaterDataBound, SetExistingData or addAnotherUser filled in.
            adresaId = DirectCast(item.FindControl("adresaId"), HiddenField).Value
            parteId = DirectCast(item.FindControl("parteId"), HiddenField).Value
            citare_reprezentant = DirectCast(item.FindControl("citare_reprezentant"), HiddenField).Value
            idComunicarePrealabila = DirectCast(item.FindControl("idComunicarePrealabila"), HiddenField).Value
            If checkBoxElm.Checked Then
                Dim citareParti As Boolean = DirectCast(item.FindControl("chkComunicare"), CheckBox).Checked
                Dim depuneInExemplare As Boolean = DirectCast(item.FindControl("depuneInExemplare"), CheckBox).Checked
                Dim exemplare As String = DirectCast(item.FindControl("nrExemplare"), TextBox).Text
                Dim termenComunicare = DirectCast(item.FindControl("txtZileComunicare"), TextBox).Text
                Dim termenReclamant = DirectCast(item.FindControl("txtZileReclamant"), TextBox).Text
                Dim termenParat = DirectCast(item.FindControl("txtZileParat"), TextBox).Text
                Dim chkCerereChemare As Boolean = DirectCast(item.FindControl("chkCerereChemare"), CheckBox).Checked
                Dim chkInscris As Boolean = DirectCast(item.FindControl("chkInscris"), CheckBox).Checked
                Dim chkReprezentant As Boolean = DirectCast(item.FindControl("chkReprezentant"), CheckBox).Checked
                Dim chkExtras As Boolean = DirectCast(item.FindControl("chkExtras"), CheckBox).Checked
                Dim chkIndeplinireProcedura As Boolean = DirectCast(item.FindControl("chkIndeplinireProcedura"), CheckBox).Checked
                Dim chkIndica As Boolean = DirectCast(item.FindControl("chkIndica"), CheckBox).Checked
                Dim chkNumeParat As Boolean = DirectCast(item.FindControl("chkNumeParat"), CheckBox).Checked
                Dim chkDetaliiParti As Boolean = DirectCast(item.FindControl("chkDetaliiParti"), CheckBox).Checked
                Dim chkCNP As Boolean = DirectCast(item.FindControl("chkCNP"), CheckBox).Checked
                Dim chkDomiciliu As Boolean = DirectCast(item.FindControl("chkDomiciliu"), CheckBox).Checked
                Dim chkReprezentantDetalii As Boolean = DirectCast(item.FindControl("chkReprezentantDetalii"), CheckBox).Checked
                Dim chkObiect As Boolean = DirectCast(item.FindControl("chkObiect"), CheckBox).Checked
                Dim chkValoare As Boolean = DirectCast(item.FindControl("chkValoare"), CheckBox).Checked
                Dim chkDetaliiImobil As Boolean = DirectCast(item.FindControl("chkDetaliiImobil"), CheckBox).Checked
                Dim chkMotive As Boolean = DirectCast(item.FindControl("chkMotive"), CheckBox).Checked
                Dim chkDovezi As Boolean = DirectCast(item.FindControl("chkDovezi"), CheckBox).Checked
                Dim chkTaxa As Boolean = DirectCast(item.FindControl("chkTaxaTimbru"), CheckBox).Checked
                Dim chkSanctiune As Boolean = DirectCast(item.FindControl("chkSanctiune"), CheckBox).Checked
                Dim taxa As String = DirectCast(item.FindControl("txtCuantumTaxa"), TextBox).Text
                ' An empty emission text gives a year-1 date, which this page uses to mean no
                ' date; the other dates are taken from the date input controls as they are.
                Dim dataEmitereComunicare As Date = parseDateFromTextBox(DirectCast(item.FindControl("dataEmitere"), TextBox))
                Dim dataComunicare As Date = DirectCast(item.FindControl("dataComunicare"), _controls_wcDateInput).Value
                Dim dataRestituire As Date = DirectCast(item.FindControl("dataRestituire"), _controls_wcDateInput).Value
                Dim dataTermen As Date = DirectCast(item.FindControl("dataTermen"), _controls_wcDateInput).Value
                Dim dataObligIndeplinite As Date = DirectCast(item.FindControl("dataObligIndeplinite"), _controls_wcDateInput).Value
                Dim dataObligNeindeplinite As Date = DirectCast(item.FindControl("dataObligNeindeplinite"), _controls_wcDateInput).Value
                Dim dataEmitereComunicareParat As Date = parseDateFromTextBox(DirectCast(item.FindControl("dataEmitereParat"), TextBox))
                Dim dataEmitereComunicareReclamant As Date = parseDateFromTextBox(DirectCast(item.FindControl("dataEmitereReclamant"), TextBox))
                Dim comunicareParat As Boolean = DirectCast(item.FindControl("comunicareParat"), CheckBox).Checked
                Dim dataComunicareParat As Date = DirectCast(item.FindControl("dataComParat"), _controls_wcDateInput).Value
                Dim dataRestituireParat As Date = DirectCast(item.FindControl("dataRestParat"), _controls_wcDateInput).Value
                Dim dataTermenParat As Date = DirectCast(item.FindControl("dataTermenParat"), _controls_wcDateInput).Value
                Dim nedepusParat As Date = DirectCast(item.FindControl("dataNeDepunereParat"), _controls_wcDateInput).Value
                Dim depusParat As Date = DirectCast(item.FindControl("dataDepunereParat"), _controls_wcDateInput).Value
                Dim comunicareReclamant As Boolean = DirectCast(item.FindControl("comunicareReclamant"), CheckBox).Checked
                Dim dataComunicareReclamant As Date = DirectCast(item.FindControl("dataComRec"), _controls_wcDateInput).Value
                Dim dataRestituireReclamant As Date = DirectCast(item.FindControl("dataRestRec"), _controls_wcDateInput).Value
                Dim dataTermenReclamant As Date = DirectCast(item.FindControl("dataTermenRec"), _controls_wcDateInput).Value
                Dim nedepusReclamant As Date = DirectCast(item.FindControl("dataNeDepunereRec"), _controls_wcDateInput).Value
                Dim depusReclamant As Date = DirectCast(item.FindControl("dataDepunereRec"), _controls_wcDateInput).Value
                Dim chkCitare As Boolean = DirectCast(item.FindControl("chkCitare"), CheckBox).Checked
                Dim chkReport As Boolean = DirectCast(item.FindControl("chkReport"), CheckBox).Checked
                Dim mentiuneCitare As String = DirectCast(item.FindControl("mentiuni"), TextBox).Text
                Dim listActeTrimitere As ListBox = DirectCast(item.FindControl("selActeTrimitere"), ListBox)
                ' Joins the selected act values with commas and then drops the trailing comma:
                ' values 3 and 17 give "3,17," and then "3,17"; with nothing selected the result
                ' is an empty string. The parameter holds at most 50 characters.
                Dim val_ActeTrimitere As String = ""
                Dim li As ListItem
                For Each li In listActeTrimitere.Items
                    If li.Selected Then
                        val_ActeTrimitere &= li.Value & ","
                    End If
                Next
                If val_ActeTrimitere.Length > 0 Then
                    val_ActeTrimitere = val_ActeTrimitere.Remove(val_ActeTrimitere.Length - 1)
                End If
                Dim val_PrimariePrezentare As String = DirectCast(item.FindControl("selPrezentarePrimarie"), DropDownList).SelectedValue
                Dim val_LocatiePrezentare As String = DirectCast(item.FindControl("selLocatiePrezentare"), DropDownList).SelectedValue
                Dim val_LocatieDetalii As String = DirectCast(item.FindControl("selLocatieDetalii"), TextBox).Text
                ' A new command for each row keeps one row's parameter values out of the next.
                cmd = New CStoredProc(Page)
                cmd.ProcName = "ComunicarePrealabila_Adauga"
                cmd.AddParam("RetVal", adInteger, adParamReturnValue)
                cmd.AddParam("id_dosar", adBigInt, adParamInput)
                cmd.AddParam("id_versiune", adBigInt, adParamInput)
                cmd.AddParam("id_comunicare_prealabila", adBigInt, adParamInput)
                cmd.AddParam("tipcomunicare", adInteger, adParamInput)
                cmd.AddParam("id_parte", adBigInt, adParamInput)
                cmd.AddParam("id_participant", adBigInt, adParamInput)
                cmd.AddParam("id_adresa", adBigInt, adParamInput)
                cmd.AddParam("PersonalId", adInteger, adParamInput)
                cmd.AddParam("depuneActe", adBoolean, adParamInput)
                cmd.AddParam("nrExemplare", adInteger, adParamInput)
                cmd.AddParam("cerereChemare", adBoolean, adParamInput)
                cmd.AddParam("inscrisuriDoveditoare", adBoolean, adParamInput)
                cmd.AddParam("calitateReprezentant", adBoolean, adParamInput)
                cmd.AddParam("extrasCarte", adBoolean, adParamInput)
                cmd.AddParam("dovadaIndeplinire", adBoolean, adParamInput)
                cmd.AddParam("indicaDetalii", adBoolean, adParamInput)
                cmd.AddParam("numeParat", adBoolean, adParamInput)
                cmd.AddParam("domiciliuParti", adBoolean, adParamInput)
                cmd.AddParam("codParte", adBoolean, adParamInput)
                cmd.AddParam("domiciliuComunicari", adBoolean, adParamInput)
                cmd.AddParam("numeReprezentant", adBoolean, adParamInput)
                cmd.AddParam("obiectCerere", adBoolean, adParamInput)
                cmd.AddParam("valoareObiect", adBoolean, adParamInput)
                cmd.AddParam("adresaImobil", adBoolean, adParamInput)
                cmd.AddParam("motivCerere", adBoolean, adParamInput)
                cmd.AddParam("doveziCerere", adBoolean, adParamInput)
                cmd.AddParam("achitareTaxa", adBoolean, adParamInput)
                cmd.AddParam("valoareTaxa", adCurrency, adParamInput)
                cmd.AddParam("dataEmitereComunicare", adDate, adParamInput)
                cmd.AddParam("dataComunicare", adDate, adParamInput)
                cmd.AddParam("dataRestituire", adDate, adParamInput)
                cmd.AddParam("termenComunicare", adDate, adParamInput)
                cmd.AddParam("indeplinireObligatii", adDate, adParamInput)
                cmd.AddParam("neindeplinireObligatii", adDate, adParamInput)
                cmd.AddParam("comunicareParat", adBoolean, adParamInput)
                cmd.AddParam("dataParat", adDate, adParamInput)
                cmd.AddParam("dataRestituireParat", adDate, adParamInput)
                cmd.AddParam("termenParat", adDate, adParamInput)
                cmd.AddParam("depusParat", adDate, adParamInput)
                cmd.AddParam("nedepusParat", adDate, adParamInput)
                cmd.AddParam("comunicareReclamant", adBoolean, adParamInput)
                cmd.AddParam("dataReclamant", adDate, adParamInput)
                cmd.AddParam("dataRestituireReclamant", adDate, adParamInput)
                cmd.AddParam("termenReclamant", adDate, adParamInput)
                cmd.AddParam("depusReclamant", adDate, adParamInput)
                cmd.AddParam("nedepusReclamant", adDate, adParamInput)
                cmd.AddParam("citareParti", adBoolean, adParamInput)
                cmd.AddParamEx("mentiuneCitare", adVarWChar, adParamInput, 650)
                cmd.AddParamEx("val_ActeTrimitere", adVarWChar, adParamInput, 50)
                cmd.AddParamEx("val_PrezentarePrimarie", adVarWChar, adParamInput, 50)
                cmd.AddParamEx("val_LocatiePrezentare", adVarWChar, adParamInput, 50)
                cmd.AddParamEx("val_LocatieDetalii", adVarWChar, adParamInput, 250)
                cmd.AddParam("dataEmitereParat", adDate, adParamInput)
                cmd.AddParam("dataEmitereReclamant", adDate, adParamInput)
                cmd.AddParam("nrZileComunicare", adInteger, adParamInput)
                cmd.AddParam("nrZileReclamant", adInteger, adParamInput)
                cmd.AddParam("nrZileParat", adInteger, adParamInput)
                cmd.AddParam("sanctiuneObligatie", adBoolean, adParamInput)
                cmd.AddParam("id_sediu", adInteger, adParamInput)
                cmd.AddParam("comunicareRaport", adBoolean, adParamInput)
                cmd.AddParam("nrZileRaport", adInteger, adParamInput)
                cmd.AddParam("dataEmitereRaport", adDate, adParamInput)
                cmd.AddParam("dataComunicareaRaport", adDate, adParamInput)
                cmd.AddParam("dataRestituireRaport", adDate, adParamInput)
                cmd.AddParam("dataTermenDepunereRaport", adDate, adParamInput)
                cmd.AddParam("dataDepusReclamantRaport", adDate, adParamInput)
                cmd.AddParam("dataNedepusReclamantRaport", adDate, adParamInput)
                cmd.AddParam("dataTermenAlertareRaport", adDate, adParamInput)
                cmd.AddParam("comunicareRaportAdmisibilitate", adBoolean, adParamInput)

                ' PersonalId is the session user; Convert.ToInt32 turns a missing session value
                ' into 0.
                cmd.Param("id_dosar") = vId_dosar
                cmd.Param("id_versiune") = id_versiune
                cmd.Param("tipcomunicare") = tipcomunicare
                cmd.Param("PersonalId") = Convert.ToInt32(Session("id_user"))


                ' Every optional parameter first gets an off value: False, NULL, or True for the
                ' sanction flag. The sections below overwrite only the values whose controlling
                ' box is checked, so anything typed into a section left unchecked is not sent.
                cmd.Param("depuneActe") = False
                cmd.Param("nrExemplare") = ""
                cmd.Param("cerereChemare") = False
                cmd.Param("inscrisuriDoveditoare") = False
                cmd.Param("calitateReprezentant") = False
                cmd.Param("extrasCarte") = False
                cmd.Param("dovadaIndeplinire") = False
                cmd.Param("indicaDetalii") = False
                cmd.Param("numeParat") = False
                cmd.Param("domiciliuParti") = False
                cmd.Param("codParte") = False
                cmd.Param("domiciliuComunicari") = False
                cmd.Param("numeReprezentant") = False
                cmd.Param("obiectCerere") = False
                cmd.Param("valoareObiect") = False
                cmd.Param("adresaImobil") = False
                cmd.Param("motivCerere") = False
                cmd.Param("doveziCerere") = False
                cmd.Param("achitareTaxa") = False
                cmd.Param("valoareTaxa") = DBNull.Value
                cmd.Param("dataEmitereComunicare") = DBNull.Value
                cmd.Param("dataComunicare") = DBNull.Value
                cmd.Param("dataRestituire") = DBNull.Value
                cmd.Param("termenComunicare") = DBNull.Value
                cmd.Param("indeplinireObligatii") = DBNull.Value
                cmd.Param("neindeplinireObligatii") = DBNull.Value
                cmd.Param("comunicareParat") = False
                cmd.Param("dataParat") = DBNull.Value
                cmd.Param("dataRestituireParat") = DBNull.Value
                cmd.Param("termenParat") = DBNull.Value
                cmd.Param("depusParat") = DBNull.Value
                cmd.Param("nedepusParat") = DBNull.Value
                cmd.Param("comunicareReclamant") = False
                cmd.Param("dataReclamant") = DBNull.Value
                cmd.Param("dataRestituireReclamant") = DBNull.Value
                cmd.Param("termenReclamant") = DBNull.Value
                cmd.Param("depusReclamant") = DBNull.Value
                cmd.Param("nedepusReclamant") = DBNull.Value
                cmd.Param("citareParti") = False
                cmd.Param("mentiuneCitare") = DBNull.Value
                ' The act list and the presentation choices are always sent, whatever boxes are
                ' checked.
                cmd.Param("val_ActeTrimitere") = val_ActeTrimitere
                cmd.Param("val_PrezentarePrimarie") = val_PrimariePrezentare
                cmd.Param("val_LocatiePrezentare") = val_LocatiePrezentare
                cmd.Param("val_LocatieDetalii") = val_LocatieDetalii
                cmd.Param("dataEmitereParat") = DBNull.Value
                cmd.Param("dataEmitereReclamant") = DBNull.Value
                cmd.Param("nrZileComunicare") = DBNull.Value
                cmd.Param("nrZileReclamant") = DBNull.Value
                cmd.Param("nrZileParat") = DBNull.Value
                cmd.Param("sanctiuneObligatie") = True
                ' A secondary seat of 0 (none chosen) is sent as NULL.
                If id_sediusecundar > 0 Then
                    cmd.Param("id_sediu") = id_sediusecundar
                Else
                    cmd.Param("id_sediu") = DBNull.Value
                End If

                ' The communication box controls the document, detail and tax groups, the main
                ' dates, the day count and the sanction flag. Inside it, each group also needs its
                ' own box: with the tax box off, achitareTaxa stays False and valoareTaxa stays
                ' NULL even if an amount was typed.
                If citareParti Then
                    If depuneInExemplare Then
                        cmd.Param("depuneActe") = depuneInExemplare
                        cmd.Param("nrExemplare") = exemplare
                        cmd.Param("cerereChemare") = chkCerereChemare
                        cmd.Param("inscrisuriDoveditoare") = chkInscris
                        cmd.Param("calitateReprezentant") = chkReprezentant
                        cmd.Param("extrasCarte") = chkExtras
                        cmd.Param("dovadaIndeplinire") = chkIndeplinireProcedura
                    End If

                    If chkIndica Then
                        cmd.Param("indicaDetalii") = chkIndica
                        cmd.Param("numeParat") = chkNumeParat
                        cmd.Param("domiciliuParti") = chkDetaliiParti
                        cmd.Param("codParte") = chkCNP
                        cmd.Param("domiciliuComunicari") = chkDomiciliu
                        cmd.Param("numeReprezentant") = chkReprezentantDetalii
                        cmd.Param("obiectCerere") = chkObiect
                        cmd.Param("valoareObiect") = chkValoare
                        cmd.Param("adresaImobil") = chkDetaliiImobil
                        cmd.Param("motivCerere") = chkMotive
                        cmd.Param("doveziCerere") = chkDovezi
                    End If
                    If chkTaxa Then
                        cmd.Param("achitareTaxa") = chkTaxa
                        cmd.Param("valoareTaxa") = Utils.GetMoneyValueAsDecimal(taxa)

                    End If
                    ' A blank emission date means the communication is issued now, so the current
                    ' time is stored instead of NULL.
                    If dataEmitereComunicare.Year = 1 Then
                        cmd.Param("dataEmitereComunicare") = DateTime.Now
                    Else
                        cmd.Param("dataEmitereComunicare") = dataEmitereComunicare
                    End If
                    ' DatePrel sends empty date controls as NULL rather than as a year-1 date.
                    cmd.Param("dataComunicare") = DatePrel(dataComunicare)
                    cmd.Param("dataRestituire") = DatePrel(dataRestituire)
                    cmd.Param("termenComunicare") = DatePrel(dataTermen)
                    cmd.Param("indeplinireObligatii") = DatePrel(dataObligIndeplinite)
                    cmd.Param("neindeplinireObligatii") = DatePrel(dataObligNeindeplinite)
                    cmd.Param("nrZileComunicare") = termenComunicare
                    cmd.Param("sanctiuneObligatie") = chkSanctiune
                End If

                ' The defendant section is sent only when its box is checked; a blank emission
                ' date becomes the current time, and empty dates become NULL.
                If comunicareParat Then
                    If dataEmitereComunicareParat.Year = 1 Then
                        cmd.Param("dataEmitereParat") = DateTime.Now
                    Else
                        cmd.Param("dataEmitereParat") = dataEmitereComunicareParat
                    End If
                    cmd.Param("comunicareParat") = comunicareParat
                    cmd.Param("dataParat") = DatePrel(dataComunicareParat)
                    cmd.Param("dataRestituireParat") = DatePrel(dataRestituireParat)
                    cmd.Param("termenParat") = DatePrel(dataTermenParat)
                    cmd.Param("depusParat") = DatePrel(depusParat)
                    cmd.Param("nedepusParat") = DatePrel(nedepusParat)
                    cmd.Param("nrZileParat") = termenParat
                End If

                ' The claimant section follows the same rules as the defendant section, using its
                ' own box, dates and day count.
                If comunicareReclamant Then
                    If dataEmitereComunicareReclamant.Year = 1 Then
                        cmd.Param("dataEmitereReclamant") = DateTime.Now
                    Else
                        cmd.Param("dataEmitereReclamant") = dataEmitereComunicareReclamant
                    End If
                    cmd.Param("comunicareReclamant") = comunicareReclamant
                    cmd.Param("dataReclamant") = DatePrel(dataComunicareReclamant)
                    cmd.Param("dataRestituireReclamant") = DatePrel(dataRestituireReclamant)
                    cmd.Param("termenReclamant") = DatePrel(dataTermenReclamant)
                    cmd.Param("depusReclamant") = DatePrel(depusReclamant)
                    cmd.Param("nedepusReclamant") = DatePrel(nedepusReclamant)
                    cmd.Param("nrZileReclamant") = termenReclamant
                End If

                ' The summons note is stored only together with the summons flag; otherwise
                ' mentiuneCitare stays NULL.
                If chkCitare Then
                    cmd.Param("citareParti") = chkCitare
                    cmd.Param("mentiuneCitare") = mentiuneCitare
                End If
                ' Report values are read for every selected row, but they are sent only further
                ' down, when the report section applies.
                Dim reportTermen As String = DirectCast(item.FindControl("txtReportTerm"), TextBox).Text
                Dim dataComunicareReport As Date = DirectCast(item.FindControl("dtReportCommunicated"), _controls_wcDateInput).Value
                Dim dataRestituireReport As Date = DirectCast(item.FindControl("dtReportReturned"), _controls_wcDateInput).Value
                Dim dataComunicareNedepusReclamantReport As Date = DirectCast(item.FindControl("dtPartyMissedDate"), _controls_wcDateInput).Value
                Dim dataComunicareDepusReclamantReport As Date = DirectCast(item.FindControl("dtPartyMetDate"), _controls_wcDateInput).Value
                Dim dataTermenDepunereReport As Date = parseDateFromTextBox(DirectCast(item.FindControl("txtReportDeadline"), TextBox))
                Dim dataTermenAlertareReport As Date = parseDateFromTextBox(DirectCast(item.FindControl("txtReportAlert"), TextBox))

                ' comunicareRaport always follows the box, even when the report section is hidden.
                ' The admissibility flag is True only when the current institution id is 1,
                ' IsCivilCaseInAppeal holds for the case, and the box is checked.
                cmd.Param("comunicareRaport") = chkReport
                cmd.Param("comunicareRaportAdmisibilitate") = If(Session("id_institutie_curenta") <> 1 OrElse Not IsCivilCaseInAppeal(id_dosar) OrElse Not chkReport, False, True)

                ' The placeholder's visibility, set in RepeaterDataBound, says whether this case
                ' shows a report. If it is hidden or the box is off, the day count and all report
                ' dates are sent as NULL.
                Dim isVisibleDiv As Boolean = DirectCast(item.FindControl("phCivilRecoursReport"), PlaceHolder).Visible

                If isVisibleDiv AndAlso chkReport <> False Then
                    cmd.Param("nrZileRaport") = reportTermen
                    ' A blank report emission date becomes the current time, as with the other
                    ' emission dates.
                    Dim dataEmiterereReport As Date = parseDateFromTextBox(DirectCast(item.FindControl("dtReportEmitted"), TextBox))
                    If dataEmiterereReport.Year = 1 Then
                        cmd.Param("dataEmitereRaport") = DateTime.Now
                    Else
                        cmd.Param("dataEmitereRaport") = dataEmiterereReport
                    End If
                    cmd.Param("dataComunicareaRaport") = DatePrel(dataComunicareReport)
                    cmd.Param("dataRestituireRaport") = DatePrel(dataRestituireReport)
                    cmd.Param("dataTermenDepunereRaport") = DatePrel(dataTermenDepunereReport)
                    cmd.Param("dataTermenAlertareRaport") = DatePrel(dataTermenAlertareReport)
                    cmd.Param("dataDepusReclamantRaport") = DatePrel(dataComunicareDepusReclamantReport)
                    cmd.Param("dataNedepusReclamantRaport") = DatePrel(dataComunicareNedepusReclamantReport)
                Else
                    cmd.Param("nrZileRaport") = DBNull.Value
                    cmd.Param("dataEmitereRaport") = DBNull.Value
                    cmd.Param("dataComunicareaRaport") = DBNull.Value
                    cmd.Param("dataRestituireRaport") = DBNull.Value
                    cmd.Param("dataTermenDepunereRaport") = DBNull.Value
                    cmd.Param("dataDepusReclamantRaport") = DBNull.Value
                    cmd.Param("dataNedepusReclamantRaport") = DBNull.Value
                    cmd.Param("dataTermenAlertareRaport") = DBNull.Value
                End If

                ' The party and address ids go as text from the hidden fields; the command
                ' converts them to the declared big-integer type.
                cmd.Param("id_parte") = parteId
                cmd.Param("id_adresa") = adresaId
                ' With a representative chosen, the address sent is that representative's domicile
                ' address from v_Adresa; if none is found, the party's own address stays.
                ' SetExistingData relies on this when it matches saved rows back to repeater rows.
                If String.IsNullOrEmpty(citare_reprezentant) Then
                    cmd.Param("id_participant") = DBNull.Value
                Else
                    ' CLng converts the hidden value to a number before it goes into the query, so
                    ' a non-numeric value throws here.
                    sql_temp.OpenX("SELECT id_adresa FROM v_Adresa WITH (NOLOCK) WHERE id_participant = " & CLng(citare_reprezentant) & " AND este_domiciliu = 1")
                    If Not sql_temp.EOF Then
                        cmd.Param("id_adresa") = sql_temp.Da("id_adresa")
                    End If
                    sql_temp.Close()
                    cmd.Param("id_participant") = citare_reprezentant
                End If
            Else
                ' An unselected row still sends a delete with whatever its hidden id holds: -1
                ' after addAnotherUser, or the id SetExistingData loaded for a saved
                ' communication.
                cmd = New CStoredProc(Page)
                cmd.ProcName = "ComunicarePrealabila_Sterge"
                cmd.AddParam("RetVal", adInteger, adParamReturnValue)
                cmd.AddParam("id_versiune", adBigInt, adParamInput)
                cmd.AddParam("tipcomunicare", adInteger, adParamInput)
                cmd.AddParam("id_comunicare_prealabila", adBigInt, adParamInput)

                cmd.Param("id_versiune") = id_versiune
                cmd.Param("tipcomunicare") = tipcomunicare
            End If
            ' For a selected row this tells the add procedure which communication the row was
            ' loaded from, or -1 for a new entry.
            cmd.Param("id_comunicare_prealabila") = idComunicarePrealabila
            cmd.Run()
        Next
    End Sub

    ''' <summary>
    ''' Reads text in dd.MM.yyyy form. Returning Nothing from a DateTime function gives
    ''' DateTime.MinValue, whose year of 1 the rest of the page treats as no date. Any other form,
    ''' such as a day without its leading zero, makes ParseExact throw.
    ''' </summary>
    Protected Function parseDateFromTextBox(ByVal txtInput As TextBox) As DateTime
        If String.IsNullOrEmpty(txtInput.Text) Then
            Return Nothing
        End If
        Return DateTime.ParseExact(txtInput.Text, "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Turns the year-1 marker into DBNull for the stored procedures and passes real dates through,
    ''' so an empty field is stored as NULL.
    ''' </summary>
    Protected Function DatePrel(ByVal data As DateTime) As Object
        If (data).Year = 1 Then
            Return DBNull.Value
        Else
            Return data
        End If
    End Function

    ''' <summary>
    ''' Configures one bound party-address row and skips headers, footers and separators. It runs
    ''' during the DataBind call in OnLoad, so it runs only on requests without an action.
    ''' </summary>
    Protected Sub RepeaterDataBound(ByVal Sender As Object, ByVal e As RepeaterItemEventArgs)
        If e.Item.ItemType = ListItemType.Item Or _
        e.Item.ItemType = ListItemType.AlternatingItem Then

            Dim data As DataRowView = e.Item.DataItem

            ' A party for which no summons are issued shows a notice and cannot be selected.
            If Not data("se_emit_citatii") Then
                Dim nuSeEmitCitat As Label = e.Item.FindControl("nuSeEmitLabel")
                nuSeEmitCitat.Visible = True
                Dim checkBoxElm = DirectCast(e.Item.FindControl("parteSelected"), CheckBox)
                checkBoxElm.Enabled = False
            End If

            ' Only the first row of each party keeps the representative panel; later rows for the
            ' same party, with other addresses, hide it, so a representative is chosen once per
            ' party.
            Dim idparte = data("id_parte")
            If partiArrl.Contains(idparte) Then
                DirectCast(e.Item.FindControl("reprezentantTd"), Panel).Visible = False
            End If
            partiArrl.Add(idparte)

            Dim idadresa = data("id_adresa")
            Dim numar_reprezentanti = data("numar_reprezentanti")

            Dim hiddenFldCitareRepr As HiddenField = e.Item.FindControl("citare_reprezentant")
            ' Restores a representative chosen earlier from the request field named after party
            ' and address, so party 12 at address 40 reads citare_reprezentant_12_40.
            hiddenFldCitareRepr.Value = GetParamValue("citare_reprezentant_" & idparte & "_" & idadresa)

            Dim imageElm As Image = DirectCast(e.Item.FindControl("repImage"), Image)
            ' A party with no representatives shows neither the selection image nor the
            ' representative panel.
            If (data("numar_reprezentanti") = 0) Then
                imageElm.Visible = False
                DirectCast(e.Item.FindControl("reprezentantTd"), Panel).Visible = False
            End If

            ' Presentation location 2 is chosen when the party's locality and county both equal
            ' the institution's, ignoring case, or when both the institution and the party have
            ' "bucure" in their county or locality. Otherwise location 1 is chosen. For example,
            ' different localities in the same county give 1.
            If (Session("localitate_institutie").ToString.ToLower = data("localitate").ToString.ToLower And Session("judet_institutie").ToString.ToLower = data("judet").ToString.ToLower) Or _
            ((Session("judet_institutie").ToString.ToLower.IndexOf("bucure") >= 0 Or Session("localitate_institutie").ToString.ToLower.IndexOf("bucure") >= 0) And _
            (data("localitate").ToString.ToLower.IndexOf("bucure") >= 0 Or data("judet").ToString.ToLower.IndexOf("bucure") >= 0)) Then

                DirectCast(e.Item.FindControl("selLocatiePrezentare"), DropDownList).SelectedValue = 2
            Else
                DirectCast(e.Item.FindControl("selLocatiePrezentare"), DropDownList).SelectedValue = 1
            End If

            ' The client-side handler receives the party id, the address id and this row's hidden
            ' field client id, and the name attribute ties the image to the same pair.
            imageElm.Attributes.Add("name", String.Format("img_citare_reprezentant_{0}_{1}", idparte, idadresa))
            imageElm.Attributes.Add("onclick", String.Format("DeschidePopCitareReprezentant('{0}','{1}', '{2}',0);", idparte, idadresa, hiddenFldCitareRepr.ClientID))

            Dim listActeTrimitere = DirectCast(e.Item.FindControl("selActeTrimitere"), ListBox)
            Dim viewReportOption = DirectCast(e.Item.FindControl("phCivilRecoursReport"), PlaceHolder)
            ' Category and procedural stage of the bound row are the inputs to IsCivilCaseInAppeal
            ' just below.
            id_tipcategoriecaz = data("id_tipcategoriecaz")
            id_tipstadiuprocesual = data("id_tipstadiuprocesual")

            ' The report section is shown only at institution 1 and only for a civil case in
            ' appeal.
            viewReportOption.Visible = If(Session("id_institutie_curenta") <> 1 OrElse Not IsCivilCaseInAppeal(id_tipcategoriecaz, id_tipstadiuprocesual), False, True)

            ' This runs for each row, so the last row bound sets the title until OnLoad sets it
            ' again for the whole case after DataBind.
            SetProcedureTypeName(viewReportOption.Visible)

            ' Report act "17" is added to the act list when the report applies. Otherwise it is
            ' removed if present and the report box is unchecked, so saveForm then sends
            ' comunicareRaport as False.
            If viewReportOption.Visible Then
                listActeTrimitere.Items.Add(New ListItem("Raport art.493 NCPC", "17"))
                setReportCommunicationData(e.Item)
            Else
                If listActeTrimitere.Items.FindByValue("17") IsNot Nothing Then
                    listActeTrimitere.Items.Remove(listActeTrimitere.Items.FindByValue("17"))
                    DirectCast(e.Item.FindControl("chkReport"), CheckBox).Checked = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' True selects the filter-procedure title and link from the page's local resources; False
    ''' selects the prior-procedure pair.
    ''' </summary>
    Public Sub SetProcedureTypeName(ByVal isCivilCaseInAppeal As Boolean)
        PageTitle = IIf(isCivilCaseInAppeal, GetLocalResourceObject("PageTitle_Procedura_filtru"), GetLocalResourceObject("PageTitle_Procedura_prealabila"))
        PageLink = IIf(isCivilCaseInAppeal, GetLocalResourceObject("Link_Procedura_filtru"), GetLocalResourceObject("Link_Procedura_prealabila"))
    End Sub

    Sub setReportCommunicationData(ByVal item As RepeaterItem)
        Dim data As DataRowView = item.DataItem

        Dim dataComunicare As _controls_wcDateInput = DirectCast(item.FindControl("dtReportCommunicated"), _controls_wcDateInput)
        Dim termenReport As TextBox = DirectCast(item.FindControl("txtReportTerm"), TextBox)
        Dim dataTermen As TextBox = DirectCast(item.FindControl("txtReportDeadline"), TextBox)
        Dim dataAlert As TextBox = DirectCast(item.FindControl("txtReportAlert"), TextBox)

    End Sub

    ''' <summary>
    ''' Runs after postback events, so after saveForm has created a version, SetExistingData already
    ''' reads that version. Saved data loads first and HideData then shows sections from the loaded
    ''' boxes; in the opposite order the sections would follow the posted state instead.
    ''' </summary>
    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        If Not doNotExecute Then
            SetExistingData()
        End If
        doNotExecute = True
        HideData()
        ' The version the page shows, posted back with the form.
        ClientScript.RegisterHiddenField("id_versiune", CStr(id_versiune))

        MyBase.OnPreRender(e)
    End Sub
    ''' <summary>
    ''' Base load and the security checks come first. Then the request values and pagination bounds
    ''' are read, the party list is bound when there is no action, and the page title is set.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        libSecurity_load()
        libSecurity_check()

        ' Get action
        _RealActiune = GetParamValue("actiune")
        ' A missing version gives a value that is not positive, which tells saveForm to create
        ' one.
        id_versiune = GetParamValueAsInt("id_versiune")

        ' These query objects must exist before they are used; sql_temp serves the representative
        ' address lookup in saveForm.
        sql = New CSQL(Page)
        sql_cnt = New CSQL(Page)
        sql_temp = New CSQL(Page)

        Nr = New CNrDosar(Me.Page)
        id_dosar = Nr.OutParam


        actiune = GetParamValue("actiune")

        ' Empty means no secondary seat; otherwise the value is converted to Long.
        If GetParamValue("ddlSediuSec") = String.Empty Then
            id_sediusecundar = 0
        Else
            id_sediusecundar = GetParamValue("ddlSediuSec")
        End If

        marime_stil_4 = GetParamValue("marime_stil_4")
        If marime_stil_4 = "" Then marime_stil_4 = "9pt"

        If GetParamValue("nr_randuri_goale") = "" Then
            nr_randuri_goale = 6
        Else
            ' When present, the number of empty rows is converted with ConvertToInt; when absent,
            ' it defaults to 6.
            nr_randuri_goale = ConvertToInt(GetParamValue("nr_randuri_goale"))
        End If


        paginare_de_la = GetParamValue("paginare_de_la")
        paginare_pana_la = GetParamValue("paginare_pana_la")
        numar_maxim = 0L

        ' Counts party-address pairs for the case over the same join the list uses, to set the
        ' default end of the row window.
        sql.OpenX("SELECT ISNULL(count(*),0) as numar FROM v_ParteComunicarePrealabila WITH (NOLOCK) " & _
            "INNER JOIN v_Adresa WITH (NOLOCK) ON v_ParteComunicarePrealabila.id_parte = v_Adresa.id_parte " & _
            "WHERE id_dosar = " & id_dosar)
        If Not sql.EOF Then
            numar_maxim = CLng(sql.Da("numar"))
        End If

        ' Missing or "0" bounds become 1 and the count capped at 100: 250 rows give 1 to 100, and
        ' 40 rows give 1 to 40. An explicit end value is kept as given.
        If Len(Trim(paginare_de_la)) = 0 Or paginare_de_la = "0" Then paginare_de_la = 1L
        If Len(Trim(paginare_pana_la)) = 0 Or paginare_pana_la = "0" Then
            paginare_pana_la = numar_maxim
            If numar_maxim > 100L Then paginare_pana_la = 100L
        End If

        ' Rows are bound from the database only when the request carries no action; otherwise the
        ' repeater keeps the items it restores on postback.
        If String.IsNullOrEmpty(_RealActiune) Then

            Dim storedProcedureName As String = "ComunicarePrealabila_Lista_Parti_Creare"
            Dim iDataSet = New System.Data.DataSet
            Dim sqlParameters(3) As SqlParameter

            sqlParameters(0) = New SqlParameter("@id_dosar", id_dosar)
            sqlParameters(1) = New SqlParameter("@start_index", paginare_de_la)
            sqlParameters(2) = New SqlParameter("@end_index", paginare_pana_la)

            Microsoft.ApplicationBlocks.Data.SqlHelper.FillDataset( _
                ConnectionString, _
                CommandType.StoredProcedure, _
                storedProcedureName, _
                iDataSet, _
                New String() {"dsParti"}, _
                sqlParameters)

            ' partiArrl is created fresh just before DataBind, so duplicate detection in
            ' RepeaterDataBound starts empty on each binding.
            partiArrl = New ArrayList
            partiRepeater.DataSource = iDataSet.Tables("dsParti")
            partiRepeater.DataBind()

        End If

        ' This is set for the whole case after DataBind, so it decides the final title over the
        ' per-row calls made during binding.
        SetProcedureTypeName(If(Session("id_institutie_curenta") <> 1 OrElse Not IsCivilCaseInAppeal(id_dosar), False, True))

    End Sub

    ''' <summary>
    ''' Writes the saved communications of the current version into the repeater rows. A saved row
    ''' goes to the repeater row of the same party with the same address, or to the party's first
    ''' row when that saved row has a representative.
    ''' </summary>
    Protected Sub SetExistingData()
        Dim vId_dosar As String = GetParamValue("id_dosar")

        Dim storedProcedureName As String = "ComunicarePrealabilaByDosarSedinta"
        Dim iDataSet = New System.Data.DataSet
        Dim sqlParameters(3) As SqlParameter

        sqlParameters(0) = New SqlParameter("@id_dosar", vId_dosar)
        sqlParameters(1) = New SqlParameter("@tipcomunicare", tipcomunicare)
        sqlParameters(2) = New SqlParameter("@id_versiune", id_versiune)

        Microsoft.ApplicationBlocks.Data.SqlHelper.FillDataset( _
            ConnectionString, _
            CommandType.StoredProcedure, _
            storedProcedureName, _
            iDataSet, _
            New String() {"dsComunicari"}, _
            sqlParameters)

        ' A saved secondary seat replaces the one read from the request.
        If iDataSet.Tables.Count > 0 AndAlso iDataSet.Tables(0).Rows.Count > 0 AndAlso Not Utilities.IsNullValue(iDataSet.Tables(0).Rows(0)("id_sediusecundar")) Then
            id_sediusecundar = CLng(iDataSet.Tables(0).Rows(0)("id_sediusecundar"))
        End If

        Dim parteId As String
        Dim adresaId As String
        Dim checkBoxElm As CheckBox
        For Each item As RepeaterItem In partiRepeater.Items
            adresaId = DirectCast(item.FindControl("adresaId"), HiddenField).Value
            parteId = DirectCast(item.FindControl("parteId"), HiddenField).Value

            ' Emission dates are marked readonly for the browser; their text still posts back and
            ' is parsed by saveForm.
            DirectCast(item.FindControl("dataEmitere"), TextBox).Attributes.Add("readonly", "readonly")
            DirectCast(item.FindControl("dataEmitereParat"), TextBox).Attributes.Add("readonly", "readonly")
            DirectCast(item.FindControl("dataEmitereReclamant"), TextBox).Attributes.Add("readonly", "readonly")
            DirectCast(item.FindControl("dtReportEmitted"), TextBox).Attributes.Add("readonly", "readonly")

            ' Every row starts with the unchecked image, and only a matching saved representative
            ' turns it to checked.
            Dim imageElm As Image = DirectCast(item.FindControl("repImage"), Image)
            imageElm.ImageUrl = "images/uncheck.gif"

            ' Any saved row at all switches the page to modify mode, showing the delete button and
            ' relabelling the submit button, even when it belongs to another party.
            For Each row As DataRow In iDataSet.Tables(0).Rows
                deleteButton.Visible = True
                submitButton.Text = "Modifică comunicare"
                submitButton.OnClientClick = "modifica(this.form);"
                If row("id_parte").ToString = parteId Then
                    Dim hasRepresentant As Boolean = False

                    ' A saved representative is shown only on the row that still has the
                    ' representative panel, the first row of its party, and only that row gets
                    ' hasRepresentant.
                    If Not TypeOf row("id_participant") Is DBNull Then
                        If DirectCast(item.FindControl("reprezentantTd"), Panel).Visible Then
                            imageElm.ImageUrl = "images/check.gif"
                            DirectCast(item.FindControl("citare_reprezentant"), HiddenField).Value = CStr(row("id_participant"))
                            hasRepresentant = True
                        End If
                    Else
                        imageElm.ImageUrl = "images/uncheck.gif"
                    End If

                    ' A saved row with a representative carries the representative's domicile
                    ' address, set by saveForm, so an address match alone would miss it.
                    ' hasRepresentant lets the party's first row take it instead.
                    If row("id_adresa").ToString = adresaId Or hasRepresentant Then
                        Dim citareParti As Boolean = False
                        checkBoxElm = DirectCast(item.FindControl("parteSelected"), CheckBox)
                        checkBoxElm.Checked = True

                        DirectCast(item.FindControl("idComunicarePrealabila"), HiddenField).Value = CStr(row("id_comunicare_prealabila"))

                        DirectCast(item.FindControl("depuneInExemplare"), CheckBox).Checked = CBool(row("depuneActe"))
                        ' The communication box is not a stored column: it is checked when any of
                        ' depuneActe, indicaDetalii or achitareTaxa is True. For example, only
                        ' achitareTaxa being True still checks it.
                        citareParti = citareParti Or CBool(row("depuneActe"))
                        DirectCast(item.FindControl("nrExemplare"), TextBox).Text = CStr(SetCorrectValue(row("nrExemplare")))
                        DirectCast(item.FindControl("chkCerereChemare"), CheckBox).Checked = CBool(row("cerereChemare"))
                        DirectCast(item.FindControl("chkInscris"), CheckBox).Checked = CBool(row("inscrisuriDoveditoare"))
                        DirectCast(item.FindControl("chkReprezentant"), CheckBox).Checked = CBool(row("calitateReprezentant"))
                        DirectCast(item.FindControl("chkExtras"), CheckBox).Checked = CBool(row("extrasCarte"))
                        DirectCast(item.FindControl("chkIndeplinireProcedura"), CheckBox).Checked = CBool(row("dovadaIndeplinire"))
                        DirectCast(item.FindControl("chkIndica"), CheckBox).Checked = CBool(row("indicaDetalii"))
                        citareParti = citareParti Or CBool(row("indicaDetalii"))
                        DirectCast(item.FindControl("chkNumeParat"), CheckBox).Checked = CBool(row("numeParat"))
                        DirectCast(item.FindControl("chkDetaliiParti"), CheckBox).Checked = CBool(row("domiciliuParti"))
                        DirectCast(item.FindControl("chkCNP"), CheckBox).Checked = CBool(row("codParte"))
                        DirectCast(item.FindControl("chkDomiciliu"), CheckBox).Checked = CBool(row("domiciliuComunicari"))
                        DirectCast(item.FindControl("chkReprezentantDetalii"), CheckBox).Checked = CBool(row("numeReprezentant"))
                        DirectCast(item.FindControl("chkObiect"), CheckBox).Checked = CBool(row("obiectCerere"))
                        DirectCast(item.FindControl("chkValoare"), CheckBox).Checked = CBool(row("valoareObiect"))
                        DirectCast(item.FindControl("chkDetaliiImobil"), CheckBox).Checked = CBool(row("adresaImobil"))
                        DirectCast(item.FindControl("chkMotive"), CheckBox).Checked = CBool(row("motivCerere"))
                        DirectCast(item.FindControl("chkDovezi"), CheckBox).Checked = CBool(row("doveziCerere"))
                        DirectCast(item.FindControl("chkTaxaTimbru"), CheckBox).Checked = CBool(row("achitareTaxa"))
                        citareParti = citareParti Or CBool(row("achitareTaxa"))
                        DirectCast(item.FindControl("chkSanctiune"), CheckBox).Checked = CBool(row("sanctiuneObligatie"))

                        ' A NULL tax amount becomes 0 before it is formatted as money.
                        DirectCast(item.FindControl("txtCuantumTaxa"), TextBox).Text = Utils.GetMoneyValueAsString(CType(SetCorrectValue(row("valoareTaxa")), Decimal))
                        DirectCast(item.FindControl("txtZileComunicare"), TextBox).Text = CStr(SetCorrectValue(row("nrZileComunicare")))
                        DirectCast(item.FindControl("chkComunicare"), CheckBox).Checked = citareParti
                        DirectCast(item.FindControl("dataEmitere"), TextBox).Text = ConvertDateToText(row("dataEmitereComunicare"))
                        DirectCast(item.FindControl("dataEmitereParat"), TextBox).Text = ConvertDateToText(row("dataEmitereParat"))
                        DirectCast(item.FindControl("dataEmitereReclamant"), TextBox).Text = ConvertDateToText(row("dataEmitereReclamant"))
                        ' SetCorrectValue turns NULL into Nothing, which CDate converts to the
                        ' default year-1 date; on the next save DatePrel turns that date back into
                        ' NULL.
                        DirectCast(item.FindControl("dataComunicare"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("dataComunicare")))
                        DirectCast(item.FindControl("dataRestituire"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("dataRestituirii")))
                        DirectCast(item.FindControl("dataTermen"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("termenComunicare")))
                        DirectCast(item.FindControl("dataObligIndeplinite"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("indeplinireObligatii")))
                        DirectCast(item.FindControl("dataObligNeindeplinite"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("neindeplinireObligatii")))

                        DirectCast(item.FindControl("comunicareParat"), CheckBox).Checked = CBool(row("comunicareParat"))
                        DirectCast(item.FindControl("dataComParat"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("dataParat")))
                        DirectCast(item.FindControl("dataRestParat"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("restituireParat")))
                        DirectCast(item.FindControl("dataTermenParat"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("termenParat")))
                        DirectCast(item.FindControl("dataNeDepunereParat"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("nedepusParat")))
                        DirectCast(item.FindControl("dataDepunereParat"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("depusParat")))
                        DirectCast(item.FindControl("txtZileParat"), TextBox).Text = CStr(SetCorrectValue(row("nrZileParat")))

                        DirectCast(item.FindControl("comunicareReclamant"), CheckBox).Checked = CBool(row("comunicareReclamant"))
                        DirectCast(item.FindControl("dataComRec"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("dataReclamant")))
                        DirectCast(item.FindControl("dataRestRec"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("restituireReclamant")))
                        DirectCast(item.FindControl("dataTermenRec"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("termenReclamant")))
                        DirectCast(item.FindControl("dataDepunereRec"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("depusReclamant")))
                        DirectCast(item.FindControl("dataNeDepunereRec"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("nedepusReclamant")))
                        DirectCast(item.FindControl("txtZileReclamant"), TextBox).Text = CStr(SetCorrectValue(row("nrZileReclamant")))

                        ' A saved fulfilment date hides the non-fulfilment panel, and a saved
                        ' filing date hides the matching not-filed row for the defendant and for
                        ' the claimant.
                        If Not TypeOf row("indeplinireObligatii") Is DBNull Then
                            DirectCast(item.FindControl("neIndeplinireObligatii"), Panel).Visible = False
                        End If
                        If Not TypeOf row("depusParat") Is DBNull Then
                            DirectCast(item.FindControl("nedepusParat"), TableRow).Visible = False
                        End If
                        If Not TypeOf row("depusReclamant") Is DBNull Then
                            DirectCast(item.FindControl("nedepusReclamant"), TableRow).Visible = False
                        End If

                        ' The stored citareParti column drives the summons box, not the
                        ' communication box derived above.
                        DirectCast(item.FindControl("chkCitare"), CheckBox).Checked = CBool(row("citareParti"))
                        DirectCast(item.FindControl("mentiuni"), TextBox).Text = CStr(SetCorrectValue(row("mentiuneCitare")))

                        ' The saved act list is split on commas and each item's selection is set
                        ' from it: "3,17" selects items 3 and 17 and clears all the others. NULL
                        ' selects nothing.
                        Dim listActeTrimitere As ListBox = DirectCast(item.FindControl("selActeTrimitere"), ListBox)
                        Dim actTrim As String = CStr(SetCorrectValue(row("val_ActeTrimitere")))
                        If String.IsNullOrEmpty(actTrim) Then
                            actTrim = ""
                        End If
                        Dim li As ListItem
                        For Each li In listActeTrimitere.Items
                            If Array.IndexOf(actTrim.Split(","c), li.Value) >= 0 Then
                                li.Selected = True
                            Else
                                li.Selected = False
                            End If
                        Next
                        DirectCast(item.FindControl("selPrezentarePrimarie"), DropDownList).SelectedValue = CStr(SetCorrectValue(row("val_PrezentarePrimarie")))
                        DirectCast(item.FindControl("selLocatiePrezentare"), DropDownList).SelectedValue = CStr(SetCorrectValue(row("val_LocatiePrezentare")))
                        DirectCast(item.FindControl("selLocatieDetalii"), TextBox).Text = CStr(SetCorrectValue(row("val_LocatieDetalii")))

                        ' Report fields load only when the report flag was saved; a missing day
                        ' count shows the default of 10.
                        If Not TypeOf row("comunicareRaport") Is DBNull Then
                            DirectCast(item.FindControl("chkReport"), CheckBox).Checked = CBool(row("comunicareRaport"))
                            DirectCast(item.FindControl("txtReportTerm"), TextBox).Text = CStr(IIf(TypeOf row("nrZileRaport") Is DBNull, "10", SetCorrectValue(row("nrZileRaport"))))
                            DirectCast(item.FindControl("dtReportEmitted"), TextBox).Text = ConvertDateToText(row("dataEmitereRaport"))
                            DirectCast(item.FindControl("dtReportCommunicated"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("dataComunicareaRaport")))
                            DirectCast(item.FindControl("dtReportReturned"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("dataRestituireRaport")))
                            DirectCast(item.FindControl("txtReportDeadline"), TextBox).Text = ConvertDateToText(row("dataTermenDepunereRaport"))
                            DirectCast(item.FindControl("txtReportAlert"), TextBox).Text = ConvertDateToText(row("dataTermenAlertareRaport"))
                            DirectCast(item.FindControl("dtPartyMissedDate"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("dataNedepusReclamantRaport")))
                            DirectCast(item.FindControl("dtPartyMetDate"), _controls_wcDateInput).Value = CDate(SetCorrectValue(row("dataDepusReclamantRaport")))
                        End If

                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Gives an empty string for NULL or for the year-1 marker; otherwise it gives dd.MM.yyyy text,
    ''' the same form parseDateFromTextBox reads back on save.
    ''' </summary>
    Protected Function ConvertDateToText(ByVal data As Object) As String
        If TypeOf data Is DBNull OrElse CDate(SetCorrectValue(data)).Year = 1 Then
            Return String.Empty
        Else
            Return CDate(SetCorrectValue(data)).ToString("dd.MM.yyyy")
        End If
    End Function

    ''' <summary>
    ''' Turns DBNull into Nothing so that the CStr, CDate and CType conversions at the call sites
    ''' get their default values instead of failing.
    ''' </summary>
    Protected Function SetCorrectValue(ByVal data As Object) As Object
        If TypeOf data Is DBNull Then
            Return Nothing
        Else
            Return data
        End If
    End Function

    ''' <summary>
    ''' Handles seven checkbox and table pairs. Each table starts shown or hidden according to its
    ''' box's current server-side state, and the box gets a client click handler that toggles that
    ''' table by its client id.
    ''' </summary>
    Private Sub HideRowData(ByVal row As RepeaterItem)
        Dim depuneInExemplareControl As CheckBox = row.FindControl("depuneInExemplare")
        Dim depuneTableControl As Table = row.FindControl("depuneTable")
        If depuneInExemplareControl.Checked Then
            depuneTableControl.Style.Add("display", "block")
        Else
            depuneTableControl.Style.Add("display", "none")
        End If
        ' The client id is read here, after the row belongs to the repeater, so it matches the id
        ' the table is rendered with.
        depuneInExemplareControl.Attributes.Add("onclick", "javascript:HideControl('" + depuneTableControl.ClientID + "');")

        Dim chkIndicaControl As CheckBox = row.FindControl("chkIndica")
        Dim indicaTableControl As Table = row.FindControl("indicaTable")
        If chkIndicaControl.Checked Then
            indicaTableControl.Style.Add("display", "block")
        Else
            indicaTableControl.Style.Add("display", "none")
        End If
        chkIndicaControl.Attributes.Add("onclick", "javascript:HideControl('" + indicaTableControl.ClientID + "');")

        Dim parat As CheckBox = row.FindControl("comunicareParat")
        Dim comParatTable As Table = row.FindControl("tableComParat")
        If parat.Checked Then
            comParatTable.Style.Add("display", "block")
        Else
            comParatTable.Style.Add("display", "none")
        End If
        parat.Attributes.Add("onclick", "javascript:HideControl('" + comParatTable.ClientID + "');")

        Dim reclamant As CheckBox = row.FindControl("comunicareReclamant")
        Dim comReclamantTable As Table = row.FindControl("tableComReclamant")
        If reclamant.Checked Then
            comReclamantTable.Style.Add("display", "block")
        Else
            comReclamantTable.Style.Add("display", "none")
        End If
        reclamant.Attributes.Add("onclick", "javascript:HideControl('" + comReclamantTable.ClientID + "');")

        Dim chkComunicareControl As CheckBox = row.FindControl("chkComunicare")
        Dim comunicareTableControl As Table = row.FindControl("tableComunicare")
        If chkComunicareControl.Checked Then
            comunicareTableControl.Style.Add("display", "block")
        Else
            comunicareTableControl.Style.Add("display", "none")
        End If
        chkComunicareControl.Attributes.Add("onclick", "javascript:HideControl('" + comunicareTableControl.ClientID + "');")


        Dim chkCitareControl As CheckBox = row.FindControl("chkCitare")
        Dim mentiuneTableControl As Table = row.FindControl("tableMentiune")
        If chkCitareControl.Checked Then
            mentiuneTableControl.Style.Add("display", "block")
        Else
            mentiuneTableControl.Style.Add("display", "none")
        End If
        chkCitareControl.Attributes.Add("onclick", "javascript:HideControl('" + mentiuneTableControl.ClientID + "');")

        Dim chkReportControl As CheckBox = row.FindControl("chkReport")
        Dim reportTableControl As Table = row.FindControl("tblReport")
        If chkReportControl.Checked Then
            reportTableControl.Style.Add("display", "block")
        Else
            reportTableControl.Style.Add("display", "none")
        End If
        chkReportControl.Attributes.Add("onclick", "javascript:HideControl('" + reportTableControl.ClientID + "');")
    End Sub
    ''' <summary>
    ''' Called from OnPreRender after any saved data has loaded, so every row's sections reflect the
    ''' final state of its boxes.
    ''' </summary>
    Protected Sub HideData()
        For Each item As RepeaterItem In partiRepeater.Items
            HideRowData(item)
        Next
    End Sub
End Class
