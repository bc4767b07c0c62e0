<%@ Page Language="C#" Inherits="rap_duplicate" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<html>
<head runat="server"><title>Dosare duplicate</title></head>
<body>
<form id="formular_duplicate" runat="server">
<uc:TopMenu ID="uxMainMenu" runat="server" />
<table id="Table1" runat="server">
<tr><td>Înregistrate între</td><td><uc:wcDateInput ID="dataInceput" runat="server" /> şi <uc:wcDateInput ID="dataSfarsit" runat="server" /></td></tr>
<tr><td colspan="2"><asp:Button ID="btbGenerate" runat="server" Text="Generează" /></td></tr>
</table>
<table id="tblHeader" runat="server"><tr><td>Dosare posibil duplicate</td></tr></table>
<asp:GridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" AllowSorting="true" OnSorting="TaskGridView_Sorting" OnRowDataBound="gridDataBound">
<Columns>
<asp:BoundField DataField="NrNational" HeaderText="Număr dosar" SortExpression="NrNational" />
<asp:BoundField DataField="DataInregistrarii" HeaderText="Data înregistrării" DataFormatString="{0:dd/MM/yyyy}" SortExpression="DataInregistrarii" />
<asp:BoundField DataField="Obiect" HeaderText="Obiect" SortExpression="Obiect" />
<asp:TemplateField HeaderText="Dosare similare"><ItemTemplate>
<asp:Repeater ID="DuplicateLinks" runat="server" OnItemDataBound="repeaterDataBound"><ItemTemplate><asp:HyperLink ID="DuplicateLink" runat="server" /> </ItemTemplate></asp:Repeater>
</ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
</form>
</body>
</html>
