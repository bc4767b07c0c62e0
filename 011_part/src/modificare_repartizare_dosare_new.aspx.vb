Imports ECRIS.Court.BusinessLogic.Misc

''' <summary>
''' Every field that the handlers use is read again from the request in each Page_Load. The hidden
''' and text inputs written by ScrieCampuri carry the chosen case, sitting, panel, hour and reason
''' across each postback.
''' </summary>
Public Class ModificareRepartizareDosare
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' The binder is built in OnInit, so it exists before Page_Load and the click handlers call
    ''' GridDatabind or ApplyFilter on it.
    ''' </summary>
    Protected gb As EcrisControl.GridBinder

    Private components As System.ComponentModel.Container

    Protected sDate As CEditDate
    Protected cal As EcrisWseConnector.calendar
    Protected combo As CCombo
    ''' <summary>
    ''' ora, id_sedinta_old, numar_dosar, motiv and actiune1 have no declared type, so they are
    ''' Object. They hold whatever GetParamValue returns and are compared as strings below.
    ''' </summary>
    Protected ora
    Protected id_sedinta_old
    Protected numar_dosar
    Protected motiv
    Protected actiune1
    ''' <summary>
    ''' This is filled only from the selected row. When it is zero, btnAutomat may be shown.
    ''' </summary>
    Protected automat As Boolean
    ''' <summary>
    ''' Each handler that calls a stored procedure creates a new command in this field.
    ''' </summary>
    Protected cmdx As CStoredProcSQL
    Protected sqlx As CSQL_sql
    Protected WithEvents phCampuri As Global.System.Web.UI.WebControls.PlaceHolder

    Protected Overloads Overrides Sub OnInit(ByVal e As EventArgs)
        Me.components = New System.ComponentModel.Container
        gb = New EcrisControl.GridBinder(Me.components)
        gb.Grid = gvResults
        gb.Page = Me
        ' The runtime page class derives from this class, so BaseType gives this class's name and
        ' acts as a fixed session key for the grid state.
        gb.SessionKey = Me.GetType().BaseType.ToString
        gb.FilterButton = btnSearch
        AddHandler gb.NewGridData, AddressOf GetNewGridData

        MyBase.OnInit(e)
    End Sub

    ''' <summary>
    ''' The state is built from the same GenerateSQL text that GridDatabind later sets, so first
    ''' loads and refreshes use the same filter.
    ''' </summary>
    Protected Overloads Function GetNewGridData(ByVal sender As Object, ByVal e As System.EventArgs) As ECRIS.Court.BusinessLogic.Misc.DataFetcher.GridState
        Dim sql As String = GenerateSQL()
        Dim gs As ECRIS.Court.BusinessLogic.Misc.DataFetcher.GridState
        Dim columns() As String = {"id_dosar", "id_sedinta"}
        gs = New ECRIS.Court.BusinessLogic.Misc.DataFetcher.GridState(ConnectionString, sql, columns)

        Return gs
    End Function

    ':: OnPreRender
    ':: se apeleaza procedurile JavaScript necesare pentru dynamicLoad
    Protected Overloads Overrides Sub OnPreRender(ByVal e As System.EventArgs)
        ' se adauga lista de complete in contul vb cu data selectata iar in cont cu ora selectata
        If cal.OutData <> String.Empty Then
            ' This runs only when the calendar holds a date. It runs after the click handlers, so
            ' it sees the date as they left it.
            Dim script As New System.Text.StringBuilder
            script.AppendLine("<script type=""text/javascript"" language=""javascript"">")
            script.AppendLine("var ore_complete = new Array();")
            ' The date is parsed with style 103 (dd/mm/yyyy), and single quotes in it are doubled
            ' before it goes into the query text.
            sqlx.OpenX("SELECT id_complet, ora FROM v_Sedinta_Informatii_Complete WHERE id_departament = " & Session("id_departament") & " AND data = convert(datetime, '" & Replace(CStr(cal.OutData()), "'", "''") & "', 103)")
            While Not sqlx.EOF
                ' For each panel sitting on that date, the array gets one entry keyed by panel id.
                ' A row with panel 7 and hour '09:00' emits ore_complete[7] = '09:00', which the
                ' panel list's onchange copies into the ora input.
                script.AppendLine("ore_complete[" & sqlx.Da("id_complet") & "] = '" & sqlx.Da("ora") & "';")
                sqlx.MoveNext()
            End While
            script.AppendLine("</script>")
            ' Because the key is fixed, the script is registered at most once per page.
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "ora", script.ToString)
        End If
        MyBase.OnPreRender(e)
    End Sub

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            sqlx = New CSQL_sql(Page)
            sDate = New CEditDate(Page)
            cal = New EcrisWseConnector.calendar(Page)
            combo = New CCombo(Page)

            ' The page ID comes from the "id" parameter and is tested below to decide whether the
            ' calendar overrides the posted date.
            Me.ID = GetParamValue("id")
            actiune = GetParamValue("actiune")
            ora = GetParamValue("ora")
            id_complet = GetParamValue("id_complet")
            id_sedinta = GetParamValue("id_sedinta")
            id_sedinta_old = GetParamValue("id_sedinta_old")
            id_dosar = GetParamValue("id_dosar")
            numar_dosar = GetParamValue("numar_dosar")
            motiv = GetParamValue("motiv")
            actiune1 = GetParamValue("actiune1")
            ' The placeholder's output is produced by ScrieCampuri at render time. The form
            ' therefore shows field values as the handlers left them, for example cleared after a
            ' successful edit.
            phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)

            btnAutomat.Text = Resources.GlobalResources.Automat
            btnDistributeDepartment.Text = Resources.GlobalResources.Distribute_Department

            ' The posted "dt" is read first. When the request has an id, is not a return to the
            ' list and has no action, the calendar's date replaces it.
            sDate.ReadParamValue("dt")
            If (GetParamValue("lista_") <> "1") And (Len(ID) > 0) And (ID <> "0") And (actiune = "") Then
                cal.GetData()
                sDate.InitStr(cal.OutData)
            End If
            ' With no date and no action, the calendar's date is used. Otherwise the posted date
            ' is pushed into the calendar, so both controls agree.
            If sDate.ToStr = "" Then
                If (actiune = "") Then
                    cal.GetData()
                    sDate.InitStr(cal.OutData)
                End If
            Else
                cal.InitData(sDate.ToStr)
            End If

            ' permiterea de a modifica daca s-a ales o sedinta din lista
            If (Len(id_dosar) > 0) AndAlso (id_dosar <> "0") AndAlso (actiune = "") AndAlso (Trim(actiune1) = "") Then
                'afisare dosar ales pentru modificare
                sqlx.OpenX("SELECT id_dosar, id_sedinta, numar_national, data, ora, automat,id_complet FROM v_Sedinta_Dosar_Simplu_Dosar NOLOCK WHERE id_dosar = " & CLng(id_dosar) & " AND id_sedinta = " & CLng(id_sedinta_old) & " AND id_departament = " & Session("id_departament"))
                ' The posted values are replaced with the stored ones, so the form shows the
                ' case's current date, panel and hour.
                If Not sqlx.EOF() Then
                    id_dosar = sqlx.Da("id_dosar")
                    id_sedinta = sqlx.Da("id_sedinta")
                    numar_dosar = Inloc(sqlx.Da("numar_national"))
                    sDate.InitStr(Date2String(sqlx.Da("data")))
                    id_complet = sqlx.Da("id_complet")
                    ora = sqlx.Da("ora")
                    automat = sqlx.Da("automat")

                    If Not CheckDosarDepartmentDistributionPermissions() Then
                        btnDistributeDepartment.Visible = False
                    Else
                        btnDistributeDepartment.Visible = True
                    End If

                    ' The modify right ("M") is checked against the page name given here. The
                    ' result carries the flag and a return code, and both must pass.
                    Dim retValues As Hashtable = ECRIS.Court.BusinessLogic.PermissionController.CheckPermission("modificare_repartizare_dosare.aspx", "M", Session("id_user"), Session("id_departament"))
                    Dim userIsAuthorised As Boolean = Convert.ToBoolean(retValues("UserIsAuthorised"))
                    Dim retVal As Integer = Convert.ToInt32(retValues("RetVal"))

                    ' se face distribuirea automata doar daca dosarul nu a fost distribuit automat anterior
                    btnAutomat.Visible = IIf(automat = 0 AndAlso userIsAuthorised AndAlso (retVal > 0), True, False)
                Else
                    ' When no row matches the case and old sitting in the user's department, the
                    ' form keeps the posted values and shows this message.
                    mpMessage.ErrorMessage = "Selectaţi o înregistrare din listă."
                End If
            End If


            If Not IsPostBack Then
                ' In load page sau cand se face postback se face si databind-ul.
                ' Clauzele cand se apasa butoane din pagina trebuiesc puse in
                ' Click, iar acest lucru se petrece dupa Page_Load, adica header-ul
                ' grid-ului se face bind-ul cu valorile initiale.
                ' astfel daca search-ul de exemplu nu a gasit nicio
                ' inregistrare este apelat acelasi GridDatabind dar valorile sale
                ' se pastreaza
                btnReset.Visible = False
                ' On a first request there may be no grid state yet. In that case GridDatabind
                ' returns without doing anything.
                GridDatabind()
            End If

            ' These are recomputed on every request from the modify ("M") and delete ("S") rights
            ' for the current page.
            btnEdit.Visible = ControlVisibility(GetCurrentPageName, "M")
            btnDelete.Visible = ControlVisibility(GetCurrentPageName, "S")

        Catch ex As Exception
            ' Any failure during load becomes a message, and the page still renders.
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' The base query lists only cases with automat = 0 in the user's department, newest first.
    ''' Filters apply only when actiune is "cauta": a case number alone adds one clause, and a panel
    ''' id of "0" adds none.
    ''' </summary>
    Private Function GenerateSQL() As String
        Dim strSQL As New Text.StringBuilder

        strSQL.AppendFormat("SELECT id_sedinta,data,numar_chr,numar_national,id_dosar,complet,data_inregistrare,automat ")
        strSQL.AppendFormat("FROM v_Sedinta_Dosar_Simplu_Dosar NOLOCK WHERE automat=0 and id_departament={0}", Session("id_departament"))
        If actiune = "cauta" Then
            If Len(numar_dosar) > 0 Then strSQL.Append(" AND numar_national='" & Replace(numar_dosar, "'", "''") & "'")
            If Len(sDate.ToStr) > 0 Then strSQL.Append(" AND convert(datetime,data,103)=convert(datetime,'" & Replace(CStr(sDate.ToStr), "'", "''") & "',103)")
            If Len(id_complet) > 0 And id_complet <> "0" Then strSQL.Append(" AND id_complet='" & Replace(CStr(id_complet), "'", "''") & "'")
        End If
        strSQL.Append(" ORDER BY data DESC")
        Return strSQL.ToString()
    End Function

    ''' <summary>
    ''' This only replaces the query and connection on the existing state. Callers that need fresh
    ''' rows follow it with gb.ApplyFilter.
    ''' </summary>
    Private Sub GridDatabind()
        If gb.GridState Is Nothing Then Exit Sub
        Dim sql As String = GenerateSQL()

        If actiune = "cauta" Then
            btnReset.Visible = True
        End If

        gb.GridState.SqlQuery = sql
        gb.GridState.ConnectionString = ConnectionString

    End Sub

    Protected Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        GridDatabind()
    End Sub

    Protected Sub btnDistributeDepartment_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDistributeDepartment.Click
        ' An empty old sitting is sent as -1. The procedure returns the receiving department's id
        ' and name, which are formatted into the success message.
        If id_dosar <> 0 Then
            Dim id_sedinta_old_value As Object
            If Len(id_sedinta_old) <= 0 Then
                id_sedinta_old_value = -1
            Else
                id_sedinta_old_value = id_sedinta_old
            End If
            cmdx = New CStoredProcSQL(Page)
            cmdx.ProcedureName = "Dosar_Repartizare_Departament_ByIdDosar"
            cmdx.AddRetVal()
            cmdx.AddBigInt("id_dosar", id_dosar)
            cmdx.AddInt("id_user", Convert.ToInt32(Session("id_user")))
            cmdx.AddBigInt("id_sedinta_old", id_sedinta_old_value)
            cmdx.AddVarChar("motiv", motiv, 300)
            cmdx.AddIntOut("id_departament")
            cmdx.AddVarcharOut("departament_nume", 200)
            Try
                cmdx.Run()
                mpMessage.SuccesfulMessage = String.Format(Resources.GlobalResources.Dosar_distributed_to_section, cmdx.Param("departament_nume"), cmdx.Param("id_departament"))

                GridDatabind()
                gb.ApplyFilter()
            Catch ex As Exception
                mpMessage.ErrorMessage = ex.Message
            End Try
        End If
    End Sub

    Protected Sub btnAutomat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAutomat.Click
        If id_dosar <> 0 Then
            ' The case id goes to the automatic distribution page as a query parameter, and no
            ' further code on this page runs.
            Response.Redirect("dosar_repartizare.aspx?id_dosar=" & id_dosar)
        End If
    End Sub

    Protected Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' actiune was read from the request in Page_Load, so the query rebuilt here matches
        ' whatever that request carried.
        GridDatabind()
        gb.ApplyFilter()
    End Sub

    Protected Sub btnEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        ' adauga modificarea completului
        Dim ok As Integer = 0
        ' Editing needs an old sitting and a case id that is neither empty nor "0". The check
        ' after this also needs a valid date, a chosen panel and a reason.
        If Len(id_sedinta_old) > 0 AndAlso id_dosar <> "0" AndAlso id_dosar <> "" Then
            ok = 1
        End If
        If (ok = 0) OrElse (Not sDate.IsValid) OrElse (id_complet = "0") OrElse (Len(id_complet) <= 0) OrElse (motiv = "") Then
            mpMessage.ErrorMessage = "Datele completate in formular sunt incomplete sau incorecte."
            Exit Sub
        End If
        ' legatura cu procedurile de adaugare/editare
        cmdx = New CStoredProcSQL(Page)
        cmdx.ProcedureName = "Sedinta_Dosar_Complet_Modifica"
        cmdx.AddRetVal()
        cmdx.AddBigInt("id_sedinta_old", id_sedinta_old)
        cmdx.AddBigInt("id_dosar", id_dosar)
        ' The date is sent as text of at most 10 characters and the hour as at most 5, matching
        ' the dd/mm/yyyy and hh:mm forms used on the page.
        cmdx.AddVarChar("data", sDate.ToStr, 10)
        cmdx.AddVarChar("ora", ora, 5)
        cmdx.AddInt("id_complet", id_complet)
        cmdx.AddInt("id_departament", Convert.ToInt32(Session("id_departament")))
        cmdx.AddInt("id_personal", Convert.ToInt32(Session("id_user")))
        cmdx.AddVarChar("motiv", motiv, 300)
        cmdx.AddVarcharOut("raspuns", 100)
        Try
            cmdx.Run()
            mpMessage.SuccesfulMessage = "Modificarea efectuată"
            ' A non-empty raspuns output is shown as a warning next to the success message.
            If Len(cmdx.Param("raspuns")) > 0 Then
                mpMessage.WarningMessage = cmdx.Param("raspuns")
            End If
            btnAutomat.Visible = False
            btnDistributeDepartment.Visible = False
            ' The fields are cleared so that ScrieCampuri renders an empty form and the case no
            ' longer counts as selected on the next postback.
            Me.ID = ""
            numar_dosar = ""
            id_dosar = ""
            ora = ""
            id_complet = "0"
            motiv = ""
            id_sedinta_old = ""
            GridDatabind()
            gb.ApplyFilter()
        Catch ex As Exception
            mpMessage.ErrorMessage = "Eroare la modificarea termenului." & "<br/>" & ex.Message
        End Try
    End Sub

    Protected Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        ' sterge modificarea completului
        Dim ok As Integer = 0
        ' Deleting needs only a case id, a valid date and a reason. No panel is checked.
        If (id_dosar <> "0") AndAlso (id_dosar <> "") Then
            ok = 1
        End If
        If (ok = 0) OrElse (Not sDate.IsValid) OrElse (motiv = "") Then
            mpMessage.ErrorMessage = "Datele completate in formular sunt incomplete sau incorecte."
            Exit Sub
        End If
        ' legatura cu procedurile de adaugare/editare
        cmdx = New CStoredProcSQL(Page)
        cmdx.ProcedureName = "Sedinta_Dosar_Complet_Sterge"
        cmdx.AddRetVal()
        cmdx.AddBigInt("id_dosar", id_dosar)
        ' The procedure's id_sedinta parameter gets the old sitting from the hidden input, not the
        ' sitting loaded from the row.
        cmdx.AddBigInt("id_sedinta", id_sedinta_old)
        cmdx.AddInt("id_departament", Convert.ToInt32(Session("id_departament")))
        cmdx.AddVarChar("motiv", motiv, 300)
        cmdx.AddInt("id_personal", Session("id_user"))
        Try
            cmdx.Run()
            mpMessage.SuccesfulMessage = "Termenul a fost şters din baza de date."
            ' Unlike a successful edit, the form fields stay filled after a delete.
            btnAutomat.Visible = False
            btnDistributeDepartment.Visible = False
            GridDatabind()
            gb.ApplyFilter()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub gvResults_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            ' Paging and sorting only refresh the query. Any failure is reported as a message
            ' instead of breaking the page.
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub gvResults_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ' The form's fields, written at phCampuri as the markup wrote them inline (the date, the calendar and the panels' list write into the response).
    Private Sub ScrieCampuri(ByVal w As HtmlTextWriter, ByVal container As Control)
        ' The hidden actiune input is written without a value. The id_dosar, id_sedinta_old and
        ' other inputs use the names Page_Load reads, so their values survive the postback. Each
        ' value goes through Inloc before it is placed in an attribute.
        w.Write("<input type=""hidden"" name=""actiune"" /><input type=""hidden"" name=""id_dosar"" value=""" & Inloc(id_dosar) & """ /><input type=""hidden"" name=""id_sedinta_old"" value=""" & Inloc(id_sedinta_old) & """ />")
        w.Write("<table><tr><td>Număr dosar</td><td><input type=""text"" name=""numar_dosar"" value=""" & Inloc(numar_dosar) & """ /></td><td rowspan=""5"">")
        cal.Desenare("")
        w.Write("</td></tr><tr><td>Data</td><td>") : sDate.Write("dt")
        w.Write("</td></tr><tr><td>Complet</td><td>")
        ' Only active panels of the user's department are listed, ordered by name. The onchange
        ' copies the panel's hour from ore_complete only when that entry exists, so a panel
        ' without a sitting leaves ora unchanged.
        combo.FillCombo("id_complet", "SELECT id_complet, nume FROM v_Complet WHERE activ = 1 AND id_departament = " & CInt(Session("id_departament")) & " ORDER BY nume", id_complet, "onchange=""if (ore_complete[this.value]) this.form.ora.value = ore_complete[this.value];""")
        w.Write("</td></tr><tr><td>Ora</td><td><input type=""text"" name=""ora"" value=""" & Inloc(ora) & """ /></td></tr>")
        w.Write("<tr><td>Motiv</td><td><input type=""text"" name=""motiv"" value=""" & Inloc(motiv) & """ /></td></tr></table>")
    End Sub

End Class
