<%@ Page Language="C#" Inherits="reset_data_complet" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Resetare dată complet</title></head>
<body>
<form id="formular1" runat="server">
<uc:TopMenu ID="uxMainMenu" runat="server" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:Panel ID="Panel1" runat="server">
<asp:Label ID="numar_zileAvansLabel" runat="server" CssClass="Mandatory" Text="Număr zile avans" /> <court:TextBoxForNumerics ID="numar_zileAvans" runat="server" />
<input type="submit" name="btnCauta" value="Caută" />
</asp:Panel>
<ecris:CourtsGridView ID="gvSearchResults" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" OnPageIndexChanging="gvSearchResults_PageIndexChanging" OnSorting="gvSearchResults_Sorting">
<Columns>
<asp:TemplateField HeaderText="Complet" SortExpression="complet"><ItemTemplate><a href='reset_data_complet.aspx?id_complet=<%# Eval("id_complet") %>'><%# Eval("complet") %></a></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="departament" HeaderText="Departament" SortExpression="departament" />
<asp:BoundField DataField="data_disponibil" HeaderText="Data disponibilă" />
<asp:BoundField DataField="numar_sedinte" HeaderText="Şedinţe" SortExpression="numar_sedinte" />
<asp:BoundField DataField="numar_dosare" HeaderText="Dosare" SortExpression="numar_dosare" />
</Columns>
</ecris:CourtsGridView>
<asp:Panel ID="pnlMod" runat="server">
<asp:Panel ID="Panel2" runat="server">
<asp:Label ID="numar_zileLabel" runat="server" CssClass="Mandatory" Text="Număr zile" /> <court:TextBoxForNumerics ID="numar_zile" runat="server" />
</asp:Panel>
<asp:PlaceHolder ID="phRezultat" runat="server" />
<button type="submit" name="actiune" value="calculeaza">Calculează</button>
<button type="submit" name="actiune" value="modifica">Modifică</button>
</asp:Panel>
</form>
</body>
</html>
