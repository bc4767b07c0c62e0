' Builds a fee report for case files in the current session's department, showing for each fee the
' amount owed, the amount paid and whether a facility applied. On first load, Page_Load fills the
' legal-basis checklist, the procedural-stage list and the main-object list, then runs an
' unfiltered search. Later, the search button, paging and sorting each rebuild the whole query in
' GridDatabind from the current filter controls. Each query result binds to both the on-screen
' grid and a print grid, and the print and back buttons switch which panel is shown.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data

Partial Public Class RaportTaxe
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Set by the print and back handlers together with the panel visibility changes.
    ''' </summary>
    Protected _PrintMode As Boolean = False

    ''' <summary>
    ''' Joins the values of the ticked legal-basis items with ", ". For example, ticked values 3 and
    ''' 7 give "3, 7", and no ticks give an empty string.
    ''' </summary>
    Private Function GetSelectedLegalValue() As String
        Dim i As Integer
        Dim selectedValue As String = ""
        i = 0
        For i = 0 To chkTemei.Items.Count - 1
            If (chkTemei.Items(i).Selected = True) Then
                selectedValue = selectedValue + chkTemei.Items(i).Value + ", "
            End If
        Next
        If (selectedValue.Length > 0) Then
            ' Removes the trailing ", " that the loop adds after the last value.
            selectedValue = selectedValue.Substring(0, selectedValue.Length - 2)
        End If
        Return selectedValue
    End Function

    'databind de grid
    Private Sub GridDatabind()
        'fac select
        'date alese pe baza datei dosarului
        Dim sel As String = "SELECT d.id_dosar, d.numar_national, ISNULL(n.nume,'') temei_legal, cast(sdt.valoare as numeric(22,2)) Datorat, cast(ISNULL(sdt1.platit,0) as numeric(22,2)) Achitat, CASE WHEN (sdt.id_facilitate>1) THEN 'Da' ELSE 'Nu' END Facilitate " & _
                                "from Dosar d " & _
                                " INNER JOIN Sedinta_dosar_taxa sdt on d.id_dosar=sdt.id_dosar " & _
                                " LEFT OUTER JOIN (SELECT id_parinte, sum(valoare) platit from Sedinta_dosar_taxa where id_parinte is not null group by id_parinte) sdt1 on sdt1.id_parinte=sdt.id_sedinta_dosar_taxa " & _
                                " LEFT OUTER JOIN N_TaxaTemeiLegal n on n.id=sdt.id_temeilegal " & _
                                " where sdt.id_parinte is null and d.id_departament=" & Session("id_departament")
        ' Only top-level fee rows, where id_parinte is null, become report rows. Child rows
        ' pointing at a fee are summed into Achitat, so a fee with no payments shows 0. Each
        ' filter below appends its SQL condition and its parameter together, so the placeholders
        ' and the parameter list stay matched.
        Dim sqlParams As New System.Collections.Generic.List(Of SqlParameter)
        'adaug conditii
        'data
        If dpDateFrom.isValid() And Not dpDateFrom.isEmpty() Then
            'ajustam pentru a omite artificiile datate ale sql-ului
            sel = sel + " AND datediff(d, 0, d.data) >= datediff(d, 0, CONVERT(DATETIME, @dataDe + ' 00:00:00.000', 103)) "
            ' datediff(d, 0, ...) compares whole day counts, so the time of day is ignored. Style
            ' 103 reads the date text as day/month/year.
            sqlParams.Add(New SqlParameter("@dataDe", dpDateFrom.sDate))
        Else
            ' A start date that is invalid or empty is cleared in the picker, so the control
            ' matches the filter that was actually applied.
            dpDateFrom.sDate = ""
        End If

        If dpDateTo.isValid() And Not dpDateTo.isEmpty() Then
            'lasam asa pana apare cineva cu pretentia de ora
            sel = sel + " AND datediff(d, 0, d.data) <= datediff(d, 0, CONVERT(DATETIME, @dataPana + ' 23:59:59.997', 103)) "
            sqlParams.Add(New SqlParameter("@dataPana", dpDateTo.sDate))
        Else
            dpDateTo.sDate = ""
        End If

        'stadiu procesual
        If ddlStadiuProc.SelectedIndex > 0 Then
            ' Index 0 is the "Alegeţi" placeholder inserted at bind time, so only a real choice
            ' adds this condition.
            sel += " AND d.id_tipstadiuprocesual = @id_stadiu"
            sqlParams.Add(New SqlParameter("@id_stadiu", ddlStadiuProc.SelectedValue))
        End If

        'obiect principal
        'Id-urile sunt aceleasi pentru tabele Dosar.id_tipobiectdosar si N_TipObiectDosar.id
        If ddlObiectulPrincipal.SelectedIndex > 0 Then
            sel += " AND d.id_tipobiectdosar = @id_obiect"
            sqlParams.Add(New SqlParameter("@id_obiect", ddlObiectulPrincipal.SelectedValue))
        End If

        'temei legal
        Dim temei As New System.Text.StringBuilder
        For idx As Integer = 0 To chkTemei.Items.Count - 1
            If (chkTemei.Items(idx).Selected = True) Then
                ' Parameter names use the item index, so they stay unique. For example, ticking
                ' items 0 and 2 gives "IN (@temei0, @temei2)".
                Dim paramName As String = "@temei" & idx.ToString()
                If (temei.Length > 0) Then
                    temei.Append(", ")
                End If
                temei.Append(paramName)
                sqlParams.Add(New SqlParameter(paramName, chkTemei.Items(idx).Value))
            End If
        Next
        ' When no box is ticked, no condition is added, so fees with any legal basis are included.
        If (temei.Length > 0) Then
            sel += " AND sdt.id_temeilegal in (" + temei.ToString() + ")"
        End If

        'adaug partea de numar national
        If txbNumarNational.Text.Trim().Length > 0 Then
            '* #3213 *
            sel += " AND d.numar_national = @numar_national "
            sqlParams.Add(New SqlParameter("@numar_national", txbNumarNational.Text.Trim()))
        End If

        Dim parameters As New DataSet

        ' This one result set feeds both the search grid and the print grid.
        parameters = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sel, sqlParams.ToArray())

        gvSearchResults.EmptyDataText = "Nu există inregistrări care să respecte condiţiile specificate."
        gvSearchResults.DataSource = parameters
        gvSearchResults.DataBind()

        'binduiesc si gridul de printat
        gvPrint.DataSource = parameters
        gvPrint.DataBind()
    End Sub

    Protected Sub gvSearchResults_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            ' Paging re-runs the full query from the current values of the filter controls.
            GridDatabind()

        Catch ex As Exception
            ' Errors are shown in the page's message control instead of ending the request.
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Makes the results grid visible when the user searches explicitly.
            gvSearchResults.Visible = True
            GridDatabind()


        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub gvSearchResults_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            GridDatabind()

        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The rights check its lost markup ran, as the menu's other pages make it.
        libSecurity_load() : libSecurity_check()
        ' The lists are filled only on first load; on postbacks they and their selections come
        ' back from view state.
        If Not Page.IsPostBack Then

            'binduiesc temeiurile legale cu bifa
            Dim parameters As New DataSet
            ' Active legal bases come first, then the rest are sorted by name.
            SqlHelper.FillDataset(ConnectionString, CommandType.Text, "SELECT id, nume, activ FROM N_TaxaTemeiLegal ORDER BY activ DESC, nume ASC", parameters, New String() {"dt"})
            chkTemei.DataSource = parameters
            chkTemei.DataTextField = "nume"
            chkTemei.DataValueField = "id"
            chkTemei.DataBind()

            'tipuri stadiu procesual
            parameters = New DataSet
            SqlHelper.FillDataset(ConnectionString, CommandType.Text, "SELECT id, nume, activ FROM v_N_TipStadiuProcesual ORDER BY activ DESC, nume ASC", parameters, New String() {"dt"})
            ddlStadiuProc.DataSource = parameters
            ddlStadiuProc.DataTextField = "nume"
            ddlStadiuProc.DataValueField = "id"
            ddlStadiuProc.DataBind()
            ' The "-1" placeholder at index 0 is what GridDatabind treats as "no stage filter".
            ddlStadiuProc.Items.Insert(0, New ListItem("Alegeţi", "-1"))

            'binduiesc si obiectul principal
            BindObjectList()

            ' The first view lists all fees of the department, with no other filters applied.
            GridDatabind()
        End If
    End Sub

    'asta e o tipa caravana. a trebuit cumva sa dai bind si pentru filtrarea dupa obiectul principal
    'merge
    Private Sub BindObjectList()
        ' Each option's text pairs the object name with its category name, for example "object ->
        ' category".
        Dim objStr As New Text.StringBuilder( _
            "SELECT o.id_tipobiectdosar, o.denumire + ' -> ' + m.nume as denumire " & _
            "FROM v_N_TipObiectDosar o join v_N_TipCategorieCaz m on m.id = o.id_tipcategoriecaz " & _
            "WHERE o.activ=1 " _
        )
        ' A name fragment is matched anywhere in the object name, because the query wraps it in %
        ' wildcards.
        If (Me.txtObject.Text.Trim.Length > 0) Then
            objStr.Append(" AND o.denumire like '%' + @denumire + '%'")
        End If
        objStr.Append(" ORDER BY o.denumire")
        ' The list is cleared first so that options and the placeholder don't pile up across
        ' rebinds.
        Me.ddlObiectulPrincipal.Items.Clear()
        Dim parameters As New DataSet
        ' @denumire is passed every time, but the query text references it only when a fragment
        ' was typed.
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, objStr.ToString, parameters, New String() {"dt"}, New SqlParameter("@denumire", Me.txtObject.Text.Trim))
        Me.ddlObiectulPrincipal.DataSource = parameters
        Me.ddlObiectulPrincipal.DataTextField = "denumire"
        Me.ddlObiectulPrincipal.DataValueField = "id_tipobiectdosar"
        Me.ddlObiectulPrincipal.DataBind()
        Me.ddlObiectulPrincipal.Items.Insert(0, New ListItem("Alegeţi", "-1"))
    End Sub
    'caz: buton "Cauta" cand se precizeaza filtrul de nume de obiect principal
    Protected Sub btnCauta_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Rebuilding the list resets the main-object choice back to the placeholder.
        BindObjectList()
    End Sub
    'caz: buton "Inapoi" in mod Print active
    Protected Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Restores the normal view: the menu and the filter panel are shown and the print panel is
        ' hidden.
        _PrintMode = False
        Me.uxMainMenu.Visible = True
        Me.pnlNormal.Visible = True
        Me.pnlPrint.Visible = False
    End Sub
    'Buton pentru afisarea modului print
    Protected Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Only the print panel stays visible; it shows the data from the last GridDatabind
            ' run.
            _PrintMode = True
            Me.uxMainMenu.Visible = False
            Me.pnlNormal.Visible = False
            Me.pnlPrint.Visible = True

        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub
End Class
