''' <summary>
''' error.aspx: shows the message that global.asax sends in ?e= when a request fails validation.
''' </summary>
Public Class ErrorPage
    Inherits System.Web.UI.Page

    Protected WithEvents lblEroare As Label

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        lblEroare.Text = Server.HtmlEncode(Request.QueryString("e"))
    End Sub
End Class
