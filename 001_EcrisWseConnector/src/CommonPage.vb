' Checks, for court application pages, that a session exists and that the user may perform the
' requested operation on the current page, department and, when enabled, case. For CourtButton
' postbacks, RaisePostBackEvent calls CommonSecurity_load. That method gathers request data, picks
' the page to check and turns the button action into an operation code. It then asks
' PermissionController, and optionally a case-level procedure, and leaves its verdict in inherited
' fields that CommonSecurity_check reads. First loads go through Page_PreLoad and the inherited
' libSecurity routines instead. DisplayErrorMessage gathers failed validator messages and marks
' their inputs on the client.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports ECRIS.Court
Imports ECRIS.Court.BusinessLogic


Public Class CommonPage
    Inherits PageBase

#Region "COMMON SECURITY"

    ''' <summary>
    ''' Only CourtButton postbacks are filtered. The base handler, which fires the click, runs only
    ''' when CommonSecurity_load returns True, while libSecurity_check runs either way. Postbacks
    ''' from other controls pass straight through.
    ''' </summary>
    Protected Overrides Sub RaisePostBackEvent(ByVal sourceControl As System.Web.UI.IPostBackEventHandler, ByVal eventArgument As String)
        If TypeOf sourceControl Is ECRIS.Court.Controls.CourtButton Then
            Dim button As ECRIS.Court.Controls.CourtButton = CType(sourceControl, ECRIS.Court.Controls.CourtButton)
            If CommonSecurity_load(button.ButtonAction) Then
                libSecurity_check()
                MyBase.RaisePostBackEvent(sourceControl, eventArgument)
            Else
                libSecurity_check()
            End If
        Else
            MyBase.RaisePostBackEvent(sourceControl, eventArgument)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the page-level check passes and, when it applies, the case-level
    ''' check passes too. It also sets inherited fields that CommonSecurity_check reads, such as
    ''' retval__ and security_user_is_authorised.
    ''' </summary>
    Public Function CommonSecurity_load(ByVal action As ECRIS.Court.Controls.ButtonActionType) As Boolean

        Dim dbk As CStoredProc
        Dim dbk_verificare_dosar As CStoredProc

        Const VIEWSTATE As String = "__VIEWSTATE"
        Const EVENTVALIDATION As String = "__EVENTVALIDATION"
        Const PREVIOUSPAGE As String = "__PREVIOUSPAGE"

        ' Adauga parametrii prezenti in form, care nu se regasesc in lista excludeList
        Dim excludeList As ArrayList = New ArrayList
        excludeList.Add(VIEWSTATE)
        excludeList.Add(postEventSourceID)
        excludeList.Add(postEventArgumentID)
        excludeList.Add(EVENTVALIDATION)
        excludeList.Add(PREVIOUSPAGE)
        Dim key As String
        Dim retval As Boolean = False
        ' Form fields outside excludeList are appended as key=value&. For example, txtNume=Ion and
        ' txtAn=5 add "txtNume=Ion&txtAn=5&" to str_date. Requests other than POST use the raw
        ' query string instead.
        If Request.ServerVariables("REQUEST_METHOD") = "POST" Then
            For Each key In Request.Form.AllKeys
                If Not excludeList.Contains(key) Then
                    str_date += String.Format("{0}={1}&", key, Request.Form.Item(key))
                End If
            Next
        Else
            str_date = Request.ServerVariables("QUERY_STRING")
        End If

        sql = New CSQL(Page)
        pagina_curenta = GetCurrentPageName()
        ' A missing, empty or "0" session id counts as an expired session. lst_ and pop_ pages get
        ' an inline message and the response ends; other pages go through JSIndexRedirect.
        If Utilities.IsNullValue(Session("id_sesiune")) OrElse Session("id_sesiune") = Nothing OrElse String.IsNullOrEmpty(Session("id_sesiune").ToString) OrElse Session("id_sesiune").ToString = "0" OrElse Len(Session("id_sesiune")) = 0 Then
            If Left(pagina_curenta, 4) = "lst_" Or Left(pagina_curenta, 4) = "pop_" Then
                Response.Write("<div align=center class=MesajNoAccess>Sesiunea de lucru a expirat. Va rugăm să vă autentificaţi din nou.</div>")
                Response.End()
            Else
                JSIndexRedirect()
            End If
        End If
        If Utilities.IsNullValue(Session("id_sesiune")) OrElse Session("id_sesiune") = Nothing OrElse String.IsNullOrEmpty(Session("id_sesiune").ToString) OrElse Session("id_sesiune").ToString = "0" OrElse Len(Session("id_sesiune")) = 0 Then
            If Left(pagina_curenta, 4) = "pop_" Then
                JSIndexRedirect()
                Response.End()
            End If
        End If

        ' Permissions are checked against pagina_curenta_temp. A pop_ or unnamed page uses the
        ' referring page, and a pop_ page with a referer uses Session("pagina_referer"), the last
        ' non-popup page that passed. For example, a pop_ page opened from dosar_parti.aspx is
        ' checked as dosar_parti.aspx.
        pagina_curenta_temp = pagina_curenta
        If Left(pagina_curenta, 4) = "pop_" Or pagina_curenta = "" Then
            pagina_curenta_temp = GetCurrentPageReferer()
            If Left(pagina_curenta, 4) = "pop_" And Len(pagina_curenta_temp) > 0 Then
                pagina_curenta_temp = Session("pagina_referer")
            End If
        End If

        ' Reset on each call so an earlier result on this page object can't carry over into this
        ' check.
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
        ' Case id precedence is query string, then GetParamValue, else "0", which skips the
        ' case-level check.
        If Trim(GetParamValue("id_dosar")) = "" And Request.QueryString("id_dosar") = "" Then
            id_dosar = "0"
        ElseIf Request.QueryString("id_dosar") <> "" Then
            id_dosar = Request.QueryString("id_dosar")
        Else
            id_dosar = Trim(GetParamValue("id_dosar"))
        End If
        id_user = Session("id_user")
        id_institutie = Session("id_institutie_curenta")
        id_departament = Convert.ToInt32(Session("id_departament"))
        If GetParamValue("id_departament") <> "" Then
            id_departament = GetParamValue("id_departament")
        End If
        If GetParamValue("actiune") <> "" Then
            actiune = GetParamValue("actiune")
        Else
            actiune = ""
        End If

        ' Searches and print map to C, add to A, modify to M, delete to S and UpdateDataModificare
        ' to T. Other actions leave actiune__ as it was. An empty code skips the permission check,
        ' so the method returns False.
        Select Case action
            Case ECRIS.Court.Controls.ButtonActionType.Cauta, ECRIS.Court.Controls.ButtonActionType.CautaCaracter, ECRIS.Court.Controls.ButtonActionType.CautaDupaDenumire, ECRIS.Court.Controls.ButtonActionType.CautaDupaNumar, ECRIS.Court.Controls.ButtonActionType.Print
                actiune__ = "C"
            Case ECRIS.Court.Controls.ButtonActionType.Adaugare
                actiune__ = "A"
            Case ECRIS.Court.Controls.ButtonActionType.Modificare
                actiune__ = "M"
            Case ECRIS.Court.Controls.ButtonActionType.Stergere
                actiune__ = "S"
            Case ECRIS.Court.Controls.ButtonActionType.UpdateDataModificare
                actiune__ = "T"
        End Select

        dbk = Nothing
        dbk_verificare_dosar = Nothing

        If actiune__ <> "" Then
            ' Access requires both a positive RetVal and a true UserIsAuthorised entry from the
            ' returned Hashtable.
            Dim ht As Hashtable = PermissionController.CheckPermission(pagina_curenta_temp, actiune__, id_user, id_departament)
            retval__ = Convert.ToInt32(ht.Item("RetVal"))
            id_interface = Convert.ToInt32(ht.Item("InterfaceID"))
            user_is_authorised = Convert.ToBoolean(ht.Item("UserIsAuthorised"))
            security_loaded = True
        Else
            retval__ = 0
        End If
        If retval__ > 0 AndAlso user_is_authorised Then
            security_user_is_authorised = True
            retval = True
            ' This applies for a positive case id when the session flag contine_drepturi_dosar is
            ' 1. Access is first revoked, then granted back only if the procedure's RetVal, which
            ' replaces retval__, is positive and its user_is_authorised output is 1. A user
            ' allowed on the page can thus still be refused for this case.
            If id_dosar > 0 And Session("contine_drepturi_dosar") = 1 Then
                dbk_verificare_dosar = New CStoredProc(Page)
                dbk_verificare_dosar.ProcName = "Securitate_Verificare_Dosar"
                dbk_verificare_dosar.AddRetVal()
                dbk_verificare_dosar.AddInt("id_personal", id_user)
                dbk_verificare_dosar.AddBigInt("id_dosar", id_dosar)
                dbk_verificare_dosar.AddInt("id_departament", id_departament)
                dbk_verificare_dosar.AddVarChar("actiune", actiune__, 10)
                dbk_verificare_dosar.AddIntOut("user_is_authorised")
                dbk_verificare_dosar.Run()
                retval__ = dbk_verificare_dosar("RetVal")
                security_user_is_authorised = False
                retval = False
                If retval__ > 0 Then
                    security_loaded = True
                    If dbk_verificare_dosar("user_is_authorised") = 1 Then
                        security_user_is_authorised = True
                        retval = True
                    End If
                End If
            End If

            ' Only authorised non-popup pages become the referer that later popups are checked
            ' against.
            If security_user_is_authorised And Not LCase(Left(pagina_curenta, 4)) = "pop_" Then
                Session("pagina_referer") = pagina_curenta_temp
            End If
        End If

        dbk = Nothing
        dbk_verificare_dosar = Nothing

        Return retval
    End Function

    ''' <summary>
    ''' Reads the fields set by CommonSecurity_load, so it must run after it. On refusal, the
    ''' message is chosen from retval__ (11 comes from the case-level procedure; unknown codes get a
    ''' generic text). The message is shown via Security_Check, the operation is logged and the
    ''' response is ended. On success, the access is logged and True is returned.
    ''' </summary>
    Public Function CommonSecurity_check() As Boolean
        Dim retval As Object = False
        If security_user_is_authorised = False Then
            Select Case retval__
                Case 100
                    mesaj_permisiuni = "Nu aveţi permisiunea de a accesa această interfaţă <br>sau de a efectua operaţia curentă"
                Case 103
                    mesaj_permisiuni = "Această interfaţă nu a fost identificată în modelul de securitate stabilit"
                Case 105
                    mesaj_permisiuni = "Nu aveţi permisiuni de access <br>în cadrul departamentului/compartimentului curent"
                Case 200
                    mesaj_permisiuni = "Nu aveţi permisiunea de a efectua această operaţie"
                Case 11
                    mesaj_permisiuni = "Nu aveţi permisiuni de acces pentru dosarul curent <br>sau materia juridică a acestuia şi/sau operaţia curentă"
                Case Else
                    mesaj_permisiuni = "Nu aveţi permisiuni de acces în interfaţa curentă"
            End Select
            Security_Check.ShowSecurityChechMessage(mesaj_permisiuni, retval__, Page)
            Security_Check.LogOperation(Page)
            Response.End()
            retval = False
        Else
            mesaj_permisiuni = "Acces permis."
            Security_Check.LogOperation(Page)
            retval = True
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Runs only for non-postback requests. libSecurity_load is skipped when security_loaded is
    ''' already set, and libSecurity_check always follows.
    ''' </summary>
    Private Sub Page_PreLoad(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreLoad
        If Not IsPostBack Then
            pagina_curenta = GetCurrentPageName()
            ' When session parameters exist, their PageUseExtensions flag is switched on before
            ' the menu and security calls.
            If Not Session("SessionParameters") Is Nothing Then
                CType(Session("SessionParameters"), clPageSessionParameters).PageUseExtensions = True
            End If
            ChangeDepInMenu()
            If Not security_loaded Then
                libSecurity_load()
            End If
            libSecurity_check()
        End If
    End Sub

#End Region

#Region "METHODS"
    ''' <summary>
    ''' Prelucreaza mesajele de eroare din controalele de validare si le 
    ''' pune intr-o lista pentru a fi afisate intr-un label.
    ''' In plus, apeleaza logica care permite focus unui control care 
    ''' contine o eroare din perspectiva obligativitatii
    ''' </summary>
    Public Function DisplayErrorMessage() As String
        Dim vc As New ValidatorCollection
        Dim newErrorMessages As String
        Dim i As Integer
        Dim result As String

        ' Obtine o lista a controalelor de validare prezente in pagina
        vc = Validators

        ' Creaza lista controalelor cu erori din perspectiva obligativitatii
        ' Si lista mesajelor de eroare
        result = String.Empty
        ' Suppose invalid validators for txtA and txtB sit in a naming container with ClientID
        ' ctl00_Main; they give "ctl00_Main_txtA,ctl00_Main_txtB,". The trailing comma makes the
        ' client split yield a final empty id. With no invalid validator, the script still calls
        ' MandatoryMissing once with an empty id.
        newErrorMessages = String.Empty

        ' Adauga mesajul de eroare la lista globala de mesaje
        ' Adauga continut pentru linia JavaScript ce va atribui focus primului control 
        ' obligator lipsa
        For i = 0 To vc.Count - 1
            ' Analizeaza numai controalele invalide 
            If Not vc(i).IsValid Then
                newErrorMessages += vc(i).ErrorMessage + "<br />"

                ' Adauga numele controlului ce valideaza intrarile
                ' Eticheta (client) + numele controlului de validare 
                ' Foloseste numele clientId (se iau in calcul master pages, content areas, etc.)
                result += String.Format("{0}_{1},", CType(vc(i), BaseValidator).NamingContainer.ClientID, CType(vc(i), BaseValidator).ControlToValidate)

                ' Ascunde controlul de validare prin setarea stilului CSS
                CType(vc(i), BaseValidator).Attributes.Item("style") = "display:none;"
            End If
        Next

        Dim sb As StringBuilder
        sb = New StringBuilder()
        sb.Append("<script type=""text/javascript"" language=""javascript"">")
        sb.AppendFormat("var tmp = ""{0}"";", result)
        sb.Append("var ids = tmp.split(',');")
        sb.Append("for(var i=0; i<ids.length; i++)")
        sb.Append("MandatoryMissing(ids[i]);")
        sb.Append("</script>")

        ' Because the key "mm" is fixed, a second registration in the same request adds no script.
        ' The return value is only the messages, each followed by <br />.
        Me.ClientScript.RegisterStartupScript(Me.GetType(), "mm", sb.ToString)
        Return newErrorMessages
    End Function
#End Region

End Class
