' Declares the typed server-control fields for a page that shows the details of one execution
' record. The fields cover quick-reference labels and links, person details, general-information
' dates, outgoing transfer and warrant sections, and closing information. The class also holds a
' page-validity flag and a configuration controller. Every control field is declared WithEvents,
' so methods of this class can handle the control's events with Handles clauses. The class is
' Partial, so all of its declarations compile into one class that shares these fields, and it
' inherits its page-level behaviour from PageBase.
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Executions_Details_ncpp
    Inherits PageBase

    ''' <summary>
    ''' A ScriptManagerProxy only adds script or service references to a ScriptManager that must
    ''' already exist on the page or its master page, so this field cannot work without one.
    ''' </summary>
    Protected WithEvents ScriptManagerProxy1 As Global.System.Web.UI.ScriptManagerProxy
    ''' <summary>
    ''' HiddenField values are rendered into the form and posted back, so they keep their values
    ''' across postbacks without view-state code in this class.
    ''' </summary>
    Protected WithEvents id_Suspendarea_executarii_pedepsei_sub_supraveghere As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents uxReturnBtn As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Like the hidden field above, this value round-trips with each postback, so code can read it
    ''' back on later requests to the same page.
    ''' </summary>
    Protected WithEvents id_execution As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents uxQuickRefRegistryBookValue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxQuickRefExecutionNumberValue As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' This is an Image rather than a Label, so the incoming state is shown by setting the picture
    ''' rather than text.
    ''' </summary>
    Protected WithEvents uxQuickRefExecutionIncomingIndicator As Global.System.Web.UI.WebControls.Image
    ''' <summary>
    ''' These quick-reference values are HtmlAnchor controls, so code can set both the visible text
    ''' and the link target for each one.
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
    Protected WithEvents butRight1 As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents butLeft1 As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents uxButtonActionsOutgoing As Global.System.Web.UI.WebControls.Button
    Protected WithEvents uxButtonActionsIncomming As Global.System.Web.UI.WebControls.Button
    Protected WithEvents uxGeneralInfoRegistrationDateLabel As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' This custom date-input type is shared by every date field declared below, so a change to
    ''' that control affects all of them.
    ''' </summary>
    Protected WithEvents uxGeneralInfoRegistrationDate As _controls_wcDateInput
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
    ''' This field uses a numeric-only textbox from the court controls library instead of a plain
    ''' TextBox, unlike the free-text minutes field that follows.
    ''' </summary>
    Protected WithEvents uxPersonDetailsAgeCommitedTheOffenceValue As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxGeneralInfoMinutesMinutesValue As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' A CheckBoxList allows several institutions to be selected at once, and the choices are read
    ''' from each item's Selected flag.
    ''' </summary>
    Protected WithEvents uxSendExecution_InstitutionCheckedList As Global.System.Web.UI.WebControls.CheckBoxList
    ''' <summary>
    ''' The same transfer-status control type is used again for the warrant section, and each
    ''' instance keeps its own state. Each instance sits next to its own HtmlTable container.
    ''' </summary>
    Protected WithEvents TransferStatusExecutionSend As _controls_Executions_TransferStatusControl
    Protected WithEvents uxContainerForTransfers As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents uxEVDETInstitutionWarrantNotifDDL As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents uxEVDETWarantDocumentList As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents TransferStatusWarrant As _controls_Executions_TransferStatusControl
    Protected WithEvents uxContainerForWarrantTransfer As Global.System.Web.UI.HtmlControls.HtmlTable
    ''' <summary>
    ''' These two start-date options are separate CheckBox controls rather than RadioButtons, so the
    ''' browser does not limit the user to one of them.
    ''' </summary>
    Protected WithEvents uxGeneralInfoStartDateTypeDateOfSession As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents uxGeneralInfoDateOfSessionLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxGeneralInfoDateOfSessionValue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxGeneralInfoStartDateTypeDateOfCommunication As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents uxGeneralInfoDateOfCommunicationDateLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxGeneralInfoDateOfCommunicationDateValue As _controls_wcDateInput
    Protected WithEvents uxGeneralInfoAttackPeriodList As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents uxGeneralInfoResedingCommuncationDateLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxGeneralInfoResedingCommuncationDateValue As _controls_wcDateInput
    Protected WithEvents uxGeneralInfoProofOfNotificationDateLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxGeneralInfoProofOfNotificationDate As _controls_wcDateInput
    Protected WithEvents uxGeneralInfoFinalJudgmentDateLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxGeneralInfoFinalJudgmentDateValue As _controls_wcDateInput
    Protected WithEvents uxGeneralInfoFinalJudgmentDateOtherLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxGeneralInfoFinalJudgmentDateOtherValue As _controls_wcDateInput
    Protected WithEvents uxGeneralInfoFinalJudgmentTypeList As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents uxDateOfStartOfExecutionLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxDateOfStartOfExecution As _controls_wcDateInput
    Protected WithEvents uxClosingInfoMentionValue As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' A plain CheckBox, whose Checked value is posted back with the form like the other inputs.
    ''' </summary>
    Protected WithEvents uxClosingInfoIsPardoned As Global.System.Web.UI.WebControls.CheckBox

    ''' <summary>
    ''' ASP.NET builds a new page instance for each request, so this flag starts as False on every
    ''' request until code in the class sets it.
    ''' </summary>
    Protected IsIDValid As Boolean = False         ' determina daca pagina este creata cu un ID valid
    ''' <summary>
    ''' The controller is created when the page instance is constructed, so each request gets its
    ''' own instance. ReadOnly stops the reference from being replaced but still allows calls on the
    ''' object.
    ''' </summary>
    Protected ReadOnly _masterConfigController As MasterConfigController = New MasterConfigController()

End Class
