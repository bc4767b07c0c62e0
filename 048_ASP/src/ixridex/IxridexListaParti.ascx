<%@ Control Language="C#" Inherits="ixridex_IxridexListaParti" AutoEventWireup="false" %>
<asp:Repeater ID="repeaterParti" runat="server">
<ItemTemplate><p><b><%# Eval("Nume") %></b>, <%# Eval("TipParte") %>, <%# Eval("adresa") %></p></ItemTemplate>
</asp:Repeater>
