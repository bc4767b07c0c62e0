<%@ Page Language="C#" Inherits="Executions_Details" MasterPageFile="~/ClientMasterPageForExecutions.Master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="uc" TagName="TransferStatusControl" Src="~/controls/Executions/TransferStatusControl.ascx" %>
<%@ Register TagPrefix="uc" TagName="DossierObjectFrameworkContainer" Src="~/controls/Executions/DossierObjectFrameworkContainer.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcSolutionDropDownList" Src="~/controls/wcSolutionDropDownList.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<script type="text/javascript">
function ExclusiveCheckBoxes(checkedId, otherId) { if (document.getElementById(checkedId).checked) document.getElementById(otherId).checked = false; }
function EnableDisableControl(id, disabled) { var c = document.getElementById(id); if (c) c.disabled = disabled; }
function DisplaySelectConditionalSimple(id, region) { region.style.display = document.getElementById(id).value == '' ? 'none' : 'block'; }
function DisplaySelectConditional(id, value, region, control) { region.style.display = document.getElementById(id).value == value ? 'block' : 'none'; }
function DisplaySelectConditionalNoValue(id, region, control) { region.style.display = document.getElementById(id).value > 0 ? 'block' : 'none'; }
</script>
<asp:ScriptManagerProxy ID="ScriptManagerProxy1" runat="server" />
<asp:HiddenField ID="id_execution" runat="server" />
<asp:HiddenField ID="id_Suspendarea_executarii_pedepsei_sub_supraveghere" runat="server" />
<table><tr><td>
<asp:Label ID="uxQuickRefRegistryBookValue" runat="server" />
<asp:Label ID="uxQuickRefExecutionNumberValue" runat="server" />
<asp:Image ID="uxQuickRefExecutionIncomingIndicator" runat="server" ImageUrl="~/imagesNEW/Incoming_small.gif" Visible="false" ToolTip="Primită" />
</td><td>Dosar:
<a id="uxQuickRefDossierNumberValue" runat="server"></a>
</td><td>Persoana:
<a id="uxQuickRefPersonValue" runat="server"></a>
</td><td>
<asp:Label ID="uxQuickRefExecutionStageValue" runat="server" />
</td><td>
<a id="uxQuickRefDocumentValue" runat="server"></a>
</td><td>Nr. executare instanţa superioară:
<asp:Label ID="uxQuickRefHigherExecutionNumberValue" runat="server" />
primită la
<asp:Label ID="uxQuickRefHigherExecutionReceivedDateValue" runat="server" />
</td></tr></table>
<p>
<asp:HyperLink ID="uxDocumentsPageLink" runat="server" Text="Documente" />
<asp:Button ID="uxReturnBtn" runat="server" Text="Înapoi" OnClientClick="history.back(); return false;" />
<a id="EXPANDALL" runat="server"></a>
<a id="A2" runat="server"></a>
<input type="button" id="butRight1" runat="server" value="Date generale" />
<input type="button" id="butLeft1" runat="server" value="Încadrare şi pedepse" />
<asp:Button ID="uxButtonActionsOutgoing" runat="server" Text="Acţiuni trimise" />
<asp:Button ID="uxButtonActionsIncomming" runat="server" Text="Acţiuni primite" />
</p>
<div id="divGeneral" runat="server">
<h3>Persoana</h3>
<p>
<asp:Label ID="uxPersonDetailsNameLabel" runat="server" Text="Nume:" />
<asp:Label ID="uxPersonDetailsNameValue" runat="server" />
<asp:Label ID="uxPersonDetailsParticipationLabel" runat="server" Text="Participaţie:" />
<asp:Label ID="uxPersonDetailsParticipationValue" runat="server" />
<asp:Label ID="uxPersonDetailsInfractionsLabel" runat="server" Text="Infracţiuni:" />
<asp:Label ID="uxPersonDetailsInfractionsValue" runat="server" />
<asp:Label ID="uxPersonDetailsProfessionLabel" runat="server" Text="Profesia:" />
<asp:Label ID="uxPersonDetailsProfessionValue" runat="server" />
</p><p>
<asp:Label ID="uxPersonDetailsAddressesLabel" runat="server" Text="Adrese:" />
<asp:Label ID="uxPersonDetailsAddressesValue" runat="server" />
<asp:Label ID="uxPersonDetailsIsArestedLabel" runat="server" Text="Arestat:" />
<asp:Label ID="uxPersonDetailsIsArestedValue" runat="server" />
<asp:Label ID="uxPersonDetailsIsInArmyLabel" runat="server" Text="În armată:" />
<asp:Label ID="uxPersonDetailsIsInArmyValue" runat="server" />
<asp:Label ID="uxPersonDetailsAgeCommitedTheOffenceLabel" runat="server" Text="Vârsta la săvârşirea faptei:" />
<court:TextBoxForNumerics ID="uxPersonDetailsAgeCommitedTheOffenceValue" runat="server" />
</p>
<h3>Informaţii generale</h3>
<p>
<asp:Label ID="uxGeneralInfoRegistrationDateLabel" runat="server" Text="Data înregistrării" />
<uc:wcDateInput ID="uxGeneralInfoRegistrationDate" runat="server" />
<asp:Label ID="Label1" runat="server" Text="Minută" />
<asp:TextBox ID="uxGeneralInfoMinutesMinutesValue" runat="server" TextMode="MultiLine" />
</p><p>Termenul de atac curge de la:
<asp:CheckBox ID="uxGeneralInfoStartDateTypeDateOfSession" runat="server" />
<asp:Label ID="uxGeneralInfoDateOfSessionLabel" runat="server" Text="data pronunţării" />
<asp:Label ID="uxGeneralInfoDateOfSessionValue" runat="server" />
<asp:CheckBox ID="uxGeneralInfoStartDateTypeDateOfCommunication" runat="server" />
<asp:Label ID="uxGeneralInfoDateOfCommunicationDateLabel" runat="server" Text="data comunicării" />
<span id="DateOfCommunicationPlaceHolder">
<uc:wcDateInput ID="uxGeneralInfoDateOfCommunicationDateValue" runat="server" />
</span>
<asp:DropDownList ID="uxGeneralInfoAttackPeriodList" runat="server" />
</p><p>
<asp:Label ID="uxGeneralInfoResedingCommuncationDateLabel" runat="server" Text="Data retrimiterii" />
<uc:wcDateInput ID="uxGeneralInfoResedingCommuncationDateValue" runat="server" />
<asp:Label ID="uxGeneralInfoProofOfNotificationDateLabel" runat="server" Text="Data dovezii de comunicare" />
<uc:wcDateInput ID="uxGeneralInfoProofOfNotificationDate" runat="server" />
</p><p>
<asp:Label ID="uxGeneralInfoFinalJudgmentDateLabel" runat="server" Text="Data rămânerii definitive" />
<uc:wcDateInput ID="uxGeneralInfoFinalJudgmentDateValue" runat="server" />
<asp:Label ID="uxGeneralInfoFinalJudgmentDateOtherLabel" runat="server" Text="Data rămânerii definitive (alte părţi)" />
<uc:wcDateInput ID="uxGeneralInfoFinalJudgmentDateOtherValue" runat="server" />
<asp:DropDownList ID="uxGeneralInfoFinalJudgmentTypeList" runat="server" />
</p>
<h3>Confirmarea începerii executării</h3>
<p>
<asp:Label ID="uxConvictionConfirmation_DateOfReceivingLabel" runat="server" Text="Data primirii" />
<uc:wcDateInput ID="uxConvictionConfirmation_DateOfReceiving" runat="server" />
<asp:TextBox ID="uxConvictionConfirmation_DocumentNumber" runat="server" />
<asp:DropDownList ID="uxConvictionConfirmation_Institution" runat="server" />
<asp:Label ID="uxDateOfStartOfExecutionLabel" runat="server" Text="Data începerii executării" />
<uc:wcDateInput ID="uxDateOfStartOfExecution" runat="server" />
</p>
<h3>Închidere</h3>
<p>
<asp:TextBox ID="uxClosingInfoMentionValue" runat="server" />
<asp:CheckBox ID="uxClosingInfoIsAmnesty" runat="server" Text="Amnistie" />
<asp:CheckBox ID="uxClosingInfoIsPardoned" runat="server" Text="Graţiere" />
<asp:DropDownList ID="uxClosingInfoResponsibleJudecatorList" runat="server" />
<asp:CheckBox ID="uxClosingInfoIsClosedValue" runat="server" Text="Închisă" />
<asp:TextBox ID="uxClosingInfoClosingCommentsValue" runat="server" />
</p>
<table id="uxSupervisionRequestFeedback" runat="server">
<tr><td>
<asp:Label ID="uxSupervisionRequestFeedbackLabel" runat="server" />
</td></tr>
</table>
<table id="uxContainerForTransfers" runat="server">
<tr><td>Trimite executarea instanţelor:
<asp:CheckBoxList ID="uxSendExecution_InstitutionCheckedList" runat="server" />
<uc:TransferStatusControl ID="TransferStatusExecutionSend" runat="server" />
</td></tr>
</table>
<table id="uxContainerForWarrantTransfer" runat="server">
<tr><td>Mandat către penitenciar:
<asp:DropDownList ID="uxEVDETInstitutionWarrantNotifDDL" runat="server" />
<asp:DropDownList ID="uxEVDETWarantDocumentList" runat="server" />
<uc:TransferStatusControl ID="TransferStatusWarrant" runat="server" />
</td></tr>
</table>
</div>
<div id="divDetalii" runat="server">
<h3>Încadrare juridică</h3>
<asp:UpdateProgress ID="UpdateProgress1" runat="server"><ProgressTemplate>Se încarcă...</ProgressTemplate></asp:UpdateProgress>
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<ecris:CourtsGridView ID="uxJFDossierObjectsGrid" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateField HeaderText="Obiect"><ItemTemplate><asp:LinkButton ID="uxJFDossierObjectsGridLinkButton" runat="server" CommandName="fsselect" Text='<%# Eval("ObjectTypeName") %>' /><asp:HiddenField ID="uxJFDossierObjectsGridID" runat="server" Value='<%# Eval("object_id") %>' /><asp:HiddenField ID="uxJFDossierObjectsGridSimpleName" runat="server" Value='<%# Eval("ObjectTypeName") %>' /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="ObjectExtraInfo" HeaderText="Detalii" />
<asp:CheckBoxField DataField="IsMainDossierObject" HeaderText="Principal" />
<asp:CheckBoxField DataField="IsClosed" HeaderText="Închis" />
</Columns>
</ecris:CourtsGridView>
</ContentTemplate></asp:UpdatePanel>
<div id="shJFObjectFramework" runat="server">
<asp:UpdatePanel ID="upJFOFD" runat="server"><ContentTemplate>
<uc:DossierObjectFrameworkContainer ID="uxJFObjectFrameworkDetails" runat="server" />
</ContentTemplate></asp:UpdatePanel>
<asp:UpdatePanel ID="upJFOSolution" runat="server"><ContentTemplate>
<p>Soluţia:
<uc:wcSolutionDropDownList ID="uxJFObjectSolutionTypesList_Value" runat="server" />
<asp:TextBox ID="uxJFObjectSolutionTypeFreeTxt_Value" runat="server" />
</p><p>Modificări:
<asp:TextBox ID="uxJFObjectChangeCommentsTxt" runat="server" />
</p>
</ContentTemplate></asp:UpdatePanel>
<p>Închisoare:
<court:TextBoxForNumerics ID="uxJFObjectPunishmentPrisonYears" runat="server" />
ani
<court:TextBoxForNumerics ID="uxJFObjectPunishmentPrisonMonths" runat="server" />
luni
<court:TextBoxForNumerics ID="uxJFObjectPunishmentPrisonDays" runat="server" />
zile</p>
<p>
<asp:Label ID="uxJFObjectPunishmentMoneyAmmountLabel" runat="server" Text="Amendă:" />
<court:TextBoxForNumerics ID="uxJFObjectPunishmentMoneyAmmount" runat="server" />
<asp:DropDownList ID="uxJFObjectPunishmentMoneyCurrency" runat="server" />
</p>
<p>Amendă administrativă:
<court:TextBoxForNumerics ID="uxJFObjectPunishmentAdminFineAmmount" runat="server" />
<asp:DropDownList ID="uxJFObjectPunishmentAdminFineCurrency" runat="server" />
</p>
<p>
<asp:Button ID="uxJFSaveObjectDetailsButton" runat="server" Text="Salvează obiectul" />
<asp:Button ID="uxJFMergingButton" runat="server" Text="Contopire" />
</p>
</div>
<h3>Pedepse</h3>
<div id="uxJFPunishmentResultMerged" runat="server">
<asp:Literal ID="uxJFPunishmentResultMergedValue" runat="server" />
<asp:Literal ID="uxJFPunishmentResultMergedFineValue" runat="server" />
</div>
<div id="uxJFPunishmentResultSpor" runat="server">
<p>Spor:
<court:TextBoxForNumerics ID="uxJFPunishmentResultSporValueYears" runat="server" />
<court:TextBoxForNumerics ID="uxJFPunishmentResultSporValueMonths" runat="server" />
<court:TextBoxForNumerics ID="uxJFPunishmentResultSporValueDays" runat="server" />
<court:TextBoxForNumerics ID="uxJFPunishmentResultSporFineValue" runat="server" />
<asp:DropDownList ID="uxJFPunishmentResultSporFineCurrency" runat="server" />
</p>
</div>
<p>Deducere:
<court:TextBoxForNumerics ID="uxJFPunishmentResultDeductionValueYears" runat="server" />
<court:TextBoxForNumerics ID="uxJFPunishmentResultDeductionValueMonths" runat="server" />
<court:TextBoxForNumerics ID="uxJFPunishmentResultDeductionValueDays" runat="server" />
<court:TextBoxForNumerics ID="uxJFPunishmentResultDeductionFineValue" runat="server" />
<asp:DropDownList ID="uxJFPunishmentResultDeductionFineCurrency" runat="server" />
</p><p>Pedeapsa în această etapă:
<court:TextBoxForNumerics ID="uxJFPunishmentResultThisStageValueYears" runat="server" />
<court:TextBoxForNumerics ID="uxJFPunishmentResultThisStageValueMonths" runat="server" />
<court:TextBoxForNumerics ID="uxJFPunishmentResultThisStageValueDays" runat="server" />
<court:TextBoxForNumerics ID="uxJFPunishmentResultThisStageFineValue" runat="server" />
<asp:DropDownList ID="uxJFPunishmentResultThisStageFineCurrency" runat="server" />
</p><p>Pedeapsa finală:
<court:TextBoxForNumerics ID="uxJFPunishmentResultFinalValueYears" runat="server" />
ani
<court:TextBoxForNumerics ID="uxJFPunishmentResultFinalValueMonths" runat="server" />
luni
<court:TextBoxForNumerics ID="uxJFPunishmentResultFinalValueDays" runat="server" />
zile, amenda
<court:TextBoxForNumerics ID="uxJFPunishmentResultFinalFineValue" runat="server" />
<asp:DropDownList ID="uxJFPunishmentResultFinalFineCurrency" runat="server" />
<asp:Button ID="uxJFPunishmentCalculateFinalButton" runat="server" Text="Calculează" />
</p>
<p>
<asp:Label ID="lblConvictionMainPunish_WayOfExecutionList" runat="server" Text="Modalitatea de executare:" />
<asp:DropDownList ID="uxConvictionMainPunish_WayOfExecutionList" runat="server"><asp:ListItem Value="0" Text="-- Alegeţi din listă --" /></asp:DropDownList>
</p>
<table>
<tr id="Supervision_Authority_Region" runat="server"><td>
Organ de supraveghere:
<asp:DropDownList ID="uxConvictionMainPunish_SupervisionAuthorityList" runat="server" />
</td></tr>
<tr id="Obligations_Region" runat="server"><td>
Obligaţii:
<court:ListBoxExt ID="uxConvictionMainPunish_ObligationsList" runat="server" SelectionMode="Multiple" />
</td></tr>
</table>
<p>
<asp:Label ID="uxConvictionMainPunish_DateStartOfSupervisionLabel" runat="server" Text="Data începerii supravegherii" />
<uc:wcDateInput ID="uxConvictionMainPunish_DateStartOfSupervision" runat="server" />
<asp:Label ID="uxConvictionMainPunish_DateEndOfSupervisionLabel" runat="server" Text="Data încheierii supravegherii" />
<uc:wcDateInput ID="uxConvictionMainPunish_DateEndOfSupervision" runat="server" />
</p><p>Termen de încercare:
<court:TextBoxForNumerics ID="uxConvictionMainPunish_PeriodOfAttemp_Years" runat="server" />
<court:TextBoxForNumerics ID="uxConvictionMainPunish_PeriodOfAttemp_Months" runat="server" />
<court:TextBoxForNumerics ID="uxConvictionMainPunish_PeriodOfAttemp_Days" runat="server" />
</p><p>Locul de muncă:
<asp:TextBox ID="uxConvictionMainPunish_PlaceOfWork" runat="server" />
Centrul de reeducare:
<asp:DropDownList ID="uxConvictionMainPunish_ReeducationCenters" runat="server" />
</p><p>Măsuri şi obligaţii conexe:
<court:ListBoxExt ID="uxConvictionMainPunish_RelatedMeasuresAndObligationsList" runat="server" SelectionMode="Multiple" />
</p><p>Măsuri privind starea de arest:
<asp:DropDownList ID="uxConvictionMainPunish_MeasuresAboutTheArestState" runat="server" />
</p><p>
<asp:Label ID="uxConvictionMainPunish_ProbationService_Label" runat="server" Text="Serviciul de probaţiune" />
<asp:DropDownList ID="uxConvictionMainPunish_ProbationService" runat="server" />
<uc:TransferStatusControl ID="TransferStatusControl1" runat="server" />
</p>
<h3>Pedepse complementare, accesorii şi măsuri</h3>
<p>Pedepse complementare:
<court:ListBoxExt ID="uxConvictionSecondPunish_ComplimentaryPunishments" runat="server" SelectionMode="Multiple" />
</p><p>Pedepse accesorii:
<court:ListBoxExt ID="uxConvictionSecondPunish_ParallerPunishments" runat="server" SelectionMode="Multiple" />
</p><p>Măsuri educative:
<asp:DropDownList ID="uxConvictionSecondPunish_EducativeMeasures" runat="server" />
</p><p>Măsuri de siguranţă:
<court:ListBoxExt ID="uxConvictionSecondPunish_SafetyMeasures" runat="server" SelectionMode="Multiple" />
<asp:DropDownList ID="uxConvictionSecondPunish_SafetyMeasuresAction" runat="server" />
</p>
<h3>Despăgubiri şi cheltuieli</h3>
<p>
<court:TextBoxForNumerics ID="uxConvictionFines_AmendsToPay" runat="server" />
<asp:DropDownList ID="uxConvictionFines_AmendsToPayCurrency" runat="server" />
</p><p>
<court:TextBoxForNumerics ID="uxConvictionFines_AmendsToRecieve" runat="server" />
<asp:DropDownList ID="uxConvictionFines_AmendsToRecieveCurrency" runat="server" />
</p><p>
<court:TextBoxForNumerics ID="uxConvictionFines_AmendsForTheState" runat="server" />
<asp:DropDownList ID="uxConvictionFines_AmendsForTheStateCurrency" runat="server" />
</p><p>
<court:TextBoxForNumerics ID="uxConvictionFines_LowerFees" runat="server" />
<asp:DropDownList ID="uxConvictionFines_LowerFeesCurrency" runat="server" />
</p>
<table>
<tr id="LowerFees_Region" runat="server"><td>
<asp:CheckBox ID="uxConvictionFines_LowerFeesPayableByDefendant" runat="server" Text="plătite de inculpat" />
<asp:CheckBox ID="uxConvictionFines_LowerFeesPayableByTheState" runat="server" Text="plătite de stat" />
</td></tr>
</table>
<p>
<asp:TextBox ID="uxConvictionFines_AnulareActe" runat="server" />
</p><p>Cheltuieli judiciare:
<court:TextBoxForNumerics ID="uxConvictionFines_JudicialExpencies" runat="server" />
<asp:DropDownList ID="uxConvictionFines_JudicialExpenciesCurrency" runat="server" />
</p>
</div>
<p>
<asp:Button ID="uxButtonModify" runat="server" Text="Salvează" OnClientClick="SetAction(this.form,'modifica');" />
<asp:Button ID="uxButtonDelete" runat="server" Text="Şterge" OnClientClick="SetAction(this.form,'sterge');" />
</p>
</asp:Content>
