Partial Public Class DosarInfoGenerale

    '''<summary>
    '''ScriptManager1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''divHiddenFields control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divHiddenFields As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hyperLinkSolutiaSedinteiPentruDosarul control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyperLinkSolutiaSedinteiPentruDosarul As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''WcAltNrDosar1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WcAltNrDosar1 As Global._controls_wcAltNrDosar

    '''<summary>
    '''WcFMenu1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WcFMenu1 As Global._controls_wcFMenu

    '''<summary>
    '''div4btn_dosarparti control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div4btn_dosarparti As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WcMessagePlaceholder1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WcMessagePlaceholder1 As Global._controls_wcMessagePlaceholder

    '''<summary>
    '''hfSource control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hfSource As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''lblNrUnicCaz control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNrUnicCaz As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''tbxNumar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbxNumar As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblDataComponenta control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDataComponenta As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblDataInitialaComponenta control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDataInitialaComponenta As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''WcDataInitiala control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WcDataInitiala As Global._controls_wcDateInput

    '''<summary>
    '''lblTipStadiuProcesual control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTipStadiuProcesual As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''WcComboTipStadiuProcesual control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WcComboTipStadiuProcesual As Global._controls_wcCombo

    '''<summary>
    '''lblMateriaJuridica control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMateriaJuridica As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''WcComboIdCategorieCaz control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WcComboIdCategorieCaz As Global._controls_wcCombo

    '''<summary>
    '''WcComboCompoundProceduralStage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WcComboCompoundProceduralStage As Global._controls_wcCombo

    '''<summary>
    '''trCompoundProceduralStage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trCompoundProceduralStage As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''lstMinoriArestati control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstMinoriArestati As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''chkConfidential control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkConfidential As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkRejudecare control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkRejudecare As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkVisibleDossier control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkVisibleDossier As Global.System.Web.UI.WebControls.CheckBox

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
    '''lblObCauzei control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblObCauzei As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rowObCauzei control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rowObCauzei As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''lblObiectulPrincipal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblObiectulPrincipal As Global.System.Web.UI.WebControls.Label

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
    '''lblInactiveObjectPrincipal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblInactiveObjectPrincipal As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''WcComboObiectulPrincipal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WcComboObiectulPrincipal As Global._controls_wcCombo

    '''<summary>
    '''txtObjectId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtObjectId As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnCauta control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCauta As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''phPrimaryObjectError control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phPrimaryObjectError As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''chkCuAplicarea13Primary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkCuAplicarea13Primary As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkFamilyViolence control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkFamilyViolence As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''ajaxPanelPrimaryObject control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ajaxPanelPrimaryObject As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''tbxCompletareObiect control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbxCompletareObiect As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''hlRepartizare control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlRepartizare As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''chkCorpuriDelicte control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkCorpuriDelicte As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtCorpuriDelicte control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCorpuriDelicte As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''divCorpuriDelicte control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divCorpuriDelicte As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtNumberOfPersons control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNumberOfPersons As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNumberOfComponents control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNumberOfComponents As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''id_presedinte control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents id_presedinte As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''acte_prealabile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents acte_prealabile As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''procedura_filtru control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents procedura_filtru As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''camera_preliminara control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents camera_preliminara As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lstAltePersAlertabile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstAltePersAlertabile As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''lblPerioadaArhivare control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPerioadaArhivare As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cmbPerioadaArhivare control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmbPerioadaArhivare As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnArchivare control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnArchivare As Global.ECRIS.Court.Controls.CourtButton

    '''<summary>
    '''btnDosarModifica control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDosarModifica As Global.ECRIS.Court.Controls.CourtButton

    '''<summary>
    '''txtMotivulStergerii control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtMotivulStergerii As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnStergeDossar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnStergeDossar As Global.ECRIS.Court.Controls.CourtButton

    '''<summary>
    '''pnlDelete control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlDelete As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblObjectSecondary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblObjectSecondary As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''hfDosarObjectIDSecondary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hfDosarObjectIDSecondary As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''lblInactiveObjectSecondary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblInactiveObjectSecondary As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''WcComboObiectulSec control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WcComboObiectulSec As Global._controls_wcCombo

    '''<summary>
    '''txtSecondaryObjectId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSecondaryObjectId As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnSecondaryCauta control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSecondaryCauta As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''phSecondaryObjectError control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phSecondaryObjectError As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''chkCuAplicarea13Secondary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkCuAplicarea13Secondary As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkFamilyViolenceSecondary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkFamilyViolenceSecondary As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''ajaxPanelSecondaryObject control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ajaxPanelSecondaryObject As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''tbxCompletareObiectSecundar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbxCompletareObiectSecundar As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnAdaugaSecondaryObject control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnAdaugaSecondaryObject As Global.ECRIS.Court.Controls.CourtButton

    '''<summary>
    '''btnModificaSecondaryObject control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnModificaSecondaryObject As Global.ECRIS.Court.Controls.CourtButton

    '''<summary>
    '''btnStergeSecondaryObject control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnStergeSecondaryObject As Global.ECRIS.Court.Controls.CourtButton

    '''<summary>
    '''CourtsGridView1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CourtsGridView1 As Global.EcrisControl.CourtsGridView
End Class
