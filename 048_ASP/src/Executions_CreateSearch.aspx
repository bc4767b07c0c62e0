<%@ Page Language="C#" Inherits="Executions_CreateSearch" MasterPageFile="~/ClientMasterPageForExecutions.Master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="ExpandableSectionTitle" Src="~/controls/Executions/ExpandableSectionTitle.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<script type="text/javascript">
function ExecutionNumberSelectionChanged(choice, textBoxId) { document.getElementById(textBoxId).style.display = choice == '2' ? '' : 'none'; }
</script>
<asp:HiddenField ID="uxDossierid" runat="server" />
<asp:HiddenField ID="uxSearchCriteria" runat="server" />
<p><asp:Label ID="uxAlertsCountLabel" runat="server" Text="Alerte necitite:" /> <asp:HyperLink ID="uxAlertsCount" runat="server" NavigateUrl="~/Executions_Alerts.aspx" /></p>
<uc:ExpandableSectionTitle ID="uxExpandableSectionCreate" runat="server" />
<div id="shCreateSection" runat="server">
<p><asp:Label ID="uxDossierNumberLabel" runat="server" Text="Număr dosar" AssociatedControlID="uxDossierNumber" />
<asp:TextBox ID="uxDossierNumber" runat="server" /> <asp:Button ID="uxGetDossierData" runat="server" Text="Caută dosarul" /></p>
<p><asp:Label ID="uxPersonLabel" runat="server" Text="Persoana" /> <asp:DropDownList ID="uxPersonList" runat="server" /></p>
<p><asp:Label ID="uxDocumentsLabel" runat="server" Text="Hotărârea" /> <asp:DropDownList ID="uxDocumentsList" runat="server" AutoPostBack="true" /></p>
<p><asp:Label ID="uxStageLabel" runat="server" Text="Stadiul procesual" /> <asp:DropDownList ID="uxStageList" runat="server" /></p>
<p><asp:Label ID="uxExecutionNumberLabel" runat="server" Text="Număr executare" />
<asp:RadioButton ID="uxExecutionNumberAutoRadio" runat="server" GroupName="ExecutionNumber" /> <asp:Label ID="uxExecutionNumberAutoRadioLabel" runat="server" Text="automat:" />
<asp:Label ID="uxExecutionNumberAutoValueLabel" runat="server" />
<asp:RadioButton ID="uxExecutionNumberManualRadio" runat="server" GroupName="ExecutionNumber" /> <asp:Label ID="uxExecutionNumberManualRadioLabel" runat="server" Text="manual:" />
<asp:TextBox ID="uxExecutionNumberManualValueTextBox" runat="server" /></p>
<p><asp:Button ID="uxCreateButton" runat="server" Text="Creează executarea" /></p>
</div>
<uc:ExpandableSectionTitle ID="uxExpandableSectionSearch" runat="server" />
<div id="shSearchSection" runat="server">
<asp:Panel ID="SearchPanelContainer" runat="server" DefaultButton="uxSearchButton">
<p><asp:Label ID="uxSearchDossierNumberLabel" runat="server" Text="Număr dosar" /> <asp:TextBox ID="uxSearchDossierNumber" runat="server" />
<asp:Label ID="uxSearchExecutionNumberLabel" runat="server" Text="Număr executare" /> <asp:TextBox ID="uxSearchExecutionNumber" runat="server" />
<asp:Label ID="uxSearchStageListLabel" runat="server" Text="Stadiu" /> <asp:DropDownList ID="uxSearchStageList" runat="server" /></p>
<p><asp:Label ID="uxSearchPeriodCreatedLabel" runat="server" Text="Înregistrată" />
<asp:Label ID="uxSearchPeriodCreatedStartLabel" runat="server" Text="de la" /> <uc:wcDateInput ID="uxSearchPeriodCreatedStart" runat="server" />
<asp:Label ID="uxSearchPeriodCreatedEndLabel" runat="server" Text="până la" /> <uc:wcDateInput ID="uxSearchPeriodCreatedEnd" runat="server" /></p>
<p><asp:Label ID="uxSearchRegistryBookLabel" runat="server" Text="Registru" />
<asp:CheckBox ID="uxSearchRegistryBookFond" runat="server" /> <asp:Label ID="uxSearchRegistryBookFondLabel" runat="server" Text="Fond" />
<asp:CheckBox ID="uxSearchRegistryBookApel" runat="server" /> <asp:Label ID="uxSearchRegistryBookApelLabel" runat="server" Text="Apel" />
<asp:CheckBox ID="uxSearchRegistryBookRecurs" runat="server" /> <asp:Label ID="uxSearchRegistryBookRecursLabel" runat="server" Text="Recurs" /></p>
<p><asp:Button ID="uxDisplayFullListButton" runat="server" Text="Lista completă" /> <asp:Button ID="uxSearchButton" runat="server" Text="Caută" /></p>
</asp:Panel>
</div>
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" PageSize="20">
<Columns>
<asp:BoundField DataField="RegistryBookName" HeaderText="Registru" SortExpression="RegistryBookName" />
<asp:TemplateField HeaderText="Nr. executare" SortExpression="ExecutionNumber"><ItemTemplate><%# GetExecutionNumber(Eval("ExecutionNumber"), Eval("RegistrationDate")) %></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Nr. dosar" SortExpression="DossierNumarNational" />
<asp:TemplateField HeaderText="Hotărâre" />
<asp:BoundField DataField="PersonFullName" HeaderText="Persoana" SortExpression="PersonFullName" />
<asp:BoundField DataField="CommunicationDate" HeaderText="Data comunicării hotărârii" SortExpression="CommunicationDate" />
<asp:BoundField DataField="AttackStage" HeaderText="Căi de atac" SortExpression="AttackStage" />
<asp:TemplateField HeaderText="Pedeapsă finală / sancţiune" />
<asp:BoundField DataField="WayOfExecution_Name" HeaderText="Modalitate de executare" SortExpression="WayOfExecution_Name" />
<asp:BoundField DataField="DateOfPlacement" HeaderText="Data punerii în executare" SortExpression="DateOfPlacement" />
<asp:BoundField DataField="IsClosed" HeaderText="Închisă" SortExpression="IsClosed" />
<asp:TemplateField><ItemTemplate><a href='<%# (Convert.ToBoolean(Eval("IsNCPP")) ? "Executions_Details_ncpp.aspx" : "Executions_Details.aspx") + "?id_execution=" + Eval("id_execution") %>'>Detalii</a></ItemTemplate></asp:TemplateField>
</Columns>
</ecris:CourtsGridView>
<asp:PlaceHolder ID="PlaceHolder1" runat="server" />
<asp:SqlDataSource ID="SqlDataSource1" runat="server" />
</asp:Content>
