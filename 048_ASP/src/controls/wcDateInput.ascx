<%@ Control Language="C#" Inherits="_controls_wcDateInput" AutoEventWireup="false" %>
<asp:TextBox ID="date_z" runat="server" />/<asp:TextBox ID="date_l" runat="server" />/<asp:TextBox ID="date_a" runat="server" />
<asp:Image ID="date_imgcal" runat="server" />
<input type="hidden" id="date_hidden" runat="server" />
