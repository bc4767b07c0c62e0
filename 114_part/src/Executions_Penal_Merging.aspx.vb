' Declares a page class that adds no members of its own beyond what it inherits from PageBase.
Imports System.Web.UI.WebControls
Imports System.Web.UI

''' <summary>
''' The IRequiresSessionState marker gives this page read-write session state on each request.
''' </summary>
Public Class Executions_Penal_Merging
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

End Class
