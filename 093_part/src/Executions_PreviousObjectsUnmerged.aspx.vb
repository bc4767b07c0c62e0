' Code-behind for a page that lists, adds, edits and deletes the rows of
' v_Executions_Penal_PreviousObjectsUnmerged that belong to one PreviousObjectID. On first load
' the ids from the query string are copied into hidden fields, and every later postback reads them
' from there. A grid click loads one row into the form and switches the buttons to edit mode.
' Save, Modify and Delete each rebind the grid after they succeed. All reads and writes go through
' ExecutionsUtils, SqlHelper and CSQL_sql, which are built from this page.
Imports System.Web.UI.WebControls

Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data


Partial Class Executions_PreviousObjectsUnmerged
    Inherits PageBase


    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Built again on every request in OnLoad, postbacks included, because every handler depends on
    ''' it.
    ''' </summary>
    Dim utils As ExecutionsUtils
    ''' <summary>
    ''' Scratch SQL text that GridDataBind and RetrieveDBValues both overwrite before use, so
    ''' nothing is carried between calls.
    ''' </summary>
    Dim selectCommand As String = ""



    ''' <summary>
    ''' Base processing runs first, so the page state that base work sets up exists before utils is
    ''' built.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        utils = New ExecutionsUtils(DirectCast(Me, PageBase))
        ' Setup runs only on the first request; later requests rely on view state and the hidden
        ' fields.
        If Not Page.IsPostBack Then

            resetButtons(True)
            ' The ids are stored in hidden fields so they survive postbacks, where the query
            ' string is not read again.
            uxPreviousObjectID.Value = Request.QueryString("id_previousObject")
            uxCurrentPreviousID.Value = Request.QueryString("id")
            uxExecutionID.Value = Request.QueryString("id_execution")

            utils.FillCurrenciesDropDownList(uxddlCurrency)
            utils.FillObjectsActionsToPerform(uxddlslctField)

            ' The grid is bound before RetrieveDBValues, which may then fill the form from "id"
            ' and switch to edit mode.
            GridDataBind()

            RetrieveDBValues()
        End If

        SetPageTitle(Resources.GlobalResources.Execution_PreviousObjectsUnmerged)
        SetBrowserTitle(Resources.GlobalResources.Execution_PreviousObjectsUnmerged)

        Me.MaintainScrollPositionOnPostBack = True

        uxtxtFaptelbl.CssClass = utils.MANDATORY_FIELD_CSSCLASS

    End Sub


    ''' <summary>
    ''' Runs only for an authorised user whose actiune is "adauga"; otherwise it returns silently.
    ''' </summary>
    Protected Sub uxbtnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles uxbtnSave.Click

        If Not security_user_is_authorised Then
            Exit Sub
        Else
            If actiune <> "adauga" Then
                Exit Sub
            End If
        End If


        Dim isSaved As Boolean = False
        If ValidateGui() Then
            ' Passes an empty first argument where Modify passes uxCurrentPreviousID.Value; every
            ' other argument is the same. The fourth amount is converted with
            ' GetMoneyValueAsDecimal.
            isSaved = utils.SaveModifyExecutionsPreviousObjectsUnmergedData("", uxtxtFapte.Text, uxPreviousObjectID.Value, _
                                                    uxtxtPedeapsa1.Text, uxtxtPedeapsa2.Text, uxtxtPedeapsa3.Text, _
                                                    utils.GetMoneyValueAsDecimal(uxtxtPedeapsa4.Text, Nothing), uxddlCurrency.SelectedValue, uxddlslctField.SelectedValue, "1")
        End If

        ' A failed validation leaves isSaved False, so the insert-failure message is shown as well
        ' as the field errors.
        If isSaved Then 'Suntem in modul de adaugare, se face salvare si afisare mesaj
            resetButtons(True)
            resetDefaultValues()
            GridDataBind()
            WriteInfoMessage(Resources.GlobalResources.Record_inserted_successfully)
        Else
            resetButtons(True)
            WriteErrorMessage(Resources.GlobalResources.Records_Not_Inserted_successfully)
        End If


    End Sub

    ''' <summary>
    ''' Returns the form to add mode without touching the database or the grid.
    ''' </summary>
    Protected Sub uxbtnClearForm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles uxbtnClearForm.Click
        resetButtons(True)
        resetDefaultValues()

    End Sub

    Protected Sub uxbtnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles uxbtnDelete.Click

        If Not security_user_is_authorised Then
            Exit Sub
        Else
            If actiune <> "sterge" Then
                Exit Sub
            End If
        End If


        Dim isDeleted As Boolean = False

        ' Sends both the selected row id and the parent id; nothing is validated first.
        isDeleted = utils.DeleteExecutionsPreviousObjectsUnmergedData(uxCurrentPreviousID.Value, uxPreviousObjectID.Value)

        ' On success the form goes back to add mode, because the deleted row can no longer be
        ' edited.
        If isDeleted Then
            resetButtons(True)
            resetDefaultValues()
            GridDataBind()
            WriteInfoMessage(Resources.GlobalResources.Record_Deleted_successfully)
        Else
            WriteInfoMessage(Resources.GlobalResources.Record_not_Deleted_successfully)

        End If

    End Sub

    ''' <summary>
    ''' Runs only for an authorised user whose actiune is "modifica".
    ''' </summary>
    Protected Sub uxbtnModify_Click(ByVal sender As Object, ByVal e As EventArgs) Handles uxbtnModify.Click
        If Not security_user_is_authorised Then
            Exit Sub
        Else
            If actiune <> "modifica" Then
                Exit Sub
            End If
        End If


        Dim isModified As Boolean = False
        If ValidateGui() Then
            isModified = utils.SaveModifyExecutionsPreviousObjectsUnmergedData(uxCurrentPreviousID.Value, uxtxtFapte.Text, uxPreviousObjectID.Value, _
                                                   uxtxtPedeapsa1.Text, uxtxtPedeapsa2.Text, uxtxtPedeapsa3.Text,
                                                      utils.GetMoneyValueAsDecimal(uxtxtPedeapsa4.Text, Nothing), uxddlCurrency.SelectedValue, uxddlslctField.SelectedValue, "1")

        End If

        If isModified Then
            ' Edit mode and the form values stay in place after a successful update, so the same
            ' row can be changed again.
            resetButtons(False) 'sa nu capaceasca la modificare stergerea, fiindca nu are current record selected
            GridDataBind()
            WriteInfoMessage(Resources.GlobalResources.Records_Modified_successfully)
        Else
            WriteInfoMessage(Resources.GlobalResources.Records_Not_Modified_successfully)
        End If

    End Sub


    ''' <summary>
    ''' Queries with a parameter built from the hidden parent id. When that id is empty, the grid
    ''' keeps whatever it already shows.
    ''' </summary>
    Private Sub GridDataBind()

        selectCommand = "SELECT id,Fapte,PreviousObjectID,PunishmentInchisoare_Years," _
                 & "PunishmentInchisoare_Months,PunishmentInchisoare_Days," _
                 & "PunishmentAmendaPenal_Value,PunishmentAmendaPenal_Currency,ActiuneDeEfectuat,IsMerged" _
                 & " FROM v_Executions_Penal_PreviousObjectsUnmerged where PreviousObjectID=@PreviousObjectID"


        If Not String.IsNullOrEmpty(uxPreviousObjectID.Value) Then

            CourtsGridView1.DataSource = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, selectCommand, _
                                                                  New SqlParameter("@PreviousObjectID", uxPreviousObjectID.Value))
            CourtsGridView1.DataBind()
        End If
    End Sub


    ''' <summary>
    ''' All four checks run even after one fails, so each bad field is reported in a single pass.
    ''' The method returns Result as it stands after the last check.
    ''' </summary>
    Private Function ValidateGui() As Boolean
        Dim Result As Boolean = True
        If String.IsNullOrEmpty(uxtxtFapte.Text) Then

            utils.AddGuiValidationError(Result, uxtxtFaptelbl, "Fapte is mandatory")

        End If

        If Not (utils.IsValidPeriodValue(uxtxtPedeapsa1.Text)) Then
            utils.AddGuiValidationError(Result, uxtxtPedeapsa1LBL, "Invalid value for Ani")
        End If

        If Not (utils.IsValidPeriodValue(uxtxtPedeapsa2.Text)) Then
            utils.AddGuiValidationError(Result, uxtxtPedeapsa2LBL, "Invalid value for Luni")

        End If
        If Not (utils.IsValidPeriodValue(uxtxtPedeapsa3.Text)) Then
            utils.AddGuiValidationError(Result, uxtxtPedeapsa3LBL, "Invalid value for Zile")

        End If

        Return Result


    End Function


    ''' <summary>
    ''' True gives add mode, where only Save is visible. False gives edit mode, where Save is hidden
    ''' and Clear, Delete and Modify are shown.
    ''' </summary>
    Private Sub resetButtons(ByVal btnadd As Boolean)

        If btnadd Then

            uxbtnClearForm.Visible = False
            uxbtnDelete.Visible = False
            uxbtnModify.Visible = False
        Else

            uxbtnClearForm.Visible = True
            uxbtnDelete.Visible = True
            uxbtnModify.Visible = True

        End If

        uxbtnSave.Visible = btnadd

    End Sub

    Private Sub resetDefaultValues()


        ' SelectedIndex -1 clears the selection in both dropdowns.
        uxddlCurrency.SelectedIndex = -1
        uxddlslctField.SelectedIndex = -1

        uxtxtFapte.Text = ""
        uxtxtPedeapsa1.Text = ""
        uxtxtPedeapsa2.Text = ""
        uxtxtPedeapsa3.Text = ""
        uxtxtPedeapsa4.Text = ""

    End Sub


    ''' <summary>
    ''' Loads the row named by uxCurrentPreviousID into the form. Nothing happens when that id is
    ''' empty.
    ''' </summary>
    Private Sub RetrieveDBValues()


        If Not String.IsNullOrEmpty(uxCurrentPreviousID.Value) Then
            Try

                Dim cls As New CSQL_sql(DirectCast(Me, PageBase))

                ' Long.Parse accepts only numeric text before it is joined into the SQL. Text such
                ' as "12a" throws, and the Catch reports it.
                selectCommand = "SELECT id,Fapte,PreviousObjectID,PunishmentInchisoare_Years," _
                  & "PunishmentInchisoare_Months,PunishmentInchisoare_Days," _
                  & "PunishmentAmendaPenal_Value,PunishmentAmendaPenal_Currency,ActiuneDeEfectuat,IsMerged" _
                  & " FROM v_Executions_Penal_PreviousObjectsUnmerged where ID=" & Long.Parse(uxCurrentPreviousID.Value).ToString()

                cls.Open(selectCommand)

                If Not cls.EOF Then

                    uxtxtFapte.Text = cls.DaAsString("Fapte")

                    uxtxtPedeapsa1.Text = cls.DaAsString("PunishmentInchisoare_Years")
                    uxtxtPedeapsa2.Text = cls.DaAsString("PunishmentInchisoare_Months")
                    uxtxtPedeapsa3.Text = cls.DaAsString("PunishmentInchisoare_Days")
                    uxtxtPedeapsa4.Text = cls.DaAsString("PunishmentAmendaPenal_Value")
                    ' A stored currency of 0 selects value 1 instead of leaving the dropdown
                    ' unset.
                    If cls.DaAsInt("PunishmentAmendaPenal_Currency") = 0 Then
                        uxddlCurrency.SelectedValue = 1
                    Else
                        uxddlCurrency.SelectedValue = cls.DaAsInt("PunishmentAmendaPenal_Currency")


                    End If


                    ' Convert.ToString turns a database null into "", so a null action also
                    ' selects value 1.
                    If Not Convert.ToString(cls.Da("ActiuneDeEfectuat")).Equals("") Then
                        uxddlslctField.SelectedValue = Convert.ToString(cls.Da("ActiuneDeEfectuat"))
                    Else
                        uxddlslctField.SelectedValue = 1
                    End If


                End If

                resetButtons(False)  'Modificare

            Catch ex As Exception
                ' Reports both the VB Err number and the exception message.
                WriteErrorMessage("Error Number: " & Err.Number & " - " & ex.Message)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Only LinkButton commands are handled. The row id is read from the hidden field in the link's
    ''' parent container.
    ''' </summary>
    Protected Sub CourtsGridView1_RowCommand(ByVal sender As Object, ByVal e As GridViewCommandEventArgs) Handles CourtsGridView1.RowCommand
        If (TypeOf e.CommandSource Is LinkButton) Then
            Dim lnk As LinkButton = CType(e.CommandSource, LinkButton)

            Dim uxGridCurrentObjectValue As HiddenField = DirectCast(lnk.Parent.FindControl("uxGridCurrentObjectValue"), HiddenField)
            If uxGridCurrentObjectValue Is Nothing Then
                Exit Sub
            End If
            Dim SelectedID As Long = Utilities.GetValueAsLong(uxGridCurrentObjectValue.Value)
            ' A value that GetValueAsLong returns as zero or negative loads nothing, so the form
            ' and the buttons stay as they were.
            If SelectedID > 0 Then
                uxCurrentPreviousID.Value = SelectedID
                RetrieveDBValues()
                GridDataBind()
            End If

        End If
    End Sub


    ''' <summary>
    ''' Page changes and sorting both just rerun the parameterised query and show any error as a
    ''' message.
    ''' </summary>
    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging

        Try
            GridDataBind()

        Catch ex As Exception
            WriteErrorMessage(ex.Message)
        End Try

    End Sub

    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles CourtsGridView1.Sorting

        Try
            GridDataBind()

        Catch ex As Exception
            WriteErrorMessage(ex.Message)
        End Try

    End Sub


    Protected Sub uxReturnBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles uxReturnBtn.Click
        ' Returns to the parent list, passing the execution and previous-object ids saved on first
        ' load.
        Response.Redirect("~/Executions_PreviousObjects.aspx?id_execution=" & uxExecutionID.Value & "&id=" & uxPreviousObjectID.Value)
    End Sub

End Class
