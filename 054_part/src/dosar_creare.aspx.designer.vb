Partial Public Class DosarCreare

    '''<summary>
    '''TopMenu1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TopMenu1 As Global._controls_TopMenu

    '''<summary>
    '''MaterialWorkAround control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MaterialWorkAround As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''ScriptManager1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''uxOverrideNumarChar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxOverrideNumarChar As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''uxNumarChWarning control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxNumarChWarning As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''uxPrivateDossierCheckBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxPrivateDossierCheckBox As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkRejudecare control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkRejudecare As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''id_tipcategoriecaz_cnt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents id_tipcategoriecaz_cnt As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtLawTexts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtLawTexts As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtContent control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtContent As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtKeyWords control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtKeyWords As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lstDepartments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstDepartments As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''phSesizareICCJ control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phSesizareICCJ As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''id_tipobiectListExtender control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents id_tipobiectListExtender As Global.AjaxControlToolkit.ListSearchExtender

    '''<summary>
    '''lbPenalCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbPenalCode As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cbPenalCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbPenalCode As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''id_tipobiect_cnt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents id_tipobiect_cnt As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtObjectId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtObjectId As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnObjectCauta control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnObjectCauta As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''phPrimaryObjectError control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phPrimaryObjectError As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''ajaxPanelPrimaryObject control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ajaxPanelPrimaryObject As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''obiectdosarart13cp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents obiectdosarart13cp As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblViolance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblViolance As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''phViolanceLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phViolanceLabel As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''ajaxPanelViolanceLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ajaxPanelViolanceLabel As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''ViolentYes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ViolentYes As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''ViolentNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ViolentNo As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''phViolanceRadio control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phViolanceRadio As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''ajaxPanelViolance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ajaxPanelViolance As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''MyViolentRow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MyViolentRow As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''uiSecondaryObjectsList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uiSecondaryObjectsList As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''ListSearchExtender2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ListSearchExtender2 As Global.AjaxControlToolkit.ListSearchExtender

    '''<summary>
    '''uiSecondaryObjectsUpdatePanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uiSecondaryObjectsUpdatePanel As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''uxNumberOfPersonsText control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxNumberOfPersonsText As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxNumberOfComponentsText control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxNumberOfComponentsText As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chbDistributionPerDepartment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chbDistributionPerDepartment As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CourtsGridView1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CourtsGridView1 As Global.EcrisControl.NewCourtGridView

    '''<summary>
    '''form2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form2 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
