<%@ Page Language="C#" Inherits="AdminCircuitIntern" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Circuit intern</title></head>
<body>
<form id="frmCircuitIntern" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:PlaceHolder ID="phCampuri" runat="server" />
<court:CourtButton ID="btnAdauga" runat="server" Text="Adaugă" OnClientClick="this.form.actiune.value='adauga';" />
<court:CourtButton ID="btnModifica" runat="server" Text="Modifică" OnClientClick="this.form.actiune.value='modifica';" />
<court:CourtButton ID="btnSterge" runat="server" Text="Şterge" OnClientClick="this.form.actiune.value='sterge';" />
<ecris:CourtsGridView ID="grdLocatieIntern" runat="server" AutoGenerateColumns="false" ExportButtonsVisible="true">
<Columns>
<asp:HyperLinkField DataTextField="nume" DataNavigateUrlFields="id_locatie_intern" DataNavigateUrlFormatString="circuit_intern.aspx?id_circuit={0}" HeaderText="Locaţie" SortExpression="nume" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
