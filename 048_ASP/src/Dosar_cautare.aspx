<%@ Page Language="C#" Inherits="DosarCautare" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Căutare dosare</title></head>
<body>
<form id="formular" runat="server">
<uc:TopMenu ID="uxMainMenu" runat="server" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:PlaceHolder ID="phCampuri" runat="server" />
<table>
<tr><td><asp:Label ID="lbPenalCode" runat="server" Text="Cod penal" /></td><td><asp:DropDownList ID="cbPenalCode" runat="server" /></td></tr>
<asp:PlaceHolder ID="phSesizareICCJ" runat="server">
<tr><td>Texte de lege</td><td><asp:TextBox ID="txtLawTexts" runat="server" /></td></tr>
<tr><td>Întrebarea prealabilă</td><td><asp:TextBox ID="txtContent" runat="server" /></td></tr>
<tr><td>Cuvinte cheie</td><td><asp:TextBox ID="txtKeyWords" runat="server" /></td></tr>
</asp:PlaceHolder>
<tr><td>Număr dosar la parchet</td><td><asp:TextBox ID="txtProsecutorNumarNational" runat="server" /></td></tr>
<tr><td>Şi dosarele asociate</td><td><asp:CheckBox ID="chkAssociated" runat="server" /></td></tr>
<tr><td>Caută în arhivă</td><td><asp:CheckBox ID="chbSearchArchive" runat="server" /></td></tr>
</table>
<court:CourtButton ID="btnSearch" runat="server" Text="Caută" OnClick="btnSearch_Click" />
<asp:Button ID="btnClear" runat="server" Text="Goleşte" OnClick="btnClear_Click" />
<ecris:NewCourtGridView ID="gvSearchResults" runat="server" AutoGenerateColumns="false" OnPageIndexChanging="gvSearchResults_PageIndexChanging" OnSorting="gvSearchResults_Sorting">
<Columns>
<asp:HyperLinkField DataTextField="numar_national" DataNavigateUrlFields="id_dosar" DataNavigateUrlFormatString="dosar_info_generale.aspx?id_dosar={0}" HeaderText="Număr dosar" SortExpression="numar_national" />
<asp:BoundField DataField="numar_chr" HeaderText="Număr vechi" />
<asp:BoundField DataField="data" HeaderText="Data" DataFormatString="{0:dd.MM.yyyy}" SortExpression="data" />
<asp:BoundField DataField="DepartamentNume" HeaderText="Secţia" SortExpression="DepartamentNume" />
<asp:BoundField DataField="tipstadiuprocesual" HeaderText="Stadiu procesual" />
<asp:BoundField DataField="tipobiectdosar" HeaderText="Obiect" />
<asp:BoundField DataField="obiectdosar" HeaderText="Completare obiect" />
</Columns>
</ecris:NewCourtGridView>
</form>
</body>
</html>
