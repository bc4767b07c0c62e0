Imports System.Web.HttpContext
Imports ECRIS.Court.BusinessLogic
Imports Microsoft.ApplicationBlocks.Data
Imports ECRIS.Court.Entities
Imports System.Data.SqlClient
Imports log4net


''' <summary>
''' Shared helpers that write an access-denied panel and add audit rows through the Operatie_Adauga
''' procedure.
''' </summary>
Public Class Security_Check

    ''' <summary>
    ''' Writes an inline style block and a centered table holding the denied image, the message
    ''' text, a back link and the internal error code.
    ''' </summary>
    Public Shared Sub ShowSecurityChechMessage(ByVal text As String, ByVal cod As Object, ByRef _page As System.Web.UI.Page)
        _page.Response.Write("<style>")
        _page.Response.Write(".mesaj_no_permission1()")
        _page.Response.Write("{")
        _page.Response.Write("FONT-SIZE: 16px;")
        _page.Response.Write("COLOR: red;")
        _page.Response.Write("FONT-FAMILY: Verdana;")
        _page.Response.Write("TEXT-ALIGN: center;")
        _page.Response.Write("font-weight: bold;")
        _page.Response.Write("}")
        _page.Response.Write(".mesaj_no_permission2()")
        _page.Response.Write("{")
        _page.Response.Write("FONT-SIZE: 10px;")
        _page.Response.Write("COLOR: red;")
        _page.Response.Write("FONT-FAMILY: Verdana;")
        _page.Response.Write("TEXT-ALIGN: center;")
        _page.Response.Write("font-weight: bold;")
        _page.Response.Write("}")
        _page.Response.Write(".mesaj_no_permission3()")
        _page.Response.Write("{")
        _page.Response.Write("FONT-SIZE: 12px;")
        _page.Response.Write("COLOR: #cc0033;")
        _page.Response.Write("FONT-FAMILY: Verdana;")
        _page.Response.Write("TEXT-ALIGN: center;")
        _page.Response.Write("font-weight: bold;")
        _page.Response.Write("}")
        _page.Response.Write(".mesaj_no_permission3() : hover()")
        _page.Response.Write("{")
        _page.Response.Write("FONT-SIZE: 12px;")
        _page.Response.Write("COLOR: #cc0033;")
        _page.Response.Write("FONT-FAMILY: Verdana;")
        _page.Response.Write("TEXT-ALIGN: center;")
        _page.Response.Write("font-weight: bold;")
        _page.Response.Write("text-decoration: underline;")
        _page.Response.Write("}")
        _page.Response.Write("</style>")
        _page.Response.Write("<table align=center cellpadding=0 cellspacing=0 height=70% width=100%>")
        _page.Response.Write("<tr>")
        _page.Response.Write("<td>")
        _page.Response.Write("<table align=center cellpadding=0 cellspacing=0 bgcolor=#FCF8F7 height=150 border=2 bordercolorlight=#FCF8F7 bordercolordark=red rules=rows>")
        _page.Response.Write("<tr>")
        ' ResolveUrl maps ~ to the application root, so the image path works from pages at any
        ' folder depth.
        _page.Response.Write("<td align=right width=95><img src=""" & _page.ResolveUrl("~/images/denied.jpg") & """></td>")
        _page.Response.Write("<td align=center style=""padding-left:10;padding-right:10;"">")
        _page.Response.Write("<span class=mesaj_no_permission1>")
        _page.Response.Write(text & "<br><br>")
        _page.Response.Write("<a href=""javascript:history.back(-1)"" class=mesaj_no_permission3>&lt;&lt; Înapoi</a>")
        _page.Response.Write("</span><br><br>")
        _page.Response.Write("<span class=mesaj_no_permission2>")
        _page.Response.Write("(Cod intern de eroare: " & cod & ")<br>")
        _page.Response.Write("Contactaţi administratorul pentru mai multe detalii.")
        _page.Response.Write("</span>")
        _page.Response.Write("</td>")
        _page.Response.Write("</tr>")
        _page.Response.Write("</table>")
        _page.Response.Write("</td>")
        _page.Response.Write("</tr>")
        _page.Response.Write("</table>")
    End Sub

    ''' <summary>
    ''' Takes the case id from the request and stores it in _page.id_dosar__local, where later code
    ''' on the page can read it. Then records one operation row.
    ''' </summary>
    Public Shared Sub LogOperation(ByRef _page As PageBase)

        ' A missing or blank id_dosar becomes "0", which is later sent as a null case id.
        If Trim(_page.GetParamValue("id_dosar")) = "" Then
            _page.id_dosar__local = "0"
        Else
            _page.id_dosar__local = Trim(_page.GetParamValue("id_dosar"))
        End If
        Dim q As CStoredProcSQL
        q = New CStoredProcSQL(_page, "Operatie_Adauga")
        q.AddBigInt("id_sesiune", _page.Session("id_sesiune"))
        q.AddInt("id_departament", Convert.ToInt32(_page.Session("id_departament")))
        q.AddInt("id_utilizator", _page.id_user)
        q.AddInt("id_local_interfaces", _page.id_interface)
        If _page.id_dosar__local = "0" Then
            q.AddBigInt("id_dosar", Nothing)
        Else
            q.AddBigInt("id_dosar", _page.id_dosar__local)
        End If
        ' The client address is capped at 16 characters.
        q.AddVarChar("ip", _page.Request.ServerVariables("REMOTE_ADDR"), 16)
        Dim metoda As String = _page.Request.ServerVariables("REQUEST_METHOD")
        ' Only the first four characters of the method are kept, e.g. "DELETE" is stored as "DELE"
        ' and "GET" stays "GET".
        q.AddVarChar("metoda", metoda.Substring(0, IIf(metoda.Length >= 4, 4, metoda.Length)), 4)
        ' actiune__ takes precedence over actiune when it is non-empty; either way one character
        ' is stored.
        If Not _page.actiune__ = "" Then
            q.AddVarChar("actiune", _page.actiune__, 1)
        Else
            q.AddVarChar("actiune", _page.actiune, 1)
        End If
        ' An empty payload still gets size 1, since the parameter size cannot be zero.
        _page.lenstr = Len(GetString(_page.str_date))
        If _page.lenstr = 0 Then
            _page.lenstr = 1
        End If
        q.AddLongVarChar("date", _page.str_date, _page.lenstr)
        q.AddBoolean("autorizare", _page.security_user_is_authorised)
        q.AddVarChar("mesaj", _page.mesaj_permisiuni, 500)
        ' A failed insert is ignored so that logging never interrupts the page.
        Try
            q.Run()
        Catch ex As Exception

            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Same as the other overload, but the caller supplies the case id and payload, and
    ''' _page.id_dosar__local is left untouched.
    ''' </summary>
    Public Shared Sub LogOperation(ByRef _page As PageBase, ByRef id_dosar As String, ByRef str_date As String)
        Dim q As CStoredProcSQL
        q = New CStoredProcSQL(_page, "Operatie_Adauga")
        q.AddBigInt("id_sesiune", _page.Session("id_sesiune"))
        q.AddInt("id_departament", Convert.ToInt32(_page.Session("id_departament")))
        q.AddInt("id_utilizator", _page.id_user)
        q.AddInt("id_local_interfaces", _page.id_interface)
        ' "0" means no case and is sent as null.
        If id_dosar = "0" Then
            q.AddBigInt("id_dosar", Nothing)
        Else
            q.AddBigInt("id_dosar", id_dosar)
        End If
        q.AddVarChar("ip", _page.Request.ServerVariables("REMOTE_ADDR"), 16)
        Dim lm As Object
        Dim metoda As String = _page.Request.ServerVariables("REQUEST_METHOD")
        q.AddVarChar("metoda", metoda.Substring(0, IIf(metoda.Length >= 4, 4, metoda.Length)), 4)
        If Not _page.actiune__ = "" Then
            q.AddVarChar("actiune", _page.actiune__, 1)
        Else
            q.AddVarChar("actiune", _page.actiune, 1)
        End If
        ' Same sizing rule as above: size 1 for an empty payload.
        lm = Len(GetString(str_date))
        If lm = 0 Then
            lm = 1
        End If
        q.AddLongVarChar("date", str_date, lm)
        q.AddBoolean("autorizare", _page.security_user_is_authorised)
        q.AddVarChar("mesaj", _page.mesaj_permisiuni, 500)
        Try
            q.Run()
        Catch ex As Exception

            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Log the Administration Activity for the Page.
    ''' </summary>
    Public Shared Sub LogAdminOperation(ByRef _page As PageBase)
        ' Without an interface id, no row is written and the response is ended, so nothing more of
        ' the page is sent.
        If HasValue(_page.id_interface, True) Then
            Dim str_date_length As Integer = Len(_page.str_date)
            ' The length of the string parameter, even it is zero the minimum length has to be 1 char.
            If str_date_length = 0 Then
                str_date_length = 1
            End If
            ' Admin entries are always recorded as authorised with this message, which is also
            ' left on the page.
            _page.mesaj_permisiuni = "Acces permis."
            Dim q As CStoredProcSQL = New CStoredProcSQL(_page)
            q.ProcedureName = "Operatie_Adauga"
            q.AddBigInt("id_sesiune", _page.Session("id_sesiune"))
            q.AddInt("id_departament", Convert.ToInt32(_page.Session("id_departament")))
            ' The user id comes from the session here, whereas LogOperation uses _page.id_user.
            q.AddInt("id_utilizator", _page.Session("id_user"))
            q.AddInt("id_local_interfaces", _page.id_interface)
            ' Admin operations are never tied to a case.
            q.AddBigInt("id_dosar", DBNull.Value)
            q.AddVarChar("ip", _page.Request.ServerVariables("REMOTE_ADDR"), 16)
            q.AddVarChar("metoda", Left(_page.Request.ServerVariables("REQUEST_METHOD"), 4), 4)
            q.AddVarChar("actiune", _page.actiune__, 1)
            q.AddLongVarChar("date", _page.str_date, str_date_length)
            q.AddBoolean("autorizare", True)
            q.AddVarChar("mesaj", _page.mesaj_permisiuni, 500)
            Try
                q.Run()
            Catch ex As Exception
                Exit Sub
            End Try
        Else
            _page.Response.End()
        End If
    End Sub

    ''' <summary>
    ''' Log the Administration Activity for the Page.
    ''' </summary>
    Public Shared Sub LogAdminOperation(ByRef _page As PageBase, ByRef actiune As String, ByRef str_date As String)
        ' With no interface id on the page, the first admin interface whose pipe-delimited file
        ' list contains the current page is used. For example, page a.aspx matches
        ' "|x.aspx|a.aspx|". Single quotes in the page name are doubled to keep the SQL literal
        ' intact.
        Dim id_local_interfaces As Object = DBNull.Value
        If HasValue(_page.id_interface, True) Then
            id_local_interfaces = _page.id_interface
        Else
            Dim q0 As CSQL = New CSQL(_page)
            q0.OpenX("SELECT id FROM v_local_interfaces WITH(NOLOCK) WHERE admin=1 AND fisiere_asoc LIKE '%|" & Replace(_page.pagina_curenta, "'", "''") & "|%'")
            ' With no match, the interface id stays DBNull.
            If Not q0.EOF Then
                id_local_interfaces = q0.Da("id")
            End If
        End If
        _page.mesaj_permisiuni = "Acces permis."
        Dim q As CStoredProcSQL = New CStoredProcSQL(_page)
        q.ProcedureName = "Operatie_Adauga"
        q.AddBigInt("id_sesiune", _page.Session("id_sesiune"))
        q.AddInt("id_departament", Convert.ToInt32(_page.Session("id_departament")))
        q.AddInt("id_utilizator", _page.Session("id_user"))
        q.AddInt("id_local_interfaces", id_local_interfaces)
        q.AddBigInt("id_dosar", DBNull.Value)
        q.AddVarChar("ip", _page.Request.ServerVariables("REMOTE_ADDR"), 16)
        q.AddVarChar("metoda", Left(_page.Request.ServerVariables("REQUEST_METHOD"), 4), 4)
        q.AddVarChar("actiune", actiune, 1)
        ' The size here is taken directly from Len(str_date), without the minimum of 1 used above.
        q.AddLongVarChar("date", str_date, Len(str_date))
        q.AddBoolean("autorizare", True)
        q.AddVarChar("mesaj", _page.mesaj_permisiuni, 500)
        ' As in the other logging methods, a failed insert is silently ignored.
        Try
            q.Run()
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

End Class
