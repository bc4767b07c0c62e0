''' <summary>
''' The department's new dossiers, waiting for distribution (dosare_nou_intrate.aspx, Repartizare
''' menu), where the general data (008) returns: the list lst_dosare_nou_intrate.
''' </summary>
Public Class DosareNouIntrate
    Inherits PageBase

    Protected WithEvents phCampuri As System.Web.UI.WebControls.PlaceHolder

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        phCampuri.SetRenderMethodDelegate(Sub(w, c)
                                              libSecurity_load() : libSecurity_check() : libHeader()
                                              AddTable("dosare_nou_intrate", "", 10, 300)
                                          End Sub)
    End Sub

End Class
