Partial Class _controls_Executions_DossierObjectFrameworkContainer

    '''<summary>
    '''MessagesPlaceHolderForObjects control.
    '''</summary>
    Protected WithEvents MessagesPlaceHolderForObjects As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''uxDossierObjectType_ID control.
    '''</summary>
    Protected WithEvents uxDossierObjectType_ID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''uxExecutionParentObject_ID control.
    '''</summary>
    Protected WithEvents uxExecutionParentObject_ID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''uxEmptyDataSourceMessage control.
    '''</summary>
    Protected WithEvents uxEmptyDataSourceMessage As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''RepeaterAttributeRows control.
    '''</summary>
    Protected WithEvents RepeaterAttributeRows As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''Profile property.
    '''</summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
End Class
