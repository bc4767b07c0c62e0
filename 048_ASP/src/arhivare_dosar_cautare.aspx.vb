''' <summary>
''' The department's archived dossiers (arhivare_dosar_cautare.aspx), where the general data (008)
''' sends the user after archiving: the list lst_arhivare_dosar_cautare over the archive database.
''' </summary>
Public Class ArhivareDosarCautare
    Inherits PageBase

    Protected WithEvents phCampuri As System.Web.UI.WebControls.PlaceHolder

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        phCampuri.SetRenderMethodDelegate(Sub(w, c)
                                              libSecurity_load() : libSecurity_check() : libHeader()
                                              AddTable("arhivare_dosar_cautare", "", 10, 300)
                                          End Sub)
    End Sub

End Class
