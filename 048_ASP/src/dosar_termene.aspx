<%@ Page Language="C#" Inherits="DosarTermene" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<html>
<head runat="server"><title>Termene</title></head>
<body>
<form id="form1" runat="server">
<uc:TopMenu ID="uxMainMenu" runat="server" />
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<asp:PlaceHolder ID="phCampuri" runat="server" />
</form>
</body>
</html>
