<%@ Page Language="C#" Inherits="InteractionExternal" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcAltNrDosar" Src="~/controls/wcAltNrDosar.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Interacţiune externă</title></head>
<body>
<form id="form1" runat="server">
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<div id="divTitle" runat="server"></div>
<uc:wcAltNrDosar ID="WcAltNrDosar1" runat="server" />
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<asp:Label ID="lblNr" runat="server" Text="Număr publicare" /> <asp:TextBox ID="tbxNrPublicare" runat="server" />
<asp:Label ID="lblDateOfPublish" runat="server" Text="Data publicării" /> <uc:wcDateInput ID="WcDateOfPublish" runat="server" />
<asp:Label ID="Label1" runat="server" Text="Număr dovadă" /> <asp:TextBox ID="tbxNrDovada" runat="server" />
<asp:Label ID="Label2" runat="server" Text="Data dovezii" /> <uc:wcDateInput ID="WcDateOfProof" runat="server" />
<court:CourtButton ID="btnFiltreaza" runat="server" Text="Filtrează" ButtonAction="Cauta" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" OnRowDataBound="CourtsGridView1_DataBound">
<Columns>
<asp:BoundField DataField="NumarPublicare" HeaderText="Număr publicare" />
<asp:BoundField DataField="DataPublicare" HeaderText="Data publicării" DataFormatString="{0:dd.MM.yyyy}" />
<asp:BoundField DataField="NumarDovada" HeaderText="Număr dovadă" />
<asp:BoundField DataField="DataDovada" HeaderText="Data dovezii" DataFormatString="{0:dd.MM.yyyy}" />
<asp:TemplateField HeaderText="Vizualizat">
<ItemTemplate>
<asp:Button ID="butVizualizat" runat="server" Text="Confirmă vizualizarea" CommandArgument='<%# Eval("Id") %>' OnCommand="ConfirmaActiune" />
<asp:Label ID="lblVizualizat" runat="server" Text="Vizualizat" />
</ItemTemplate>
</asp:TemplateField>
<asp:TemplateField>
<ItemTemplate>
<asp:Button ID="butBuletin" runat="server" Text="Buletin" CommandArgument='<%# Eval("Id") %>' OnCommand="VizualizeazaDocument" />
<asp:Button ID="butDovada" runat="server" Text="Descarcă dovada" CommandArgument='<%# Eval("Id") %>' OnCommand="DescarcaDocument" />
</ItemTemplate>
</asp:TemplateField>
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
