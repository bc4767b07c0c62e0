Imports ECRIS.Court.Entities
Imports ECRIS.Court.BusinessLogic
Imports System.Web.Services
Imports System.Web.Script.Services

Partial Public Class Executions_Details
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Each Protected WithEvents field here is filled by ASP.NET with the server control in the
    ''' page markup whose ID matches the field name, so renaming a field or a control ID breaks that
    ''' link and leaves the field Nothing at run time. WithEvents also lets handlers in any part of
    ''' this partial class subscribe with Handles clauses.
    ''' </summary>
    Protected WithEvents uxConvictionMainPunish_DateStartOfSupervisionLabel As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The date inputs use a custom control type rather than a plain TextBox, so their values are
    ''' read and set through that control's own members.
    ''' </summary>
    Protected WithEvents uxConvictionMainPunish_DateStartOfSupervision As Global._controls_wcDateInput
    Protected WithEvents uxConvictionMainPunish_DateEndOfSupervisionLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxConvictionMainPunish_DateEndOfSupervision As Global._controls_wcDateInput
    Protected WithEvents uxConvictionMainPunish_ProbationService_Label As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxConvictionMainPunish_ProbationService As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents TransferStatusControl1 As Global._controls_Executions_TransferStatusControl
    Protected WithEvents uxConvictionSecondPunish_ComplimentaryPunishments As Global.ECRIS.Court.Controls.ListBoxExt
    Protected WithEvents uxConvictionSecondPunish_ParallerPunishments As Global.ECRIS.Court.Controls.ListBoxExt
    Protected WithEvents uxConvictionSecondPunish_EducativeMeasures As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents uxConvictionSecondPunish_SafetyMeasures As Global.ECRIS.Court.Controls.ListBoxExt
    Protected WithEvents uxConvictionSecondPunish_SafetyMeasuresAction As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Each amount field from here through the judicial expenses field is a TextBoxForNumerics
    ''' declared directly before its own currency DropDownList, so an amount and its currency are
    ''' separate controls that are read and set independently.
    ''' </summary>
    Protected WithEvents uxConvictionFines_AmendsToPay As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxConvictionFines_AmendsToPayCurrency As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents uxConvictionFines_AmendsToRecieve As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxConvictionFines_AmendsToRecieveCurrency As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents uxConvictionFines_AmendsForTheState As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxConvictionFines_AmendsForTheStateCurrency As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents uxConvictionFines_LowerFees As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxConvictionFines_LowerFeesCurrency As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' These two are separate CheckBox controls, not a radio group, so the controls alone allow
    ''' both or neither to be checked.
    ''' </summary>
    Protected WithEvents uxConvictionFines_LowerFeesPayableByDefendant As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents uxConvictionFines_LowerFeesPayableByTheState As Global.System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' As a server-side HtmlTableRow, this whole row can be shown or hidden from code through its
    ''' Visible property, and a row with Visible set to False is not rendered to the browser at all.
    ''' </summary>
    Protected WithEvents LowerFees_Region As Global.System.Web.UI.HtmlControls.HtmlTableRow
    ''' <summary>
    ''' Unlike the amount fields around it, this is a plain TextBox, not a TextBoxForNumerics, and
    ''' has no paired currency list.
    ''' </summary>
    Protected WithEvents uxConvictionFines_AnulareActe As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents uxConvictionFines_JudicialExpencies As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxConvictionFines_JudicialExpenciesCurrency As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' An HtmlGenericControl gives server code access to a markup element that has no dedicated
    ''' control class, such as a div, so its visibility and attributes can be changed before
    ''' rendering.
    ''' </summary>
    Protected WithEvents divDetalii As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' These buttons raise their Click events only on postback, after the page's controls have been
    ''' recreated.
    ''' </summary>
    Protected WithEvents uxButtonModify As Global.System.Web.UI.WebControls.Button
    Protected WithEvents uxButtonDelete As Global.System.Web.UI.WebControls.Button

    ''' <summary>
    ''' A page instance lives for a single request. These three fields therefore start as Nothing,
    ''' False and Nothing on every request, postbacks included, and must be set again before use.
    ''' </summary>
    Private utils As ExecutionsUtils

End Class
