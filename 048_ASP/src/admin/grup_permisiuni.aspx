<%@ Page Language="C#" Inherits="AdminGrupPermisiuni" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Grupuri de permisiuni</title></head>
<body>
<form id="frmGrupuri" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" OnPageIndexChanging="CourtsGridView1_PageIndexChanging" OnSorting="CourtsGridView1_Sorting">
<Columns>
<asp:HyperLinkField DataTextField="nume" DataNavigateUrlFields="id" DataNavigateUrlFormatString="grup_permisiuni.aspx?id_grup={0}" HeaderText="Grup" SortExpression="nume" />
<asp:BoundField DataField="descriere" HeaderText="Descriere" />
<asp:BoundField DataField="nr" HeaderText="Interfeţe" SortExpression="nr" />
</Columns>
</ecris:CourtsGridView>
<asp:PlaceHolder ID="phCampuri" runat="server" />
<input type="submit" name="btnAdauga" value="Adaugă grup" onclick="this.form.actiune.value='adauga';" />
<input type="submit" name="btnSalveaza" value="Salvează" onclick="this.form.actiune.value='modifica';" />
</form>
</body>
</html>
