' Helpers for the IXRIDEX pages. A rendered web control is saved as a Word-formatted .doc in a
' folder read from the database. WriteFileToDisk renders the control, FormatHtmlDocument wraps it
' in a page, PutStringToFile writes it, and ReportsUtilities lays it out. GetDocumentText pulls
' plain text from a stored .doc by running Word on a temporary copy and then tidying the line
' breaks. The remaining helpers read dossier and court data. SearchCompany queries the
' company-check web service, attaching a machine certificate when one is configured.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.IO
Imports System.Text

Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities
Imports System.Text.RegularExpressions
Imports System.Configuration
Imports System.Security.Cryptography.X509Certificates

Partial Public Class IxridexUtilities

#Region "Utility Methods"


    ''' <summary>
    ''' Salvez documentul citatie IXRIDEX
    ''' </summary>
    Public Shared Function SaveCitatieAsDoc(id_dosar As Long, id_citativ As Long, context As HttpContext, citatieControl As System.Web.UI.Control) As String
        ' Verific Calea unde trebuie salvat fisierul
        Dim connStr As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        ' Reads the folder stored for this dossier and citation pair; only the first row is used.
        Dim sSQL As String = String.Empty
        sSQL &= "SELECT TOP 1 "
        sSQL &= " cale_fisier "
        sSQL &= "FROM v_Citativ_Citatie_Parte "
        sSQL &= "WHERE id_dosar=@id_dosar AND id_citativ =@id_citativ"
        Dim params As SqlParameter()
        params = New SqlParameter(2) {}
        params(1) = New SqlParameter()
        params(1).ParameterName = "@id_dosar"
        params(1).SqlDbType = SqlDbType.BigInt
        params(1).Value = id_dosar
        params(2) = New SqlParameter()
        params(2).ParameterName = "@id_citativ"
        params(2).SqlDbType = SqlDbType.BigInt
        params(2).Value = id_citativ


        Dim caleFisier As String = String.Empty
        Dim ds As DataSet = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(connStr, CommandType.Text, sSQL, params)

        ' When no row matches, the folder stays empty and Path.Combine returns the bare file name.
        ' That name resolves against the process's current directory.
        If ds.Tables(0).Rows.Count > 0 Then
            caleFisier = Utilities.GetValueAsString(ds.Tables(0).Rows(0)("cale_fisier"))
        End If
        ' For example, id_dosar 42 in folder D gives D\42-ixridex.doc. SaveComunicareAsDoc uses the
        ' same name, so saving either document for a dossier into the same folder replaces the
        ' other's file.
        caleFisier = Path.Combine(caleFisier, String.Format("{0}-ixridex.doc", id_dosar))

        Dim LinkPrintPage As String = String.Format("~/ixridex/IxridexCitatie.aspx?id_dosar={0}&id_citativ={1}", id_dosar, id_citativ)


        ' The file is written before the path is returned, so callers receive a path to a
        ' finished, formatted document.
        WriteFileToDisk(caleFisier, citatieControl)

        Return caleFisier
    End Function

    ''' <summary>
    ''' Salvez documentul comunicare IXRIDEX
    ''' </summary>
    Public Shared Function SaveComunicareAsDoc(id_dosar As Long, id_sedinta As Long, context As HttpContext, comunicareControl As System.Web.UI.Control) As String
        ' Verific Calea unde trebuie salvat fisierul
        Dim connStr As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim sSQL As String = String.Empty
        sSQL &= "SELECT TOP 1 "
        sSQL &= " cale_fisier "
        sSQL &= "FROM v_Comunicare_Parte_Participant "
        sSQL &= "WHERE id_dosar=@id_dosar AND id_sedinta = @id_sedinta"
        Dim params As SqlParameter()
        params = New SqlParameter(2) {}
        params(1) = New SqlParameter()
        params(1).ParameterName = "@id_dosar"
        params(1).SqlDbType = SqlDbType.BigInt
        params(1).Value = id_dosar
        params(2) = New SqlParameter()
        params(2).ParameterName = "@id_sedinta"
        params(2).SqlDbType = SqlDbType.BigInt
        params(2).Value = id_sedinta


        Dim caleFisier As String = String.Empty
        Dim ds As DataSet = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(connStr, CommandType.Text, sSQL, params)

        ' Same fallback as for the summons: with no row, only the file name remains.
        If ds.Tables(0).Rows.Count > 0 Then
            caleFisier = Utilities.GetValueAsString(ds.Tables(0).Rows(0)("cale_fisier"))
        End If
        ' Same naming as the summons: id_dosar 42 gives 42-ixridex.doc.
        caleFisier = Path.Combine(caleFisier, String.Format("{0}-ixridex.doc", id_dosar))

        Dim LinkPrintPage As String = String.Format("~/ixridex/IxridexComunicare.aspx?id_dosar={0}&id_sedinta={1}", id_dosar, id_sedinta)


        WriteFileToDisk(caleFisier, comunicareControl)

        Return caleFisier
    End Function


    ''' <summary>
    ''' The order matters. The control is rendered to HTML in memory, wrapped into a full page,
    ''' written to disk, and only then formatted by Word, which works on the file already on disk.
    ''' </summary>
    Public Shared Sub WriteFileToDisk(filePath As String, contentControl As System.Web.UI.Control)
        Dim html As String
        Using sw As New StringWriter()
            Using hw As New HtmlTextWriter(sw)
                contentControl.RenderControl(hw)
                ' The HtmlTextWriter writes into the StringWriter, so reading InnerWriter gives
                ' all the markup rendered by the control.
                html = hw.InnerWriter.ToString()
            End Using
        End Using

        html = FormatHtmlDocument(html)
        PutStringToFile(html, filePath)

        FormatWordDocument(filePath)
    End Sub

    ''' <summary>
    ''' Lays out the summons or communication file as a letter: A4 portrait, 10pt, 0.7in margins.
    ''' </summary>
    Public Shared Sub FormatWordDocument(filePath As String)
        ReportsUtilities.FormatWordDocument(filePath, False, False, 10, 0.7)
    End Sub

    ''' <summary>
    ''' Wraps a rendered fragment in an XHTML page, so the .doc file is a complete HTML document
    ''' that Word can open.
    ''' </summary>
    Public Shared Function FormatHtmlDocument(innerHtml As String)
        Dim html As String = String.Empty
        html &= "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf
        html &= "<html xmlns=""http://www.w3.org/1999/xhtml"" >" & vbCrLf
        ' The page declares windows-1250. PutStringToFile writes with Encoding.Default, the
        ' machine's ANSI code page, so the two agree only where that code page is 1250.
        html &= "<head><meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1250"" /></head>"
        html &= "<body>" & vbCrLf
        html &= innerHtml & vbCrLf
        html &= "</body>" & vbCrLf
        html &= "</html>" & vbCrLf

        Return html
    End Function

    Public Shared Sub PutStringToFile(sText As String, filePathName As String)
        ' Passing False for append means any existing file at this path is overwritten rather than
        ' extended.
        Dim writer As New StreamWriter(filePathName, False, System.Text.Encoding.[Default])
        writer.Write(sText)
        writer.Close()
    End Sub

    ''' <summary>
    ''' Returns the plain text of a stored .doc document. It returns Nothing when no matching row or
    ''' content exists.
    ''' </summary>
    Public Shared Function GetDocumentText(id_document As Long, tempFolder As String) As String
        Dim connStr As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim sSQL As String = String.Empty
        sSQL &= "SELECT TOP 1 DocumentContent "
        sSQL &= "FROM v_Document "
        ' Only rows with content and the .doc extension qualify, so other formats yield Nothing.
        sSQL &= "WHERE id_document=@id_document AND DocumentContent IS NOT NULL AND Extension=N'.doc'"
        Dim params As SqlParameter()
        params = New SqlParameter(1) {}
        params(1) = New SqlParameter()
        params(1).ParameterName = "@id_document"
        params(1).SqlDbType = SqlDbType.BigInt
        params(1).Value = id_document


        Dim caleFisier As String = String.Empty
        Dim documentContent As Byte() = Nothing

        Dim resultText As String = Nothing


        Dim ds As DataSet = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(connStr, CommandType.Text, sSQL, params)

        If ds.Tables(0).Rows.Count > 0 Then
            documentContent = DirectCast(ds.Tables(0).Rows(0)("DocumentContent"), Byte())
        End If

        If documentContent Is Nothing Then
            Return Nothing
        End If

        ' generez doc temporar
        Dim fileName As String = System.IO.Path.Combine(tempFolder, String.Format("{0}-text.doc", id_document))

        File.WriteAllBytes(fileName, documentContent)

        Dim sb As StringBuilder
        Dim oWordApp As New Microsoft.Office.Interop.Word.Application()

        Try
            oWordApp.Documents.Open(fileName)

            ' make sure it's not visible
            oWordApp.Visible = False

            ' Selecting the whole active document makes Selection.Text return all of its text.
            oWordApp.ActiveDocument.Select()

            sb = New StringBuilder(oWordApp.Selection.Text)
        Finally
            ' Runs even when opening fails. It closes the document without saving and quits Word,
            ' so no Word process is left behind. The temp file is then deleted.
            If oWordApp IsNot Nothing Then
                ' dau quit in aplicatia de word
                'daca avem document activ dam si close

                If oWordApp.Documents.Count > 0 Then
                    oWordApp.ActiveDocument.Close(Microsoft.Office.Interop.Word.WdSaveOptions.wdDoNotSaveChanges)
                End If
                oWordApp.Quit()

                oWordApp = Nothing
            End If


            File.Delete(fileName)

        End Try

        ' Word separates paragraphs with CR. The two replacements turn each CR into CRLF, so
        ' "a\rb" becomes "a\r\nb". A CRLF already present turns into extra blank lines, which the
        ' regexes below remove.
        sb.Replace(vbLf, vbCrLf)
        sb.Replace(vbCr, vbCrLf)
        ' Removes lines holding only whitespace, together with the whitespace that follows them.
        resultText = Regex.Replace(sb.ToString(), "^\s+$[\r\n\t\f\s]*", String.Empty, RegexOptions.Multiline)

        ' Strips leading whitespace from each line. Because \s also matches line breaks, leftover
        ' empty lines go too: "Title", an empty paragraph and "  Body" come out as Title and Body
        ' on consecutive lines.
        resultText = Regex.Replace(resultText, "^\s+", String.Empty, RegexOptions.Multiline)


        Return resultText
    End Function

    Public Shared Function GetNumarNationalByIDDosar(idDosar As Long, session As System.Web.SessionState.HttpSessionState) As String
        Dim retValue As String = Nothing

        ' Creez obiectul dosar
        Dim dosarCtrl As New DossierController()
        Dim newDosar As Dossier
        ' The department comes from the session key "id_departament". Convert.ToInt32 turns a
        ' missing value into 0.
        newDosar = dosarCtrl.GetDosarByDosarIDDepartmentID(idDosar, Convert.ToInt32(session("id_departament")))

        If newDosar IsNot Nothing Then
            retValue = newDosar.Numar_national
        End If


        Return retValue
    End Function


    ''' <summary>
    ''' Fills the ByRef outputs from two lookups. Any output whose row is not found keeps the value
    ''' the caller passed in.
    ''' </summary>
    Public Shared Sub GetDateInstantaDepartament(id_institutie As Integer, id_departament As Integer, ByRef numeInstanta As String, ByRef adresaInstanta As String, ByRef numeSectie As String)

        Dim sql As New CSQL_sql

        ' The IDs are integers, so they are concatenated straight into the SQL text.
        sql.OpenX("SELECT nume, adresa FROM v_N_Institutie_Informatii_Complete NOLOCK WHERE id=" & id_institutie)
        If Not sql.EOF Then
            numeInstanta = sql.Da("nume")
            adresaInstanta = sql.Da("adresa")
        End If
        sql.Close()

        sql.OpenX("select nume from v_Departament NOLOCK where id_departament = " & id_departament)
        If Not sql.EOF Then
            numeSectie = sql.Da("nume")
        End If
        sql.Close()

    End Sub

    ''' <summary>
    ''' Returns a DataSet with one table of companies matching the name, tax code (CUI) or
    ''' registration number sent to the remote service.
    ''' </summary>
    Public Shared Function SearchCompany(nume As String, cui As String, nrRegCom As String) As DataSet

        Dim simoClientCertificateName As String = ConfigurationManager.AppSettings("IXRIDEXClientCertificateSubject")

        Dim ixridex As New SIMOSearchCompany.VerificareDebitorWebServiceImplService()

        Dim request As New SIMOSearchCompany.ReqDebitor()
        ' The timeout comes from IxridexController.DefaultTimeout and applies to the
        ' verificaDebitor call below.
        ixridex.Timeout = IxridexController.DefaultTimeout
        request.cui = cui
        request.denumire = nume
        request.numarInmatriculare = nrRegCom

        ' A client certificate is attached only when the IXRIDEXClientCertificateSubject setting
        ' exists.
        If simoClientCertificateName IsNot Nothing Then
            ' Inject the certificate
            Dim certStoreClient As New X509Store("localMachine", StoreLocation.LocalMachine)
            certStoreClient.Open(OpenFlags.[ReadOnly])
            Dim certCollectionClient As X509Certificate2Collection
            Try
                ' Passing True for validOnly keeps only certificates that pass validation. The
                ' store is closed in Finally even if Find throws.
                certCollectionClient = certStoreClient.Certificates.Find(X509FindType.FindBySubjectName, simoClientCertificateName, True)
            Finally
                certStoreClient.Close()
            End Try

            ' When the setting is present but no valid certificate matches, the call stops here
            ' with an exception and no request is sent.
            If 0 = certCollectionClient.Count Then
                Throw New Exception(String.Format("Nu s-a gasit certificatul de autentificare client"))
            End If

            ' Every matching certificate is attached to the client, not just the first.
            For Each certificate As X509Certificate2 In certCollectionClient
                ixridex.ClientCertificates.Add(certificate)

            Next

        End If

        Dim response As SIMOSearchCompany.ResDebitor = ixridex.verificaDebitor(request)


        ' Intorc datele
        Dim result = New DataSet()

        Dim dt = New DataTable()
        result.Tables.Add(dt)

        dt.Columns.Add("Denumire", GetType(String))
        dt.Columns.Add("NumeReprezentant", GetType(String))
        dt.Columns.Add("CUI", GetType(String))
        dt.Columns.Add("J", GetType(String))

        ' An answer without companies has no detaliiDebitor, which gives the empty table.
        For Each d As SIMOSearchCompany.ResDetaliiDebitor In If(response.detaliiDebitor, New SIMOSearchCompany.ResDetaliiDebitor() {})
            Dim dr As DataRow = dt.NewRow()

            dr("Denumire") = d.denumire
            ' The service answer carries no representative name, so this column is always empty.
            dr("NumeReprezentant") = String.Empty
            dr("CUI") = d.cui
            dr("J") = d.numarInmatriculare
            dt.Rows.Add(dr)
        Next

        Return result
    End Function

#End Region



End Class
