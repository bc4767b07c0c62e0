' Shows one dossier's associated dossiers and the dossiers marked identical to it, each in its own
' grid. Page_Load reads the dossier id and builds a heading that links back to the dossier's
' detail page. It binds both grids only on the first request, while the paging and sorting events
' rebind them through GridDatabind. GridDatabind first runs an update procedure, then looks up the
' dossier's national number and uses it as the key for both list queries.
Imports Resources.GlobalResources
Imports ECRIS.Court.Entities
Imports ECRIS.DataLayer
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports ECRIS.Framework
Imports ECRIS.BusinessService

Partial Class DosarAssociatedDossier
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Set in Page_Load. The grid event handlers can rely on it because ASP.NET raises Load before
    ''' postback control events.
    ''' </summary>
    Dim _id_dosar As String

    Dim _localnum As String = String.Empty
    Dim _localnumparent As String = String.Empty
    Dim LIST_COUNTER As Integer = 0


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Nr = New CNrDosar(Me)
        _id_dosar = Me.Nr.OutParam()
        ' The id arrives as a string, and Long.Parse throws if it is not numeric.
        Dim numarNational As String = Utilities.GetDossieById(Long.Parse(_id_dosar)).Numar_national
        divTitle.InnerHtml = Associated_Dossiers & "&nbsp;<a href=""dosar_detalii.aspx?id_dosar=" & _id_dosar.ToString() & """>" & numarNational & "</a>"
        divTitle2.InnerHtml = Repeater_Gridview_Identical_dossier

        WcMessagePlaceholder1.ClearMessage()

        If IsPostBack Then
        Else
            GridDatabind()
        End If
    End Sub

    Protected Sub CourtsGridView1_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
        GridDatabind()
    End Sub

    Protected Sub CourtsGridView1_Sorting(sender As Object, e As GridViewSortEventArgs) Handles CourtsGridView1.Sorting
        GridDatabind()
    End Sub

    Private Sub GridDatabind()
        Dim ds As DataSet, dsIdentical As DataSet
        ' Runs before both queries so that the associated and identical tables include transferred
        ' dossiers when they are read.
        SqlHelper.ExecuteNonQuery(Me.ConnectionString, CommandType.StoredProcedure, "UpdateAssociatedIdenticalTableWithTransferedDossiers")

        ' The national number, not the id, is the key that both stored procedures are queried by.
        _localnum = Utilities.GetDossieById(_id_dosar).Numar_national

        Dim myparams() As SqlParameter = New SqlParameter(1) {}
        myparams(0) = New SqlParameter("@numar_national", SqlDbType.VarChar, 25)
        myparams(1) = New SqlParameter("@include_me", SqlDbType.Int)

        myparams(0).Value = _localnum
        myparams(1).Value = 0

        ds = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.StoredProcedure, "GetAssociatedDossiers", myparams)

        CourtsGridView1.DataSource = ds
        CourtsGridView1.DataBind()
        WcMessagePlaceholder1.ClearMessage()
        ' An empty associated list is still bound, so the grid renders empty, and a notice is
        ' shown alongside it.
        If ds.Tables(0).Rows.Count() = 0 Then
            WcMessagePlaceholder1.SuccesfulMessage = "Nu există inregistrări"
        End If


        ' Identical

        myparams = New SqlParameter(1) {}
        myparams(0) = New SqlParameter("@numar_national", SqlDbType.VarChar, 25)
        myparams(1) = New SqlParameter("@include_me", SqlDbType.Int)

        myparams(0).Value = _localnum
        myparams(1).Value = 0

        dsIdentical = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.StoredProcedure, "GetAssociatedIdenticalDossiers", myparams)

        ' With no identical dossiers, the second grid is left unbound and its heading is hidden
        ' instead of showing a notice.
        If dsIdentical.Tables(0).Rows.Count() > 0 Then
            CourtsGridView2.DataSource = dsIdentical
            CourtsGridView2.DataBind()
        Else
            divTitle2.Visible = False
        End If
    End Sub

End Class
