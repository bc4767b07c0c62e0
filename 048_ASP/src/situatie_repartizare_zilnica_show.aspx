<%@ Page Language="C#" Inherits="ReportSituatieRepartizareZilnicaShow" AutoEventWireup="true" %>
<html>
<head runat="server"><title>Situaţia repartizării zilnice</title></head>
<body>
<form id="form1" runat="server">
<asp:LinkButton ID="lbWordExport" runat="server" Text="Export Word" />
<div id="ErrorMessage" runat="server"></div>
<asp:Repeater ID="rptMaster" runat="server">
<HeaderTemplate><table></HeaderTemplate>
<ItemTemplate>
<tr id="trHeaderDate" runat="server" visible="false"><td colspan="3"><b>Dosare înregistrate la <%# Eval("data_inregistrare", "{0:dd/MM/yyyy}") %></b></td></tr>
<tr id="trHeaderCols" runat="server" visible="false"><td>Şedinţa</td><td>Complet</td><td>Dosare</td></tr>
<tr><td><%# Eval("data", "{0:dd/MM/yyyy}") %></td><td><%# Eval("complet") %></td><td>
<asp:Repeater ID="rptDetail" runat="server"><ItemTemplate><asp:Literal ID="detailHeader" runat="server" Visible="false" /><%# Eval("numar_national") %> <%# Eval("tipstadiuprocesual") %> automat: <%# Eval("repartizat_automat") %> modificat: <%# Eval("IsModified") %><br /></ItemTemplate></asp:Repeater>
</td></tr>
</ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</form>
</body>
</html>
