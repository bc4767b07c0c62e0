Option Strict On
Option Explicit On

Partial Public Class Executions_Actions
    Implements Global.System.Web.SessionState.IRequiresSessionState

    '''<summary>
    '''uxReturnBtn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxReturnBtn As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ExecutionInfoLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ExecutionInfoLabel1 As _controls_Executions_ExecutionInfoLabelExt

    '''<summary>
    '''uxInstitutionLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxInstitutionLBL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxInstitutionDDL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxInstitutionDDL As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxNumarLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxNumarLBL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxNumarTXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxNumarTXT As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxSolutionDateLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSolutionDateLBL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxSolutionDateTXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSolutionDateTXT As _controls_wcDateInput

    '''<summary>
    '''uxDosarIDLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxDosarIDLBL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxDosarIDTXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxDosarIDTXT As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxExecutionNoLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxExecutionNoLBL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxExecutionNoTXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxExecutionNoTXT As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''Institution_Data_Region control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Institution_Data_Region As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''uxSolutionInstitutionLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSolutionInstitutionLBL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxSolutionInstitutionDDL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSolutionInstitutionDDL As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxActionTypeLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxActionTypeLBL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxActionTypeDDL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxActionTypeDDL As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxTermenLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxTermenLBL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxTermenAniTXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxTermenAniTXT As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxTermenLuniTXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxTermenLuniTXT As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxTermenZileTXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxTermenZileTXT As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxActionDateLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxActionDateLBL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxActionDateTXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxActionDateTXT As _controls_wcDateInput

    '''<summary>
    '''uxEndActionDateLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxEndActionDateLBL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxEndActionDateTXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxEndActionDateTXT As _controls_wcDateInput

    '''<summary>
    '''uxImprisonmentLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxImprisonmentLBL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxImprisonmentAniTXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxImprisonmentAniTXT As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxImprisonmentLuniTXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxImprisonmentLuniTXT As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxImprisonmentZileTXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxImprisonmentZileTXT As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxPenalFineLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxPenalFineLBL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxPenalFineTXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxPenalFineTXT As Global.ECRIS.Court.Controls.TextBoxForNumerics

    '''<summary>
    '''uxCurrencyLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxCurrencyLBL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxCurrencyDDL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxCurrencyDDL As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxWarantNumberLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxWarantNumberLBL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxWarantNumberTXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxWarantNumberTXT As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxPreviousSolutionLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxPreviousSolutionLBL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxPreviousSolutionTXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxPreviousSolutionTXT As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxDeductionStartLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxDeductionStartLBL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxDeductionStartTXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxDeductionStartTXT As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxObservationsLBL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxObservationsLBL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxObservationsTXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxObservationsTXT As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxModifyBTN control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxModifyBTN As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''uxNewBTN control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxNewBTN As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''uxDeleteBTN control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxDeleteBTN As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''uxSaveBTN control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSaveBTN As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''uxAcceptBtn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxAcceptBtn As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''uxRejectBtn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxRejectBtn As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnSendAction control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSendAction As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TransferStatusControl1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TransferStatusControl1 As _controls_Executions_TransferStatusControl

    '''<summary>
    '''CourtsGridView1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CourtsGridView1 As Global.EcrisControl.CourtsGridView

    '''<summary>
    '''Profile property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return DirectCast(Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return DirectCast(Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    '''<summary>
    '''Master property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Public Shadows ReadOnly Property Master() As Global.ClientMasterPageForExecutions
        Get
            Return DirectCast(MyBase.Master, Global.ClientMasterPageForExecutions)
        End Get
    End Property
End Class
