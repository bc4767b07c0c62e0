<%@ Page Language="C#" Inherits="AdminLogOfSecondaryObjectDeletions" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Ştergeri de obiecte secundare</title></head>
<body>
<form id="formRunatServer" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<p>De la data: <uc:wcDateInput ID="WcDataFrom" runat="server" /> Până la data: <uc:wcDateInput ID="WcDataTo" runat="server" />
<court:CourtButton ID="btnFilter" runat="server" Text="Filtrează" /></p>
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" OnPageIndexChanging="CourtsGridView1_PageIndexChanging" OnSorting="CourtsGridView1_Sorting">
<Columns>
<asp:BoundField DataField="numar_national" HeaderText="Dosar" SortExpression="numar_national" />
<asp:BoundField DataField="denumire" HeaderText="Obiect şters" SortExpression="denumire" />
<asp:BoundField DataField="ComplexityOfDossierBefore" HeaderText="Complexitate înainte" />
<asp:BoundField DataField="ComplexityOfDossierAfter" HeaderText="Complexitate după" />
<asp:BoundField DataField="DeletionTime" HeaderText="Data ştergerii" SortExpression="DeletionTime" />
<asp:BoundField DataField="userName" HeaderText="Utilizator" SortExpression="userName" />
<asp:BoundField DataField="ip" HeaderText="IP" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
