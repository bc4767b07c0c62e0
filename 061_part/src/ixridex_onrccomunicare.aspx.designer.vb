Partial Public Class ixridex_IxridexComunicare

    '''<summary>
    '''btnSaveWord control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSaveWord As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnSendToBPI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSendToBPI As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblMesajInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMesajInfo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblMesajEroare control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMesajEroare As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''IxridexAdresaTribunal1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IxridexAdresaTribunal1 As ixridex_IxridexAdresaTribunal

    '''<summary>
    '''litNumarDosar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litNumarDosar As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litTermen control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litTermen As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litNumarSentinta control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litNumarSentinta As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litDataSentinta control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litDataSentinta As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''IxridexListaParti1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IxridexListaParti1 As ixridex_IxridexListaParti

    '''<summary>
    '''litNumarSentinta2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litNumarSentinta2 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litDataSentinta2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litDataSentinta2 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litNumarDosar2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litNumarDosar2 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litNumeTribunal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litNumeTribunal As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litSectie control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litSectie As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litDebitor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litDebitor As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litAdresaDebitor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litAdresaDebitor As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litCodFiscal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litCodFiscal As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litNrRegCom control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litNrRegCom As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litSentintaText control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litSentintaText As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''panelComunicare control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents panelComunicare As Global.System.Web.UI.WebControls.Panel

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
