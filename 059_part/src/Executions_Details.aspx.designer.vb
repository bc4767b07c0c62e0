Partial Public Class Executions_Details
    Inherits PageBase

    '''<summary>
    '''uxClosingInfoResponsibleJudecatorList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxClosingInfoResponsibleJudecatorList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxClosingInfoIsClosedValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxClosingInfoIsClosedValue As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''uxClosingInfoClosingCommentsValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxClosingInfoClosingCommentsValue As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxConvictionConfirmation_DocumentNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionConfirmation_DocumentNumber As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxConvictionConfirmation_Institution control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionConfirmation_Institution As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxConvictionConfirmation_DateOfReceivingLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionConfirmation_DateOfReceivingLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxConvictionConfirmation_DateOfReceiving control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionConfirmation_DateOfReceiving As Global._controls_wcDateInput

    '''<summary>
    '''divGeneral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divGeneral As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''uxJFObjectFrameworkDetails control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFObjectFrameworkDetails As Global._controls_Executions_DossierObjectFrameworkContainer

    '''<summary>
    '''upJFOFD control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents upJFOFD As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''shJFObjectFramework control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents shJFObjectFramework As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''uxJFObjectSolutionTypesList_Value control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFObjectSolutionTypesList_Value As Global._controls_wcSolutionDropDownList

    '''<summary>
    '''uxJFObjectSolutionTypeFreeTxt_Value control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFObjectSolutionTypeFreeTxt_Value As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxJFObjectPunishmentPrisonYears control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFObjectPunishmentPrisonYears As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFObjectPunishmentPrisonMonths control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFObjectPunishmentPrisonMonths As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFObjectPunishmentPrisonDays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFObjectPunishmentPrisonDays As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFObjectPunishmentMoneyAmmountLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFObjectPunishmentMoneyAmmountLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxJFObjectPunishmentMoneyAmmount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFObjectPunishmentMoneyAmmount As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFObjectPunishmentMoneyCurrency control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFObjectPunishmentMoneyCurrency As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxJFObjectPunishmentAdminFineAmmount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFObjectPunishmentAdminFineAmmount As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFObjectPunishmentAdminFineCurrency control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFObjectPunishmentAdminFineCurrency As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxJFObjectChangeCommentsTxt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFObjectChangeCommentsTxt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''upJFOSolution control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents upJFOSolution As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''uxJFSaveObjectDetailsButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFSaveObjectDetailsButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''UpdateProgress1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UpdateProgress1 As Global.System.Web.UI.UpdateProgress

    '''<summary>
    '''uxJFDossierObjectsGrid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFDossierObjectsGrid As Global.EcrisControl.CourtsGridView

    '''<summary>
    '''UpdatePanel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''uxJFMergingButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFMergingButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''uxJFPunishmentResultMergedValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultMergedValue As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''uxJFPunishmentResultMergedFineValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultMergedFineValue As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''uxJFPunishmentResultMerged control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultMerged As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''uxJFPunishmentResultSporValueYears control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultSporValueYears As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFPunishmentResultSporValueMonths control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultSporValueMonths As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFPunishmentResultSporValueDays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultSporValueDays As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFPunishmentResultSporFineValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultSporFineValue As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFPunishmentResultSporFineCurrency control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultSporFineCurrency As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxJFPunishmentResultSpor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultSpor As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''uxJFPunishmentResultDeductionValueYears control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultDeductionValueYears As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFPunishmentResultDeductionValueMonths control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultDeductionValueMonths As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFPunishmentResultDeductionValueDays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultDeductionValueDays As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFPunishmentResultDeductionFineValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultDeductionFineValue As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFPunishmentResultDeductionFineCurrency control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultDeductionFineCurrency As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxJFPunishmentResultThisStageValueYears control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultThisStageValueYears As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFPunishmentResultThisStageValueMonths control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultThisStageValueMonths As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFPunishmentResultThisStageValueDays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultThisStageValueDays As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFPunishmentResultThisStageFineValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultThisStageFineValue As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFPunishmentResultThisStageFineCurrency control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultThisStageFineCurrency As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxJFPunishmentCalculateFinalButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentCalculateFinalButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''uxJFPunishmentResultFinalValueYears control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultFinalValueYears As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFPunishmentResultFinalValueMonths control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultFinalValueMonths As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFPunishmentResultFinalValueDays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultFinalValueDays As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFPunishmentResultFinalFineValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultFinalFineValue As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxJFPunishmentResultFinalFineCurrency control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultFinalFineCurrency As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblConvictionMainPunish_WayOfExecutionList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblConvictionMainPunish_WayOfExecutionList As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxConvictionMainPunish_WayOfExecutionList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionMainPunish_WayOfExecutionList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxConvictionMainPunish_SupervisionAuthorityList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionMainPunish_SupervisionAuthorityList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Supervision_Authority_Region control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Supervision_Authority_Region As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''uxConvictionMainPunish_ObligationsList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionMainPunish_ObligationsList As Global.ECRIS.Court.Controls.ListBoxExt

    '''<summary>
    '''Obligations_Region control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Obligations_Region As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''uxConvictionMainPunish_ReeducationCenters control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionMainPunish_ReeducationCenters As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxConvictionMainPunish_PlaceOfWork control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionMainPunish_PlaceOfWork As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxConvictionMainPunish_MeasuresAboutTheArestState control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionMainPunish_MeasuresAboutTheArestState As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxConvictionMainPunish_RelatedMeasuresAndObligationsList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionMainPunish_RelatedMeasuresAndObligationsList As Global.ECRIS.Court.Controls.ListBoxExt

    '''<summary>
    '''uxConvictionMainPunish_PeriodOfAttemp_Years control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionMainPunish_PeriodOfAttemp_Years As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxConvictionMainPunish_PeriodOfAttemp_Months control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionMainPunish_PeriodOfAttemp_Months As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxConvictionMainPunish_PeriodOfAttemp_Days control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionMainPunish_PeriodOfAttemp_Days As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''Master property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Public Shadows ReadOnly Property Master() As Global.ClientMasterPageForExecutions
        Get
            Return CType(MyBase.Master, Global.ClientMasterPageForExecutions)
        End Get
    End Property
End Class
