<%@ Page Language="C#" Inherits="AdminSala" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcCombo" Src="~/controls/wcCombo.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Săli</title></head>
<body>
<form id="formRunatServer" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<asp:HiddenField ID="hfSalaID" runat="server" />
<table>
<tr><td>Nume</td><td><asp:TextBox ID="txtNume" runat="server" MaxLength="50" /></td></tr>
<tr><td>Departament</td><td><uc:wcCombo ID="WcComboDepartment" runat="server" /></td></tr>
<tr><td>Număr</td><td><asp:TextBox ID="txtSalaNumber" runat="server" MaxLength="50" /></td></tr>
<tr><td>Activă</td><td><asp:CheckBox ID="chkActiv" runat="server" /></td></tr>
</table>
<court:CourtButton ID="btnAdauga" runat="server" Text="Adaugă" OnClick="btnAdauga_Click" />
<court:CourtButton ID="btnModifica" runat="server" Text="Modifică" OnClick="btnModifica_Click" />
<court:CourtButton ID="btnSterge" runat="server" Text="Şterge" OnClick="btnSterge_Click" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" DataKeyNames="SalaId"
  OnRowCommand="CourtsGridView1_RowCommand" OnPageIndexChanging="CourtsGridView1_PageIndexChanging" OnSorting="CourtsGridView1_Sorting">
<Columns>
<asp:BoundField DataField="SalaNume" HeaderText="Nume" SortExpression="SalaNume" />
<asp:BoundField DataField="SalaNumber" HeaderText="Număr" SortExpression="SalaNumber" />
<asp:TemplateField HeaderText="Departament" SortExpression="DepartmentNume">
<ItemTemplate><asp:Label ID="lblDepartmentId" runat="server" Text='<%# Eval("DepartmentId") %>' Visible="false" /><%# Eval("DepartmentNume") %></ItemTemplate>
</asp:TemplateField>
<asp:BoundField DataField="activ" HeaderText="Activă" SortExpression="activ" />
<asp:ButtonField CommandName="Alege" Text="Alege" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
