' Declares the server controls of a court executions details page and holds one ExecutionsUtils
' helper field. The controls fall into groups: case closing details, conviction confirmation, a
' grid of dossier objects with per-object framework, solution, punishment and measure editors, and
' several punishment result blocks. Each result block repeats the same shape, a prison term split
' into years, months and days plus a fine amount and currency. ASP.NET assigns each field to the
' control whose ID matches its name when the page builds its control tree. Fields stay Nothing
' until that happens, so they can be used from Init onward.
Imports ECRIS.Court.BusinessLogic
Imports EcrisControl
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ECRIS.Court.Entities
Imports ECRIS.Court.Core
Imports System.Web
Imports System.Web.Security

Partial Public Class Executions_Details_ncpp
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Closing info group: an amnesty flag, a responsible judge list, a closed flag and free-text
    ''' comments. A renamed markup ID leaves the matching field Nothing.
    ''' </summary>
    Protected WithEvents uxClosingInfoIsAmnesty As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents uxClosingInfoResponsibleJudecatorList As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents uxClosingInfoIsClosedValue As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents uxClosingInfoClosingCommentsValue As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Conviction confirmation group: a document number, an institution list and a receipt date
    ''' entered through the custom date input control below its label.
    ''' </summary>
    Protected WithEvents uxConvictionConfirmation_DocumentNumber As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents uxConvictionConfirmation_Institution As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents uxConvictionConfirmation_DateOfReceivingLabel As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Typed as the user control class rather than a WebControl, so code reads the date through
    ''' that control's own members.
    ''' </summary>
    Protected WithEvents uxConvictionConfirmation_DateOfReceiving As _controls_wcDateInput
    Protected WithEvents divGeneral As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' UpdateProgress shows its template only while an asynchronous UpdatePanel postback is
    ''' pending.
    ''' </summary>
    Protected WithEvents UpdateProgress1 As Global.System.Web.UI.UpdateProgress
    ''' <summary>
    ''' Grid listing the dossier objects. Its UpdatePanel refreshes the grid through a partial
    ''' postback without reloading the whole page.
    ''' </summary>
    Protected WithEvents uxJFDossierObjectsGrid As Global.EcrisControl.CourtsGridView
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    ''' <summary>
    ''' Framework details editor for the selected object, wrapped in its own UpdatePanel so it can
    ''' refresh separately from the grid.
    ''' </summary>
    Protected WithEvents uxJFObjectFrameworkDetails As _controls_Executions_DossierObjectFrameworkContainer
    Protected WithEvents upJFOFD As Global.System.Web.UI.UpdatePanel
    Protected WithEvents shJFObjectFramework As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Solution chosen from a custom dropdown, with a free-text box and a change comments box next
    ''' to it, all inside one UpdatePanel.
    ''' </summary>
    Protected WithEvents uxJFObjectSolutionTypesList_Value As _controls_wcSolutionDropDownList
    Protected WithEvents uxJFObjectSolutionTypeFreeTxt_Value As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents uxJFObjectChangeCommentsTxt As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents upJFOSolution As Global.System.Web.UI.UpdatePanel
    ''' <summary>
    ''' Main prison punishment is entered as three separate numeric boxes, so a term such as 2 years
    ''' 6 months is stored as 2, 6 and 0, not as a single day count.
    ''' </summary>
    Protected WithEvents uxJFObjectPunishmentPrisonYears As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFObjectPunishmentPrisonMonths As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFObjectPunishmentPrisonDays As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents upMainPunishment As Global.System.Web.UI.UpdatePanel
    Protected WithEvents uxJFObjectPunishmentMoneyAmmountLabel As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Fine inputs: a days count, a factor, an amount with its label, and a currency list,
    ''' refreshed together in one UpdatePanel.
    ''' </summary>
    Protected WithEvents uxJFObjectPunishmentDays As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFObjectPunishmentFactor As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFObjectPunishmentMoneyAmmount As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFObjectPunishmentMoneyCurrency As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents upObjectPunishment As Global.System.Web.UI.UpdatePanel
    ''' <summary>
    ''' Measure type dropdown, with a Repeater showing the object's measures and its own
    ''' UpdatePanel.
    ''' </summary>
    Protected WithEvents uxJFObjectPunishmentMeasureType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents rptObjectmeasureTypes As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents upObjectMeasures As Global.System.Web.UI.UpdatePanel
    ''' <summary>
    ''' WithEvents allows handlers in this class to bind to the save and merge buttons with Handles
    ''' clauses.
    ''' </summary>
    Protected WithEvents uxJFSaveObjectDetailsButton As Global.System.Web.UI.WebControls.Button
    Protected WithEvents uxJFMergingButton As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Merged result is shown through Literals, which render text without a wrapping element,
    ''' inside a container whose visibility can be toggled.
    ''' </summary>
    Protected WithEvents uxJFPunishmentResultMergedValue As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents uxJFPunishmentResultMergedFineValue As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents uxJFPunishmentResultMerged As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lbPrisonPunishmentResultSpor As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Each result block below repeats the years, months and days numeric triple plus a fine value
    ''' and currency list, grouped under an HtmlGenericControl container.
    ''' </summary>
    Protected WithEvents uxJFPunishmentResultSporValueYears As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFPunishmentResultSporValueMonths As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFPunishmentResultSporValueDays As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents lbPunishmentResultSporFine As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxJFPunishmentResultSporFineValue As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFPunishmentResultSporFineCurrency As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents uxJFPunishmentResultSpor As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Output result block, shaped the same as the block above.
    ''' </summary>
    Protected WithEvents uxJFPunishmentResultOutputValueYears As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFPunishmentResultOutputValueMonths As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFPunishmentResultOutputValueDays As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFPunishmentResultOutputFineValue As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFPunishmentResultOutputFineCurrency As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents uxJFPunishmentResultOutput As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' To-execute result block, again with years, months, days, fine value and currency.
    ''' </summary>
    Protected WithEvents uxJFPunishmentResultToExecuteValueYears As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFPunishmentResultToExecuteValueMonths As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFPunishmentResultToExecuteValueDays As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFPunishmentResultToExecuteFineValue As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFPunishmentResultToExecuteFineCurrency As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents uxJFPunishmentResultToExecute As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' This-stage result block. It has no container field, unlike the blocks above it.
    ''' </summary>
    Protected WithEvents uxJFPunishmentResultThisStageValueYears As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFPunishmentResultThisStageValueMonths As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFPunishmentResultThisStageValueDays As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFPunishmentResultThisStageFineValue As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFPunishmentResultThisStageFineCurrency As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Deduction block has a title label and only the years, months and days boxes, with no fine
    ''' fields.
    ''' </summary>
    Protected WithEvents lblPunishmentResultDeductionTitle As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxJFPunishmentResultDeductionValueYears As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFPunishmentResultDeductionValueMonths As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxJFPunishmentResultDeductionValueDays As Global.ECRIS.Court.Controls.TextBoxForNumerics

    ''' <summary>
    ''' Shared ExecutionsUtils helper. Declared without New, so it holds Nothing until code in this
    ''' class assigns it.
    ''' </summary>
    Dim utils As ExecutionsUtils


End Class
