<%@ Page Language="C#" Inherits="AdminInstitutesChangeAtCivilExecutions" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Instituţii la executări civile</title></head>
<body>
<form id="formRunatServer" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<p>Ziua: <asp:TextBox ID="txtDay" runat="server" /> Luna: <asp:DropDownList ID="ddlMonth" runat="server" /> Anul: <asp:DropDownList ID="ddlYear" runat="server" />
<court:CourtButton ID="btnFilter" runat="server" Text="Filtrează" /><asp:Literal ID="ltrLastUpdated" runat="server" /></p>
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" OnPageIndexChanging="CourtsGridView1_PageIndexChanging" OnSorting="CourtsGridView1_Sorting">
<Columns>
<asp:BoundField DataField="nume" HeaderText="Nume" SortExpression="nume" />
<asp:BoundField DataField="prenume" HeaderText="Prenume" SortExpression="prenume" />
<asp:BoundField DataField="data" HeaderText="Data" SortExpression="data" />
<asp:BoundField DataField="ip" HeaderText="IP" />
<asp:BoundField DataField="denumire" HeaderText="Birou executor" SortExpression="denumire" />
<asp:BoundField DataField="numar_national" HeaderText="Dosar" SortExpression="numar_national" />
<asp:BoundField DataField="actiune" HeaderText="Acţiune" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
