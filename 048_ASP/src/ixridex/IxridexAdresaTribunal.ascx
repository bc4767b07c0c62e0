<%@ Control Language="C#" Inherits="ixridex_IxridexAdresaTribunal" AutoEventWireup="false" %>
<p><asp:Literal ID="litTribunal" runat="server" /><br /><asp:Literal ID="litSectie" runat="server" /><br /><asp:Literal ID="litAdresa" runat="server" /></p>
