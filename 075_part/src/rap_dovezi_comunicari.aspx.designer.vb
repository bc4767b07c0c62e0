Option Strict On
Option Explicit On


Partial Public Class rap_dovezi_comunicari

    '''<summary>
    '''TopMenu1 control.
    '''</summary>
    Protected WithEvents TopMenu1 As _controls_TopMenu
End Class
