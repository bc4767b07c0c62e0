<%@ Page Language="C#" Inherits="DosarRelatie" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcAltNrDosar" Src="~/controls/wcAltNrDosar.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcCombo" Src="~/controls/wcCombo.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Relaţiile dosarului</title></head>
<body>
<form id="form1" runat="server">
<uc:wcAltNrDosar ID="WcAltNrDosar1" runat="server" />
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:PlaceHolder ID="phIdRelatie" runat="server" />
<table>
<tr><td>Destinaţia</td><td><asp:RadioButtonList ID="rblTipDestinatie" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="0" Text="Dosar" Selected="True" /><asp:ListItem Value="1" Text="Lucrare" /></asp:RadioButtonList></td></tr>
<tr><td><asp:Label ID="lblTitle" runat="server" Text="Număr unic dosar" /></td><td><asp:TextBox ID="txbNumarDestinatie" runat="server" />
<asp:RequiredFieldValidator ID="rfvNumarDestinatie" runat="server" ControlToValidate="txbNumarDestinatie" ErrorMessage="Introduceţi numărul." /></td></tr>
<tr><td>Relaţia</td><td><asp:TextBox ID="txbTipRelatie" runat="server" /></td></tr>
<tr><td>Modul de legare</td><td><uc:wcCombo ID="WcComboWaysOfRelatingDossiers" runat="server" /></td></tr>
</table>
<court:CourtButton ID="btnAdd" runat="server" Text="Adaugă" ButtonAction="Adaugare" />
<court:CourtButton ID="btnModify" runat="server" Text="Modifică" ButtonAction="Modificare" />
<court:CourtButton ID="btnDelete" runat="server" Text="Şterge" ButtonAction="Stergere" CausesValidation="false" />
<ecris:CourtsGridView ID="gvDosarRelatie" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateField HeaderText="Sursa"><ItemTemplate><asp:LinkButton ID="blShow" runat="server" CausesValidation="false" CommandArgument='<%# Eval("id_relatie") %>' OnCommand="blShow_Click" Text='<%# Eval("numar_sursa") %>' /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="numar_destinatie" HeaderText="Destinaţia" />
<asp:BoundField DataField="tiprelatie" HeaderText="Relaţia" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
