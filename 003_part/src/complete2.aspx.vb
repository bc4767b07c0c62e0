' Administers a department's court panels: it reads the posted form into page fields, reloads a
' chosen panel's settings and linked id lists from the database, and then runs the stored
' procedure that matches the posted action. The actions cover adding, modifying and deleting a
' panel, adding or deleting a vacation period, and refreshing or resetting its availability.
' Securitate runs the security check and attaches ScrieCampuri to phCampuri as its render method.
' ScrieCampuri therefore runs at render time, after Page_Load, and builds the form from the fields
' Page_Load left behind. After a successful add, modify or delete those fields are cleared, so the
' form comes back empty.
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Public Class complete2
    Inherits PageBase

    ''' <summary>
    ''' rs serves every read on the page, and each OpenX replaces its previous result. Each reading
    ''' loop must therefore finish before the next query is opened on it.
    ''' </summary>
    Protected rs, rs_cnt As CSQL_sql
    ''' <summary>
    ''' A new stored-procedure command is built for each action and set back to Nothing once it has
    ''' run.
    ''' </summary>
    Protected cmd_sql As CStoredProcSQL
    Protected cmb As CCombo
    Protected startDate, endDate As CEditDate
    Protected ora As Object
    ''' <summary>
    ''' The "0" default is always overwritten in Page_Load by the posted id_presedinte.
    ''' </summary>
    Protected id_presedinte As Object = "0"
    Protected numar_dosare, complexitate_cumulata, complexitate_premergatoare As Object
    Protected urgenta, activ, id_tipstadiuprocesual As Object
    Protected CompletVacantaId As Object
    ''' <summary>
    ''' stadiiprocesuale, obiectedosare and persoanealertabile hold comma-separated ids that
    ''' preselect the multi-selects. id_tipstadiuprocesual, id_tipobiectdosar and id_personal hold
    ''' the posted selections that are sent to Complet_Salveaza.
    ''' </summary>
    Protected id_tipobiectdosar, id_personal, stadiiprocesuale, id_categorie, obiectedosare, persoanealertabile, completvacanta, tipcategorii As Object
    ''' <summary>
    ''' Kept pipe-delimited for storage, for example "|1|3|". Saving builds it from the posted list,
    ''' and rendering turns the pipes back into commas.
    ''' </summary>
    Protected minori_arestati As Object
    Protected componenta_lege_207_2018 As Object
    Protected ExcludeFromJudgedDossierDistribution As Object

    Protected NotifySelect As Object

    Protected slct As CSelectMultiple
    Protected ISSpecialPanel As Object

    Protected numeLabel As CTitlu_Camp_Form
    Protected oraLabel As CTitlu_Camp_Form

    ''' <summary>
    ''' True when the "oricare (SAU)" option is chosen; it defaults to True when comboOperator is
    ''' not posted.
    ''' </summary>
    Protected minori_arestatiOROperator As Boolean

    ''' <summary>
    ''' Defaults to False when comboExclusivity is not posted.
    ''' </summary>
    Protected minori_arestatiExclusivity As Boolean

    ''' <summary>
    ''' data_disponibil stays Nothing unless refreshStatus succeeds during this request, and
    ''' ScrieCampuri prints it only in that case.
    ''' </summary>
    Protected data_disponibil, date_pauza As Object
    ''' <summary>
    ''' Set only by refreshStatus, which makes it True when date_pauza is non-empty, and cleared by
    ''' resetDataDisponibila. It decides whether the pause periods are printed.
    ''' </summary>
    Protected hasGap As Boolean

    Public combo_obiecte As Combo_Ierarhic

    Protected WithEvents uxMainMenu As Global._controls_TopMenu
    Protected WithEvents mpMessage As Global._controls_wcMessagePlaceholder
    Protected WithEvents pnlAdd As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlMod As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlDel As System.Web.UI.WebControls.Panel
    Protected WithEvents phCampuri As System.Web.UI.WebControls.PlaceHolder

    ' What the lost markup ran: the security check, here before the actions of Page_Load, and the
    ' form written at phCampuri.
    Protected Sub Securitate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        libSecurity_load()
        libSecurity_check()
        ' Because the delegate runs at render, the form reflects the field values after every
        ' action below has completed.
        phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)
    End Sub

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both readers are created anew on each request.
        rs = New CSQL_sql(Page)
        rs_cnt = New CSQL_sql(Page)

        cmb = New CCombo(Page)

        numeLabel = New CTitlu_Camp_Form(Page)
        numeLabel.text = "Numele completului"
        oraLabel = New CTitlu_Camp_Form(Page)
        oraLabel.text = "Ora"

        startDate = New CEditDate(Page)
        endDate = New CEditDate(Page)

        ' These names match the ones ScrieCampuri passes to startDate.Write and endDate.Write, so
        ' the posted dates are read back.
        startDate.ReadParamValue("startDate1")
        endDate.ReadParamValue("endDate1")

        actiune = GetParamValue("actiune")
        ' An empty id becomes 0, the value that later tests and CLng(Val(...)) conversions treat
        ' as "no panel".
        If GetParamValue("id_complet") = "" Then
            id_complet = 0
        Else
            id_complet = GetParamValue("id_complet")
        End If

        nume = Trim(GetParamValue("nume"))
        ' TryParse leaves id_departament at 0 when the session value is missing or not numeric. A
        ' value of 0 blocks adding and modifying, and GetTipCategorii then returns an empty
        ' filter.
        Int32.TryParse(CStr(Session("id_departament")), id_departament)        'Setez id_dep pentru adaugare complet.Pentru a avea acces la acesta pagina modific fisierul xml si la sectiunea complete adaug linia: special_param="id_departament=42.."
        ora = GetParamValue("ora")
        id_presedinte = GetParamValue("id_presedinte")
        numar_dosare = GetParamValue("numar_dosare")
        complexitate_cumulata = GetParamValue("complexitate_cumulata")
        complexitate_premergatoare = GetParamValue("complexitate_premergatoare")
        urgenta = GetParamValue("urgenta")
        If Len(Trim(GetParamValue("minori_arestati"))) = 0 Then minori_arestati = "" Else minori_arestati = GetParamValue("minori_arestati")
        ' When comboOperator is absent the default is True. Otherwise "0" gives False and any
        ' other value gives True.
        If Len(Trim(GetParamValue("comboOperator"))) = 0 Then minori_arestatiOROperator = True Else minori_arestatiOROperator = CBool(IIf(GetParamValue("comboOperator") = 0, False, True))
        If Len(Trim(GetParamValue("comboExclusivity"))) = 0 Then minori_arestatiExclusivity = False Else minori_arestatiExclusivity = CBool(IIf(GetParamValue("comboExclusivity") = 0, False, True))
        ' bifa writes checkboxes with value "1", so a ticked box posts a one-character value.
        ' Ticked "1" therefore gives 1, and an absent box gives "" and so 0.
        If Len(Trim(GetParamValue("ExcludeFromJudgedDossierDistribution"))) = 1 Then ExcludeFromJudgedDossierDistribution = 1 Else ExcludeFromJudgedDossierDistribution = 0
        If Len(Trim(GetParamValue("componenta_lege_207_2018"))) = 1 Then componenta_lege_207_2018 = 1 Else componenta_lege_207_2018 = 0
        If Len(Trim(GetParamValue("ISSpecialPanel"))) = 1 Then ISSpecialPanel = 1 Else ISSpecialPanel = 0

        activ = GetParamValue("activ")
        ' activ defaults to 1 (in service) when the field is not posted.
        If GetParamValue("activ") = "" Then activ = 1
        id_tipstadiuprocesual = GetParamValue("id_tipstadiuprocesual")
        id_tipobiectdosar = GetParamValue("id_tipobiectdosar")
        id_personal = GetParamValue("id_personal")
        CompletVacantaId = GetParamValue("CompletVacantaId")
        stadiiprocesuale = ""
        ' Seeding from the posted value keeps the chosen objects selected when the panel is not
        ' reloaded below.
        obiectedosare = id_tipobiectdosar
        persoanealertabile = ""
        tipcategorii = ""

        ' The rights letters A, M and S are checked again before the matching action runs, so
        ' hiding a panel alone does not decide whether the action happens.
        pnlAdd.Visible = ControlVisibility(GetCurrentPageName, "A")
        pnlMod.Visible = ControlVisibility(GetCurrentPageName, "M")
        pnlDel.Visible = ControlVisibility(GetCurrentPageName, "S")

        ' The panel is loaded when an id is present and the action is not one of the write or
        ' status actions, or whenever the action is "cauta". For example, a request with id 5 and
        ' an empty action loads panel 5. After "modifica" the posted values are kept so that
        ' validation errors show what was typed.
        If (Utilities.HasValue(id_complet, True) And actiune <> "sel_id_dep" And actiune <> "adauga" And actiune <> "modifica" And actiune <> "sterge" And actiune <> "refreshStatus" And actiune <> "resetDataDisponibila") Or actiune = "cauta" Then
            ' CLng(Val(...)) makes the id numeric: non-numeric text becomes 0, which matches no
            ' panel.
            str_sql = "SELECT nume, id_departament, ora, numar_dosare, complexitate_cumulata, complexitate_premergatoare,urgenta, minori_arestati,minori_arestatiOROperator,minori_arestatiExclusivity,activ,ExcludeFromJudgedDossierDistribution, ISSpecialPanel, id_presedinte,componenta_lege_207_2018 FROM v_Complet_Administrare NOLOCK where id_complet = " & CLng(Val(id_complet))
            rs.OpenX(str_sql)
            If Not rs.EOF Then
                nume = Inloc(rs.Da("nume"))
                ora = Inloc(rs.Da("ora"))
                numar_dosare = Inloc(rs.Da("numar_dosare"))
                id_presedinte = Inloc(rs.Da("id_presedinte"))
                complexitate_cumulata = Inloc(rs.Da("complexitate_cumulata"))
                complexitate_premergatoare = Inloc(rs.Da("complexitate_premergatoare"))
                urgenta = rs.Da("urgenta")
                ' Normalised to 1 or 0 so that bifa's comparison with "1" ticks the box.
                If rs.Da("urgenta") = True Then urgenta = 1 Else urgenta = 0
                ' A database null becomes an empty string, the same value used when the field is
                ' blank on a post.
                If Not IsNull(rs.Da("minori_arestati")) Then minori_arestati = rs.Da("minori_arestati") Else minori_arestati = ""

                ' The two operator flags come back as Booleans, which ScrieCampuri maps to "1" or
                ' "0" for its selects.
                minori_arestatiOROperator = rs.DaBitAsBoolean("minori_arestatiOROperator")
                minori_arestatiExclusivity = rs.DaBitAsBoolean("minori_arestatiExclusivity")

                activ = rs.Da("activ")
                If rs.Da("ExcludeFromJudgedDossierDistribution") = True Then ExcludeFromJudgedDossierDistribution = 1 Else ExcludeFromJudgedDossierDistribution = 0
                If rs.Da("componenta_lege_207_2018") = True Then componenta_lege_207_2018 = 1 Else componenta_lege_207_2018 = 0
                If rs.Da("ISSpecialPanel") = True Then ISSpecialPanel = 1 Else ISSpecialPanel = 0

            End If
            str_sql = "SELECT id_tipstadiuprocesual FROM v_Complet_TipStadiuProcesual WITH (NOLOCK) WHERE id_complet = " & CLng(Val(id_complet))
            rs.OpenX(str_sql)
            ' Builds a list with a leading comma, and the next step strips that comma. Rows 3 and
            ' 7 give ",3,7", which becomes "3,7". With no rows the value stays "".
            While Not rs.EOF
                stadiiprocesuale = stadiiprocesuale & "," & rs.Da("id_tipstadiuprocesual")
                rs.MoveNext()
            End While
            If stadiiprocesuale <> "" Then stadiiprocesuale = Microsoft.VisualBasic.Right(stadiiprocesuale, Len(stadiiprocesuale) - 1)

            str_sql = "SELECT id_tipobiectdosar FROM v_Complet_TipObiectDosar WITH (NOLOCK) WHERE id_complet = " & CLng(Val(id_complet))
            rs.OpenX(str_sql)
            ' Cleared here because it was seeded from the posted value, which would otherwise be
            ' prepended to the stored ids.
            obiectedosare = ""
            While Not rs.EOF
                obiectedosare = obiectedosare & "," & rs.Da("id_tipobiectdosar")
                rs.MoveNext()
            End While
            If obiectedosare <> "" Then obiectedosare = Microsoft.VisualBasic.Right(obiectedosare, Len(obiectedosare) - 1)

            ' Read from the Complet_PersoaneAlertabile table rather than a view, using the same
            ' comma-joining pattern.
            str_sql = "SELECT PersoanaId FROM Complet_PersoaneAlertabile WITH (NOLOCK) WHERE CompletId = " & CLng(Val(id_complet))
            rs.OpenX(str_sql)
            While Not rs.EOF
                persoanealertabile = persoanealertabile & "," & rs.Da("PersoanaId")
                rs.MoveNext()
            End While
            If persoanealertabile <> "" Then persoanealertabile = Microsoft.VisualBasic.Right(persoanealertabile, Len(persoanealertabile) - 1)
        End If

        'Adaugare avand campuri obligatorii setate cu *
        If actiune = "adauga" Or actiune = "modifica" Then
            ' Both labels are flagged when both fields are empty. eroare_nr ends as 2 in that
            ' case, and any nonzero value stops the save blocks.
            If nume = String.Empty Then
                numeLabel.eronat = True
                eroare_nr = 1
            End If
            If ora = String.Empty Then
                oraLabel.eronat = True
                eroare_nr = 2
            End If
        End If

        ' The checks run in order and each one overwrites the message, so only the last failing
        ' check's message is shown. eroare_nr = 1 from any of them prevents the insert.
        If actiune = "adaugaPerioada" AndAlso eroare_nr = 0 Then
            ' Both dates must be on or after 1 January 2010.
            If startDate.ToDateTime() < CDate("1/1/2010") Or endDate.ToDateTime() < CDate("1/1/2010") Then
                mpMessage.ErrorMessage = "Ambele date de început şi sfârşit trebuie completate şi mai mari decât 01.01.2010"
                eroare_nr = 1
            End If
            If startDate.ToDateTime() > endDate.ToDateTime() Then
                mpMessage.ErrorMessage = "Data de final a perioadei exceptate trebuie să fie mai mare decât data de început"
                eroare_nr = 1
            End If
            ' Periods belong to a loaded panel, so an empty or "0" id is rejected.
            If String.IsNullOrEmpty(id_complet) Or id_complet = "0" Then
                mpMessage.ErrorMessage = "Trebuie selectat un complet"
                eroare_nr = 1
            End If
            If eroare_nr = 0 Then
                cmd_sql = New CStoredProcSQL(Page)
                cmd_sql.ProcedureName = "Complet_Vacanta_Adauga"
                cmd_sql.AddInt("id_complet", id_complet)
                cmd_sql.AddSmallDateTime("data_start", startDate.ToDateTime())
                cmd_sql.AddSmallDateTime("data_end", endDate.ToDateTime())
                Try
                    cmd_sql.Run()
                    ' The dates are cleared only on success, so the inputs render empty for the
                    ' next period. After a failure they keep what was typed.
                    startDate.SetNull()
                    endDate.SetNull()
                Catch ex As Exception
                    mpMessage.ErrorMessage = "Adaugare perioadă vacanţă eşuată."
                End Try
                cmd_sql = Nothing
            End If
        End If

        If actiune = "stergePerioada" AndAlso eroare_nr = 0 Then
            ' CompletVacantaId is the value of the period combo written in the vacation section of
            ' the form.
            If String.IsNullOrEmpty(CompletVacantaId) Or CompletVacantaId = "0" Then
                mpMessage.ErrorMessage = "Trebuie selectată o perioadă de şters"
                eroare_nr = 1
            End If
            If eroare_nr = 0 Then
                cmd_sql = New CStoredProcSQL(Page)
                cmd_sql.ProcedureName = "Complet_Vacanta_Sterge"
                cmd_sql.AddVarchar("id_complet_vacanta", CompletVacantaId, 500)
                Try
                    cmd_sql.Run()
                Catch ex As Exception
                    mpMessage.ErrorMessage = "Stergere perioadă vacanţă eşuată."
                End Try
                cmd_sql = Nothing
            End If
        End If


        ' Adding requires no validation errors, the "A" right, a nonzero department, and both a
        ' name and an hour. If any of these is missing, nothing is saved.
        If actiune = "adauga" AndAlso eroare_nr = 0 AndAlso ControlVisibility(GetCurrentPageName, "A") AndAlso id_departament <> 0 AndAlso nume <> "" AndAlso ora <> "" Then
            cmd_sql = New CStoredProcSQL(Page)
            cmd_sql.ProcedureName = "Complet_Salveaza"
            ' Passing DBNull for id_complet is the only parameter difference from the modify
            ' block, which sends the loaded id to the same procedure.
            cmd_sql.AddInt("id_complet", DBNull.Value)
            cmd_sql.AddVarchar("nume", nume, 50)
            cmd_sql.AddVarchar("ora", ora, 5)
            cmd_sql.AddInt("id_departament", CInt(id_departament))
            cmd_sql.AddBoolean("urgenta", urgenta)
            cmd_sql.AddInt("complexitate_cumulata", complexitate_cumulata)
            cmd_sql.AddInt("complexitate_premergatoare", complexitate_premergatoare)
            cmd_sql.AddInt("numar_dosare", numar_dosare)
            cmd_sql.AddInt("id_presedinte", id_presedinte)

            ' Converts the posted list to pipe form, for example "1, 3" to "|1|3|". An empty
            ' selection is sent as "|0|", and the parameter is limited to 20 characters.
            If Not IsNull(minori_arestati) And Len(minori_arestati) > 0 Then
                minori_arestati = "|" & Replace(minori_arestati, ", ", "|") & "|"
                cmd_sql.AddVarchar("minori_arestati", minori_arestati, 20)
            Else
                cmd_sql.AddVarchar("minori_arestati", "|0|", 20)
            End If

            ' These are the raw posted multi-select values, not the comma lists rebuilt from the
            ' database.
            cmd_sql.AddVarchar("stadiiprocesuale", id_tipstadiuprocesual, 500)
            cmd_sql.AddVarchar("obiectedosare", id_tipobiectdosar, 7000)
            cmd_sql.AddVarchar("persoanealertabile", id_personal, 7000)
            cmd_sql.AddSmallInt("activ", activ)
            cmd_sql.AddBoolean("minori_arestatiOROperator", minori_arestatiOROperator)
            cmd_sql.AddBoolean("minori_arestatiExclusivity", minori_arestatiExclusivity)
            ' The three flags are read again straight from the request: only "1" means True.
            If GetParamValue("ExcludeFromJudgedDossierDistribution") = "1" Then cmd_sql.AddBoolean("ExcludeFromJudgedDossierDistribution", True) Else cmd_sql.AddBoolean("ExcludeFromJudgedDossierDistribution", False)
            If GetParamValue("componenta_lege_207_2018") = "1" Then cmd_sql.AddBoolean("componenta_lege_207_2018", True) Else cmd_sql.AddBoolean("componenta_lege_207_2018", False)
            If GetParamValue("ISSpecialPanel") = "1" Then cmd_sql.AddBoolean("ISSpecialPanel", True) Else cmd_sql.AddBoolean("ISSpecialPanel", False)

            Try
                cmd_sql.Run()
                mpMessage.SuccesfulMessage = "Adăugare efectuată."
                ' A successful save resets the form for a new entry. An id of 0 also hides the
                ' vacation and availability section.
                actiune = "refresh"
                id_complet = 0
                nume = ""
                ora = ""
                numar_dosare = ""
                complexitate_cumulata = ""
                complexitate_premergatoare = ""
                urgenta = 0
                minori_arestati = ""
                activ = 1
                id_tipstadiuprocesual = 0
                id_personal = 0
                stadiiprocesuale = ""
                obiectedosare = ""
                id_tipobiectdosar = ""
                persoanealertabile = ""
                componenta_lege_207_2018 = 0
                ExcludeFromJudgedDossierDistribution = 0
                ISSpecialPanel = 0
                minori_arestatiOROperator = True
                minori_arestatiExclusivity = False
                id_presedinte = 0
            Catch ex As Exception
                ' The database error text is appended after a line break.
                mpMessage.ErrorMessage = "Adăugare eşuată.<br/>" & ex.Message
            End Try

            cmd_sql = Nothing
        End If

        ' Modifying has the same guards as adding, plus the "M" right and an existing panel id.
        If actiune = "modifica" AndAlso eroare_nr = 0 AndAlso ControlVisibility(GetCurrentPageName, "M") AndAlso Utilities.HasValue(id_complet) AndAlso id_departament <> 0 AndAlso nume <> "" AndAlso ora <> "" Then
            cmd_sql = New CStoredProcSQL(Page)
            cmd_sql.ProcedureName = "Complet_Salveaza"
            cmd_sql.AddInt("id_complet", id_complet)
            cmd_sql.AddVarchar("nume", nume, 50)
            cmd_sql.AddVarchar("ora", ora, 5)
            cmd_sql.AddInt("id_departament", CInt(id_departament))
            cmd_sql.AddBoolean("urgenta", urgenta)
            cmd_sql.AddInt("complexitate_cumulata", complexitate_cumulata)
            cmd_sql.AddInt("complexitate_premergatoare", complexitate_premergatoare)
            cmd_sql.AddInt("numar_dosare", numar_dosare)
            cmd_sql.AddInt("id_presedinte", id_presedinte)

            ' Same pipe conversion as when adding: "1, 3" becomes "|1|3|", and an empty selection
            ' becomes "|0|".
            If Not IsNull(minori_arestati) And Len(minori_arestati) > 0 Then
                minori_arestati = "|" & Replace(minori_arestati, ", ", "|") & "|"
                cmd_sql.AddVarchar("minori_arestati", minori_arestati, 20)
            Else
                cmd_sql.AddVarchar("minori_arestati", "|0|", 20)
            End If

            cmd_sql.AddVarchar("stadiiprocesuale", id_tipstadiuprocesual, 500)
            cmd_sql.AddVarchar("obiectedosare", id_tipobiectdosar, 7000)
            cmd_sql.AddVarchar("persoanealertabile", id_personal, 7000)
            cmd_sql.AddSmallInt("activ", activ)
            cmd_sql.AddBoolean("minori_arestatiOROperator", minori_arestatiOROperator)
            cmd_sql.AddBoolean("minori_arestatiExclusivity", minori_arestatiExclusivity)
            If GetParamValue("ExcludeFromJudgedDossierDistribution") = "1" Then cmd_sql.AddBoolean("ExcludeFromJudgedDossierDistribution", True) Else cmd_sql.AddBoolean("ExcludeFromJudgedDossierDistribution", False)
            If GetParamValue("componenta_lege_207_2018") = "1" Then cmd_sql.AddBoolean("componenta_lege_207_2018", True) Else cmd_sql.AddBoolean("componenta_lege_207_2018", False)
            If GetParamValue("ISSpecialPanel") = "1" Then cmd_sql.AddBoolean("ISSpecialPanel", True) Else cmd_sql.AddBoolean("ISSpecialPanel", False)

            Try
                cmd_sql.Run()
                mpMessage.SuccesfulMessage = "Modificare efectuată."
                ' As with adding, clearing the id and fields leaves a blank form after the update.
                actiune = "refresh"
                id_complet = 0
                nume = ""
                ora = ""
                numar_dosare = ""
                complexitate_cumulata = ""
                complexitate_premergatoare = ""
                urgenta = 0
                minori_arestati = ""
                activ = 1
                id_tipstadiuprocesual = 0
                id_personal = 0
                stadiiprocesuale = ""
                obiectedosare = ""
                id_tipobiectdosar = ""
                persoanealertabile = ""
                componenta_lege_207_2018 = 0
                ExcludeFromJudgedDossierDistribution = 0
                ISSpecialPanel = 0
                minori_arestatiOROperator = True
                minori_arestatiExclusivity = False
                id_presedinte = 0
            Catch ex As Exception
                mpMessage.ErrorMessage = "Modificare eşuată.<br/>" & ex.Message
            End Try

            cmd_sql = Nothing
        End If

        ' Deleting needs only the "S" right and no prior error; the id is checked inside.
        If actiune = "sterge" AndAlso eroare_nr = 0 AndAlso ControlVisibility(GetCurrentPageName, "S") Then

            If CStr(id_complet) <> "" And CStr(id_complet) <> "0" Then    'Se executa insert/update/delete
                cmd_sql = New CStoredProcSQL(Page)
                cmd_sql.ProcedureName = "Complet_Sterge"    'Procedura stocata
                cmd_sql.AddInt("id_complet", id_complet)

                Try
                    cmd_sql.Run()
                    mpMessage.SuccesfulMessage = "Ştergere efectuată."  'Mesaj afisat la stergere reusita
                    ' The action is emptied rather than set to "refresh", and the panel's fields
                    ' are cleared.
                    actiune = ""
                    id_complet = 0
                    nume = ""
                    ora = ""
                    numar_dosare = ""
                    complexitate_cumulata = ""
                    complexitate_premergatoare = ""
                    urgenta = 0
                    minori_arestati = ""
                    activ = 1
                    id_tipstadiuprocesual = 0
                    id_personal = 0
                    stadiiprocesuale = ""
                    obiectedosare = ""
                    id_tipobiectdosar = ""
                    persoanealertabile = ""
                    componenta_lege_207_2018 = 0
                    ExcludeFromJudgedDossierDistribution = 0
                    ISSpecialPanel = 0
                    minori_arestatiOROperator = True
                    minori_arestatiExclusivity = False
                    id_presedinte = 0
                Catch ex As Exception
                    mpMessage.ErrorMessage = "Ştergere eşuată."     'Mesaj afisat la stergere nereusita
                    ' The failure branch also clears the id and most fields, so the form renders
                    ' without the panel either way.
                    actiune = ""
                    id_complet = 0
                    nume = ""
                    ora = ""
                    numar_dosare = ""
                    complexitate_cumulata = ""
                    complexitate_premergatoare = ""
                    urgenta = 0
                    minori_arestati = ""
                    activ = 1
                    id_tipstadiuprocesual = 0
                    id_personal = 0
                    stadiiprocesuale = ""
                    obiectedosare = ""
                    id_tipobiectdosar = ""
                    persoanealertabile = ""
                    id_presedinte = 0
                End Try
                cmd_sql = Nothing
            Else
                ' Shown when no panel id was posted for deletion.
                mpMessage.ErrorMessage = "Selectaţi mai întâi ceva din listă."      'Mesaj afisat daca nu si-a atins scopul (nu a gasit id-ul specificat pt stergere)
            End If
        End If


        ' This action is not gated by a rights check, only by a panel id being present.
        If actiune = "refreshStatus" Then
            If CStr(id_complet) <> "" And CStr(id_complet) <> "0" Then
                cmd_sql = New CStoredProcSQL(Page)
                cmd_sql.ProcedureName = "ResetCompletData_RefreshStatus"    'Procedura stocata
                cmd_sql.AddInt("id_complet", id_complet)
                ' Two output parameters, up to 2000 and 20 characters, carry the pause periods and
                ' the available-from date back from the procedure.
                cmd_sql.AddVarcharOut("date_pauza", 2000)
                cmd_sql.AddVarcharOut("data_disponibil", 20)

                Try
                    cmd_sql.Run()
                    mpMessage.SuccesfulMessage = "Status actualizat."
                    ' Both outputs are HTML-encoded here because ScrieCampuri writes them directly
                    ' into the page.
                    date_pauza = Utilities.GetHtmlEncodeString(cmd_sql.Param("date_pauza"))
                    data_disponibil = Utilities.GetHtmlEncodeString(cmd_sql.Param("data_disponibil"))
                    ' An empty pause list means no gap, so nothing about pauses is printed.
                    If date_pauza <> "" Then
                        hasGap = True
                    Else
                        hasGap = False
                    End If
                Catch ex As Exception
                    mpMessage.ErrorMessage = "Statusul completului nu s-a actualizat.  " & ex.Message
                End Try
                cmd_sql = Nothing
            Else
                mpMessage.ErrorMessage = "Selectaţi mai întâi un complet din listă."
            End If
        End If

        If actiune = "resetDataDisponibila" Then
            If CStr(id_complet) <> "" And CStr(id_complet) <> "0" Then
                cmd_sql = New CStoredProcSQL(Page)
                cmd_sql.ProcedureName = "ResetCompletData_ResetDataDisponibila"    'Procedura stocata
                cmd_sql.AddInt("id_complet", id_complet)

                Try
                    cmd_sql.Run()
                    mpMessage.SuccesfulMessage = "Status actualizat."
                    ' Clearing hasGap hides the pause line. data_disponibil remains Nothing in
                    ' this request, so the date is not shown either.
                    hasGap = False
                Catch ex As Exception
                    mpMessage.ErrorMessage = "Starea disponibila nu s-a actualizat. " & ex.Message
                End Try
                cmd_sql = Nothing
            Else
                mpMessage.ErrorMessage = "Selectaţi mai întâi un complet din listă."
            End If
        End If


    End Sub

    ''' <summary>
    ''' Returns a SQL fragment with a {0} placeholder that the caller fills with a column name
    ''' through String.Format. For department 0 or an empty department it returns "", which adds no
    ''' filter.
    ''' </summary>
    Protected Function GetTipCategorii() As String
        tipcategorii = ""
        If Not Trim(id_departament).Equals("") And Not Trim(id_departament).Equals("0") Then
            str_sql = "SELECT tipcategoriecaz FROM v_Departament WITH (NOLOCK) WHERE id_departament = " & id_departament
            rs.OpenX(str_sql)
            ' tipcategorii keeps "" when the department has no row.
            If Not rs.EOF Then
                tipcategorii = rs.Da("tipcategoriecaz")
            End If
            If tipcategorii <> "" Then
                ' The stored value is expected to start and end with a delimiter: the first and
                ' last characters are dropped and the remaining pipes become commas. For example,
                ' "|2|5|" becomes "2|5", then "2,5", then " AND {0} IN (2,5)".
                tipcategorii = Microsoft.VisualBasic.Left(tipcategorii, Len(tipcategorii) - 1)
                tipcategorii = Microsoft.VisualBasic.Right(tipcategorii, Len(tipcategorii) - 1)
                tipcategorii = Replace(tipcategorii, "|", ",")
                tipcategorii = " AND {0} IN (" & tipcategorii & ")"
            Else
                ' An always-true condition keeps the caller's query valid when the department
                ' lists no categories.
                tipcategorii = " AND 1=1"
            End If
        End If
        Return tipcategorii
    End Function

    ' The form the lost markup wrote: the header (its script names this page to the list's frame),
    ' the panel's fields, its vacation periods and availability for a loaded panel, and the list of
    ' the department's panels (creaza_tabel.aspx, lst_complete).
    Private Sub ScrieCampuri(ByVal w As HtmlTextWriter, ByVal container As Control)
        libHeader()
        ' Writes a labelled text input whose value is passed through Inloc.
        Dim camp = Sub(titlu As String, name As String, value As Object)
                       w.Write("<tr><td>" & titlu & "</td><td><input type=""text"" name=""" & name & """ value=""" & Inloc(value) & """ /></td></tr>")
                   End Sub
        ' Writes a labelled select. An option is marked selected when its value equals the current
        ' value as text.
        Dim alege = Sub(titlu As String, name As String, value As Object, optiuni As String()())
                        w.Write("<tr><td>" & titlu & "</td><td><select name=""" & name & """>")
                        For Each o As String() In optiuni
                            w.Write("<option value=""" & o(0) & """" & IIf(CStr(value) = o(0), " selected", "") & ">" & o(1) & "</option>")
                        Next
                        w.Write("</select></td></tr>")
                    End Sub
        ' Writes a checkbox with value "1", the value Page_Load's one-character test and the save
        ' blocks' "1" test expect.
        Dim bifa = Sub(titlu As String, name As String, value As Object)
                       w.Write("<tr><td>" & titlu & "</td><td><input type=""checkbox"" name=""" & name & """ value=""1""" & IIf(CStr(value) = "1", " checked", "") & " /></td></tr>")
                   End Sub
        ' slct.FillSelect is called between the writes that open and close the table cell.
        Dim multipla = Sub(titlu As String, name As String, query As String, sel As Object)
                           w.Write("<tr><td>" & titlu & "</td><td>") : slct.FillSelect(name, query, sel) : w.Write("</td></tr>")
                       End Sub
        ' Each button copies its action name into the hidden actiune field before submitting.
        ' Page_Load then picks the action from that field.
        Dim buton = Sub(act As String, text As String)
                        w.Write("<input type=""submit"" name=""btn_" & act & """ value=""" & text & """ onclick=""this.form.actiune.value='" & act & "';"" /> ")
                    End Sub
        ' Lists the department's active staff, with the display text in column 2. Callers append
        ' an extra condition and ORDER BY 2.
        Dim personal As String = "SELECT p.id_personal, p.functie + ' - ' + p.nume + ' ' + p.prenume FROM v_Personal_Informatii_Complete p " &
            "INNER JOIN v_local_personal_cfg c ON c.id_personal = p.id_personal WHERE c.id_departament = " & CLng(id_departament) & " AND p.activ = 1"
        slct = New CSelectMultiple(Me)
        ' actiune is posted empty unless a button sets it. The hidden id_complet carries the
        ' loaded panel id between requests, or 0 when none is loaded.
        w.Write("<input type=""hidden"" name=""actiune"" /><input type=""hidden"" name=""id_complet"" value=""" & CLng(Val(id_complet)) & """ /><table>")
        ' The asterisk marks the required fields that Page_Load checks. numeLabel and oraLabel
        ' show the error state set there.
        w.Write("<tr><td>") : numeLabel.Scrie() : w.Write(" *</td><td><input type=""text"" name=""nume"" value=""" & Inloc(nume) & """ /></td></tr>")
        w.Write("<tr><td>") : oraLabel.Scrie() : w.Write(" *</td><td><input type=""text"" name=""ora"" value=""" & Inloc(ora) & """ maxlength=""5"" /></td></tr>")
        camp("Număr maxim de dosare nou intrate într-o şedinţă", "numar_dosare", numar_dosare)
        camp("Complexitate cumulată a dosarelor nou intrate într-o şedinţă", "complexitate_cumulata", complexitate_cumulata)
        camp("Complexitate anuală a dosarelor fără prim termen", "complexitate_premergatoare", complexitate_premergatoare)
        ' Only staff with in_complet = 1 are offered as president.
        w.Write("<tr><td>Preşedinte</td><td>") : cmb.FillCombo("id_presedinte", personal & " AND p.in_complet = 1 ORDER BY 2", id_presedinte) : w.Write("</td></tr>")
        bifa("Urgenţe", "urgenta", urgenta)
        ' The stored pipe form is turned into commas for preselection, so "|1|3|" becomes ",1,3,".
        multipla("Dosare cu", "minori_arestati", "SELECT 1, 'minori' UNION SELECT 2, 'arestaţi' UNION SELECT 3, 'urmărire penală' UNION SELECT 4, 'cameră preliminară' ORDER BY 1", Replace(CStr(minori_arestati), "|", ","))
        ' The Booleans map to "1" or "0", the same strings Page_Load parses when the form comes
        ' back.
        alege("Condiţie", "comboOperator", IIf(minori_arestatiOROperator, "1", "0"), {New String() {"1", "oricare (SAU)"}, New String() {"0", "toate (ŞI)"}})
        alege("Exclusiv", "comboExclusivity", IIf(minori_arestatiExclusivity, "1", "0"), {New String() {"0", "Nu"}, New String() {"1", "Da"}})
        bifa("Exclus de la repartizarea dosarelor judecate", "ExcludeFromJudgedDossierDistribution", ExcludeFromJudgedDossierDistribution)
        bifa("Componenţă Legea 207/2018", "componenta_lege_207_2018", componenta_lege_207_2018)
        bifa("Complet specializat", "ISSpecialPanel", ISSpecialPanel)
        alege("În funcţiune", "activ", activ, {New String() {"1", "Da"}, New String() {"0", "Nu"}})
        multipla("Stadii procesuale", "id_tipstadiuprocesual", "SELECT id, nume FROM v_N_TipStadiuProcesual WHERE activ = 1 ORDER BY nume", stadiiprocesuale)
        ' GetTipCategorii runs a query at render time, and its placeholder is filled with
        ' id_tipcategoriecaz to limit objects to the department's categories.
        multipla("Obiecte", "id_tipobiectdosar", "SELECT id_tipobiectdosar, denumire FROM v_N_TipObiectDosar WHERE activ = 1" & String.Format(GetTipCategorii(), "id_tipcategoriecaz") & " ORDER BY denumire", obiectedosare)
        ' Only staff with function id 1 or 2 are offered for alerts.
        multipla("Persoane alertate", "id_personal", personal & " AND p.id_functie IN (1, 2) ORDER BY 2", persoanealertabile)
        w.Write("</table>")
        ' The vacation and availability section appears only for a loaded panel, so it is hidden
        ' after any add, modify or delete that succeeds.
        If CLng(Val(id_complet)) <> 0 Then
            w.Write("<h3>Perioade de vacanţă</h3><table><tr><td>Perioada</td><td>")
            ' Style 103 formats each period as dd/mm/yyyy - dd/mm/yyyy, ordered by start date.
            cmb.FillCombo("CompletVacantaId", "SELECT id_complet_vacanta, CONVERT(varchar(10), data_start, 103) + ' - ' + CONVERT(varchar(10), data_end, 103) FROM v_Complet_Vacanta WHERE id_complet = " & CLng(Val(id_complet)) & " ORDER BY data_start", CompletVacantaId)
            w.Write("</td></tr><tr><td>De la</td><td>") : startDate.Write("startDate1") : w.Write("</td></tr><tr><td>Până la</td><td>") : endDate.Write("endDate1") : w.Write("</td></tr></table>")
            buton("adaugaPerioada", "Adaugă perioada") : buton("stergePerioada", "Şterge perioada")
            w.Write("<h3>Disponibilitate</h3>")
            ' Printed only when refreshStatus succeeded in this same request.
            If Not IsNothing(data_disponibil) Then w.Write("<p>Disponibil de la: " & data_disponibil & "</p>")
            If hasGap Then w.Write("<p>Perioade de pauză: " & date_pauza & "</p>")
            buton("refreshStatus", "Actualizează statusul") : buton("resetDataDisponibila", "Resetează data disponibilă")
        End If
        ' The panel list is limited to the current department.
        AddTable("complete", "id_departament = " & CLng(id_departament), 10, 300)
    End Sub

End Class
