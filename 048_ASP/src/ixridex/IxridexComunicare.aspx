<%@ Page Language="C#" Inherits="ixridex_IxridexComunicare" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="IxridexAdresaTribunal" Src="~/ixridex/IxridexAdresaTribunal.ascx" %>
<%@ Register TagPrefix="uc" TagName="IxridexListaParti" Src="~/ixridex/IxridexListaParti.ascx" %>
<html>
<head runat="server"><title>Comunicare IXRIDEX</title></head>
<body>
<form id="form1" runat="server">
<asp:Button ID="btnSaveWord" runat="server" Text="Salvează ca document Word" />
<asp:Button ID="btnSendToBPI" runat="server" Text="Trimite la BPI" />
<asp:Label ID="lblMesajInfo" runat="server" Visible="false" />
<asp:Label ID="lblMesajEroare" runat="server" Visible="false" />
<asp:Panel ID="panelComunicare" runat="server">
<uc:IxridexAdresaTribunal ID="IxridexAdresaTribunal1" runat="server" />
<p>Dosar nr. <asp:Literal ID="litNumarDosar" runat="server" /> <asp:Literal ID="litTermen" runat="server" /></p>
<p><asp:Literal ID="litNumeTribunal" runat="server" /> <asp:Literal ID="litSectie" runat="server" /></p>
<h3>COMUNICARE</h3>
<p>Sentinţa nr. <asp:Literal ID="litNumarSentinta" runat="server" /> din <asp:Literal ID="litDataSentinta" runat="server" /></p>
<p>Debitor: <asp:Literal ID="litDebitor" runat="server" />, <asp:Literal ID="litAdresaDebitor" runat="server" />
CUI <asp:Literal ID="litCodFiscal" runat="server" />, nr. de înmatriculare <asp:Literal ID="litNrRegCom" runat="server" /></p>
<uc:IxridexListaParti ID="IxridexListaParti1" runat="server" />
<p>Sentinţa nr. <asp:Literal ID="litNumarSentinta2" runat="server" /> din <asp:Literal ID="litDataSentinta2" runat="server" />, dosar nr. <asp:Literal ID="litNumarDosar2" runat="server" /></p>
<asp:Literal ID="litSentintaText" runat="server" />
</asp:Panel>
</form>
</body>
</html>
