<%@ Page Language="C#" Inherits="rap_DossierDocuments" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Documentele dosarului</title></head>
<body>
<form id="form1" runat="server">
<div id="divBasic" runat="server">
<div id="divTitle" runat="server"></div>
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<table>
<tr><td><asp:Label ID="lblNumarNational" runat="server" Text="Număr unic" /></td><td><asp:TextBox ID="txtNumarNational" runat="server" /></td></tr>
<tr><td>Data documentului între</td><td><uc:wcDateInput ID="WcDateFrom" runat="server" /> şi <uc:wcDateInput ID="WcDateTo" runat="server" /></td></tr>
<tr><td>Pagina</td><td><asp:RadioButton ID="rbA4" runat="server" GroupName="format" Text="A4" Checked="true" /><asp:RadioButton ID="rbA3" runat="server" GroupName="format" Text="A3" />
<asp:RadioButton ID="rbLandscape" runat="server" GroupName="orientare" Text="Landscape" Checked="true" /><asp:RadioButton ID="rbPortrait" runat="server" GroupName="orientare" Text="Portrait" /></td></tr>
</table>
<court:CourtButton ID="btnFiltreaza" runat="server" Text="Generează" ButtonAction="Print" />
</div>
<div id="divPreview" runat="server" visible="false">
<asp:Button ID="btnInapoi" runat="server" Text="Înapoi" />
<asp:HyperLink ID="hypDownloadDocument" runat="server" />
<asp:HiddenField ID="hiddenReportStamp" runat="server" />
<div id="divTitle2" runat="server"></div>
<asp:Repeater ID="Repeater1" runat="server">
<HeaderTemplate><table border="1" cellspacing="0"><tr><th>Nr. crt.</th><th>Tip document</th><th>Număr</th><th>Data</th><th>Descriere</th><th>Data redactării</th><th>Document de executare</th></tr></HeaderTemplate>
<ItemTemplate><tr><td><asp:Label ID="lblNrCrt" runat="server" /><asp:Label ID="lblID" runat="server" Visible="false" Text='<%# Eval("id_document") %>' /></td><td><%# Eval("tipdocument") %></td><td><%# Eval("numar") %></td><td><%# FormatHelper(Eval("data"), "") %></td><td><%# Eval("descriere") %></td><td><%# FormatHelper(Eval("data_redactare"), "") %></td><td><%# Convert.ToInt32(Eval("IsExecutionDocument")) == 1 ? "Da" : "Nu" %></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</div>
</form>
</body>
</html>
