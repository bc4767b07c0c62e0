Partial Public Class AdminTipdocumentLocal

    '''<summary>
    '''TopMenu1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TopMenu1 As _controls_TopMenu

    '''<summary>
    '''mpMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mpMessage As _controls_wcMessagePlaceholder

    '''<summary>
    '''txtNumeLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNumeLBL As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''txbNume control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txbNume As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''rfvNume control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvNume As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''txbCaleFisier control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txbCaleFisier As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''fuFile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents fuFile As Global.System.Web.UI.WebControls.FileUpload

    '''<summary>
    '''cbSe_editeaza control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbSe_editeaza As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbNecesita_confirmare control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbNecesita_confirmare As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbTip_in_dosar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbTip_in_dosar As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbTip_cerere control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbTip_cerere As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbTip_incheiere control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbTip_incheiere As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbActive control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbActive As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbIncoming control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbIncoming As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbOutgoing control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbOutgoing As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''btnAdauga control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnAdauga As Global.ECRIS.Court.Controls.CourtButton

    '''<summary>
    '''btnModifica control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnModifica As Global.ECRIS.Court.Controls.CourtButton

    '''<summary>
    '''btnSterge control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSterge As Global.ECRIS.Court.Controls.CourtButton

    '''<summary>
    '''btnComplete control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnComplete As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnSearch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSearch As Global.ECRIS.Court.Controls.CourtButton

    '''<summary>
    '''gvTipDocumentLocal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gvTipDocumentLocal As Global.EcrisControl.CourtsGridView

    '''<summary>
    '''frmTipDocumentLocal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents frmTipDocumentLocal As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
