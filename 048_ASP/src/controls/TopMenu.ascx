<%@ Control Language="C#" Inherits="_controls_TopMenu" AutoEventWireup="false" %>
<script type="text/javascript">
function DisplaySubMenu(id, link) {
    var uls = document.getElementById('subMenu').getElementsByTagName('ul');
    for (var i = 0; i < uls.length; i++) uls[i].style.display = uls[i].id == id ? 'block' : 'none';
}
</script>
<div id="menuContainer" runat="server">
<img id="Img1" runat="server" alt="" />
<ul>
<asp:Repeater ID="rptRoot" runat="server">
<ItemTemplate><li><asp:PlaceHolder ID="phStart" runat="server" Visible="false"><a href='<%# Eval("Url") %>'><%# Eval("Title") %></a></asp:PlaceHolder><asp:PlaceHolder ID="phOthers" runat="server" Visible="false"><a id='nav1<%# Eval("Title") %>' href="javascript:" onclick="DisplaySubMenu('<%# Eval("Title") %>', this)"><%# Eval("Title") %></a></asp:PlaceHolder></li>
</ItemTemplate>
<FooterTemplate><li><a href='<%# ResolveUrlAdminClient("~/logout.aspx") %>'>Ieşire</a></li></FooterTemplate>
</asp:Repeater>
</ul>
<a id="helpLink" runat="server"><img id="Img3" runat="server" alt="" /></a>
<a id="helpLinkAdmin" runat="server"><img id="Img4" runat="server" alt="" /></a>
<div id="subMenu"><asp:PlaceHolder ID="phSubMenu" runat="server" /></div>
<asp:PlaceHolder ID="phScript" runat="server" Visible="false" />
</div>
