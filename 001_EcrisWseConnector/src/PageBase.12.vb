' Shared page-base helpers that store and remove per-record HTML and .doc files on disk, load and
' check admin rights, build the admin page head, and check the shape of a CNP. Folder paths come
' from the database by joining a record to v_L_Cale_Fisier, and each file is named after the
' record id plus ".html" or ".doc". LoadAdminSecurity, called from GenerateAdminBodyHeader, sets
' security_user_is_authorised, actiune and actiune__, and CheckAdminSecurity then acts on that
' flag, so it must run after the load. Failures are written into the response as a div with class
' mesajEroare, and the function then returns False.
Imports System
Imports System.Web
Imports System.Web.SessionState
Imports System.IO

Partial Public Class PageBase
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes continut to &lt;director&gt;\&lt;id_comunicare&gt;.html through the COM
    ''' FileSystemObject and replaces any file already there. Returns True on success. Returns False
    ''' if the folder cannot be opened or the file cannot be written, after writing an error div.
    ''' </summary>
    Public Function SalvareComunicare(ByVal id_comunicare, ByVal director, ByVal continut)

        Dim fs = Nothing
        Dim f = Nothing
        Dim f1 = Nothing

        Try
            fs = CreateObject("Scripting.FileSystemObject")
            f1 = fs.GetFolder(director)
        Catch ex As Exception
            ' The Err object reflects the caught exception. Its Description is shown together with
            ' the folder path and a localized hint about the folder.
            If Err.Number Then
                Response.Write(String.Format("<div class=""mesajEroare"">Eroare la obţinerea directorului de salvare textului comunicării ({0}). <br />{1}. <br />{2}</div>", director, Err.Description, Resources.GlobalResources.PageBaseFolderNotExists))
                SalvareComunicare = False
                Exit Function
            End If
        End Try

        Try
            ' CreateTextFile(name, overwrite:=True, unicode:=-1) creates or truncates the file and
            ' writes it as Unicode text.
            f = f1.CreateTextFile(id_comunicare & ".html", True, -1)
            f.Write(continut)
        Catch
            If Err.Number Then
                Response.Write("<div class=mesajEroare>Eroare la crearea fişierului comunicării (" & id_comunicare & ".html" & "). " & Err.Description & "</div>")
                SalvareComunicare = False
                Exit Function
            End If
        Finally
            ' Closes the file even when Write fails, so the handle is released before the False
            ' return.
            If Not f Is Nothing Then f.Close()
        End Try

        f = Nothing
        f1 = Nothing
        fs = Nothing

        SalvareComunicare = True
    End Function


    ''' <summary>
    ''' Deletes the .html file of every communication that belongs to the case id_dosar and session
    ''' id_sedinta. Convert.ToInt64 makes both ids numeric before they are joined into the SQL, and
    ''' throws on non-numeric input. It returns True whether or not any file was found.
    ''' </summary>
    Public Function StergereComunicari(ByVal id_dosar, ByVal id_sedinta)
        Dim rst As New CSQL_sql(Page)
        rst.OpenX("SELECT v_Comunicare.id_comunicare, v_L_Cale_Fisier.cale_fisier from v_Comunicare " & _
        "INNER JOIN v_L_Cale_Fisier ON v_L_Cale_Fisier.id_cale_fisier = v_Comunicare.id_cale_fisier " & _
        "WHERE v_Comunicare.id_dosar = " & Convert.ToInt64(id_dosar) & " AND v_Comunicare.id_sedinta = " & Convert.ToInt64(id_sedinta))

        Dim cale_fisier As String
        Dim id_comunicare As String

        While Not rst.EOF()
            id_comunicare = Convert.ToString(rst.Da("id_comunicare"))
            cale_fisier = Convert.ToString(rst.Da("cale_fisier"))
            ' Convert.ToString turns a DBNull column into an empty string, so the Trim checks skip
            ' rows with no id or no folder. VB's And evaluates all four conditions. For example,
            ' folder "D:\com" and id "15" give "D:\com\15.html".
            If Not IsNullValue(id_comunicare) And Trim(id_comunicare).Length > 0 And Not IsNullValue(cale_fisier) And Trim(cale_fisier).Length > 0 Then
                If Not cale_fisier.ToString.EndsWith("\") Then
                    cale_fisier = cale_fisier + "\"
                End If
                cale_fisier = cale_fisier + id_comunicare + ".html"
                ' A file that is already missing is skipped silently instead of raising an error.
                If IO.File.Exists(cale_fisier) Then
                    IO.File.Delete(cale_fisier)
                End If
            End If
            rst.MoveNext()
        End While

        StergereComunicari = True
    End Function

    ''' <summary>
    ''' Same deletion as StergereComunicari, limited to communications whose data_expediere is NULL.
    ''' Each built path is also echoed into the response, followed by a &lt;br/&gt;.
    ''' </summary>
    Public Function StergereComunicariNetrimise(ByVal id_dosar, ByVal id_sedinta)
        Dim rst As New CSQL_sql(Page)
        rst.OpenX("SELECT v_Comunicare.id_comunicare, v_L_Cale_Fisier.cale_fisier from v_Comunicare " & _
        "INNER JOIN v_L_Cale_Fisier ON v_L_Cale_Fisier.id_cale_fisier = v_Comunicare.id_cale_fisier " & _
        "WHERE v_Comunicare.id_dosar = " & Convert.ToInt64(id_dosar) & " AND v_Comunicare.id_sedinta = " & Convert.ToInt64(id_sedinta) & " AND data_expediere IS NULL")

        Dim cale_fisier As String
        Dim id_comunicare As String

        While Not rst.EOF()
            id_comunicare = Convert.ToString(rst.Da("id_comunicare"))
            cale_fisier = Convert.ToString(rst.Da("cale_fisier"))
            If Not IsNullValue(id_comunicare) And Trim(id_comunicare).Length > 0 And Not IsNullValue(cale_fisier) And Trim(cale_fisier).Length > 0 Then
                If Not cale_fisier.ToString.EndsWith("\") Then
                    cale_fisier = cale_fisier + "\"
                End If
                cale_fisier = cale_fisier + id_comunicare + ".html"
                Response.Write(cale_fisier + "<br/>")
                If IO.File.Exists(cale_fisier) Then
                    IO.File.Delete(cale_fisier)
                End If
            End If
            rst.MoveNext()
        End While

        StergereComunicariNetrimise = True
    End Function

    ''' <summary>
    ''' Writes continut to &lt;folder&gt;\&lt;id_citatie&gt;.html, taking the folder from the
    ''' summons record. It then calls Citatie_Text_Modifica to flag the summons as having edited
    ''' text. The database flag is set only after the file has been written and closed. A summons
    ''' with no row gives an error div and False.
    ''' </summary>
    Public Function ModificaCitatie(ByVal id_citatie, ByVal continut)

        Dim sDirectory As String = ""

        Dim rst As New CSQL_sql(Page)
        rst.OpenX("SELECT v_L_Cale_Fisier.cale_fisier from v_citatie " & _
        "INNER JOIN v_L_Cale_Fisier ON v_L_Cale_Fisier.id_cale_fisier = v_citatie.id_cale_fisier " & _
        "WHERE v_citatie.id_citatie = " & Convert.ToInt64(id_citatie))

        Dim fs = Nothing
        Dim f1 = Nothing
        Dim f = Nothing

        If Not rst.EOF Then
            ' The folder is read from the first row only, since the lookup is by a single
            ' id_citatie.
            sDirectory = rst.Da("cale_fisier")
        Else
            Response.Write("<div class=mesajEroare>Eroare la salvarea citaţiei. Nu există citaţia în baza de date.</div>")
            ModificaCitatie = False
            Exit Function
        End If

        Try
            fs = CreateObject("Scripting.FileSystemObject")
            f1 = fs.GetFolder(sDirectory)
        Catch ex As Exception
            If Err.Number Then
                Response.Write(String.Format("<div class=""mesajEroare"">Eroare la obţinerea directorului de salvare a citaţiilor ({0}). <br />{1}. <br />{2}</div>", sDirectory, Err.Description, Resources.GlobalResources.PageBaseFolderNotExists))
                ModificaCitatie = False
                Exit Function
            End If
        End Try

        ' No Unicode argument is passed here, unlike in SalvareComunicare, so FileSystemObject
        ' creates the file with its default ASCII encoding.
        f = f1.CreateTextFile(id_citatie & ".html", True)

        If Err.Number Then
            Response.Write("<div class=mesajEroare>Eroare la crearea fişierului citaţiei. " + Err.Description + "</div>")
            ModificaCitatie = False
            Exit Function
        End If

        Try
            f.Write(continut)
        Finally
            ' Finally closes the file even if Write throws, before the exception leaves the
            ' function.
            f.Close()
        End Try

        ' marchează în baza de date că citaţia are text editat
        cmd = New CStoredProc(Page)
        cmd.ProcName = "Citatie_Text_Modifica"
        ' The return-value parameter is added first, ahead of the input parameters of the
        ' procedure.
        cmd.AddParam("RetVal", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamReturnValue)
        cmd.AddBigInt("id_citatie", id_citatie)
        ' Both flags are set to True, marking that the text now exists and was edited by hand.
        cmd.AddBoolean("exista_text", True)
        cmd.AddBoolean("a_fost_editat_textul", True)
        cmd.Run()
        f = Nothing
        f1 = Nothing
        fs = Nothing
        ModificaCitatie = True
    End Function

    ''' <summary>
    ''' Reports whether &lt;director&gt;\&lt;nume_fisier&gt;.html exists and adds the backslash only
    ''' when it is missing. For example, "D:\cit" and "7" check "D:\cit\7.html". File.Exists returns
    ''' False rather than throwing for bad or inaccessible paths.
    ''' </summary>
    Public Function ExistaFisier(ByVal nume_fisier, ByVal director)
        Dim existafis As Boolean
        Dim caleFis As String = ""

        If Not director.ToString.EndsWith("\") Then
            director = director + "\"
        End If
        caleFis = director & nume_fisier & ".html"
        existafis = File.Exists(caleFis)

        ExistaFisier = existafis

    End Function

    ''' <summary>
    ''' Deletes &lt;director&gt;\&lt;id_document&gt;.doc if it exists. Nothing happens when either
    ''' argument is null or blank, and the function still returns True.
    ''' </summary>
    Public Function StergeDocument(ByVal id_document, ByVal director)
        Dim fs = CreateObject("Scripting.FileSystemObject")

        If Not IsNullValue(id_document) And Len(Trim(id_document)) > 0 And Not IsNullValue(director) And Len(Trim(director)) > 0 Then

            If Right(director, Len(director)) <> "\" Then
                director = director & "\"
            End If
            ' The director variable is reused to hold the full file path from here on.
            director = director & id_document & ".doc"

            If fs.FileExists(director) = True Then

                fs.DeleteFile(director)

            End If

        End If

        fs = Nothing
        StergeDocument = True
    End Function


    ''' <summary>
    ''' Same existence check as ExistaFisier, but for the .doc extension.
    ''' </summary>
    Public Function ExistaDocument(ByVal nume_fisier, ByVal director)
        Dim existafis As Boolean
        Dim caleFis As String = ""

        If Right(director, Len(director)) <> "\" Then
            director = director & "\"
        End If
        caleFis = director & nume_fisier & ".doc"
        existafis = File.Exists(caleFis)

        ExistaDocument = existafis

    End Function

    ''' <summary>
    ''' Copies document_sursa to document_destinatie through FileSystemObject, overwriting the
    ''' destination. Returns False without touching anything when the source file is absent.
    ''' </summary>
    Public Function MutareDocument(ByVal document_sursa, ByVal document_destinatie)

        Dim fs = CreateObject("Scripting.FileSystemObject")
        Dim f

        If fs.FileExists(document_sursa) = False Then
            MutareDocument = False
        Else
            f = fs.GetFile(document_sursa)
            f.Copy(document_destinatie, True)

            f = Nothing
            fs = Nothing
            MutareDocument = True
        End If

    End Function


    ''' <summary>
    ''' Checks an already-complete path with no folder or extension added.
    ''' </summary>
    Public Function ExistaFisierPeDisc(ByVal cale_fisier)
        Dim existafis As Boolean

        existafis = File.Exists(cale_fisier)

        ExistaFisierPeDisc = existafis

    End Function

    ''' <summary>
    ''' Decides whether the current user may use an admin page and records the requested action. The
    ''' steps run in order: reset the flag, read actiune, check the session, check the role prefix,
    ''' check the database, then look up the interface.
    ''' </summary>
    Public Sub LoadAdminSecurity()
        Dim rst As CSQL
        rst = New CSQL(Page)
        ' The flag starts False, so any early exit leaves the user unauthorised.
        Me.security_user_is_authorised = False
        If GetParamValue("actiune") <> "" Then
            Me.actiune = GetParamValue("actiune")
        Else
            Me.actiune = ""
        End If

        ' An expired session on a page whose name starts with lst_ or pop_ gets an inline message,
        ' and Response.End stops the request there. Other pages are sent to the index page.
        If IsNullValue(Session("id_sesiune"), True) Then
            If Left(pagina_curenta, 4) = "lst_" Or Left(pagina_curenta, 4) = "pop_" Then
                Response.Write("<div align=center class=MesajNoAccess>Sesiunea de lucru a expirat. Va rugăm să vă autentificaţi din nou.</div>")
                Response.End()
            Else
                IndexRedirect()
            End If
        End If
        Dim p
        ' UNIQID is split on "_", and only its first segment is compared. For example, "admin_42"
        ' yields "admin" and passes.
        p = Split(Session("UNIQID"), "_")
        If p(0) <> "admin" Then
            Me.security_user_is_authorised = False
            IndexRedirect()
        Else
            Me.security_user_is_authorised = True
            ' Remembers the current page as the referer for non-popup pages. The prefix test is
            ' case-insensitive.
            If Me.security_user_is_authorised And LCase(Left(pagina_curenta, 4)) <> "pop_" Then
                Session("pagina_referer") = pagina_curenta
            End If
            ' The final decision comes from the database: the user's id_functie must equal the
            ' valoare_int of the id_functie_admin configuration row.
            rst.OpenX("SELECT id_personal FROM v_Personal p INNER JOIN v_Master_Config m ON p.id_functie = m.valoare_int WHERE m.nume_parametru='id_functie_admin' AND p.id_personal =" & Session("id_user"))
            If rst.EOF Then
                Me.security_user_is_authorised = False
            Else
                Me.security_user_is_authorised = True
            End If
        End If
        pagina_curenta_temp = pagina_curenta

        id_interface = DBNull.Value
        ' fisiere_asoc holds pipe-delimited page names, so "|a.aspx|b.aspx|" matches page b.aspx
        ' through the pattern '%|b.aspx|%'. NOLOCK reads without waiting on locks. id_interface
        ' stays DBNull when no row matches.
        rst.OpenX("SELECT id FROM v_local_interfaces WITH(NOLOCK) WHERE admin=1 AND fisiere_asoc LIKE '%|" & Me.pagina_curenta & "|%'")
        If Not rst.EOF Then id_interface = rst.Da("id")

        Me.actiune__ = Me.ConvertActionToActionCode(Me.actiune)

    End Sub

    ''' <summary>
    ''' Maps an action name to a one-letter code. Add gives "A", modify gives "M", delete gives "S"
    ''' and "tipareste" gives "T". Empty, reset, load, read, search and any unknown action give "C";
    ''' for example, "xyz" returns "C".
    ''' </summary>
    Public Function ConvertActionToActionCode(ByVal action As String)
        Dim r As String = String.Empty

        Select Case action
            Case "" : r = "C"
            Case "reset" : r = "C"
            Case "incarca" : r = "C"
            Case "citeste" : r = "C"
            Case PageBase.act_Cauta_ : r = "C"
            Case PageBase.act_Adauga_ : r = "A"
            Case PageBase.act_Modifica_ : r = "M"
            Case PageBase.act_Sterge_ : r = "S"
            Case "tipareste" : r = "T"
            Case Else
                r = "C"
                Exit Select
        End Select

        Return r
    End Function

    ''' <summary>
    ''' Sets mesaj_permisiuni before calling Security_Check.LogAdminOperation, so both outcomes are
    ''' logged. Unauthorised users are redirected only after the log call.
    ''' </summary>
    Public Sub CheckAdminSecurity()
        If Not security_user_is_authorised Then
            Me.mesaj_permisiuni = "Acces neautorizat"
            Security_Check.LogAdminOperation(Page)
            IndexRedirect()
        Else
            Me.mesaj_permisiuni = "Acces permis"
            Security_Check.LogAdminOperation(Page)
        End If
    End Sub

    ''' <summary>
    ''' Admin pages go to the admin index, and all other pages go to the site index.
    ''' Response.Redirect ends the current response.
    ''' </summary>
    Public Sub IndexRedirect()
        If IsAdminPage(Me) Then
            Response.Redirect(Me.ResolveUrl("~/admin/index.aspx"))
        Else
            Response.Redirect(Me.ResolveUrl("~/index.aspx"))
        End If
    End Sub

    ''' <summary>
    ''' Loads the helper functions, then runs the admin security load. It also writes a zero-size
    ''' iframe pointing at ping.aspx into the body.
    ''' </summary>
    Sub GenerateAdminBodyHeader()
        libFunctions()
        Me.LoadAdminSecurity()
        Response.Write("<iframe src=""ping.aspx"" name=""popup_ping"" height=""0"" width=""0""></iframe>" & vbNewLine)
    End Sub

    ''' <summary>
    ''' Fills the page's server-side head with the title prefix, anti-caching meta tags, stylesheets
    ''' and scripts. It is compiled only when BATCH is not defined and does nothing if the page has
    ''' no runat=server head.
    ''' </summary>
    Sub GenerateAdminHeader()
        Dim head As System.Web.UI.HtmlControls.HtmlHead = Page.Header

#If Not BATCH Then
        If Not head Is Nothing Then
            '+ *********************************************************************************************************************
            '+ Setează prefixul tagului <title>.
            head.Title = Me.PageTitlePrefix & " " & Me.Page.Header.Title
            '+ *********************************************************************************************************************

            Dim lc As System.Web.UI.LiteralControl
            Dim meta As System.Web.UI.HtmlControls.HtmlMeta
            Dim link As System.Web.UI.HtmlControls.HtmlLink
            Dim script As System.Web.UI.HtmlControls.HtmlGenericControl

            '****meta generari
            meta = New System.Web.UI.HtmlControls.HtmlMeta
            meta.HttpEquiv = "Expires"
            meta.Content = "Mon, 01 Jan 1990 00:00:00 GMT"

            head.Controls.Add(meta)

            meta = New System.Web.UI.HtmlControls.HtmlMeta
            meta.HttpEquiv = "Last-Modified"
            ' The "r" format gives an RFC 1123 date such as "Mon, 01 Jan 1990 00:00:00 GMT".
            meta.Content = Now.ToUniversalTime().ToString("r")
            head.Controls.Add(meta)

            meta = New System.Web.UI.HtmlControls.HtmlMeta
            meta.HttpEquiv = "Pragma"
            meta.Content = "no-cache"
            head.Controls.Add(meta)

            meta = New System.Web.UI.HtmlControls.HtmlMeta
            meta.HttpEquiv = "Cache-Control"
            meta.Content = "no-cache; must-revalidate; no-store"
            head.Controls.Add(meta)

            meta = New System.Web.UI.HtmlControls.HtmlMeta
            meta.HttpEquiv = "Content-Type"
            ' Declares the windows-1250 charset for the page content.
            meta.Content = "text/html; charset=windows-1250"
            head.Controls.Add(meta)
            '****


            link = New System.Web.UI.HtmlControls.HtmlLink
            link.Attributes.Add("href", "~/css/ecris.css")
            link.Attributes.Add("media", "screen")
            link.Attributes.Add("rel", "stylesheet")
            link.Attributes.Add("type", "text/css")
            head.Controls.Add(link)

            link = New System.Web.UI.HtmlControls.HtmlLink
            link.Attributes.Add("href", "~/css/ecriscommon.css")
            link.Attributes.Add("media", "screen")
            link.Attributes.Add("rel", "stylesheet")
            link.Attributes.Add("type", "text/css")
            head.Controls.Add(link)

            link = New System.Web.UI.HtmlControls.HtmlLink
            link.Attributes.Add("href", "css/menu.css")
            link.Attributes.Add("media", "screen")
            link.Attributes.Add("rel", "stylesheet")
            link.Attributes.Add("type", "text/css")
            head.Controls.Add(link)

            link = New System.Web.UI.HtmlControls.HtmlLink
            ' Paths starting with "../" are resolved by the browser relative to the page URL, so
            ' they assume the page sits one folder below the site root.
            link.Attributes.Add("href", "../calendarEXEC/dhtmlgoodies_calendar.css")
            link.Attributes.Add("media", "screen")
            link.Attributes.Add("rel", "stylesheet")
            link.Attributes.Add("type", "text/css")
            head.Controls.Add(link)

            script = New System.Web.UI.HtmlControls.HtmlGenericControl("script")
            script.Attributes("type") = "text/javascript"
            script.Attributes("src") = "../js/data.js"
            head.Controls.Add(script)

            script = New System.Web.UI.HtmlControls.HtmlGenericControl("script")
            script.Attributes("type") = "text/javascript"
            script.Attributes("src") = "../js/combotree.js"
            head.Controls.Add(script)

            script = New System.Web.UI.HtmlControls.HtmlGenericControl("script")
            script.Attributes("type") = "text/javascript"
            script.Attributes("src") = "../js/combotree_ex.js"
            head.Controls.Add(script)

            script = New System.Web.UI.HtmlControls.HtmlGenericControl("script")
            script.Attributes("type") = "text/javascript"
            ' Only this script is resolved on the server with ResolveClientUrl, so it works from
            ' any folder depth.
            script.Attributes("src") = Page.ResolveClientUrl("~/js/diverse.js")
            head.Controls.Add(script)

            script = New System.Web.UI.HtmlControls.HtmlGenericControl("script")
            script.Attributes("type") = "text/javascript"
            script.Attributes("src") = "../calendarEXEC/dhtmlgoodies_calendar.js"
            head.Controls.Add(script)

            script = New System.Web.UI.HtmlControls.HtmlGenericControl("script")
            script.Attributes("type") = "text/javascript"
            script.Attributes("src") = "../js/script_hover_menu.js"
            head.Controls.Add(script)

            lc = New System.Web.UI.LiteralControl
            ' Hides elements with the noprint class when the page is printed.
            lc.Text = "<style type=""text/css"" media=""print"">.noprint{display:none}</style>"
            head.Controls.Add(lc)
        End If
#End If
    End Sub

    ''' <summary>
    ''' Because of Conditional("RELEASE"), calls to this method are compiled only where the RELEASE
    ''' symbol is defined; elsewhere they are dropped. When it runs, it writes the raw request URL
    ''' followed by ";".
    ''' </summary>
    <System.Diagnostics.Conditional("RELEASE")> _
    Protected Sub OptimizeQuery()
        Response.Write(Request.RawUrl + ";")
    End Sub

    ''' <summary>
    ''' Checks only the shape of a CNP: after trimming it must be exactly 13 characters, and every
    ''' character must pass IsNumeric. For example, " 1234567890123 " passes, while "123456789012A"
    ''' fails at the last character. No check digit is computed.
    ''' </summary>
    Public Function IsCNPValid(ByVal cnp As String) As Boolean

        Dim bIsValid As Boolean

        bIsValid = True

        If String.IsNullOrEmpty(cnp) OrElse cnp.Trim().Length <> 13 Then
            bIsValid = False
        Else
            Dim c As Char
            Dim iIndex As Integer

            For iIndex = 0 To cnp.Trim().Length - 1 Step 1

                c = cnp.Trim().Chars(iIndex)
                If Not IsNumeric(c) Then
                    bIsValid = False
                    Exit For
                End If

            Next

        End If

        Return bIsValid

    End Function


End Class
