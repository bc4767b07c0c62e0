<%@ Page Language="C#" Inherits="Raport_Export" AutoEventWireup="false" %>
<html>
<head runat="server"><title>Export</title></head>
<body>
<div id="divOutput" runat="server"></div>
</body>
</html>
