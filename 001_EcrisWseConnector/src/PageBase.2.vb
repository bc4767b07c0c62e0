#Region "Using directives"

Imports System.Collections.Generic
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient

Imports ECRIS.Court.BusinessLogic
Imports Microsoft.ApplicationBlocks.Data

#End Region

Partial Public Class PageBase
    Inherits System.Web.UI.Page

#Region "Global variables"

    Public where

#End Region


    Public Sub libSecurity_load(ByVal UseContainers As Boolean)

        str_date = GetDataAsStringForLogInfo()

        sql = New CSQL(Me.Page)

        ' daca se face prima intrare (sesiunea abia a fost initiata si nu exista nici 1 variabila de sesiune), trebuie facuta autentificarea   
        If IsDBNull(Session.Item("id_sesiune")) OrElse Session.Item("id_sesiune") = Nothing OrElse String.IsNullOrEmpty(Session.Item("id_sesiune").ToString) OrElse Session.Item("id_sesiune").ToString = "0" OrElse Len(Session.Item("id_sesiune")) = 0 Then
            If Left(pagina_curenta, 4) = "lst_" Or Left(pagina_curenta, 4) = "pop_" Then
                If UseContainers = True Then
                    WriteMessage("MesajNoAccess", "Sesiunea de lucru a expirat. Va rugăm să vă autentificaţi din nou.")
                Else
                    Response.Write("<div align=center class=MesajNoAccess>Sesiunea de lucru a expirat. Va rugăm să vă autentificaţi din nou.</div>")
                End If
                Response.End()
            Else
                IndexRedirect()
            End If
        End If

        If IsDBNull(Session.Item("id_sesiune")) OrElse Session.Item("id_sesiune") = Nothing OrElse String.IsNullOrEmpty(Session.Item("id_sesiune").ToString) OrElse Session.Item("id_sesiune").ToString = "0" OrElse Len(Session.Item("id_sesiune")) = 0 Then
            If Left(pagina_curenta, 4) = "pop_" Then
                JSIndexRedirect()
                Response.End()
            End If
        End If

        pagina_curenta_temp = pagina_curenta

        If Left(pagina_curenta, 4) = "pop_" Or (pagina_curenta = "") Then
            pagina_curenta_temp = GetCurrentPageReferer()

            If Left(pagina_curenta, 4) = "pop_" And Len(pagina_curenta_temp) > 0 Then
                pagina_curenta_temp = Session("pagina_referer")
            End If
        End If

        security_loaded = False
        security_user_is_authorised = False

        If LCase(Left(GetCurrentPageName(), 4)) <> "pop_" Then
            Session("pagina_referer") = ""
        End If

        id_user = 0
        id_dosar = Nothing
        id_institutie = Nothing
        id_departament = Nothing
        actiune = Nothing

        retval__ = 0

        If Trim(GetParamValue("id_dosar")) = "" Then
            id_dosar = "0"
        Else
            id_dosar = Trim(GetParamValue("id_dosar"))
        End If

        id_user = Session("id_user")
        id_institutie = Session("id_institutie_curenta")
        id_departament = Convert.ToInt32(Session("id_departament"))

        If (GetParamValue("id_departament") <> "") Then
            id_departament = (GetParamValue("id_departament"))
        End If

        If (GetParamValue("actiune") <> "") Then
            actiune = GetParamValue("actiune")
        Else
            actiune = ""
        End If

        actiune__ = ConvertActionToActionCode(actiune)

        Dim cmd As CStoredProc = Nothing
        Dim cmd_dosar As CStoredProc = Nothing

        If actiune__ <> "" Then

            Dim ht As Hashtable = PermissionController.CheckPermission(CStr(pagina_curenta_temp), CStr(actiune__), id_user, id_departament)

            retval__ = Convert.ToInt32(ht("RetVal"))
            id_interface = Convert.ToInt32(ht("InterfaceID"))
            user_is_authorised = Convert.ToBoolean(ht("UserIsAuthorised"))

            security_loaded = True

        Else
            retval__ = 0
        End If


        If retval__ > 0 Then

            If user_is_authorised = True Then
                security_user_is_authorised = True

                If id_dosar > 0 And HasValue(Session("contine_drepturi_dosar")) Then
                    If Session("contine_drepturi_dosar") = 1 Then
                        ' pe langa drepturile standard, trebuie verificat daca utilizatorul curent are drepturi si asupra dosarului curent.
                        cmd_dosar = New CStoredProc(Me.Page)
                        cmd_dosar.ProcName = "Securitate_Verificare_Dosar"
                        cmd_dosar.AddRetVal()
                        cmd_dosar.AddInt("id_personal", id_user)
                        cmd_dosar.AddBigInt("id_dosar", id_dosar)
                        cmd_dosar.AddInt("id_departament", id_departament)
                        cmd_dosar.AddVarChar("actiune", actiune__, 10)
                        cmd_dosar.AddIntOut("user_is_authorised")
                        cmd_dosar.Run()

                        retval__ = cmd_dosar("RetVal")
                        security_user_is_authorised = False

                        If (retval__ > 0) Then
                            security_loaded = True
                            If cmd_dosar("user_is_authorised") = 1 Then
                                security_user_is_authorised = True
                            End If
                        End If
                    End If
                End If
                If security_user_is_authorised = True And Not (LCase(Left(pagina_curenta, 4)) = "pop_") Then
                    Session("pagina_referer") = pagina_curenta_temp
                End If

                'Daca utilizatorul nu are permisiune de redirectionare, se face redirectionarea
                'catre pagina corespunzatoare departamentului curent
                If GetParamValue("department_changed") = "" AndAlso GetParamValue("ch_action") = "set" Then
                    Dim has_selection_page As Boolean = False

                    Dim cmd_text As String = String.Format("SELECT TOP 1 reloadable FROM v_local_interfaces WITH(NOLOCK) WHERE id = {0}", id_interface)
                    Dim result As Object = SqlHelper.ExecuteScalar(connectionStr, CommandType.Text, cmd_text)
                    If Not IsDBNull(result) Then
                        has_selection_page = CBool(result)
                    End If

                    If Not has_selection_page Then
                        Response.Redirect("~/main.aspx?department_changed=1&" & Request.QueryString.ToString())
                    End If
                End If

            End If
        End If

        cmd = Nothing
        cmd_dosar = Nothing

        ' Page specific Document security
        If security_user_is_authorised AndAlso GetParamValueAsLong("id_document") <> 0 AndAlso pagina_curenta_temp = "DocumentEditView.aspx" Then
            Dim user_is_authorised_preview As Boolean = False
            Dim user_is_authorised_edit As Boolean = False
            Dim preview As Boolean = IIf(GetParamValue("preview") = "1", True, False)

            retval__ = HasUserDocumentPermissions(GetParamValueAsLong("id_document"), id_user, user_is_authorised_preview, user_is_authorised_edit)

            security_user_is_authorised = False

            If (retval__ > 0) Then
                security_loaded = True
                Session("pagina_referer") = pagina_curenta_temp
                If preview AndAlso user_is_authorised_preview Then
                    security_user_is_authorised = True
                ElseIf (Not preview) AndAlso user_is_authorised_edit Then
                    security_user_is_authorised = True
                Else
                    security_user_is_authorised = False
                End If
                Exit Sub
            End If
        End If

        'Verificam daca utiliztorul curent poate vizualiza dosarul vazut in pagina curenta

        If id_dosar <> 0 And (Not user_is_authorised) Then
            Dim strSQL As String = String.Empty

            ' Se stie ca s-a ajuns in acest punct doar in paginile care contin id_dosar

            If IsPageDossierRelated(pagina_curenta_temp) Then
                Dim isCreator As Boolean = False
                Dim isSedintaMember As Boolean = False
                Dim idCreator As Integer = -1

                Dim DossierIsVisible As Boolean = False

                strSQL = "SELECT creator, DossierIsVisible FROM v_Dosar WHERE id_dosar = @id_dosar"
                Dim rdr As SqlDataReader = SqlHelper.ExecuteReader(ConnectionString, CommandType.Text, strSQL, New SqlParameter("@id_dosar", id_dosar))

                If rdr.Read() Then
                    idCreator = rdr.GetInt32(0)
                    DossierIsVisible = rdr.GetBoolean(1)
                End If

                rdr.Close()

                isCreator = If(idCreator = id_user OrElse idCreator = 0, True, False)

                If Not DossierIsVisible AndAlso Not isCreator Then
                    strSQL = "SELECT SDC.id_personal FROM v_Sedinta_Dosar_Componenta SDC INNER JOIN v_Personal P ON P.id_personal = SDC.id_personal WHERE sdc.id_dosar = @id_dosar AND sdc.id_personal=@id_personal " _
                            & "AND P.id_functie = (SELECT valoare_int FROM v_Master_Config WHERE nume_parametru = 'id_functie_judecator')"
                    rdr = SqlHelper.ExecuteReader(ConnectionString, CommandType.Text, strSQL, New SqlParameter("@id_dosar", id_dosar), New SqlParameter("@id_personal", id_user))

                    isSedintaMember = rdr.HasRows

                    rdr.Close()

                    If Not isSedintaMember Then
                        ' utilizatorul nu face parte din componenta completului sau al sedintei, verificam daca ar putea sa fie decizorul unuia dintre ele
                        strSQL = "SELECT SC.id_personal FROM v_Sedinta_Componenta SC INNER JOIN v_Sedinta_Dosar SD ON SD.id_sedinta=SC.id_sedinta AND SD.id_dosar = @id_dosar INNER JOIN v_Personal P ON P.id_personal = SC.id_personal AND SC.id_personal = @id_personal AND P.id_functie = (SELECT valoare_int FROM v_Master_Config WHERE nume_parametru = 'id_functie_judecator')"

                        rdr = SqlHelper.ExecuteReader(ConnectionString, CommandType.Text, strSQL, New SqlParameter("@id_dosar", id_dosar), New SqlParameter("@id_personal", id_user))

                        isSedintaMember = rdr.HasRows

                        rdr.Close()
                    End If
                End If

                If Not DossierIsVisible Then
                    If (isCreator OrElse isSedintaMember) Then
                        security_loaded = True
                        ' dosar vizibil sau utilizator in componenta sedintei/completului
                        security_user_is_authorised = True
                        Session("pagina_referer") = pagina_curenta_temp
                    Else
                        ' dosar ne-vizibil + utilizator nu este in componenta sedintei/completului 
                        security_loaded = True
                        security_user_is_authorised = False
                        Session("pagina_referer") = pagina_curenta_temp
                    End If
                End If
            End If
        End If
    End Sub



    Protected Function HasUserDocumentPermissions(id_document As Long, id_personal As Integer, ByRef user_is_authorised_preview As Boolean, ByRef user_is_authorised_edit As Boolean) As Integer
        user_is_authorised_preview = False
        user_is_authorised_edit = False
        Dim success As Integer

        Dim deleteDoc As New List(Of SqlParameter)
        deleteDoc.Add(New SqlParameter("@id_document", id_document))
        deleteDoc.Add(New SqlParameter("@id_personal", id_personal))
        deleteDoc.Add(New SqlParameter("@user_is_authorised_preview", SqlDbType.BigInt))
        deleteDoc(2).Direction = ParameterDirection.Output
        deleteDoc.Add(New SqlParameter("@user_is_authorised_edit", SqlDbType.BigInt))
        deleteDoc(3).Direction = ParameterDirection.Output
        deleteDoc.Add(New SqlParameter("@RETURN_VALUE", SqlDbType.Int))
        deleteDoc(4).Direction = ParameterDirection.ReturnValue

        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "Security_Verify_Document", deleteDoc.ToArray())
        success = Utilities.GetValueAsInt(deleteDoc(4).Value)
        If (success > 0) Then
            user_is_authorised_preview = Convert.ToBoolean(deleteDoc(2).Value)
            user_is_authorised_edit = Convert.ToBoolean(deleteDoc(3).Value)

        End If
        Return success
    End Function

    ' analizeaza paginile unde id_dosar este prezent; determina daca din contextul paginii, accesul unei persoane asupra dosarului
    ' trebuie verificat in v_Sedinta_Dosar_Componenta ; in caz afirmativ, se transmite aceasta paginaca pagina asociata 
    ' dosarului curent cu arii de responsabilitate
    Private Function IsPageDossierRelated(pageFileName As Object) As Boolean
        Dim strSql = "SELECT DossierRelated FROM v_local_interfaces WITH(NOLOCK) WHERE fisiere_asoc like '%|' + @pageFileName + '|%'"

        Dim isDossierRelated As Boolean = False
        Dim rdr As SqlDataReader = SqlHelper.ExecuteReader(ConnectionString, CommandType.Text, strSql, New SqlParameter("@pageFileName", Convert.ToString(pageFileName)))

        If rdr.HasRows Then
            isDossierRelated = True
            While rdr.Read()
                isDossierRelated = isDossierRelated AndAlso rdr.GetBoolean(0)
            End While
        End If

        rdr.Close()

        Return isDossierRelated
    End Function

    'Verifica daca se afiseaza zona de preluare dosare de sectie de catre alte sectii si 
    'daca utilizatorul din sectia curenta are drepturi pe pagina de invitatii
    Protected Function CheckDosarDepartmentDistributionPermissions() As Boolean
        Dim hasDosarDepartmentDistributionPermissions = False
        Dim invitationSecurityParams As SqlParameter() = New SqlParameter(6) {}
        Dim is_role_stationar As Boolean = Utilities.GetMasterConfigParameterINT("are_modul_repartizare_dosare_sectie") = 1

        If is_role_stationar Then
            Dim ht As Hashtable = PermissionController.CheckPermission("dosar_repartizare_departament.aspx", "A", Session("id_user"), Session("id_departament"))

            Dim user_is_authorised = Convert.ToBoolean(ht("UserIsAuthorised"))
            Dim RetVal = Convert.ToInt32(ht("RetVal"))
            If RetVal > 0 And user_is_authorised Then
                hasDosarDepartmentDistributionPermissions = True
            End If
        End If

        Return hasDosarDepartmentDistributionPermissions
    End Function

    Protected Function CheckECRISCourtsStatistiscsPermissions() As Boolean
        Dim hasPermissions = False

        Dim ht As Hashtable = PermissionController.CheckPermission("Link_to_ECRIS_Courts_Statistics.aspx", "C", Session("id_user"), Session("id_departament"))

        Dim user_is_authorised As Boolean = Convert.ToBoolean(ht("UserIsAuthorised"))
        Dim retval As Integer = Convert.ToInt32(ht("RetVal"))

        If retval > 0 And user_is_authorised Then
            hasPermissions = True
        End If

        Return hasPermissions
    End Function

    Public Sub libHeader()
        libHeader(True)
    End Sub

    Public Sub libHeader(ByVal PrintDefaultCss As Boolean)

        Response.Write("<META HTTP-EQUIV=""Expires"" CONTENT=""Mon, 01 Jan 1990 00:00:00 GMT"">" & vbCrLf)
        Response.Write("<META HTTP-EQUIV=""Last-Modified"" CONTENT=""" & Now().ToUniversalTime().ToString("r") & """ > " & vbCrLf)
        Response.Write("<META HTTP-EQUIV=""Pragma"" content=""no-cache"">" & vbCrLf)
        Response.Write("<META HTTP-EQUIV=""Cache-Control"" content=""no-cache; must-revalidate; no-store"">" & vbCrLf)
        Response.Write("<META HTTP-EQUIV=""Content-Type"" CONTENT=""text/html; charset=windows-1250"">" & vbCrLf)

        If IsMSIE8() Then
            Response.Write("<META HTTP-EQUIV=""X-UA-Compatible"" CONTENT=""IE=EmulateIE7"">" & vbCrLf)
        End If


        Response.Write(String.Format("<script type=""text/javascript"" language=""JavaScript1.1"" src=""{0}""></script>" & vbCrLf, Page.ResolveClientUrl("~/js/data.js")))
        Response.Write(String.Format("<script type=""text/javascript"" language=""JavaScript1.1"" src=""{0}""></script>" & vbCrLf, Page.ResolveClientUrl("~/js/combotree.js")))
        Response.Write(String.Format("<script type=""text/javascript"" language=""JavaScript1.1"" src=""{0}""></script>" & vbCrLf, Page.ResolveClientUrl("~/js/combotree_ex.js")))
        Response.Write(String.Format("<script type=""text/javascript"" language=""JavaScript1.1"" src=""{0}""></script>" & vbCrLf, Page.ResolveClientUrl("~/js/diverse.js")))
        Response.Write(String.Format("<script type=""text/javascript"" language=""JavaScript1.1"" src=""{0}""></script>" & vbCrLf, Page.ResolveClientUrl("~/js/cmb_tree_dyn.js")))
        Response.Write(String.Format("<script type=""text/javascript"" language=""JavaScript1.1"" src=""{0}""></script>" & vbCrLf, Page.ResolveClientUrl("~/js/cookies.js")))

        Response.Write(String.Format("<script type=""text/javascript"" language=""JavaScript1.1"" src=""{0}""></script>" & vbCrLf, Page.ResolveClientUrl("~/calendarEXEC/dhtmlgoodies_calendar.js")))
        Response.Write(String.Format("<link rel=""StyleSheet"" href=""{0}"" type=""text/css"">" & vbCrLf, Page.ResolveClientUrl("~/calendarEXEC/dhtmlgoodies_calendar.css")))
        If PrintDefaultCss = True Then
            Response.Write(String.Format("<link rel=""StyleSheet"" href=""{0}"" type=""text/css"">" & vbCrLf, Page.ResolveClientUrl("~/css/ecris.css")))
        End If
        Response.Write(String.Format("<link rel=""StyleSheet"" href=""{0}"" type=""text/css"">" & vbCrLf, Page.ResolveClientUrl("~/css/ecriscommon.css")))
        Response.Write(String.Format("<link href=""{0}"" rel=""StyleSheet"" type=""text/css"">" & vbCrLf, Page.ResolveClientUrl("~/css/menu.css")))

        ' 2009.04.08 printing styles
        Response.Write("<style type=""text/css"" media=""print"">.noprint{display: none;}" & vbCrLf)
        ' 2010.07.12 printing page configuration
        Response.Write("@page{ size: A4 portrait; margin: 0.236in 0.236in 0.236in 0.236in;}" & vbCrLf)
        Response.Write("</style>" & vbCrLf)
        ' 2010.02.18
        SetCurrentPageReferer()
    End Sub

    Public Sub libFunctions()
        If Err.Number <> 0 Then
            logger.Error("functions.aspx - Err: " & Err.Description)
            Err.Clear()
        End If
    End Sub


    Public Shared Function IsMSIE8() As Boolean
        Dim res As Boolean

        If System.Web.HttpContext.Current.Request.UserAgent IsNot Nothing AndAlso System.Web.HttpContext.Current.Request.UserAgent.IndexOf("MSIE 8.0") > -1 Then
            res = True
        Else
            res = False
        End If

        Return res
    End Function


    Public Sub AddTable(ByVal name, ByVal where, ByVal visible_lines, ByVal height_pixeli)
        Session("dataSetExport") = Nothing
        AddTable(name, where, visible_lines, height_pixeli, Nothing, Nothing)
    End Sub

    Public Sub AddTable(ByVal name, ByVal where, ByVal visible_lines, ByVal height_pixeli, ByVal iframeWidth, ByVal css_style)
        Dim param_str As New CParam()

        If visible_lines = Nothing Then visible_lines = 10
        If IsNullValue(height_pixeli, True) = True Then height_pixeli = 550
        If IsNullValue(iframeWidth, True) = True Then iframeWidth = "100%"
        If IsNullValue(css_style, True) = False Then
            css_style = "style=""" & css_style & """"
        End If

        param_str.AddParam("name", name)
        param_str.AddParam("cmd", "init")
        param_str.AddParam("pos", "0")
        param_str.AddParam("count", "0")
        param_str.AddParam("height", height_pixeli)
        param_str.AddParam("show", visible_lines)
        param_str.AddParam("where", where)

        Session.Item(TBLPref & name) = param_str.CreateString(False, Server)

        Response.Write("<iframe scrolling=""auto"" " & IIf(IsNullValue(css_style) = False, css_style, "") & " height=""" & height_pixeli & """ width=""" & iframeWidth & """ marginwidth=""0"" marginheight=""0"" frameborder=""0"" vspace=""0"" hspace=""0"" src=""creaza_tabel.aspx?ts=" & Now.ToOADate & "&cmd=init&name=" & name & """ name=""" & name & "_iframe""> </iframe>")
    End Sub

End Class
