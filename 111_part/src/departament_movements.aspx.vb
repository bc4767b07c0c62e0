' Records the move of a dossier from one department to another and shows that dossier's movement
' history. Page_Load resolves the dossier id through CNrDosar on every request and fills the title
' and the national-number label. Only on the first load does it fill the department list, default
' the date and bind the log grid. The add button's handler validates the input, calls the
' MoveDossierToAnotherDepartment stored procedure and then redirects. The grid's paging and
' sorting handlers rebind through GridDatabind, which filters the log by the id_dosar that
' Page_Load set.
Imports EcrisControl
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports Resources

Partial Class DepartamentMovements
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    Private _numar_national As String = String.Empty

    ''' <summary>
    ''' Shadows the base property so callers get the context profile already cast to DefaultProfile.
    ''' </summary>
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(MyBase.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Shadows the base property so callers get the application instance already cast to the site's
    ''' global_asax type.
    ''' </summary>
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(MyBase.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Runs on every request, postbacks included, so labels and messages from the previous
            ' round trip are cleared before any handler sets new ones.
            ResetLabels(Me)
            WcMessagePlaceholder1.ClearMessage()

            ' The client script disables the button and clears the message area. It then fires the
            ' postback itself, because a disabled button would not post back on its own.
            btnAdauga.Attributes.Add("OnClick", "javascript:" + btnAdauga.ClientID + ".disabled=true; " + WcMessagePlaceholder1.ClientID + "_divSystemMessages.innerText = ''; " + Page.ClientScript.GetPostBackEventReference(btnAdauga, "") + ";")

            ' id_dosar is set here on every request. Both the click handler and GridDatabind
            ' depend on this having run first.
            Nr = New CNrDosar(Me)
            id_dosar = Nr.OutParam
            litTitle.Text = Nr.GetLink(GlobalResources.General_Department_Movements.ToString)
            lblNumarNational.Text = GetDossieById(CLng(id_dosar)).Numar_national

            ' On postback the list, date and grid keep their state from view state, so they are
            ' not rebound.
            If (Page.IsPostBack) Then
                Exit Sub
            End If

            WcComboDepartaments.AddDefaultItem = True
            WcComboDepartaments.BindWithSql("select id_departament, nume from v_departament", Nothing)

            WcDate.dDate = Now
            GridDatabind()

        Catch ex As Exception
            WcMessagePlaceholder1.ErrorMessage = ex.Message
        End Try
    End Sub


    Protected Sub btnAdauga_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAdauga.Click

        ' The selected target is compared with id_departament, which later becomes the source
        ' department. Moving a dossier to its own department is rejected.
        If id_departament = WcComboDepartaments.combo.SelectedValue Then
            WcMessagePlaceholder1.ErrorMessage = GlobalResources.Please_choose_proper_target_department
            Exit Sub
        End If

        If Not WcDate.HasValue Then
            WcMessagePlaceholder1.ErrorMessage = GlobalResources.Please_choose_a_proper_date
            WcMessagePlaceholder1.ErrorLabel = lblDate
            Exit Sub
        End If

        ' A selected value of "0" counts as no department chosen.
        If WcComboDepartaments.combo.SelectedValue = "0" Then
            WcMessagePlaceholder1.ErrorMessage = GlobalResources.Please_choose_proper_target_department
            WcMessagePlaceholder1.ErrorLabel = lblDepartaments
            Exit Sub
        End If

        Dim _numar_national As String = lblNumarNational.Text
        Dim obj As Object
        ' Looks up the dossier id again from the national number shown in the label. Single quotes
        ' are doubled so the number can sit inside the SQL literal.
        obj = GetSomethingFromSomething("id_dosar", "v_dosar", "numar_national = '" & lblNumarNational.Text.Replace("'", "''") & "'")
        If obj IsNot DBNull.Value Then
            id_dosar = Convert.ToString(obj)

        Else
            WcMessagePlaceholder1.ErrorMessage = GlobalResources.Dosar_does_not_exist
            Exit Sub
        End If

        ' The @numar_national parameter is declared as VarChar 25, so longer numbers are stopped
        ' here before the call.
        If (lblNumarNational.Text.Length > 24) Then
            WcMessagePlaceholder1.ErrorMessage = "Numărul dosarului versionat depăşeşte numărul de caractere permis."
            Exit Sub
        End If

        ' obj still holds the id_dosar found above, and it is concatenated into the filter. A
        ' non-null, nonzero TransferStatusID blocks the move.
        obj = GetSomethingFromSomething("TransferStatusID", "Dosar", "id_dosar=" & obj)
        If obj IsNot DBNull.Value AndAlso CInt(obj) <> 0 Then
            WcMessagePlaceholder1.ErrorMessage = "Dosarul a fost transferat, mutarea nu este permisă."
            Exit Sub
        End If

        Dim id_osar As Long = id_dosar
        Dim numar_national As String = _numar_national
        Dim data As Date = WcDate.dDate
        Dim id_departamentSource As Integer = Convert.ToInt32(id_departament)
        Dim id_departamentDestination As Integer = Convert.ToInt32(WcComboDepartaments.combo.SelectedValue)
        Dim idInstitutie As Integer = id_institutie
        Dim note As String = txtNote.Text

        Dim params(9) As SqlParameter
        ' Slot 0 receives the procedure's return code. Slot 4 is InputOutput, so the procedure can
        ' send back a destination. Slot 9 receives the new movement id.
        params(0) = New SqlParameter("@return_value", SqlDbType.Int, 4, ParameterDirection.ReturnValue, False, 0, 0, String.Empty, DataRowVersion.Default, 0)
        params(1) = New SqlParameter("@id_dosar", SqlDbType.BigInt)
        params(2) = New SqlParameter("@numar_national", SqlDbType.VarChar, 25)
        params(3) = New SqlParameter("@id_departament_sursa", SqlDbType.Int, 4)
        params(4) = New SqlParameter("@id_departament_destinatie", SqlDbType.Int, 4, ParameterDirection.InputOutput, False, 0, 0, String.Empty, DataRowVersion.Default, id_departamentDestination)
        params(5) = New SqlParameter("@id_institutie", SqlDbType.Int, 4)
        params(6) = New SqlParameter("@data", SqlDbType.SmallDateTime)
        params(7) = New SqlParameter("@note", SqlDbType.VarChar, 2000)
        params(8) = New SqlParameter("@userId", SqlDbType.Int, 4)
        params(9) = New SqlParameter("@id_department_movement", SqlDbType.BigInt, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)

        params(1).Value = id_osar
        params(2).Value = numar_national
        params(3).Value = id_departamentSource
        params(4).Value = id_departamentDestination
        params(5).Value = idInstitutie
        params(6).Value = data
        params(7).Value = note
        params(8).Value = CInt(Session.Item("id_user").ToString())

        Try
            SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "MoveDossierToAnotherDepartment", params)
        Catch ex As Exception
            WcMessagePlaceholder1.ErrorMessage = ex.Message
            Exit Sub
        End Try

        ' A return code of 0 means success. Any other value is shown in the error message.
        Dim ret_value As Integer = Integer.Parse(params(0).Value)

        If ret_value <> 0 Then
            WcMessagePlaceholder1.ErrorMessage = "Eroare la inserarea datelor (" + ret_value.ToString + ")"
        Else
            ' The name lookup below uses the destination returned by the procedure, not the value
            ' that was sent.
            id_departamentDestination = params(4).Value
        End If

        Dim id_movement As Long = params(9).Value

        Dim department_destination_name As Object = GetSomethingFromSomething("nume", "v_departament", "id_departament = " & id_departamentDestination)

        If department_destination_name IsNot DBNull.Value Then
            WcMessagePlaceholder1.SuccesfulMessage = "Dosarul:" & numar_national & "  a fost mutat la departamentul '" & Convert.ToString(department_destination_name) & "'"
        End If
        lblNumarNational.Text = ""

        Response.Redirect("dosar_movements.aspx")

    End Sub

    Private Sub GridDatabind()

        ' The id is formatted with the invariant culture, so the number enters the filter string
        ' without culture-specific formatting, for example 12345 stays "12345".
        CourtsGridView1.DataSource = GetDepartmentMovementLog(ConnectionString, "id_dosar = " & CLng(id_dosar).ToString(System.Globalization.CultureInfo.InvariantCulture))
        CourtsGridView1.DataBind()
    End Sub

    ''' <summary>
    ''' Rebinds the log with the same dossier filter as the first load.
    ''' </summary>
    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
        Try
            GridDatabind()
        Catch ex As Exception
            WcMessagePlaceholder1.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds the log with the same dossier filter as the first load.
    ''' </summary>
    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles CourtsGridView1.Sorting
        Try
            GridDatabind()
        Catch ex As Exception
            WcMessagePlaceholder1.ErrorMessage = ex.Message
        End Try
    End Sub
End Class
