<%@ Page Language="C#" Inherits="AdminEventLog" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Jurnalul operaţiilor</title></head>
<body>
<form id="frmLog" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<table>
<tr><td><input type="radio" id="lastYear" name="perioada" runat="server" checked /> Ultimul an</td>
<td id="tbLastYear">De la: <uc:wcDateInput ID="dpDateFrom" runat="server" /> Până la: <uc:wcDateInput ID="dpDateTo" runat="server" /></td></tr>
<tr><td><input type="radio" id="olderThanYear" name="perioada" runat="server" /> Luna arhivată</td>
<td id="tdOlder"><uc:wcDateInput ID="dpOldDateFrom" runat="server" /></td></tr>
<tr><td>Utilizator</td><td><asp:DropDownList ID="ddlUtilizator" runat="server" /></td></tr>
<tr><td>Departament</td><td><asp:DropDownList ID="ddlDepartments" runat="server" /></td></tr>
<tr><td>Dosar</td><td><asp:TextBox ID="txbDosar" runat="server" /></td></tr>
<tr><td>Interfaţa</td><td><asp:DropDownList ID="ddlInterfaces" runat="server" /></td></tr>
<tr><td>Acţiunea</td><td><asp:DropDownList ID="ddlAction" runat="server">
<asp:ListItem Value="" Text="-- Alegeţi din listă --" /><asp:ListItem Value="C" Text="Citeşte" /><asp:ListItem Value="A" Text="Adaugă" />
<asp:ListItem Value="M" Text="Modifică" /><asp:ListItem Value="S" Text="Şterge" /><asp:ListItem Value="T" Text="Tipăreşte" />
</asp:DropDownList></td></tr>
<tr><td>IP</td><td><asp:TextBox ID="txbIP" runat="server" /></td></tr>
</table>
<court:CourtButton ID="btnFilter" runat="server" Text="Filtrează" OnClick="btnFilter_Click" /><asp:Literal ID="ltrLastUpdated" runat="server" />
<ecris:CourtsGridView ID="gvLog" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" OnPageIndexChanging="gvLog_PageIndexChanging" OnSorting="gvLog_Sorting">
<Columns>
<asp:BoundField DataField="data" HeaderText="Data" SortExpression="data" />
<asp:BoundField DataField="nume" HeaderText="Utilizator" SortExpression="nume" />
<asp:TemplateField HeaderText="Departament"><ItemTemplate><%# GetDepartmentName(Eval("id_department")) %></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="nume_local_interfaces" HeaderText="Interfaţa" SortExpression="nume_local_interfaces" />
<asp:TemplateField HeaderText="Acţiunea" SortExpression="actiune"><ItemTemplate><%# GetActionName(Convert.ToString(Eval("actiune"))) %></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="ip" HeaderText="IP" SortExpression="ip" />
<asp:CheckBoxField DataField="autorizare" HeaderText="Autorizat" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
