<%@ Page Language="C#" Inherits="AdminSetariAvansateAplicatie" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Setări avansate</title></head>
<body>
<form id="frmAvansate" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:PlaceHolder ID="phCampuri" runat="server" />
<court:CourtButton ID="btnAdd" runat="server" Text="Adaugă" OnClientClick="this.form.actiune.value='adauga';" OnClick="btnAdd_Click" />
<court:CourtButton ID="btnModify" runat="server" Text="Modifică" OnClientClick="this.form.actiune.value='modifica';" OnClick="btnModify_Click" />
<court:CourtButton ID="btnDelete" runat="server" Text="Şterge" OnClientClick="this.form.actiune.value='sterge';" OnClick="btnDelete_Click" />
<court:CourtButton ID="btnSearch" runat="server" Text="Caută" OnClientClick="this.form.actiune.value='cauta';" OnClick="btnSearch_Click" />
<court:CourtButton ID="btnReset" runat="server" Text="Resetează" OnClientClick="this.form.actiune.value='reset';for(var i=0;i&lt;this.form.elements.length;i++)if(this.form.elements[i].type=='text')this.form.elements[i].value='';" OnClick="btnReset_Click" />
<ecris:CourtsGridView ID="grdSetariAvansate" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:HyperLinkField DataTextField="nume_parametru" DataNavigateUrlFields="nume_parametru" DataNavigateUrlFormatString="setari_avansate_aplicatie.aspx?nume_parametru={0}" HeaderText="Parametru" SortExpression="nume_parametru" />
<asp:BoundField DataField="valoare_int" HeaderText="Valoare numerică" SortExpression="valoare_int" />
<asp:BoundField DataField="valoare_data" HeaderText="Dată" SortExpression="valoare_data" DataFormatString="{0:dd/MM/yyyy}" />
<asp:BoundField DataField="valoare_str" HeaderText="Valoare text" SortExpression="valoare_str" />
<asp:BoundField DataField="descriere" HeaderText="Descriere" SortExpression="descriere" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
