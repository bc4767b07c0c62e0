<%@ Control Language="C#" Inherits="_controls_Executions_DossierObjectFrameworkContainer" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="DossierObjectFrameworkRow" Src="~/controls/Executions/DossierObjectFrameworkRow.ascx" %>
<asp:Literal ID="MessagesPlaceHolderForObjects" runat="server" />
<asp:HiddenField ID="uxDossierObjectType_ID" runat="server" />
<asp:HiddenField ID="uxExecutionParentObject_ID" runat="server" />
<div id="uxEmptyDataSourceMessage" runat="server">Selectaţi un obiect din listă.</div>
<asp:Repeater ID="RepeaterAttributeRows" runat="server">
<ItemTemplate><uc:DossierObjectFrameworkRow ID="row" runat="server" OnAssociationValueChanged="row_AssociationValueChanged" /></ItemTemplate>
</asp:Repeater>
