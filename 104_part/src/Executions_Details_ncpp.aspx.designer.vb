Partial Public Class Executions_Details_ncpp
    Inherits PageBase

    '''<summary>
    '''dtPunishmentResultDeductionStartDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dtPunishmentResultDeductionStartDate As Global._controls_wcDateInput

    '''<summary>
    '''dtPunishmentResultDeductionEndDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dtPunishmentResultDeductionEndDate As Global._controls_wcDateInput

    '''<summary>
    '''uxJFPunishmentResultDeductionInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentResultDeductionInfo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxJFPunishmentCalculateFinalButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxJFPunishmentCalculateFinalButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lbJFPunishmentResultFinalValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbJFPunishmentResultFinalValue As Global.System.Web.UI.WebControls.Label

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
    '''lbJFPunishmentResultFinalFine control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbJFPunishmentResultFinalFine As Global.System.Web.UI.WebControls.Label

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
    '''ddlSupervisionMeasure control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlSupervisionMeasure As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''phSupervisionMeasure control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phSupervisionMeasure As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''ddlPunishmentMeasureType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlPunishmentMeasureType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''phPunishmentMeasureType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phPunishmentMeasureType As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''chkObligationsList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkObligationsList As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''lblObligationsDetail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblObligationsDetail As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtObligationsDetail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtObligationsDetail As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblObligationsModifications control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblObligationsModifications As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtObligationsModifications control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtObligationsModifications As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''phObligations control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phObligations As Global.System.Web.UI.WebControls.PlaceHolder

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
    '''phAttemptPeriod control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phAttemptPeriod As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''ddlPenitentiary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlPenitentiary As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''phPenitentiary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phPenitentiary As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''ddlEducationalCenter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlEducationalCenter As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''phEducationalCenter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phEducationalCenter As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''uxConvictionMainPunish_MeasuresAboutTheArestState control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionMainPunish_MeasuresAboutTheArestState As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''phArestStateMeasures control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phArestStateMeasures As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''lblAddressNoConfirmation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAddressNoConfirmation As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtAddressNoConfirmation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtAddressNoConfirmation As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''phAddressNoConfirmation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phAddressNoConfirmation As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''txtCommunityServiceDays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCommunityServiceDays As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''phCommunityServiceDays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phCommunityServiceDays As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''lblStartDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblStartDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dtStartDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dtStartDate As Global._controls_wcDateInput

    '''<summary>
    '''lblEndDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblEndDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dtEndDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dtEndDate As Global._controls_wcDateInput

    '''<summary>
    '''phDates control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phDates As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''lblPersonResponsable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPersonResponsable As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtPersonResponsable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPersonResponsable As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''phPersonResponsable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phPersonResponsable As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''lblPunishmentMeasureDetails control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPunishmentMeasureDetails As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtPunishmentMeasureDetails control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPunishmentMeasureDetails As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''phPunishmentMeasureDetails control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phPunishmentMeasureDetails As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''lblLeftToExecute control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLeftToExecute As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtLeftToExecuteYears control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtLeftToExecuteYears As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''txtLeftToExecuteMonths control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtLeftToExecuteMonths As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''txtLeftToExecuteDays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtLeftToExecuteDays As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''phLeftToExecute control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phLeftToExecute As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''uxConvictionMainPunish_ProbationService_Label control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionMainPunish_ProbationService_Label As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxConvictionMainPunish_ProbationService control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionMainPunish_ProbationService As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlProbationCounsellor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlProbationCounsellor As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''TransferStatusControl1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TransferStatusControl1 As Global._controls_Executions_TransferStatusControl

    '''<summary>
    '''phProbation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phProbation As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''lblExecutionMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblExecutionMode As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlExecutionMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlExecutionMode As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblExecutionModeDetails control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblExecutionModeDetails As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtExecutionModeDetails control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtExecutionModeDetails As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''phPenalExecutionFine control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phPenalExecutionFine As Global.System.Web.UI.WebControls.PlaceHolder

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
    '''uxConvictionMainPunish_RelatedMeasuresAndObligationsList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionMainPunish_RelatedMeasuresAndObligationsList As Global.ECRIS.Court.Controls.ListBoxExt

    '''<summary>
    '''uxConvictionMainPunish_DateStartOfSupervisionLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionMainPunish_DateStartOfSupervisionLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxConvictionMainPunish_DateStartOfSupervision control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxConvictionMainPunish_DateStartOfSupervision As Global._controls_wcDateInput
End Class
