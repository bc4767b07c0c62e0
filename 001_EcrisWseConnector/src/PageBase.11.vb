' Helpers for the shared page base: they read back a referring-page cookie, write the HTML for a
' report-save form and for warning boxes, and manage citation text files stored as "<id>.html" in
' a folder. The deletion methods query the database for citation ids and their folders, then
' remove the matching files from disk. SalvareCitatie writes a file and then records in the
' database that the text exists. CitesteCitatie and CitesteFisier read such files back. Input ids
' that reach SQL text pass through ValoareIdSql first.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpServerUtility
Imports System.Drawing
Imports System.Web.UI.HtmlControls
Imports System.Text
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Utility
Imports ECRIS.Court.Entities


Partial Public Class PageBase
    Inherits System.Web.UI.Page

#Region "Public Properties"

#End Region

#Region "solicitari referer"

    ''' <summary>
    ''' Returns only the page file name from the "URLReferer" cookie, such as "dosar.aspx", or ""
    ''' when no such cookie is present.
    ''' </summary>
    Public Function GetCurrentPageReferer() As String
        Dim retVal As String = ""
        If Request.Cookies.Count > 0 Then
            With Request.Cookies
                ' The loop runs from the last cookie to the first and never exits early, so with
                ' duplicate "URLReferer" cookies the one at the lowest index wins.
                For i = Request.Cookies.Count To 1 Step -1
                    If .Item(i - 1).Name = "URLReferer" Then
                        Dim tmp As String = .Item(i - 1).Value
                        Dim arr1 As String() = Split(tmp, ".aspx")
                        Dim tmp_req As String = arr1(0) & ".aspx"
                        If Len(tmp_req) > 0 Then
                            Dim arr As String() = Split(tmp_req, "/")
                            retVal = Split(arr(UBound(arr)), "?")(0)
                        Else
                            retVal = ""
                        End If
                    End If
                Next
            End With
        End If
        Return retVal
    End Function


    ''' <summary>
    ''' Emits inline script that stores the parent window location in the "URLReferer" cookie
    ''' through a client-side SetCookie call, which is the value GetCurrentPageReferer later parses
    ''' from the request.
    ''' </summary>
    Private Sub SetCurrentPageReferer()
        Dim sb As New StringBuilder
        sb.Append("<script type=""text/javascript"" language=""javascript"">")
        sb.AppendFormat("SetCookie('URLReferer', parent.window.location);")
        sb.Append("</script>")
        Response.Write(sb.ToString())
    End Sub


#End Region

#Region "Surse de date"


    ''' <summary>
    ''' Parameterless entry point; the argument passed on has no effect on the output shown below.
    ''' </summary>
    Public Sub STA_Form()
        STA_Form(Nothing)
    End Sub

    ''' <summary>
    ''' Writes a POST form aimed at the "Sta_Wiz" window that submits a report name together with
    ''' hidden fields describing the current report, so the save page can store it.
    ''' </summary>
    Public Sub STA_Form(ByVal B)

        Response.Write("<form action=pop_STA_Wiz_Save.aspx target=Sta_Wiz class=noprint method=POST class=noprint>" & vbLf)
        ' Apostrophes in the title are replaced with the typographic right quote (U+2019) before
        ' HTML encoding, so the value stays inside the single-quoted attribute.
        Response.Write("<input type=hidden name='titlu' value='" & HttpUtility.HtmlEncode(Replace(Convert.ToString(titlu), "'", ChrW(8217))) & "'>" & vbLf)
        Response.Write("<input type=hidden name='actiune' value=adauga>" & vbLf)
        Response.Write("<input type=hidden name='tip_raport' value='" & HttpUtility.HtmlEncode(Convert.ToString(tip_raport)) & "'>" & vbLf)
        ' string_val holds the current page plus the posted form rebuilt as a query string, so the
        ' saved report can reproduce the same request later.
        Response.Write("<input type=hidden name='string_val' value='" & HttpUtility.HtmlEncode(Convert.ToString(pagina_curenta) & "?" & Utilities.ConvertRequestFormToQueryString(Request)) & "'>" & vbLf)

        Response.Write("<table width=400px cellspacing=0 cellpadding=2 bordercolorlight=#d6dff7 bordercolordark=#FFFFFF border=1 class=noprint>" & vbLf)
        Response.Write("<tr class=RowWiz><th>Nume raport</th></tr>" & vbLf)
        Response.Write("<tr class=RowWizO>" & vbLf)
        Response.Write("<th>" & vbLf)
        ' The "<<<" button runs afisare_pagina('rapoarte.aspx') on the client instead of
        ' submitting the form.
        WriteButtonF("<<<", "afisare_pagina('rapoarte.aspx');")
        Response.Write("<input type=text name=nume_raport size=30>")
        WriteButtonSubmit("Salvează")
        Response.Write("</th>" & vbLf)
        Response.Write("</tr>" & vbLf)
        Response.Write("</table>" & vbLf)
        Response.Write("</form>" & vbLf)

    End Sub


    ''' <summary>
    ''' Writes a full-size centered warning box with a message chosen by nr and a back button that
    ''' calls history.back().
    ''' </summary>
    Public Sub STA_NoRows(ByVal nr)
        Response.Write("<table height=100% width=100% align=center>")
        Response.Write("<tr><th valign=middle>")
        Response.Write("<table cellspacing=0 cellpadding=2 bordercolorlight=red bordercolordark=#FFFFFF border=1 valign=middle rules=none>" & vbLf)
        Response.Write("<tr class=RowWiz_Atentie><th>ATENŢIE !!!</th></tr>" & vbLf)
        Response.Write("<tr class=RowWizO_Atentie>" & vbLf)
        Response.Write("<th>")
        ' Codes 1 to 4 map to fixed messages; any other value leaves the message cell empty but
        ' still draws the box and button.
        Select Case nr
            Case 1
                Response.Write("Vă rugăm să selectaţi cel puţin o informaţie care să fie afişată.")
            Case 2
                Response.Write("Criteriile impuse de dvs au dus la generarea unui raport care nu conţine nici o linie.<br />Vă rugăm verificaţi corectitudinea datelor introduse în formularul anterior.")
            Case 3
                Response.Write("Vă rugăm să completaţi numele raportului în formularul anterior.")
            Case 4
                Response.Write("Criteriile impuse de dvs au dus la generarea unui raport care conţine mai mult de 3000 de linii.<br />Vă rugăm verificaţi opţiunile de filtrare introduse în formularul anterior.")
        End Select
        Response.Write("</th>")
        Response.Write("</tr>" & vbLf)
        Response.Write("<tr class=RowWizO_Atentie>" & vbLf)
        Response.Write("<th>")
        WriteButtonF("<<<", "history.back();")
        Response.Write("</th>")
        Response.Write("</tr>")
        Response.Write("</table>" & vbLf)
        Response.Write("</th></tr></table>")
        Response.Write("</form>" & vbLf)
    End Sub


    ''' <summary>
    ''' Same warning box as STA_NoRows, but the back button navigates to the given link instead of
    ''' using browser history.
    ''' </summary>
    Public Sub STA_NoRows_Link(ByVal nr, ByVal link)
        Response.Write("<table height=100% width=100% align=center>")
        Response.Write("<tr><th valign=middle>")
        Response.Write("<table cellspacing=0 cellpadding=2 bordercolorlight=red bordercolordark=#FFFFFF border=1 valign=middle rules=none>" & vbLf)
        Response.Write("<tr class=RowWiz_Atentie><th>ATENŢIE !!!</th></tr>" & vbLf)
        Response.Write("<tr class=RowWizO_Atentie>" & vbLf)
        Response.Write("<th>")
        Select Case nr
            Case 1
                Response.Write("Vă rugăm să selectaţi cel puţin o informaţie care să fie afişată.")
            Case 2
                Response.Write("Criteriile impuse de dvs au dus la generarea unui raport care nu conţine nici o linie.<br />Vă rugăm verificaţi corectitudinea datelor introduse în formularul anterior.")
            Case 3
                Response.Write("Vă rugăm să completaţi numele raportului în formularul anterior.")
            Case 4
                Response.Write("Criteriile impuse de dvs au dus la generarea unui raport care conţine mai mult de 3000 de linii.<br />Vă rugăm verificaţi opţiunile de filtrare introduse în formularul anterior.")
        End Select
        Response.Write("</th>")
        Response.Write("</tr>" & vbLf)
        Response.Write("<tr class=RowWizO_Atentie>" & vbLf)
        Response.Write("<th>")
        ' link is placed inside a single-quoted JavaScript string, so it must not contain an
        ' apostrophe or the generated script breaks.
        WriteButtonF("<<<", "window.location = '" & link & "'")
        Response.Write("</th>")
        Response.Write("</tr>")
        Response.Write("</table>" & vbLf)
        Response.Write("</th></tr></table>")
        Response.Write("</form>" & vbLf)
    End Sub

#End Region

    ''' <summary>
    ''' Lets through only null, empty, or a comma-separated list of integers, and returns the
    ''' literal NULL for anything else, so only numeric text reaches the concatenated SQL.
    ''' </summary>
    Private Shared Function ValoareIdSql(ByVal valoare As String) As String
        If String.IsNullOrEmpty(valoare) Then
            Return valoare
        End If
        ' Example: " 12 , -3 " matches and is returned as is; "12a" or "1;2" fails and becomes
        ' "NULL", so the comparison becomes "= NULL" instead of carrying that text into the query.
        If System.Text.RegularExpressions.Regex.IsMatch(valoare, "^\s*-?\d+(\s*,\s*-?\d+)*\s*$") Then
            Return valoare
        End If
        Return "NULL"
    End Function

    ''' <summary>
    ''' Deletes the citation files on disk for a case in a given session, limited to the ids in
    ''' id_citatii_DeSters unless it is empty; database rows are only read, not changed.
    ''' </summary>
    Public Function StergereCitatiiCitativ(ByVal id_dosar As String, ByVal id_sedinta As String, ByVal id_citatii_DeSters As String)
        Dim oSql As New CSQL_sql(Me.Page)
        oSql.OpenX("SELECT v_citatie.id_citatie, " & _
            "v_L_Cale_Fisier.cale_fisier " & _
            "from v_sedinta_dosar " & _
            "INNER JOIN v_Citativ ON v_sedinta_dosar.id_dosar = v_citativ.id_dosar " & _
            "INNER JOIN v_citatie ON v_Citativ.id_citativ = v_citatie.id_citativ " & _
            "INNER JOIN v_L_Cale_Fisier ON v_L_Cale_Fisier.id_cale_fisier = v_citatie.id_cale_fisier " & _
            "WHERE v_sedinta_dosar.id_dosar = " & ValoareIdSql(id_dosar) & " AND v_sedinta_dosar.id_sedinta = " & ValoareIdSql(id_sedinta) & _
            IIf(id_citatii_DeSters.Length = 0, "", " AND v_citatie.id_citatie in (" & ValoareIdSql(id_citatii_DeSters) & ")"))
        While Not oSql.EOF
            Dim id_citatie As String = Convert.ToString(oSql.Da("id_citatie"))
            Dim cale_fisier As String = Convert.ToString(oSql.Da("cale_fisier"))

            ' Convert.ToString turns DBNull into "", so the blank checks also skip null columns;
            ' And evaluates every operand, not only up to the first False.
            If Not Utilities.IsNullValue(id_citatie) And Trim(id_citatie).Length > 0 And _
               Not Utilities.IsNullValue(cale_fisier) And Trim(cale_fisier).Length > 0 Then

                ' Example: folder "D:\cit" with id 42 becomes "D:\cit\" and then "D:\cit\42.html";
                ' a folder already ending in "\" gets no second separator.
                If Not cale_fisier.ToString.EndsWith("\") Then
                    cale_fisier += "\"
                End If
                cale_fisier += id_citatie & ".html"

                ' A missing file is skipped silently, so calling this again after a partial
                ' deletion is harmless.
                If IO.File.Exists(cale_fisier) Then
                    IO.File.Delete(cale_fisier)
                End If
            End If

            oSql.MoveNext()
        End While

        ' The result is True whether or not any row or file was found.
        Return True
    End Function
    ''' <summary>
    ''' Same deletion as the three-argument version, over every citation of the case in that
    ''' session, with no id filter.
    ''' </summary>
    Public Function StergereCitatiiCitativ(ByVal id_dosar As String, ByVal id_sedinta As String)
        Dim oSql As New CSQL_sql(Me.Page)
        oSql.OpenX("SELECT v_citatie.id_citatie, " & _
            "v_L_Cale_Fisier.cale_fisier " & _
            "from v_sedinta_dosar " & _
            "INNER JOIN v_Citativ ON v_sedinta_dosar.id_dosar = v_citativ.id_dosar " & _
            "INNER JOIN v_citatie ON v_Citativ.id_citativ = v_citatie.id_citativ " & _
            "INNER JOIN v_L_Cale_Fisier ON v_L_Cale_Fisier.id_cale_fisier = v_citatie.id_cale_fisier " & _
            "WHERE v_sedinta_dosar.id_dosar = " & ValoareIdSql(id_dosar) & " AND v_sedinta_dosar.id_sedinta = " & ValoareIdSql(id_sedinta))
        While Not oSql.EOF
            Dim id_citatie As String = Convert.ToString(oSql.Da("id_citatie"))
            Dim cale_fisier As String = Convert.ToString(oSql.Da("cale_fisier"))

            If Not Utilities.IsNullValue(id_citatie) And Trim(id_citatie).Length > 0 And _
               Not Utilities.IsNullValue(cale_fisier) And Trim(cale_fisier).Length > 0 Then

                If Not cale_fisier.ToString.EndsWith("\") Then
                    cale_fisier += "\"
                End If
                cale_fisier += id_citatie & ".html"

                If IO.File.Exists(cale_fisier) Then
                    IO.File.Delete(cale_fisier)
                End If
            End If

            oSql.MoveNext()
        End While

        Return True
    End Function
    ''' <summary>
    ''' Like StergereCitatiiCitativ, but the query also requires a_fost_editat_textul = 0, so files
    ''' of citations with that flag set stay on disk.
    ''' </summary>
    Public Function StergereCitatiiCitativNeeditate(ByVal id_dosar As String, ByVal id_sedinta As String, ByVal id_citatii_DeSters As String)
        Dim oSql As New CSQL_sql(Me.Page)
        oSql.OpenX("SELECT v_citatie.id_citatie, " & _
            "v_L_Cale_Fisier.cale_fisier " & _
            "from v_sedinta_dosar " & _
            "INNER JOIN v_Citativ ON v_sedinta_dosar.id_dosar = v_citativ.id_dosar " & _
            "INNER JOIN v_citatie ON v_Citativ.id_citativ = v_citatie.id_citativ " & _
            "INNER JOIN v_L_Cale_Fisier ON v_L_Cale_Fisier.id_cale_fisier = v_citatie.id_cale_fisier " & _
            "WHERE v_sedinta_dosar.id_dosar = " & ValoareIdSql(id_dosar) & " AND v_sedinta_dosar.id_sedinta = " & ValoareIdSql(id_sedinta) & " AND v_citatie.a_fost_editat_textul = 0" & _
            IIf(id_citatii_DeSters.Length = 0, "", " AND v_citatie.id_citatie in (" & ValoareIdSql(id_citatii_DeSters) & ")"))
        While Not oSql.EOF
            Dim id_citatie As String = Convert.ToString(oSql.Da("id_citatie"))
            Dim cale_fisier As String = Convert.ToString(oSql.Da("cale_fisier"))

            If Not Utilities.IsNullValue(id_citatie) And Trim(id_citatie).Length > 0 And _
               Not Utilities.IsNullValue(cale_fisier) And Trim(cale_fisier).Length > 0 Then

                If Not cale_fisier.ToString.EndsWith("\") Then
                    cale_fisier += "\"
                End If
                cale_fisier += id_citatie & ".html"

                If IO.File.Exists(cale_fisier) Then
                    IO.File.Delete(cale_fisier)
                End If
            End If

            oSql.MoveNext()
        End While

        Return True
    End Function
    ''' <summary>
    ''' Two-argument form of the flag-filtered deletion, covering all citations of the case in that
    ''' session.
    ''' </summary>
    Public Function StergereCitatiiCitativNeeditate(ByVal id_dosar As String, ByVal id_sedinta As String)
        Dim oSql As New CSQL_sql(Me.Page)
        oSql.OpenX("SELECT v_citatie.id_citatie, " & _
            "v_L_Cale_Fisier.cale_fisier " & _
            "from v_sedinta_dosar " & _
            "INNER JOIN v_Citativ ON v_sedinta_dosar.id_dosar = v_citativ.id_dosar " & _
            "INNER JOIN v_citatie ON v_Citativ.id_citativ = v_citatie.id_citativ " & _
            "INNER JOIN v_L_Cale_Fisier ON v_L_Cale_Fisier.id_cale_fisier = v_citatie.id_cale_fisier " & _
            "WHERE v_sedinta_dosar.id_dosar = " & ValoareIdSql(id_dosar) & " AND v_sedinta_dosar.id_sedinta = " & ValoareIdSql(id_sedinta) & " AND v_citatie.a_fost_editat_textul = 0")
        While Not oSql.EOF
            Dim id_citatie As String = Convert.ToString(oSql.Da("id_citatie"))
            Dim cale_fisier As String = Convert.ToString(oSql.Da("cale_fisier"))

            If Not Utilities.IsNullValue(id_citatie) And Trim(id_citatie).Length > 0 And _
               Not Utilities.IsNullValue(cale_fisier) And Trim(cale_fisier).Length > 0 Then

                If Not cale_fisier.ToString.EndsWith("\") Then
                    cale_fisier += "\"
                End If
                cale_fisier += id_citatie & ".html"

                If IO.File.Exists(cale_fisier) Then
                    IO.File.Delete(cale_fisier)
                End If
            End If

            oSql.MoveNext()
        End While

        Return True
    End Function
    ''' <summary>
    ''' Deletes one "&lt;id&gt;.html" file from director, adding a trailing "\" when needed; returns
    ''' True whether or not the file existed.
    ''' </summary>
    Public Function StergereCitatie1(ByVal id_citatie, ByVal director)
        If Not director.ToString.EndsWith("\") Then
            director += "\"
        End If
        Dim cale_fisier As String = director & id_citatie & ".html"

        If IO.File.Exists(cale_fisier) Then
            IO.File.Delete(cale_fisier)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds the same "&lt;director&gt;\&lt;id&gt;.html" path as the delete and read helpers and
    ''' returns whether that file is present.
    ''' </summary>
    Public Function ExistaCitatie(ByVal id_citatie, ByVal director)
        If Not director.ToString.EndsWith("\") Then
            director += "\"
        End If
        Dim cale_fisier As String = director & id_citatie & ".html"

        Return IO.File.Exists(cale_fisier)
    End Function

    ''' <summary>
    ''' Returns the whole text of "&lt;director&gt;\&lt;id&gt;.html", or Nothing after writing an
    ''' error div to the response when the file does not exist.
    ''' </summary>
    Public Function CitesteCitatie(ByVal id_citatie As String, ByVal director As String)
        If Not director.ToString.EndsWith("\") Then
            director += "\"
        End If
        Dim cale_fisier As String = director & id_citatie & ".html"
        Dim FSO = Interaction.CreateObject("Scripting.FileSystemObject")
        ' The existence check goes through the COM Scripting.FileSystemObject; the actual read
        ' below uses .NET streams.
        If FSO.FileExists(cale_fisier) = False Then
            Response.Write("<div class=mesajEroare>Eroare la citirea citaţiei (" & cale_fisier & "). " & Err.Description & "</div>")
            Return Nothing
        End If

        Dim temp As IO.StreamReader
        ' StreamReader detects a byte-order mark by default, which lets it decode the Unicode
        ' files written by SalvareCitatie.
        temp = New IO.StreamReader(cale_fisier.ToString)
        Dim continut As String = temp.ReadToEnd()
        temp.Close()

        FSO = Nothing
        Return continut
    End Function
    ''' <summary>
    ''' Same read logic as CitesteCitatie for any file name, with ".html" always appended; a missing
    ''' file writes an error div and returns Nothing.
    ''' </summary>
    Public Function CitesteFisier(ByVal nume_fisier As String, ByVal director As String)
        Dim FSO
        Dim cale_fisier As String = ""

        If Not director.ToString.EndsWith("\") Then
            director += "\"
        End If
        cale_fisier = director & nume_fisier & ".html"

        FSO = Interaction.CreateObject("Scripting.FileSystemObject")
        If FSO.FileExists(cale_fisier) = False Then
            Response.Write("<div class=mesajEroare>Eroare la citirea textului (" & cale_fisier & "). " & Err.Description & "</div>")
            Return Nothing
        End If

        Dim temp As IO.StreamReader
        temp = New IO.StreamReader(cale_fisier.ToString)
        Dim continut As String = temp.ReadToEnd()
        temp.Close()

        FSO = Nothing
        Return continut
    End Function
    ''' <summary>
    ''' Saves citation text to "&lt;id&gt;.html" in director and then marks it in the database as
    ''' having text; each stage reports its own error div and returns False, and only full success
    ''' returns True.
    ''' </summary>
    Public Function SalvareCitatie(ByVal id_citatie, ByVal director, ByVal continut)
        Dim fis = Nothing
        Dim d = Nothing
        Dim fso = Nothing
        Try
            fso = Interaction.CreateObject("Scripting.FileSystemObject")
            ' GetFolder fails when the folder does not exist, which is reported together with the
            ' GlobalResources hint and ends the method before any file is written.
            d = fso.GetFolder(director)
        Catch ex As Exception
            If Err.Number <> 0 Then
                Response.Write(String.Format("<div class=""mesajEroare"">Eroare la obţinerea directorului de salvare a citaţiilor ({0}). <br />{1}. <br />{2}</div>", director, Err.Description, Resources.GlobalResources.PageBaseFolderNotExists))
                Return False
            End If
        End Try

        Try
            ' Arguments True and -1 ask FileSystemObject to overwrite an existing file and to
            ' write it as Unicode, so a save replaces any earlier text for the same id.
            fis = d.CreateTextFile(id_citatie & ".html", True, -1)
            fis.Write(continut)
        Catch
            If Err.Number <> 0 Then
                Response.Write("<div class=mesajEroare>Eroare la crearea fişierului citaţiei (" & id_citatie & ".html" & "). " & Err.Description & "</div>")
                Return False
            End If
        Finally
            ' The file is closed in Finally so the handle is released even when Write fails.
            If fis IsNot Nothing Then
                fis.Close()
            End If
        End Try

        Try
            ' Runs only after the file is on disk; if Citatie_Text_Adauga fails, the file stays
            ' written but the method returns False.
            cmd = New CStoredProc(Me.Page)
            cmd.ProcName = "Citatie_Text_Adauga"

            cmd.AddParam("RetVal", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamReturnValue)
            cmd.AddBigInt("id_citatie", id_citatie)
            cmd.AddBoolean("exista_text", True)

            cmd.Run()
        Catch
            If Err.Number <> 0 Then
                Response.Write("<div class=mesajEroare>Eroare la adaugarea textului citaţiei (" & id_citatie & ".html" & "). " & Err.Description & "</div>")
                Return False
            End If
        End Try

        ' Drops the COM object references once the work is done.
        fis = Nothing
        d = Nothing
        fso = Nothing
        Return True
    End Function

End Class
