' Shows a grid of reset data for a given number of days ahead and lets the user calculate or apply
' a reset for one chosen complet through stored procedures. Each load checks security, reads the
' request parameters, binds the grid, and then runs at most one action selected by actiune. Both
' actions send the complet id, the days in advance and the days, and read back the dosare text and
' a date. The results are written into the phRezultat placeholder, along with a hidden
' numar_ZileCalcul field that the next request reads back as the days in advance.
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.UI.WebControls

Imports System.Web
Imports System.Web.UI
Imports EcrisControl
Imports ECRIS.Court.Controls

Partial Class reset_data_complet
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' GridDatabind uses the Get procedure, ActionView uses Calculate and ActionModify uses Update.
    ''' </summary>
    Private Const Page_STORED_PROCEDURE As String = "ResetCompletData_Get"
    Private Const Calculate_STORED_PROCEDURE As String = "ResetCompletData_Calculate"
    Private Const Modify_STORED_PROCEDURE As String = "ResetCompletData_Update"

    Public ReadOnly MANDATORY_FIELD_CSSCLASS_ERROR As String = "MandatoryMissing"
    Public ReadOnly MANDATORY_FIELD_CSSCLASS As String = "Mandatory"
    Public ReadOnly NUMAR_ZILE_AVANS_ERROR As String = "Număr zile avans trebuie sa fie un număr si se completează obligatoriu"
    Public ReadOnly NUMAR_ZILE_ERROR As String = "Număr zile trebuie sa fie un număr si se completează obligatoriu"
    Public ReadOnly CHOOSE_COMPLET_ERROR As String = "Alegeti un complet pentru care sa vizualizati modificarea informatiilor"


    ''' <summary>
    ''' These values are compared against the actiune request parameter, so each must match what the
    ''' form posts.
    ''' </summary>
    Public ReadOnly ACTION_VIEW As String = "calculeaza"
    Public ReadOnly ACTION_MODIFY As String = "modifica"
    Public ReadOnly ACTION_SEARCH As String = "cauta" 'valid for grid search

    ''' <summary>
    ''' A fresh command object is built in each action that runs.
    ''' </summary>
    Protected cmd_sql As CStoredProcSQL
    Protected nume As Object
    ''' <summary>
    ''' This value comes from the hidden field rendered on the previous response, not from the
    ''' textbox of the current request.
    ''' </summary>
    Protected numar_zileCalcul As String
    Protected dosare As String
    Protected data_disponibil As Object
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The security check of the page and its action, as the lost markup made it.
        libSecurity_load()
        libSecurity_check()
        actiune = GetParamValue("actiune")
        nume = GetParamValue("nume")
        numar_zileCalcul = GetParamValue("numar_ZileCalcul")
        ' A missing complet becomes "0", which both actions treat as no selection.
        id_complet = GetParamValue("id_complet")
        dosare = Utilities.GetHtmlEncodeString(GetParamValue("dosare"))

        If id_complet = "" Then
            id_complet = "0"
        End If
        If numar_zileAvans.Text = "" Then
            ' The integer 100 is converted to the string "100", so the grid can bind even on the
            ' first request.
            numar_zileAvans.Text = 100
        End If

        Try
            ' The grid is bound before the actions because binding resets the label classes, and
            ' the actions' validation error classes must be set after that to survive.
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try

        ' What the lost markup ran and wrote: the action asked for, the days ahead it takes and its
        ' result.
        ActionView()
        ActionModify()
        ' The dosare text is HTML-encoded before it is stored, so it is written here without
        ' further encoding.
        FindControl("phRezultat").SetRenderMethodDelegate(Sub(w, c) w.Write("<input type=""hidden"" name=""numar_ZileCalcul"" value=""" & Inloc(numar_zileAvans.Text) &
            """ /><p>Data disponibilă: " & Inloc(data_disponibil) & "</p><p>Dosare: " & dosare & "</p>"))
    End Sub

#Region " Grid Events"

    Protected Sub gvSearchResults_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

#End Region

    Private Sub GridDatabind()
        If (ValidateSearchControls()) Then

            Dim arParams(0) As SqlParameter
            arParams(0) = New SqlParameter("@numDays", SqlDbType.Int, 4)
            arParams(0).Value = numar_zileAvans.Text

            Dim ds As New Data.DataSet("RegistryDataSet")

            ' The result lands in a table named "ds" inside the dataset, which then becomes the
            ' grid's source.
            Microsoft.ApplicationBlocks.Data.SqlHelper.FillDataset(ConnectionString, CommandType.StoredProcedure, Page_STORED_PROCEDURE, ds, New String() {"ds"}, arParams)

            gvSearchResults.DataSource = ds

            gvSearchResults.DataBind()

            ' The widths add up to 100 percent, and these lines expect the grid to define at least
            ' four columns.
            gvSearchResults.Columns(0).ItemStyle.Width = Unit.Percentage(20)
            gvSearchResults.Columns(1).ItemStyle.Width = Unit.Percentage(20)
            gvSearchResults.Columns(2).ItemStyle.Width = Unit.Percentage(20)
            gvSearchResults.Columns(3).ItemStyle.Width = Unit.Percentage(40)
            SetDefaultClass()
        End If

    End Sub

    Protected Sub gvSearchResults_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub
#Region " Validation "
    Private Function ValidateSearchControls() As Boolean
        Dim ok As Boolean = True
        Dim nr As Integer

        ' For example, "abc" fails the parse, "250" fails the range check and "200" passes, since
        ' only values above 200 are rejected.
        If String.IsNullOrEmpty(numar_zileAvans.Text) OrElse Not Integer.TryParse(numar_zileAvans.Text, nr) Then
            AddGuiValidationError(ok, numar_zileAvansLabel, NUMAR_ZILE_AVANS_ERROR)
        ElseIf nr > 200 Then
            AddGuiValidationError(ok, numar_zileAvansLabel, "Numar de zile avans trebuie sa fie mai mic decat 200")
        End If
        Return ok

    End Function

    Private Function ValidateDetailsControls() As Boolean
        Dim ok As Boolean = True
        Dim nr As Integer

        If String.IsNullOrEmpty(numar_zile.Text) OrElse Not Integer.TryParse(numar_zile.Text, nr) Then
            AddGuiValidationError(ok, numar_zileLabel, NUMAR_ZILE_ERROR)
        ElseIf nr > 20 Then
            AddGuiValidationError(ok, numar_zileLabel, "Numar de zile trebuie sa fie mai mic decat 20")
        End If
        Return ok
    End Function

    Private Function ValidateControls() As Boolean

        Dim ok As Boolean

        ' And, not AndAlso, makes both validations run, so both labels get marked when both fields
        ' are wrong.
        ok = ValidateDetailsControls() And ValidateSearchControls()

        Return ok

    End Function

    ''' <summary>
    ''' Each call replaces the warning message, so when several fields fail only the last message is
    ''' shown, while every failing label keeps the error class.
    ''' </summary>
    Public Sub AddGuiValidationError(ByRef succeded As Boolean, ByRef cntLabel As Label, ByVal message As String)
        cntLabel.CssClass = MANDATORY_FIELD_CSSCLASS_ERROR
        If Not Me Is Nothing Then
            eroare_nr = 1
            mpMessage.WarningMessage = message
        End If
        succeded = False
    End Sub

    Private Sub SetDefaultClass()

        ' Both labels are reset even when only the advance-days field was validated.
        numar_zileLabel.CssClass = MANDATORY_FIELD_CSSCLASS
        numar_zileAvansLabel.CssClass = MANDATORY_FIELD_CSSCLASS

    End Sub
#End Region

#Region " Action"

    Protected Sub ActionView()

        If actiune = ACTION_VIEW Then

            ' The chosen complet is checked before validation, so an unselected complet shows only
            ' this error.
            If id_complet = "0" Then
                mpMessage.ErrorMessage = CHOOSE_COMPLET_ERROR
            Else

                If (ValidateControls()) Then
                    Try

                        cmd_sql = New CStoredProcSQL(Me.Page)
                        cmd_sql.ProcedureName = Calculate_STORED_PROCEDURE

                        cmd_sql.AddInt("completId", id_complet)
                        cmd_sql.AddInt("daysInAdvance", numar_zileCalcul)
                        cmd_sql.AddInt("days", numar_zile.Text)
                        ' The procedure fills both output parameters, with up to 2000 and 20
                        ' characters respectively.
                        cmd_sql.AddVarcharOut("dosare", 2000)
                        cmd_sql.AddVarcharOut("data_disponibil", 20)


                        cmd_sql.Run()
                        mpMessage.SuccesfulMessage = "Calcul efectuat"
                        ' The output is encoded here because Page_Load writes dosare straight into
                        ' the page.
                        dosare = Utilities.GetHtmlEncodeString(cmd_sql.Param("dosare"))
                        data_disponibil = cmd_sql.Param("data_disponibil")

                        SetDefaultClass()

                    Catch ex As Exception

                        mpMessage.ErrorMessage = ex.Message

                    End Try

                End If

            End If

        End If


    End Sub

    Protected Sub ActionModify()
        If actiune = ACTION_MODIFY Then
            If id_complet = "0" Then
                mpMessage.ErrorMessage = CHOOSE_COMPLET_ERROR
            Else

                If (ValidateControls()) Then
                    Try

                        cmd_sql = New CStoredProcSQL(Me.Page)
                        cmd_sql.ProcedureName = Modify_STORED_PROCEDURE

                        cmd_sql.AddInt("completId", id_complet)
                        cmd_sql.AddInt("daysInAdvance", numar_zileCalcul)
                        cmd_sql.AddInt("days", numar_zile.Text)
                        cmd_sql.AddVarcharOut("dosare", 2000)
                        cmd_sql.AddVarcharOut("data_disponibil", 20)

                        cmd_sql.Run()
                        mpMessage.SuccesfulMessage = "Calcul efectuat"
                        dosare = Utilities.GetHtmlEncodeString(cmd_sql.Param("dosare"))
                        data_disponibil = cmd_sql.Param("data_disponibil")
                        ' The grid is rebound after the update so it reflects the modified data,
                        ' and this also resets the label classes.
                        GridDatabind()

                    Catch ex As Exception

                        mpMessage.ErrorMessage = ex.Message

                    End Try

                End If
            End If

        End If
    End Sub

#End Region

End Class
