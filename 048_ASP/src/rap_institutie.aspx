<%@ Page Language="C#" Inherits="rap_institutie" AutoEventWireup="false" %>
<html>
<head runat="server"><title>Lista instanţelor de judecată</title></head>
<body>
<table><tr><td id="tdHyperlink" runat="server"></td></tr></table>
<div id="divOutput" runat="server"></div>
</body>
</html>
