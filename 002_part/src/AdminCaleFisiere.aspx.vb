' Edits the list of file paths read from v_L_Cale_Fisier. Page_Load fills the protected fields
' from request parameters, and reloads them from the view when a row id arrives without an
' actiune. The button handlers then validate those fields and save or delete through stored
' procedures, rebind the grid and clear the fields. ASP.NET raises Load before postback events, so
' the handlers always see the values Page_Load set. At render time ScrieCampuri writes the form
' inputs from the same fields, so they show any values a handler has just cleared.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports EcrisControl
Imports Microsoft.ApplicationBlocks.Data
Imports System.Configuration

Public Class AdminCaleFisiere
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents TopMenu1 As _controls_TopMenu
    Protected WithEvents mpMessage As _controls_wcMessagePlaceholder
    Protected WithEvents lblCaleFisiere As Label
    Protected WithEvents btnAdauga As ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnModifica As ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnSterge As ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnReset As Button
    Protected WithEvents grdCaleFisiere As CourtsGridView
    Protected WithEvents frmCaleFisiere As HtmlForm
    Protected WithEvents phCampuri As PlaceHolder

    Protected eroare As Boolean
    ''' <summary>
    ''' Zero means no row is selected: btnSterge refuses to run at zero, and ResetFields returns it
    ''' to zero.
    ''' </summary>
    Protected id_cale_fisier As Integer = 0
    Protected cale_fisier As String
    ''' <summary>
    ''' Valid values are 0, 1 and 2, the codes that FormatDocumentType names and ValidateFields
    ''' accepts.
    ''' </summary>
    Protected tip_fisier As Integer
    ''' <summary>
    ''' Holds 0 or 1 from the checkbox. A browser posts an unchecked box not at all, so this field
    ''' is set only when a numeric value arrives; otherwise it keeps its default of 0.
    ''' </summary>
    Protected activ As Integer
    Protected rs As CSQL_sql

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The administration's check and log of the request, as its lost markup made them.
        str_date = GetDataAsStringForLogInfo() : LoadAdminSecurity() : CheckAdminSecurity()
        Try
            rs = New CSQL_sql(Me.Page)
            ' The placeholder's content is replaced by ScrieCampuri's output when the page
            ' renders, which comes after the click handlers, so the inputs reflect the fields'
            ' final values.
            phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)

            actiune = GetParamValue("actiune")
            If GetParamValue("id_cale_fisier") <> "" Then
                ' A non-numeric id makes Convert.ToInt32 throw, and the Catch below shows the
                ' exception text instead.
                id_cale_fisier = Convert.ToInt32(GetParamValue("id_cale_fisier"))
            End If
            cale_fisier = GetParamValue("cale_fisier")
            ' The IsNumeric guard means a non-numeric or absent value leaves tip_fisier at its
            ' default 0.
            If (IsNumeric(GetParamValue("tip_fisier"))) Then
                tip_fisier = GetParamValue("tip_fisier")
            End If
            If (IsNumeric(GetParamValue("activ"))) Then
                activ = GetParamValue("activ")
            End If

            ' Stored values override the posted ones only when Utilities reports an id value and
            ' no actiune.
            If Utilities.HasValue(id_cale_fisier, True) And Utilities.IsNullValue(actiune) Then
                str_sql = "select cale_fisier, tip, activ from v_L_Cale_Fisier WITH(NOLOCK) where id_cale_fisier = " & id_cale_fisier
                rs.OpenX(str_sql)
                ' If no row matches, the values taken from the request stand.
                If Not rs.EOF Then
                    cale_fisier = Inloc(rs.Da("cale_fisier"))
                    tip_fisier = rs.Da("tip")
                    activ = rs.Da("activ")
                End If
            End If
            ' On postbacks the grid is rebound only by the handlers that change or page it.
            If Not IsPostBack Then
                GridDatabind()
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnAdauga_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If (ValidateFields(cale_fisier, tip_fisier, activ)) Then
                Dim spExecute As New CStoredProcSQL(Page)
                spExecute.ProcedureName = "L_Cale_Fisier_Salveaza"
                ' A null id is what distinguishes an insert from btnModifica's update, which calls
                ' the same procedure with the current id.
                spExecute.AddInt("id_cale_fisier", DBNull.Value)
                spExecute.AddVarChar("cale_fisier", cale_fisier, 200)
                spExecute.AddInt("tip", tip_fisier)
                spExecute.AddInt("activ", activ)
                spExecute.AddVarcharOut("mesaj", 100)
                ' The connection is never opened; only its Database property is read, which for an
                ' unopened SqlConnection comes from the connection string's catalog.
                Dim ArchiveConn As New SqlConnection(ConfigurationManager.ConnectionStrings("ConnectionStringArchive").ConnectionString)
                spExecute.AddVarChar("DBArchiveName", ArchiveConn.Database, 100)
                spExecute.Run()

                ' A nonzero RetVal counts as failure, and the fields are then kept so the user can
                ' correct them.
                If spExecute.Param("RetVal") <> 0 Then
                    mpMessage.ErrorMessage = "Nu se poate adăuga calea."
                Else
                    mpMessage.SuccesfulMessage = "Calea a fost adăugată."

                    GridDatabind()

                    ' A non-empty mesaj from the procedure is reported as an error even though the
                    ' save succeeded.
                    If (Len(spExecute.Param("mesaj")) > 0) Then
                        mpMessage.ErrorMessage = spExecute.Param("mesaj")
                    End If

                    ' Clearing comes after the rebind, so the form renders empty for the next
                    ' entry.
                    ResetFields()
                End If
                spExecute = Nothing
            Else
                mpMessage.ErrorMessage = "Completaţi toate câmpurile obligatorii."
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = "Nu se poate adăuga calea.<br />" & ex.Message
        End Try
    End Sub

    Protected Sub btnModifica_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If (ValidateFields(cale_fisier, tip_fisier, activ)) Then
                Dim spExecute As New CStoredProcSQL(Page)
                spExecute.ProcedureName = "L_Cale_Fisier_Salveaza"
                ' Passing the selected id makes L_Cale_Fisier_Salveaza act on that existing row.
                spExecute.AddInt("id_cale_fisier", id_cale_fisier)
                spExecute.AddVarChar("cale_fisier", cale_fisier, 200)
                spExecute.AddInt("tip", tip_fisier)
                spExecute.AddInt("activ", activ)
                spExecute.AddVarcharOut("mesaj", 100)
                Dim ArchiveConn As New SqlConnection(ConfigurationManager.ConnectionStrings("ConnectionStringArchive").ConnectionString)
                spExecute.AddVarChar("DBArchiveName", ArchiveConn.Database, 100)
                spExecute.Run()

                If spExecute.Param("RetVal") <> 0 Then
                    mpMessage.ErrorMessage = "Nu se poate modifica calea."
                Else
                    mpMessage.SuccesfulMessage = "Calea a fost modificată."

                    GridDatabind()

                    If (Len(spExecute.Param("mesaj")) > 0) Then
                        mpMessage.ErrorMessage = spExecute.Param("mesaj")
                    End If

                    ResetFields()
                End If
                spExecute = Nothing
            Else
                mpMessage.ErrorMessage = "Completaţi toate câmpurile obligatorii."
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = "Nu se poate modifica calea.<br />" & ex.Message
        End Try
    End Sub

    Protected Sub btnSterge_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            eroare = False

            ' No row is selected while the id is still zero, so nothing is sent to the database.
            If (id_cale_fisier = 0) Then
                mpMessage.ErrorMessage = "Selectaţi mai întâi o intrare din listă."
                eroare = True
            End If

            If eroare = False Then
                Dim spExecute As New CStoredProcSQL(Page)
                spExecute.ProcedureName = "L_Cale_Fisier_Sterge"
                spExecute.AddInt("id_cale_fisier", id_cale_fisier)
                Dim ArchiveConn As New SqlConnection(ConfigurationManager.ConnectionStrings("ConnectionStringArchive").ConnectionString)
                spExecute.AddVarChar("DBArchiveName", ArchiveConn.Database, 100)
                spExecute.Run()
                ' The procedure gets only the id and the archive database name, and a nonzero
                ' RetVal counts as failure.
                If spExecute.Param("RetVal") <> 0 Then
                    mpMessage.ErrorMessage = "Ştergerea a eşuat."
                Else
                    mpMessage.SuccesfulMessage = "Înregistrarea a fost ştearsă din baza de date."

                    GridDatabind()

                    ResetFields()
                End If
                spExecute = Nothing
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = "Ştergerea a eşuat.<br />" & ex.Message
        End Try
    End Sub

    Protected Sub btnReset_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ResetFields()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Both paging and sorting rerun the same unfiltered query.
    ''' </summary>
    Protected Sub grdCaleFisiere_PageIndexChanging(ByVal sender As Object, ByVal e As GridViewPageEventArgs) Handles grdCaleFisiere.PageIndexChanging
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub grdCaleFisiere_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles grdCaleFisiere.Sorting
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Private Sub GridDatabind()
        Dim selectCommandText As String = "SELECT id_cale_fisier, cale_fisier, tip, activ FROM v_L_Cale_Fisier WITH(NOLOCK) "
        ' Session keeps the query text under dataSetExport, not the data it returns.
        Session("dataSetExport") = selectCommandText
        grdCaleFisiere.DataSource = SqlHelper.ExecuteDataset(Me.ConnectionString, Data.CommandType.Text, selectCommandText)
        grdCaleFisiere.DataBind()
    End Sub

    ''' <summary>
    ''' Maps the type codes to labels: for example 1 gives Comunicări, and any code outside 0 to 2
    ''' gives an empty string.
    ''' </summary>
    Protected Function FormatDocumentType(ByVal intDocumentType As Integer) As String
        Dim strDocumentType As String = String.Empty

        Select Case intDocumentType
            Case 0
                strDocumentType = "Citaţii"
            Case 1
                strDocumentType = "Comunicări"
            Case 2
                strDocumentType = "Documente"
        End Select

        Return strDocumentType
    End Function

    ''' <summary>
    ''' Values for a blank new entry: type 0 selects the first option and activ 1 leaves the
    ''' checkbox ticked.
    ''' </summary>
    Private Sub ResetFields()
        actiune = ""
        id_cale_fisier = 0
        cale_fisier = ""
        tip_fisier = 0
        activ = 1
    End Sub

    ''' <summary>
    ''' The parameters and the result are untyped, so comparisons bind late; the activ parameter
    ''' hides the field of the same name. Example: cale "x", tip 3, activ 1 sets tip_bun to False
    ''' and returns False.
    ''' </summary>
    Private Function ValidateFields(ByVal cale, ByVal tip, ByVal activ)
        Dim toate_bune, cale_buna, tip_bun, activ_bun As Object
        cale_buna = True
        tip_bun = True
        activ_bun = True
        eroare = False

        '-- Verificam daca exista cale
        If (cale = "") Then
            cale_buna = False
            ' Only an empty path is flagged on screen, through the label's CSS class; bad type or
            ' activ values just fail the result.
            lblCaleFisiere.CssClass = "mesajEroare"
        End If

        '-- Verificam daca exista tip
        tip_bun = False
        Select Case tip
            Case 0 'Citatie
                tip_bun = True
            Case 1 'Comunicare
                tip_bun = True
            Case 2 'Document
                tip_bun = True
        End Select

        '-- Verificam daca exista activ
        activ_bun = False
        Select Case activ
            Case 0
                activ_bun = True
            Case 1
                activ_bun = True
        End Select

        If ((cale_buna = True) And (tip_bun = True) And (activ_bun = True)) Then
            toate_bune = True
        Else
            toate_bune = False
        End If

        Return toate_bune
    End Function

    Protected Sub grdCaleFisiere_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles grdCaleFisiere.RowDataBound
        ' Cell 1 is assumed to hold the tip column, and its numeric code is replaced by the label,
        ' so 2 shows as Documente.
        If e.Row.RowType = DataControlRowType.DataRow Then e.Row.Cells(1).Text = FormatDocumentType(DataBinder.Eval(e.Row.DataItem, "tip"))
    End Sub

    ' The form's fields, written at phCampuri as the markup wrote them inline.
    Private Sub ScrieCampuri(ByVal w As HtmlTextWriter, ByVal container As Control)
        ' The hidden inputs send actiune empty and carry the selected id back, so the next request
        ' acts on the same row.
        w.Write("<input type=""hidden"" name=""actiune"" /><input type=""hidden"" name=""id_cale_fisier"" value=""" & id_cale_fisier & """ />")
        w.Write("<input type=""text"" name=""cale_fisier"" size=""80"" maxlength=""200"" value=""" & Inloc(cale_fisier) & """ /> <select name=""tip_fisier"">")
        ' The options use the same codes 0 to 2 that ValidateFields accepts, and the one matching
        ' tip_fisier is preselected.
        For i As Integer = 0 To 2
            w.Write("<option value=""" & i & """" & IIf(tip_fisier = i, " selected", "") & ">" & FormatDocumentType(i) & "</option>")
        Next
        ' The box posts 1 only when ticked, and it renders ticked only when activ is 1.
        w.Write("</select> <input type=""checkbox"" name=""activ"" value=""1""" & IIf(activ = 1, " checked", "") & " />Activ")
    End Sub

End Class
