' Lists case-object types from a database view, filters them by case category and by part of their
' name, and updates the deadline type and archiving period of one record chosen through the query
' string. Page_Load takes the record id from the query string and, on first load, fills the edit
' controls, then calls BindData for the dropdowns and GridDatabind for the grid. Search filters
' live in two hidden fields, so paging and sorting postbacks rebind with the last search rather
' than with what is currently typed. The _pd object carries values between the load handler,
' BindData and the update handler within a single request.
Imports ECRIS.DAL
Imports System.Web.UI.WebControls
Imports ECRIS.Court.Controls
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports EcrisControl

Public Class Obiect
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents divHiddenFields As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents WcMessagePlaceholder1 As _controls_wcMessagePlaceholder
    Protected WithEvents hidObiectSearch As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hidMaterieSearch As System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtObjectName As System.Web.UI.WebControls.TextBox
    Protected WithEvents WcComboIdCategorieCaz As _controls_wcCombo
    Protected WithEvents lblComplexity As System.Web.UI.WebControls.Label
    Protected WithEvents WcComboIdTiptermen As _controls_wcCombo
    Protected WithEvents cmbPerioadaArhivare As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnModifica As ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnListaCompleta As System.Web.UI.WebControls.Button
    Protected WithEvents btnCauta As ECRIS.Court.Controls.CourtButton
    Protected WithEvents CourtsGridView1 As EcrisControl.CourtsGridView

    ''' <summary>
    ''' Created with each page instance, so its values do not carry over between postbacks;
    ''' Page_Load refills the id and category on every request.
    ''' </summary>
    Public _pd As New clPropertiesObiect

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The id is reset each request and replaced only by a nonzero query-string value:
        ' ?id_tipobiectdosar=17 gives 17, while a missing parameter or 0 leaves it 0, so no record
        ' is loaded.
        _pd.id_tipobiectdosar = 0
        If (Request.QueryString("id_tipobiectdosar") IsNot Nothing) _
        AndAlso (Request.QueryString("id_tipobiectdosar") <> 0) Then
            _pd.id_tipobiectdosar = Request.QueryString("id_tipobiectdosar").ToString()
        End If

        ' If the category combo has no usable selection, the category falls back to "0"; this
        ' value is later passed to BindData as the combo's preselected item.
        Try
            _pd.id_tipcategoriecaz = WcComboIdCategorieCaz.combo.SelectedValue
        Catch ex As Exception
            _pd.id_tipcategoriecaz = "0"
        End Try


        If Not IsPostBack Then
            If (_pd.id_tipobiectdosar <> 0) Then
                str_sql = "SELECT id_tipobiectdosar, id_tiptermen, denumire, id_tipcategoriecaz, tipcategoriecaz, complexitate, tiptermen, zile_stop, perioda_archivare FROM v_N_TipObiectDosarComplet NOLOCK where id_tipobiectdosar = " & _pd.id_tipobiectdosar
                sql.OpenX(str_sql)
                ' Fields are copied and the update button enabled only when the view returns a
                ' row. The archiving period starts as "-1", the placeholder item, and is replaced
                ' only when the row's value is not Nothing.
                If Not sql.EOF Then
                    _pd.denumire = Trim(sql.Da("denumire"))
                    _pd.tipcategoriecaz = Trim(sql.Da("tipcategoriecaz"))
                    _pd.complexitate = Trim(sql.Da("complexitate"))
                    _pd.id_tiptermen = sql.Da("id_tiptermen")
                    _pd.id_tipcategoriecaz = sql.Da("id_tipcategoriecaz")
                    _pd.perioda_archivare = "-1"
                    If Not IsNothing(sql.Da("perioda_archivare")) Then
                        _pd.perioda_archivare = sql.Da("perioda_archivare").ToString()
                    End If
                    txtObjectName.Text = _pd.denumire
                    lblComplexity.Text = _pd.complexitate
                    btnModifica.Enabled = True
                End If
            End If

            ' BindData clears and rebuilds the archiving list, so it has to run before that list's
            ' selection is set, or the selection would be lost.
            BindData()

            ' A stored period with no matching list item (anything outside 0 to 50) makes the
            ' assignment throw, and the dropdown falls back to the "-1" placeholder.
            Try
                Me.cmbPerioadaArhivare.SelectedValue = _pd.perioda_archivare
            Catch ex As Exception
                Me.cmbPerioadaArhivare.SelectedValue = "-1"
            End Try

            GridDatabind()
        End If
    End Sub

    ''' <summary>
    ''' Sends the chosen deadline type and archiving period for the query-string record to
    ''' N_TipObiectDosar_Modifica. The record name is not sent, because the name textbox only serves
    ''' as a search filter. Nothing runs unless the id is neither empty nor "0".
    ''' </summary>
    Protected Sub btnModifica_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnModifica.Click
        _pd.complexitate = lblComplexity.Text
        _pd.id_tiptermen = WcComboIdTiptermen.combo.SelectedValue
        _pd.perioda_archivare = cmbPerioadaArhivare.SelectedValue

        If (Not IsNull(_pd.id_tipobiectdosar)) And (_pd.id_tipobiectdosar <> "") And (_pd.id_tipobiectdosar <> "0") Then
            cmd = New CStoredProc(Page)
            cmd.ProcName = "N_TipObiectDosar_Modifica"
            cmd.AddRetVal()
            cmd.AddInt("id_tipobiectdosar", _pd.id_tipobiectdosar)
            ' An empty or "0" deadline type is sent as a database null rather than as 0.
            If (Len(_pd.id_tiptermen) > 0) And (_pd.id_tiptermen <> "0") Then
                cmd.AddInt("id_tiptermen", _pd.id_tiptermen)
            Else
                cmd.AddInt("id_tiptermen", DBNull.Value)
            End If
            ' The placeholder -1 is sent as null, while 0 (Permanent) and 1 to 50 are sent as
            ' numbers.
            If (Convert.ToInt32(_pd.perioda_archivare) > -1) Then
                cmd.AddInt("perioda_arhivare", _pd.perioda_archivare, True)
            Else
                cmd.AddInt("perioda_arhivare", DBNull.Value)
            End If
            cmd.Run()

            ' A return value of 0 counts as success. The held values are then cleared and the grid
            ' is rebound so the change appears.
            If cmd.Param("RetVal") = 0 Then
                WcMessagePlaceholder1.SuccesfulMessage = "Modificarea a fost efectuată cu succes."
                _pd.denumire = ""
                _pd.complexitate = ""
                _pd.id_tiptermen = 0
                _pd.actiune = ""
                _pd.id_tipobiectdosar = ""
                GridDatabind()
            Else
                WcMessagePlaceholder1.ErrorMessage = "Eroare la modificare" & vbNewLine & Err.Description
            End If

            cmd = Nothing
        Else
            WcMessagePlaceholder1.ErrorMessage = "Selectaţi o înregistrare din listă."
        End If

        ' Re-reads the category from the combo, so _pd matches the current selection after the
        ' update.
        _pd.id_tipcategoriecaz = WcComboIdCategorieCaz.combo.SelectedValue
    End Sub

    ''' <summary>
    ''' Starting a search drops the selected record, resets the edit controls and disables updating.
    ''' A category of "0" or a blank name is stored as an empty hidden value, which means no filter.
    ''' </summary>
    Protected Sub btnCauta_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCauta.Click
        _pd.id_tipobiectdosar = String.Empty
        Me.cmbPerioadaArhivare.SelectedValue = "-1"
        Me.WcComboIdTiptermen.combo.SelectedValue = "0"
        lblComplexity.Text = String.Empty
        btnModifica.Enabled = False

        If WcComboIdCategorieCaz.combo.SelectedValue <> "0" Then
            hidMaterieSearch.Value = WcComboIdCategorieCaz.combo.SelectedValue
        Else
            hidMaterieSearch.Value = ""
        End If

        If txtObjectName.Text.Trim.Length > 0 Then
            hidObiectSearch.Value = txtObjectName.Text
        Else
            hidObiectSearch.Value = ""
        End If

        GridDatabind()
    End Sub

    Protected Sub btnListaCompleta_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnListaCompleta.Click
        ' Reloads the page without a query string, so no record is selected and the hidden filters
        ' return to their initial markup values.
        Response.Redirect("obiect.aspx")
    End Sub

    Private Sub GridDatabind()
        ' An archiving period of 0 is shown as 'Permanent' and any other value as text. WHERE 1=1
        ' lets each optional filter be appended with AND.
        Dim cmdSelect As String = "SELECT id_tipobiectdosar, " _
                                    & "denumire, " _
                                    & "tipcategoriecaz, " _
                                    & "complexitate, " _
                                    & "tiptermen, " _
                                    & "case when perioda_archivare = 0 then 'Permanent' else cast(perioda_archivare as varchar(4)) end as perioda_archivare, " _
                                    & "zile_stop, " _
                                    & "IsContraventional " _
                                    & "FROM v_N_TipObiectDosarComplet WITH(NOLOCK) " _
                                    & "WHERE 1=1 "

        If hidMaterieSearch.Value.Length > 0 Then
            ' Val and then CLng turn the hidden value into a number: "12" gives 12, and
            ' non-numeric text gives 0.
            cmdSelect = cmdSelect & " AND id_tipcategoriecaz = " & CLng(Val(hidMaterieSearch.Value))
        End If

        If hidObiectSearch.Value.Length > 0 Then
            ' Matches the name fragment anywhere in denumire, with single quotes doubled, so
            ' O'Neil is written as O''Neil.
            cmdSelect = cmdSelect & " AND denumire like '%" & hidObiectSearch.Value.Replace("'", "''") & "%'"
        End If

        ' The final query text is kept in session under "dataSetExport" for use outside this
        ' method.
        Session("dataSetExport") = cmdSelect
        CourtsGridView1.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, cmdSelect)
        CourtsGridView1.DataBind()
    End Sub

    ''' <summary>
    ''' Rebinds with the stored filters only; this handler does not apply the new page index itself.
    ''' </summary>
    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
        GridDatabind()
    End Sub

    ''' <summary>
    ''' Rebinds with the stored filters only; the sort expression from the event arguments is not
    ''' used here.
    ''' </summary>
    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles CourtsGridView1.Sorting
        GridDatabind()
    End Sub

    ''' <summary>
    ''' Both combos preselect the values held in _pd, so a record loaded on first load shows its
    ''' category and deadline type. Active items are listed first.
    ''' </summary>
    Private Sub BindData()
        WcComboIdCategorieCaz.ActiveColumnIsPresent = True
        WcComboIdCategorieCaz.AddDefaultItem = True
        WcComboIdCategorieCaz.BindWithSql("SELECT id, nume, activ FROM v_N_TipCategorieCaz ORDER BY activ DESC, nume ASC", _pd.id_tipcategoriecaz)

        WcComboIdTiptermen.combo.AutoPostBack = False
        WcComboIdTiptermen.ActiveColumnIsPresent = True
        WcComboIdTiptermen.AddDefaultItem = True
        WcComboIdTiptermen.BindWithSql("SELECT id_tiptermen, tiptermen, activ FROM v_L_TipTermen ORDER BY activ DESC, zile_stop", _pd.id_tiptermen)

        Me.cmbPerioadaArhivare.Items.Clear()
        Me.cmbPerioadaArhivare.Items.Add(New ListItem("---Alegeţi---", "-1"))
        Me.cmbPerioadaArhivare.Items.Add(New ListItem("Permanent", "0"))
        Me.cmbPerioadaArhivare.Items.Add(New ListItem("1 an", "1"))

        ' The list ends up with 52 items: -1 placeholder, 0 Permanent, 1 "1 an", then 2 to 50 as
        ' "ani".
        For index As Integer = 2 To 50
            Me.cmbPerioadaArhivare.Items.Add(New ListItem(index.ToString() & " ani", index.ToString()))
        Next
    End Sub
End Class
