<%@ Page Language="C#" Inherits="dosar_citativ_tiparire2" AutoEventWireup="false" %>
<html>
<head runat="server"><title>Citativ</title></head>
<body>
<form id="form1" runat="server">
<asp:PlaceHolder ID="phAntet" runat="server" />
<asp:PlaceHolder ID="phCitativData" runat="server" Visible="false" />
<asp:PlaceHolder ID="phCuNrComplet" runat="server" Visible="false">
<asp:PlaceHolder ID="phCuComplet" runat="server" Visible="false">
<table>
<asp:Repeater ID="rptJudecator" runat="server"><ItemTemplate><tr><td><%# Eval("functie") %></td><td><%# Eval("nume") %></td></tr></ItemTemplate></asp:Repeater>
<asp:Repeater ID="rptMagistrat" runat="server"><ItemTemplate><tr><td><%# Eval("functie") %></td><td><%# Eval("nume") %></td></tr></ItemTemplate></asp:Repeater>
<asp:Repeater ID="rptGrefier" runat="server"><ItemTemplate><tr><td><%# Eval("functie") %></td><td><%# Eval("nume") %></td></tr></ItemTemplate></asp:Repeater>
</table>
</asp:PlaceHolder>
</asp:PlaceHolder>
<asp:PlaceHolder ID="phParti" runat="server">
<table>
<asp:Repeater ID="rptParte" runat="server"><ItemTemplate><tr><td><%# Eval("nume") %></td><td><%# Eval("tipparteindosar") %> <%# Server.HtmlEncode(Convert.ToString(Eval("completare_tipcalitateparte"))) %></td><td><%# Eval("adresa") %></td><td><%# Eval("judet") %></td></tr></ItemTemplate></asp:Repeater>
</table>
</asp:PlaceHolder>
</form>
</body>
</html>
