' Shows the parties of one case in a paged, sortable grid, optionally narrowed by a search term,
' and adds links to each party's addresses and statistics. On every request, Page_Load reads the
' case id, order number, action and search from the request into fields. On first load it restores
' paging and sorting saved in Session, then calls Binding. Binding builds the query and binds the
' grid, and RowDataBound then fills each row. The sorting and paging handlers save grid state
' under keys built from the order number and rebind.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports ECRIS.Court.Entities
Imports ECRIS.Court.BusinessLogic
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Text
Imports EcrisControl
Imports System.Web.UI.WebControls

Partial Public Class pop_dosar_parti
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' These fields are refilled from the request on every load and are not kept in ViewState, so
    ''' the postback handlers that call Binding rely on Page_Load having read the same query string
    ''' first.
    ''' </summary>
    Private _id_dosar As Int64
    Private _ordine As Int32
    Private _action As String
    Private _search As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not String.IsNullOrEmpty(Request("id_dosar")) Then
            _id_dosar = CType(Request("id_dosar"), Int64)
        End If
        If Not String.IsNullOrEmpty(Request("ordine")) Then
            _ordine = CType(Request("ordine"), Int32)
        End If
        If Not String.IsNullOrEmpty(Request("action")) Then
            _action = Request("action")
        End If
        If Not String.IsNullOrEmpty(Request("srch")) Then
            _search = Request("srch")
        End If

        ' The Session keys include the order value, so ordine=3 uses ListaParti_3_PageIndex and
        ' ListaParti_3_Sorting, which keeps paging and sorting separate for each order number
        ' within one session.
        If Not IsPostBack Then
            If Not String.IsNullOrEmpty(Request("ordine")) Then
                If Not Session("ListaParti_" & Request("ordine") & "_PageIndex") Is Nothing Then
                    CourtsGridView1.PageIndex = CType(Session("ListaParti_" & Request("ordine") & "_PageIndex"), Int32)
                End If
                If Not Session("ListaParti_" & Request("ordine") & "_Sorting") Is Nothing Then
                    CourtsGridView1.SortExpressionAndDirection = Session("ListaParti_" & Request("ordine") & "_Sorting").ToString()
                End If
            End If
            Binding()
        End If
    End Sub

    Private Sub Binding()
        Dim builder As New StringBuilder
        builder.Append("SELECT DISTINCT id_parte, ")
        builder.Append("tipparteindosar, ")
        builder.Append("nume, ")
        builder.Append("completare_tipcalitateparte, ")
        builder.Append("id_dosar, ")
        builder.Append("IsStatistical ")
        builder.Append("FROM v_Parte_Adresa_Simplu WITH (NOLOCK) ")
        builder.Append("WHERE ordine = @ordine ")
        builder.Append("AND id_dosar = @id_dosar ")
        ' The search filter applies only when action is "c" and a term was given; VB treats
        ' Nothing as equal to String.Empty here, so a missing srch also skips it. Otherwise
        ' @search is still sent, but the query does not use it.
        If _action = "c" And _search <> String.Empty Then
            builder.Append(" AND id_parte in (SELECT id_parte FROM dbo.fn_ListaIDParte(@id_dosar, @search)) ")
        End If
        ' The term is wrapped in asterisks inside literal double quotes, so srch=ion is sent as
        ' "*ion*" with the quotes included.
        CourtsGridView1.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, builder.ToString(), _
                                                                        New SqlParameter("@id_dosar", _id_dosar), _
                                                                        New SqlParameter("@ordine", _ordine), _
                                                                        New SqlParameter("@search", """*" & _search & "*"""))
        CourtsGridView1.DataBind()
    End Sub

    Protected Sub CourtsGridView1_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles CourtsGridView1.RowDataBound
        ' Only data rows are decorated; header, footer and pager rows pass through unchanged.
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim adrese As List(Of Address) = New List(Of Address)
            Dim adressCtrl As New AddressController
            ' Each row reads id_parte, id_dosar and IsStatistical by name from DataKeys, so the
            ' grid's DataKeyNames must list all three.
            adrese = adressCtrl.GetAddressObjectsWithDetails(CType(CourtsGridView1.DataKeys(e.Row.RowIndex).Item("id_parte"), Int64))
            Dim image As HtmlImage = New HtmlImage
            image.Src = "~/images/romb_verde.gif"
            image.Alt = "Aceasta este adresa de domiciliu"
            image.Width = 9
            image.Height = 9
            For Each adresa As Address In adrese
                Dim anchor As New HtmlAnchor
                anchor.HRef = String.Format("dosar_parti.aspx?id_dosar={0}&id_parte={1}&id_adresa={2}", CourtsGridView1.DataKeys(e.Row.RowIndex).Item("id_dosar"), _
                            adresa.Id_parte, adresa.Id_adresa)
                anchor.Target = "_top"

                ' A missing address type counts as 0. Any type other than 0, 1 or 2 leaves the
                ' link with no text.
                Select Case adresa.AdresaDetalii.Tip_adresa.GetValueOrDefault()
                    Case 0
                        anchor.InnerHtml = "Adresa poştală&nbsp;"
                    Case 1
                        anchor.InnerHtml = "Penitenciar&nbsp;"
                    Case 2
                        anchor.InnerHtml = "Adresă necunoscută&nbsp;"
                End Select

                ' Only addresses flagged as domicile get bold text and the marker image; a null
                ' flag is handled like false.
                If Not adresa.Este_domiciliu Is Nothing Then
                    If CBool(adresa.Este_domiciliu) Then
                        anchor.Style.Add("font-weight", "bold")
                    End If
                End If

                ' Address links go into the second-to-last column, so with 6 columns they land in
                ' cell index 4.
                e.Row.Cells(CourtsGridView1.Columns.Count - 2).Controls.Add(anchor)

                If Not adresa.Este_domiciliu Is Nothing Then
                    If CBool(adresa.Este_domiciliu) Then
                        e.Row.Cells(CourtsGridView1.Columns.Count - 2).Controls.Add(image)
                    End If
                End If
                ' A line break after each address puts every link on its own line within the cell.
                e.Row.Cells(CourtsGridView1.Columns.Count - 2).Controls.Add(New HtmlGenericControl("br"))
            Next

                ' The statistics link is visible only for statistical parties, and its target
                ' carries the case and party ids.
                Dim isStatistical As Boolean = Boolean.Parse(CStr(CourtsGridView1.DataKeys(e.Row.RowIndex).Item("IsStatistical")))
                Dim hlStatistical As HtmlAnchor = CType(e.Row.FindControl("hlStatistical"), HtmlAnchor)
                hlStatistical.Visible = isStatistical
                hlStatistical.HRef = String.Format("dosar_parte_statistica.aspx?id_dosar={0}&id_parte={1}", CourtsGridView1.DataKeys(e.Row.RowIndex).Item("id_dosar"), CourtsGridView1.DataKeys(e.Row.RowIndex).Item("id_parte"))

                ' For a statistical party, the icon shows whether that party's statistics are
                ' closed: green when closed, red otherwise.
                If (isStatistical) Then
                    Dim ctrl As ParteController = New ParteController()
                    Dim imgstatistics As HtmlImage = CType(e.Row.FindControl("imgStatistics"), HtmlImage)
                    If ctrl.IsStatisticalClosed(CType(CourtsGridView1.DataKeys(e.Row.RowIndex).Item("id_parte"), Int64)) Then
                        imgstatistics.Src = "images/green_doc.gif"
                        imgstatistics.Alt = "Statistica inchisa"
                    Else
                        imgstatistics.Src = "images/red_doc.gif"
                        imgstatistics.Alt = "Statistica neinchisa"
                    End If
                End If
        End If

    End Sub

    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles CourtsGridView1.Sorting
        If Not String.IsNullOrEmpty(Request("ordine")) Then
            ' The sort state is stored under the order-specific key, so the next first load of the
            ' page restores it before binding.
            Session("ListaParti_" & Request("ordine") & "_Sorting") = CourtsGridView1.SortExpressionAndDirection
        End If
        Binding()
    End Sub

    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
        If Not String.IsNullOrEmpty(Request("ordine")) Then
            ' The grid's PageIndex is stored under the order-specific key, which Page_Load reads
            ' back on a later first load.
            Session("ListaParti_" & Request("ordine") & "_PageIndex") = CourtsGridView1.PageIndex
        End If
        Binding()
    End Sub
End Class
