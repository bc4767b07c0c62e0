' Lists the BPI_DovadaPublicare rows whose BPI_CererePublicare belongs to one dossier, and lets
' the user confirm, open or download each one. Page_Load resolves the dossier id and national
' number into two fields on every request, sets the title link and rebinds the grid through
' GridDatabind. GridDatabind narrows the query by whichever filter inputs are filled. Row commands
' run after Load: ConfirmaActiune calls an external confirmation service and stamps the row,
' VizualizeazaDocument redirects to a link from a second service, and DescarcaDocument streams the
' stored bytes as a PDF. Each handler first rereads its row by the id in CommandArgument and stops
' with a message if no row comes back.
Imports Microsoft.VisualBasic

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient
Imports ECRIS.Court.Util
Imports ECRIS.Court.BusinessLogic
Imports Microsoft.ApplicationBlocks.Data

Public Class InteractionExternal
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents divTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents WcAltNrDosar1 As _controls_wcAltNrDosar
    Protected WithEvents WcFMenu1 As _controls_wcFMenu
    Protected WithEvents WcMessagePlaceholder1 As _controls_wcMessagePlaceholder
    Protected WithEvents lblNr As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tbxNrPublicare As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblDateOfPublish As Global.System.Web.UI.WebControls.Label
    Protected WithEvents WcDateOfPublish As _controls_wcDateInput
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tbxNrDovada As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents WcDateOfProof As _controls_wcDateInput
    Protected WithEvents btnFiltreaza As Global.ECRIS.Court.Controls.CourtButton
    Protected WithEvents CourtsGridView1 As Global.EcrisControl.CourtsGridView

    Private _id_dosar As String = String.Empty
    Private _numar_national As String = String.Empty

    Protected ReadOnly Property [Profile]() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property [ApplicationInstance]() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Runs on the first load and on every postback, before ASP.NET raises the row command events.
    ''' The grid is therefore always bound with the current filter values, and the message cleared
    ''' here does not wipe messages set by the handlers that run afterwards. Long.Parse throws if
    ''' the id from OutParam is not numeric.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Nr = New CNrDosar(Me)
        Me._id_dosar = CStr(Nr.OutParam)
        Me._numar_national = Utilities.GetDossieById(Long.Parse(Me._id_dosar)).Numar_national

        ' The link text is the national number fetched above, and the href carries the same
        ' dossier id.
        Me.divTitle.InnerHtml = "Confirmare vizualizare dovezi publicare" + "&nbsp;<a href=""dosar_detalii.aspx?id_dosar=" + Me._id_dosar.ToString & """>" + Me._numar_national + "</a>"

        Utilities.ResetLabels(Me)
        GridDatabind()
        WcMessagePlaceholder1.ClearMessage()
    End Sub
    Private Sub GridDatabind()
        Dim _dateOfPublish, _dateOfProof As Date
        Dim _objectNumarPublicare, _objectNumarDovada As Object
        Dim _nr As Integer
        Dim _ds As DataSet
        Dim sp_params As SqlParameter()
        Dim selectParams As New ArrayList
        Dim sp As SqlParameter
        Dim strSql As String = String.Empty

        strSql += "select a.Id, a.NumarPublicare, a.DataPublicare, a.NumarDovada, a.DataDovada, CASE WHEN IdPersoanaConfirmare is null THEN 0 Else 1 END Confirmat   from "
        strSql += "BPI_DovadaPublicare a "
        strSql += "inner join BPI_CererePublicare b "
        strSql += "on a.IdCererePublicare = b.id "
        strSql += "where "
        strSql += "b.IdDosar=@id_dosar "

        sp = New SqlParameter("@id_dosar", SqlDbType.BigInt)
        sp.Value = Me._id_dosar
        selectParams.Add(sp)

        _objectNumarPublicare = Me.tbxNrPublicare.Text
        ' Empty text means no filter; otherwise the text is sent as an Int parameter, so text that
        ' is not an integer is sent as NULL and matches no row.
        If Not String.IsNullOrEmpty(_objectNumarPublicare) Then
            strSql &= "and NumarPublicare=@numar_publicare "
            sp = New SqlParameter("@numar_publicare", SqlDbType.Int)
            If Integer.TryParse(CStr(_objectNumarPublicare), _nr) Then
                sp.Value = _nr
            Else
                sp.Value = DBNull.Value
            End If
            selectParams.Add(sp)
        End If

        _dateOfPublish = Me.WcDateOfPublish.dDate
        ' A date at or before 1 January 1900 counts as no date entered, so no clause is added.
        ' Otherwise the match is plain equality on DataPublicare.
        If _dateOfPublish > CDate("1/1/1900") Then
            strSql += "and DataPublicare=@data_publicare "
            sp = New SqlParameter("@data_publicare", SqlDbType.DateTime)
            sp.Value = _dateOfPublish
            selectParams.Add(sp)
        End If

        _objectNumarDovada = Me.tbxNrDovada.Text
        If Not String.IsNullOrEmpty(_objectNumarDovada) Then
            strSql += "and NumarDovada=@numar_dovada "
            sp = New SqlParameter("@numar_dovada", SqlDbType.Int)
            If Integer.TryParse(CStr(_objectNumarDovada), _nr) Then
                sp.Value = _nr
            Else
                sp.Value = DBNull.Value
            End If
            selectParams.Add(sp)
        End If

        _dateOfProof = Me.WcDateOfProof.dDate
        ' The same 1900 cut-off decides whether DataDovada is filtered.
        If _dateOfProof > CDate("1/1/1900") Then
            strSql += "and DataDovada=@data_dovada "
            sp = New SqlParameter("@data_dovada", SqlDbType.DateTime)
            sp.Value = _dateOfProof
            selectParams.Add(sp)
        End If

        '/**
        '* Populez DataSet
        '*/
        _ds = New DataSet
        Dim arrTables() As String = {"dsRequests"}
        sp_params = CType(selectParams.ToArray(GetType(SqlParameter)), SqlParameter())
        ' FillDataset loads the result into a single table named dsRequests, and the grid receives
        ' the whole DataSet.
        SqlHelper.FillDataset(MyBase.ConnectionString, CommandType.Text, strSql, _ds, arrTables, sp_params)
        Me.CourtsGridView1.DataSource = _ds
        Me.CourtsGridView1.DataBind()

    End Sub

    ''' <summary>
    ''' Called for each grid row. For data rows it reads Confirmat from the bound DataRowView: it
    ''' hides lblVizualizat when Confirmat is 0 and butVizualizat when it is 1. An unconfirmed row
    ''' thus shows only the button and a confirmed one only the label. Header and footer rows are
    ''' left untouched.
    ''' </summary>
    Protected Sub CourtsGridView1_DataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim lbl As Label
            Dim btn As Button
            Dim dvr As Object = CType(e.Row.DataItem, DataRowView)
            If Convert.ToInt32(dvr("Confirmat").ToString) = 0 Then
                lbl = CType(e.Row.FindControl("lblVizualizat"), Label)
                lbl.Visible = False
            Else
                btn = CType(e.Row.FindControl("butVizualizat"), Button)
                btn.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Confirms the row whose id arrives in CommandArgument. The first query returns a row only if
    ''' that id exists and the session's id_user matches an id_personal in Personal. A missing row
    ''' or an unknown user therefore ends with the same not-found message, before any service call.
    ''' </summary>
    Protected Sub ConfirmaActiune(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        Dim id As Object = e.CommandArgument
        Dim sp_params(2) As SqlParameter
        Dim ds As New DataSet
        Dim selectQuery As String = "select NumarDovada, DataDovada, DataTransmitere, nume, prenume from BPI_DovadaPublicare, Personal where id = @id and id_personal=@id_personal"
        sp_params(0) = New SqlParameter("@id", id)
        sp_params(1) = New SqlParameter("@id_personal", Session("id_user"))
        Dim arrTables() As String = {"Request"}

        SqlHelper.FillDataset(MyBase.ConnectionString, CommandType.Text, selectQuery, ds, arrTables, sp_params)

        If ds.Tables(0).Rows.Count = 0 Then
            WcMessagePlaceholder1.ErrorMessage = "In baza de date nu exista aceasta dovada de publicare!"
            Exit Sub
        End If

        Try
            '/*** Setup Request BizTalk ***/ 
            Dim ctx As New SIMOConfirmareVizualizareDovezi.BizTalkServiceInstance()
            Dim Request As SIMOConfirmareVizualizareDovezi.ConfirmareaVizualizariiDovezilor = New SIMOConfirmareVizualizareDovezi.ConfirmareaVizualizariiDovezilor
            Dim Response As SIMOConfirmareVizualizareDovezi.Raspuns

            '/*** Setez Request BizTalk ***/ 
            Request.DataDovada = CType(ds.Tables(0).Rows(0).Item("DataDovada"), Date)
            Request.NumarDovada = CType(ds.Tables(0).Rows(0).Item("NumarDovada"), String)
            Request.DataPrimirii = CType(ds.Tables(0).Rows(0).Item("DataTransmitere"), DateTime)
            Request.NumePersoana = CType(ds.Tables(0).Rows(0).Item("nume"), String)
            Request.PrenumePersoana = CType(ds.Tables(0).Rows(0).Item("prenume"), String)
            ' A timeout on the call below raises an exception that ends in the same Catch.
            ctx.Timeout = IxridexController.DefaultTimeout


            Response = ctx.ConfirmareaVizualizariiDovezilorOperation(Request)
            ' A reply without Admis is a rejection. Its Respins code and details are shown, and
            ' the database row stays unconfirmed.
            If (Response.Admis Is Nothing) Then
                WcMessagePlaceholder1.ErrorMessage = "Cererea nu a putut fi prelucrata: " & Response.Respins.CodEroare & " : " & Response.Respins.DetaliiEroare

                Exit Sub
            End If
            Dim sp_update(3) As SqlParameter
            ' Writing IdPersoanaConfirmare makes Confirmat 1 in GridDatabind's query, so the
            ' rebind below shows the label instead of the button for this row. The confirmation
            ' date stored is the one returned by the service, not the server clock.
            selectQuery = "Update BPI_DovadaPublicare set DataConfirmare = @data_confirmare, IdPersoanaConfirmare=@id_personal where id=@id"
            sp_update(0) = New SqlParameter("@data_confirmare", Response.Admis.DataPrimire)
            sp_update(1) = New SqlParameter("@id_personal", Session("id_user"))
            sp_update(2) = New SqlParameter("@id", id)

            SqlHelper.ExecuteNonQuery(MyBase.ConnectionString, CommandType.Text, selectQuery, sp_update)
            WcMessagePlaceholder1.SuccesfulMessage = "Confirmarea a fost prelucrata cu succes!"
            GridDatabind()

        Catch ex As Exception
            WcMessagePlaceholder1.ErrorMessage = "A aparut o eroare: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Reads the row's NumarPublicare and DataPublicare, asks a second service for the matching
    ''' link, and redirects the browser to it.
    ''' </summary>
    Protected Sub VizualizeazaDocument(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        Dim id As Object = e.CommandArgument
        Dim sp_params(1) As SqlParameter
        Dim ds As New DataSet
        Dim destinationUrl As Uri = Nothing
        Dim selectQuery As String = "select NumarPublicare, DataPublicare from BPI_DovadaPublicare where id = @id"
        sp_params(0) = New SqlParameter("@id", id)
        Dim arrTables() As String = {"Request"}

        SqlHelper.FillDataset(MyBase.ConnectionString, CommandType.Text, selectQuery, ds, arrTables, sp_params)

        If ds.Tables(0).Rows.Count = 0 Then
            WcMessagePlaceholder1.ErrorMessage = "In baza de date nu exista aceasta dovada de publicare!"
            Exit Sub
        End If

        Try
            '/*** Setup Request BizTalk ***/ 
            Dim ctx As New SIMOBuletinulInsolventei.BizTalkServiceInstance
            Dim Request As SIMOBuletinulInsolventei.CerereBuletinulInsolventei = New SIMOBuletinulInsolventei.CerereBuletinulInsolventei
            Dim Response As SIMOBuletinulInsolventei.RaspunsBuletinulInsolventei
            ctx.Timeout = IxridexController.DefaultTimeout

            '/*** Setez Request BizTalk ***/ 
            Request.DataBuletin = CType(ds.Tables(0).Rows(0).Item("DataPublicare"), Date)
            Request.NumarBuletin = CType(ds.Tables(0).Rows(0).Item("NumarPublicare"), String)


            Response = ctx.BuletinulInsolventeiOperation(Request)
            ' A non-empty MesajEroare takes precedence over any link. A link that is not an
            ' absolute URI, such as a plain text reply, is shown inside the error message instead
            ' of being followed.
            If Not String.IsNullOrEmpty(Response.MesajEroare) Then
                WcMessagePlaceholder1.ErrorMessage = Response.MesajEroare
            Else

                If Not Uri.TryCreate(Response.LinkBuletin, UriKind.Absolute, destinationUrl) Then
                    WcMessagePlaceholder1.ErrorMessage = "Nu s-a putut accesa Buletinul Insolventei pentru aceasta dovada. Mesaj: " & Response.LinkBuletin
                Else
                    ' Inside this Try, Response names the service reply, so the page's HTTP
                    ' response has to be reached through Me.Response.
                    Me.Response.Redirect(Response.LinkBuletin)
                End If
            End If

        Catch ex As Exception
            WcMessagePlaceholder1.ErrorMessage = "A aparut o eroare: " & ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Sends the stored Dovada bytes to the browser as a download named Dovada.pdf with the PDF
    ''' content type.
    ''' </summary>
    Protected Sub DescarcaDocument(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        Dim id As Object = e.CommandArgument
        Dim sp_params(1) As SqlParameter
        Dim ds As New DataSet
        Dim selectQuery As String = "select Dovada from BPI_DovadaPublicare where id = @id"
        sp_params(0) = New SqlParameter("@id", id)
        Dim arrTables() As String = {"Request"}

        SqlHelper.FillDataset(MyBase.ConnectionString, CommandType.Text, selectQuery, ds, arrTables, sp_params)

        If ds.Tables(0).Rows.Count = 0 Then
            WcMessagePlaceholder1.ErrorMessage = "In baza de date nu exista aceasta dovada de publicare!"
            Exit Sub
        End If

        Try
            ' A NULL Dovada makes this cast throw, which ends in the error message instead of a
            ' download.
            Dim arrBytes() As Byte = CType(ds.Tables(0).Rows(0).Item("Dovada"), Byte())
            ' Headers are cleared first so that only the download headers go out. Response.End
            ' after BinaryWrite stops the page from rendering its HTML after the PDF bytes.
            Me.Response.ClearHeaders()
            Me.Response.AddHeader("Content-Disposition", "attachment;filename=Dovada.pdf")
            Me.Response.ContentType = "application/pdf"
            Me.Response.BinaryWrite(arrBytes)
            Me.Response.End()
        Catch ex As Exception
            WcMessagePlaceholder1.ErrorMessage = "A aparut o eroare: " & ex.Message
        End Try
    End Sub

End Class
