Option Strict On
Option Explicit On


Partial Public Class _controls_Executions_ExecutionInfoLabelExt

    '''<summary>
    '''uxQuickRefRegistryBookValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxQuickRefRegistryBookValue As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxQuickRefExecutionNumberValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxQuickRefExecutionNumberValue As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxQuickRefExecutionIncomingIndicator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxQuickRefExecutionIncomingIndicator As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''uxQuickRefDossierNumberValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxQuickRefDossierNumberValue As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''uxQuickRefPersonValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxQuickRefPersonValue As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''uxQuickRefExecutionStageValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxQuickRefExecutionStageValue As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxQuickRefDocumentValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxQuickRefDocumentValue As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''uxQuickRefHigherExecutionNumberValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxQuickRefHigherExecutionNumberValue As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxQuickRefHigherExecutionReceivedDateValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxQuickRefHigherExecutionReceivedDateValue As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Profile property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
End Class
