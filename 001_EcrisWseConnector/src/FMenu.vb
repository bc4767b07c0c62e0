' Renders the tab menu for a case's pages straight into the hosting page's response as an HTML
' list. DrawMenu resolves the case id, marks the tab matching the current page and looks up a
' hearing to link the hearing tab to. It also appends optional archive and audio links taken from
' master configuration. WriteElementLi writes each standard tab, and GetPage extracts a file name
' from a path. The resolved id is kept in _id_dosar, which WriteElementLi reads, so DrawMenu must
' set it before writing tabs.
Imports Microsoft.VisualBasic

Imports System.Web
Imports System.Web.UI.WebControls

Imports ECRIS.Court
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities

Public Class FMenu
    ''' <summary>
    ''' Set at the top of DrawMenu and appended as id_dosar to every link.
    ''' </summary>
    Private _id_dosar As Long
#Region "METODA CE DESENEAZA MENIU-l"
    Dim _currentPage As String
    Dim myPage As PageBase
    ''' <summary>
    ''' Keeps the page whose Response, URL resolution and parameters all output and lookups use.
    ''' </summary>
    Public Sub New(ByRef _page As PageBase)
        myPage = _page
        Err.Clear()
    End Sub

    Public Sub DrawMenu()

        ' The page's id_dosar wins unless it is empty or "0"; otherwise the id_dosar request
        ' parameter is used. Any conversion failure writes a "case not found" message and ends the
        ' response, so the menu is not drawn without an id.
        Try
            If myPage.id_dosar IsNot Nothing Then
                If Not myPage.id_dosar.Equals(String.Empty) And Not Convert.ToString(myPage.id_dosar) = "0" Then
                    _id_dosar = Convert.ToInt64(myPage.id_dosar)
                Else
                    _id_dosar = Convert.ToInt64(myPage.GetParamValue("id_dosar"))
                End If
            Else
                _id_dosar = Convert.ToInt64(myPage.GetParamValue("id_dosar"))
            End If
        Catch ex As Exception
            myPage.Response.Write("<div align=""center"" Class=""mesajEroare"">Dosar inexistent</div>")
            myPage.Response.End()
        End Try

        ' VB array bounds are inclusive, so these arrays have 11 slots. Slots 0 to 9 map to the
        ' tabs below, and slot 10 is never selected, staying "" as the class of the external
        ' links.
        Const ACTIVE_MENU = 10

        Dim menuClass(ACTIVE_MENU) As String
        Dim imgClass(ACTIVE_MENU) As String

        For i As Integer = 0 To menuClass.Length - 1
            menuClass(i) = ""
            imgClass(i) = "FMenuUnsel"
        Next

        ' Without a stored page name, the file name is cut from the app-relative path; for
        ' example, "~/dosar_parti.aspx" gives "dosar_parti.aspx". A page not listed below leaves
        ' every tab unselected.
        If myPage.pagina_curenta Is Nothing Then
            _currentPage = Me.GetPage(myPage.Request.AppRelativeCurrentExecutionFilePath)
        Else
            _currentPage = myPage.pagina_curenta
        End If
        Select Case _currentPage
            Case "dosar_info_generale.aspx"
                menuClass(0) = "Selected"
                imgClass(0) = "FMenuSel"
            Case "dosar_fisa.aspx"
                menuClass(1) = "Selected"
                imgClass(1) = "FMenuSel"
            Case "dosar_parti.aspx"
                menuClass(2) = "Selected"
                imgClass(2) = "FMenuSel"
            Case "dosar_participanti.aspx"
                menuClass(3) = "Selected"
                imgClass(3) = "FMenuSel"
            Case "dosar_parti_ordonare.aspx"
                menuClass(4) = "Selected"
                imgClass(4) = "FMenuSel"
            Case "dosar_documente.aspx"
                menuClass(5) = "Selected"
                imgClass(5) = "FMenuSel"
            Case "dosar_termene.aspx"
                menuClass(6) = "Selected"
                imgClass(6) = "FMenuSel"
            Case "dosar_citative.aspx"
                menuClass(7) = "Selected"
                imgClass(7) = "FMenuSel"
            Case "dosar_taxe_edit.aspx"
                menuClass(8) = "Selected"
                imgClass(8) = "FMenuSel"
            Case "dosar_sedinta.aspx"
                menuClass(9) = "Selected"
                imgClass(9) = "FMenuSel"
        End Select

        Dim nextSession
        Dim id_sedinta
        Dim strSQL As String
        Dim sql As CSQL_sql = New CSQL_sql(myPage)
        ' The hearing tab targets the earliest hearing dated now or later. If there is none, it
        ' targets the most recent past one. With no hearing at all, id_sedinta is 0.
        strSQL = "SELECT TOP 1 id_sedinta, data FROM v_Sedinta_Dosar WITH (NOLOCK) WHERE id_dosar = " & _id_dosar & " AND data >= GETDATE() ORDER BY data ASC"
        sql.OpenX(strSQL)
        If sql.EOF Then
            strSQL = "SELECT TOP 1 id_sedinta, data FROM v_Sedinta_Dosar WITH (NOLOCK) WHERE id_dosar = " & _id_dosar & " ORDER BY data DESC"
            sql.OpenX(strSQL)
            If sql.EOF Then
                id_sedinta = 0
                nextSession = ""
            Else
                id_sedinta = sql.Da("id_sedinta")
                nextSession = myPage.Date2String(sql.Da("data"))
            End If
        Else
            id_sedinta = sql.Da("id_sedinta")
            nextSession = myPage.Date2String(sql.Da("data"))
        End If

        myPage.Response.Write("<div id=""NAV3"">" & vbCrLf)
        myPage.Response.Write("<ul>" & vbCrLf)
        WriteElementLi(menuClass(0), imgClass(0), "dosar_info_generale.aspx", "Inf.generale")
        WriteElementLi(menuClass(1), imgClass(1), "dosar_fisa.aspx", "Fişa dosarului")
        WriteElementLi(menuClass(2), imgClass(2), "dosar_parti.aspx", "Părţi")
        WriteElementLi(menuClass(3), imgClass(3), "dosar_participanti.aspx", "Participanţi")
        WriteElementLi(menuClass(4), imgClass(4), "dosar_parti_ordonare.aspx", "Ordonare părţi")
        WriteElementLi(menuClass(5), imgClass(5), "dosar_documente.aspx", "Documente în dosar")
        WriteElementLi(menuClass(6), imgClass(6), "dosar_termene.aspx", "Termene")
        WriteElementLi(menuClass(7), imgClass(7), "dosar_citative.aspx", "Citaţii/Citative/Comunicări")
        WriteElementLi(menuClass(8), imgClass(8), "dosar_taxe_edit.aspx", "Taxe")
        ' When Utilities.HasValue accepts id_sedinta, the tab links to dosar_sedinta.aspx with
        ' both ids. Otherwise it is written as plain text without a link.
        If Utilities.HasValue(id_sedinta, True) Then
            myPage.Response.Write("<li class=""" & menuClass(9) & """><a class=""" & imgClass(9) & """ href=""" & myPage.ResolveUrl("~/dosar_sedinta.aspx?id_dosar=") & _id_dosar & "&id_sedinta=" & id_sedinta & """ >Şedinţa</a></li>" & vbCrLf)
        Else
            myPage.Response.Write("<li class=""FMenuUnsel"" >Şedinţa</li>" & vbCrLf)
        End If

        Dim masterConfigController As MasterConfigController = New MasterConfigController()
        Dim mcArhivaInstantaCUP As MasterConfig

        mcArhivaInstantaCUP = masterConfigController.GetParameters("links_to_the_archiving_database")
        ' A link is added only when the returned record carries the requested parameter name and a
        ' value. Each "*" in the configured template is replaced by the case id; for example,
        ' "...dosar=*" with case 1234 becomes "...dosar=1234".
        If mcArhivaInstantaCUP.Nume_parametru = "links_to_the_archiving_database" And mcArhivaInstantaCUP.Valoare_str <> Nothing Then
            myPage.Response.Write("<li class=""" & menuClass(10) & """><a target=""blank_"" href=""" & mcArhivaInstantaCUP.Valoare_str.Replace("*", _id_dosar) & """ class=""FMenuUnsel"">Arhivă documente</a></li>" & vbCrLf)
        End If

        Dim mcFisiereAudioInstanta As MasterConfig
        mcFisiereAudioInstanta = masterConfigController.GetParameters("links_to_the_audio_files")
        If mcFisiereAudioInstanta.Nume_parametru = "links_to_the_audio_files" And mcFisiereAudioInstanta.Valoare_str <> Nothing Then
            myPage.Response.Write("<li class=""" & menuClass(10) & """><a target=""blank_"" class=""FMenuUnsel"" href=""" & mcFisiereAudioInstanta.Valoare_str.Replace("*", _id_dosar) & """ >Fişiere audio</a></li>" & vbCrLf)
        End If
        myPage.Response.Write("</ul>" & vbCrLf)
        myPage.Response.Write("</div><br />" & vbCrLf)

    End Sub

    ''' <summary>
    ''' Tab links use ResolveClientUrl, a path relative to the current request, while the hearing
    ''' tab uses ResolveUrl, a root-relative path. The title is written as given.
    ''' </summary>
    Private Sub WriteElementLi(ByVal liClass As String, ByVal anchorClass As String, ByVal link As String, ByVal title As String)
        myPage.Response.Write( _
            String.Format("<li class=""{0}""><a class=""{1}"" href=""{2}?id_dosar={3}"">{4}</a></li>", _
                liClass, anchorClass, myPage.ResolveClientUrl("~/" + link), _id_dosar, title))
    End Sub

    ''' <summary>
    ''' Returns the text after the last '/'. With no '/', LastIndexOf gives -1, so crtPos is 0 and
    ''' the whole string comes back. For example, "a/b/c.aspx" gives "c.aspx".
    ''' </summary>
    Private Function GetPage(ByVal page As String) As String
        Dim crtPos As Integer
        crtPos = page.LastIndexOf("/") + 1
        GetPage = page.Substring(crtPos, page.Length - crtPos)
    End Function


#End Region

End Class
