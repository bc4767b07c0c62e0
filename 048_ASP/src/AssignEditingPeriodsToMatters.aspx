<%@ Page Language="C#" Inherits="AssignEditingPeriodsToMatters" AutoEventWireup="true" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcCombo" Src="~/controls/wcCombo.ascx" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Perioade de redactare</title></head>
<body>
<form id="formRunatServer" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" />
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<asp:HiddenField ID="hidMaterie" runat="server" />
<asp:HiddenField ID="hidStadiu" runat="server" />
<asp:HiddenField ID="hidObiect" runat="server" />
<asp:HiddenField ID="hidMaterieSearch" runat="server" />
<asp:HiddenField ID="hidStadiuSearch" runat="server" />
<asp:HiddenField ID="hidObiectSearch" runat="server" />
<asp:HiddenField ID="hidNrSearch" runat="server" />
<table>
<tr><td>Materie</td><td><uc:wcCombo ID="ddlMaterie" runat="server" /></td></tr>
<tr><td>Stadiu procesual</td><td><uc:wcCombo ID="ddlStadiuProcesual" runat="server" /></td></tr>
<tr><td>Obiect principal</td><td><uc:wcCombo ID="ddlObiect" runat="server" /></td></tr>
<tr><td>Perioada de redactare (zile)</td><td><asp:TextBox ID="txtInterRedactare" runat="server" MaxLength="2" /></td></tr>
</table>
<asp:Button ID="btnModifica" runat="server" Text="Modifică" OnClick="btnModifica_Click" />
<asp:Button ID="btnCauta" runat="server" Text="Caută" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false"
  OnRowCommand="CourtsGridView1_RowCommand" OnPageIndexChanging="CourtsGridView1_PageIndexChanging" OnSorting="CourtsGridView1_Sorting">
<Columns>
<asp:TemplateField HeaderText="Materie" SortExpression="matter">
<ItemTemplate><asp:Label ID="lblGridMaterieId" runat="server" Text='<%# Eval("id") %>' Visible="false" /><%# Eval("matter") %></ItemTemplate>
</asp:TemplateField>
<asp:TemplateField HeaderText="Stadiu procesual" SortExpression="Stadiu">
<ItemTemplate><asp:Label ID="lblGridStadiuId" runat="server" Text='<%# Eval("TipStadiuProcesualId") %>' Visible="false" /><%# Eval("Stadiu") %></ItemTemplate>
</asp:TemplateField>
<asp:TemplateField HeaderText="Obiect principal" SortExpression="Obiect">
<ItemTemplate><asp:Label ID="lblGridObiectId" runat="server" Text='<%# Eval("TipObiectDosarID") %>' Visible="false" /><%# Eval("Obiect") %></ItemTemplate>
</asp:TemplateField>
<asp:TemplateField HeaderText="Zile" SortExpression="NoOfDays">
<ItemTemplate><asp:Label ID="lblNrZile" runat="server" Text='<%# Eval("NoOfDays") %>' /></ItemTemplate>
</asp:TemplateField>
<asp:ButtonField CommandName="SendButtonField" Text="Alege" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
