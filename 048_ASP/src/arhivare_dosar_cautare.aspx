<%@ Page Language="C#" Inherits="ArhivareDosarCautare" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<html>
<head runat="server"><title>Dosare arhivate</title></head>
<body>
<uc:TopMenu ID="uxMainMenu" runat="server" />
<asp:PlaceHolder ID="phCampuri" runat="server" />
</body>
</html>
