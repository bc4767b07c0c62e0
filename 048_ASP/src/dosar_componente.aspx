<%@ Page Language="C#" Inherits="DosarComponente" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<html>
<head runat="server"><title>Dosare componente</title></head>
<body>
<form id="form1" runat="server">
<uc:TopMenu ID="uxMainMenu" runat="server" />
<asp:PlaceHolder ID="phCampuri" runat="server" />
</form>
</body>
</html>
