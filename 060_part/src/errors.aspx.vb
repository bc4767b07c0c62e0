''' <summary>
''' Shows an administrator a grid of logged errors that can be narrowed by name, IP, page, day,
''' action and method. Page_Load runs the administration security check on every request, then on
''' the first request sets the date picker to today and fills the grid. btnFilter_Click and the
''' grid's paging and sorting handlers all rebuild the query from the current checkboxes and fields
''' through GridDatabind and GenerateSQL. Any exception is caught and its message is shown in
''' mpMessage instead of the grid.
''' </summary>
Public Class AdminErrors
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents TopMenu1 As _controls_TopMenu
    Protected WithEvents mpMessage As _controls_wcMessagePlaceholder
    Protected WithEvents ch_nume As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txbNume As System.Web.UI.WebControls.TextBox
    Protected WithEvents ch_ip As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txbIP As System.Web.UI.WebControls.TextBox
    Protected WithEvents ch_pagina As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txbPagina As System.Web.UI.WebControls.TextBox
    Protected WithEvents ch_data As System.Web.UI.WebControls.CheckBox
    Protected WithEvents dpDate As _controls_wcDateInput
    Protected WithEvents ch_action As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ddlAction As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ch_metoda As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txbMetoda As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnFilter As ECRIS.Court.Controls.CourtButton
    Protected WithEvents gvErrors As EcrisControl.CourtsGridView

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(HttpContext.Current.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(HttpContext.Current.ApplicationInstance(), ASP.global_asax)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The administration's check and log of the request, as its lost markup made them.
        str_date = GetDataAsStringForLogInfo() : LoadAdminSecurity() : CheckAdminSecurity()
        Try
            ' Defaults are applied only on the first load, so a postback keeps the date the user
            ' picked.
            If Not IsPostBack Then
                dpDate.dDate = DateTime.Now
                GridDatabind()
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The day is checked only when its filter is on; a missing or invalid date stops here
            ' and leaves the grid as it was.
            If (ch_data.Checked) Then
                If dpDate.isValid() = False OrElse dpDate.isEmpty Then
                    mpMessage.ErrorMessage = "Nu există data."
                    Exit Sub
                End If
            End If

            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Re-runs the whole query from the current filter fields rather than reusing earlier results.
    ''' </summary>
    Protected Sub gvErrors_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub


    Protected Sub gvErrors_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Turns a stored action code into its display label, such as "M" into "Modifică"; any code not
    ''' listed, including an empty one, gets the generic label.
    ''' </summary>
    Public Function GetActionName(ByVal actionCode As String)
        Dim actionName As String = ""

        Select Case actionCode
            Case "C"
                actionName = "Citeşte"
            Case "A"
                actionName = "Adaugă"
            Case "M"
                actionName = "Modifică"
            Case "S"
                actionName = "Şterge"
            Case "T"
                actionName = "Tipăreşte"
            Case "login"
                actionName = "Login"
            Case Else
                actionName = "Altă acţiune"
        End Select
        Return actionName
    End Function

    ''' <summary>
    ''' Session("dataSetExport") holds the exact text of the most recent query, and is overwritten
    ''' on each bind.
    ''' </summary>
    Private Sub GridDatabind()
        ' Se face selectul
        Dim SQLstring As String
        SQLstring = GenerateSQL()
        'Populam controalele cu datele selectate
        Session("dataSetExport") = SQLstring

        ' Runs the text against ConnectionString, which comes from the base page, and binds the
        ' returned DataSet directly.
        gvErrors.DataSource = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, SQLstring)
        gvErrors.DataBind()
    End Sub

    Private Function GenerateSQL() As String
        Dim builder As New System.Text.StringBuilder()

        ' "WHERE 1=1" lets every optional filter below begin with " AND" whether or not an earlier
        ' one was added.
        builder.Append("SELECT nume_personal,nume_interfata,data,actiune,id_log_eroare FROM v_Eroare_Istoric v_e WHERE 1=1 ")


        If ch_nume.Checked Then
            ' Each text filter is a substring match with single quotes doubled, so an input of a'b
            ' becomes LIKE '%a''b%'.
            builder.Append(" AND nume_personal like " + "'%" + txbNume.Text.Replace("'", "''") + "%'")
        End If

        If ch_ip.Checked Then
            builder.Append(" AND ip like " + "'%" + txbIP.Text.Replace("'", "''") + "%'")
        End If

        If ch_pagina.Checked Then
            builder.Append(" AND nume_interfata like " + "'%" + txbPagina.Text.Replace("'", "''") + "%'")
        End If

        If ch_data.Checked Then
            ' Comparing day, month and year separately matches every row on that calendar day,
            ' whatever its time.
            builder.Append(" AND Day(data) = " & dpDate.dDate.Day)
            builder.Append(" AND Month(data) = " & dpDate.dDate.Month)
            builder.Append(" AND Year(data) = " & dpDate.dDate.Year)
        End If

        If ch_action.Checked Then
            ' The chosen action code is also matched as a substring, not compared for equality.
            builder.Append(" AND actiune like " + "'%" + ddlAction.SelectedValue.Replace("'", "''") + "%'")
        End If

        If ch_metoda.Checked Then
            builder.Append(" AND metoda like " + "'%" + txbMetoda.Text.Replace("'", "''") + "%'")
        End If

        ' Rows come back in order of the data column, before any grid sorting is applied.
        builder.Append(" ORDER BY Data ")

        Return builder.ToString()

    End Function


End Class
