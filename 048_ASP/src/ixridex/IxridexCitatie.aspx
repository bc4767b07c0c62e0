<%@ Page Language="C#" Inherits="ixridex_IxridexCitatie" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="IxridexAdresaTribunal" Src="~/ixridex/IxridexAdresaTribunal.ascx" %>
<%@ Register TagPrefix="uc" TagName="IxridexListaParti" Src="~/ixridex/IxridexListaParti.ascx" %>
<html>
<head runat="server"><title>Citaţie IXRIDEX</title></head>
<body>
<form id="form1" runat="server">
<asp:Button ID="btnSaveWord" runat="server" Text="Salvează ca document Word" />
<asp:Button ID="btnSendToBPI" runat="server" Text="Trimite la BPI" />
<asp:Label ID="lblMesajInfo" runat="server" Visible="false" />
<asp:Label ID="lblMesajEroare" runat="server" Visible="false" />
<asp:Panel ID="panelCitatie" runat="server">
<uc:IxridexAdresaTribunal ID="IxridexAdresaTribunal1" runat="server" />
<p>Dosar nr. <asp:Literal ID="litNumarDosar" runat="server" />, termen <asp:Literal ID="litTermen" runat="server" /></p>
<h3>CITAŢIE</h3>
<p>Emisă <asp:Literal ID="litDataCitatie" runat="server" /></p>
<p>Debitor: <asp:Literal ID="litDebitor" runat="server" />, <asp:Literal ID="litAdresaDebitor" runat="server" /></p>
<uc:IxridexListaParti ID="IxridexListaParti1" runat="server" />
<p>Sunteţi chemat la complet <asp:Literal ID="litComplet" runat="server" />, în <asp:Literal ID="litDataSedinta" runat="server" />, ora <asp:Literal ID="litOraSedinta" runat="server" />.</p>
</asp:Panel>
</form>
</body>
</html>
