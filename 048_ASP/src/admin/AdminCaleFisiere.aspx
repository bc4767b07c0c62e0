<%@ Page Language="C#" Inherits="AdminCaleFisiere" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Căi fişiere</title></head>
<body>
<form id="frmCaleFisiere" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:Label ID="lblCaleFisiere" runat="server" Text="Cale fişiere" />
<asp:PlaceHolder ID="phCampuri" runat="server" />
<court:CourtButton ID="btnAdauga" runat="server" Text="Adaugă" OnClientClick="this.form.actiune.value='adauga';" OnClick="btnAdauga_Click" />
<court:CourtButton ID="btnModifica" runat="server" Text="Modifică" OnClientClick="this.form.actiune.value='modifica';" OnClick="btnModifica_Click" />
<court:CourtButton ID="btnSterge" runat="server" Text="Şterge" OnClientClick="this.form.actiune.value='sterge';" OnClick="btnSterge_Click" />
<asp:Button ID="btnReset" runat="server" Text="Resetează" OnClientClick="this.form.actiune.value='reset';" OnClick="btnReset_Click" />
<ecris:CourtsGridView ID="grdCaleFisiere" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:HyperLinkField DataTextField="cale_fisier" DataNavigateUrlFields="id_cale_fisier" DataNavigateUrlFormatString="AdminCaleFisiere.aspx?id_cale_fisier={0}" HeaderText="Cale" SortExpression="cale_fisier" />
<asp:BoundField DataField="tip" HeaderText="Tip" SortExpression="tip" />
<asp:BoundField DataField="activ" HeaderText="Activ" SortExpression="activ" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
