<%@ Page Language="C#" Inherits="AdminDepartamente" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Departamente</title></head>
<body>
<form id="frmDepartamente" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<ecris:CourtsGridView ID="grdDepartamente" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="nume" HeaderText="Departament" SortExpression="nume" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
