''' <summary>
''' The host of the lists of PageBase (lst_*): the frame that AddTable and AddAutorefreshTable
''' write loads creaza_tabel.aspx?name=..., which writes the list of that name (lst_ + name) with
''' the state the page stored for it.
''' </summary>
Public Class creaza_tabel
    Inherits PageBase

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        CallByName(Me, "lst_" & Request.QueryString("name"), CallType.Method)
        Response.End()
    End Sub
End Class
