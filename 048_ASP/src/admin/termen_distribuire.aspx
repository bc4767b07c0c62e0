<%@ Page Language="C#" Inherits="AdminTermenDistribuire" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Termene de distribuire</title></head>
<body>
<form id="frmTermen" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:PlaceHolder ID="phCampuri" runat="server" />
<court:CourtButton ID="btnAdauga" runat="server" Text="Adaugă" OnClientClick="this.form.actiune.value='adauga';" OnClick="btnAdauga_Click" />
<court:CourtButton ID="btnModifica" runat="server" Text="Modifică" OnClientClick="this.form.actiune.value='modifica';" OnClick="btnModifica_Click" />
<court:CourtButton ID="btnSterge" runat="server" Text="Şterge" OnClientClick="this.form.actiune.value='sterge';" OnClick="btnSterge_Click" />
<court:CourtButton ID="btnReset" runat="server" Text="Resetează" OnClientClick="this.form.actiune.value='';" OnClick="btnReset_Click" />
<ecris:CourtsGridView ID="grdTermen" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:HyperLinkField DataTextField="tiptermen" DataNavigateUrlFields="id_tiptermen" DataNavigateUrlFormatString="termen_distribuire.aspx?id_tiptermen={0}" HeaderText="Termen" SortExpression="tiptermen" />
<asp:BoundField DataField="zile_start" HeaderText="Zile start" SortExpression="zile_start" />
<asp:BoundField DataField="zile_stop" HeaderText="Zile stop" SortExpression="zile_stop" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
