<%@ Control Language="C#" Inherits="_controls_Executions_ExpandableSectionTitle" AutoEventWireup="false" %>
<style type="text/css">.inv { display: none; }</style>
<div id="HeaderElement" runat="server" class="TitluFormular">
<asp:Label ID="uxSectionTitleLabel" runat="server" />
<asp:HyperLink ID="uxExpandableLink" runat="server" />
<asp:Image ID="uxExpandStateImage" runat="server" />
<asp:HiddenField ID="uxExpandableRegionHidden" runat="server" />
</div>
