<%@ Page Language="C#" Inherits="AdminErrors" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Erori</title></head>
<body>
<form id="frmErrors" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<table>
<tr><td><asp:CheckBox ID="ch_nume" runat="server" Text="Utilizator" /></td><td><asp:TextBox ID="txbNume" runat="server" /></td></tr>
<tr><td><asp:CheckBox ID="ch_ip" runat="server" Text="IP" /></td><td><asp:TextBox ID="txbIP" runat="server" /></td></tr>
<tr><td><asp:CheckBox ID="ch_pagina" runat="server" Text="Interfaţa" /></td><td><asp:TextBox ID="txbPagina" runat="server" /></td></tr>
<tr><td><asp:CheckBox ID="ch_data" runat="server" Text="Data" /></td><td><uc:wcDateInput ID="dpDate" runat="server" /></td></tr>
<tr><td><asp:CheckBox ID="ch_action" runat="server" Text="Acţiunea" /></td><td><asp:DropDownList ID="ddlAction" runat="server">
<asp:ListItem Value="C" Text="Citeşte" /><asp:ListItem Value="A" Text="Adaugă" /><asp:ListItem Value="M" Text="Modifică" />
<asp:ListItem Value="S" Text="Şterge" /><asp:ListItem Value="T" Text="Tipăreşte" /><asp:ListItem Value="login" Text="Login" />
</asp:DropDownList></td></tr>
<tr><td><asp:CheckBox ID="ch_metoda" runat="server" Text="Metoda" /></td><td><asp:TextBox ID="txbMetoda" runat="server" /></td></tr>
</table>
<court:CourtButton ID="btnFilter" runat="server" Text="Filtrează" OnClick="btnFilter_Click" />
<ecris:CourtsGridView ID="gvErrors" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" OnPageIndexChanging="gvErrors_PageIndexChanging" OnSorting="gvErrors_Sorting">
<Columns>
<asp:BoundField DataField="id_log_eroare" HeaderText="Nr." SortExpression="id_log_eroare" />
<asp:BoundField DataField="data" HeaderText="Data" SortExpression="data" />
<asp:BoundField DataField="nume_personal" HeaderText="Utilizator" SortExpression="nume_personal" />
<asp:BoundField DataField="nume_interfata" HeaderText="Interfaţa" SortExpression="nume_interfata" />
<asp:TemplateField HeaderText="Acţiunea" SortExpression="actiune"><ItemTemplate><%# GetActionName(Convert.ToString(Eval("actiune"))) %></ItemTemplate></asp:TemplateField>
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
