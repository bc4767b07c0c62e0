' Lists, shows and edits the earlier records ("previous objects") linked to one execution, using a
' grid, a detail form and stored procedures. Two hidden fields carry state across postbacks:
' uxExecutionID holds the parent execution and uxCurrentPreviousObjectID holds the record loaded
' in the form. On the first request both are read from the query string, the dropdowns are filled,
' the grid is bound and any preset record is loaded. resetButtons switches the buttons between add
' mode and record mode, and every write handler validates with ValidateGui before it builds its
' parameters.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports ECRIS.Court.Controls

Partial Class Executions_PreviousObjects
    Inherits PageBase
    ''' <summary>
    ''' Created again in every OnLoad and used by the click handlers, which ASP.NET runs after Load,
    ''' so it is always set when they need it.
    ''' </summary>
    Dim utils As ExecutionsUtils

    Protected Overloads Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        utils = New ExecutionsUtils(Me)

        ' The dropdowns are filled before SetValuesToGUI runs, so the ids it loads can be matched
        ' to list items. On postbacks the view state keeps the lists and the hidden ids.
        If Page.IsPostBack = False Then
            utils.FillCurrenciesDropDownList(Me.uxddlCurrency)
            utils.FillInstitutionsDropDownList(Me.uxddlCourtsSelect)
            utils.FillObjectsActionsToPerform(Me.uxddlslctField)
            ' Starts in add mode. SetValuesToGUI switches to record mode only when an id was
            ' passed in.
            resetButtons(True)

            ' set fields
            Me.uxExecutionID.Value = Request.QueryString("id_execution")
            ' If the query string has no "id", the hidden field stays empty, nothing is loaded and
            ' the form remains a blank add form.
            Me.uxCurrentPreviousObjectID.Value = Request.QueryString("id")
            Me.GridDataBind()
            Me.SetValuesToGUI()
        End If

        ' The titles are set on every request, postbacks included, because they are not kept in
        ' view state.
        Me.SetPageTitle(Resources.GlobalResources.Execution_PreviousObjects)
        Me.SetBrowserTitle(Resources.GlobalResources.Execution_PreviousObjects)
        Me.MaintainScrollPositionOnPostBack = True
    End Sub

    ''' <summary>
    ''' Works only when the user is authorised and actiune equals "adauga". If validation fails, the
    ''' handler returns and the form keeps its input so the reported fields can be corrected.
    ''' </summary>
    Protected Sub uxbtnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxbtnSave.Click
        If security_user_is_authorised AndAlso actiune = "adauga" Then

            If ValidateGui() = False Then Exit Sub

            Dim modified As Boolean = False
            Dim insertSPName As String = "Executions_Penal_PreviousObjects_Create"
            Dim sp = New CStoredProcSQL(Me, insertSPName)

            sp.AddVarCharNotEmpty("Fapte", uxtxtFapte.Text, 255)
            sp.AddVarCharNotEmpty("Dossier_Number", uxtxtDossierID.Text, 25)
            sp.AddIntAsID("Court_ID", uxddlCourtsSelect.SelectedValue)
            sp.AddVarCharNotEmpty("SolutionDocument_Number", uxtxtHotarareID.Text, 50)

            sp.AddSmallDateTime("SolutionDate", uxtxtDateHotararii.dDate)
            sp.AddSmallDateTime("FapteDate", uxtxtDateFapte.dDate)
            sp.AddSmallDateTime("DateBecomeFinal", uxtxtDateRamaneri.dDate)

            sp.AddSmallInt("Imprisonment_Years", uxtxtPedeapsa1.ValueAsSortN)
            sp.AddSmallInt("Imprisonment_Months", uxtxtPedeapsa2.ValueAsSortN)
            sp.AddSmallInt("Imprisonment_Days", uxtxtPedeapsa3.ValueAsSortN)

            ' The fine is typed as text and converted by the utils helper before it is sent as a
            ' money parameter.
            sp.AddMoney("FineAmount", utils.GetMoneyValueAsDecimal(uxtxtPedeapsa4.Text))

            sp.AddIntAsID("FineCurrency_ID", uxddlCurrency.SelectedValue)
            sp.AddIntAsID("ActionToPerform_ID", uxddlslctField.SelectedValue)
            ' Ties the new row to the execution held in the hidden field, not to anything chosen
            ' in the form.
            sp.AddBigIntAsID("Execution_ID", uxExecutionID.Value)

            ' A return value of 0 counts as success. Any other value counts as failure.
            Dim iReturn As Integer = sp.Run()

            If iReturn = 0 Then
                WriteInfoMessage("Adăugare efectuată.")
            Else
                WriteErrorMessage("Adăugare eşuată.")
            End If

            ' The form is cleared and the grid rebound whether the insert succeeded or failed.
            resetButtons(True)
            resetDefaultValues()
            GridDataBind()
        End If
    End Sub

    Protected Sub uxbtnClearForm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxbtnClearForm.Click
        resetButtons(True)
        resetDefaultValues()
    End Sub

    ''' <summary>
    ''' Works only when actiune equals "sterge" and a record is loaded. If the delete fails, the
    ''' form keeps the record and stays in record mode.
    ''' </summary>
    Protected Sub uxbtnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxbtnDelete.Click
        If security_user_is_authorised AndAlso actiune = "sterge" Then
            If Utilities.HasValue(uxCurrentPreviousObjectID.Value, True) Then
                Dim sp As New CStoredProcSQL(Me, "Executions_Penal_PreviousObjects_Delete")

                sp.AddBigIntAsID("prvobj_id", uxCurrentPreviousObjectID.Value)
                If sp.Run() = 0 Then
                    WriteInfoMessage(Resources.GlobalResources.Object_deleted)
                    resetButtons(True)
                    resetDefaultValues()
                    GridDataBind()
                Else
                    WriteErrorMessage(Resources.GlobalResources.Object_NOT_deleted)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works only when actiune equals "modifica", both hidden ids are set and validation passes. It
    ''' sends the same parameters as Save, plus prvobj_id to identify the row.
    ''' </summary>
    Protected Sub uxbtnModify_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxbtnModify.Click
        If security_user_is_authorised AndAlso actiune = "modifica" Then

            If Utilities.HasValue(uxCurrentPreviousObjectID.Value, True) AndAlso _
               Utilities.HasValue(uxExecutionID.Value, True) AndAlso _
               ValidateGui() Then

                Dim modified As Boolean = False
                Dim updateSPName As String = "Executions_Penal_PreviousObjects_Modify"
                Dim sp = New CStoredProcSQL(Me, updateSPName)

                sp.AddBigIntAsID("prvobj_id", uxCurrentPreviousObjectID.Value)
                sp.AddVarCharNotEmpty("Fapte", uxtxtFapte.Text, 255)
                sp.AddVarCharNotEmpty("Dossier_Number", uxtxtDossierID.Text, 25)
                sp.AddIntAsID("Court_ID", uxddlCourtsSelect.SelectedValue)
                sp.AddVarCharNotEmpty("SolutionDocument_Number", uxtxtHotarareID.Text, 50)

                sp.AddSmallDateTime("SolutionDate", uxtxtDateHotararii.dDate)
                sp.AddSmallDateTime("FapteDate", uxtxtDateFapte.dDate)
                sp.AddSmallDateTime("DateBecomeFinal", uxtxtDateRamaneri.dDate)

                sp.AddSmallInt("Imprisonment_Years", uxtxtPedeapsa1.ValueAsSortN)
                sp.AddSmallInt("Imprisonment_Months", uxtxtPedeapsa2.ValueAsSortN)
                sp.AddSmallInt("Imprisonment_Days", uxtxtPedeapsa3.ValueAsSortN)

                sp.AddMoney("FineAmount", utils.GetMoneyValueAsDecimal(uxtxtPedeapsa4.Text))

                sp.AddIntAsID("FineCurrency_ID", uxddlCurrency.SelectedValue)
                sp.AddIntAsID("ActionToPerform_ID", uxddlslctField.SelectedValue)
                sp.AddBigIntAsID("Execution_ID", uxExecutionID.Value)

                ' The form is not reset afterwards, so the edited values stay visible and the page
                ' stays in record mode.
                If sp.Run() = 0 Then
                    WriteInfoMessage(Resources.GlobalResources.Records_Modified_successfully)
                Else
                    WriteErrorMessage(Resources.GlobalResources.Records_Not_Modified_successfully)
                End If

            End If
        End If
    End Sub

    Protected Sub uxbtnDescontopeste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxbtnDescontopeste.Click
        ' Passes both the execution id and the current record id to the page for unmerged objects.
        Response.Redirect(String.Format("~/Executions_PreviousObjectsUnmerged.aspx?id_execution=" & uxExecutionID.Value & "&id_previousObject=" & uxCurrentPreviousObjectID.Value))
    End Sub

    ''' <summary>
    ''' True means add mode: Clear and Descontopeste are hidden and Save needs permission "A". False
    ''' means record mode: they are shown, Modify needs "M" and Delete needs "S". ControlVisibility
    ''' is checked for the current page name.
    ''' </summary>
    Private Sub resetButtons(ByVal btnadd As Boolean)
        If btnadd Then
            uxbtnClearForm.Visible = False
            uxbtnDescontopeste.Visible = False
        Else
            uxbtnClearForm.Visible = True
            uxbtnDescontopeste.Visible = True
        End If

        ' And does not short-circuit, so ControlVisibility is called in both modes. Save belongs
        ' to the add mode, Modify and Delete to a loaded record.
        If btnadd And ControlVisibility(GetCurrentPageName(), "A") Then
            uxbtnSave.Visible = True
        Else
            uxbtnSave.Visible = False
        End If

        If Not btnadd And ControlVisibility(GetCurrentPageName(), "M") Then
            uxbtnModify.Visible = True
        Else
            uxbtnModify.Visible = False
        End If

        If Not btnadd And ControlVisibility(GetCurrentPageName(), "S") Then
            uxbtnDelete.Visible = True
        Else
            uxbtnDelete.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' A SelectedIndex of -1 clears the selection in each dropdown. The hidden ids are left
    ''' untouched.
    ''' </summary>
    Private Sub resetDefaultValues()
        ' court select to unselected
        Me.uxddlCourtsSelect.SelectedIndex = -1
        Me.uxddlCurrency.SelectedIndex = -1
        Me.uxddlslctField.SelectedIndex = -1

        uxtxtDateFapte.Clear()
        uxtxtDateHotararii.Clear()
        uxtxtDateRamaneri.Clear()
        uxtxtDossierID.Text = ""
        uxtxtFapte.Text = ""
        uxtxtHotarareID.Text = ""
        uxtxtPedeapsa1.Text = ""
        uxtxtPedeapsa2.Text = ""
        uxtxtPedeapsa3.Text = ""
        uxtxtPedeapsa4.Text = ""
    End Sub

    ''' <summary>
    ''' Every check runs, so all invalid fields are reported together rather than stopping at the
    ''' first. The result starts as True and the function's own return variable is passed to each
    ''' utils helper.
    ''' </summary>
    Private Function ValidateGui() As Boolean
        ValidateGui = True

        If String.IsNullOrEmpty(uxtxtFapte.Text.Trim()) Then
            utils.AddGuiValidationError(ValidateGui, Label1, Resources.GlobalResources.Fapte_not_empty)
        End If

        ' Years, months and days are each checked separately with IsValidPeriodValue.
        If Not utils.IsValidPeriodValue(uxtxtPedeapsa1.Text) Then utils.AddGuiValidationError(ValidateGui, Label10, Resources.GlobalResources.Ani_not_empty)
        If Not utils.IsValidPeriodValue(uxtxtPedeapsa2.Text) Then utils.AddGuiValidationError(ValidateGui, Label11, Resources.GlobalResources.Luni_not_empty)
        If Not utils.IsValidPeriodValue(uxtxtPedeapsa3.Text) Then utils.AddGuiValidationError(ValidateGui, Label12, Resources.GlobalResources.Zile_not_empty)

        ' Each date control is checked against its own label, with a fixed message.
        utils.ValidateGuiDateTime(ValidateGui, uxtxtDateHotararii, Label5, "Data Hotărârii anterioare este invalidă")
        utils.ValidateGuiDateTime(ValidateGui, uxtxtDateFapte, Label6, "Dată Fapte este invalidă")
        utils.ValidateGuiDateTime(ValidateGui, uxtxtDateRamaneri, Label7, "Data rămânerii definitive este invalidă")
    End Function

    ''' <summary>
    ''' Reads one row from the view by its id. It returns True when the row fills the form, and
    ''' False when no id is set or no row matches. CLng turns the hidden value into a number and
    ''' throws if it is not numeric.
    ''' </summary>
    Private Function AddValuesToGui() As Boolean
        If Utilities.HasValue(uxCurrentPreviousObjectID.Value, True) Then
            Dim strSql As String = "SELECT id,Fapte,Dossier_Number,Court_ID,SolutionDocument_Number," & _
                                    "SolutionDate,Imprisonment_Years, Imprisonment_Months,Imprisonment_Days,FineAmount, " & _
                                    "DateBecomeFinal, FapteDate,FineCurrency_ID, ActionToPerform_ID, Execution_ID, " & _
                                    "HasUnmergedObjects, IsMerged " & _
                                   "FROM v_Executions_Penal_PreviousObjects " & _
                                   "where id=" & CLng(uxCurrentPreviousObjectID.Value)

            Dim sqlA As New CSQL_sql(Me)
            sqlA.Open(strSql)

            If Not (sqlA.EOF) Then
                ' These assignments depend on the dropdowns having been filled first, which OnLoad
                ' does on the first request.
                uxddlCourtsSelect.SelectedValue = sqlA.DaAsInt("Court_ID")
                uxddlCurrency.SelectedValue = sqlA.DaAsInt("FineCurrency_ID")
                uxddlslctField.SelectedValue = sqlA.DaAsInt("ActionToPerform_ID")

                uxtxtDateFapte.Value = sqlA.DaAsDate("FapteDate")
                uxtxtDateHotararii.Value = sqlA.DaAsDate("SolutionDate")
                uxtxtDateRamaneri.Value = sqlA.DaAsDate("DateBecomeFinal")

                uxtxtDossierID.Text = sqlA.DaAsString("Dossier_Number")
                uxtxtFapte.Text = sqlA.DaAsString("Fapte")
                uxtxtHotarareID.Text = sqlA.DaAsString("SolutionDocument_Number")

                ' The period and fine values are put into the text boxes as the strings DaAsString
                ' returns.
                uxtxtPedeapsa1.Text = sqlA.DaAsString("Imprisonment_Years")
                uxtxtPedeapsa2.Text = sqlA.DaAsString("Imprisonment_Months")
                uxtxtPedeapsa3.Text = sqlA.DaAsString("Imprisonment_Days")
                uxtxtPedeapsa4.Text = sqlA.DaAsString("FineAmount")

                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' The result of AddValuesToGui is not checked, so record mode is entered whenever an id is
    ''' present, even if no row matched.
    ''' </summary>
    Private Sub SetValuesToGUI()
        If Utilities.HasValue(uxCurrentPreviousObjectID.Value, True) Then
            AddValuesToGui()
            resetButtons(False)
        End If
    End Sub

    ''' <summary>
    ''' Reloads every record of the current execution from the view into the grid. It does nothing
    ''' when no execution id is set.
    ''' </summary>
    Private Sub GridDataBind()
        If Utilities.HasValue(uxExecutionID.Value, True) Then
            ' put grid data update
            Dim strSql As String = "SELECT id,Fapte,Dossier_Number,Court_ID,SolutionDocument_Number," & _
                                    "SolutionDate,Imprisonment_Years, Imprisonment_Months,Imprisonment_Days,FineAmount, " & _
                                    "DateBecomeFinal, FapteDate,FineCurrency_ID, ActionToPerform_ID, Execution_ID, " & _
                                    "HasUnmergedObjects, IsMerged " & _
                                   "FROM v_Executions_Penal_PreviousObjects " & _
                                   "where Execution_ID=" & CLng(uxExecutionID.Value)
            CourtsGridView1.DataSource = SqlHelper.ExecuteDataset(ConnectionString, Data.CommandType.Text, strSql)
            CourtsGridView1.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Chooses the details page from the IsNCPP flag of the execution. For example, IsNCPP = 1 with
    ''' execution 42 leads to ~/Executions_Details_ncpp.aspx?id_execution=42. A value of 0, or no
    ''' row at all, leads to the plain Executions_Details.aspx.
    ''' </summary>
    Protected Sub uxReturnBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxReturnBtn.Click
        ' ID:222457 -->
        Dim Ncpp As Boolean = False
        sql_temp = New CSQL(Me)
        sql_temp.Open("select IsNCPP from v_Executions_Penal_FlatData (nolock) where id_execution = " & CLng(uxExecutionID.Value))
        If Not sql_temp.EOF Then Ncpp = CType(IIf(CInt(sql_temp.Da("IsNCPP")) = 0, False, True), Boolean)
        Response.Redirect("~/Executions_Details" & IIf(Ncpp = True, "_ncpp", "") & ".aspx?id_execution=" & uxExecutionID.Value)
        ' <-- ID:222457
    End Sub

    ''' <summary>
    ''' Any LinkButton in a row fires this handler. The record id comes from the hidden field found
    ''' in the same parent container as the link.
    ''' </summary>
    Protected Sub CourtsGridView1_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles CourtsGridView1.RowCommand
        If TypeOf e.CommandSource Is LinkButton Then
            Dim link As LinkButton = CType(e.CommandSource, LinkButton)
            Dim hdField As HiddenField = link.Parent.FindControl("uxGridCurrentObjectValue")
            If hdField Is Nothing Then
                Exit Sub
            End If

            ' in order to get a selected row, uxGridCurrentObjectValue HiddenField must contain a valid value
            Dim retIdD As Int64 = Utilities.GetValueAsLong(hdField.Value)


            ' Values of zero or below are ignored, which leaves the form and grid as they were. A
            ' positive id is loaded into the form and switches the page to record mode.
            If retIdD > 0 Then
                uxCurrentPreviousObjectID.Value = retIdD
                SetValuesToGUI()
                GridDataBind()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Rebinds the grid from the database. Any exception is shown as an error message instead of
    ''' leaving the page.
    ''' </summary>
    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
        Try
            GridDataBind()
        Catch ex As Exception
            WriteErrorMessage(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same rebind as paging, with the same handling of errors.
    ''' </summary>
    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles CourtsGridView1.Sorting
        Try
            GridDataBind()
        Catch ex As Exception
            WriteErrorMessage(ex.Message)
        End Try
    End Sub
End Class
