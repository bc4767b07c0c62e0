Option Strict On
Option Explicit On


Partial Public Class AdminRAPCreare6

    '''<summary>
    '''TopMenu1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TopMenu1 As _controls_TopMenu

End Class
