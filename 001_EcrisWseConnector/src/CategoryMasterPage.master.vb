' Master page class that holds a PageBase reference, which is set and read through MyPage without
' any checks.
Imports System.Web
Imports System.Web.UI.WebControls.WebControl

Public Class PageBaseForSimpleMaster
    Inherits System.Web.UI.MasterPage
    Private _myPage As PageBase


    Public Property MyPage() As PageBase
        Get
            Return _myPage
        End Get
        Set(ByVal value As PageBase)
            _myPage = value
        End Set
    End Property

End Class
