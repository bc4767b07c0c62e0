<%@ Control Language="C#" Inherits="_controls_wcMessagePlaceholder" AutoEventWireup="false" %>
<div id="divSystemMessages" runat="server"></div>
