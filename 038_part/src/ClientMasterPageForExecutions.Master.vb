' Master page for content pages derived from PageBase that, on each load, fills the show/hide link
' captions from global resources and runs the page's security load. It also exposes its script
' manager and the form's default button to content pages.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class ClientMasterPageForExecutions
    Inherits MasterPage


    Public _ShowLinkText As String
    Public _HideLinkText As String

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        _ShowLinkText = Resources.GlobalResources.ShowLink_text
        _HideLinkText = Resources.GlobalResources.HideLink_Text

        ' Every content page must derive from PageBase, or this cast throws at load.
        CType(Me.Page, PageBase).libSecurity_load(True)

    End Sub

    Public ReadOnly Property ScriptManager() As Web.UI.ScriptManager
        Get
            Return ScriptManager1
        End Get

    End Property

    Protected Sub ScriptManager1_AsyncPostBackError(ByVal sender As Object, ByVal e As System.Web.UI.AsyncPostBackErrorEventArgs) Handles ScriptManager1.AsyncPostBackError
        Dim message As Object = e.Exception.Message
    End Sub

    ''' <summary>
    ''' Reads and writes form1's DefaultButton directly, so content pages can choose which button
    ''' Enter triggers.
    ''' </summary>
    Public Property DefaultFormButton As String
        Get
            Return form1.DefaultButton
        End Get
        Set(value As String)
            form1.DefaultButton = value
        End Set
    End Property

End Class
