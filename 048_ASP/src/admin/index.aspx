<%@ Page Language="C#" Inherits="Index" AutoEventWireup="false" %>
<html>
<head runat="server"><title>Autentificare administrare</title></head>
<body>
<form id="form1" runat="server">
<asp:Label ID="lblMesaj" runat="server" />
<p>Utilizator: <asp:TextBox ID="utilizator" runat="server" /></p>
<p>Parolă: <asp:TextBox ID="parola" runat="server" TextMode="Password" /></p>
<asp:Button ID="btnLogin" runat="server" Text="Autentificare" />
</form>
</body>
</html>
