' Shows the e-mail sending history of one dossier document as a master grid of sendings, with a
' detail grid listing the recipients of the selected sending. OnInit builds one GridBinder per
' grid, and each binder calls back for a GridState (SQL text plus key column) and for binding. The
' master query is filtered by the id_dosar and id_document request parameters and an optional
' calendar day, while the detail query is filtered by id_mail. Only the SelectMail row command
' sets id_mail; searching, paging and sorting reset it to -1, so the detail grid always follows
' the master's current selection.
Imports System.Web.UI.WebControls

Public Class dosar_istoric_mail
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    Protected myTitle As CNrDosar
    Protected sDate As CEditDate
    Protected WithEvents hnd_id_dosar As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hnd_id_document As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents WcMessagePlaceholder1 As _controls_wcMessagePlaceholder
    Protected WithEvents btnSearch As System.Web.UI.WebControls.Button
    Protected WithEvents grdMail As EcrisControl.NewCourtGridView
    Protected WithEvents grdDetail As EcrisControl.NewCourtGridView
    Protected WithEvents phCampuri As System.Web.UI.WebControls.PlaceHolder
    Protected gb As EcrisControl.GridBinder
    Protected gbDetail As EcrisControl.GridBinder
    Private components As System.ComponentModel.Container
    Private componentsDetail As System.ComponentModel.Container


    Private id_document As Long
    ''' <summary>
    ''' Id of the selected sending, where -1 means none. As a page field it starts at -1 on every
    ''' request, so each change is followed by re-filtering the detail grid.
    ''' </summary>
    Private id_mail As Integer = -1

    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Me.Context.Profile
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Me.Context.ApplicationInstance
        End Get
    End Property

    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        components = New System.ComponentModel.Container
        gb = New EcrisControl.GridBinder(components)
        gb.Grid = grdMail
        gb.Page = Me
        ' The key is the code-behind class name (the base of the runtime page class) plus the grid
        ' ID, so each grid's saved state stays separate.
        gb.SessionKey = Me.GetType().BaseType().ToString() + "_" + grdMail.ID
        gb.FilterButton = btnSearch
        AddHandler gb.NewGridData, AddressOf GetNewMailGridData
        AddHandler gb.OnGridBind, AddressOf OnGridBind

        gbDetail = New EcrisControl.GridBinder(components)
        gbDetail.Grid = grdDetail
        gbDetail.Page = Me
        gbDetail.SessionKey = Me.GetType().BaseType().ToString() + "_" + grdDetail.ID
        AddHandler gbDetail.NewGridData, AddressOf GetNewDetailGridData
        AddHandler gbDetail.OnGridBind, AddressOf OnDetailGridBind

        Me.sDate = New CEditDate(CType(Me.Page, PageBase))
        myTitle = New CNrDosar(CType(Page, PageBase))
        MyBase.OnInit(e)
    End Sub
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        id_dosar = GetParamValue("id_dosar")
        id_document = GetParamValue("id_document")

        Me.hnd_id_dosar.Value = id_dosar
        Me.hnd_id_document.Value = id_document

        myTitle.InitParam2()
        WcMessagePlaceholder1.ClearMessage()
        sDate.ReadParamValue("dt")
        ' When there is no dt parameter and actiune is non-empty, the date defaults to now, so the
        ' master grid opens on today's sendings.
        If sDate.ToStr() = "" AndAlso Me.actiune.Length > 0 Then
            sDate.InitStr(DateTime.Now.ToString())
        End If
        ' Postpones writing the title and date editor until the placeholder itself renders.
        phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)
    End Sub

    ' The title with the dossier's number and the date filter, as the markup wrote them inline.
    Private Sub ScrieCampuri(ByVal w As HtmlTextWriter, ByVal container As Control)
        myTitle.Link("Istoric e-mail")
        w.Write("Data: ") : sDate.Write("dt")
    End Sub
    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A new search can change which sendings are listed, so the selection is dropped and the
        ' detail grid is re-filtered to id_mailsending = -1.
        id_mail = -1
        gbDetail.ApplyFilter(True)
    End Sub
    Protected Sub grdMail_PageIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Paging or sorting can move the selected sending out of view, so the selection is cleared
        ' exactly as in a search.
        id_mail = -1
        gbDetail.ApplyFilter(True)
    End Sub
    Protected Sub grdMail_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        id_mail = -1
        gbDetail.ApplyFilter(True)
    End Sub
    Protected Sub grdMail_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim DataItem As DataRowView = CType(e.Row.DataItem, DataRowView)
            Dim id_iter As Integer = CInt(DataItem.Row("id_mailsending"))

            ' For example, after SelectMail with argument 42, only the row whose id_mailsending is
            ' 42 is shown in bold.
            If id_iter = id_mail Then
                For Each cell As TableCell In e.Row.Cells
                    ' Setting Text on a cell would replace its child controls, so cells that hold
                    ' controls are bolded through their font instead, while plain cells get their
                    ' text wrapped in <b>.
                    If cell.HasControls() Then cell.Font.Bold = True Else cell.Text = "<b>" & cell.Text & "</b>"
                Next
            End If
        End If
    End Sub
    Protected Function GetNewMailGridData(ByVal sender As Object, ByVal e As EventArgs) As ECRIS.Court.BusinessLogic.Misc.DataFetcher.GridState
        ' Newest sendings come first, and id_mailsending is the key column the binder uses for the
        ' master rows.
        Dim sqlString As String = Me.GetFilterString() & " ORDER BY data_creare DESC"
        Dim keyArray() As String = {"id_mailsending"}
        Dim state As New ECRIS.Court.BusinessLogic.Misc.DataFetcher.GridState(Me.ConnectionString, sqlString, keyArray)
        Return state
    End Function
    Protected Sub OnGridBind(ByVal sender As Object, ByVal source As Object)
        ' Binds only when the binder supplies a source; a Nothing source leaves the grid
        ' unchanged.
        If IsNothing(source) Then
        Else
            gb.Grid.DataBind()
        End If
    End Sub

    Protected Function GetNewDetailGridData(ByVal sender As Object, ByVal e As EventArgs) As ECRIS.Court.BusinessLogic.Misc.DataFetcher.GridState
        Dim sqlString As String = Me.GetDetailFilterString() & " ORDER BY data_trimitere DESC"
        Dim keyArray() As String = {"id_mailsendingdetail"}
        Dim state As New ECRIS.Court.BusinessLogic.Misc.DataFetcher.GridState(Me.ConnectionString, sqlString, keyArray)
        Return state
    End Function
    Protected Sub OnDetailGridBind(ByVal sender As Object, ByVal source As Object)
        If IsNothing(source) Then
        Else
            gbDetail.Grid.DataBind()
        End If
    End Sub


    Private Function GetFilterString() As String
        Dim sqlString As String = "SELECT id_mailsending, id_dosar, id_document, data_creare, utilizator  "
        sqlString += "FROM v_MailSending "
        ' Both ids are appended to the SQL text as numbers, with id_dosar converted through CLng
        ' and id_document already a Long.
        sqlString += "WHERE id_dosar=" & CLng(id_dosar) & " and id_document = " & id_document
        If Not sDate.Is_null AndAlso sDate.IsValid Then
            ' Both sides count whole days from the zero date, so only the calendar day is compared
            ' and the time of day is ignored. Style 104 reads ToStr's dd/mm/yyyy day first (any separator).
            sqlString += " AND datediff(d,data_creare,0) = datediff(d, convert(datetime, '" & sDate.ToStr & "', 104), 0)"
        End If
        Return sqlString
    End Function
    Private Function GetDetailFilterString() As String
        Dim sqlString As String = "SELECT id_mailsendingdetail, id_mailsending, adrese_email, data_trimitere, status, data_raspuns  "
        sqlString += "FROM v_MailSendingDetail "
        ' With no selection the query asks for sending -1, which is the detail state after a
        ' search, paging or sorting.
        sqlString += "WHERE id_mailsending=" & id_mail
        Return sqlString
    End Function

    Protected Sub grdMail_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs)
        If e.CommandName = "SelectMail" Then
            ' CommandArgument carries the sending id. The detail grid is re-filtered to that id,
            ' and the master grid is re-bound so that RowDataBound can bold the chosen row.
            id_mail = CInt(e.CommandArgument)
            gbDetail.ApplyFilter(True)
            gb.Grid.DataBind()
        End If
    End Sub
End Class
