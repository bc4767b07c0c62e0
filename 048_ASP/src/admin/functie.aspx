<%@ Page Language="C#" Inherits="AdminFunctie" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Funcţii</title></head>
<body>
<form id="frmFunctie" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:PlaceHolder ID="phCampuri" runat="server" />
<asp:TextBox ID="nume" runat="server" MaxLength="100" />
<asp:CheckBox ID="in_complet" runat="server" Text="În complet" />
<court:CourtButton ID="btnAdd" runat="server" Text="Adaugă" OnClientClick="this.form.actiune.value='adauga';" OnClick="btnAdd_Click" />
<court:CourtButton ID="btnModify" runat="server" Text="Modifică" OnClientClick="this.form.actiune.value='modifica';" OnClick="btnModify_Click" />
<court:CourtButton ID="btnDelete" runat="server" Text="Şterge" OnClientClick="this.form.actiune.value='sterge';" OnClick="btnDelete_Click" />
<ecris:CourtsGridView ID="grdFunctie" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:HyperLinkField DataTextField="nume" DataNavigateUrlFields="id" DataNavigateUrlFormatString="functie.aspx?id_functie={0}" HeaderText="Funcţie" SortExpression="nume" />
<asp:BoundField DataField="in_complet" HeaderText="În complet" SortExpression="in_complet" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
