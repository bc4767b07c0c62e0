<%@ Page Language="C#" Inherits="RapPar17_ValuesAndOffenceObjects" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Registrul valorilor şi obiectelor infracţiunilor</title></head>
<body>
<form id="form1" runat="server">
<div id="divBasic" runat="server">
<div id="divTitle" runat="server"></div>
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<table>
<tr><td>Data dosarului între</td><td><uc:wcDateInput ID="WcDateFrom" runat="server" /> şi <uc:wcDateInput ID="WcDateTo" runat="server" /></td></tr>
<tr><td>Pagina</td><td><asp:RadioButton ID="rbA4" runat="server" GroupName="format" Text="A4" Checked="true" /><asp:RadioButton ID="rbA3" runat="server" GroupName="format" Text="A3" />
<asp:RadioButton ID="rbLandscape" runat="server" GroupName="orientare" Text="Landscape" Checked="true" /><asp:RadioButton ID="rbPortrait" runat="server" GroupName="orientare" Text="Portrait" /></td></tr>
</table>
<court:CourtButton ID="btnFiltreaza" runat="server" Text="Generează" ButtonAction="Print" />
</div>
<div id="divPreview" runat="server" visible="false">
<asp:Button ID="btnInapoi" runat="server" Text="Înapoi" />
Pagini: <asp:Label ID="lblNumberOfPages" runat="server" /> Pagina curentă: <asp:Label ID="lblCurrentPage" runat="server" />
<asp:DropDownList ID="comboPages" runat="server" AutoPostBack="true" />
<asp:HyperLink ID="hypDownloadDocument" runat="server" />
<asp:HiddenField ID="hiddenReportStamp" runat="server" />
<div id="divTitle2" runat="server"></div>
<asp:Repeater ID="Repeater1" runat="server">
<HeaderTemplate><table border="1" cellspacing="0"><tr><th>Nr. crt.</th><th>Număr dosar</th><th>Data dosarului</th><th>Obiect</th><th>Părţi</th><th>Sursa dosarului</th><th>Valori şi obiecte</th></tr></HeaderTemplate>
<ItemTemplate><tr><td><asp:Label ID="lblNrCrt" runat="server" /><asp:Label ID="lblID" runat="server" Visible="false" Text='<%# Eval("id_dosar") %>' /></td><td><%# Eval("numar_national") %></td><td><%# FormatHelper(Eval("data"), "") %></td><td><%# Eval("obiect") %></td><td><%# Eval("parti") %></td><td><%# SursaDosarul(Convert.ToInt64(Eval("id_dosar"))) %></td><td><%# DescriptionOfValues() %></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</div>
</form>
</body>
</html>
