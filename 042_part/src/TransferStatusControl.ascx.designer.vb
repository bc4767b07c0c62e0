Option Strict On
Option Explicit On

Partial Public Class _controls_Executions_TransferStatusControl

    '''<summary>
    '''uxErrorPlaceHolder control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxErrorPlaceHolder As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxTimerSendStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxTimerSendStatus As Global.System.Web.UI.Timer

    '''<summary>
    '''uxSendBTN control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSendBTN As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''uxImageSendStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxImageSendStatus As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''uxLabelSendStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxLabelSendStatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxLabelSystemInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxLabelSystemInfo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxLabelCustomMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxLabelCustomMessage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ContainerForTranferStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ContainerForTranferStatus As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''uxUpdatePanelSendStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxUpdatePanelSendStatus As Global.System.Web.UI.UpdatePanel
End Class
