' Code-behind for an ASP.NET page that shows one execution record. Its form covers punishments,
' fines, fees and transfer notifications. On every request OnLoad runs the base load and then
' InitPage, which configures the transfer buttons, builds the ExecutionsUtils helper, sets the
' titles and checks the execution ID. Only on the first request does it attach the client-side
' checkbox scripts and load data. After that, each request recomputes which sections show from the
' selected way of execution, shows the lawyer-fees row only when a fee is entered, and picks the
' general or details tab from view state.
Imports ECRIS.Court.Entities.SueCriminala
Imports ECRIS.Court.Entities.Executions
Imports ECRIS.Court.BusinessLogic

Imports ECRIS.Court.Entities
Imports ECRIS.Court.BusinessLogic.Interfaces
Imports VelraNex.Ecris.Dean.Helpers

Partial Public Class Executions_Details_ncpp
    Inherits PageBase

    ''' <summary>
    ''' Page controls declared WithEvents, so Handles clauses can bind to them; the page framework
    ''' assigns each one from the markup element with the matching ID.
    ''' </summary>
    Protected WithEvents uxConvictionMainPunish_DateEndOfSupervisionLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxConvictionMainPunish_DateEndOfSupervision As Global._controls_wcDateInput
    Protected WithEvents phOldStuff As Global.System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents upPunishmentIndividualisation As Global.System.Web.UI.UpdatePanel
    Protected WithEvents uxConvictionSecondPunish_ComplimentaryPunishments As Global.ECRIS.Court.Controls.ListBoxExt
    Protected WithEvents lblComplementaryPunishmentDetails As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtComplementaryPunishmentDetails As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblComplementaryPunishmentPeriod As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtComplementaryPunishmentYears As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents txtComplementaryPunishmentMonths As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents txtComplementaryPunishmentDays As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxConvictionSecondPunish_ParallerPunishments As Global.ECRIS.Court.Controls.ListBoxExt
    Protected WithEvents lblParallerPunishmentsDetails As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtParallerPunishmentsDetails As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents uxConvictionSecondPunish_EducativeMeasures As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents pheee As Global.System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents uxConvictionSecondPunish_SafetyMeasures As Global.ECRIS.Court.Controls.ListBoxExt
    Protected WithEvents lblSafetyMeasuresDetails As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtSafetyMeasuresDetails As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSuppressedSafetyMeasures As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtSuppressedSafetyMeasuresAmount As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSuppressedSafetyMeasuresPossessions As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSafetyMeasuresModifications As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtSafetyMeasuresModifications As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAmendsToPay As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxConvictionFines_AmendsToPay As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxConvictionFines_AmendsToPayCurrency As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtAmendsToPayDetails As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAmendsToRecieve As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxConvictionFines_AmendsToRecieve As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxConvictionFines_AmendsToRecieveCurrency As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtAmendsToRecieveDetails As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAmendsForTheState As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxConvictionFines_AmendsForTheState As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxConvictionFines_AmendsForTheStateCurrency As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtAmendsForTheStateDetails As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblLawyerFees As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxConvictionFines_LowerFees As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxConvictionFines_LowerFeesCurrency As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtLawyerFeesDetails As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents uxConvictionFines_LowerFeesPayableByDefendant As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents uxConvictionFines_LowerFeesPayableByTheState As Global.System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' Table row holding the lawyer-fee payer checkboxes. OnLoad sets its CSS display on every
    ''' request from whether the fee amount box has text.
    ''' </summary>
    Protected WithEvents LowerFees_Region As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents lblAnulareActe As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxConvictionFines_AnulareActe As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblReturningPossessions As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtReturningPossessions As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPassPossessionToStateProperty As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlPassPossessionToStateProperty As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents uxConvictionFines_JudicialExpencies As Global.ECRIS.Court.Controls.TextBoxForNumerics
    Protected WithEvents uxConvictionFines_JudicialExpenciesCurrency As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblJudicialExpenciesDetails As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtJudicialExpenciesDetails As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblJudicialExpenciesSituation As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlJudicialExpenciesSituation As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Details panel; ApplyTabVisibility shows either this panel or the general one, never both.
    ''' </summary>
    Protected WithEvents divDetalii As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents uxButtonModify As Global.System.Web.UI.WebControls.Button
    Protected WithEvents uxButtonDelete As Global.System.Web.UI.WebControls.Button

    ''' <summary>
    ''' Any exception from the base load is caught and sent to IndexRedirect instead of propagating,
    ''' so a base-load failure does not surface as an error page from this method.
    ''' </summary>
    Protected Overloads Overrides Sub OnLoad(ByVal e As EventArgs)
        Try
            MyBase.OnLoad(e)
        Catch ex As Exception
            IndexRedirect()
        End Try
        InitPage()
        If Master.ScriptManager.IsInAsyncPostBack Then
        End If
        ' Client script attributes and loaded data persist in view state across postbacks, so they
        ' are set only on the first request; rerunning InitData on a postback would overwrite what
        ' the user posted.
        If Not IsPostBack Then
            InitControls()
            InitData()
        End If

        ' set visibility for different sections
        Dim selectedVal As Integer
        ' Section visibility is re-evaluated on every request, so it follows the current dropdown
        ' selection after postbacks. A selected value of "3" calls SetSectionsVisibility(3); any
        ' value not greater than zero falls to the branch that passes 0.
        If uxConvictionMainPunish_WayOfExecutionList.SelectedValue > 0 Then
            selectedVal = CType(uxConvictionMainPunish_WayOfExecutionList.SelectedValue, Integer)
            SetSectionsVisibility(selectedVal)
            uxConvictionMainPunish_WayOfExecutionList.SelectedValue = CStr(selectedVal)
        Else
            selectedVal = 0
            SetSectionsVisibility(selectedVal)
        End If

        ' Hiding the row through CSS instead of the Visible property still renders it and its
        ' checkboxes in the page. An empty fee box gives display none; any text gives display
        ' block.
        If Utilities.HasValue(uxConvictionFines_LowerFees.Text) Then
            LowerFees_Region.Style.Add("display", "block")
        Else
            LowerFees_Region.Style.Add("display", "none")
        End If
        ' The quick-reference execution number is forced to display on every request, whatever
        ' styles were set earlier.
        uxQuickRefExecutionNumberValue.Style.Add("display", "block")
        ' Tab choice runs last, after the sections have been set up.
        ApplyTabVisibility()
    End Sub

    ''' <summary>
    ''' The tab key in view state selects the panel: a missing value or "G" shows the general panel,
    ''' and any other value shows the details panel.
    ''' </summary>
    Private Sub ApplyTabVisibility()
        If Me.ViewState("tab") Is Nothing OrElse Me.ViewState("tab") = "G" Then
            divGeneral.Visible = True
            divDetalii.Visible = False
        Else
            divGeneral.Visible = False
            divDetalii.Visible = True
        End If
    End Sub

    'The initialization of the controls is done once
    Protected Sub InitControls()
        ' Each start-date checkbox calls ExclusiveCheckBoxes with its own client ID first and the
        ' other's second, making the pair mutually exclusive in the browser. The
        ' communication-date box passes false to EnableDisableControl for
        ' 'DateOfCommunicationPlaceHolder', while the session-date box passes true. ClientID is
        ' used so the script targets the rendered element IDs.
        uxGeneralInfoStartDateTypeDateOfCommunication.Attributes.Add("OnClick", "javascript:ExclusiveCheckBoxes('" + uxGeneralInfoStartDateTypeDateOfCommunication.ClientID + "','" + uxGeneralInfoStartDateTypeDateOfSession.ClientID + "'); EnableDisableControl('DateOfCommunicationPlaceHolder',false);")
        uxGeneralInfoStartDateTypeDateOfSession.Attributes.Add("OnClick", "javascript:ExclusiveCheckBoxes('" + uxGeneralInfoStartDateTypeDateOfSession.ClientID + "','" + uxGeneralInfoStartDateTypeDateOfCommunication.ClientID + "'); EnableDisableControl('DateOfCommunicationPlaceHolder',true);")

        ' The same exclusive pairing applies to the two fee-payer checkboxes, so at most one of
        ' them stays checked on the client.
        uxConvictionFines_LowerFeesPayableByDefendant.Attributes.Add("OnClick", "javascript:ExclusiveCheckBoxes('" + _
     uxConvictionFines_LowerFeesPayableByDefendant.ClientID + "','" + _
     uxConvictionFines_LowerFeesPayableByTheState.ClientID + "');")

        uxConvictionFines_LowerFeesPayableByTheState.Attributes.Add("OnClick", "javascript:ExclusiveCheckBoxes('" + _
     uxConvictionFines_LowerFeesPayableByTheState.ClientID + "','" + _
     uxConvictionFines_LowerFeesPayableByDefendant.ClientID + "');")

    End Sub

    ''' <summary>
    ''' Runs on every request before the first-load branch, so the transfer controls' settings and
    ''' the utils helper are rebuilt on postbacks too. The three transfer controls each get a
    ''' notification type, a button label and a width as a percentage of their container.
    ''' </summary>
    Protected Sub InitPage()
        TransferStatusControl1.NotificationType = NotificationTypes.SupervisionRequest
        TransferStatusControl1._ButtonText = Resources.GlobalResources.Request_for_Supervision
        TransferStatusControl1._ButtonWidth = New Unit(60, UnitType.Percentage)

        TransferStatusExecutionSend.NotificationType = NotificationTypes.ExecutionNotification
        TransferStatusExecutionSend._ButtonText = "Trimite poziţie de executare"
        TransferStatusExecutionSend._ButtonWidth = New Unit(100, UnitType.Percentage)

        TransferStatusWarrant.NotificationType = NotificationTypes.WarrantTransfer
        TransferStatusWarrant._ButtonText = "Trimite mandatul"
        TransferStatusWarrant._ButtonWidth = New Unit(100, UnitType.Percentage)

        MaintainScrollPositionOnPostBack = True
        ' Creates a fresh helper bound to this page instance on each request.
        utils = New ExecutionsUtils(Me)

        InitSectionExpandCollapseObjects()

        ' The same local resource string supplies both the page heading and the browser title.
        SetPageTitle(Me.GetLocalResourceObject("PageTitle_Text").ToString())
        SetBrowserTitle(Me.GetLocalResourceObject("PageTitle_Text").ToString())

        ' Check if the ExecutionID is valid
        CheckExecutionIDExistance()
    End Sub

    Private Sub InitSectionExpandCollapseObjects()
    End Sub

    ''' <summary>
    ''' Typed view of the request's profile; the CType cast throws if Context.Profile is of another
    ''' type.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    ''' <summary>
    ''' Typed view of the running application object, cast to the site's global_asax class.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
    ''' <summary>
    ''' Shadows the base Master property with the execution-specific master type, so code such as
    ''' OnLoad can reach Master.ScriptManager without casting.
    ''' </summary>
    Public Shadows ReadOnly Property Master() As ClientMasterPageForExecutions
        Get
            Return CType(MyBase.Master, ClientMasterPageForExecutions)
        End Get
    End Property


End Class
