''' <summary>
''' Exports report content previously stored in session state. On load it reads the output type,
''' file name and a session key from request parameters, then moves the text stored under that key
''' into a buffer. On pre-render it passes that text, the session's user name and the output div to
''' Utilities.exportReport.
''' </summary>
Public Class Raport_Export
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents divOutput As System.Web.UI.HtmlControls.HtmlGenericControl

    Private ResponseWriteComplete As New Text.StringBuilder
    Private OutputType As String
    Private reportFilename As String

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        OutputType = GetParamValue("OutputType")
        reportFilename = GetParamValue("Filename")

        ResponseWriteComplete = New Text.StringBuilder
        Dim exportDataKey = GetParamValue("EXPORT_DATA_KEY")
        ResponseWriteComplete.Append(Session(exportDataKey))
        ' Removing the entry lets stored content be exported only once. A repeated request with
        ' the same key finds nothing, so an empty string is exported.
        Session.Remove(exportDataKey)
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        Utilities.exportReport(Page, OutputType, reportFilename, ResponseWriteComplete.ToString, CStr(Session("nume_user")), divOutput)
    End Sub

End Class
