<%@ Page Language="C#" Inherits="RapPar22_JudicialControlPractice" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcCombo" Src="~/controls/wcCombo.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Practica controlului judiciar</title></head>
<body>
<form id="form1" runat="server">
<div id="divBasic" runat="server">
<div id="divTitle" runat="server"></div>
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<table>
<tr><td>Data dosarului între</td><td><uc:wcDateInput ID="WcDateFrom" runat="server" /> şi <uc:wcDateInput ID="WcDateTo" runat="server" /></td></tr>
<tr><td>Număr unic</td><td><asp:TextBox ID="txtNrUnic" runat="server" /></td></tr>
<tr><td>Data primirii soluţiei între</td><td><uc:wcDateInput ID="WcDateSolFrom" runat="server" /> şi <uc:wcDateInput ID="WcDateSolTo" runat="server" /></td></tr>
<tr><td>Redactat de</td><td><uc:wcCombo ID="WcComboDactilograf" runat="server" /></td></tr>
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
<HeaderTemplate><table border="1" cellspacing="0"><tr><th>Nr. crt.</th><th>Număr dosar</th><th>Data dosarului</th><th>Obiect</th><th>Hotărârea</th><th>Redactat de</th><th>Instanţa de control</th><th>Dosarul instanţei de control</th><th>Soluţia de control</th><th>Data primirii</th></tr></HeaderTemplate>
<ItemTemplate><tr><td><asp:Label ID="lblNrCrt" runat="server" /><asp:Label ID="lblID" runat="server" Visible="false" Text='<%# Eval("ID") %>' /></td><td><%# Eval("NumarDosar") %></td><td><%# FormatHelper(Eval("DataDosar"), "") %></td><td><%# Eval("Obiect") %></td><td><%# Eval("TipHotarare") %> <%# Eval("NumarHotarare") %> / <%# FormatHelper(Eval("DataHotarare"), "") %></td><td><%# Eval("Redactor") %></td><td><%# Eval("InstantaControl") %></td><td><%# Eval("NumarDosarControl") %></td><td><%# Eval("SolutieControl") %> <%# Eval("NumarHotarareControl") %> / <%# FormatHelper(Eval("DataSolutieControl"), "") %></td><td><%# FormatHelper(Eval("DataPrimirii"), "") %></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</div>
</form>
</body>
</html>
