<%@ Control Language="C#" Inherits="ixridex_CommunicationStatusControl" AutoEventWireup="false" %>
<asp:UpdatePanel ID="uxUpdatePanelSendStatus" runat="server">
<ContentTemplate>
<asp:Button ID="uxSendBTN" runat="server" Text="Transmite" OnClick="uxSendBTN_Click" />
<asp:Image ID="uxImageSendStatus" runat="server" Visible="false" />
<asp:Timer ID="uxTimerSendStatus" runat="server" Enabled="false" />
</ContentTemplate>
</asp:UpdatePanel>
