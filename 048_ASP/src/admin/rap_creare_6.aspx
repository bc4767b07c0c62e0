<%@ Page Language="C#" Inherits="AdminRAPCreare6" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<html>
<head runat="server"><title>Asistent creare raport</title></head>
<body>
<form id="frmRaport" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
</form>
</body>
</html>
