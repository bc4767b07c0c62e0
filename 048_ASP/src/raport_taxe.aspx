<%@ Page Language="C#" Inherits="RaportTaxe" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Raport taxe</title></head>
<body>
<form id="frmRepartizareDosare" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<uc:TopMenu ID="uxMainMenu" runat="server" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:Panel ID="pnlNormal" runat="server">
<table>
<tr><td>Număr dosar</td><td><asp:TextBox ID="txbNumarNational" runat="server" /></td></tr>
<tr><td>Data dosarului între</td><td><uc:wcDateInput ID="dpDateFrom" runat="server" /> şi <uc:wcDateInput ID="dpDateTo" runat="server" /></td></tr>
<tr><td>Stadiu procesual</td><td><asp:DropDownList ID="ddlStadiuProc" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblMatter" runat="server" Text="Obiectul principal" /></td><td>
<asp:UpdatePanel ID="ajaxPanelPrimaryObject" runat="server"><ContentTemplate>
<asp:TextBox ID="txtObject" runat="server" /><asp:Button ID="btnCauta" runat="server" Text="Caută" OnClick="btnCauta_Click" />
<asp:DropDownList ID="ddlObiectulPrincipal" runat="server" />
</ContentTemplate></asp:UpdatePanel></td></tr>
<tr><td>Temei legal</td><td><asp:CheckBoxList ID="chkTemei" runat="server" /></td></tr>
</table>
<court:CourtButton ID="btnSearch" runat="server" Text="Caută" OnClick="btnSearch_Click" />
<court:CourtButton ID="btnPrint" runat="server" Text="Tipărire" OnClick="btnPrint_Click" />
<ecris:NewCourtGridView ID="gvSearchResults" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" OnPageIndexChanging="gvSearchResults_PageIndexChanging" OnSorting="gvSearchResults_Sorting">
<Columns>
<asp:BoundField DataField="numar_national" HeaderText="Număr dosar" SortExpression="numar_national" />
<asp:BoundField DataField="temei_legal" HeaderText="Temei legal" SortExpression="temei_legal" />
<asp:BoundField DataField="Datorat" HeaderText="Datorat" SortExpression="Datorat" />
<asp:BoundField DataField="Achitat" HeaderText="Achitat" SortExpression="Achitat" />
<asp:BoundField DataField="Facilitate" HeaderText="Facilitate" SortExpression="Facilitate" />
</Columns>
</ecris:NewCourtGridView>
</asp:Panel>
<asp:Panel ID="pnlPrint" runat="server" Visible="false">
<asp:Button ID="btnBack" runat="server" Text="Înapoi" OnClick="btnBack_Click" />
<asp:GridView ID="gvPrint" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="numar_national" HeaderText="Număr dosar" />
<asp:BoundField DataField="temei_legal" HeaderText="Temei legal" />
<asp:BoundField DataField="Datorat" HeaderText="Datorat" />
<asp:BoundField DataField="Achitat" HeaderText="Achitat" />
<asp:BoundField DataField="Facilitate" HeaderText="Facilitate" />
</Columns>
</asp:GridView>
</asp:Panel>
</form>
</body>
</html>
