' Handles the web application's lifecycle events. At startup it configures log4net and initializes
' several business-logic controllers in a fixed order. Each new session opens its own ADODB
' connection, kept in session state under "conexiune", and caches four configuration parameter
' values. Session_End closes that same connection. Unhandled errors are logged with the session's
' user id, and request-validation failures redirect to an error page.
Imports System.Configuration

Namespace ASP
Public Class global_asax
    Inherits System.Web.HttpApplication

    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)

        log4net.Config.XmlConfigurator.Configure()

        ECRIS.Court.BusinessLogic.MasterConfigController.Initialize()
        ECRIS.Court.BusinessLogic.PermissionController.InitializeInterface()
        ' Receives the physical path of the application root.
        ECRIS.Court.BusinessLogic.SystemController.Initialize(Server.MapPath("~"))
        ECRIS.Court.BusinessLogic.DocumentTypeController.Initialize()

    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)

        Dim ex As Exception = Context.Error

        ' User id codes: -1 means no id in session or it did not parse as Long, and -2 means
        ' reading the session itself threw.
        Dim userId As Long = -1
        Try
            If Session("id_user") Is Nothing OrElse Not Long.TryParse(CStr(Session("id_user")), userId) Then
                userId = -1
            End If
        Catch Except As Exception
            userId = -2
        End Try

        PageBase.Log_Generic_Error("global.asax", ex.ToString(), userId)

        ' The type is matched by name on the inner exception only. Any other error is logged
        ' without a redirect.
        If Not IsNothing(ex.InnerException) AndAlso ex.InnerException.GetType().Name = "HttpRequestValidationException" Then
            Response.Redirect("~/error.aspx?e=" & Server.UrlEncode("Au fost detectate caractere invalide"))
        End If

    End Sub


    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session is started

        Dim DSN As String
        DSN = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString

        Dim conn As New ADODB.Connection
        Dim maController As ECRIS.Court.BusinessLogic.MasterConfigController = New ECRIS.Court.BusinessLogic.MasterConfigController()

        ' The timeout is in seconds, so 360 allows six minutes to connect.
        conn.ConnectionTimeout = 360
        conn.Open("Provider=SQLOLEDB;" & DSN, "", "", -1)

        ' This per-session connection is closed in Session_End.
        Session("conexiune") = conn
        Session("contor_timp") = 1

        ' Each parameter's Valoare_int is cached for the session's lifetime.
        Session("_penalMaterial") = maController.GetParameters("id_materie_penala").Valoare_int
        Session("_civilMaterial") = maController.GetParameters("id_materie_civil").Valoare_int

        Session("_appealStatus") = maController.GetParameters("tipstadiu_procesual_STA_recurs").Valoare_int
        Session("_appealInCassationStatus") = maController.GetParameters("tipstadiu_procesual_STA_recurs_in_casatie").Valoare_int

    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session ends
        Dim conn As ADODB.Connection
        conn = CType(Session("conexiune"), ADODB.Connection)
        ' An ADO state of 0 means closed, so only an open connection is closed.
        If conn IsNot Nothing AndAlso conn.State <> 0 Then
            conn.Close()
        End If
        conn = Nothing
    End Sub

End Class
End Namespace
