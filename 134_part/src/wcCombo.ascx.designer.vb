Option Strict On
Option Explicit On


Partial Public Class _controls_wcCombo

    '''<summary>
    '''DropDownList1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownList1 As Global.ECRIS.Court.Controls.CourtDropDownListActive
End Class
