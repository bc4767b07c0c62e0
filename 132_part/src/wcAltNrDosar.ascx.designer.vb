Option Strict On
Option Explicit On

Partial Public Class _controls_wcAltNrDosar

    '''<summary>
    '''tbxAltNrDosar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbxAltNrDosar As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''hfPreviousNrDosar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hfPreviousNrDosar As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''btnSearchNrDosar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSearchNrDosar As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblNrDosarError control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNrDosarError As Global.System.Web.UI.WebControls.Label
End Class
