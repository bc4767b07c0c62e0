<%@ Page Language="C#" Inherits="Executions_Actions" MasterPageFile="~/ClientMasterPageForExecutions.Master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="uc" TagName="TransferStatusControl" Src="~/controls/Executions/TransferStatusControl.ascx" %>
<%@ Register TagPrefix="uc" TagName="ExecutionInfoLabelExt" Src="~/controls/Executions/ExecutionInfoLabelExt.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<uc:ExecutionInfoLabelExt ID="ExecutionInfoLabel1" runat="server" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
<Columns>
<asp:TemplateField HeaderText="Acţiunea"><ItemTemplate><asp:LinkButton ID="uxGridLink" runat="server" CommandName="incarca" Text='<%# Eval("N_ActionTypeName") %>' /><asp:HiddenField ID="uxGridCurrentObjectValue" runat="server" Value='<%# Eval("id") %>' /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="Institution_Name" HeaderText="Instanţa" />
<asp:BoundField DataField="DossierNumber" HeaderText="Dosarul" />
<asp:BoundField DataField="SolutionsNumber" HeaderText="Hotărârea" />
<asp:BoundField DataField="SolutionsDate" HeaderText="Data hotărârii" />
</Columns>
</ecris:CourtsGridView>
<div id="Institution_Data_Region" runat="server">
<p>
<asp:Label ID="uxInstitutionLBL" runat="server" Text="Instanţa" />
<asp:DropDownList ID="uxInstitutionDDL" runat="server" />
<asp:Label ID="uxDosarIDLBL" runat="server" Text="Dosarul" />
<asp:TextBox ID="uxDosarIDTXT" runat="server" />
<asp:Label ID="uxExecutionNoLBL" runat="server" Text="Nr. executare" />
<court:TextBoxForNumerics ID="uxExecutionNoTXT" runat="server" />
</p><p>
<asp:Label ID="uxNumarLBL" runat="server" Text="Nr. hotărâre" />
<asp:TextBox ID="uxNumarTXT" runat="server" />
<asp:Label ID="uxSolutionDateLBL" runat="server" Text="Data hotărârii" />
<uc:wcDateInput ID="uxSolutionDateTXT" runat="server" />
</p>
</div>
<p>
<asp:Label ID="uxSolutionInstitutionLBL" runat="server" Text="Instanţa care a dispus" />
<asp:DropDownList ID="uxSolutionInstitutionDDL" runat="server" />
<asp:Label ID="uxActionTypeLBL" runat="server" Text="Acţiunea" />
<asp:DropDownList ID="uxActionTypeDDL" runat="server" />
</p><p>
<asp:Label ID="uxTermenLBL" runat="server" Text="Termen" />
<court:TextBoxForNumerics ID="uxTermenAniTXT" runat="server" />
<court:TextBoxForNumerics ID="uxTermenLuniTXT" runat="server" />
<court:TextBoxForNumerics ID="uxTermenZileTXT" runat="server" />
<asp:Label ID="uxActionDateLBL" runat="server" Text="De la" />
<uc:wcDateInput ID="uxActionDateTXT" runat="server" />
<asp:Label ID="uxEndActionDateLBL" runat="server" Text="Până la" />
<uc:wcDateInput ID="uxEndActionDateTXT" runat="server" />
</p><p>
<asp:Label ID="uxImprisonmentLBL" runat="server" Text="Închisoare" />
<court:TextBoxForNumerics ID="uxImprisonmentAniTXT" runat="server" />
<court:TextBoxForNumerics ID="uxImprisonmentLuniTXT" runat="server" />
<court:TextBoxForNumerics ID="uxImprisonmentZileTXT" runat="server" />
<asp:Label ID="uxPenalFineLBL" runat="server" Text="Amendă" />
<court:TextBoxForNumerics ID="uxPenalFineTXT" runat="server" />
<asp:Label ID="uxCurrencyLBL" runat="server" Text="Moneda" />
<asp:DropDownList ID="uxCurrencyDDL" runat="server" />
</p><p>
<asp:Label ID="uxWarantNumberLBL" runat="server" Text="Nr. mandat" />
<asp:TextBox ID="uxWarantNumberTXT" runat="server" />
<asp:Label ID="uxPreviousSolutionLBL" runat="server" Text="Soluţia anterioară" />
<asp:TextBox ID="uxPreviousSolutionTXT" runat="server" />
<asp:Label ID="uxDeductionStartLBL" runat="server" Text="Deducere" />
<asp:TextBox ID="uxDeductionStartTXT" runat="server" />
<asp:Label ID="uxObservationsLBL" runat="server" Text="Observaţii" />
<asp:TextBox ID="uxObservationsTXT" runat="server" />
</p><p>
<asp:Button ID="uxNewBTN" runat="server" Text="Nou" />
<asp:Button ID="uxSaveBTN" runat="server" Text="Salvează" OnClientClick="SetAction(this.form,'adauga');" />
<asp:Button ID="uxModifyBTN" runat="server" Text="Modifică" OnClientClick="SetAction(this.form,'modifica');" />
<asp:Button ID="uxDeleteBTN" runat="server" Text="Şterge" OnClientClick="SetAction(this.form,'sterge');" />
<asp:Button ID="uxAcceptBtn" runat="server" Text="Acceptă" OnClientClick="SetAction(this.form,'modifica');" />
<asp:Button ID="uxRejectBtn" runat="server" Text="Respinge" OnClientClick="SetAction(this.form,'sterge');" />
<asp:Button ID="btnSendAction" runat="server" Text="Trimite la penitenciar" />
<asp:Button ID="uxReturnBtn" runat="server" Text="Înapoi" />
</p>
<uc:TransferStatusControl ID="TransferStatusControl1" runat="server" />
</asp:Content>
