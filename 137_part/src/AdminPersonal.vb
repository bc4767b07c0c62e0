Imports Microsoft.ApplicationBlocks.Data
Imports System.Web.Profile

''' <summary>
''' Admin page for the v_Personal records. Page_Load copies every request parameter into page
''' fields, and may reload one record over them. The click handlers then validate those fields and
''' call a stored procedure, and GridDatabind builds the filtered list from the same fields. ASP.NET
''' raises Load before control events, so the handlers always see the values Page_Load set.
''' </summary>
Public Class AdminPersonal
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents TopMenu1 As Global._controls_TopMenu
    Protected WithEvents mpMessage As Global._controls_wcMessagePlaceholder
    Protected WithEvents btnAdd As Global.ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnModify As Global.ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnReset As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnSearch As Global.ECRIS.Court.Controls.CourtButton
    Protected WithEvents grdPersonal As Global.EcrisControl.CourtsGridView
    Protected WithEvents frmPersonal As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents phCampuri As Global.System.Web.UI.WebControls.PlaceHolder

    ''' <summary>
    ''' Id of the selected record. 0 means no record is selected, and both the reload in Page_Load
    ''' and btnModify_Click test for that.
    ''' </summary>
    Protected id_persoana_crt
    ''' <summary>
    ''' Declared without a type, so these are Object. Comparisons and conversions on them are
    ''' late-bound and depend on whether a string or a number was stored.
    ''' </summary>
    Protected rc, fr, nidx, oidx, lc, lv
    Protected prenume, utilizator, parola, cf_parola, camera, telefon, activ, id_functie

    ''' <summary>
    ''' Each title object is recreated on every Page_Load. ValidateInput sets eronat on it and
    ''' ScrieCampuri later renders it, so it must exist before either runs.
    ''' </summary>
    Protected c_nume As CTitlu_Camp_Form
    Protected c_prenume As CTitlu_Camp_Form
    Protected c_departament As CTitlu_Camp_Form
    Protected c_username As CTitlu_Camp_Form
    Protected c_parola As CTitlu_Camp_Form
    Protected c_cf_parola As CTitlu_Camp_Form
    Protected c_functie As CTitlu_Camp_Form
    Protected id_departament_persoana
    ''' <summary>
    ''' Created anew in ScrieCampuri on every render rather than in Page_Load.
    ''' </summary>
    Protected combo As CCombo

    ''' <summary>
    ''' Exposes Context.Profile typed as DefaultProfile.
    ''' </summary>
    Protected ReadOnly Property Profile() As DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property

    ''' <summary>
    ''' Exposes Context.ApplicationInstance typed as the site's global_asax class.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sql As New CSQL_sql(Page)
        ' The administration's check and log of the request, with the form the users' log reads.
        str_date = GetDataAsStringForLogInfo()
        ' The security state is loaded before it is checked; the remaining load logic comes after
        ' both calls.
        LoadAdminSecurity()
        CheckAdminSecurity()
        actiune = GetParamValue("actiune")
        ' A missing id gives 0. Any other value must convert to Int32, which Convert.ToInt32 does
        ' strictly.
        If GetParamValue("id_persoana_crt") = "" Then id_persoana_crt = 0 Else id_persoana_crt = Convert.ToInt32(GetParamValue("id_persoana_crt"))
        ' rc defaults to 10 and fr to 0 when their parameters are absent.
        If GetParamValue("rc") = "" Then rc = 10 Else rc = CLng(GetParamValue("rc"))
        If GetParamValue("fr") = "" Then fr = 0 Else fr = CLng(GetParamValue("fr"))
        If GetParamValue("nidx") = "" Then nidx = 0 Else nidx = GetParamValue("nidx")
        oidx = Trim(GetParamValue("oidx"))
        lc = Trim(GetParamValue("lc"))
        lv = Trim(GetParamValue("lv"))
        nume = Trim(GetParamValue("nume"))
        prenume = Trim(GetParamValue("prenume"))
        Dim param_id_departament As String = GetParamValue("id_departament")
        ' TryParse leaves 0 for an empty or non-numeric value. For example "abc" gives 0 and "12"
        ' gives 12. ValidateInput and GridDatabind both read 0 as no department chosen.
        Integer.TryParse(param_id_departament, id_departament)
        utilizator = Trim(GetParamValue("utilizator"))
        parola = Trim(GetParamValue("parola"))
        cf_parola = Trim(GetParamValue("cf_parola"))
        camera = Trim(GetParamValue("camera"))
        telefon = Trim(GetParamValue("telefon"))
        activ = GetParamValue("activ")
        id_functie = Trim(GetParamValue("id_functie"))
        ' An empty function id becomes 0, the same "not selected" marker that ValidateInput and
        ' GridDatabind test with "0".
        If (IsNull(id_functie) Or id_functie = "") Then id_functie = 0

        ' The current id is built into the client handler, so the browser passes the record loaded
        ' on this request to modifica.
        btnModify.OnClientClick = "modifica(this.form," & id_persoana_crt & ");"
        ' The fields are written when phCampuri renders, which is after every event handler.
        ' Values a handler clears, such as after a successful add, therefore render empty.
        phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)

        ' The stored record replaces the posted values only when an id is set and the action is a
        ' search or empty. For any other action the typed values stay, so a failed save redisplays
        ' them.
        If id_persoana_crt <> 0 And (actiune = "cauta" Or actiune = "") Then
            str_sql = "SELECT nume, prenume,id_departament,utilizator,camera,telefon,activ,id_functie " & _
                        "from v_Personal WITH(NOLOCK) WHERE id_personal = " & id_persoana_crt

            sql.OpenX(str_sql)
            If Not (sql.EOF) Then
                nume = Inloc(sql.Da("nume"))
                prenume = Inloc(sql.Da("prenume"))
                If (Not (IsNull(sql.Da("id_departament")))) Then
                    id_departament = CInt(Trim(sql.Da("id_departament")))
                Else
                    ' A record with no department leaves for personal_ex.aspx with the same id.
                    ' Response.Redirect(url) ends the current response, so the rest of this method
                    ' does not run.
                    Response.Redirect("personal_ex.aspx?id_persoana_crt=" & id_persoana_crt)
                End If
                utilizator = Inloc(sql.Da("utilizator"))
                camera = Inloc(sql.Da("camera"))
                telefon = Inloc(sql.Da("telefon"))
                ' The database flag is mapped to "on", the value a checked HTML checkbox posts.
                ' That lets one test cover both loaded and posted data.
                If sql.Da("activ") Then activ = "on" Else activ = ""
                id_functie = sql.Da("id_functie")

            End If
        End If

        c_nume = New CTitlu_Camp_Form(Page)
        c_nume.text = "Nume"

        c_prenume = New CTitlu_Camp_Form(Page)
        c_prenume.text = "Prenume"

        c_departament = New CTitlu_Camp_Form(Page)
        c_departament.text = "Departament/Compartiment"

        c_username = New CTitlu_Camp_Form(Page)
        c_username.text = "Nume de utilizator"

        c_parola = New CTitlu_Camp_Form(Page)
        c_parola.text = "Parolă"

        c_cf_parola = New CTitlu_Camp_Form(Page)
        c_cf_parola.text = "Confirmare parolă"

        c_functie = New CTitlu_Camp_Form(Page)
        c_functie.text = "Funcţie"


        ' The grid is bound from here only on the first request. Postbacks rebind through the
        ' search, reset, paging and sorting handlers.
        If Not IsPostBack Then
            GridDatabind()
        End If
    End Sub

    ''' <summary>
    ''' Validates the fields and calls Personal_Adauga. On success it clears the fields and the
    ''' action so the form renders blank for the next entry.
    ''' </summary>
    Protected Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sp As CStoredProcSQL

        Try
            If ValidateInput() = True Then
                sp = New CStoredProcSQL(Page)
                sp.ProcedureName = "Personal_Adauga"
                sp.AddVarChar("nume", nume, 50)
                sp.AddVarChar("prenume", prenume, 50)
                sp.AddInt("id_departament", Convert.ToInt32(id_departament))
                sp.AddVarChar("utilizator", utilizator, 50)
                sp.AddVarChar("parola", parola, 50)
                sp.AddVarChar("camera", 50)
                sp.AddVarChar("telefon", 50)
                sp.AddInt("id_functie")
                sp.AddBoolean("activ")

                sp.Param("utilizator") = utilizator
                sp.Param("parola") = parola
                ' Empty room and phone values are sent as DBNull rather than empty strings.
                If camera = "" Then sp.Param("camera") = DBNull.Value Else sp.Param("camera") = camera
                If telefon = "" Then sp.Param("telefon") = DBNull.Value Else sp.Param("telefon") = telefon
                sp.Param("id_functie") = id_functie
                ' Converts the checkbox's "on" to 1; anything else, including an absent box, gives
                ' 0.
                If activ = "on" Then sp.Param("activ") = 1 Else sp.Param("activ") = 0

                ' The add fails if either Run returns non-zero or the procedure's RetVal is
                ' non-zero. Both must be 0 for the success message.
                If (sp.Run() <> 0) Then
                    mpMessage.ErrorMessage = "Adăugarea persoanei a eşuat."
                Else
                    If (sp.Param("RetVal") <> 0) Then
                        mpMessage.ErrorMessage = "Adăugarea persoanei a eşuat."
                    Else
                        mpMessage.SuccesfulMessage = "Persoana a fost adăugată."
                        actiune = ""
                        nume = ""
                        prenume = ""
                        id_departament = 0
                        utilizator = ""
                        parola = ""
                        cf_parola = ""
                        camera = ""
                        telefon = ""
                        id_functie = 0

                    End If
                    sp = Nothing
                End If

                sp = Nothing

            Else
                mpMessage.ErrorMessage = "Date incomplete sau incorecte, verificaţi câmpurile introduse."
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = "Adăugarea persoanei a eşuat."
            ' This assignment replaces the generic failure text, so the exception's own message is
            ' what shows.
            mpMessage.ErrorMessage = ex.Message()
        End Try

    End Sub

    ''' <summary>
    ''' Needs a selected record: CStr(0) is "0", so with no id the validation error is shown
    ''' instead.
    ''' </summary>
    Protected Sub btnModify_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sp As CStoredProcSQL

        Try
            If CStr(id_persoana_crt) <> "" AndAlso CStr(id_persoana_crt) <> "0" AndAlso ValidateInput() = True Then
                sp = New CStoredProcSQL(Page)
                sp.ProcedureName = "Personal_Modifica"
                sp.AddInt("id_personal", Convert.ToInt32(id_persoana_crt))
                sp.AddVarChar("nume", nume, 50)
                sp.AddVarChar("prenume", prenume, 50)
                sp.AddInt("id_departament", Convert.ToInt32(id_departament))
                sp.AddVarChar("utilizator", utilizator, 50)
                sp.AddVarChar("parola", 50)
                sp.AddVarChar("camera", 50)
                sp.AddVarChar("telefon", 50)
                sp.AddInt("id_functie")
                sp.AddBoolean("activ")


                sp.Param("utilizator") = utilizator
                ' A blank password is sent as NULL. Outside "adauga" mode ValidateInput accepts
                ' both password fields left blank, so the other fields can be edited alone.
                If Len(parola) = 0 Then sp.Param("parola") = DBNull.Value Else sp.Param("parola") = parola
                If camera = "" Then sp.Param("camera") = DBNull.Value Else sp.Param("camera") = camera
                If telefon = "" Then sp.Param("telefon") = DBNull.Value Else sp.Param("telefon") = telefon
                sp.Param("id_functie") = id_functie
                If activ = "on" Then sp.Param("activ") = 1 Else sp.Param("activ") = 0


                If (sp.Run() <> 0) Then
                    mpMessage.ErrorMessage = "Modificarea informaţiilor a eşuat."
                Else
                    If (sp.Param("RetVal") <> 0) Then
                        mpMessage.ErrorMessage = "Modificarea informaţiilor a eşuat."
                    Else
                        mpMessage.SuccesfulMessage = "Informaţiile despre persoană au fost modificate."
                        actiune = ""
                        nume = ""
                        prenume = ""
                        id_departament = 0
                        utilizator = ""
                        parola = ""
                        cf_parola = ""
                        camera = ""
                        telefon = ""
                        id_functie = 0
                        ' Unlike the add path, the active flag is cleared too, so the checkbox
                        ' renders unchecked.
                        activ = ""
                    End If
                    sp = Nothing
                End If

                sp = Nothing

            Else
                mpMessage.ErrorMessage = "Date incomplete sau incorecte, verificaţi câmpurile introduse."
            End If

        Catch ex As Exception
            mpMessage.ErrorMessage = "Modificarea informaţiilor a eşuat."
            mpMessage.ErrorMessage = ex.Message()
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds with the posted filters. Filtering applies only when actiune is "cauta"; otherwise
    ''' the full list is returned.
    ''' </summary>
    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message()
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds the same way as search. Which rows appear depends on the posted actiune, not on this
    ''' handler.
    ''' </summary>
    Protected Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message()
        End Try
    End Sub

    ''' <summary>
    ''' Paging rebinds through GridDatabind; the event arguments are not read here.
    ''' </summary>
    Protected Sub grdPersonal_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdPersonal.PageIndexChanging
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message()
        End Try
    End Sub

    ''' <summary>
    ''' Sorting also rebinds; the query's fixed ORDER BY decides the row order.
    ''' </summary>
    Protected Sub grdPersonal_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grdPersonal.Sorting
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the list query from the page fields and binds the grid. "WHERE 1=1" lets each filter
    ''' append " AND ..." without tracking whether it is the first.
    ''' </summary>
    Protected Sub GridDatabind()
        Dim strSelect As New System.Text.StringBuilder()
        strSelect.Append("SELECT id_personal,nume_complet,utilizator,camera,telefon,departament,functie,activ " & _
                        "FROM v_Personal_Administrare WITH(NOLOCK) " & _
                        "WHERE 1=1 ")

        If actiune = "cauta" Then
            If Len(nume) > 0 Then
                ' Single quotes are doubled so the text stays inside the literal. For example,
                ' nume O'Ro appends " AND nume like '%O''Ro%'", a substring match.
                strSelect.Append(" AND nume like '%" & Replace(nume, "'", "''") & "%'")
            End If
            If Len(prenume) > 0 Then
                strSelect.Append(" AND prenume like '%" & Replace(prenume, "'", "''") & "%'")
            End If
            If Len(utilizator) > 0 Then
                strSelect.Append(" AND utilizator like '%" & Replace(utilizator, "'", "''") & "%'")
            End If
            If Len(camera) > 0 Then
                strSelect.Append(" AND camera like '%" & Replace(camera, "'", "''") & "%'")
            End If
            If Len(telefon) > 0 Then
                strSelect.Append(" AND telefon like '%" & Replace(telefon, "'", "''") & "%'")
            End If
            ' A nonzero department adds an exact-match condition.
            If id_departament <> "0" Then
                strSelect.Append(" AND id_departament = " & id_departament)
            End If
            If id_functie <> "0" Then
                ' CLng turns the function id, which may be a string or a number, into a numeric
                ' literal.
                strSelect.Append(" AND id_functie = " & CLng(id_functie))
            End If
            If activ = "on" Then
                strSelect.Append(" AND activ = 1")
            End If
        End If

        ' The sort is always by nume descending, whatever column the grid reports.
        strSelect.Append(" ORDER BY nume DESC")

        ' The exact query text is stored in the session before it runs, so it is kept even if
        ' execution throws.
        Me.Session("dataSetExport") = strSelect.ToString()

        grdPersonal.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, strSelect.ToString())
        grdPersonal.DataBind()
    End Sub

    ''' <summary>
    ''' Runs every check without stopping at the first failure. Each failure marks its title and
    ''' overwrites the message, so the last failure decides the text and eroare_nr. Empty nume and
    ''' utilizator, for example, end with code 4 and the username message. Returns True only when no
    ''' check failed.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        eroare_nr = 0
        If Len(nume) = 0 Then
            eroare_nr = 1
            c_nume.eronat = True
            mpMessage.ErrorMessage = "Numele persoanei nu conţine nici un caracter."
        End If
        If Len(prenume) = 0 Then
            eroare_nr = 2
            c_prenume.eronat = True
            mpMessage.ErrorMessage = "Prenumele persoanei nu conţine nici un caracter."
        End If
        If CStr(id_departament) = "" Or CStr(id_departament) = "0" Then
            eroare_nr = 3
            c_departament.eronat = True
            mpMessage.ErrorMessage = "Nu aţi selectat departamentul/compartimentul."
        End If

        If Len(utilizator) = 0 Then
            eroare_nr = 4
            c_username.eronat = True
            mpMessage.ErrorMessage = "Numele de utilizator nu conţine nici un caracter."
        End If

        ' A new record needs both password fields, and they must match. Otherwise they are
        ' compared only when either is filled: "abc" against "" gives code 5, and two blanks pass.
        If actiune = "adauga" Then
            If Len(parola) = 0 Then
                eroare_nr = 6
                c_parola.eronat = True
                mpMessage.ErrorMessage = "Parola nu conţine nici un caracter."
            End If
            If Len(cf_parola) = 0 Then
                eroare_nr = 7
                c_cf_parola.eronat = True
                mpMessage.ErrorMessage = "Confirmarea parolei nu conţine nici un caracter."
            End If
            If parola <> cf_parola Then
                eroare_nr = 8
                c_parola.eronat = True
                c_cf_parola.eronat = True
                mpMessage.ErrorMessage = "Sunt diferenţe între câmpul PAROLĂ şi câmpul CONFIRMARE PAROLĂ."
            End If
        Else
            If ((Len(parola) > 0 Or Len(cf_parola) > 0) AndAlso parola <> cf_parola) Then
                eroare_nr = 5
                c_parola.eronat = True
                c_cf_parola.eronat = True
                mpMessage.ErrorMessage = "Sunt diferenţe între câmpul PAROLĂ şi câmpul CONFIRMARE PAROLĂ."
            End If
        End If
        ' This check reuses code 6, so a nonzero eroare_nr does not identify a single field.
        If CStr(id_functie) = "" Or CStr(id_functie) = "0" Then
            eroare_nr = 6
            c_functie.eronat = True
            mpMessage.ErrorMessage = "Nu aţi selectat funcţia persoanei."
        End If

        Return (eroare_nr = 0)
    End Function

    ' The form's fields, written at phCampuri as the markup wrote them inline (the titles and the lists write into the response).
    Private Sub ScrieCampuri(ByVal w As HtmlTextWriter, ByVal container As Control)
        ' camp writes one table row. The title comes from c.Scrie() when a title object is given,
        ' otherwise from the plain titlu text, and the value passes through Inloc before going
        ' into the attribute.
        Dim camp = Sub(c As CTitlu_Camp_Form, titlu As String, name As String, value As Object, tip As String)
                       w.Write("<tr><td>") : If c Is Nothing Then w.Write(titlu) Else c.Scrie()
                       w.Write("</td><td><input type=""" & tip & """ name=""" & name & """ value=""" & Inloc(value) & """ /></td></tr>")
                   End Sub
        ' The combo is built per render and filled with the currently selected id for each list.
        combo = New CCombo(Me)
        ' The hidden actiune and id_persoana_crt inputs are written without values.
        w.Write("<input type=""hidden"" name=""actiune"" /><input type=""hidden"" name=""id_persoana_crt"" /><table>")
        camp(c_nume, "", "nume", nume, "text")
        camp(c_prenume, "", "prenume", prenume, "text")
        w.Write("<tr><td>") : c_departament.Scrie() : w.Write("</td><td>")
        combo.FillCombo("id_departament", "SELECT id_departament, nume FROM v_Departament WITH(NOLOCK) ORDER BY nume", id_departament)
        w.Write("</td></tr>")
        camp(c_username, "", "utilizator", utilizator, "text")
        ' The password rows always get an empty value, so no password text is ever written back
        ' into the page.
        camp(c_parola, "", "parola", "", "password")
        camp(c_cf_parola, "", "cf_parola", "", "password")
        ' Room and phone have no title object, so their plain labels are written directly.
        camp(Nothing, "Cameră", "camera", camera, "text")
        camp(Nothing, "Telefon", "telefon", telefon, "text")
        w.Write("<tr><td>") : c_functie.Scrie() : w.Write("</td><td>")
        combo.FillCombo("id_functie", "SELECT id_functie, nume FROM v_L_Functie WITH(NOLOCK) ORDER BY nume", id_functie)
        ' The checkbox is checked only when activ is "on", matching the value a checked box posts
        ' back.
        w.Write("</td></tr><tr><td>Activ</td><td><input type=""checkbox"" name=""activ""" & IIf(activ = "on", " checked", "") & " /></td></tr></table>")
    End Sub


End Class
