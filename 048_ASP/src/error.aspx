<%@ Page Language="C#" Inherits="ErrorPage" AutoEventWireup="false" %>
<html>
<head><title>Eroare</title></head>
<body>
<asp:Label ID="lblEroare" runat="server" />
</body>
</html>
