<%@ Page Language="C#" Inherits="ExecutionsTest" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<html>
<body>
<form id="form1" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" />
<asp:Literal ID="UserMessagesPlaceHolder" runat="server" />
<asp:TextBox ID="TextBox1" runat="server" />
<asp:Button ID="dd" runat="server" Text="OK" />
<asp:DropDownList ID="DropDownList1" runat="server" />
<asp:DropDownList ID="sssss" runat="server" />
</form>
</body>
</html>
