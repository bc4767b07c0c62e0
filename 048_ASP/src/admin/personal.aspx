<%@ Page Language="C#" Inherits="AdminPersonal" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Personal</title>
<script type="text/javascript">
function modifica(form, id) { form.actiune.value = 'modifica'; form.id_persoana_crt.value = id; }
</script>
</head>
<body>
<form id="frmPersonal" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:PlaceHolder ID="phCampuri" runat="server" />
<court:CourtButton ID="btnAdd" runat="server" Text="Adaugă" OnClientClick="this.form.actiune.value='adauga';" OnClick="btnAdd_Click" />
<court:CourtButton ID="btnModify" runat="server" Text="Modifică" OnClick="btnModify_Click" />
<court:CourtButton ID="btnSearch" runat="server" Text="Caută" OnClientClick="this.form.actiune.value='cauta';" OnClick="btnSearch_Click" />
<asp:Button ID="btnReset" runat="server" Text="Resetează" OnClientClick="this.form.actiune.value='';" OnClick="btnReset_Click" />
<ecris:CourtsGridView ID="grdPersonal" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:HyperLinkField DataTextField="nume_complet" DataNavigateUrlFields="id_personal" DataNavigateUrlFormatString="personal.aspx?id_persoana_crt={0}" HeaderText="Nume" SortExpression="nume_complet" />
<asp:BoundField DataField="utilizator" HeaderText="Utilizator" SortExpression="utilizator" />
<asp:BoundField DataField="departament" HeaderText="Departament" SortExpression="departament" />
<asp:BoundField DataField="functie" HeaderText="Funcţie" SortExpression="functie" />
<asp:BoundField DataField="camera" HeaderText="Cameră" />
<asp:BoundField DataField="telefon" HeaderText="Telefon" />
<asp:CheckBoxField DataField="activ" HeaderText="Activ" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
