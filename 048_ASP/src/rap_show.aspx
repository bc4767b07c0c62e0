<%@ Page Language="C#" Inherits="RAP_show" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<html>
<head runat="server"><title>Rapoarte</title></head>
<body>
<form id="frmRaport" runat="server">
<uc:TopMenu ID="uxMainMenu" runat="server" />
</form>
</body>
</html>
