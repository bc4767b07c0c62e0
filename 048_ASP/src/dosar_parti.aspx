<%@ Page Language="C#" Inherits="DosarParti" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<html>
<head runat="server"><title>Părţi</title>
<script type="text/javascript">function afisare_pagina(url) { document.location = url; }</script>
</head>
<body>
<uc:TopMenu ID="uxMainMenu" runat="server" />
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<asp:PlaceHolder ID="phCampuri" runat="server" />
</body>
</html>
