Imports ECRIS.Court.Entities.NationalNomenclature
Imports ECRIS.Court.BusinessLogic
Imports Microsoft.Office.Interop
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web.UI.WebControls

Partial Class AdminTipdocumentLocal
    Inherits PageBase
    ''' <summary>
    ''' Name of the Word command bar that RemoveWordToolbar deletes from each uploaded template
    ''' after it is saved.
    ''' </summary>
    Protected Const TEMPLATE_TOOLBAR_NAME As String = "TemplateGen"
    ''' <summary>
    ''' Assigning Nothing to an Integer gives 0, so 0 means that no record is selected; every
    ''' handler and helper tests this value against 0.
    ''' </summary>
    Protected _documentID As Integer = Nothing

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The administration's check and log of the request, as its lost markup made them.
        str_date = GetDataAsStringForLogInfo() : LoadAdminSecurity() : CheckAdminSecurity()
        Try
            ' A posted id is read again on every request, postbacks included, so the edit and
            ' delete handlers still know which record is loaded.
            If Request.Params("id") IsNot Nothing Then
                _documentID = Convert.ToInt32(Request.Params("id"))
            End If

            ' The first request fills the grid; with an id it also fills the form from the
            ' database, and without one it shows an empty form.
            If Not IsPostBack Then
                btnComplete.Visible = False
                GridDatabind()

                If _documentID <> 0 Then
                    LoadData()
                    ' Deleting is allowed only while no document uses this type: for id 42 with
                    ' one row in v_document where id_tipdocument = 42, the button is disabled.
                    btnSterge.Enabled = Not docsOfThisTypeExist(_documentID)
                Else
                    InitControls()
                End If

            End If

        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnAdauga_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Me.IsValid Then
                ' A new file is uploaded before the insert, so the record stores its relative
                ' path; with no file chosen the text box keeps whatever path it already holds.
                Dim templateFilePath As String = UploadTemplate()
                If templateFilePath <> String.Empty Then
                    txbCaleFisier.Text = templateFilePath
                End If

                ' Insert passes on the controller's return value unchanged, and this page treats
                ' any negative value as failure.
                If Insert() < 0 Then
                    mpMessage.ErrorMessage = "Eroare la introducerea datelor."
                Else
                    mpMessage.SuccesfulMessage = "Introducerea s-a efectuat."
                    InitControls()
                End If
                ' Resets the label colour that an earlier failed attempt may have turned red.
                txtNumeLBL.Style.Add("color", "Black")
            Else
                mpMessage.ErrorMessage = "Date incomplete."
                ' Of the failed validations, only an empty name gets its own message and a
                ' highlighted label.
                If txbNume.Text = "" Then
                    mpMessage.ErrorMessage = "Numele este necesar."
                    txtNumeLBL.Style.Add("color", "red")
                End If
            End If

        Catch ex As Exception
            mpMessage.ErrorMessage = "Acest tip de document nu poate fi adăugat!." & "<br />" & ex.Message
        End Try
    End Sub

    Protected Sub btnModifica_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Editing needs both valid input and an id that was posted with the request.
            If Me.IsValid And _documentID <> 0 Then
                Dim templateFilePath As String = UploadTemplate()
                If templateFilePath <> String.Empty Then
                    txbCaleFisier.Text = templateFilePath
                End If

                ' Update uses the opposite rule from Insert: only 0 counts as success, and any
                ' other value is reported as failure.
                If Update() <> 0 Then
                    mpMessage.ErrorMessage = "Modificarea a eşuat."
                Else
                    mpMessage.SuccesfulMessage = "Modificarea a reuşit."
                    InitControls()
                End If
                txtNumeLBL.Style.Add("color", "Black")
            Else
                mpMessage.ErrorMessage = "Date incomplete."
                If txbNume.Text = "" Then
                    mpMessage.ErrorMessage = "Numele este necesar. Date incomplete."
                    txtNumeLBL.Style.Add("color", "red")
                End If
            End If

        Catch ex As Exception
            mpMessage.ErrorMessage = "Modificarea a eşuat." & "<br />" & ex.Message
        End Try
    End Sub

    Protected Sub btnSterge_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If _documentID <> 0 Then
                ' Delete also treats only 0 as success.
                If Delete() <> 0 Then
                    mpMessage.ErrorMessage = "Ştergerea a eşuat."
                Else
                    mpMessage.SuccesfulMessage = "Înregistrarea a fost ştearsă din baza de date."
                    ' Clears the form after a successful delete, so the edit and delete buttons
                    ' are hidden again.
                    InitControls()
                End If
            Else
                mpMessage.ErrorMessage = "Date incomplete."
            End If

        Catch ex As Exception
            mpMessage.ErrorMessage = "Ştergerea a eşuat." & "<br />" & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Returns the page to its empty add state and reloads the grid.
    ''' </summary>
    Protected Sub btnComplete_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            InitControls()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Shows the reset button that InitControls hides, so the user can leave a filtered
            ' list.
            btnComplete.Visible = True
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub gvTipDocumentLocal_PageIndexChanging(ByVal sender As Object, ByVal e As GridViewPageEventArgs)
        Try
            ' Re-runs the grid query, using the current name text box as the filter.
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub gvTipDocumentLocal_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

#Region "Business"
    Private Function Insert() As Integer
        Dim document As New N_TipDocument
        Dim nomencController As New NationalNomenclatureController
        Dim result As Integer

        With document
            ' The form maps onto the entity field by field; Update repeats this mapping and also
            ' sets Id, so a new field must be added in both places.
            .Nume = txbNume.Text
            .CaleFisier = txbCaleFisier.Text
            .Necesita_confirmare = cbNecesita_confirmare.Checked
            .Se_editeaza = cbSe_editeaza.Checked
            .Tip_cerere = cbTip_cerere.Checked
            .Tip_in_dosar = cbTip_in_dosar.Checked
            ' The Încheiere checkbox is stored as the marker text "|INCHEIERE|" in Filtru4, and
            ' LoadData tests for exactly this text; when unchecked the field is left as Nothing.
            .Filtru4 = IIf(cbTip_incheiere.Checked, "|INCHEIERE|", Nothing)
            ' The institution comes from the session, so each record belongs to the institution of
            ' the current user.
            .Id_institutie = Session("id_institutie_curenta")
            ' Activ is stored as 1 or 0, not as a Boolean.
            .Activ = IIf(cbActive.Checked, 1, 0)
            .Incoming = cbIncoming.Checked
            .Outgoing = cbOutgoing.Checked
            result = nomencController.Insert_N_TipDocument(document)
        End With

        Return result
    End Function

    Private Function Update() As Integer
        Dim document As New N_TipDocument
        Dim nomencController As New NationalNomenclatureController
        Dim result As Integer

        With document
            .Id = _documentID
            .Nume = txbNume.Text
            .CaleFisier = txbCaleFisier.Text
            .Necesita_confirmare = cbNecesita_confirmare.Checked
            .Se_editeaza = cbSe_editeaza.Checked
            .Tip_cerere = cbTip_cerere.Checked
            .Tip_in_dosar = cbTip_in_dosar.Checked
            .Filtru4 = IIf(cbTip_incheiere.Checked, "|INCHEIERE|", Nothing)
            .Id_institutie = Session("id_institutie_curenta")
            .Activ = IIf(cbActive.Checked, 1, 0)
            .Incoming = cbIncoming.Checked
            .Outgoing = cbOutgoing.Checked
            result = nomencController.Update_N_TipDocument(document)
        End With

        Return result
    End Function

    Private Function Delete() As Integer
        Dim document As New N_TipDocument
        Dim nomencController As New NationalNomenclatureController
        Dim result As Integer

        With document
            ' Only the key is set, so the controller gets an otherwise empty entity.
            .Id = _documentID
            result = nomencController.Delete_N_TipDocument(document)
        End With

        Return result
    End Function
#End Region

#Region "DataBind Grid And Export"
    Private Sub GridDatabind()
        Dim stringBuilderQuery As New StringBuilder

        ' The WHERE 1=1 lets every optional filter begin with AND.
        stringBuilderQuery.Append("SELECT id, nume, cale_fisier, activ FROM v_N_TipDocument_Local WITH(NOLOCK) WHERE 1=1 ")

        If txbNume.Text.Trim() <> String.Empty Then
            ' Single quotes are doubled so the text stays inside the literal; for example, ab'c
            ' becomes AND nume LIKE '%ab''c%'.
            stringBuilderQuery.AppendFormat("AND nume LIKE '%{0}%' ", txbNume.Text.Trim().Replace("'", "''"))
        End If

        stringBuilderQuery.Append("ORDER BY nume ")

        ' The session keeps the SQL text of the last query under this key, not its result rows.
        Session("dataSetExport") = stringBuilderQuery.ToString()
        gvTipDocumentLocal.DataSource = SqlHelper.ExecuteDataset(ConnectionString, Data.CommandType.Text, stringBuilderQuery.ToString())
        gvTipDocumentLocal.DataBind()
    End Sub
#End Region

#Region "Helper functions"
    Private Function docsOfThisTypeExist(ByVal documentTypeID As Integer) As Boolean
        ' The id is an Integer, so the formatted SQL holds only digits; the CASE returns 1 if at
        ' least one document uses the type and 0 if none does.
        Dim sqlq As String = String.Format("select case when exists(select * from v_document where id_tipdocument = {0}) then 1 else 0 end", documentTypeID)
        Dim rezultat As Object = SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, sqlq)
        Return CInt(rezultat) <> 0
    End Function
    ''' <summary>
    ''' Uploads template on server 
    ''' </summary>
    ''' <returns>file location</returns>
    ''' <remarks></remarks>
    Private Function UploadTemplate() As String
        Dim Message As String = ""

        '  Set folder path where file will be saved
        Dim TemplatePath As String = Server.MapPath("~") & "\Templates\Local\"

        ' Each nested check returns "" when nothing was posted, and callers take "" to mean that
        ' the stored path should stay as it is.
        If fuFile.PostedFile IsNot Nothing Then
            If Not String.IsNullOrEmpty(fuFile.PostedFile.FileName) Then
                If fuFile.PostedFile.InputStream IsNot Nothing Then
                    ' FileInfo is built from the client's file name, and only its Name part is
                    ' used, so the folder path the browser sent is dropped.
                    Dim finfo As New IO.FileInfo(fuFile.PostedFile.FileName)

                    ' Only the .doc extension is accepted, in any letter case; the exception is
                    ' caught by the calling handler and shown in the page message.
                    If finfo.Extension.ToLowerInvariant() <> ".doc" Then
                        Throw New Exception("File is not a word document")
                    End If
                    ' Existing templates are never overwritten; a second upload with the same name
                    ' fails before anything is written.
                    If IO.File.Exists(TemplatePath & finfo.Name) Then
                        Throw New Exception("File allready exists")
                    End If
                    fuFile.PostedFile.SaveAs(TemplatePath & finfo.Name)
                    If finfo.Extension.ToLowerInvariant() = ".doc" Then
                        RemoveWordToolbar(TemplatePath & finfo.Name)
                    End If
                    ' The returned path is relative to the site root and has no leading separator,
                    ' matching the folder used in TemplatePath.
                    Return "Templates\Local\" & finfo.Name
                End If
            End If
        End If
        Return ""
    End Function


    ''' <summary>
    ''' Opens the saved file in a Word instance on the server and deletes the template command bar
    ''' from it.
    ''' </summary>
    Private Sub RemoveWordToolbar(ByVal docFileName As Object)
        Dim winword As word._Application = Nothing
        Dim aDoc As word._Document = Nothing

        Try
            winword = New word.Application

            aDoc = winword.Documents.Open(docFileName)
            ' Any failure is ignored, whether Word cannot open the file or the command bar is
            ' missing, so the upload still succeeds.
            aDoc.CommandBars(TEMPLATE_TOOLBAR_NAME).Delete()
        Catch ex As Exception
            ' Do nothing
        Finally
            ' Saves and closes whenever the document was opened, even if deleting the toolbar
            ' failed, and then quits Word so no process stays running.
            If Not aDoc Is Nothing Then
                aDoc.Save()
                aDoc.Close()
            End If

            If Not winword Is Nothing Then
                winword.Quit()
            End If

            winword = Nothing
            aDoc = Nothing
        End Try
    End Sub

    Private Sub LoadData()
        Dim nomencController As NationalNomenclatureController = New NationalNomenclatureController()
        Dim document As N_TipDocument = nomencController.Get_N_TipDocumentById(_documentID)

        If document IsNot Nothing Then
            txbNume.Text = document.Nume
            txbCaleFisier.Text = document.CaleFisier
            ' IIf evaluates both branches; a null value unchecks the box, and a value that is
            ' present is passed through as the checked state.
            cbNecesita_confirmare.Checked = IIf(document.Necesita_confirmare.HasValue, document.Necesita_confirmare, False)
            cbSe_editeaza.Checked = IIf(document.Se_editeaza.HasValue, document.Se_editeaza, False)
            cbTip_cerere.Checked = IIf(document.Tip_cerere.HasValue, document.Tip_cerere, False)
            cbTip_in_dosar.Checked = IIf(document.Tip_in_dosar.HasValue, document.Tip_in_dosar, False)
            ' The box is checked only when Filtru4 equals the marker that Insert and Update write.
            cbTip_incheiere.Checked = IIf(document.Filtru4 = "|INCHEIERE|", True, False)
            cbActive.Checked = IIf(document.Activ = 1, True, False)
            ' Incoming and Outgoing are assigned directly, with no null handling like the flags
            ' above.
            cbIncoming.Checked = document.Incoming
            cbOutgoing.Checked = document.Outgoing
        End If
    End Sub

    ''' <summary>
    ''' Resets the page to add mode by clearing the form, hiding the edit, delete and reset buttons,
    ''' and reloading the grid; because the name box is now empty, the grid shows all rows.
    ''' </summary>
    Private Sub InitControls()
        ClearFields()
        btnModifica.Visible = False
        btnSterge.Visible = False
        btnComplete.Visible = False

        cbIncoming.Checked = False
        cbOutgoing.Checked = False

        GridDatabind()
    End Sub

    ''' <summary>
    ''' Clears every input control; InitControls then clears the two direction checkboxes a second
    ''' time.
    ''' </summary>
    Private Sub ClearFields()
        txbNume.Text = String.Empty
        txbCaleFisier.Text = String.Empty
        cbNecesita_confirmare.Checked = False
        cbSe_editeaza.Checked = False
        cbTip_cerere.Checked = False
        cbTip_in_dosar.Checked = False
        cbTip_incheiere.Checked = False
        cbActive.Checked = False
        cbIncoming.Checked = False
        cbOutgoing.Checked = False
    End Sub
#End Region

End Class
