<%@ Page Language="C#" Inherits="AdminBackup" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<html>
<head runat="server"><title>Copie de siguranţă</title></head>
<body>
<form id="frmBackup" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<p>Utilizator SQL Server: <asp:TextBox ID="txbUsername" runat="server" />
<asp:RequiredFieldValidator ID="rfvUsername" runat="server" ControlToValidate="txbUsername" ErrorMessage="Completaţi utilizatorul." EnableClientScript="false" /></p>
<p>Parolă: <asp:TextBox ID="txbPassword" runat="server" TextMode="Password" />
<asp:RequiredFieldValidator ID="rfvPassword" runat="server" ControlToValidate="txbPassword" ErrorMessage="Completaţi parola." EnableClientScript="false" /></p>
<asp:Button ID="btnBackup" runat="server" Text="Copie de siguranţă" />
<p><asp:Literal ID="ltrLog" runat="server" /></p>
</form>
</body>
</html>
