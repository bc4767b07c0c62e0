Partial Class ixridex_IxridexAdresaTribunal

    '''<summary>
    '''litTribunal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litTribunal As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litSectie control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litSectie As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litAdresa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litAdresa As Global.System.Web.UI.WebControls.Literal

End Class
