#Region " Imports "

Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.BusinessLogic.Utils
Imports EcrisControl
Imports ECRIS.Court.Controls
Imports ECRIS.Court.Entities
Imports ECRIS.Court.Security

#End Region

Partial Class Executions_Details_ncpp
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Drawing Functions "

#Region " WebControls"

#End Region ' / WebControls

#End Region ' Drawing Functions

#Region "Properties"

#End Region ' Properties

End Class
