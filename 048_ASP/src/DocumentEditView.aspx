<%@ Page Language="C#" Inherits="DocumentEditView" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<html>
<head runat="server"><title>Document</title></head>
<body>
<form id="frmLog" runat="server">
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
</form>
</body>
</html>
