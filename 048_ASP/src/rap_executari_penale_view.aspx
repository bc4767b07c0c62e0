<%@ Page Language="C#" Inherits="rap_executari_penale_view" %>
<html>
<head runat="server"><title>Raport executări penale</title></head>
<body>
<form id="frmReport" runat="server">
<h1>Raport executări penale</h1>
</form>
</body>
</html>
