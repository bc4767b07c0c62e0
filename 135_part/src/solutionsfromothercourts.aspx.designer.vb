Option Strict On
Option Explicit On

Partial Public Class SolutionsFromOtherCourts

    '''<summary>
    '''divTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''numar_national control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents numar_national As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''butCauta control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents butCauta As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''WcMessagePlaceholder1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WcMessagePlaceholder1 As Global._controls_wcMessagePlaceholder

    '''<summary>
    '''CourtsGridView1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CourtsGridView1 As Global.EcrisControl.CourtsGridView
End Class
