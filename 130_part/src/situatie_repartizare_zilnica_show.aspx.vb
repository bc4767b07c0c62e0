' Builds a daily case-assignment report for the session's department over a date range, optionally
' narrowed to one panel given by id_complet. Page_Load checks rights, reads and validates the
' range, and sends the user back to the form when it is incomplete or reversed; BindData then runs
' a master query of sessions and a detail query of cases and links them by session and
' registration day. Nested repeaters render the result: master binding shows date header rows once
' per day, and detail binding adds up to two section headings per session. The flags previousDate,
' headerAIsAdded and headerBIsAdded carry state between those binding events.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data

Public Class ReportSituatieRepartizareZilnicaShow
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState


#Region "Page LifeCircle"


    Protected sDate As CEditDate
    Protected sDateTo As CEditDate
    ''' <summary>
    ''' Holds the day of the last bound master row; it starts empty, so the first row always gets
    ''' the date headers.
    ''' </summary>
    Private previousDate As New Nullable(Of DateTime)
    Private headerAIsAdded As Boolean
    Private headerBIsAdded As Boolean


    #Region "Properties"
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Me.Context.Profile
        End Get
    End Property


    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Me.Context.ApplicationInstance
        End Get
    End Property

    #End Region


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The rights check its lost markup ran, as the menu's other pages make it.
        libSecurity_load() : libSecurity_check()

        sDate = New CEditDate(Me.Page)
        sDateTo = New CEditDate(Me.Page)
        sDate.ReadParamValue("dt")
        sDateTo.ReadParamValue("dtTo")
        ' A missing or empty id_complet becomes 0, which later code reads as no panel filter.
        If Utilities.IsNullValue(GetParamValue("id_complet"), True) Then
            id_complet = 0
        Else
            id_complet = GetParamValue("id_complet")
        End If

        If sDate.IsValid And sDateTo.IsValid And Not sDate.Is_null() And Not sDateTo.Is_null() Then
            Dim DateFrom = sDate.ToDateTime
            Dim DateTo = sDateTo.ToDateTime
            If (DateTo < DateFrom) Then
                ' Redirect without an endResponse argument ends the response, so BindData never
                ' runs for a reversed range.
                Response.Redirect("~/situatie_repartizare_zilnica.aspx")
            End If
        Else
            Response.Redirect("~/situatie_repartizare_zilnica.aspx")
        End If


        BindData()
    End Sub

    #End Region


    Private Sub BindData()
        Dim ds As New DataSet
        Dim ds2 As New DataSet
        Dim sbGroup As New Text.StringBuilder
        Dim sb As New Text.StringBuilder

        ' Flooring the float form of a datetime drops the time of day, for example n.75 days
        ' becomes n, which is midnight. Master and detail rows can then join on the day alone.
        sbGroup.Append("SELECT DISTINCT id_sedinta, CAST(FLOOR( CAST( data_inregistrare AS FLOAT )) AS DATETIME) AS data_inregistrare, data, id_complet, complet FROM v_Sedinta_Dosar_Informatii_Complete ")

        sbGroup.Append("WHERE ")

        sbGroup.Append(" data_inregistrare ")
        ' Style 103 parses the text as day/month/year. The end bound .997 is the last datetime
        ' tick of the day; .999 would round up to the next midnight.
        sbGroup.AppendFormat("BETWEEN CONVERT(DATETIME,'{0} 00:00:00.000', 103) ", (sDate.ToStr()))
        sbGroup.AppendFormat("AND     CONVERT(DATETIME,'{0} 23:59:59.997', 103) ", (sDateTo.ToStr()))


        sbGroup.AppendFormat("AND id_departament = {0} ", Session("id_departament"))

        If id_complet <> "0" Then
            sbGroup.Append("AND id_complet=@id_complet ")
        End If
        ' Ascending day order keeps each day's rows together, which the date-header logic in
        ' rptMaster_ItemDataBound relies on.
        sbGroup.AppendFormat("ORDER BY data_inregistrare ASC, data ASC, complet ASC")

        sb.Append("SELECT CAST(FLOOR( CAST( data_inregistrare AS FLOAT )) AS DATETIME) AS data_inregistrare,id_sedinta, numar_national, prim_termen, repartizat_automat, numar_chr, tipstadiuprocesual, IsModified  ")
        sb.Append(" FROM v_Sedinta_Repartizare_Lista_Dosare ")
        sb.AppendFormat("WHERE id_departament = {0} ", Session("id_departament"))

        sb.Append(" AND data_inregistrare ")
        sb.AppendFormat("BETWEEN CONVERT(DATETIME,'{0} 00:00:00.000', 103) ", (sDate.ToStr()))
        sb.AppendFormat("AND     CONVERT(DATETIME,'{0} 23:59:59.997', 103) ", (sDateTo.ToStr()))

        If id_complet <> "0" Then
            sb.Append("AND id_complet=@id_complet ")
        End If
        ' Ordering by prim_termen descending lists new cases before pending ones, so each detail
        ' heading appears just once, in that order.
        sb.Append(" ORDER BY prim_termen DESC, repartizat_automat ASC, numar_national ASC")


        ' The detail query runs only when the master returns rows; otherwise the export link is
        ' hidden and a message is shown.
        ds = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, sbGroup.ToString, GetCompletParameters())
        ds.Tables(0).TableName = "ReportMaster"

        If ds.Tables(0).Rows.Count = 0 Then
            Me.lbWordExport.Visible = False
            Me.ErrorMessage.InnerHtml = "Criteriile impuse de dvs au dus la generarea unui raport care nu conţine nici o linie.<br />Vă rugăm verificaţi corectitudinea datelor introduse în formularul anterior."
        Else
            ds2 = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, sb.ToString, GetCompletParameters())
            ds2.Tables(0).TableName = "ReportDetail"
            ds.Merge(ds2)

            Dim parentColumns(1) As DataColumn, childColumns(1) As DataColumn
            parentColumns(0) = ds.Tables("ReportMaster").Columns("id_sedinta")
            parentColumns(1) = ds.Tables("ReportMaster").Columns("data_inregistrare")
            childColumns(0) = ds.Tables("ReportDetail").Columns("id_sedinta")
            childColumns(1) = ds.Tables("ReportDetail").Columns("data_inregistrare")
            ' The two-column relation ties each case to the session row with the same id_sedinta
            ' and the same day. CreateChildView uses it in the master binding.
            ds.Relations.Add("ReportDetail", parentColumns, childColumns)


            rptMaster.DataSource = ds.Tables("ReportMaster")
            rptMaster.DataBind()
        End If

    End Sub

    ''' <summary>
    ''' Builds a fresh array on each call, because a SqlParameter cannot belong to two commands'
    ''' parameter collections at once. With no filter, it passes an empty set.
    ''' </summary>
    Private Function GetCompletParameters() As SqlParameter()
        If id_complet <> "0" Then
            Return New SqlParameter() {New SqlParameter("@id_complet", id_complet)}
        End If
        Return New SqlParameter() {}
    End Function

    Protected Sub rptMaster_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptMaster.ItemDataBound

        If e.Item.ItemType = ListItemType.Item OrElse e.Item.ItemType = ListItemType.AlternatingItem Then

            Dim CurrentRow As DataRowView = e.Item.DataItem

            Dim currentDate As DateTime = Convert.ToDateTime(CurrentRow("data_inregistrare"))

            ' DateDiff with "d" compares calendar days, so several sessions on one day show the
            ' headers only on the first.
            If Not previousDate.HasValue OrElse DateDiff("d", previousDate, currentDate) <> 0 Then
                CType(e.Item.FindControl("trHeaderDate"), HtmlControls.HtmlTableRow).Visible = True
                CType(e.Item.FindControl("trHeaderCols"), HtmlControls.HtmlTableRow).Visible = True
                previousDate = currentDate
            End If

            Dim rptDetail As Repeater = CType(e.Item.FindControl("rptDetail"), Repeater)
            If Not rptDetail Is Nothing Then
                ' Resetting both flags before each detail bind lets every session's case list get
                ' its own headings.
                headerAIsAdded = False
                headerBIsAdded = False
                AddHandler rptDetail.ItemDataBound, AddressOf rptDetail_ItemDataBound
                rptDetail.DataSource = CType(e.Item.DataItem, DataRowView).CreateChildView("ReportDetail")
                rptDetail.DataBind()
            End If
        End If
    End Sub

    Protected Sub rptDetail_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs)

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then

            Dim CurrentRow As DataRowView = e.Item.DataItem
            Dim header As Web.UI.WebControls.Literal = CType(e.Item.FindControl("detailHeader"), Web.UI.WebControls.Literal)

            Dim prim_termen As Boolean = Convert.ToBoolean(CurrentRow("prim_termen"))
            ' The first new case gets the new-cases heading. The first pending case gets the other
            ' heading, whose leading break separates it from the new-case list.
            If prim_termen AndAlso Not headerAIsAdded Then
                header.Text = "<b>Dosare nou intrate</b><br />"
                headerAIsAdded = True
                header.Visible = True
            End If
            If Not prim_termen AndAlso Not headerBIsAdded Then
                header.Text = "<br /><b>Dosare aflate pe rol</b><br />"
                headerBIsAdded = True
                header.Visible = True
            End If
        End If
    End Sub

    Protected Sub lbWordExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbWordExport.Click

        ' Clearing drops the page output already buffered, so the download holds only the rendered
        ' repeater HTML. That HTML is saved with a .doc name for Word to open.
        Response.Clear()
        Response.AddHeader("Content-Disposition", "attachment; filename=a.doc")
        Response.ContentType = "application/msword"
        Response.ContentEncoding = System.Text.Encoding.Default

        Me.EnableViewState = False
        Dim stringWrite As New System.IO.StringWriter
        Dim htmlWrite As New HtmlTextWriter(stringWrite)
        rptMaster.RenderControl(htmlWrite)

        Response.Write(stringWrite.ToString())
        ' Ending the response stops the rest of the page lifecycle from appending markup.
        Response.End()

    End Sub
End Class
