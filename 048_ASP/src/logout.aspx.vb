''' <summary>
''' The log-out, of logout.aspx and admin/logout.aspx (where PageBase sends a request without a
''' session): ends the session and goes to the log-in of the same area, as IndexRedirect does.
''' </summary>
Public Class Logout
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Session.Abandon()
        If Request.AppRelativeCurrentExecutionFilePath.ToLower().Contains("/admin/") Then
            Response.Redirect("~/admin/index.aspx")
        Else
            Response.Redirect("~/index.aspx")
        End If
    End Sub
End Class
