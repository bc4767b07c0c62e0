<%@ Page Language="C#" Inherits="AdminTipdocumentLocal" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Tipuri de documente</title></head>
<body>
<form id="frmTipDocumentLocal" runat="server" enctype="multipart/form-data">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<table>
<tr><td id="txtNumeLBL" runat="server">Nume</td><td><asp:TextBox ID="txbNume" runat="server" MaxLength="200" />
<asp:RequiredFieldValidator ID="rfvNume" runat="server" ControlToValidate="txbNume" ErrorMessage="Numele este necesar." EnableClientScript="false" Display="None" /></td></tr>
<tr><td>Şablon</td><td><asp:TextBox ID="txbCaleFisier" runat="server" MaxLength="200" /> <asp:FileUpload ID="fuFile" runat="server" /></td></tr>
<tr><td></td><td>
<asp:CheckBox ID="cbSe_editeaza" runat="server" Text="Se editează" />
<asp:CheckBox ID="cbNecesita_confirmare" runat="server" Text="Necesită confirmare" />
<asp:CheckBox ID="cbTip_in_dosar" runat="server" Text="În dosar" />
<asp:CheckBox ID="cbTip_cerere" runat="server" Text="Cerere" />
<asp:CheckBox ID="cbTip_incheiere" runat="server" Text="Încheiere" />
<asp:CheckBox ID="cbActive" runat="server" Text="Activ" />
<asp:CheckBox ID="cbIncoming" runat="server" Text="Intrare" />
<asp:CheckBox ID="cbOutgoing" runat="server" Text="Ieşire" />
</td></tr>
</table>
<court:CourtButton ID="btnAdauga" runat="server" Text="Adaugă" OnClick="btnAdauga_Click" />
<court:CourtButton ID="btnModifica" runat="server" Text="Modifică" OnClick="btnModifica_Click" />
<court:CourtButton ID="btnSterge" runat="server" Text="Şterge" CausesValidation="false" OnClick="btnSterge_Click" />
<court:CourtButton ID="btnSearch" runat="server" Text="Caută" CausesValidation="false" OnClick="btnSearch_Click" />
<asp:Button ID="btnComplete" runat="server" Text="Renunţă" CausesValidation="false" OnClick="btnComplete_Click" />
<ecris:CourtsGridView ID="gvTipDocumentLocal" runat="server" AutoGenerateColumns="false"
  OnPageIndexChanging="gvTipDocumentLocal_PageIndexChanging" OnSorting="gvTipDocumentLocal_Sorting">
<Columns>
<asp:TemplateField HeaderText="Nume" SortExpression="nume"><ItemTemplate><asp:HyperLink runat="server" NavigateUrl='<%# Eval("id", "tipdocument_local.aspx?id={0}") %>' Text='<%# Eval("nume") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Şablon" SortExpression="cale_fisier"><ItemTemplate><%# Eval("cale_fisier") %></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Activ" SortExpression="activ"><ItemTemplate><asp:CheckBox runat="server" Enabled="false" Checked='<%# Convert.ToBoolean(Eval("activ")) %>' /></ItemTemplate></asp:TemplateField>
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
