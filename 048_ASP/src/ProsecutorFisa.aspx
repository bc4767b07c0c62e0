<%@ Page Language="C#" Inherits="ProsecutorFisa" AutoEventWireup="false" %>
<html>
<head runat="server"><title>Fişa procurorului</title></head>
<body>
<form id="form1" runat="server">
<div id="divContent" runat="server"></div>
</form>
</body>
</html>
