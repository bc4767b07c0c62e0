<%@ Page Language="C#" Inherits="rap_circuit" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Circuitul dosarelor</title></head>
<body>
<form id="frmLocalizare" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<table>
<tr><td><asp:Label ID="lblLocatie" runat="server" Text="Locaţia" /></td><td><asp:DropDownList ID="ddlLocatie" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblDirectie" runat="server" Text="Direcţia" /></td><td><asp:RadioButtonList ID="rbDirectie" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="1" Text="Ieşire" Selected="True" /><asp:ListItem Value="2" Text="Intrare" />
</asp:RadioButtonList></td></tr>
<tr><td><asp:Label ID="lblNrDosar" runat="server" Text="Număr dosar" /></td><td><asp:TextBox ID="tbxNrDosar" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblDateOfRecord" runat="server" Text="Data operaţiei" /></td><td><uc:wcDateInput ID="WcDateOfRecord" runat="server" /></td></tr>
</table>
<court:CourtButton ID="btnFiltreaza" runat="server" Text="Filtrează" OnClick="FilterData" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" OnPageIndexChanging="gvSearchResults_PageIndexChanging" OnSorting="gvSearchResults_Sorting">
<Columns>
<asp:BoundField DataField="NumarDosar" HeaderText="Număr dosar" SortExpression="NumarDosar" />
<asp:BoundField DataField="DataInregistrarii" HeaderText="Data operaţiei" DataFormatString="{0:dd/MM/yyyy}" SortExpression="DataInregistrarii" />
<asp:BoundField DataField="LocatieIntrare" HeaderText="Din locaţia" SortExpression="LocatieIntrare" />
<asp:BoundField DataField="LocatieIesire" HeaderText="În locaţia" SortExpression="LocatieIesire" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
