<%@ Control Language="C#" Inherits="_controls_Executions_TransferStatusControl" AutoEventWireup="false" %>
<asp:UpdatePanel ID="uxUpdatePanelSendStatus" runat="server"><ContentTemplate>
<asp:Timer ID="uxTimerSendStatus" runat="server" Enabled="false" />
<asp:Button ID="uxSendBTN" runat="server" OnClick="uxSendBTN_Click" />
<asp:Label ID="uxErrorPlaceHolder" runat="server" CssClass="MesajEroare" Visible="false" />
<div id="ContainerForTranferStatus" runat="server">
<asp:Image ID="uxImageSendStatus" runat="server" ImageUrl="~/imagesNEW/progress.gif" Visible="false" />
<asp:Label ID="uxLabelSendStatus" runat="server" />
<asp:Label ID="uxLabelSystemInfo" runat="server" />
<asp:Label ID="uxLabelCustomMessage" runat="server" />
</div>
</ContentTemplate></asp:UpdatePanel>
