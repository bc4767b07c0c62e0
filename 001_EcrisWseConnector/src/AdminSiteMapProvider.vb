' Site map provider that adds nothing to XmlSiteMapProvider beyond calling its base constructor.
Imports System.Web
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls

Public Class AdminSiteMapProvider
    Inherits XmlSiteMapProvider

    Public Sub New()
        MyBase.new()
    End Sub

End Class
