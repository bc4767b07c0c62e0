Imports System.Web.UI

''' <summary>
''' The case navigation menu of the dossier pages: FMenu writes it straight into the response, at
''' the place of this control.
''' </summary>
Partial Public Class _controls_wcFMenu
    Inherits System.Web.UI.UserControl

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        Dim myPage As PageBase = CType(Me.Page, PageBase)
        myPage.Menu = New FMenu(myPage)
        myPage.Menu.DrawMenu()
    End Sub

End Class
