<%@ Page Language="C#" Inherits="dosar_camerapreliminara_tiparire" AutoEventWireup="false" %>
<html>
<head runat="server"><title>Cameră preliminară - comunicări</title></head>
<body>
<form id="form1" runat="server">
<asp:Repeater ID="comunicari" runat="server" OnItemDataBound="comunicariDataBound">
<ItemTemplate>
<asp:PlaceHolder ID="phAntet" runat="server" />
<asp:Panel ID="completPanel" runat="server">Termen de formulare a cererilor şi excepţiilor: <%# Eval("termenFormulareCereri") %> zile</asp:Panel>
<h3>COMUNICARE</h3>
<p>Către <asp:Label ID="destinatar" runat="server" Text='<%# Eval("NumeParte") %>' />, <asp:Label ID="adresaDestinatar" runat="server" /></p>
<p><asp:Label ID="numeNumit" runat="server" Text='<%# Eval("NumeParte") %>' />, <%# Eval("tipparteindosar") %><asp:Label ID="domiciliuUpdated" runat="server" /></b></p>
<asp:Table ID="rechizitoriuTable" runat="server"><asp:TableRow><asp:TableCell>Vi se comunică rechizitoriul la data de <%# Eval("dataComunicareRechizitoriu", "{0:dd.MM.yyyy}") %>.</asp:TableCell></asp:TableRow></asp:Table>
<asp:Label ID="txtDetaliiComunicare" runat="server" />
<h4>DOVADA DE PRIMIRE</h4>
<p><asp:Label ID="destinatar3" runat="server" Text='<%# Eval("NumeParte") %>' />, <asp:Label ID="adresaNumitului" runat="server" /></p>
<p><asp:Label ID="numeNumit3" runat="server" Text='<%# Eval("NumeParte") %>' />, <asp:Label ID="adresaNumitului2" runat="server" /></p>
<asp:Label ID="txtDetaliiDovadaPrimire" runat="server" />
<asp:Table ID="tblSfarsit" runat="server"><asp:TableRow ID="hide3"><asp:TableCell><hr /></asp:TableCell></asp:TableRow></asp:Table>
<asp:Label ID="pageBreakFin1" runat="server" />
</ItemTemplate>
</asp:Repeater>
</form>
</body>
</html>
