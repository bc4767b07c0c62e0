<%@ Page Language="C#" Inherits="DosarCitative" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<html>
<head runat="server"><title>Citaţii, citative, comunicări</title></head>
<body>
<uc:TopMenu ID="uxMainMenu" runat="server" />
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<asp:PlaceHolder ID="phCampuri" runat="server" />
</body>
</html>
