<%@ Page Language="C#" Inherits="ModificareRepartizareDosare" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Modificare repartizare dosare</title></head>
<body>
<form id="frm" runat="server">
<uc:TopMenu ID="uxMainMenu" runat="server" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:PlaceHolder ID="phCampuri" runat="server" />
<court:CourtButton ID="btnSearch" runat="server" Text="Caută" OnClientClick="this.form.actiune.value='cauta';" />
<court:CourtButton ID="btnReset" runat="server" Text="Resetează" OnClientClick="this.form.actiune.value='';" />
<court:CourtButton ID="btnEdit" runat="server" Text="Modifică" OnClientClick="this.form.actiune.value='modifica';" />
<court:CourtButton ID="btnDelete" runat="server" Text="Şterge" OnClientClick="this.form.actiune.value='sterge';" />
<court:CourtButton ID="btnDistributeDepartment" runat="server" Visible="false" OnClientClick="this.form.actiune.value='sectie';" />
<court:CourtButton ID="btnAutomat" runat="server" Visible="false" OnClientClick="this.form.actiune.value='automat';" />
<ecris:NewCourtGridView ID="gvResults" runat="server" AutoGenerateColumns="false" OnPageIndexChanging="gvResults_PageIndexChanging" OnSorting="gvResults_Sorting">
<Columns>
<asp:HyperLinkField DataTextField="numar_national" DataNavigateUrlFields="id_dosar,id_sedinta" DataNavigateUrlFormatString="modificare_repartizare_dosare_new.aspx?id_dosar={0}&amp;id_sedinta_old={1}" HeaderText="Număr dosar" SortExpression="numar_national" />
<asp:BoundField DataField="numar_chr" HeaderText="Număr vechi" SortExpression="numar_chr" />
<asp:BoundField DataField="data" HeaderText="Şedinţa" DataFormatString="{0:dd/MM/yyyy}" SortExpression="data" />
<asp:BoundField DataField="complet" HeaderText="Complet" SortExpression="complet" />
<asp:BoundField DataField="data_inregistrare" HeaderText="Data repartizării" DataFormatString="{0:dd/MM/yyyy HH:mm}" SortExpression="data_inregistrare" />
</Columns>
</ecris:NewCourtGridView>
</form>
</body>
</html>
