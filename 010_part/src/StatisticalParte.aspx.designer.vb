Partial Public Class DosarStatisticalParte

    '''<summary>
    '''Control WcAltNrDosar1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WcAltNrDosar1 As Global._controls_wcAltNrDosar

    '''<summary>
    '''Control WcFMenu1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WcFMenu1 As Global._controls_wcFMenu

    '''<summary>
    '''Control divError.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divError As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control divInfo.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divInfo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ltrNume.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ltrNume As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Control lblSex.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSex As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control rblSex.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rblSex As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''Control rfvSex.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvSex As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''Control lblMinor.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMinor As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control rblMinor.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rblMinor As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''Control rfvMinor.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvMinor As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''Control lblAsistentaPenal.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAsistentaPenal As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control lblAsistentaCivil.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAsistentaCivil As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control rblAsistentaJuridica.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rblAsistentaJuridica As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''Control rfvAsistenta.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvAsistenta As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''Control lblJudecat.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblJudecat As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control rblJudecat.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rblJudecat As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''Control rfvJudecat.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvJudecat As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''Control lblJudecatCauza.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblJudecatCauza As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control rblJudecatCauza.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rblJudecatCauza As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''Control rfvJudecatCauza.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvJudecatCauza As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''Control phJudecat.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phJudecat As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''Control lblInterpret.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblInterpret As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control rblInterpret.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rblInterpret As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''Control rfvInterpret.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvInterpret As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''Control lblLimba.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLimba As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control ddlLimba.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlLimba As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control rfvLimba.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvLimba As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''Control lblQualityOfAccusedPartyMandatory.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblQualityOfAccusedPartyMandatory As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control ddlQualityOfAccusedPartyMandatory.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlQualityOfAccusedPartyMandatory As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control rfvQualityOfAccusedPartyMandatory.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvQualityOfAccusedPartyMandatory As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''Control phQualityOfAccusedPartyMandatory.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phQualityOfAccusedPartyMandatory As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''Control lblOcupatie.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOcupatie As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control txtOcupatie.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtOcupatie As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control phOcupatieTxt.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phOcupatieTxt As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''Control ddlOcupatie.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlOcupatie As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control rfvOcupatie.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvOcupatie As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''Control phOcupatie.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phOcupatie As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''Control phNonCompany.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phNonCompany As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''Control lblStudiiMandatory.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblStudiiMandatory As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control ddlStudiiMandatory.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlStudiiMandatory As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control rfvStudiiMandatory.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvStudiiMandatory As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''Control phStudiiMandatory.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phStudiiMandatory As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''Control lblCetatenie.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCetatenie As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control lbCetatenie.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbCetatenie As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''Control rfvCetatenie.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvCetatenie As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''Control lblAntecedente.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAntecedente As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control ddlAntecedente.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlAntecedente As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control rfvAntecedente.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvAntecedente As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''Control phAntecedente.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phAntecedente As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''Control lblCompanyAntecedente.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCompanyAntecedente As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control rdlCompanyAntecedente.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdlCompanyAntecedente As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''Control rfvCompanyAntecedente.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvCompanyAntecedente As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''Control pnlCompanyAntecedente.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlCompanyAntecedente As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''Control btnModifica.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnModifica As Global.ECRIS.Court.Controls.CourtButton

    '''<summary>
    '''Control divContent.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divContent As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control CourtsGridView1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CourtsGridView1 As Global.EcrisControl.CourtsGridView

End Class
