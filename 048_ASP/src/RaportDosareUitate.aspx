<%@ Page Language="C#" Inherits="RaportDosareUitate" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Dosare uitate</title></head>
<body>
<form id="frmRepartizareDosare" runat="server">
<uc:TopMenu ID="uxMainMenu" runat="server" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:Panel ID="pnlNormal" runat="server">
Judecător: <asp:DropDownList ID="id_presedinte" runat="server" />
Complet: <asp:DropDownList ID="id_complet" runat="server" />
<asp:CheckBox ID="chkLipsaComunicare" runat="server" Text="Fără comunicări prealabile" />
<asp:CheckBox ID="chkLipsaTermen" runat="server" Text="Fără termen" /><br />
Data recomandată de la <uc:wcDateInput ID="dpRepartizareDateFrom" runat="server" /> până la <uc:wcDateInput ID="dpRepartizareDateTo" runat="server" />
<court:CourtButton ID="btnSearch" runat="server" Text="Caută" OnClick="btnSearch_Click" />
<court:CourtButton ID="btnPrint" runat="server" Text="Tipăreşte" OnClick="btnPrint_Click" />
<ecris:NewCourtGridView ID="gvSearchResults" runat="server" AutoGenerateColumns="false" OnPageIndexChanging="gvSearchResults_PageIndexChanging" OnSorting="gvSearchResults_Sorting">
<Columns>
<asp:BoundField DataField="numar_national" HeaderText="Număr dosar" SortExpression="numar_national" />
<asp:BoundField DataField="data" HeaderText="Data dosarului" DataFormatString="{0:dd/MM/yyyy}" SortExpression="data" />
<asp:BoundField DataField="TipStadiu" HeaderText="Stadiu procesual" />
<asp:BoundField DataField="DenumireObiect" HeaderText="Obiect" />
<asp:BoundField DataField="NumeComplet" HeaderText="Complet" SortExpression="NumeComplet" />
<asp:BoundField DataField="PresedinteDosar" HeaderText="Judecător" />
<asp:BoundField DataField="RecommendedDate" HeaderText="Data recomandată" DataFormatString="{0:dd/MM/yyyy}" SortExpression="RecommendedDate" />
</Columns>
</ecris:NewCourtGridView>
</asp:Panel>
<asp:Panel ID="pnlPrint" runat="server" Visible="false">
<asp:Button ID="btnBack" runat="server" Text="Înapoi" OnClick="btnBack_Click" />
<asp:GridView ID="gvPrint" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="numar_national" HeaderText="Număr dosar" />
<asp:BoundField DataField="NumeDepartament" HeaderText="Secţia" />
<asp:BoundField DataField="NumeComplet" HeaderText="Complet" />
<asp:BoundField DataField="PresedinteDosar" HeaderText="Judecător" />
<asp:BoundField DataField="RecommendedDate" HeaderText="Data recomandată" DataFormatString="{0:dd/MM/yyyy}" />
</Columns>
</asp:GridView>
</asp:Panel>
</form>
</body>
</html>
