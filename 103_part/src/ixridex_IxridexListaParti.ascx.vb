''' <summary>
''' User control whose write-only DataSource property passes a sequence of IxridexParteInfo items
''' straight to its repeater.
''' </summary>
Public Class ixridex_IxridexListaParti
    Inherits System.Web.UI.UserControl

    Protected WithEvents repeaterParti As System.Web.UI.WebControls.Repeater

    Public WriteOnly Property DataSource() As IEnumerable(Of IxridexParteInfo)
        Set(ByVal value As IEnumerable(Of IxridexParteInfo))
            repeaterParti.DataSource = value
        End Set
    End Property

End Class
