Partial Public Class DosarParteStatistica

    '''<summary>
    '''WcFMenu1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WcFMenu1 As Global._controls_wcFMenu

    '''<summary>
    '''divError control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divError As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divInfo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''uxPersonNameText control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxPersonNameText As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxPersonName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxPersonName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblSex control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSex As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rblSex control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rblSex As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''rfvSex control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvSex As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lblMinor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMinor As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rblMinor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rblMinor As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''rfvMinor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvMinor As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lblAsistentaPenal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAsistentaPenal As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAsistentaCivil control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAsistentaCivil As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rblAsistentaJuridica control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rblAsistentaJuridica As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''rfvAsistenta control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvAsistenta As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lblJudecat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblJudecat As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rblJudecatAltaCauza control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rblJudecatAltaCauza As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''rfvJudecat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvJudecat As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lblJudecatCauza control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblJudecatCauza As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rblJudecatCauzaCurenta control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rblJudecatCauzaCurenta As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''rfvJudecatCauza control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvJudecatCauza As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''phJudecat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phJudecat As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''lblInterpret control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblInterpret As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rblInterpret control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rblInterpret As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''rfvInterpret control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvInterpret As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lblLimba control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLimba As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlLimba control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlLimba As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''rfvLimba control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvLimba As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lblOcupatieMandatory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOcupatieMandatory As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtOcupatieMandatory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtOcupatieMandatory As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''phTextOcupatieMandatory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phTextOcupatieMandatory As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''ddlOcupatieMandatory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlOcupatieMandatory As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''rfvOcupatie control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvOcupatie As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''phOcupatieMandatory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phOcupatieMandatory As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''lblStudiiMandatory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblStudiiMandatory As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlStudiiMandatory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlStudiiMandatory As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''rfvStudiiMandatory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvStudiiMandatory As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''phStudiiMandatory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phStudiiMandatory As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''lblQualityOfAccusedPartyMandatory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblQualityOfAccusedPartyMandatory As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlQualityOfAccusedPartyMandatory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlQualityOfAccusedPartyMandatory As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''rfvQualityOfAccusedPartyMandatory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvQualityOfAccusedPartyMandatory As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''phQualityOfAccusedPartyMandatory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phQualityOfAccusedPartyMandatory As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''phNonCompany control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phNonCompany As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''lblCetatenie control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCetatenie As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbCetatenie control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbCetatenie As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''rfvCetatenie control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvCetatenie As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lblAntecedente control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAntecedente As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlAntecedente control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlAntecedente As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''rfvAntecedente control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvAntecedente As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''phAntecedente control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phAntecedente As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''lblCompanyAntecedente control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCompanyAntecedente As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rdlCompanyAntecedente control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdlCompanyAntecedente As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''rfvCompanyAntecedente control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvCompanyAntecedente As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''pnlCompanyAntecedente control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlCompanyAntecedente As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''wcDataNasterii control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents wcDataNasterii As Global._controls_wcDateInput

    '''<summary>
    '''txtLocalitate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtLocalitate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ddlJudetNastere control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlJudetNastere As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtNumeMama control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNumeMama As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNumeTata control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNumeTata As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ddlMilitar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlMilitar As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chkFiscalPerson control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkFiscalPerson As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''dtStartPerson control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dtStartPerson As Global._controls_wcDateInput

    '''<summary>
    '''dtExpPerson control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dtExpPerson As Global._controls_wcDateInput

    '''<summary>
    '''lblStudiiFacultative control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblStudiiFacultative As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlStudiiFacultative control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlStudiiFacultative As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''phStudiFacultative control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phStudiFacultative As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''Label1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtOcupatieFacultative control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtOcupatieFacultative As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''phTextOcupatieFacultative control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phTextOcupatieFacultative As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''ddlOcupatieFacultative control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlOcupatieFacultative As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''rfvOcupatieFacultative control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvOcupatieFacultative As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''phOcupatieFacultative control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phOcupatieFacultative As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''phFacultative control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phFacultative As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''txtRegNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRegNumber As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtFiscalCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFiscalCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtIBAN control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtIBAN As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkFiscalCompany control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkFiscalCompany As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''dtStartCompany control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dtStartCompany As Global._controls_wcDateInput

    '''<summary>
    '''dtExpCompany control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dtExpCompany As Global._controls_wcDateInput

    '''<summary>
    '''phCompany control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phCompany As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''btnModifica control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnModifica As Global.ECRIS.Court.Controls.CourtButton
End Class
