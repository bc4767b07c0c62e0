Option Strict On
Option Explicit On


Partial Public Class Executions_CreateSearch

    '''<summary>
    '''uxDossierid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxDossierid As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''uxSearchCriteria control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchCriteria As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''uxAlertsCountLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxAlertsCountLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxAlertsCount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxAlertsCount As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''uxExpandableSectionCreate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxExpandableSectionCreate As Global._controls_Executions_ExpandableSectionTitle

    '''<summary>
    '''uxDossierNumberLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxDossierNumberLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxDossierNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxDossierNumber As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxGetDossierData control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxGetDossierData As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''uxPersonLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxPersonLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxPersonList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxPersonList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxDocumentsLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxDocumentsLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxDocumentsList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxDocumentsList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxStageLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxStageLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxStageList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxStageList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxExecutionNumberLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxExecutionNumberLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxExecutionNumberAutoRadio control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxExecutionNumberAutoRadio As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''uxExecutionNumberAutoRadioLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxExecutionNumberAutoRadioLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxExecutionNumberAutoValueLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxExecutionNumberAutoValueLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxExecutionNumberManualRadio control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxExecutionNumberManualRadio As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''uxExecutionNumberManualRadioLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxExecutionNumberManualRadioLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxExecutionNumberManualValueTextBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxExecutionNumberManualValueTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxCreateButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxCreateButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''shCreateSection control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents shCreateSection As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''uxExpandableSectionSearch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxExpandableSectionSearch As Global._controls_Executions_ExpandableSectionTitle

    '''<summary>
    '''uxSearchDossierNumberLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchDossierNumberLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxSearchDossierNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchDossierNumber As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxSearchExecutionNumberLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchExecutionNumberLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxSearchExecutionNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchExecutionNumber As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxSearchStageListLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchStageListLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxSearchStageList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchStageList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxSearchPeriodCreatedLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchPeriodCreatedLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxSearchPeriodCreatedStartLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchPeriodCreatedStartLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxSearchPeriodCreatedStart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchPeriodCreatedStart As Global._controls_wcDateInput

    '''<summary>
    '''uxSearchPeriodCreatedEndLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchPeriodCreatedEndLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxSearchPeriodCreatedEnd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchPeriodCreatedEnd As Global._controls_wcDateInput

    '''<summary>
    '''uxSearchRegistryBookLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchRegistryBookLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxSearchRegistryBookFond control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchRegistryBookFond As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''uxSearchRegistryBookFondLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchRegistryBookFondLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxSearchRegistryBookApel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchRegistryBookApel As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''uxSearchRegistryBookApelLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchRegistryBookApelLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxSearchRegistryBookRecurs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchRegistryBookRecurs As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''uxSearchRegistryBookRecursLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchRegistryBookRecursLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxDisplayFullListButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxDisplayFullListButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''uxSearchButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''shSearchSection control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents shSearchSection As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''SearchPanelContainer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SearchPanelContainer As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''CourtsGridView1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CourtsGridView1 As Global.EcrisControl.CourtsGridView

    '''<summary>
    '''SqlDataSource1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SqlDataSource1 As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''PlaceHolder1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PlaceHolder1 As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''Master property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Public Shadows ReadOnly Property Master() As Global.ClientMasterPageForExecutions
        Get
            Return CType(MyBase.Master,Global.ClientMasterPageForExecutions)
        End Get
    End Property
End Class
