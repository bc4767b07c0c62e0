<%@ Page Language="C#" Inherits="RepartizareDosareComplet" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Dosare repartizate fără prim termen</title></head>
<body>
<form id="frmRepartizareDosare" runat="server">
<uc:TopMenu ID="uxMainMenu" runat="server" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:Panel ID="pnlNormal" runat="server">
<table>
<tr><td>Număr dosar</td><td><asp:TextBox ID="nrDosar" runat="server" /></td></tr>
<tr><td>Judecător</td><td><asp:DropDownList ID="id_presedinte" runat="server" /></td></tr>
<tr><td>Complet</td><td><asp:DropDownList ID="id_complet" runat="server" /></td></tr>
<tr><td>Materie</td><td><asp:DropDownList ID="id_materie" runat="server" /></td></tr>
<tr><td>Termen recomandat între</td><td><uc:wcDateInput ID="dpRepartizareDateFrom" runat="server" /> şi <uc:wcDateInput ID="dpRepartizareDateTo" runat="server" /></td></tr>
<tr><td>Alocat între</td><td><uc:wcDateInput ID="dpDataAlocareFrom" runat="server" /> şi <uc:wcDateInput ID="dpDataAlocareTo" runat="server" /></td></tr>
</table>
<court:CourtButton ID="btnSearch" runat="server" Text="Caută" OnClick="btnSearch_Click" />
<court:CourtButton ID="btnPrint" runat="server" Text="Tipărire" OnClick="btnPrint_Click" />
<ecris:NewCourtGridView ID="gvSearchResults" runat="server" AutoGenerateColumns="false" OnPageIndexChanging="gvSearchResults_PageIndexChanging" OnSorting="gvSearchResults_Sorting">
<Columns>
<asp:BoundField DataField="numar_national" HeaderText="Număr dosar" SortExpression="numar_national" />
<asp:BoundField DataField="data" HeaderText="Data dosarului" DataFormatString="{0:dd/MM/yyyy}" SortExpression="data" />
<asp:BoundField DataField="TipStadiu" HeaderText="Stadiu procesual" SortExpression="TipStadiu" />
<asp:BoundField DataField="DenumireObiect" HeaderText="Obiect" SortExpression="DenumireObiect" />
<asp:BoundField DataField="NumeComplet" HeaderText="Complet" SortExpression="NumeComplet" />
<asp:BoundField DataField="PresedinteDosar" HeaderText="Judecător" SortExpression="PresedinteDosar" />
<asp:BoundField DataField="data_recomandata" HeaderText="Termen recomandat" DataFormatString="{0:dd/MM/yyyy}" SortExpression="data_recomandata" />
<asp:BoundField DataField="data_alocare" HeaderText="Data alocării" DataFormatString="{0:dd/MM/yyyy}" SortExpression="data_alocare" />
</Columns>
</ecris:NewCourtGridView>
</asp:Panel>
<asp:Panel ID="pnlPrint" runat="server" Visible="false">
<asp:Button ID="btnBack" runat="server" Text="Înapoi" OnClick="btnBack_Click" />
<asp:GridView ID="gvPrint" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="numar_national" HeaderText="Număr dosar" />
<asp:BoundField DataField="data" HeaderText="Data dosarului" DataFormatString="{0:dd/MM/yyyy}" />
<asp:BoundField DataField="TipStadiu" HeaderText="Stadiu procesual" />
<asp:BoundField DataField="DenumireObiect" HeaderText="Obiect" />
<asp:BoundField DataField="NumeComplet" HeaderText="Complet" />
<asp:BoundField DataField="PresedinteDosar" HeaderText="Judecător" />
<asp:BoundField DataField="data_recomandata" HeaderText="Termen recomandat" DataFormatString="{0:dd/MM/yyyy}" />
<asp:BoundField DataField="data_alocare" HeaderText="Data alocării" DataFormatString="{0:dd/MM/yyyy}" />
</Columns>
</asp:GridView>
</asp:Panel>
</form>
</body>
</html>
