<%@ Page Language="C#" Inherits="RepartizareDosare" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Repartizare dosare</title></head>
<body>
<form id="frmRepartizareDosare" runat="server">
<uc:TopMenu ID="uxMainMenu" runat="server" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:Panel ID="pnlNormal" runat="server">
<p>Dosare de repartizat: <asp:Literal ID="ltrCounter" runat="server" /></p>
<asp:Repeater ID="rptTipStadiuMaster" runat="server" OnItemDataBound="rptTipStadiuMaster_ItemDataBound">
<ItemTemplate><div><%# Eval("tipstadiuprocesual") %>: <%# Eval("Counter") %>
<asp:Repeater ID="rptTipStadiuDetail" runat="server"><ItemTemplate> [<%# Eval("tiptermen") %>: <%# Eval("Counter") %>]</ItemTemplate></asp:Repeater></div>
</ItemTemplate>
</asp:Repeater>
<asp:PlaceHolder ID="phOverloadPanels" runat="server">
<p><asp:Literal ID="ltrPrompt" runat="server" /></p>
<asp:Button ID="btnOverload" runat="server" Text="Da, se depăşeşte complexitatea" OnCommand="btnOverload_Click" />
<asp:Button ID="btnPostPone" runat="server" Text="Nu, se amână cu 7 zile" OnCommand="btnPostPone_Click" />
</asp:PlaceHolder>
<table><tr id="trButtons" runat="server"><td>
<court:CourtButton ID="btnRepartizare" runat="server" Text="Repartizare" />
<court:CourtButton ID="btnPrint" runat="server" Text="Tipărire" OnClick="btnPrint_Click" />
</td></tr></table>
<ecris:CourtsGridView ID="gvRepartizareDosare" runat="server" AutoGenerateColumns="false" OnPageIndexChanging="gvRepartizareDosare_PageIndexChanging" OnSorting="gvRepartizareDosare_Sorting">
<Columns>
<asp:BoundField DataField="numar_national" HeaderText="Număr dosar" SortExpression="numar_national" />
<asp:BoundField DataField="tipstadiuprocesual" HeaderText="Stadiu procesual" SortExpression="tipstadiuprocesual" />
<asp:BoundField DataField="tipobiectdosar" HeaderText="Obiect" SortExpression="tipobiectdosar" />
<asp:BoundField DataField="complet" HeaderText="Complet" SortExpression="complet" />
<asp:BoundField DataField="sedinta_data" HeaderText="Şedinţa" DataFormatString="{0:dd/MM/yyyy}" SortExpression="sedinta_data" />
<asp:CheckBoxField DataField="succes" HeaderText="Repartizat" SortExpression="succes" />
<asp:BoundField DataField="mesaj" HeaderText="Mesaj" />
<asp:BoundField DataField="motiv" HeaderText="Motivul modificării" />
</Columns>
</ecris:CourtsGridView>
</asp:Panel>
<asp:Panel ID="pnlPrint" runat="server" Visible="false">
<asp:Button ID="btnBack" runat="server" Text="Înapoi" OnClick="btnBack_Click" />
<asp:GridView ID="gvPrint" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="numar_national" HeaderText="Număr dosar" />
<asp:BoundField DataField="tipstadiuprocesual" HeaderText="Stadiu procesual" />
<asp:BoundField DataField="tipobiectdosar" HeaderText="Obiect" />
<asp:BoundField DataField="complet" HeaderText="Complet" />
<asp:BoundField DataField="sedinta_data" HeaderText="Şedinţa" DataFormatString="{0:dd/MM/yyyy}" />
<asp:CheckBoxField DataField="succes" HeaderText="Repartizat" />
<asp:BoundField DataField="mesaj" HeaderText="Mesaj" />
<asp:BoundField DataField="motiv" HeaderText="Motivul modificării" />
</Columns>
</asp:GridView>
</asp:Panel>
</form>
</body>
</html>
