<%@ Page Language="C#" Inherits="AdminUsersEventLog" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Jurnalul utilizatorilor</title></head>
<body>
<form id="frmUserLog" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<table>
<tr><td><input type="radio" id="lastYear" name="perioada" runat="server" checked /> Ultimul an</td>
<td id="tbLastYear">De la: <uc:wcDateInput ID="dpDateFrom" runat="server" /> Până la: <uc:wcDateInput ID="dpDateTo" runat="server" /></td></tr>
<tr><td><input type="radio" id="olderThanYear" name="perioada" runat="server" /> Luna arhivată</td>
<td id="tdOlder"><uc:wcDateInput ID="dpOldDateFrom" runat="server" /></td></tr>
<tr><td>Utilizator</td><td><asp:DropDownList ID="ddlUtilizator" runat="server" /></td></tr>
<tr><td>Persoana</td><td><asp:DropDownList ID="ddlPersonal" runat="server" /></td></tr>
<tr><td>Acţiunea</td><td><asp:DropDownList ID="ddlAction" runat="server">
<asp:ListItem Value="" Text="-- Alegeţi din listă --" /><asp:ListItem Value="A" Text="Adaugă" /><asp:ListItem Value="M" Text="Modifică" /><asp:ListItem Value="S" Text="Şterge" />
</asp:DropDownList></td></tr>
<tr><td>IP</td><td><asp:TextBox ID="txbIP" runat="server" /></td></tr>
</table>
<asp:Button ID="btnFilter" runat="server" Text="Filtrează" OnClick="btnFilter_Click" /><asp:Literal ID="ltrLastUpdated" runat="server" />
<ecris:CourtsGridView ID="gvUserLog" runat="server" AutoGenerateColumns="false" ExportButtonsVisible="true" AllowPaging="true" AllowSorting="true" OnPageIndexChanging="gvUserLog_PageIndexChanging" OnSorting="gvUserLog_Sorting">
<Columns>
<asp:BoundField DataField="data" HeaderText="Data" SortExpression="data" />
<asp:BoundField DataField="nume" HeaderText="Utilizator" SortExpression="nume" />
<asp:BoundField DataField="departament" HeaderText="Departamentul utilizatorului" />
<asp:BoundField DataField="nume_local_interfaces" HeaderText="Interfaţa" />
<asp:BoundField DataField="actiune" HeaderText="Acţiunea" SortExpression="actiune" />
<asp:BoundField DataField="fullname" HeaderText="Persoana" SortExpression="fullname" />
<asp:BoundField DataField="PersonalDepartment" HeaderText="Departamentul persoanei" />
<asp:BoundField DataField="Activ" HeaderText="Activ" />
<asp:BoundField DataField="IsSecurity" HeaderText="Drepturi" />
<asp:BoundField DataField="ip" HeaderText="IP" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
