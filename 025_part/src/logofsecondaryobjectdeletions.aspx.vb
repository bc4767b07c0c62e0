Imports System.Text
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Partial Class AdminLogOfSecondaryObjectDeletions
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Dim zile_start, zile_stop
    Dim eroare

    Dim _from As Date = Date.MinValue
    Dim _to As Date = Date.MaxValue

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return HttpContext.Current.Profile
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return HttpContext.Current.ApplicationInstance
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The administration's check and log of the request, as its lost markup made them.
        str_date = GetDataAsStringForLogInfo() : LoadAdminSecurity() : CheckAdminSecurity()

    End Sub

    Protected Sub btnFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFilter.Click
        Try


            If ValidateInput() Then

                GridDatabind()
            End If


        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try

    End Sub

    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try

    End Sub

    Private Sub GridDatabind()
        Dim StringBUild As New StringBuilder
        StringBUild.Append("SELECT SecondaryObjectsDeletionLogId, ")
        StringBUild.Append("TipObiectDosar, ")
        StringBUild.Append("denumire, ")
        StringBUild.Append("v_dosar.numar_national, ")
        StringBUild.Append("ComplexityOfDossierBefore, ")
        StringBUild.Append("ComplexityOfDossierAfter, ")
        StringBUild.Append("DeletionTime, ")
        StringBUild.Append("userID, userName,")
        StringBUild.Append("ip ")
        StringBUild.Append("FROM v_SecondaryObjectsDeletionLog ")
        StringBUild.Append("INNER JOIN v_dosar ON v_SecondaryObjectsDeletionLog.DossierId = v_dosar.id_dosar ")
        StringBUild.Append("INNER JOIN v_N_TipObiectDosar ON v_N_TipObiectDosar.id_tipobiectdosar = v_SecondaryObjectsDeletionLog.TipObiectDosar ")

        StringBUild.Append("WHERE 1=1 ")
        If Not WcDataFrom.isEmptyStrict() Then
            StringBUild.Append(" AND DeletionTime >= CONVERT(datetime,'" & Replace(WcDataFrom.sDate, "'", "''") & " 00:00:00.000',103)")
        End If
        If Not WcDataTo.isEmptyStrict() Then
            StringBUild.Append(" AND DeletionTime <= CONVERT(datetime,'" & Replace(WcDataTo.sDate, "'", "''") & " 23:59:59.997',103)")
        End If

        Session("dataSetExport") = StringBUild.ToString
        CourtsGridView1.DataSource = SqlHelper.ExecuteDataset(connectionStr, CommandType.Text, StringBUild.ToString)
        CourtsGridView1.DataBind()


    End Sub

    Private Function ValidateInput() As Boolean
        Dim ret As Boolean = True

        If Not WcDataFrom.isValidStrict() Then
            mpMessage.ErrorMessage = "De la data este incorectă"
            ret = False
        End If
        If Not WcDataTo.isValidStrict() Then
            mpMessage.ErrorMessage = "Până la data este incorectă"
            ret = False
        End If

        If (Not WcDataFrom.isEmpty()) AndAlso (WcDataFrom.isValid()) AndAlso (Not WcDataTo.isEmpty()) AndAlso (WcDataTo.isValid()) AndAlso WcDataFrom.dDate > WcDataTo.dDate Then
            mpMessage.ErrorMessage = Resources.GlobalResources.From_date_must_be_before_To_date
            ret = False
        End If

        Return ret
    End Function
End Class
