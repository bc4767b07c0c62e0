' Edits the components of a court dossier on a single page. The placeholder's rendering is
' redirected to a routine that checks security, reads the posted fields, carries out the requested
' action, and then writes the form and the list of components. Add, modify and delete call stored
' procedures, and each one's return code picks between success, success with a warning, or
' failure. Every success recalculates the dossier's complexity and clears the form. "Soluţii"
' validates the fields and forwards the chosen component to dosar_solutii.aspx, ending the
' response. With no write action, the component picked from the list is loaded into the fields.
' All of these steps share the page's fields.
Imports ADODB
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities

Partial Public Class DosarComponente
    Inherits PageBase

    Protected WithEvents uxMainMenu As _controls_TopMenu
    ''' <summary>
    ''' Its normal rendering is replaced by ScrieCampuri, so everything this page produces for the
    ''' form is written at render time, inside this placeholder.
    ''' </summary>
    Protected WithEvents phCampuri As System.Web.UI.WebControls.PlaceHolder

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only registers the delegate; the reading, the action and the writing all happen later,
        ' when phCampuri renders.
        phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)
    End Sub

    ' What the lost markup ran inline, at phCampuri: the security check and the header (its script
    ' names this page to the list's frame), the form's fields read,
    ' the action asked (add, modify, delete, forward to the solutions, load from the list), the
    ' form written and the list of the dossier's components (creaza_tabel.aspx).
    Private Sub ScrieCampuri(ByVal w As HtmlTextWriter, ByVal container As Control)
        libSecurity_load()
        libSecurity_check()
        libHeader()
        ' "0" stands for "no component selected"; IfDelete refuses to act on it and IfUpdate
        ' rejects it, so an absent parameter must not stay empty.
        id_comp = GetParamValue("id_comp") : If id_comp = "" Then id_comp = "0"
        numar = GetParamValue("numar") : id_institutie = GetParamValue("id_institutie") : id_tip_decizie = GetParamValue("id_tip_decizie")
        numar_decizie = GetParamValue("numar_decizie") : numar_ordonata = GetParamValue("numar_ordonata") : numar_volume = GetParamValue("numar_volume")
        id_tipstadiuprocesual = GetParamValue("id_tipstadiuprocesual") : sectia_DC = GetParamValue("sectia_DC")
        ' The three date editors must exist before the action methods run, because goleste calls
        ' SetNull on them and IfListSelection calls Init on them.
        data_componenta = New CEditDate(Me) : data_componenta.ReadParamValue("data")
        data_decizie_componenta = New CEditDate(Me) : data_decizie_componenta.ReadParamValue("data_decizie")
        data_ordonata_componenta = New CEditDate(Me) : data_ordonata_componenta.ReadParamValue("data_ordonata")
        ' The day, month and year parts are copied into separate fields because IfUpdate validates
        ' them with VerifyDate and joins them when forwarding.
        data_decizie_ziua = data_decizie_componenta.Zi : data_decizie_luna = data_decizie_componenta.Luna : data_decizie_anul = data_decizie_componenta.An
        data_ordonata_ziua = data_ordonata_componenta.Zi : data_ordonata_luna = data_ordonata_componenta.Luna : data_ordonata_anul = data_ordonata_componenta.An
        ' The order matters: each action works on the values just read, and the form below is
        ' written only afterwards, so it shows the cleared fields after a success or the row
        ' loaded from the list. goleste also clears actiune, so after a successful add, modify or
        ' delete, the action methods later in this chain do not act again on the same request.
        IfAddWithNoError() : IfModify() : IfDelete() : IfUpdate() : IfListSelection()
        ' Writes one labelled text row; only the value goes through Inloc, while the label and
        ' field name are written as given.
        Dim camp = Sub(titlu As String, name As String, value As Object)
                       w.Write("<tr><td>" & titlu & "</td><td><input type=""text"" name=""" & name & """ value=""" & Inloc(value) & """ /></td></tr>")
                   End Sub
        cb = New CCombo(Me)
        ' The hidden actiune starts empty and is filled by the clicked button's onclick; the
        ' hidden id_comp carries the selected component from one post to the next.
        w.Write("<input type=""hidden"" name=""id_dosar"" value=""" & id_dosar & """ /><input type=""hidden"" name=""actiune"" /><input type=""hidden"" name=""id_comp"" value=""" & id_comp & """ /><table>")
        camp("Număr dosar", "numar", numar)
        w.Write("<tr><td>Data</td><td>") : data_componenta.Write("data") : w.Write("</td></tr><tr><td>Instituţia</td><td>")
        ' Lists only active rows; the third argument is the value to show as selected, taken from
        ' the posted field or from the loaded row.
        cb.FillCombo("id_institutie", "SELECT id, nume FROM v_N_Institutie_InstantaParchetOrganCercetare WHERE activ = 1 ORDER BY nume", id_institutie)
        w.Write("</td></tr>") : camp("Secţia la sursă", "sectia_DC", sectia_DC)
        w.Write("<tr><td>Stadiul procesual</td><td>")
        cb.FillCombo("id_tipstadiuprocesual", "SELECT id, nume FROM v_N_TipStadiuProcesual WHERE activ = 1 ORDER BY nume", id_tipstadiuprocesual)
        w.Write("</td></tr><tr><td>Decizia</td><td>")
        cb.FillCombo("id_tip_decizie", "SELECT id, calea_completa FROM v_N_TipDecizie WHERE activ = 1 ORDER BY calea_completa", id_tip_decizie)
        w.Write("</td></tr>") : camp("Număr decizie", "numar_decizie", numar_decizie)
        w.Write("<tr><td>Data deciziei</td><td>") : data_decizie_componenta.Write("data_decizie") : w.Write("</td></tr>")
        camp("Număr ordonanţă", "numar_ordonata", numar_ordonata)
        w.Write("<tr><td>Data ordonanţei</td><td>") : data_ordonata_componenta.Write("data_ordonata") : w.Write("</td></tr>")
        camp("Număr volume", "numar_volume", numar_volume)
        w.Write("</table>")
        ' Each pair is an action code and its caption; the onclick copies the code into actiune
        ' before the form submits, and "actualizeaza" (caption Soluţii) is the code handled by
        ' IfUpdate.
        For Each a As String() In {New String() {"adauga", "Adaugă"}, New String() {"modifica", "Modifică"}, New String() {"sterge", "Şterge"}, New String() {"actualizeaza", "Soluţii"}}
            w.Write("<input type=""submit"" name=""btn_" & a(0) & """ value=""" & a(1) & """ onclick=""this.form.actiune.value='" & a(0) & "';"" /> ")
        Next
        ' CLng turns id_dosar into a number before it is joined into the filter, so only the
        ' current dossier's components are listed.
        AddTable("dosar_componente", "id_dosar = " & CLng(id_dosar), 10, 300)
    End Sub

    ''' <summary>
    ''' Typed access to the request's profile and to the application instance, cast to the site's
    ''' generated types.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return DirectCast(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return DirectCast(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Resets the form to a blank new entry after a successful write: no selected component, no
    ''' action, empty texts, null dates, and one volume as the default count.
    ''' </summary>
    Protected Sub goleste()
        id_comp = "0"
        actiune = ""
        numar = ""
        id_institutie = 0
        id_tip_decizie = 0
        numar_decizie = ""
        numar_ordonata = ""
        data_componenta.SetNull()
        data_decizie_componenta.SetNull()
        data_ordonata_componenta.SetNull()
        id_tipstadiuprocesual = 0
        sectia_DC = ""
        numar_volume = "1"
    End Sub

    ''' <summary>
    ''' Runs only when the Adaugă button was used and noerror is 0; it inserts a component under the
    ''' current dossier through Dosar_Inclus_Adauga.
    ''' </summary>
    Protected Sub IfAddWithNoError()
        If actiune = "adauga" And noerror = 0 Then
            c = New CStoredProc(Page)
            c.ProcName = "Dosar_Inclus_Adauga"
            ' The return-value parameter is added first, as ADO expects for a stored procedure;
            ' its integer later selects the message shown.
            c.AddParam("RetVal", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamReturnValue)

            c.AddParam("id_dosar_parinte", DataTypeEnum.adBigInt, ParameterDirectionEnum.adParamInput)
            c.AddParamEx("numar", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 50)
            c.AddParamEx("data", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 10)
            c.AddParam("id_institutie", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput)

            c.AddParam("id_tip_decizie", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput)
            c.AddParamEx("numar_decizie", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 15)
            c.AddParamEx("data_decizie", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 10)

            c.AddParam("id_tipstadiuprocesual", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput)
            c.AddParam("id_comp", DataTypeEnum.adBigInt, ParameterDirectionEnum.adParamOutput)

            ' An empty section is sent as a database null instead of as text.
            If este_null(sectia_DC) Then
                c.AddVarChar("sectia_DC", DBNull.Value, 50)
            Else
                c.AddVarChar("sectia_DC", sectia_DC, 50)
            End If

            c.AddParam("nr_volume", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput)
            c.AddParamEx("numar_ordonata", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 15)
            c.AddParam("data_ordonata", DataTypeEnum.adDBTimeStamp, ParameterDirectionEnum.adParamInput)

            c.Param("id_dosar_parinte") = id_dosar
            c.Param("numar") = numar
            c.Param("data") = data_componenta.ToDBValue()
            c.Param("id_institutie") = id_institutie
            ' A missing decision type is sent as null; otherwise the selected id is passed
            ' through.
            If (Utilities.IsNullValue(id_tip_decizie, True)) Then
                c.Param("id_tip_decizie") = DBNull.Value
            Else
                c.Param("id_tip_decizie") = id_tip_decizie
            End If
            c.Param("numar_decizie") = numar_decizie
            c.Param("data_decizie") = data_decizie_componenta.ToDBValue()
            c.Param("numar_ordonata") = numar_ordonata
            c.Param("data_ordonata") = data_ordonata_componenta.ToDBValue()

            ' A stage id that is null or converts to 0 (the value goleste and IfListSelection use
            ' for "none") is sent as null.
            If IsNull(id_tipstadiuprocesual) Or ConvertToInt(id_tipstadiuprocesual) = 0 Then
                c.Param("id_tipstadiuprocesual") = DBNull.Value
            Else
                c.Param("id_tipstadiuprocesual") = id_tipstadiuprocesual
            End If
            c.Param("nr_volume") = numar_volume
            c.Run()

            ' RetVal 0 is a plain success; a negative value still means the row was saved, but a
            ' warning follows; a positive value means failure. Example: -2 shows the success line
            ' plus the warning that the component's date is later than the parent dossier's date,
            ' and the form is cleared. A value of 1 shows only "Adăugare eşuată" and keeps the
            ' typed values for correction.
            If c.Param("RetVal") = 0 Then
                Response.Write("<div class=mesajInformare>Adăugarea dosarului component a fost efectuată.</div>")
                RecalculateComplexity()
                goleste()
            ElseIf c.Param("RetVal") < 0 Then
                Response.Write("<div class=""mesajInformare"">Adăugarea dosarului component a fost efectuată.</div>")
                Response.Write("<div class=""mesajAvertizare"">ATENŢIE !&nbsp;")
                ' Only -2 has a text; any other negative code produces the warning box with just
                ' "ATENŢIE !".
                Select Case c.Param("RetVal")
                    Case -2
                        Response.Write("Data dosarului component este ulterioara datei dosarului parinte.")
                End Select
                Response.Write("</div>")
                RecalculateComplexity()
                goleste()
            Else
                Response.Write("<div class=""mesajEroare"">Adăugare eşuată.</div>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the add, but it updates the selected component (id_comp) through
    ''' Dosar_Inclus_Modifica. When noerror is not 0, the failure message is written without calling
    ''' the procedure.
    ''' </summary>
    Protected Sub IfModify()
        If actiune = "modifica" Then
            If noerror = 0 Then
                c = New CStoredProc(Page)
                c.ProcName = "Dosar_Inclus_Modifica"
                c.AddParam("RetVal", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamReturnValue)

                c.AddParam("id_comp", DataTypeEnum.adBigInt, ParameterDirectionEnum.adParamInput)
                c.AddParamEx("numar", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 50)
                c.AddParamEx("data", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 10)
                c.AddParam("id_institutie", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput)

                c.AddParam("id_tip_decizie", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput)
                c.AddParamEx("numar_decizie", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 15)
                c.AddParamEx("data_decizie", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 10)

                c.AddParam("id_tipstadiuprocesual", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput)
                ' The output parameter keeps the name id_co and its value is never read
                ' afterwards.
                c.AddParam("id_co", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamOutput)
                If este_null(sectia_DC) Then
                    c.AddVarChar("sectia_DC", DBNull.Value, 50)
                Else
                    c.AddVarChar("sectia_DC", sectia_DC, 50)
                End If

                c.AddParam("nr_volume", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput)

                c.AddParamEx("numar_ordonata", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 15)
                c.AddParam("data_ordonata", DataTypeEnum.adDBTimeStamp, ParameterDirectionEnum.adParamInput)

                c.Param("id_comp") = id_comp
                c.Param("numar") = numar
                c.Param("data") = data_componenta.ToDBValue()
                c.Param("id_institutie") = id_institutie
                ' Here a missing decision type is detected by its text, either "0" or empty, and
                ' is sent as null.
                If CStr(id_tip_decizie) = "0" Or CStr(id_tip_decizie) = "" Then
                    c.Param("id_tip_decizie") = DBNull.Value
                Else
                    c.Param("id_tip_decizie") = id_tip_decizie
                End If
                c.Param("numar_decizie") = numar_decizie
                c.Param("data_decizie") = data_decizie_componenta.ToDBValue()
                c.Param("numar_ordonata") = numar_ordonata
                c.Param("data_ordonata") = data_ordonata_componenta.ToDBValue()
                If IsNull(id_tipstadiuprocesual) Or id_tipstadiuprocesual = 0 Then
                    c.Param("id_tipstadiuprocesual") = DBNull.Value
                Else
                    c.Param("id_tipstadiuprocesual") = id_tipstadiuprocesual
                End If
                c.Param("nr_volume") = numar_volume
                c.Run()

                ' The return codes are read the same way as in the add: 0 is success, a negative
                ' code is saved with a warning (-2 means the date is later than the parent's), and
                ' a positive code is failure, which leaves the fields as typed.
                If c.Param("RetVal") = 0 Then
                    Response.Write("<div class=mesajInformare>Modificarea dosarului component a fost efectuată.</div>")
                    RecalculateComplexity()
                    goleste()
                ElseIf c.Param("RetVal") < 0 Then
                    Response.Write("<div class=""mesajInformare"">Modificare efectuată.</div>")
                    Response.Write("<div class=""mesajAvertizare"">ATENŢIE !&nbsp;")
                    Select Case c.Param("RetVal")
                        Case -2
                            Response.Write("Data dosarului component este ulterioara datei dosarului parinte.")
                    End Select
                    Response.Write("</div>")
                    RecalculateComplexity()
                    goleste()
                Else
                    Response.Write("<div class=mesajEroare>Modificare dosarului component nu a fost efectuată.</div>")
                End If
            Else
                Response.Write("<div class=mesajEroare>Modificare dosarului component nu a fost efectuată.</div>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected component through Dosar_Inclus_Sterge; with id_comp "0" it only
    ''' explains that no component is selected.
    ''' </summary>
    Protected Sub IfDelete()
        If actiune = "sterge" Then
            If id_comp <> "0" Then
                cc = New CStoredProc(Page)
                cc.ProcName = "Dosar_Inclus_Sterge"
                cc.AddParam("RetVal", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamReturnValue)

                cc.AddParam("id_comp", DataTypeEnum.adBigInt, ParameterDirectionEnum.adParamInput)

                cc.Param("id_comp") = id_comp

                ' VB's Or evaluates both sides, so RetVal is read even when Run returns 0. Success
                ' is reported when either side is 0. Otherwise nothing is written and the fields
                ' stay as they were.
                If (cc.Run() = 0) Or (cc.Param("RetVal") = 0) Then
                    Response.Write("<div class=mesajInformare>Ştergerea dosarului component a fost efectuată.</div>")
                    RecalculateComplexity()
                    goleste()
                End If
            Else
                Response.Write("<div class=mesajEroare>Nu se pot şterge datele despre dosar şi document.<br>Nu se cunoaşte identitatea dosarului curent.</div>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the Soluţii button. It runs every check and writes a message for each one that
    ''' fails, so several errors can show together, and eroare keeps the code of the last failing
    ''' check. Only with no failure does the request move on to the solutions page.
    ''' </summary>
    Protected Sub IfUpdate()
        If actiune = "actualizeaza" Then
            eroare = 0
            If CStr(id_tip_decizie) = "" Or CStr(id_tip_decizie) = "0" Then eroare = 1 : Response.Write("<div class=mesajEroare>Nu aţi specificat tipul deciziei.</div>")
            If Not VerifyDate(data_decizie_ziua, data_decizie_luna, data_decizie_anul) Then eroare = 2 : Response.Write("<div class=mesajEroare>Data deciziei este incorectă.</div>")
            If Not VerifyDate(data_ordonata_ziua, data_ordonata_luna, data_ordonata_anul) Then eroare = 2 : Response.Write("<div class=mesajEroare>" + GetLocalResourceObject("data_ordonata_InvalidValue_simple").ToString() + "</div>")
            If CStr(id_tipstadiuprocesual) = "" Or CStr(id_tipstadiuprocesual) = "0" Then eroare = 3 : Response.Write("<div class=mesajEroare>Nu aţi specificat stadiul procesual pentru acest dosar.</div>")
            If CStr(id_comp) = "" Or CStr(id_comp) = "0" Then eroare = 4 : Response.Write("<div class=mesajEroare>Alegeţi mai întâi un dosar component.</div>")

            ' An empty volume count passes; only a non-empty, non-numeric value is rejected.
            If Len(numar_volume) > 0 And Not IsNumeric(numar_volume) Then eroare = 5 : Response.Write("<div class=mesajEroare>Numărul de volume este incorect.</div>")

            If eroare = 0 Then

                ' Val makes the decision id numeric before it is joined into the query; the type's
                ' name, not its id, is what gets forwarded.
                sql.OpenX("SELECT nume FROM v_N_TipDecizie NOLOCK WHERE id = " & Val(id_tip_decizie))
                text_decizie = sql.Da("nume")

                ' The hand-off is an HTML form posted by script as soon as it loads, carrying the
                ' dossier id, the decision name, both dates as day/month/year joined with "/", and
                ' the component id as id_dosar_inclus.
                Response.Write("<form action=""dosar_solutii.aspx"" method=""POST"" name=""form1"">" & vbCrLf)
                Response.Write("<input type=""hidden"" name=""id_dosar"" value=""" & Server.HtmlEncode(Convert.ToString(id_dosar)) & """>" & vbCrLf)
                Response.Write("<input type=""hidden"" name=""decizie"" value=""" & Server.HtmlEncode(Convert.ToString(text_decizie)) & """>" & vbCrLf)
                Response.Write("<input type=""hidden"" name=""data"" value=""" & Server.HtmlEncode(Convert.ToString(data_decizie_ziua & "/" & data_decizie_luna & "/" & data_decizie_anul)) & """>" & vbCrLf)
                Response.Write("<input type=""hidden"" name=""data_ordonata"" value=""" & Server.HtmlEncode(Convert.ToString(data_ordonata_ziua & "/" & data_ordonata_luna & "/" & data_ordonata_anul)) & """>" & vbCrLf)
                Response.Write("<input type=""hidden"" name=""id_dosar_inclus"" value=""" & Server.HtmlEncode(Convert.ToString(id_comp)) & """>" & vbCrLf)
                Response.Write("</form>" & vbCrLf)
                Response.Write("<script>document.forms[""form1""].submit();</script>" & vbCrLf)

                database_conn = Nothing
                ' Response.End stops the request here, so the component form and the list are not
                ' written below the forwarding form.
                Response.End()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks DossierController to recompute the current dossier's complexity after a component was
    ''' added, changed or removed. A result of 0 counts as success; any other result, or an
    ''' exception, only writes an error line, so the page goes on and the earlier success message
    ''' still stands.
    ''' </summary>
    Protected Sub RecalculateComplexity()

        Dim objDossierController As DossierController = New DossierController
        Dim objDosar As Dossier = New Dossier

        objDosar.Id_dosar = id_dosar

        Try

            If objDossierController.UpdateComplexity(objDosar) = 0 Then
                Response.Write("<div class=mesajInformare>Recalcularea complexităţii a fost efectuată.</div>")
            Else
                Response.Write("<div class=mesajEroare>Recalcularea complexităţii nu a fost efectuată.</div>")
            End If
        Catch ex As Exception
            Response.Write("<div class=mesajEroare>Recalcularea complexităţii nu a fost efectuată.</div>")
        End Try

    End Sub


    ''' <summary>
    ''' Loads the chosen component into the fields whenever a component id is present and the
    ''' request is not an add, delete or modify. This also covers a Soluţii request that failed
    ''' validation, whose typed values are then replaced by the stored ones.
    ''' </summary>
    Protected Sub IfListSelection()
        If Not este_null(id_comp) And Not actiune = "adauga" And Not actiune = "sterge" And Not actiune = "modifica" Then

            sql = New CSQL(Page)
            ' Val keeps the component id numeric in the query text; when no row matches, the
            ' fields keep the values read from the request.
            str_sql = "SELECT id_dosar, id_institutie, numar, data, id_tip_decizie, numar_decizie, data_decizie, id_tipstadiuprocesual, sectia,nr_volume, numar_ordonata, data_ordonata from v_Dosar_Inclus_Informatii_Complete where id_dosar_inclus=" & Val(id_comp)
            sql.Open(str_sql)
            If Not sql.EOF Then
                numar = sql.Da("numar")
                numar_volume = sql.Da("nr_volume")
                id_institutie = sql.Da("id_institutie")
                ' A null decision type becomes 0, the same "none" value that IfModify later sends
                ' back as null.
                If IsNull(sql.Da("id_tip_decizie")) Then
                    id_tip_decizie = 0
                Else
                    id_tip_decizie = sql.Da("id_tip_decizie")
                End If
                numar_decizie = sql.Da("numar_decizie")
                ' A null date becomes three empty parts; otherwise the stored date is split with
                ' Day, Month and Year before the editor is initialised, and the same split is
                ' repeated for the decision and order dates.
                If IsNull(sql.Da("data")) Then
                    data_ziua = ""
                    data_luna = ""
                    data_anul = ""
                Else
                    data_ziua = Day(sql.Da("data"))
                    data_luna = Month(sql.Da("data"))
                    data_anul = Year(sql.Da("data"))
                End If
                data_componenta.Init(data_ziua, data_luna, data_anul)
                If IsNull(sql.Da("data_decizie")) Then
                    data_decizie_ziua = ""
                    data_decizie_luna = ""
                    data_decizie_anul = ""
                Else
                    data_decizie_ziua = Day(sql.Da("data_decizie"))
                    data_decizie_luna = Month(sql.Da("data_decizie"))
                    data_decizie_anul = Year(sql.Da("data_decizie"))
                End If
                data_decizie_componenta.Init(data_decizie_ziua, data_decizie_luna, data_decizie_anul)

                If IsNull(sql.Da("data_ordonata")) Then
                    data_ordonata_ziua = ""
                    data_ordonata_luna = ""
                    data_ordonata_anul = ""
                Else
                    data_ordonata_ziua = Day(sql.Da("data_ordonata"))
                    data_ordonata_luna = Month(sql.Da("data_ordonata"))
                    data_ordonata_anul = Year(sql.Da("data_ordonata"))
                End If
                data_ordonata_componenta.Init(data_ordonata_ziua, data_ordonata_luna, data_ordonata_anul)
                numar_ordonata = sql.Da("numar_ordonata")
                If IsNull(sql.Da("id_tipstadiuprocesual")) Then
                    id_tipstadiuprocesual = 0
                Else
                    ' A null stage becomes 0; otherwise it is converted to an integer so that the
                    ' "= 0" tests in the add and modify treat it as numeric.
                    id_tipstadiuprocesual = ConvertToInt(sql.Da("id_tipstadiuprocesual"))
                End If

                id_tip_decizie_id_categorie = id_tipstadiuprocesual
                sectia_DC = sql.Da("sectia")
            End If
        End If
    End Sub

End Class
