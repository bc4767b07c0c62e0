Imports System.Data.SqlClient
Imports System.Security.Principal
Imports System.Web
Imports System.Web.Security
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data

Imports System.IO

Imports Microsoft.Office.Core
Imports Word = Microsoft.Office.Interop.Word
Imports office = Microsoft.office.core

Imports Microsoft.Vbe.Interop

Imports ECRIS.Court.BusinessLogic

Partial Public Class DocumentEditView
    Inherits CommonPage
    Implements IRequiresSessionState


    Protected WithEvents mpMessage As _controls_wcMessagePlaceholder
    Protected WithEvents frmLog As System.Web.UI.HtmlControls.HtmlForm


    ''' <summary>
    ''' Shared logger for this page type; Page_Load uses it to record failures of the Word round
    ''' trip and of temp-file deletion, since the client only gets a bare status 500 in the first
    ''' case.
    ''' </summary>
    Private Shared ReadOnly logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

#Region " Web Form Designer Generated Code "


#End Region


    Dim tmp_calitate_crt
    ''' <summary>
    ''' Word instance and document are set by CreateWordDocument for each request, and Quit is
    ''' always called on the instance before that method returns.
    ''' </summary>
    Dim wdApp As Microsoft.Office.Interop.Word.Application
    Dim wdDoc As Word.Document
    Dim cmdBar As Microsoft.Office.Core.CommandBar

    ''' <summary>
    ''' CreateDropDownList adds its controls to menu.Controls, so menu must hold a command bar
    ''' before that method is called.
    ''' </summary>
    Dim menu
    Dim save
    Dim rs_ As CSQL_sql
    Dim rss As CSQL_sql
    Dim rss1 As CSQL_sql

    Dim item
    Dim i
    ''' <summary>
    ''' CreateDropDownList reads Range.Text and Result from this field, so it must point at the
    ''' current form field first.
    ''' </summary>
    Dim FormField_var As Microsoft.Office.Interop.Word.FormField
    Dim formFieldName As String = "(undefined)"

    Dim index_control
    Dim Text
    Dim sel_index
    Dim Index

    Dim numar_mag
    Dim id_document
    Dim asp_finalizare
    Dim id_parte
    Dim return_to_page
    Dim back
    Dim preview
    ''' <summary>
    ''' These hold numeric control-type codes that Page_Load assigns; CreateDropDownList passes
    ''' msoControlDropdown to Controls.Add.
    ''' </summary>
    Dim msoControlButton
    Dim msoControlTextEdit
    Dim msoControlDropdown
    Dim msoControlComboBox
    Dim msoControlPopup


    ''' <summary>
    ''' Path parts built in Page_Load: rootpath is the site folder and filepath is the per-session
    ''' temp copy that is streamed and then deleted.
    ''' </summary>
    Dim rootpath
    Dim filename
    Dim filepath
    Dim cale_fisier_doc
    Dim este_doc_pe_disc

    Dim RS As CSQL_sql
    Dim cale_fisier
    Dim cale_fisier_template
    Dim url_upload
    Dim primul
    Dim idp_tmp
    Dim id_calitate_procuror
    Dim id_functie_grefier
    Dim id_functie_magistrat_as
    Dim numar_celula
    Dim Nr
    Dim max

    Dim rs_1 As CSQL_sql
    Dim rs_2 As CSQL_sql
    Dim myStringArray As String()
    Dim sourceString As String
    Dim Text2
    Dim Index2


    Private Const ErrorMessage As String = "ERROR"
    ''' <summary>
    ''' True when the request has v=1; the document content is then read from the version view
    ''' instead of the current one.
    ''' </summary>
    Private IsVersion As Boolean = False
    Dim _masterConfigController As MasterConfigController = New MasterConfigController()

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

    ''' <summary>
    ''' Turns stored content, or the template for the document's type when no content is stored,
    ''' into a temp .doc file. It runs that file through Word to refresh its macros, streams it back
    ''' as application/msword, deletes it, and ends the response.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        id_document = Me.GetParamValue("id_document")
        asp_finalizare = Me.GetParamValue("asp_finalizare")
        id_parte = Me.GetParamValue("id_parte")

        ' A blank or whitespace-only id_parte is normalized to an empty string.
        If Trim(id_parte) = "" Or Len(Trim(id_parte)) = 0 Then
            id_parte = ""
        End If

        id_sedinta = GetParamValue("id_sedinta")

        ' A missing session id defaults to "0".
        If Trim(id_sedinta) = "" Or Len(Trim(id_sedinta)) = 0 Then
            id_sedinta = "0"
        End If

        id_dosar = GetParamValue("id_dosar")
        return_to_page = Me.GetParamValue("return_to_page")

        ' When back is absent it is 0, otherwise ConvertToInt parses it.
        If Me.GetParamValue("back") = "" Then
            back = 0
        Else
            back = ConvertToInt(Me.GetParamValue("back"))
        End If

        ' CInt on an empty or non-numeric id_user raises an exception before any file work starts.
        id_user = CInt(Me.GetParamValue("id_user"))
        preview = GetParamValue("preview")

        If Me.GetParamValue("v") = "1" Then
            IsVersion = True
        End If

        msoControlButton = 1 '  Button.
        msoControlTextEdit = 2 '  TextBox. 
        msoControlDropdown = 3 '  Word.Dropdown. Specifies that the control is a drop-down list box without an editable edit box. MSO
        msoControlComboBox = 4 '  ComboBox. Word.Dropdown.  Specifies that the control is a drop-down
        '  list that includes a text box in which the user can type. MSO
        msoControlPopup = 10

        ' Stripping "web.config" from its mapped path leaves the site folder with a trailing
        ' separator, so relative template paths can be appended directly.
        rootpath = Replace(Me.Server.MapPath("web.config"), "web.config", "")
        ' Session and document ids keep concurrent requests apart; for example, session 42 and
        ' document 7 give "_temp_42_7.doc".
        filename = "_temp_" & Me.Session("id_sesiune") & "_" & id_document & ".doc"
        filepath = rootpath & "Templates\TempDoc\" & filename

        cale_fisier_doc = ""
        este_doc_pe_disc = False

        ' get document content and type
        Dim sqlText As String

        ' Both queries skip rows with null content, so a document without stored content falls
        ' through to its type's template.
        If IsVersion Then
            sqlText = "SELECT id_document,DocumentContent FROM v_Version_DocumentContents WHERE id_document = @id_document AND DocumentContent IS NOT NULL"
        Else
            sqlText = "SELECT id_document,DocumentContent FROM v_DocumentContents WHERE id_document = @id_document AND DocumentContent IS NOT NULL"
        End If

        Dim dr As SqlDataReader = SqlHelper.ExecuteReader(Me.ConnectionString, CommandType.Text, sqlText, New SqlParameter("@id_document", id_document))

        Try
            ' With no content row, the template path comes from the document's type; a missing or
            ' empty path throws an IOException so it reaches the same handler as a failed copy.
            If Not dr.Read Then

                cale_fisier = ""

                RS = New CSQL_sql(Me.Page)
                RS.Open("SELECT cale_fisier FROM v_Document INNER JOIN v_N_TipDocument ON v_Document.id_tipdocument = v_N_TipDocument.id WHERE v_Document.id_document = " & CLng(id_document))

                If Not RS.EOF AndAlso RS.Da("cale_fisier") & "" <> "" Then
                    cale_fisier_template = RS.Da("cale_fisier")
                Else
                    Throw New IO.IOException("Tipul documentului nu a fost gasit.")
                End If

                ' Overwrite allows a leftover temp file for the same session and document to be
                ' replaced, and resetting the attributes clears read-only flags copied from the
                ' template so Word can save it and it can later be deleted.
                File.Copy(rootpath & cale_fisier_template, filepath, True)
                File.SetAttributes(filepath, FileAttributes.Normal)

            Else

                ' The stored column value is written as the whole file body, replacing any earlier
                ' temp file.
                Using fs As FileStream = File.Create(filepath)
                    Using bw As New BinaryWriter(fs)
                        bw.Write(dr.Item("DocumentContent"))
                    End Using
                End Using


            End If
        Catch exc As IO.IOException
            ' Only IO failures are handled here: the message is written into the page and the
            ' method returns before the Word step and Response.End, while Finally still closes the
            ' reader.
            Response.Write("<div class=mesajEroare>" & "Nu se poate copia template-ul: " & exc.Message & "</div>")
            Exit Sub
        Finally
            If Not IsNothing(dr) Then
                dr.Close()
                dr = Nothing
            End If
        End Try


        Try
            ' Word must have saved and closed the file before it is reopened for streaming.
            CreateWordDocument(filepath)

            Response.Clear()

            Using fs As New FileStream(filepath, FileMode.Open)
                Using br As New BinaryReader(fs)
                    Response.ContentType = "application/msword"
                    ' The length comes from the saved file, and CInt limits the read to sizes that
                    ' fit in an Integer.
                    Response.AddHeader("Content-length", fs.Length)
                    Response.AddHeader("Content-disposition", "filename=a.doc")

                    Response.OutputStream.Write(br.ReadBytes(CInt(fs.Length)), 0, fs.Length)
                End Using
            End Using
        Catch ex As Exception
            ' Any failure in the Word step or the streaming discards partial output and headers
            ' and returns a bare 500.
            logger.ErrorFormat("WORD Creation & Download failed, id_document[{0}]: {1}.", id_document, ex)
            Response.Clear()
            Response.ClearHeaders()
            Response.StatusCode = 500
        Finally
            ' The temp file is removed on success and on failure, and a failed delete is only
            ' logged so that Response.End still runs.
            Try
                If IO.File.Exists(filepath) Then
                    IO.File.Delete(filepath)
                End If
            Catch ex As Exception
                logger.ErrorFormat("Temp file deletion failed, id_document[{0}] filepath[{1}]: {2}.", id_document, filepath, ex)
            End Try
        End Try

        ' Ends the request so nothing from the page's markup is appended after the document bytes.
        Response.End()
    End Sub


    ''' <summary>
    ''' Opens the temporary copy in Word, brings its macro code up to the template version and
    ''' saves it in place, so Page_Load can stream it.
    ''' </summary>
    Private Sub CreateWordDocument(ByVal filepath As String)
        ' Each call starts its own Word process, and Quit sits in Finally so the process is shut
        ' down even if opening or updating the document throws.
        wdApp = New Word.Application
        Try
            wdDoc = wdApp.Documents.Open(filepath)
            CheckUpdateMacroCode(wdDoc)
            wdDoc.Save()
            wdDoc.Close()
        Finally
            wdApp.Quit()
        End Try
    End Sub

    ''' <summary>
    ''' Runs sqlStatement. With createTextField and exactly one row, it writes that value straight
    ''' into the current form field. Otherwise it adds a dropdown to menu with a blank first entry
    ''' and then one entry per row, preselecting the entry that matches the field's current result.
    ''' With no rows, the dropdown gets a single entry, ErrorMessage or empty.
    ''' </summary>
    Private Sub CreateDropDownList(ByVal sqlStatement As String, ByVal fieldName As String, ByVal paramName As String, ByVal paramNumber As Integer, ByVal action As String, ByVal controlIndex As Integer, ByVal createTextField As Boolean, ByVal showErrorMessageOnEmpty As Boolean)
        Dim RS As CSQL_sql
        RS = New CSQL_sql(Me.Page)

        Dim i As Integer = 1
        Dim deslasuri As Integer = 1
        Dim val As String = ""
        Dim serieshow As String = ""

        RS.OpenX(sqlStatement)

        If RS.RecordCount <> 0 Then

            If createTextField AndAlso RS.RecordCount = 1 Then
                FormField_var.Range.Text = Me.Inloc(RS.Da(fieldName))
            Else
                item = menu.Controls.Add(msoControlDropdown, controlIndex)
                item.Caption = paramName
                item.OnAction = action
                item.Tag = paramName
                item.AddItem("")
                item.Width = 250
                item.Parameter = paramNumber

                Do Until RS.EOF
                    val = Me.Inloc(RS.Da(fieldName))

                    ' The null test uses the raw column value, so a null row appears as "No entry"
                    ' rather than as the Inloc result.
                    If RS.Da(fieldName) Is Nothing Then
                        item.AddItem("No entry")
                        serieshow = "No entry"
                    Else
                        item.AddItem(Me.Inloc(val))
                        serieshow = Me.Inloc(RS.Da(fieldName))
                    End If

                    ' Entries are 1-based with the blank at 1, so row i sits at i + 1. If the
                    ' third row matches, deslasuri becomes 4; if several rows match, the last one
                    ' wins, and with no match the blank stays selected.
                    If serieshow = FormField_var.Result Then
                        deslasuri = i + 1
                    End If

                    RS.MoveNext()
                    i += 1
                Loop

                item.ListIndex = deslasuri
            End If
        Else
            item = menu.Controls.Add(msoControlDropdown, controlIndex)
            item.Caption = paramName
            item.OnAction = action
            item.Tag = paramName

            item.AddItem(IIf(showErrorMessageOnEmpty, ErrorMessage, String.Empty))

            item.Width = 250
            item.Parameter = paramNumber
            item.ListIndex = deslasuri

        End If

    End Sub

    ''' <summary>
    ''' Compares the number on the first line of the first VBA component with the version that
    ''' Utilities.WordMacroVersion gives for ThisDocument.txt. Only when the document is older does
    ''' it reload the code of every component from text files named after the components. Reading
    ''' VBProject needs Word to allow programmatic access to VBA projects.
    ''' </summary>
    Protected Sub CheckUpdateMacroCode(wdDoc As Word.Document)

        Dim i As Integer
        Dim docModuleVersion As Integer = 1
        Dim templateModuleVersion As Integer = Utilities.WordMacroVersion(Server.MapPath("~/Templates/TemplateCode/ThisDocument.txt"))

        Dim VBProj As VBProject = wdDoc.VBProject
        Dim VBComps As VBComponents = VBProj.VBComponents
        Dim thisDocumentModuleVersion As String = VBComps.Item(1).codemodule.Lines(1, 1)

        If InStr(thisDocumentModuleVersion, "version") Then

            Try
                ' InStr is 1-based and "version" has 7 letters, so Substring(pos + 6) starts just
                ' after the word; for example, "' (version 5)" yields " 5)", which becomes "5"
                ' after Trim and TrimEnd. Unparseable text, or a line without "version", leaves
                ' the version at 1.
                docModuleVersion = Convert.ToInt32(thisDocumentModuleVersion.Substring(InStr(thisDocumentModuleVersion, "version") + 6).Trim().TrimEnd(")"c))
            Catch ex As Exception
                docModuleVersion = 1
            End Try

        End If

        'pentru orice alt modul in afara de ThisDocument
        'nu avem minimum versiune

        If docModuleVersion < templateModuleVersion Then

            ' A missing file or a failed call for any component jumps to the handler, and
            ' components replaced before the failure keep their new code.
            Try
                For i = 1 To VBComps.Count
                    With VBComps.Item(i)
                        .CodeModule.DeleteLines(1, .CodeModule.CountOfLines)
                        .CodeModule.AddFromFile(Server.MapPath(String.Format("~/Templates/TemplateCode/{0}.txt", .Name)))
                    End With
                Next
            Catch ex As Exception

                ' On failure only ThisDocument is overwritten, with the ErrorInsertingModule.txt
                ' code, and the loop stops at the first component with that name.
                For i = 1 To VBComps.Count
                    With VBComps.Item(i)
                        If (.Name = "ThisDocument") Then
                            .CodeModule.DeleteLines(1, .CodeModule.CountOfLines)
                            .CodeModule.AddFromFile(Server.MapPath("~/Templates/TemplateCode/ErrorInsertingModule.txt"))
                            Exit For
                        End If
                    End With
                Next

            End Try

        End If

    End Sub

End Class
