' Renders paged, optionally self-refreshing lists inside iframes, plus the common page header.
' Each list keeps its state as a serialized parameter string in session, keyed by TBLPref plus the
' list name. AddAutorefreshTable seeds that state and writes an iframe to creaza_tabel.aspx.
' lstmain, which runs inside that frame, reads the state, applies the paging or sort command, runs
' the caller's init and write steps and saves the updated state back. The header and department
' routines check the session id, then load the chosen department's name and address into session
' for later requests, while WriteHeader and DoDefaultSort read the sort and command values lstmain
' leaves in class-level variables.
Imports System.Web.UI.WebControls
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Runtime.CompilerServices
Imports System.Text
Imports ECRIS.Court.Entities
Imports ECRIS.Court.BusinessLogic
Imports DataTransferUtilities.DataCompression
Imports DataTransferUtilities.FileCompression
Imports System.ComponentModel.ByteConverter
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Interop

Public Partial Class PageBase
    Inherits System.Web.UI.Page




    ' field obligatoriu pentru pagina autosubmit.aspx

    Public Sub AddAutorefreshTable(name, where, nr_linii, height_pixeli, refresh_seconds)
        ' Seeds the state lstmain reads later: pos and count start at 0 and cmd is init, so the
        ' first frame load also clears any sort.
        Dim pl As New CParam

        ' A missing row count or frame height falls back to 10 rows and 550 pixels.
        If IsNullValue(nr_linii) Then nr_linii = 10
        If IsNullValue(height_pixeli) Then height_pixeli = 550

        pl.AddParam("name", name)
        pl.AddParam("cmd", "init")
        pl.AddParam("pos", "0")
        pl.AddParam("count", "0")
        pl.AddParam("height", height_pixeli)
        pl.AddParam("show", nr_linii)
        pl.AddParam("where", where)

        ' refresh_seconds is stored only when it has a value; lstmain first reads it from the
        ' iframe URL and falls back to this stored copy.
        If HasValue(refresh_seconds, True) Then
            pl.AddParam("refresh_seconds", refresh_seconds)
        End If

        ' The key is TBLPref plus the list name, so two lists on one page need different names or
        ' they overwrite each other's paging state.
        Session.Item(TBLPref & name) = pl.CreateString(False, Server)

        ' The ts value from Now.ToOADate() changes on every call, so each frame URL gets a fresh
        ' query string; name lets creaza_tabel.aspx find the session state, and the frame is named
        ' name_iframe.
        Response.Write("<iframe scrolling=""auto"" height=""" & height_pixeli & """ width=""100%"" marginwidth=""0"" marginheight=""0"" frameborder=""0"" vspace=""0"" hspace=""0"" src=""creaza_tabel.aspx?ts=" & Now.ToOADate() & "&cmd=init&name=" & name & "&refresh_seconds=" & refresh_seconds & """ name=""" & name & "_iframe"">" & " </iframe>")
    End Sub

    ''' <summary>
    ''' Rewrites a list frame with cmd=refresh, reusing the height saved by AddAutorefreshTable; it
    ''' relies on that state already being in session under the same name.
    ''' </summary>
    Sub RefreshTable(ByVal name)
        Dim pl As New CParam
        Dim height$

        pl.QueryString(Session.Item(TBLPref & name))
        height = pl.Item("height")

        Response.Write("<iframe scrolling=""auto"" height=""" & height & """ width=""100%"" marginwidth=""0"" marginheight=""0"" frameborder=""0"" vspace=""0"" hspace=""0"" src=""creaza_tabel.aspx?ts=" & Now.ToOADate() & "&cmd=refresh&name=" & name & """ name=""" & name & "_iframe"">" & " </iframe>")
    End Sub

#Region "Header sites / Choose Department"

    ''' <summary>
    ''' Checks the session id on every page except index.aspx. It then either switches department
    ''' when ch_action=set, or reloads the department's address fields into session when all three
    ''' are empty.
    ''' </summary>
    Private Sub ChangeDepartment()
        ' Daca utilizatorul este deja autentificat atunci se verifica id-ul de sessiune.
        If Utilities.GetPage(Request.AppRelativeCurrentExecutionFilePath).ToLower() <> "index.aspx" Then

            ' Null, Nothing, an empty string or "0" all count as no login and lead to
            ' JSIndexRedirect.
            If IsNullValue(Session("id_sesiune")) OrElse Session("id_sesiune") = Nothing OrElse String.IsNullOrEmpty(Session("id_sesiune").ToString()) OrElse Session("id_sesiune").ToString() = "0" OrElse Len(Session("id_sesiune")) = 0 Then
                'redirectare
                Log_Error("redirect 4", "incasp-header")
                JSIndexRedirect()
            End If
        End If
        ' se verifica id-ul de sessiune 

        Dim sql As New CSQL(Page)
        If GetParamValue("ch_action") = "set" Then
            ' Convert.ToInt32 throws on a non-numeric id_dep, so a bad value fails before the
            ' department query runs.
            Session("id_departament") = Convert.ToInt32(GetParamValue("id_dep"))
            Dim sSql2 = New StringBuilder()

            sSql2.Append("SELECT nume, ")
            sSql2.Append("este_registratura, ")
            sSql2.Append("adresa, ")
            sSql2.Append("localitate, ")
            sSql2.Append("cod_postal, ")
            sSql2.Append("CodeOfDataOperator ")
            sSql2.Append("FROM v_Departament ")
            sSql2.AppendFormat("WHERE id_departament = {0}", Session("id_departament"))

            sql.OpenX(sSql2.ToString())
            If Not sql.EOF Then
                Session("nume_dep") = sql.Da("nume")
                Session("este_registratura") = sql.Da("este_registratura")
                ' A null address blanks all four address fields together, even when locality,
                ' postal code or operator code have values.
                If IsNullValue(sql.Da("adresa")) Then
                    Session("adresa_departament") = String.Empty
                    Session("localitate_departament") = String.Empty
                    Session("cod_postal_departament") = String.Empty
                    Session("cod_operator_date") = String.Empty
                Else
                    Session("adresa_departament") = sql.Da("adresa")
                    Session("localitate_departament") = sql.Da("localitate")
                    Session("cod_postal_departament") = sql.Da("cod_postal")
                    Session("cod_operator_date") = sql.Da("CodeOfDataOperator")
                End If

            End If
        Else
            ' Stored empty strings keep Len at 0, so a department whose address, locality and
            ' postal code are all empty is queried again on every request.
            If Utilities.GetPage(Request.AppRelativeCurrentExecutionFilePath).ToLower() <> "index.aspx" And Len(Session("adresa_departament")) = 0 And Len(Session("localitate_departament")) = 0 And Len(Session("cod_postal_departament")) = 0 Then
                ' daca id_departamantul asp e null(sau nu el , ci variabila lui a fost stearsa din sesiune, bug), 
                If Not Session("id_departament") Is Nothing Then

                    sql.OpenX("SELECT adresa, localitate, cod_postal, CodeOfDataOperator FROM v_departament WHERE id_departament=" & Session("id_departament"))


                    If Not sql.EOF Then
                        ' Unlike the set branch, each column is checked on its own here, so one
                        ' null column blanks only its own session field.
                        If Not IsNullValue(sql.Da("adresa")) Then
                            Session("adresa_departament") = sql.Da("adresa")
                        Else
                            Session("adresa_departament") = String.Empty
                        End If
                        If Not IsNullValue(sql.Da("localitate")) Then
                            Session("localitate_departament") = sql.Da("localitate")
                        Else
                            Session("localitate_departament") = String.Empty
                        End If

                        If Not IsNullValue(sql.Da("cod_postal")) Then
                            Session("cod_postal_departament") = sql.Da("cod_postal")
                        Else
                            Session("cod_postal_departament") = String.Empty
                        End If

                        If Not IsNullValue(sql.Da("CodeOfDataOperator")) Then
                            Session("cod_operator_date") = sql.Da("CodeOfDataOperator")
                        Else
                            Session("cod_operator_date") = String.Empty
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts only on a ch_action=set request. It stores id_dep as the current department and loads
    ''' its name, registry flag and address fields into session, blanking all four address fields
    ''' when the address is null, as ChangeDepartment does.
    ''' </summary>
    Public Sub ChangeDepInMenu()
        Dim sql As New CSQL(Page)
        If GetParamValue("ch_action") = "set" Then
            Session("id_departament") = Convert.ToInt32(GetParamValue("id_dep"))
            sql.OpenX("SELECT nume, este_registratura, adresa, localitate, cod_postal, CodeOfDataOperator FROM v_departament WHERE id_departament=" & Session("id_departament"))
            If Not sql.EOF Then
                Session("nume_dep") = sql.Da("nume")
                Session("este_registratura") = sql.Da("este_registratura")
                If IsNullValue(sql.Da("adresa")) Then
                    Session("adresa_departament") = ""
                    Session("localitate_departament") = ""
                    Session("cod_postal_departament") = ""
                    Session("cod_operator_date") = ""
                Else
                    Session("adresa_departament") = sql.Da("adresa")
                    Session("localitate_departament") = sql.Da("localitate")
                    Session("cod_postal_departament") = sql.Da("cod_postal")
                    Session("cod_operator_date") = sql.Da("CodeOfDataOperator")
                End If
            End If
        End If
    End Sub
#End Region

#Region "incasp_Header Sub"

    ''' <summary>
    ''' Writes the shared header in order: libFunctions, a session id check on every page including
    ''' index.aspx, a department switch or address reload, then the insolvency form and the ping
    ''' frame.
    ''' </summary>
    Public Sub incasb_Header(ShowHeader As Boolean)

        libFunctions()

        ' Daca utilizatorul este deja autentificat atunci se verifica id-ul de sessiune.
        If IsDBNull(Session("id_sesiune")) OrElse Session("id_sesiune") = Nothing OrElse String.IsNullOrEmpty(Session("id_sesiune").ToString()) OrElse Session("id_sesiune").ToString() = "0" OrElse Len(Session("id_sesiune")) = 0 Then
            'redirectare
            Log_Error("redirect 4", "incasp-header")
            JSIndexRedirect()
        End If
        ' se verifica id-ul de sessiune 

        Dim sql As New CSQL(Page)
        If GetParamValue("ch_action") = "set" Then
            ChangeDepInMenu()
        Else
            ' This is the same reload condition as in ChangeDepartment, with the id_departament
            ' check folded into one expression.
            If Len(Session("adresa_departament")) = 0 And Len(Session("localitate_departament")) = 0 And Len(Session("cod_postal_departament")) = 0 And Not Session("id_departament") Is Nothing Then
                ' daca id_departamantul asp e null(sau nu el , ci variabila lui a fost stearsa din sesiune, bug), 
                sql.OpenX("SELECT adresa, localitate, cod_postal, CodeOfDataOperator FROM v_departament WHERE id_departament=" & Session("id_departament"))

                If Not sql.EOF Then
                    If Not IsNullValue(sql.Da("adresa")) Then
                        Session("adresa_departament") = sql.Da("adresa")
                    Else
                        Session("adresa_departament") = ""
                    End If
                    If Not IsNullValue(sql.Da("localitate")) Then
                        Session("localitate_departament") = sql.Da("localitate")
                    Else
                        Session("localitate_departament") = ""
                    End If

                    If Not IsNullValue(sql.Da("cod_postal")) Then
                        Session("cod_postal_departament") = sql.Da("cod_postal")
                    Else
                        Session("cod_postal_departament") = ""
                    End If

                    If Not IsNullValue(sql.Da("CodeOfDataOperator")) Then
                        Session("cod_operator_date") = sql.Da("CodeOfDataOperator")
                    Else
                        Session("cod_operator_date") = ""
                    End If
                End If
            End If
        End If

        ' The insolvency form is written only when the insolvency section equals the current
        ' department after both are trimmed.
        If IsInsolvency() Then
            If Trim(Session("sectie_insolventa")) = Trim(Session("id_departament")) Then
                ' redirectToInsolventa points the change_dep form at the path it is given and
                ' submits it, posting the hidden ids below to that page.
                Response.Write("<script language=javascript>function redirectToInsolventa(calea){document.forms[""change_dep""].action = calea.toString();document.forms[""change_dep""].submit();}</script>")
                ' The form's default action is pagina_curenta, and id_dosar is always posted as 0.
                Response.Write("<form action='" & pagina_curenta & "' method='post' name='change_dep' ID=""Form1"" >" & vbNewLine)

                Response.Write("<input type=hidden id=""id_dosar"" name=id_dosar value=""0"" />" & vbNewLine)

                Response.Write("<input type=hidden id=""id_user"" name=id_user value=""" & Server.UrlEncode(Session("id_user")) & """ />" & vbNewLine)

                Response.Write("<input type=hidden id=""id_sesiune"" name=id_sesiune value=""" & Server.UrlEncode(Session("id_sesiune")) & """ />" & vbNewLine)

                Response.Write("<input type=hidden id=""id_departament"" name=id_departament value=""" & Server.UrlEncode(Session("id_departament")) & """ />" & vbNewLine)
                Response.Write("</form>")
            End If
        End If

        ' se foloseste la inregistrarile in care se apeleaza iframe-ul, spre a evita stocarea duplicat in baza de date a informatiei

        Response.Write("<div id=""aniframeupstart"" align=""center"" style=""display: none;"">" & vbNewLine)
        ' A zero-size frame inside the hidden div loads ping.aspx.
        Response.Write("<iframe src=""ping.aspx"" name=""popup_ping"" height=""0"" width=""0"" border=""0""></iframe>" & vbNewLine)
        Response.Write("</div>")
    End Sub
#End Region

#Region "sub lstMain"

    ''' <summary>
    ''' Runs inside the list iframe. It checks the referer, restores the list state from session and
    ''' applies the paging or sort command. It then calls the init step named by initMethodName,
    ''' renders through writeMethodName and stores the updated state back in session.
    ''' </summary>
    Public Sub lstmain(initMethodName As String, writeMethodName As String)

        Response.Write("<head>")
        ' Flush sends the opening head tag to the client before the referer check and list work.
        Response.Flush()

        pagina_referer = GetCurrentPageReferer()
        ' daca pagina ce cere lista e diferita de ce scrie
        If Len(pagina_referer) > 0 Then

            ' Response.End stops the page here, so a request with a missing referer, or one that
            ' differs from the referer recorded in session, gets an empty response.
            If Not (Session("pagina_referer") = pagina_referer) Then
                ' o pagina este deschisa intr-un frame si din cauza display:none la load-ul paginii
                ' se deschide o noua instanta a paginii tinta fara parametrii o rescriem
                Response.Clear()
                Response.End()
            End If

        Else
            Response.Clear()
            Response.End()
        End If

        'init
        Response.Flush()
        'pl_html
        Dim pl As CParam
        'item din sesiune
        Dim item
        'numele item-ului
        Dim name_item

        Dim refresh_seconds

        tbl = New CTable(Page)
        sql = New CSQL(Page)
        pl = New CParam
        '1. name din item
        name_item = Request.QueryString("name")
        '1. incarc param din  url-ul sesionat
        item = TBLPref & name_item
        pl.QueryString(Session.Item(item))

        '2. get cmd (cmd-ul de accesare al tabelei). Pos -> de unde incepem sa listam, count-> numar inregistrari
        'show -> cate inregistrari sunt afisate, order_by, pl.desc_order
        cmd_str = pl.Item("cmd")
        pos = pl.Item("pos")

        ' A missing count becomes 0, and the clamp below then forces pos to 0.
        If pl.Item("count") = Nothing Or IsDBNull(pl.Item("count")) Then
            count = 0
        Else
            count = pl.Item("count")
        End If

        show = pl.Item("show")
        sort_col = pl.Item("sort_col")
        sort_asc = pl.Item("sort_asc")

        where = pl.Item("where")

        ' The URL's refresh_seconds takes priority; the stored value is used only when the URL
        ' gives none or only blanks.
        refresh_seconds = Request.QueryString("refresh_seconds")

        If Len(Trim(refresh_seconds)) = 0 Then
            refresh_seconds = pl.Item("refresh_seconds")
        End If

        ' The meta tag makes the frame reload itself every refresh_seconds seconds; the value is
        ' HTML-encoded before it is written.
        If HasValue(refresh_seconds, True) Then
            Response.Write("<META HTTP-EQUIV=""refresh"" content=""" & Server.HtmlEncode(Convert.ToString(refresh_seconds)) & """>")
        End If

        libHeader()

        Response.Write("</head>")

        Response.Write("<body>")

        Response.Write("<div id=""please_wait"" class=""DimLista"" style=""display:'block'"" align=""center""><br /><br />Lista se încarcă. Vă rugăm aşteptaţi.....</div>")

        ' AddAutorefreshTable stores cmd=init, but the state saved at the end of this method drops
        ' cmd, so from the second load on the command comes from the frame URL.
        If cmd_str = "" Then
            cmd_str = Request.QueryString("cmd")
        End If

        'Daca la refresh nu se trimite coloana de sortat se preia cea care a fost .NET - keep state.
        If sort_col = "" Or cmd_str = "sort" Then

            ' The session copy is keyed by the referer page plus sort_col, so each calling page
            ' keeps its own sort across refreshes; a sort_col in the query always replaces it.
            If Session(pagina_referer & "sort_col") = Nothing Or Request.QueryString("sort_col") IsNot Nothing Then
                Session(pagina_referer & "sort_col") = Request.QueryString("sort_col")
                sort_col = Request.QueryString("sort_col")
            Else
                sort_col = Session(pagina_referer & "sort_col").ToString()
            End If

        End If

        If sort_asc = "" Or cmd_str = "sort" Then

            ' Whether sort_asc is taken from the query depends on sort_col being in the query, not
            ' sort_asc.
            If Session(pagina_referer & "sort_asc") = Nothing Or Request.QueryString("sort_col") IsNot Nothing Then
                Session(pagina_referer & "sort_asc") = Request.QueryString("sort_asc")
                sort_asc = Request.QueryString("sort_asc")
            Else
                sort_asc = Session(pagina_referer & "sort_asc").ToString()
            End If

        End If

        If show = "" Then
            show = 10
        End If

        If pos = "" Then
            pos = 0
        End If

        pos = CLng(pos)

        ' Example: with count 25, show 10 and pos 10, next gives 20, which the clamp below lowers
        ' to 15, so the last page shows rows 15 to 24; prev from 5 gives -5, which is raised to 0.
        If cmd_str = "next" Then
            pos = pos + show
        End If

        If cmd_str = "prev" Then
            pos = pos - show
        End If

        If cmd_str = "first" Then
            pos = 0
        End If

        If cmd_str = "last" Then
            pos = count - show
        End If

        ' The upper clamp runs before the lower one, so when count is below show (count 5, show
        ' 10) pos first becomes -5 and then 0.
        If pos > (count - show) Then
            pos = count - show
        End If

        If pos < 0 Then
            pos = 0
        End If


        ' init discards any sort column taken above, so DoDefaultSort returns True on the first
        ' load.
        If cmd_str = "init" Then
            order_by = ""
            sort_asc = "0"
            sort_col = ""
        End If

        ' 3. Rulam load-ul init, si render apoi
        RunMethod(Me, initMethodName, Nothing)

        ' count, poate fi populat din load_init, sql count
        ' daca s-a populat dimensiunea se face verificarea 

        RenderTable(writeMethodName)

        ' Only pos, count, where, refresh_seconds and non-empty sort settings are written back;
        ' cmd is deleted and not re-added.
        pl.DelParam("cmd")
        pl.DelParam("count")
        pl.DelParam("where")
        pl.DelParam("sort_col")
        pl.DelParam("sort_asc")


        ' count is saved after the init step has run, so a total set there is what the next
        ' request clamps against.
        pl.Item("pos") = pos
        pl.AddParam("count", count)
        pl.AddParam("where", where)

        pl.AddParam("refresh_seconds", refresh_seconds)

        If sort_col <> "" Then
            pl.AddParam("sort_col", sort_col)
        End If
        If sort_asc <> "" Then
            pl.AddParam("sort_asc", sort_asc)
        End If

        Session.Item(item) = pl.CreateString(False, Server)

        Response.Write("<script>" & vbNewLine)
        ' Hides the waiting message once the table has been written.
        Response.Write("document.all[""please_wait""].style.display='none';" & vbNewLine)
        Response.Write("</script>" & vbNewLine)

        Response.Write("</body>" & vbNewLine)

    End Sub

#End Region

#Region "writeHeader subs"
    ''' <summary>
    ''' Marks the current sort column and direction by converting the class-level sort_col and
    ''' sort_asc strings to integers for SetSortInfo. It then writes every header from StartIndex to
    ''' StopIndex with its sort setting, between the begin and end markers.
    ''' </summary>
    Public Sub WriteHeader(ByVal tbl As CTable, ByRef _page As System.Web.UI.Page)

        tbl.SetSortInfo(ConvertToInt(sort_col), ConvertToInt(sort_asc))
        tbl.WriteHeaderBegin()
        Dim i As Integer
        Dim header_name
        Dim sort
        For i = tbl.HeaderName.StartIndex() To tbl.HeaderName.StopIndex()
            header_name = tbl.HeaderName(i)
            sort = tbl.HeaderSort(i)
            tbl.WriteHeaderCol(header_name, sort)
        Next
        tbl.WriteHeaderEnd()
    End Sub

#End Region

#Region "DoDefaultSort Function"
    ''' <summary>
    ''' Returns True on a list's first load or when no sort column is chosen, with "0" treated the
    ''' same as empty.
    ''' </summary>
    Function DoDefaultSort()
        Dim do_sort = False

        If cmd_str = "init" Or sort_col = "0" Or sort_col = "" Then
            do_sort = True
        End If

        DoDefaultSort = do_sort
    End Function
#End Region

End Class
