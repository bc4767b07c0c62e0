' Declares the server-control fields and two pieces of page state for an execution details page
' that derives from PageBase. Option Strict Off applies to the whole file, so late binding and
' implicit narrowing conversions compile here without error. ASP.NET assigns each Protected
' WithEvents field the markup control whose ID matches the field name. A field renamed here
' without the same change in the markup stays Nothing at run time. The WithEvents modifier is what
' lets handlers declared with a Handles clause attach to these controls.
Option Strict Off
Partial Public Class Executions_Details
    Inherits PageBase

#Region "Private Variables"
    ''' <summary>
    ''' Created as a field initializer, so every page instance, and therefore every request, gets
    ''' its own controller. Being Private, it is reachable only from this class.
    ''' </summary>
    Private _masterConfigController As New ECRIS.Court.BusinessLogic.MasterConfigController
    ''' <summary>
    ''' Starts False on each request because a new page instance is built per request. It stays
    ''' False until code sets it. Being Protected lets the page's markup expressions read it.
    ''' </summary>
    Protected IsIDValid As Boolean = False
#End Region

    ''' <summary>
    ''' A ScriptManagerProxy only works when a ScriptManager exists higher up, on the page or its
    ''' master page.
    ''' </summary>
    Protected WithEvents ScriptManagerProxy1 As Global.System.Web.UI.ScriptManagerProxy
    ''' <summary>
    ''' A HiddenField posts its value back with the form, so the value survives postbacks and client
    ''' script can read or change it.
    ''' </summary>
    Protected WithEvents id_Suspendarea_executarii_pedepsei_sub_supraveghere As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents uxReturnBtn As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Like the field above, this value round-trips through the form on each postback.
    ''' </summary>
    Protected WithEvents id_execution As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents uxQuickRefRegistryBookValue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxQuickRefExecutionNumberValue As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' An Image control, not a Label, so server code shows state here through its image URL or
    ''' visibility rather than through text.
    ''' </summary>
    Protected WithEvents uxQuickRefExecutionIncomingIndicator As Global.System.Web.UI.WebControls.Image
    ''' <summary>
    ''' HtmlAnchor fields render as plain anchor elements, and server code can set their HRef and
    ''' inner text.
    ''' </summary>
    Protected WithEvents uxQuickRefDossierNumberValue As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents uxQuickRefPersonValue As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents uxQuickRefExecutionStageValue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxQuickRefDocumentValue As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents uxQuickRefHigherExecutionNumberValue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxQuickRefHigherExecutionReceivedDateValue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxDocumentsPageLink As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents EXPANDALL As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents A2 As Global.System.Web.UI.HtmlControls.HtmlAnchor
    ''' <summary>
    ''' HtmlInputButton raises ServerClick on the server only when a handler is attached; otherwise
    ''' clicks stay in the browser.
    ''' </summary>
    Protected WithEvents butRight1 As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents butLeft1 As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents uxButtonActionsOutgoing As Global.System.Web.UI.WebControls.Button
    Protected WithEvents uxButtonActionsIncomming As Global.System.Web.UI.WebControls.Button
    Protected WithEvents uxGeneralInfoRegistrationDateLabel As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Uses the custom date input control type, so reading or setting its value goes through that
    ''' control's own members rather than a TextBox's Text.
    ''' </summary>
    Protected WithEvents uxGeneralInfoRegistrationDate As Global._controls_wcDateInput
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxSupervisionRequestFeedbackLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxSupervisionRequestFeedback As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents uxPersonDetailsNameLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxPersonDetailsNameValue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxPersonDetailsParticipationLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxPersonDetailsParticipationValue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxPersonDetailsInfractionsLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxPersonDetailsInfractionsValue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxPersonDetailsProfessionLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxPersonDetailsProfessionValue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxPersonDetailsAddressesLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxPersonDetailsAddressesValue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxPersonDetailsIsArestedLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxPersonDetailsIsArestedValue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxPersonDetailsIsInArmyLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxPersonDetailsIsInArmyValue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxPersonDetailsAgeCommitedTheOffenceLabel As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A numeric-input text box type rather than the standard TextBox.
    ''' </summary>
    Protected WithEvents uxPersonDetailsAgeCommitedTheOffenceValue As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxGeneralInfoMinutesMinutesValue As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' In a CheckBoxList, the chosen institutions are the items whose Selected property is True, so
    ''' more than one can be chosen at once.
    ''' </summary>
    Protected WithEvents uxSendExecution_InstitutionCheckedList As Global.System.Web.UI.WebControls.CheckBoxList
    ''' <summary>
    ''' The same control type appears again for the warrant transfer. Each instance needs its own
    ''' ID, or the field mapping described at the top breaks.
    ''' </summary>
    Protected WithEvents TransferStatusExecutionSend As Global._controls_Executions_TransferStatusControl
    Protected WithEvents uxContainerForTransfers As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents uxEVDETInstitutionWarrantNotifDDL As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents uxEVDETWarantDocumentList As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents TransferStatusWarrant As Global._controls_Executions_TransferStatusControl
    Protected WithEvents uxContainerForWarrantTransfer As Global.System.Web.UI.HtmlControls.HtmlTable
    ''' <summary>
    ''' This is a CheckBox, not a RadioButton, so it and the communication-date option below are not
    ''' mutually exclusive by themselves.
    ''' </summary>
    Protected WithEvents uxGeneralInfoStartDateTypeDateOfSession As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents uxGeneralInfoDateOfSessionLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxGeneralInfoDateOfSessionValue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxGeneralInfoStartDateTypeDateOfCommunication As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents uxGeneralInfoDateOfCommunicationDateLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxGeneralInfoDateOfCommunicationDateValue As Global._controls_wcDateInput
    Protected WithEvents uxGeneralInfoAttackPeriodList As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents uxGeneralInfoResedingCommuncationDateLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxGeneralInfoResedingCommuncationDateValue As Global._controls_wcDateInput
    Protected WithEvents uxGeneralInfoProofOfNotificationDateLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxGeneralInfoProofOfNotificationDate As Global._controls_wcDateInput
    Protected WithEvents uxGeneralInfoFinalJudgmentDateLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxGeneralInfoFinalJudgmentDateValue As Global._controls_wcDateInput
    Protected WithEvents uxGeneralInfoFinalJudgmentDateOtherLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxGeneralInfoFinalJudgmentDateOtherValue As Global._controls_wcDateInput
    ''' <summary>
    ''' A DropDownList posts back only its SelectedValue, and its items must be rebound or kept in
    ''' view state to survive postbacks.
    ''' </summary>
    Protected WithEvents uxGeneralInfoFinalJudgmentTypeList As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents uxDateOfStartOfExecutionLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxDateOfStartOfExecution As Global._controls_wcDateInput
    Protected WithEvents uxClosingInfoMentionValue As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' The pardon and amnesty flags are independent check boxes, so both can be set together.
    ''' </summary>
    Protected WithEvents uxClosingInfoIsPardoned As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents uxClosingInfoIsAmnesty As Global.System.Web.UI.WebControls.CheckBox

End Class
