<%@ Page Language="C#" Inherits="IstoricRepartizareDosare" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcReportExport" Src="~/controls/wcReportExport.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Istoric repartizare dosare</title></head>
<body>
<form id="form1" runat="server">
<uc:TopMenu ID="uxMainMenu" runat="server" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:Panel ID="pnlSearch" runat="server">
<table>
<tr><td>Secţia</td><td><asp:DropDownList ID="ddlDepartement" runat="server" /></td></tr>
<tr><td>Repartizat între</td><td><uc:wcDateInput ID="dpRepartizareDateFrom" runat="server" /> şi <uc:wcDateInput ID="dpRepartizareDateTo" runat="server" /></td></tr>
<tr><td>Şedinţa între</td><td><uc:wcDateInput ID="dpSedintaDateFrom" runat="server" /> şi <uc:wcDateInput ID="dpSedintaDateTo" runat="server" /></td></tr>
<tr><td>Număr naţional</td><td><asp:TextBox ID="txbNumarNational" runat="server" /></td></tr>
<tr><td>Număr vechi</td><td><asp:TextBox ID="txbNumarDosar" runat="server" /></td></tr>
<tr><td>Mod de repartizare</td><td><asp:RadioButtonList ID="rblModRepartizare" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="1" Text="Automată" /><asp:ListItem Value="0" Text="Manuală" /><asp:ListItem Value="2" Text="Toate" Selected="True" />
</asp:RadioButtonList></td></tr>
</table>
<court:CourtButton ID="btnFilter" runat="server" Text="Filtrează" OnClick="btnFilter_Click" />
<asp:Button ID="btnReset" runat="server" Text="Resetează" Visible="false" OnClick="btnReset_Click" />
<court:CourtButton ID="btnPrint" runat="server" Text="Tipărire" Visible="false" OnClick="btnPrint_Click" />
<uc:wcReportExport ID="wcReportExport" runat="server" Visible="false" reportFilename="istoric_repartizare" OnReportGenerationRequested="wcReportExport_ReportGenerationRequested" />
<ecris:CourtsGridView ID="gvIstoricRepartizareDosare" runat="server" AutoGenerateColumns="false" OnPageIndexChanging="gvIstoricRepartizareDosare_PageIndexChanging" OnSorting="gvIstoricRepartizareDosare_Sorting">
<Columns>
<asp:BoundField DataField="numar_national" HeaderText="Număr dosar" SortExpression="numar_national" />
<asp:BoundField DataField="departament" HeaderText="Secţia" SortExpression="departament" />
<asp:BoundField DataField="actiune" HeaderText="Acţiune" SortExpression="actiune" />
<asp:BoundField DataField="data_sedinta" HeaderText="Şedinţa" DataFormatString="{0:dd/MM/yyyy}" SortExpression="data_sedinta" />
<asp:BoundField DataField="nume_complet" HeaderText="Complet" SortExpression="nume_complet" />
<asp:BoundField DataField="previousDateHearing" HeaderText="Şedinţa anterioară" DataFormatString="{0:dd/MM/yyyy}" SortExpression="previousDateHearing" />
<asp:BoundField DataField="data_repartizare" HeaderText="Data" DataFormatString="{0:dd/MM/yyyy HH:mm}" SortExpression="data_repartizare" />
<asp:BoundField DataField="personal" HeaderText="Utilizator" SortExpression="personal" />
<asp:BoundField DataField="motiv" HeaderText="Motiv" />
<asp:BoundField DataField="detalii" HeaderText="Detalii" />
<asp:BoundField DataField="simba" HeaderText="Modificat" />
</Columns>
</ecris:CourtsGridView>
</asp:Panel>
<asp:Panel ID="pnlPrint" runat="server" Visible="false">
<asp:Button ID="btnBack" runat="server" Text="Înapoi" OnClick="btnBack_Click" />
<asp:GridView ID="gvPrint" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="numar_national" HeaderText="Număr dosar" />
<asp:BoundField DataField="departament" HeaderText="Secţia" />
<asp:BoundField DataField="actiune" HeaderText="Acţiune" />
<asp:BoundField DataField="data_sedinta" HeaderText="Şedinţa" DataFormatString="{0:dd/MM/yyyy}" />
<asp:BoundField DataField="nume_complet" HeaderText="Complet" />
<asp:BoundField DataField="previousDateHearing" HeaderText="Şedinţa anterioară" DataFormatString="{0:dd/MM/yyyy}" />
<asp:BoundField DataField="data_repartizare" HeaderText="Data" DataFormatString="{0:dd/MM/yyyy HH:mm}" />
<asp:BoundField DataField="personal" HeaderText="Utilizator" />
<asp:BoundField DataField="motiv" HeaderText="Motiv" />
<asp:BoundField DataField="detalii" HeaderText="Detalii" />
<asp:BoundField DataField="simba" HeaderText="Modificat" />
</Columns>
</asp:GridView>
</asp:Panel>
</form>
</body>
</html>
