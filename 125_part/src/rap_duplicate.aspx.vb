' Runs the GetDuplicateReport stored procedure over the dataInceput–dataSfarsit range and binds
' the result to CourtsGridView1, keeping the first result table in Session so that sorting can
' re-bind without querying again. For each grid row, a packed DosareSimilare string is split into
' number/id pairs that feed a nested repeater, whose items become links to dosar_detalii.aspx.
' Sort direction is toggled through two ViewState keys.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data

Partial Public Class rap_duplicate
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState


    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        ' The base load runs first, then the rights check, then InitGrid, so the grid is
        ' re-queried on every request, postbacks included.
        MyBase.OnLoad(e)
        ' The rights check its lost markup ran, as the menu's other pages make it.
        libSecurity_load() : libSecurity_check()
        InitGrid()
    End Sub

    Protected Sub TaskGridView_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Dim TaskTable As DataTable = TryCast(Session("TaskTable"), DataTable)

        If Not TaskTable Is Nothing Then

            ' Binding the table binds its DefaultView, so setting the sort here orders the
            ' re-bound rows; without a stored table (no query yet) sorting does nothing.
            TaskTable.DefaultView.Sort = e.SortExpression & " " & GetSortDirection(e.SortExpression)
            CourtsGridView1.DataSource = Session("TaskTable")
            CourtsGridView1.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' First click on a column gives ASC, a second click on that column gives DESC, a third gives
    ''' ASC again because only a stored "ASC" flips; switching to another column restarts at ASC.
    ''' </summary>
    Private Function GetSortDirection(ByVal column As String) As String
        ' By default, set the sort direction to ascending.
        Dim sortDirection As String = "ASC"

        ' Retrieve the last column that was sorted.
        Dim sortExpression As String = TryCast(ViewState("SortExpression"), String)

        If sortExpression IsNot Nothing Then
            ' Check if the same column is being sorted.
            ' Otherwise, the default value can be returned.
            If sortExpression = column Then
                Dim lastDirection As String = TryCast(ViewState("SortDirection"), String)
                If (lastDirection IsNot Nothing) _
                    AndAlso (lastDirection = "ASC") Then

                    sortDirection = "DESC"
                End If
            End If
        End If

        ' Save new values in ViewState.
        ViewState("SortDirection") = sortDirection
        ViewState("SortExpression") = column

        Return sortDirection
    End Function

    Private Sub InitGrid()
        Dim _sql As String = "GetDuplicateReport"
        Dim _sqlParameters(2) As SqlClient.SqlParameter
        ' If either date is missing, the grid is bound empty and any table already in Session is
        ' left in place for sorting.
        If Not dataInceput.HasValue Or Not dataSfarsit.HasValue Then
            CourtsGridView1.DataSource = Nothing
        Else
            _sqlParameters(0) = New SqlParameter("@DataInceput", dataInceput.dDate)
            _sqlParameters(1) = New SqlParameter("@DataSfarsit", dataSfarsit.dDate)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConnectionString, CommandType.StoredProcedure, _sql, _sqlParameters)
            CourtsGridView1.DataSource = ds
            ' Only the first result table is kept for sorting.
            Session("TaskTable") = ds.Tables(0)
        End If
        CourtsGridView1.DataBind()
    End Sub


    Protected Sub gridDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim row As DataRowView = DirectCast(e.Row.DataItem, System.Data.DataRowView)
            Dim DosareSimilareRepeater As Repeater = CType(e.Row.FindControl("DuplicateLinks"), Repeater)
            Dim DosareSimilareDataTable As New DataTable()
            DosareSimilareDataTable.Columns.Add(New DataColumn("IdDosar"))
            DosareSimilareDataTable.Columns.Add(New DataColumn("NrNational"))

            ' Pairs are packed as number@id joined by "&". For "A1@5&B2@7": number "A1", rest
            ' "5&B2@7", id "5", rest "B2@7"; then number "B2", rest "7", no "&" so id "7" and the
            ' loop ends with two rows. An empty string gives an empty repeater.
            Dim drString As String = row("DosareSimilare")
            While Not String.IsNullOrEmpty(drString)

                Dim idDosar As String
                Dim nrNational As String
                nrNational = drString.Substring(0, drString.IndexOf("@"))
                drString = drString.Remove(0, drString.IndexOf("@") + 1)
                If drString.IndexOf("&") > 0 Then
                    idDosar = drString.Substring(0, drString.IndexOf("&"))
                    drString = drString.Remove(0, drString.IndexOf("&") + 1)
                Else
                    idDosar = drString
                    drString = ""
                End If

                Dim NewDosarSimilarRow As DataRow = DosareSimilareDataTable.NewRow()
                NewDosarSimilarRow.Item("IdDosar") = idDosar
                NewDosarSimilarRow.Item("NrNational") = nrNational
                DosareSimilareDataTable.Rows.Add(NewDosarSimilarRow)
            End While
            DosareSimilareRepeater.DataSource = DosareSimilareDataTable
            DosareSimilareRepeater.DataBind()
        End If
    End Sub

    Protected Sub repeaterDataBound(ByVal Sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs)

        ' Only data items carry a DataRowView; header, footer and separator items are skipped.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim DuplicateLink As HyperLink
            DuplicateLink = CType(e.Item.FindControl("DuplicateLink"), HyperLink)
            Dim rowView As DataRowView = DirectCast(e.Item.DataItem, DataRowView)
            DuplicateLink.Text = rowView("NrNational")
            ' The link shows the number and passes the id as the id_dosar query value.
            DuplicateLink.NavigateUrl = String.Format("dosar_detalii.aspx?id_dosar={0}", rowView("IdDosar"))
        End If
    End Sub


End Class
