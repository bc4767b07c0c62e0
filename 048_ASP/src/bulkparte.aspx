<%@ Page Language="C#" Inherits="BulkParte" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Import părţi</title></head>
<body>
<form id="form1" runat="server">
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<div id="divError" runat="server" class="mesajEroare"></div>
<div id="divInfo" runat="server" class="mesajInformare"></div>
<p><asp:LinkButton ID="btnDownloadFile" runat="server" Text="Descarcă modelul fişierului de import" /></p>
<p>Fişierul (.xls, foile „parte fizica” şi „parte juridica”): <asp:FileUpload ID="fuImport" runat="server" />
<court:CourtButton ID="btnImport" runat="server" ButtonAction="Adaugare" /></p>
<p><asp:LinkButton ID="btnErrorListHTML" runat="server" Text="Lista rândurilor importate (HTML)" />
<asp:LinkButton ID="btnErrorListTXT" runat="server" Text="Lista rândurilor importate (text)" /></p>
<div id="divOutput" runat="server"></div>
</form>
</body>
</html>
