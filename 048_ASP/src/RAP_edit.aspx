<%@ Page Language="C#" Inherits="RAP_edit" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<html>
<head runat="server"><title>Editare raport</title></head>
<body>
<form id="frmRaport" runat="server">
<uc:TopMenu ID="uxMainMenu" runat="server" />
</form>
</body>
</html>
