<%@ Page Language="C#" Inherits="Main" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<uc:wcMessagePlaceholder ID="messagesPlaceHolder" runat="server" />
<p><asp:Label ID="uxAlertsCountLabel" runat="server" Text="Alerte comunicări prealabile:" /> <asp:HyperLink ID="uxAlertsCount" runat="server" NavigateUrl="~/Comunicari_Alerts.aspx" /></p>
<p>Ultimul număr naţional: <asp:Literal ID="LatestDossierID" runat="server" /></p>
<p>Documente de redactat: <asp:Literal ID="ltrDocumentsToBeEdited" runat="server" />, din care cu termenul depăşit: <asp:Literal ID="ltrDocumentsDelayed" runat="server" /></p>
<h3>Ultimele dosare ale secţiei</h3>
<asp:GridView ID="GridView1" runat="server" OnRowCreated="GridView_RowCreated" />
<h3>Ultimele dosare repartizate</h3>
<asp:GridView ID="GridView2" runat="server" AutoGenerateColumns="false" OnRowCreated="GridView_RowCreated">
<Columns>
<asp:BoundField DataField="numar_national" HeaderText="Număr naţional" />
<asp:BoundField DataField="data" HeaderText="Data" />
<asp:BoundField DataField="complet" HeaderText="Complet" />
<asp:TemplateField HeaderText="Repartizat automat"><ItemTemplate><%# GetRepartizareFlag(Convert.ToBoolean(Eval("repartizat_automat"))) %></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
</asp:Content>
