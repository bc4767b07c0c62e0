' Records the communications of one case file per party and address, for the preliminary-chamber
' procedure or for the filter procedure. The filter-procedure mode applies when the session
' institution id is 1 and IsPenalCaseInAppealInCassation returns True. OnLoad resolves the case
' and the mode, works out a paging window and binds the party list into the repeater, where
' RepeaterDataBound adapts each row to the mode. OnPreRender then applies the saved communications
' through SetExistingData and sets the client-side show/hide state through HideData. saveForm
' walks the posted rows: selected rows go through CameraPreliminara_Adauga and unselected rows
' through CameraPreliminara_Sterge. deleteForm removes all of the case's communications at once
' and returns to dosar_citative.aspx.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class dosar_camerapreliminara_creare
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents uxMainMenu As _controls_TopMenu
    Protected WithEvents errorLabel As Label
    Protected WithEvents partiRepeater As Repeater
    Protected WithEvents submitButton As Button
    Protected WithEvents deleteButton As Button
    Protected WithEvents form_comunicarip As HtmlForm

    ''' <summary>
    ''' Raw "actiune" request value. OnLoad binds the party list only when it is empty; otherwise
    ''' the repeater has no fresh data source on that request.
    ''' </summary>
    Private _RealActiune As String
    ''' <summary>
    ''' Layout settings read from the request in OnLoad. They default to "9pt" and 6 when absent.
    ''' </summary>
    Dim marime_stil_4, nr_randuri_goale
    ''' <summary>
    ''' Communication type sent to every stored procedure on this page, whether it loads, saves or
    ''' deletes.
    ''' </summary>
    Dim tipcomunicare As String = "1"

    ''' <summary>
    ''' Start and end indices of the paging window passed to the party-list procedure. OnLoad
    ''' replaces empty or "0" values with defaults.
    ''' </summary>
    Protected paginare_de_la As Object
    Protected paginare_pana_la As Object
    ''' <summary>
    ''' Number of party/address rows for the case. It is the default end index, capped at 100.
    ''' </summary>
    Protected numar_maxim As Object
    Dim temp_id_participant As Object

    ''' <summary>
    ''' True selects the alternative mode: the parchet and solution sections are hidden, the labels
    ''' switch texts and the term fields get default values.
    ''' </summary>
    Protected isPenalCaseInStatusAppealInCassation As Boolean = False

    ''' <summary>
    ''' Ids of the parties already bound during the current DataBind. RepeaterDataBound uses it to
    ''' hide the representative panel on every repeat of a party after its first row. It must be
    ''' recreated before each bind.
    ''' </summary>
    Private partiArrl As ArrayList
    Private Utils As New ExecutionsUtils
    ''' <summary>
    ''' Lets SetExistingData run at most once per page instance, even if OnPreRender is entered
    ''' again.
    ''' </summary>
    Private doNotExecute As Boolean = False
    ''' <summary>
    ''' Secondary-seat id, where 0 means none and is sent as NULL. It comes from ddlSediuSec and is
    ''' then overridden by the saved value in SetExistingData.
    ''' </summary>
    Protected id_sediusecundar As Long

    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Deletes every communication of this case and communication type in one call, since no
    ''' id_camera_preliminara is passed. A return value other than "0" is appended to the error text
    ''' and the page stays. Otherwise the browser is redirected to dosar_citative.aspx for the same
    ''' case.
    ''' </summary>
    Protected Sub deleteForm(ByVal Sender As Object, ByVal e As EventArgs)
        cmd = New CStoredProc(Page)
        cmd.ProcName = "CameraPreliminara_Sterge"
        cmd.AddParam("RetVal", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamReturnValue)
        cmd.AddParam("id_dosar", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)
        cmd.AddParam("tipcomunicare", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput)
        cmd.Param("id_dosar") = id_dosar
        cmd.Param("tipcomunicare") = tipcomunicare
        cmd.Run()
        If CType(cmd.Param("RetVal"), String) <> "0" Then
            errorLabel.Text = "Eroare la ștergerea comunicării." & cmd.Param("RetVal")
            Exit Sub
        Else
            Response.Redirect("dosar_citative.aspx?id_dosar=" & id_dosar)
        End If
    End Sub

    ''' <summary>
    ''' Recursively unchecks every CheckBox and empties every TextBox under c, clearing children
    ''' before the control itself. The type test is an exact match, so controls derived from
    ''' CheckBox or TextBox are left as they are.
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
    ''' Works in two passes over the repeater. The validation pass can abort before any database
    ''' call. The second pass runs exactly one stored procedure per row.
    ''' </summary>
    Protected Sub saveForm(ByVal Sender As Object, ByVal e As EventArgs)

        Dim hasSavedData As Boolean = False
        ' A blank ddlSediuSec means no secondary seat. The value is then sent as id_sediu for
        ' every saved row.
        If GetParamValue("ddlSediuSec") = String.Empty Then
            id_sediusecundar = 0
        Else
            id_sediusecundar = CLng(GetParamValue("ddlSediuSec"))
        End If
        For Each item As RepeaterItem In partiRepeater.Items
            ' A selected row needs chkRechizitoriu or aparatorOficiu checked, or a non-empty
            ' txtTermenCereri. One row failing this stops the whole save before anything is
            ' written, so no row is stored. The other inputs of the row play no part in this
            ' check.
            If DirectCast(item.FindControl("parteSelected"), CheckBox).Checked AndAlso Not DirectCast(item.FindControl("chkRechizitoriu"), CheckBox).Checked AndAlso Not DirectCast(item.FindControl("aparatorOficiu"), CheckBox).Checked AndAlso DirectCast(item.FindControl("txtTermenCereri"), TextBox).Text.Length <= 0 Then
                errorLabel.Text = "Nu ati selectat nicio comunicare pentru cel putin una din parti!"
                Return
            End If
        Next
        Dim adresaId, idCameraPreliminara, participantAdresaId As String
        Dim parteSelectedCheckBox As CheckBox
        ' A selected row builds the add command and an unselected row builds the delete command.
        ' Both branches leave cmd ready so the shared tail can set id_camera_preliminara and run
        ' it.
        For Each item As RepeaterItem In partiRepeater.Items
            'verificam daca partea a fost selectata
            parteSelectedCheckBox = DirectCast(item.FindControl("parteSelected"), CheckBox)
            adresaId = DirectCast(item.FindControl("adresaId"), HiddenField).Value
            participantAdresaId = DirectCast(item.FindControl("parteId"), HiddenField).Value
            ' Representative chosen through the row's picker, if any. When set, the
            ' representative's domicile address replaces the row address further down.
            Dim selectedReprezentatMembruId As String = DirectCast(item.FindControl("citare_reprezentant"), HiddenField).Value
            ' Empty on rows with no saved communication. After SetExistingData it holds the saved
            ' record id, which is passed as id_camera_preliminara to whichever procedure runs.
            idCameraPreliminara = DirectCast(item.FindControl("idCameraPreliminara"), HiddenField).Value

            If parteSelectedCheckBox.Checked Then
                'salvam partea
                hasSavedData = False
                ' This id_dosar is read from the request and shadows the page-level id_dosar
                ' inside this branch only. The delete branch still uses the page-level value.
                Dim id_dosar As String = GetParamValue("id_dosar")

                Dim isCheckedRechizitoriu As Boolean = DirectCast(item.FindControl("chkRechizitoriu"), CheckBox).Checked
                ' hasSavedData restarts at False for each row and turns True once any of the three
                ' options is set. For example, with only aparatorOficiu checked the three flags
                ' come out 0, 1, 1.
                Dim anyCommunicationType_Rechizitoriu As Integer = If(hasSavedData = False AndAlso isCheckedRechizitoriu = False, 0, 1)
                hasSavedData = (CBool(anyCommunicationType_Rechizitoriu))
                Dim dataComunicareRechizitoriu As Date = (CType(item.FindControl("dtRechizitoriu"), _controls_wcDateInput)).Value

                Dim isCheckedAparatorOficiu As Boolean = DirectCast(item.FindControl("aparatorOficiu"), CheckBox).Checked
                Dim anyCommunicationType_AparatorOficiu As Integer = If(hasSavedData = False AndAlso isCheckedAparatorOficiu = False, 0, 1)
                hasSavedData = (CBool(anyCommunicationType_AparatorOficiu))

                Dim termenCereri As String = DirectCast(item.FindControl("txtTermenCereri"), TextBox).Text
                Dim anyCommunication_TermenCereri As Integer = If(hasSavedData = False AndAlso termenCereri.Length <= 0, 0, 1)
                hasSavedData = (CBool(anyCommunication_TermenCereri))

                Dim dataComunicare As Date = (CType(item.FindControl("dtComunicare"), _controls_wcDateInput)).Value
                Dim dataFormulareCereri As Date = (CType(item.FindControl("dtFormulareCereri"), _controls_wcDateInput)).Value

                Dim isCheckedNote As Boolean = (CType(item.FindControl("chkNote"), CheckBox)).Checked
                Dim textNote As String = DirectCast(item.FindControl("txtNote"), TextBox).Text
                Dim nrZileRidicareActe = DirectCast(item.FindControl("txtPrezentareInstanta"), TextBox).Text

                Dim isCheckedFaraParchet As Boolean = (CType(item.FindControl("chkFaraParchet"), CheckBox)).Checked
                Dim comunicareCerereParchet As Date = (CType(item.FindControl("dtComunicareCereriLaParchet"), _controls_wcDateInput)).Value
                Dim rasunsParchet As Date = (CType(item.FindControl("dtRaspunsParchet"), _controls_wcDateInput)).Value
                Dim comunicareIncheiere As Date = (CType(item.FindControl("dtComunicareIncheiere"), _controls_wcDateInput)).Value

                Dim selectedRadioValue As String = (CType(item.FindControl("rbRaspunsParchet"), RadioButtonList)).SelectedValue
                Dim selectedRadioSolutieFinala As String = (CType(item.FindControl("rbSolutieFinala"), RadioButtonList)).SelectedValue
                Dim dtIncepereJudecata As Date = (CType(item.FindControl("dtIncepereJudecata"), _controls_wcDateInput)).Value
                Dim temei As String = DirectCast(item.FindControl("txtTemei"), TextBox).Text

                cmd = New CStoredProc(Page)
                cmd.ProcName = "CameraPreliminara_Adauga"
                cmd.AddParam("RetVal", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamReturnValue)
                cmd.AddParam("id_dosar", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParam("id_camera_preliminara", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParam("tipcomunicare", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParam("id_parte", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParam("id_participant", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParam("id_adresa", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParam("PersonalId", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParam("comunicareRechizitoriu", ADODB.DataTypeEnum.adBoolean, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParam("dataComunicareRechizitoriu", ADODB.DataTypeEnum.adDate, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParam("aparatorOficiu", ADODB.DataTypeEnum.adBoolean, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParam("termenFormulareCereri", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput)

                cmd.AddParam("dataComunicare", ADODB.DataTypeEnum.adDate, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParam("dataFormulareCereri", ADODB.DataTypeEnum.adDate, ADODB.ParameterDirectionEnum.adParamInput)

                cmd.AddParam("areNote", ADODB.DataTypeEnum.adBoolean, ADODB.ParameterDirectionEnum.adParamInput)
                ' The declared sizes cap note at 650 characters and temei at 200.
                cmd.AddParamEx("note", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 650)
                cmd.AddParam("nrZileRidicareActe", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput)

                cmd.AddParam("faraComunicareParchet", ADODB.DataTypeEnum.adBoolean, ADODB.ParameterDirectionEnum.adParamInput)

                cmd.AddParam("dataComunicareCereri", ADODB.DataTypeEnum.adDate, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParam("dataRaspunsParchet", ADODB.DataTypeEnum.adDate, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParam("dataComunicareIncheiere", ADODB.DataTypeEnum.adDate, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParam("id_raspunsParchet", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput)

                ' id_decizieFinala
                ' dataIncepereJudecare
                cmd.AddParam("id_decizieFinala", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParam("dataIncepereJudecare", ADODB.DataTypeEnum.adDate, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParamEx("temei", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 200)
                cmd.AddParam("id_sediu", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput)

                cmd.Param("id_dosar") = id_dosar
                cmd.Param("tipcomunicare") = tipcomunicare
                ' The user id stored in the session is sent as PersonalId on each saved row.
                cmd.Param("PersonalId") = Convert.ToInt32(Session("id_user"))


                'rechizitoriu
                cmd.Param("comunicareRechizitoriu") = isCheckedRechizitoriu
                ' The indictment date is stored only when its checkbox is checked. A typed date
                ' with the box unchecked is sent as NULL.
                cmd.Param("dataComunicareRechizitoriu") = IIf(isCheckedRechizitoriu, DatePrel(dataComunicareRechizitoriu), DBNull.Value)


                cmd.Param("aparatorOficiu") = isCheckedAparatorOficiu
                If termenCereri.Length > 0 Then
                    ' CInt throws on text that is not a number, so the two day-count text boxes
                    ' must hold whole numbers or be empty. Empty means NULL.
                    cmd.Param("termenFormulareCereri") = CInt(termenCereri)
                Else
                    cmd.Param("termenFormulareCereri") = DBNull.Value
                End If

                cmd.Param("dataComunicare") = DatePrel(dataComunicare)
                cmd.Param("dataFormulareCereri") = DatePrel(dataFormulareCereri)

                cmd.Param("areNote") = isCheckedNote
                ' The notes text is stored only when areNote is checked and some text was entered.
                cmd.Param("note") = IIf((isCheckedNote AndAlso textNote.Length > 0), textNote, DBNull.Value)
                If nrZileRidicareActe.Length > 0 Then
                    cmd.Param("nrZileRidicareActe") = CInt(nrZileRidicareActe)
                Else
                    cmd.Param("nrZileRidicareActe") = DBNull.Value
                End If

                cmd.Param("faraComunicareParchet") = isCheckedFaraParchet
                ' With chkFaraParchet checked, all three parchet dates and the parchet answer are
                ' sent as NULL, whatever the row contains.
                If isCheckedFaraParchet = False Then
                    cmd.Param("dataComunicareCereri") = DatePrel(comunicareCerereParchet)
                    cmd.Param("dataRaspunsParchet") = DatePrel(rasunsParchet)
                    cmd.Param("dataComunicareIncheiere") = DatePrel(comunicareIncheiere)

                    If selectedRadioValue.Length > 0 Then
                        cmd.Param("id_raspunsParchet") = CInt(selectedRadioValue)
                    Else
                        cmd.Param("id_raspunsParchet") = DBNull.Value
                    End If
                Else
                    cmd.Param("dataComunicareCereri") = DBNull.Value
                    cmd.Param("dataRaspunsParchet") = DBNull.Value
                    cmd.Param("dataComunicareIncheiere") = DBNull.Value
                    cmd.Param("id_raspunsParchet") = DBNull.Value
                End If

                If selectedRadioSolutieFinala.Length > 0 Then
                    cmd.Param("id_decizieFinala") = CInt(selectedRadioSolutieFinala)
                Else
                    cmd.Param("id_decizieFinala") = DBNull.Value
                End If

                ' The start-of-trial date is kept only for final solution 1, and temei only for
                ' solution 2 with text. For example, choosing 2 and typing "x" sends temei "x" and
                ' a NULL date.
                cmd.Param("dataIncepereJudecare") = IIf((selectedRadioSolutieFinala.Length > 0 AndAlso CInt(selectedRadioSolutieFinala) = 1), DatePrel(dtIncepereJudecata), DBNull.Value)
                cmd.Param("temei") = IIf((selectedRadioSolutieFinala.Length > 0 AndAlso CInt(selectedRadioSolutieFinala) = 2 AndAlso temei.Length > 0), temei, DBNull.Value)

                cmd.Param("id_parte") = participantAdresaId
                cmd.Param("id_adresa") = adresaId


                ' With no representative the row keeps its own address and id_participant is NULL.
                ' Otherwise the representative's domicile address (este_domiciliu = 1) replaces
                ' id_adresa. If no such address is found, the row's address remains.
                If String.IsNullOrEmpty(selectedReprezentatMembruId) Then
                    cmd.Param("id_participant") = DBNull.Value
                Else
                    sql_temp.OpenX("SELECT id_adresa FROM v_Adresa WITH (NOLOCK) WHERE id_participant = " & CLng(selectedReprezentatMembruId) & " AND este_domiciliu = 1")
                    If Not (sql_temp.EOF()) Then
                        cmd.Param("id_adresa") = sql_temp.Da("id_adresa")
                    End If
                    sql_temp.Close()
                    cmd.Param("id_participant") = selectedReprezentatMembruId
                End If

                'id_sediu
                If id_sediusecundar > 0 Then
                    cmd.Param("id_sediu") = id_sediusecundar
                Else
                    cmd.Param("id_sediu") = DBNull.Value
                End If
            Else
                'stergem partea daca a existat
                cmd = New CStoredProc(Page)
                cmd.ProcName = "CameraPreliminara_Sterge"
                cmd.AddParam("RetVal", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamReturnValue)
                cmd.AddParam("id_dosar", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParam("tipcomunicare", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput)
                cmd.AddParam("id_camera_preliminara", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)

                cmd.Param("id_dosar") = id_dosar
                cmd.Param("tipcomunicare") = tipcomunicare
            End If
            ' Both procedures declare id_camera_preliminara, so it is set once here for whichever
            ' command the branch built, just before running it.
            cmd.Param("id_camera_preliminara") = idCameraPreliminara
            cmd.Run()
        Next
    End Sub

    ''' <summary>
    ''' Turns an unset Date (year 1, the Date default) into DBNull so blank date inputs are stored
    ''' as NULL. A real date passes through unchanged, and SetCorrectValue makes the round trip back
    ''' to an empty input.
    ''' </summary>
    Protected Function DatePrel(ByVal data As Date) As Object
        DatePrel = IIf(data.Year = 1, DBNull.Value, data)
    End Function

    ''' <summary>
    ''' Runs for each data row during OnLoad's DataBind. Header, footer and separator items are
    ''' skipped.
    ''' </summary>
    Protected Sub RepeaterDataBound(ByVal Sender As Object, ByVal e As RepeaterItemEventArgs)
        If (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.AlternatingItem) Then
            ' In the alternative mode the parchet/solution block and the ending-communication,
            ' remediation and parchet-answer rows are hidden.
            DirectCast(e.Item.FindControl("phCommunicationParchetAndSolution"), PlaceHolder).Visible = Not isPenalCaseInStatusAppealInCassation
            DirectCast(e.Item.FindControl("trComunicareIncheiere"), TableRow).Visible = Not isPenalCaseInStatusAppealInCassation
            DirectCast(e.Item.FindControl("trTermenRemediere"), TableRow).Visible = Not isPenalCaseInStatusAppealInCassation

            DirectCast(e.Item.FindControl("trRaspunsParchet"), TableRow).Visible = Not isPenalCaseInStatusAppealInCassation

            ' Captions come from local resources or from fixed texts, picked by the mode flag.
            CType(e.Item.FindControl("litCommunicationParty"), Literal).Text = IIf(isPenalCaseInStatusAppealInCassation, GetLocalResourceObject("Item_Communication_Party"), GetLocalResourceObject("Item_Communication_Defendant"))
            CType(e.Item.FindControl("litToCommunicateToParty"), Literal).Text = IIf(isPenalCaseInStatusAppealInCassation, GetLocalResourceObject("Item_Communicate_To_Party"), GetLocalResourceObject("Item_Communicate_To_Defendant"))
            CType(e.Item.FindControl("litNotes"), Literal).Text = IIf(isPenalCaseInStatusAppealInCassation, GetLocalResourceObject("Item_Address_Communication_Notes"), GetLocalResourceObject("Item_Indictment_Communication_Notes"))
            CType(e.Item.FindControl("litFormularParty"), Literal).Text = IIf(isPenalCaseInStatusAppealInCassation, "Partea a depus concluzii la data de", "Inculpatul/apărătorul a formulat cereri/excepții")
            CType(e.Item.FindControl("litTermenCereri"), Literal).Text = IIf(isPenalCaseInStatusAppealInCassation, "Termenul de formulare concluzii scrise (zile)", "Termenul de formulare cereri și excepții (zile)")
            CType(e.Item.FindControl("litLimitaCereri"), Literal).Text = IIf(isPenalCaseInStatusAppealInCassation, "Termenul de depunere a concluziilor scrise", "Data limită formulare cereri și excepții")

            Dim groupView As DataRowView = CType(e.Item.DataItem, DataRowView)

            ' When se_emit_citatii is false the row shows a notice and its selection checkbox is
            ' disabled, so the row cannot be selected. On save it falls into the delete branch.
            If Not groupView("se_emit_citatii") Then
                Dim targetLabel As Label = DirectCast(e.Item.FindControl("nuSeEmitLabel"), Label)
                targetLabel.Visible = True

                Dim checkBox As CheckBox = DirectCast(e.Item.FindControl("parteSelected"), CheckBox)
                checkBox.Enabled = False
            End If
            Dim id_parte As Object = groupView("id_parte")
            ' A party listed with several addresses shows its representative panel on its first
            ' row only. The Contains check runs before Add, so the first occurrence stays visible.
            If partiArrl.Contains(id_parte) Then
                Dim r As System.Web.UI.WebControls.Panel = CType(e.Item.FindControl("reprezentantTd"), System.Web.UI.WebControls.Panel)
                r.Visible = False
            End If
            partiArrl.Add(id_parte)

            Dim id_adresa As Object = groupView("id_adresa")
            Dim numarReprezentanti As Object = groupView("numar_reprezentanti")

            Dim selectedReprezentatMembruHiddenField As HiddenField = DirectCast(e.Item.FindControl("citare_reprezentant"), HiddenField)
            ' Restores the representative chosen earlier from the posted field named
            ' citare_reprezentant_{id_parte}_{id_adresa}.
            selectedReprezentatMembruHiddenField.Value = GetParamValue("citare_reprezentant_" & id_parte & "_" & id_adresa)

            Dim repImage As System.Web.UI.WebControls.Image = CType(e.Item.FindControl("repImage"), System.Web.UI.WebControls.Image)
            ' A party with no representatives gets neither the picker image nor its panel.
            If (groupView("numar_reprezentanti") = 0) Then
                repImage.Visible = False
                Dim r As System.Web.UI.WebControls.Panel = CType(e.Item.FindControl("reprezentantTd"), System.Web.UI.WebControls.Panel)
                r.Visible = False
            End If
            ' The image name and its onclick call carry the party id, the address id and the
            ' hidden field's ClientID. This lets the client script write the chosen representative
            ' back into this row.
            repImage.Attributes.Add("name", String.Format("img_citare_reprezentant_{0}_{1}", id_parte, id_adresa))
            repImage.Attributes.Add("onclick", String.Format("DeschidePopCitareReprezentant('{0}','{1}', '{2}',0);", id_parte, id_adresa, selectedReprezentatMembruHiddenField.ClientID))

            If isPenalCaseInStatusAppealInCassation Then
                ' In the alternative mode, empty term fields default to 10 and 7 days. Values
                ' already present are kept.
                If (DirectCast(e.Item.FindControl("txtTermenCereri"), TextBox).Text.Length = 0) Then DirectCast(e.Item.FindControl("txtTermenCereri"), TextBox).Text = "10"
                If (DirectCast(e.Item.FindControl("txtPrezentareInstanta"), TextBox).Text.Length = 0) Then DirectCast(e.Item.FindControl("txtPrezentareInstanta"), TextBox).Text = "7"
            End If

        End If
    End Sub

    ''' <summary>
    ''' Saved data is applied after the postback events and before rendering. HideData runs
    ''' afterwards so its styles follow the checkbox states SetExistingData has just loaded.
    ''' </summary>
    Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
        If doNotExecute = False Then
            SetExistingData()
        End If
        doNotExecute = True
        HideData()
        MyBase.OnPreRender(e)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)

        ' The base load runs first, then the security checks, before any data access.
        MyBase.OnLoad(e)

        libSecurity_load()
        libSecurity_check()
        _RealActiune = CType(GetParamValue("actiune"), String)

        sql = New CSQL(Page)
        sql_cnt = New CSQL(Page)
        sql_temp = New CSQL(Page)
        Nr = New CNrDosar(Page)
        ' The case id comes from CNrDosar. The mode flag and the titles below depend on it.
        id_dosar = Nr.OutParam()
        Me.isPenalCaseInStatusAppealInCassation = (Me.Session("id_institutie_curenta") = 1 AndAlso IsPenalCaseInAppealInCassation(id_dosar))
        SetProcedureTypeName(isPenalCaseInStatusAppealInCassation)
        actiune = GetParamValue("actiune")

        '***sediu secundar
        If GetParamValue("ddlSediuSec") = String.Empty Then
            id_sediusecundar = 0
        Else
            id_sediusecundar = CLng(GetParamValue("ddlSediuSec"))
        End If
        marime_stil_4 = GetParamValue("marime_stil_4")
        If (marime_stil_4 = "") Then
            marime_stil_4 = "9pt"
        End If
        If GetParamValue("nr_randuri_goale") = "" Then
            nr_randuri_goale = 6
        Else
            nr_randuri_goale = ConvertToInt(GetParamValue("nr_randuri_goale"))
        End If

        paginare_de_la = GetParamValue("paginare_de_la")
        paginare_pana_la = GetParamValue("paginare_pana_la")
        numar_maxim = 0L
        ' Counts party/address pairs for the case to size the default paging window.
        sql.OpenX("SELECT ISNULL(count(*),0) as numar FROM v_ParteCameraPreliminara WITH (NOLOCK) INNER JOIN v_Adresa WITH (NOLOCK) ON v_ParteCameraPreliminara.id_parte = v_Adresa.id_parte WHERE id_dosar = " & CLng(id_dosar))
        If sql.EOF() = False Then
            numar_maxim = CLng(sql.Da("numar"))
        End If
        ' With no paging parameters, 250 rows give indices 1 to 100 and 40 rows give 1 to 40.
        If (Len(Trim(paginare_de_la)) = 0) Or (CStr(paginare_de_la) = "0") Then
            paginare_de_la = 1L
        End If
        If (Len(Trim(paginare_pana_la)) = 0) Or (CStr(paginare_pana_la) = "0") Then
            paginare_pana_la = numar_maxim
            If (numar_maxim > 100L) Then
                paginare_pana_la = 100L
            End If
        End If

        ' The list is bound only when no actiune parameter is present. partiArrl is recreated just
        ' before DataBind because RepeaterDataBound reads and fills it.
        If String.IsNullOrEmpty(_RealActiune) Then
            Dim _commandText As String = "CameraPreliminara_Lista_Parti_Creare"
            Dim _dset As New DataSet()
            Dim _sqlparameters(3) As SqlClient.SqlParameter

            _sqlparameters(0) = New SqlClient.SqlParameter("@id_dosar", id_dosar)
            _sqlparameters(1) = New SqlClient.SqlParameter("@start_index", paginare_de_la)
            _sqlparameters(2) = New SqlClient.SqlParameter("@end_index", paginare_pana_la)

            Microsoft.ApplicationBlocks.Data.SqlHelper.FillDataset(ConnectionString, CommandType.StoredProcedure, _commandText, _dset, New String() {"dsParti"}, _sqlparameters)

            partiArrl = New ArrayList
            Me.partiRepeater.DataSource = _dset.Tables("dsParti")
            Me.partiRepeater.DataBind()

        End If

    End Sub

    ''' <summary>
    ''' Sets the page title, the link and both button captions from local resources for the chosen
    ''' mode.
    ''' </summary>
    Public Sub SetProcedureTypeName(ByVal isPenalCaseInAppealIncassation As Boolean)
        Me.PageTitle = IIf(isPenalCaseInAppealIncassation, GetLocalResourceObject("PageTitle_Procedura_filtru"), GetLocalResourceObject("PageTitle_Camera_preliminara"))
        Me.PageLink = IIf(isPenalCaseInAppealIncassation, GetLocalResourceObject("Link_Procedura_filtru"), GetLocalResourceObject("Link_Camera_preliminara"))
        Me.submitButton.Text = IIf(isPenalCaseInAppealIncassation, GetLocalResourceObject("Btn_Create_Procedura_filtru"), GetLocalResourceObject("Btn_Create_Camera_preliminara"))
        Me.deleteButton.Text = IIf(isPenalCaseInAppealIncassation, GetLocalResourceObject("Btn_Delete_Procedura_filtru"), GetLocalResourceObject("Btn_Delete_Camera_preliminara"))
    End Sub
    ''' <summary>
    ''' First loads the saved communications for the case and type. Every row is reset to the
    ''' unchecked image. Each saved record whose id_parte matches the row then fills the row's
    ''' controls, provided the address matches or a representative is shown for it.
    ''' </summary>
    Protected Sub SetExistingData()
        Dim id_dosar As String = GetParamValue("id_dosar")
        Dim _commandText As String = "CameraPreliminaraByDosar"
        Dim _dset As New DataSet()
        Dim _sqlparameters(2) As SqlClient.SqlParameter

        _sqlparameters(0) = New SqlClient.SqlParameter("@id_dosar", id_dosar)
        _sqlparameters(1) = New SqlClient.SqlParameter("@tipcomunicare", tipcomunicare)

        Microsoft.ApplicationBlocks.Data.SqlHelper.FillDataset(ConnectionString, CommandType.StoredProcedure, _commandText, _dset, New String() {"dsComunicari"}, _sqlparameters)
        ' The secondary seat comes from the first saved record when that record has one, replacing
        ' the request value.
        If (_dset.Tables.Count > 0 AndAlso _dset.Tables(0).Rows.Count > 0 AndAlso (Not Utilities.IsNullValue(_dset.Tables(0).Rows(0).Item("id_sediusecundar")))) Then

            id_sediusecundar = CLng(_dset.Tables(0).Rows(0).Item("id_sediusecundar"))
        End If
        Dim adresaId As String
        Dim partId As String
        Dim repImage As System.Web.UI.WebControls.Image
        For Each item As RepeaterItem In partiRepeater.Items
            adresaId = DirectCast(item.FindControl("adresaId"), HiddenField).Value
            partId = DirectCast(item.FindControl("parteId"), HiddenField).Value
            repImage = CType(item.FindControl("repImage"), System.Web.UI.WebControls.Image)
            repImage.ImageUrl = "images/uncheck.gif"

            For Each row As DataRow In _dset.Tables(0).Rows
                ' Any saved record, even one that matches no row, switches the page to modify
                ' mode. The delete button appears and the submit caption and its client handler
                ' change.
                Me.deleteButton.Visible = True
                Me.submitButton.Text = "Modifică comunicare"
                Me.submitButton.OnClientClick = "modifica(this.form);"
                If (row.Item("id_parte").ToString() = partId) Then
                    Dim reprezentantExists As Boolean = False
                    ' A record without a participant keeps the unchecked image. A record with one
                    ' marks the image checked and restores the hidden field, but only on a row
                    ' whose representative panel is visible.
                    If row.Item("id_participant") Is DBNull.Value Then
                        repImage.ImageUrl = "images/uncheck.gif"
                    ElseIf (DirectCast(item.FindControl("reprezentantTd"), System.Web.UI.WebControls.Panel).Visible) Then
                        repImage.ImageUrl = "images/check.gif"
                        CType(item.FindControl("citare_reprezentant"), HiddenField).Value = CStr(row.Item("id_participant"))
                        reprezentantExists = True
                    End If

                    ' A row is filled when its address equals the saved one or when it carries the
                    ' saved representative. With a representative, the party's first row takes the
                    ' record even if the addresses differ.
                    If ((row.Item("id_adresa").ToString() = adresaId) Or reprezentantExists) Then
                        CType(item.FindControl("parteSelected"), CheckBox).Checked = True
                        CType(item.FindControl("idCameraPreliminara"), HiddenField).Value = CStr(row.Item("id_camera_preliminara"))
                        'partea a fost deja bifata, setam elementele
                        'rechizitoriu
                        CType(item.FindControl("chkRechizitoriu"), CheckBox).Checked = CType((row.Item("comunicareRechizitoriu")), Boolean)
                        ' SetCorrectValue turns DBNull into Nothing. CType then yields the default
                        ' Date or a Nothing string, so NULL columns leave the inputs empty.
                        CType(item.FindControl("dtRechizitoriu"), _controls_wcDateInput).Value = CType(SetCorrectValue(row.Item("dataComunicareRechizitoriu")), Date)

                        CType(item.FindControl("aparatorOficiu"), CheckBox).Checked = CType((row.Item("aparatorOficiu")), Boolean)
                        CType(item.FindControl("txtTermenCereri"), TextBox).Text = CType(SetCorrectValue(row.Item("termenFormulareCereri")), String)


                        CType(item.FindControl("dtComunicare"), _controls_wcDateInput).Value = CType(SetCorrectValue(row.Item("dataComunicare")), Date)

                        ' The request deadline is the communication date plus the term plus 2
                        ' days. A communication on day 1 with a term of 10 gives day 13. It is set
                        ' only when both the date and the term are present.
                        If CType(item.FindControl("txtTermenCereri"), TextBox).Text.Length > 0 AndAlso (CType(item.FindControl("dtComunicare"), _controls_wcDateInput).Value > DateTime.MinValue) Then
                            CType(item.FindControl("dtLimitaCereri"), _controls_wcDateInput).Value = DirectCast(item.FindControl("dtComunicare"), _controls_wcDateInput).Value.AddDays(CInt(CType(item.FindControl("txtTermenCereri"), TextBox).Text) + 2)
                        End If
                        CType(item.FindControl("dtFormulareCereri"), _controls_wcDateInput).Value = CType(SetCorrectValue(row.Item("dataFormulareCereri")), Date)


                        CType(item.FindControl("chkNote"), CheckBox).Checked = CType((row.Item("areNote")), Boolean)
                        CType(item.FindControl("txtNote"), TextBox).Text = CType(SetCorrectValue(row.Item("note")), String)
                        CType(item.FindControl("txtPrezentareInstanta"), TextBox).Text = CType(SetCorrectValue(row.Item("nrZileRidicareActe")), String)

                        CType(item.FindControl("chkFaraParchet"), CheckBox).Checked = CType((row.Item("faraComunicareParchet")), Boolean)
                        CType(item.FindControl("dtComunicareCereriLaParchet"), _controls_wcDateInput).Value = CType(SetCorrectValue(row.Item("dataComunicareCereri")), Date)

                        ' The parchet deadline is the request communication date plus 10 days. For
                        ' example, day 3 gives day 13.
                        If CType(item.FindControl("dtComunicareCereriLaParchet"), _controls_wcDateInput).Value > DateTime.MinValue Then
                            CType(item.FindControl("dtTermenParchet"), _controls_wcDateInput).Value = CType(item.FindControl("dtComunicareCereriLaParchet"), _controls_wcDateInput).Value.AddDays(10)
                        End If

                        CType(item.FindControl("dtRaspunsParchet"), _controls_wcDateInput).Value = CType(SetCorrectValue(row.Item("dataRaspunsParchet")), Date)
                        CType(item.FindControl("dtComunicareIncheiere"), _controls_wcDateInput).Value = CType(SetCorrectValue(row.Item("dataComunicareIncheiere")), Date)

                        ' The remediation deadline is the ending communication date plus 5 days.
                        If CType(item.FindControl("dtComunicareIncheiere"), _controls_wcDateInput).Value > DateTime.MinValue Then
                            CType(item.FindControl("dtTermenRemediere"), _controls_wcDateInput).Value = CType(item.FindControl("dtComunicareIncheiere"), _controls_wcDateInput).Value.AddDays(5)
                        End If

                        CType(item.FindControl("rbRaspunsParchet"), RadioButtonList).SelectedValue = CType(SetCorrectValue(row.Item("id_raspunsParchet")), String)
                        CType(item.FindControl("rbSolutieFinala"), RadioButtonList).SelectedValue = CType(SetCorrectValue(row.Item("id_decizieFinala")), String)
                        CType(item.FindControl("dtIncepereJudecata"), _controls_wcDateInput).Value = CType(SetCorrectValue(row.Item("dataIncepereJudecare")), Date)
                        CType(item.FindControl("txtTemei"), TextBox).Text = CType(SetCorrectValue(row.Item("temei")), String)
                    End If
                End If
            Next

        Next

    End Sub

    ''' <summary>
    ''' Returns Nothing for DBNull and any other value unchanged, so database columns can be cast
    ''' straight onto controls.
    ''' </summary>
    Protected Function SetCorrectValue(ByVal data As Object) As Object
        SetCorrectValue = If(TypeOf (data) Is System.DBNull, Nothing, data)
    End Function

    ''' <summary>
    ''' Sets the initial visibility: the notes table shows when chkNote is checked, and the parchet
    ''' table shows when chkFaraParchet is unchecked. The onclick handlers toggle the same tables on
    ''' the client by their ClientIDs.
    ''' </summary>
    Private Sub HideRowData(ByVal row As RepeaterItem)
        Dim checkBoxComunicareNote As CheckBox = CType(row.FindControl("chkNote"), CheckBox)
        Dim tableComunicareNote As Table = CType(row.FindControl("tableMentiune"), Table)
        If checkBoxComunicareNote.Checked Then
            tableComunicareNote.Style.Add("display", "block")
        Else
            tableComunicareNote.Style.Add("display", "none")
        End If
        checkBoxComunicareNote.Attributes.Add("onclick", "javascript:HideControl('" & tableComunicareNote.ClientID & "');")

        'tabel comunicare parchet (solutie finala)
        Dim checkBoxParchet As CheckBox = CType(row.FindControl("chkFaraParchet"), CheckBox)
        Dim tableComunicareParchet As Table = CType(row.FindControl("tblComunicareParchet"), Table)
        If checkBoxParchet.Checked Then
            tableComunicareParchet.Style.Add("display", "none")
        Else
            tableComunicareParchet.Style.Add("display", "block")
        End If
        checkBoxParchet.Attributes.Add("onclick", "javascript:HideControl('" & tableComunicareParchet.ClientID & "');")
    End Sub


    ''' <summary>
    ''' Applies HideRowData to every repeater row. OnPreRender calls it after the saved data is in
    ''' place.
    ''' </summary>
    Protected Sub HideData()
        For Each item As RepeaterItem In partiRepeater.Items
            HideRowData(item)
        Next
    End Sub

End Class
