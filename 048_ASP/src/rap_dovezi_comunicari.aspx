<%@ Page Language="C#" Inherits="rap_dovezi_comunicari" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<html>
<head runat="server"><title>Dovezi de comunicare</title></head>
<body>
<form id="frmRaport" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" />
</form>
</body>
</html>
