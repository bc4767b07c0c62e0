<%@ Control Language="C#" Inherits="_controls_Executions_DossierObjectFrameworkRow" AutoEventWireup="false" %>
<asp:HiddenField ID="uxNomeclatoreAttributeID" runat="server" />
<asp:HiddenField ID="uxHasSiblingRows" runat="server" />
<asp:HiddenField ID="uxAssociationTypeListPreviousValue" runat="server" />
<asp:HiddenField ID="uxIsPenult" runat="server" />
<asp:HiddenField ID="uxDBObjectID" runat="server" />
<table>
<tr><td id="uxRowIndex" runat="server" rowspan="3"><asp:Label ID="uxRecordIndexLabel" runat="server" /></td>
<td>Art. <asp:TextBox ID="uxArticleTextBox" runat="server" /> ind. <asp:TextBox ID="uxArticleIndexTextBox" runat="server" />
alin. <asp:TextBox ID="uxAlineatTextBox" runat="server" /> ind. <asp:TextBox ID="uxAlineatIndexTextBox" runat="server" />
pct. <asp:TextBox ID="uxPunctTextBox" runat="server" /> ind. <asp:TextBox ID="uxPunctIndexTextBox" runat="server" />
teza <asp:TextBox ID="uxTezaTextBox" runat="server" /> ind. <asp:TextBox ID="uxTezaIndexTextBox" runat="server" />
lit. <asp:TextBox ID="uxLiteraTextBox" runat="server" /> ind. <asp:TextBox ID="uxLiteraIndexTextBox" runat="server" /></td></tr>
<tr><td><asp:DropDownList ID="uxActNormativList" runat="server" /> <asp:Label ID="uxSelectedAttributeName" runat="server" /> <asp:DropDownList ID="uxAssociationTypeList" runat="server" /></td></tr>
<tr><td><asp:Button ID="uxSearchButton" runat="server" /><div id="divSearchResults" runat="server"></div></td></tr>
<asp:Repeater ID="uxSearchResultsRepeater" runat="server">
<ItemTemplate><tr><td><asp:HiddenField ID="uxSerachResultObjectIdHiddenField" runat="server" Value='<%# Eval("id") %>' /><asp:Label ID="uxSearchResultAttributesLabel" runat="server" /><asp:Button ID="uxSearchResultButton" runat="server" OnClick="uxSearchResultButton_Click" /></td></tr></ItemTemplate>
</asp:Repeater>
<tr id="uxNoSearchResultsMessage" runat="server" visible="false"><td>Nu s-au găsit încadrări.</td></tr>
<tr id="uxToManyRecordsMessage" runat="server" visible="false"><td>Prea multe rezultate; restrângeţi căutarea.</td></tr>
</table>
