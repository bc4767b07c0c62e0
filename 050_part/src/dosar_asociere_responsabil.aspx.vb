' Lists the current department's court dossiers through a filter form and lets the user tick
' dossiers on the grid page to assign them a responsible person and a set of persons to alert. On
' every request LoadParams copies the submitted filter values into the page fields. GenerateSQL
' turns those fields into a SELECT, and GridDatabind hands that query to the GridBinder, which
' fills and pages gvDossier. ScrieFiltru writes the same fields back out as the form at render
' time. AssignDossier collects the ticked rows and chosen people and passes them to
' DossierController.AssociateResponsible, after which the grid is rebound.
Imports ECRIS.Court.BusinessLogic
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports ECRIS.Court.BusinessLogic.Misc.DataFetcher
Imports ECRIS.Core
Imports ECRIS.Extensions.Web
Imports System.Web.UI.WebControls
Imports EcrisControl

Partial Public Class dosar_asociere_responsabil
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState


    Private components As System.ComponentModel.Container
    ''' <summary>
    ''' Built in OnInit before Page_Load runs, and its grid state is kept in session under
    ''' SessionKey, so the query and paging survive between requests.
    ''' </summary>
    Protected gbDossier As GridBinder

    'General Variables
    Protected combo_activ As New CComboActiv(Page)
    ''' <summary>
    ''' Both helpers write select lists straight into the response while ScrieFiltru renders the
    ''' filter form.
    ''' </summary>
    Protected combo As New CCombo(Page)

    '------------------------ Variabile Formular Cautare -------------------------
    Protected data_dosar_start_ziua
    Protected data_dosar_start_luna
    Protected data_dosar_start_anul
    Protected data_dosar_end_ziua
    Protected data_dosar_end_luna
    Protected data_dosar_end_anul
    Protected numar_unic
    Protected id_stadiu_procesual
    Protected id_categorie_caz
    Protected responsabil_selectat
    Protected id_responsabil_filter
    Protected id_pers_alertabila_filter
    Protected id_complet
    '-----------------------------------------------------------------------------

    Protected Overloads Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs on postbacks too, so the click handlers below build their SQL from the values just
        ' submitted.
        LoadParams()
        ' The form is written during rendering, which comes after the click handlers, so a
        ' ClearFilter reset is already visible in the fields it shows.
        phFiltru.SetRenderMethodDelegate(AddressOf ScrieFiltru)

        '-------Acces Butoane
        btnAssign.Visible = ControlVisibility(Me.GetCurrentPageName, "M")

        If (IsPostBack = False) Then
            ' --------- Formam un nou Filtru
            '------------------------------
            If Page.Request.UrlReferrer IsNot Nothing AndAlso Page.Request.UrlReferrer.AbsolutePath = Page.Request.Url.AbsolutePath Then
                gbDossier.GridState.PageIndex = 0
                GridDatabind()
            End If
            ' --------- Formam un nou Filtru
            '------------------------------
            ComboBinding()
        End If
    End Sub
#Region "Component Designer generated code"

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        '
        'gbDossier
        '
        components = New System.ComponentModel.Container
        gbDossier = New GridBinder(components)
        gbDossier.Grid = gvDossier
        gbDossier.Page = Me
        ' An ASP.NET page runs as a generated subclass, so BaseType names this class and the key
        ' stays the same on every request.
        gbDossier.SessionKey = "gbDossier_" & Me.GetType.BaseType.ToString
        gbDossier.FilterButton = btnSearch
        ' The binder raises NewGridData when it needs a fresh state, and the handler rebuilds the
        ' query from the current fields.
        AddHandler gbDossier.NewGridData, AddressOf gvDossier_GetNewGridData

        MyBase.OnInit(e)
    End Sub
#End Region
    Protected Function gvDossier_GetNewGridData(ByVal sender As Object, ByVal e As EventArgs) As GridState
        ' The ordering is newest id_dosar first, the same as in GridDatabind, and id_dosar is
        ' passed as the key column.
        Return New GridState(ConnectionString, GenerateSQL() & " ORDER BY id_dosar DESC", New String() {"id_dosar"})

    End Function

    ''' <summary>
    ''' Runs no query itself. It only replaces the SQL and connection in the binder's GridState and
    ''' sets how the empty-grid message looks.
    ''' </summary>
    Private Sub GridDatabind()
        Dim sql As String = GenerateSQL()
        Dim ds As New DataSet
        gvDossier.EmptyDataText = "Nu există inregistrări care să respecte condiţiile specificate."

        ' The ORDER BY here must stay the same as the one in gvDossier_GetNewGridData, or the row
        ' order would change depending on which path rebuilt the state.
        gbDossier.GridState.SqlQuery = sql & " ORDER BY id_dosar DESC"

        gbDossier.GridState.ConnectionString = ConnectionString
        '-------------Setam stil pentru casuta de mesaj
        Dim tableItemStyle As TableItemStyle = gvDossier.EmptyDataRowStyle
        tableItemStyle.CssClass = "mesajEroare"
    End Sub


    Private Sub ComboBinding()
        '------------------------------------ id_responsabil ----------------------------------
        Dim ds As DataSet
        ' The query adds a " Neselectat" row with id 0, which AssignDossier treats as no
        ' responsible person chosen.
        ds = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, str_sql_responsabil)
        id_presedinte.DataSource = ds
        id_presedinte.DataValueField = "id_personal"
        id_presedinte.DataTextField = "persoana"
        id_presedinte.DataBind()
        '--------------------------- persoana alertabila ---------------------------------------
        ds = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, str_sql_pers_alertabila)
        lstAltePersAlertabile.DataSource = ds
        lstAltePersAlertabile.DataValueField = "id_personal"
        lstAltePersAlertabile.DataTextField = "persoana"
        lstAltePersAlertabile.DataBind()
    End Sub

    ''' <summary>
    ''' Reads every filter value from the request. Missing parts of a date are filled in, and
    ''' missing ids become "0".
    ''' </summary>
    Private Sub LoadParams()
        numar_unic = GetParamValue("numar_unic").Trim

        data_dosar_start_ziua = GetParamValue("data_dosar_start_ziua")
        data_dosar_start_luna = GetParamValue("data_dosar_start_luna")
        data_dosar_start_anul = GetParamValue("data_dosar_start_anul")

        ' Filling in a partly typed date: a start year of 2020 alone becomes 01/01/2020, while a
        ' day of 15 alone becomes 15/01 of the current year.
        If Len(data_dosar_start_ziua) > 0 OrElse Len(data_dosar_start_luna) > 0 OrElse Len(data_dosar_start_anul) > 0 Then
            If Len(data_dosar_start_ziua) = 0 Then data_dosar_start_ziua = "01"
            If Len(data_dosar_start_luna) = 0 Then data_dosar_start_luna = "01"
            If Len(data_dosar_start_anul) = 0 Then data_dosar_start_anul = Date.Now.Year
        End If

        data_dosar_end_ziua = GetParamValue("data_dosar_end_ziua")
        data_dosar_end_luna = GetParamValue("data_dosar_end_luna")
        data_dosar_end_anul = GetParamValue("data_dosar_end_anul")

        If Len(data_dosar_end_ziua) > 0 OrElse Len(data_dosar_end_luna) > 0 OrElse Len(data_dosar_end_anul) > 0 Then
            If Len(data_dosar_end_ziua) = 0 Then data_dosar_end_ziua = "01"
            If Len(data_dosar_end_luna) = 0 Then data_dosar_end_luna = "01"
            If Len(data_dosar_end_anul) = 0 Then data_dosar_end_anul = Date.Now.Year
        End If

        ' "0" is the no-filter value that GenerateSQL skips.
        If GetParamValue("id_stadiu_procesual") = "" Then
            id_stadiu_procesual = "0"
        Else
            id_stadiu_procesual = GetParamValue("id_stadiu_procesual")
        End If

        If Len(GetParamValue("id_categorie_caz")) = 0 Then
            id_categorie_caz = "0"
        Else
            id_categorie_caz = GetParamValue("id_categorie_caz")
        End If

        If GetParamValue("id_complet") = "" Then
            id_complet = "0"
        Else
            id_complet = GetParamValue("id_complet")
        End If

        If GetParamValue("id_responsabil_filter") = "" Then
            id_responsabil_filter = "0"
        Else
            id_responsabil_filter = GetParamValue("id_responsabil_filter")
        End If

        If GetParamValue("id_pers_alertabila_filter") = "" Then
            id_pers_alertabila_filter = "0"
        Else
            id_pers_alertabila_filter = GetParamValue("id_pers_alertabila_filter")
        End If

        ' On first load the list starts limited to dossiers without a responsible judge. After
        ' that, the submitted radio button decides.
        If IsPostBack Then
            responsabil_selectat = GetParamValue("responsabil_selectat")
        Else
            responsabil_selectat = "1"
        End If

    End Sub

    Private Sub ClearFilter()
        numar_unic = ""
        data_dosar_start_ziua = ""
        data_dosar_start_luna = ""
        data_dosar_start_anul = ""
        data_dosar_end_ziua = ""
        data_dosar_end_luna = ""
        data_dosar_end_anul = ""

        id_stadiu_procesual = 0
        id_categorie_caz = 0

        ' -1 means all dossiers, both in GenerateSQL and in the radio button that ScrieFiltru
        ' marks checked.
        responsabil_selectat = -1
        id_responsabil_filter = 0
        id_pers_alertabila_filter = 0
        id_complet = 0

    End Sub


    ''' <summary>
    ''' Builds the grid query from the page fields, so LoadParams or ClearFilter must have run
    ''' first. The inner join to Complet drops dossiers whose complet_responsabil has no matching
    ''' row. The left join to Personal keeps dossiers with no judge and leaves Responsabil null for
    ''' them.
    ''' </summary>
    Private Function GenerateSQL() As String

        Dim sql As String = String.Empty
        Dim data_start, data_end As DateTime

        sql = "SELECT numar_chr, tipstadiuprocesual, id_dosar, D.id_departament, numar_national, data, tipstadiuprocesualobiectdosar, tipobiectdosar," &
              " obiect, obiectdosar, Year(data) as dosieryear, DepartamentNume, C.nume AS nume_complet, P.nume + ' ' + P.Prenume as Responsabil"


        sql += " from v_Dosar_Creare D WITH (NOLOCK)" +
                " JOIN Complet C (NOLOCK) on C.id_complet = D.complet_responsabil" +
                " LEFT JOIN Personal P on P.id_personal = D.judecator_responsabil "

        ' Fixed conditions that apply no matter what is in the form.
        sql += " WHERE data >= '20130215' AND id_tipcategoriecaz <> 1"

        '--------------------------Criterii de filtrare WHERE (SUPLIMENTARE)---------------------------
        Filtru = "" ' La orice filtrare suplimentara se reseteaza formularul de filtrare a dataGrid-ului

        ' Filtru dupa departamentul sectiilor
        Filtru = Filtru & " AND D.id_departament = " & Session("id_departament") & " "


        ' A value made only of digits is compared with numar as a number, for example 123 gives
        ' numar = 123. Anything holding another character, such as 123/45/2020, is matched against
        ' numar_national with its quotes doubled.
        If Len(numar_unic) > 0 Then
            If Not CStr(numar_unic) Like "*[!0-9]*" Then
                Filtru = Filtru & " AND numar = " & numar_unic
            Else
                Filtru = Filtru & " AND numar_national LIKE '" & Replace(numar_unic, "'", "''") & "'"
            End If
        End If
        ' CLng throws on text that is not numeric, and the calling button handler shows that as an
        ' error message.
        If id_categorie_caz <> "0" Then
            Filtru = Filtru & " AND id_tipcategoriecaz=" & CLng(id_categorie_caz)
        End If
        If id_stadiu_procesual <> "0" Then
            Filtru = Filtru & " AND id_tipstadiuprocesual=" & CLng(id_stadiu_procesual)
        End If
        If id_complet <> "0" Then
            Filtru = Filtru & " AND complet_responsabil=" & CLng(id_complet)
        End If

        If id_responsabil_filter <> "0" Then
            Filtru = Filtru & " AND judecator_responsabil=" & CLng(id_responsabil_filter)
        End If

        ' "1" keeps dossiers whose judge is null or 0, and any other value except "-1" keeps those
        ' with a judge set.
        If responsabil_selectat <> "-1" Then
            If responsabil_selectat = "1" Then
                Filtru = Filtru & " AND ISNULL(judecator_responsabil,0) = 0"
            Else
                Filtru = Filtru & " AND ISNULL(judecator_responsabil,0) > 0"
            End If
        End If
        If id_pers_alertabila_filter <> "0" Then
            ' AssignDossier stores alertable persons as a pipe-delimited list such as |3|7|.
            ' Searching for |3| therefore finds id 3 but not id 13.
            Filtru = Filtru & " AND alte_persoane_alertabile like '%|" & Replace(CStr(id_pers_alertabila_filter), "'", "''") & "|%'"
        End If


        If Len(data_dosar_start_ziua) > 0 OrElse Len(data_dosar_start_luna) > 0 OrElse Len(data_dosar_start_anul) > 0 Then
            If VerifyDate(data_dosar_start_ziua, data_dosar_start_luna, data_dosar_start_anul) Then
                data_start = New DateTime(data_dosar_start_anul, data_dosar_start_luna, data_dosar_start_ziua)
                ' Style 103 reads the text as day/month/year. An invalid date only sets the error
                ' message, and the query runs without that bound.
                Filtru = Filtru & " AND data >= Convert(datetime, '" & data_start.Day & "/" & data_start.Month & "/" & data_start.Year & "', 103)"
            Else
                mpMessage.ErrorMessage = "Data dosarului este incorectă."
            End If
        End If

        If Len(data_dosar_end_ziua) > 0 OrElse Len(data_dosar_end_luna) > 0 OrElse Len(data_dosar_end_anul) > 0 Then
            If VerifyDate(data_dosar_end_ziua, data_dosar_end_luna, data_dosar_end_anul) Then
                data_end = New DateTime(data_dosar_end_anul, data_dosar_end_luna, data_dosar_end_ziua)
                ' Moving the end one day forward and using < keeps every time on the chosen day.
                ' An end of 31/12/2020 gives data < 1/1/2021.
                data_end = data_end.AddDays(1)

                Filtru = Filtru & " AND data < Convert(datetime, '" & data_end.Day & "/" & data_end.Month & "/" & data_end.Year & "', 103)"
            Else
                mpMessage.ErrorMessage = "Data dosarului este incorectă."
            End If
        End If

        sql = sql & Filtru
        GenerateSQL = sql
    End Function


    ''' <summary>
    ''' Any exception from building the query, such as a failed CLng, appears as the page's error
    ''' message instead of an error page.
    ''' </summary>
    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            gvDossier.Visible = True
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Paging and sorting rebuild the query from the current fields, so they act on the filter as
    ''' it was just submitted.
    ''' </summary>
    Protected Sub gvDossier_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub gvDossier_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnClearFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            gvDossier.Visible = True
            ' The fields are cleared before the query is rebuilt, so the grid and the rendered
            ' form both show the unfiltered state.
            ClearFilter()
            GridDatabind()
            gbDossier.ApplyFilter()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub


    Protected Sub btnAssign_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            gvDossier.Visible = True
            ' When AssignDossier returns False it has already set the error message, so the grid
            ' is left as it is.
            If Not AssignDossier() Then
                Exit Sub
            End If

            GridDatabind()
            gbDossier.ApplyFilter()
            mpMessage.SuccesfulMessage = "Asocierea persoanelor la dosare s-a realizat cu succes!"
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Returns False with an error message if neither a responsible person nor an alertable person
    ''' is chosen, or if no dossier is ticked. Otherwise it saves the association and returns True.
    ''' </summary>
    Private Function AssignDossier() As Boolean
        Dim index As Integer = 0
        Dim id_dosar As String
        Dim listDosar As String = ""
        Dim id_personal As Integer
        Dim persoanealertabila As String = String.Empty


        ' 0 is the " Neselectat" entry, meaning only alertable persons are being assigned.
        id_personal = id_presedinte.SelectedValue
        '------------PERSOANE ALERTABILE
        For Each liItem As ListItem In lstAltePersAlertabile.Items

            If liItem.Selected Then
                persoanealertabila &= "|" & liItem.Value
            End If
        Next
        If persoanealertabila <> String.Empty Then
            ' Closing pipe added so the list reads like |3|7|, the form that the alertable-person
            ' filter in GenerateSQL searches.
            persoanealertabila &= "|"
        End If

        ' Daca nu a fost selectata persoana alertabila
        If persoanealertabila = "" And id_personal = 0 Then
            mpMessage.ErrorMessage = "Selectati persoana responsabila si / sau persoanele alertabile"
            Return False
        End If

        '------------DOSARE
        While index <> gvDossier.PageSize
            ' Checkboxes named chk_dosar_0 up to PageSize-1 carry dossier ids. Unticked boxes are
            ' not posted and read as empty. Ticked ids 12 and 15 produce .12.15.
            id_dosar = CType(Request.Form("chk_dosar_" & index), String)

            If (id_dosar <> "") Then
                listDosar &= "." & id_dosar
            End If
            index += 1
        End While

        If (listDosar <> "") Then
            listDosar &= "."
        End If
        If listDosar = "" Then
            mpMessage.ErrorMessage = "Selectati cel putin un dosar pe care doriti sa-l asociati unei persoane"
            Return False
        End If

        '=================Se executa asocierea==============================
        Dim objDossierController As New ECRIS.Court.BusinessLogic.DossierController
        If (listDosar <> "") Then
            objDossierController.AssociateResponsible(listDosar, persoanealertabila, id_personal)
        End If
        Return True
        '=================Se executa asocierea==============================

    End Function

    '---------------------------------------------------------------------------------------------------------

    ' ---------------------- SQL Strings For Combo Boxes ---------------------

    Protected Function str_sql_pers_alertabila() As String
        Dim sql As String

        ' Lists active staff who have a configuration row for the session department, limited to
        ' id_functie 1 or 2. The same query fills the assignment list and the filter list.
        sql = "SELECT pic.id_personal, (pic.functie + ' - ' + pic.nume + ' ' + pic.prenume) as persoana" & _
            " FROM v_Personal_Informatii_Complete pic with(NOLOCK)" & _
            " JOIN Local_Personal_Cfg pc with(NOLOCK) ON pc.id_personal = pic.id_personal " & _
            " WHERE pc.id_departament = " & Session("id_departament") & _
            " AND pic.id_functie in (1,2) AND pic.activ=1" & _
            " ORDER by pic.id_functie, persoana"

        Return sql
    End Function

    Protected Function str_sql_responsabil() As String
        Dim sql As String
        ' With ORDER BY id_functie desc, the synthetic row with 100 sorts ahead of any person with
        ' a lower id_functie. The filter list uses its 0 as no filter.
        sql = "SELECT 0 as id_personal, ' Neselectat' as persoana, 100 As id_functie " & _
                       "UNION " & _
                       "SELECT id_personal,(functie + ' - ' + nume + ' ' + prenume) as persoana, id_functie FROM v_Personal_Informatii_Complete NOLOCK WHERE in_complet = 1 AND activ=1" & _
                       " ORDER by id_functie desc,persoana"
        Return sql
    End Function

    Protected Function str_sql_complet() As String
        Dim sql As String

        ' Active panels are listed first. This query feeds the combo_activ list in the filter
        ' form.
        sql = " SELECT id_complet, nume, activ FROM v_Complet NOLOCK" & _
              " WHERE id_departament = " & Session("id_departament") & _
              " ORDER BY activ DESC, nume"

        Return sql
    End Function

    Protected Function str_sql_departament() As String
        Dim sql As String

        ' Departments linked to the current user in v_Personal_Securitate.
        sql = " SELECT id_departament, departament FROM v_Personal_Securitate NOLOCK" & _
              " WHERE id_personal = " & Session("id_user") & _
              " ORDER BY departament"

        Return sql
    End Function

    Protected WithEvents phFiltru As Global.System.Web.UI.WebControls.PlaceHolder

    ' The search filter, written at phFiltru as the lost markup wrote it inline (the lists write into
    ' the response).
    Private Sub ScrieFiltru(ByVal w As HtmlTextWriter, ByVal container As Control)
        ' The field names built here, including the _ziua, _luna and _anul suffixes, must match
        ' the keys LoadParams reads.
        Dim camp = Function(name As String, value As Object) "<input type=""text"" name=""" & name & """ value=""" & Inloc(value) & """ size=""4"" />"
        Dim data = Function(name As String, z As Object, l As Object, a As Object) camp(name & "_ziua", z) & "/" & camp(name & "_luna", l) & "/" & camp(name & "_anul", a)
        w.Write("<table><tr><td>Număr unic</td><td>" & camp("numar_unic", numar_unic) & "</td></tr>")
        w.Write("<tr><td>Data dosarului</td><td>de la " & data("data_dosar_start", data_dosar_start_ziua, data_dosar_start_luna, data_dosar_start_anul) &
                " până la " & data("data_dosar_end", data_dosar_end_ziua, data_dosar_end_luna, data_dosar_end_anul) & "</td></tr><tr><td>Stadiu procesual</td><td>")
        ' Each list gets the current field value, so the choice made before the postback stays
        ' selected.
        combo.FillCombo("id_stadiu_procesual", "SELECT id, nume FROM v_N_TipStadiuProcesual ORDER BY nume", id_stadiu_procesual)
        w.Write("</td></tr><tr><td>Materie</td><td>")
        combo.FillCombo("id_categorie_caz", "SELECT id, nume FROM v_N_TipCategorieCaz ORDER BY nume", id_categorie_caz)
        w.Write("</td></tr><tr><td>Complet</td><td>")
        combo_activ.FillCombo("id_complet", str_sql_complet(), id_complet)
        w.Write("</td></tr><tr><td>Judecător responsabil</td><td>")
        combo.FillCombo("id_responsabil_filter", str_sql_responsabil(), id_responsabil_filter)
        w.Write("</td></tr><tr><td>Persoană de alertat</td><td>")
        combo.FillCombo("id_pers_alertabila_filter", str_sql_pers_alertabila(), id_pers_alertabila_filter)
        w.Write("</td></tr><tr><td>Dosare</td><td>")
        ' The values -1, 1 and 2 must match the cases in GenerateSQL. CStr is needed because
        ' ClearFilter stores -1 as a number.
        For Each r In {New String() {"-1", "toate"}, New String() {"1", "fără judecător responsabil"}, New String() {"2", "cu judecător responsabil"}}
            w.Write("<input type=""radio"" name=""responsabil_selectat"" value=""" & r(0) & """" & IIf(CStr(responsabil_selectat) = r(0), " checked", "") & " />" & r(1))
        Next
        w.Write("</td></tr></table>")
    End Sub

End Class
