<%@ Page Language="C#" Inherits="Rap_Amanare_Registry" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<div id="divBasic" runat="server">
<div id="divTitle" runat="server" class="TitluPagina"></div>
<table>
<tr><td>Create între</td><td><uc:wcDateInput ID="WcDateFrom" runat="server" /> - <uc:wcDateInput ID="WcDateTo" runat="server" /></td></tr>
<tr><td>Ordonate după</td><td><asp:DropDownList ID="uxSortColumnList" runat="server">
<asp:ListItem Value="Amanare_Year,Amanare_registry_number" Text="Numărul din registru" /><asp:ListItem Value="s_DateCreated" Text="Data creării" />
<asp:ListItem Value="ExecutionNumberYear,ExecutionNumber" Text="Numărul executării" /><asp:ListItem Value="DossierNumarNational" Text="Dosarul" />
</asp:DropDownList> <asp:DropDownList ID="uxSortOrderList" runat="server"><asp:ListItem Value="ASC" Text="crescător" /><asp:ListItem Value="DESC" Text="descrescător" /></asp:DropDownList></td></tr>
<tr><td>Pagina</td><td><asp:RadioButton ID="rbA4" runat="server" GroupName="format" Text="A4" Checked="true" /><asp:RadioButton ID="rbA3" runat="server" GroupName="format" Text="A3" />
<asp:RadioButton ID="rbPortrait" runat="server" GroupName="orientare" Text="Portret" /><asp:RadioButton ID="rbLandscape" runat="server" GroupName="orientare" Text="Peisaj" Checked="true" /></td></tr>
</table>
<court:CourtButton ID="btnFiltreaza" runat="server" Text="Previzualizare" ButtonAction="Print" />
</div>
<div id="divPreview" runat="server" visible="false">
<asp:Button ID="btnInapoi" runat="server" Text="Înapoi" />
Pagini: <asp:Label ID="lblNumberOfPages" runat="server" /> Pagina curentă: <asp:Label ID="lblCurrentPage" runat="server" />
<asp:DropDownList ID="comboPages" runat="server" AutoPostBack="true" />
Documentul Word: <asp:HyperLink ID="hypDownloadDocument" runat="server" />
<asp:HiddenField ID="hiddenReportStamp" runat="server" />
<div id="divTitle2" runat="server" style="text-align:center;"></div>
<asp:Repeater ID="Repeater1" runat="server">
<HeaderTemplate><table border="1" cellspacing="0"><tr><th>Nr. registru</th><th>Data creării</th><th>Executarea</th><th>Dosarul</th><th>Acţiunea</th><th>Perioada suspendării</th><th>De la</th><th>Până la</th><th>Închisoare</th><th>Amenda</th><th>Mandatul</th><th>Observaţii</th></tr></HeaderTemplate>
<ItemTemplate><tr>
<td><asp:Label ID="lblAmanareIndex" runat="server" /></td><td><%# FormatHelper(Eval("s_DateCreated"), "") %></td><td><asp:Label ID="lblExecutionNumber" runat="server" /></td>
<td><%# FormatHelper(Eval("DossierNumarNational"), "") %></td><td><%# FormatHelper(Eval("N_ActionTypeIDName"), "") %></td><td><asp:Label ID="lblSunspensionPeriod" runat="server" /></td>
<td><%# FormatHelper(Eval("ActionDate"), "") %></td><td><%# FormatHelper(Eval("ActionEndDate"), "") %></td><td><asp:Label ID="lblImprisonmentPeriod" runat="server" /></td>
<td><asp:Label ID="lblPenalFine" runat="server" /></td><td><%# FormatHelper(Eval("WarrantNumber"), "") %></td><td><%# FormatHelper(Eval("Observations"), "") %></td>
</tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</div>
</asp:Content>
