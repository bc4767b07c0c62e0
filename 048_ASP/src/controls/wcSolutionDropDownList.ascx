<%@ Control Language="C#" Inherits="_controls_wcSolutionDropDownList" AutoEventWireup="false" %>
<asp:Label ID="uxSelectedText" runat="server" />
<asp:HiddenField ID="uxSelectedValue" runat="server" />
<asp:Label ID="uxSelectedTextFull" runat="server" />
<asp:TreeView ID="uxSolutionsTreeView" runat="server" />
