' Maintains the list of excluded distribution days through one form that doubles as a search
' filter and an edit area. The date picker and reason box feed GridDataBind as optional filters,
' and also feed ReadControlValues when a record is saved. Picking a row's date link loads that
' record into the form and shows Modify and Delete. Each add, modify or delete clears the form
' before rebinding, so the grid then lists without filters. The hidden field hfID holds the
' selected record's key between postbacks.
Option Explicit On
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities


Partial Class AdminExcludedDistributionDays
    Inherits PageBase

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The administration's check and log of the request, as its lost markup made them.
        str_date = GetDataAsStringForLogInfo() : LoadAdminSecurity() : CheckAdminSecurity()
        Try


            ' The user id and the first grid load happen only on the first request. A missing
            ' id_user session entry makes ToString throw, and the Catch then shows that error in
            ' mpMessage.
            If Not Page.IsPostBack = True Then

                hfPersonalID.Value = Session("id_user").ToString()
                GridDataBind()

            End If

        Catch exc As Exception
            mpMessage.ErrorMessage = exc.Message
        End Try
    End Sub

    Protected Sub lbDate_Command(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        Dim cbEdd As New ExcludedDistributionDaysController
        ' -------------------------------------------
        ' 1.- Captura de la clau de la taula
        '-------------------------------------------
        Dim edd As New ExcludedDistributionDays
        ' CommandArgument carries the row's numeric key, which CInt converts before the lookup.
        edd = cbEdd.GetByID(CInt(e.CommandArgument))

        ' When no record matches, the form is left unchanged and Modify and Delete stay hidden.
        If Not edd Is Nothing Then
            WriteControlValues(edd)
            btnModify.Visible = True
            btnDelete.Visible = True
        End If
    End Sub

    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        Try
            GridDataBind()
            ' A search leaves no record selected, so edit actions are hidden, while Reset is shown
            ' so the filters can be cleared.
            btnModify.Visible = False
            btnDelete.Visible = False
            btnReset.Visible = True
        Catch exc As Exception
            mpMessage.ErrorMessage = exc.Message
        End Try
    End Sub

    Protected Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If IsFormValid() Then
            Dim cbEdd As New ExcludedDistributionDaysController
            Dim edd As ExcludedDistributionDays = ReadControlValues()
            Try
                cbEdd.Insert(edd)
                ' The form is cleared before rebinding because its fields are the grid's filters;
                ' otherwise the grid would show only the new day.
                ResetForm()
                mpMessage.SuccesfulMessage = Resources.GlobalResources.Insert_succeded
                GridDataBind()

            Catch exc As Exception
                mpMessage.ErrorMessage = exc.Message
            End Try
        End If
    End Sub

    Protected Sub btnModify_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnModify.Click
        If IsFormValid() Then
            Dim cbEdd As New ExcludedDistributionDaysController
            Dim edd As ExcludedDistributionDays = ReadControlValues()
            Try
                cbEdd.Update(edd)
                ResetForm()
                mpMessage.SuccesfulMessage = Resources.GlobalResources.Modification_succeded
                GridDataBind()
            Catch exc As Exception
                mpMessage.ErrorMessage = exc.Message
            End Try
        End If
    End Sub

    Protected Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim cbEdd As New ExcludedDistributionDaysController
        ' Deletion skips IsFormValid and relies on the key that lbDate_Command wrote into hfID.
        Dim edd As ExcludedDistributionDays = ReadControlValues()
        Try
            cbEdd.Delete(edd)
            ResetForm()
            mpMessage.SuccesfulMessage = Resources.GlobalResources.Deletion_succeded
            GridDataBind()
        Catch exc As Exception
            mpMessage.ErrorMessage = exc.Message
        End Try
    End Sub

    ''' <summary>
    ''' Clearing the fields first makes the following bind unfiltered.
    ''' </summary>
    Protected Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ResetForm()

        Try
            GridDataBind()
        Catch exc As Exception
            mpMessage.ErrorMessage = exc.Message
        End Try
    End Sub

    Protected Sub gvExcludedDistributionDays_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            GridDataBind()
        Catch exc As Exception
            mpMessage.ErrorMessage = exc.Message
        End Try
    End Sub

    Protected Sub gvExcludedDistributionDays_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            GridDataBind()
        Catch exc As Exception
            mpMessage.ErrorMessage = exc.Message
        End Try
    End Sub

    Private Sub ResetForm()
        hfID.Value = String.Empty
        dpDate.sDate = String.Empty
        txaReason.Text = String.Empty
        btnModify.Visible = False
        btnDelete.Visible = False
        btnReset.Visible = False
    End Sub

    Private Sub GridDataBind()
        Dim cbEdd As New ExcludedDistributionDaysController
        ' A filter is passed as Nothing when the date is invalid or empty, or when the reason is
        ' empty.
        Dim ds As DataSet = cbEdd.GetDataset(Nothing, _
                                             IIf(dpDate.isValid AndAlso dpDate.isEmpty = False, dpDate.dDate, Nothing), _
                                             IIf(String.IsNullOrEmpty(txaReason.Text), Nothing, txaReason.Text))
        gvExcludedDistributionDays.DataSource = ds

        ' The bound DataSet is also kept in session under dataSetExport, so it outlives this
        ' request.
        Session("dataSetExport") = ds
        gvExcludedDistributionDays.DataBind()
    End Sub

    Private Function ReadControlValues() As ExcludedDistributionDays
        Dim edd As New ExcludedDistributionDays
        ' An empty hfID leaves id at its default, which is the case for a new record. For example,
        ' hfID "42" gives id 42 for Update or Delete.
        If Not hfID.Value = String.Empty Then
            edd.id = CInt(hfID.Value)
        End If

        edd.ExcludedDay = dpDate.dDate
        edd.Reason = txaReason.Text

        Return edd
    End Function

    Private Sub WriteControlValues(ByVal edd As ExcludedDistributionDays)
        hfID.Value = CStr(edd.id)
        dpDate.dDate = edd.ExcludedDay
        txaReason.Text = edd.Reason
    End Sub

    Private Function IsFormValid() As Boolean
        Dim bl_valid As Boolean = True
        Dim ls_message As String = String.Empty

        ' The date must be both valid and non-empty.
        If dpDate.isValid = False OrElse dpDate.isEmpty = True Then
            ls_message = Resources.GlobalResources.Date_is_not_valid
            bl_valid = False
        End If

        ' The reason must be 1 to 200 characters long. For example, 0 or 201 characters fails,
        ' while 200 passes.
        If txaReason.Text.Length = 0 OrElse txaReason.Text.Length > 200 Then
            ls_message += Resources.GlobalResources.Reason_length_must_be_1_200_characters
            bl_valid = False
        End If

        ' When both checks fail, the two resource messages are joined with no separator between
        ' them.
        If Not bl_valid Then mpMessage.ErrorMessage = ls_message

        Return bl_valid
    End Function

End Class
