Option Strict On
Option Explicit On

Partial Public Class ExecutionsTest

    '''<summary>
    '''TopMenu1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TopMenu1 As Global._controls_TopMenu

    '''<summary>
    '''UserMessagesPlaceHolder control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UserMessagesPlaceHolder As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''TextBox1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''dd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dd As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''DropDownList1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownList1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''sssss control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sssss As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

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
