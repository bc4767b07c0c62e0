<%@ Page Language="C#" Inherits="IstoricRepartizareFaraPrimComplet" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcReportExport" Src="~/controls/wcReportExport.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Istoric repartizare fără prim termen pe complete</title></head>
<body>
<form id="form1" runat="server">
<uc:TopMenu ID="uxMainMenu" runat="server" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:Panel ID="pnlSearch" runat="server">
<table>
<tr><td>Alocat între</td><td><uc:wcDateInput ID="dpRepartizareDateFrom" runat="server" /> şi <uc:wcDateInput ID="dpRepartizareDateTo" runat="server" /> <asp:Button ID="btnAlege" runat="server" Text="Alege completele" OnClick="btnAlege_Click" /></td></tr>
<tr><td>Complet</td><td><asp:DropDownList ID="ddlComplet" runat="server" /></td></tr>
<tr><td>Finalizate</td><td><asp:CheckBox ID="acte_prealabile" runat="server" Text="acte prealabile" /> <asp:CheckBox ID="procedura_filtru" runat="server" Text="procedura de filtru" /> <asp:CheckBox ID="camera_preliminara" runat="server" Text="camera preliminară" /></td></tr>
</table>
<court:CourtButton ID="btnFilter" runat="server" Text="Filtrează" OnClick="btnFilter_Click" />
<asp:Button ID="btnReset" runat="server" Text="Resetează" Visible="false" OnClick="btnReset_Click" />
<court:CourtButton ID="btnPrint" runat="server" Text="Tipărire" Visible="false" OnClick="btnPrint_Click" />
<uc:wcReportExport ID="wcReportExport" runat="server" reportFilename="istoric_repartizare_faraprim_complet" OnReportGenerationRequested="wcReportExport_ReportGenerationRequested" />
<ecris:CourtsGridView ID="gvIstoricRepartizareDosare" runat="server" AutoGenerateColumns="false" OnPageIndexChanging="gvIstoricRepartizareDosare_PageIndexChanging" OnSorting="gvIstoricRepartizareDosare_Sorting">
<Columns>
<asp:BoundField DataField="numar_national" HeaderText="Număr dosar" SortExpression="numar_national" />
<asp:BoundField DataField="numar_dosar" HeaderText="Număr vechi" SortExpression="numar_dosar" />
<asp:BoundField DataField="data_dosar" HeaderText="Data dosarului" DataFormatString="{0:dd/MM/yyyy}" SortExpression="data_dosar" />
<asp:BoundField DataField="nume_complet" HeaderText="Complet" SortExpression="nume_complet" />
<asp:BoundField DataField="data_repartizare" HeaderText="Data alocării" DataFormatString="{0:dd/MM/yyyy HH:mm}" SortExpression="data_repartizare" />
<asp:BoundField DataField="obiect_dosar" HeaderText="Obiect" SortExpression="obiect_dosar" />
<asp:BoundField DataField="complexitate" HeaderText="Complexitate" SortExpression="complexitate" />
<asp:BoundField DataField="recommended_date" HeaderText="Termen recomandat" DataFormatString="{0:dd/MM/yyyy}" SortExpression="recommended_date" />
<asp:BoundField DataField="calculDistributie" HeaderText="Scor" SortExpression="calculDistributie" />
<asp:BoundField DataField="automat" HeaderText="Mod" SortExpression="automat" />
</Columns>
</ecris:CourtsGridView>
</asp:Panel>
<asp:Panel ID="pnlPrint" runat="server" Visible="false">
<asp:Button ID="btnBack" runat="server" Text="Înapoi" OnClick="btnBack_Click" />
<asp:GridView ID="gvPrint" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="numar_national" HeaderText="Număr dosar" />
<asp:BoundField DataField="numar_dosar" HeaderText="Număr vechi" />
<asp:BoundField DataField="data_dosar" HeaderText="Data dosarului" DataFormatString="{0:dd/MM/yyyy}" />
<asp:BoundField DataField="nume_complet" HeaderText="Complet" />
<asp:BoundField DataField="data_repartizare" HeaderText="Data alocării" DataFormatString="{0:dd/MM/yyyy HH:mm}" />
<asp:BoundField DataField="obiect_dosar" HeaderText="Obiect" />
<asp:BoundField DataField="complexitate" HeaderText="Complexitate" />
<asp:BoundField DataField="recommended_date" HeaderText="Termen recomandat" DataFormatString="{0:dd/MM/yyyy}" />
<asp:BoundField DataField="calculDistributie" HeaderText="Scor" />
<asp:BoundField DataField="automat" HeaderText="Mod" />
</Columns>
</asp:GridView>
</asp:Panel>
</form>
</body>
</html>
