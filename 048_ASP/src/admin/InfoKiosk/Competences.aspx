<%@ Page Language="C#" Inherits="Admin_InfoKiosk_Competences" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Infochiosc - competenţe</title></head>
<body>
<form id="frm" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<table>
<tr><td><asp:PlaceHolder ID="phNume" runat="server" /></td><td><asp:TextBox ID="txtName" runat="server" /></td></tr>
<tr><td><asp:PlaceHolder ID="phDescriere" runat="server" /></td><td><asp:TextBox ID="txtDescription" runat="server" TextMode="MultiLine" /></td></tr>
</table>
<court:CourtButton ID="btnAdauga" runat="server" Text="Adaugă" OnClick="btnAdauga_Click" />
<court:CourtButton ID="btnModifica" runat="server" Text="Modifică" OnClick="btnModifica_Click" />
<court:CourtButton ID="btnSterge" runat="server" Text="Şterge" OnClick="btnSterge_Click" />
<court:CourtButton ID="btnReset" runat="server" Text="Resetează" OnClick="btnReset_Click" />
<ecris:CourtsGridView ID="grdList" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
<Columns>
<asp:HyperLinkField DataTextField="nume" DataNavigateUrlFields="id_competenta" DataNavigateUrlFormatString="Competences.aspx?id={0}" HeaderText="Competenţa" SortExpression="nume" />
<asp:BoundField DataField="descriere" HeaderText="Descriere" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
