<%@ Control Language="C#" Inherits="_controls_wcAltNrDosar" AutoEventWireup="false" %>
<asp:TextBox ID="tbxAltNrDosar" runat="server" /><asp:HiddenField ID="hfPreviousNrDosar" runat="server" />
<asp:Button ID="btnSearchNrDosar" runat="server" Text="Caută" /><asp:Label ID="lblNrDosarError" runat="server" />
