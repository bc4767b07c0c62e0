<%@ Page Language="C#" Inherits="rap_registru_informativ" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<div id="divBasic" runat="server">
<div id="divTitle" runat="server" class="TitluPagina"></div>
<table>
<tr><td><asp:Label ID="lblDepartment" runat="server" Text="Departament" /></td><td><asp:ListBox ID="lstDepartment" runat="server" SelectionMode="Multiple" /></td></tr>
<tr><td>Înregistrate între</td><td><uc:wcDateInput ID="WcDateFrom" runat="server" /> - <uc:wcDateInput ID="WcDateTo" runat="server" /></td></tr>
<tr><td>Pagina</td><td><asp:RadioButton ID="rbA4" runat="server" GroupName="format" Text="A4" Checked="true" /><asp:RadioButton ID="rbA3" runat="server" GroupName="format" Text="A3" />
<asp:RadioButton ID="rbPortrait" runat="server" GroupName="orientare" Text="Portret" Checked="true" /><asp:RadioButton ID="rbLandscape" runat="server" GroupName="orientare" Text="Peisaj" /></td></tr>
</table>
<court:CourtButton ID="btnFiltreaza" runat="server" Text="Previzualizare" ButtonAction="Print" />
</div>
<div id="divPreview" runat="server" visible="false">
<asp:Button ID="btnInapoi" runat="server" Text="Înapoi" />
Pagini: <asp:Label ID="lblNumberOfPages" runat="server" /> Pagina curentă: <asp:Label ID="lblCurrentPage" runat="server" />
<asp:DropDownList ID="comboPages" runat="server" AutoPostBack="true" />
Documentul Word: <asp:LinkButton ID="hypDownloadDocument" runat="server" />
<asp:HiddenField ID="hiddenReportStamp" runat="server" />
<div id="divTitle2" runat="server" style="text-align:center;"></div>
<asp:Repeater ID="Repeater1" runat="server">
<HeaderTemplate><table border="1" cellspacing="0"><tr><th>Nr.</th><th>Dosar</th><th>Data</th><th>Părţi</th><th>Obiect</th><th>Termene</th><th>Hotărâri</th><th>Circuit extern</th><th>Circuit intern</th><th>Relaţii între dosare</th><th>Dosare componente</th></tr></HeaderTemplate>
<ItemTemplate><tr>
<td><asp:Label ID="lblNrCrt" runat="server" /><asp:Label ID="lblID" runat="server" Visible="false" Text='<%# Eval("id_dosar") %>' /></td>
<td><%# Eval("numar_national") %></td><td><%# FormatHelper(Eval("data"), "") %></td>
<td><asp:Repeater ID="nestedParti" runat="server"><ItemTemplate><%# Eval("nume") %> (<%# Eval("calitate") %>)<br /></ItemTemplate></asp:Repeater></td>
<td><%# FormatObiect(FormatHelper(Eval("denumire_obiect"), sNULLs), FormatHelper(Eval("obiectdosar"), sNULLs), FormatHelper(Eval("obiect"), sNULLs)) %></td>
<td><asp:Repeater ID="nestedSedinta" runat="server"><ItemTemplate><%# FormatHelper(Eval("data1"), "") %> <%# Eval("complet") %> <%# FormatHelper(Eval("solutie_sumar"), "") %><br /></ItemTemplate></asp:Repeater></td>
<td><asp:Repeater ID="nestedNumarHotarare" runat="server"><ItemTemplate><%# FormatHelper(Eval("numar"), "") %> / <%# FormatHelper(Eval("data"), "") %><br /></ItemTemplate></asp:Repeater></td>
<td><asp:Repeater ID="nestedCircuitExtern" runat="server"><ItemTemplate><%# FormatCircuitExtern(FormatHelper(Eval("data_iesire"), sNULLs), FormatHelper(Eval("institutie_destinatie"), sNULLs), FormatHelper(Eval("data_intrare"), sNULLs), FormatHelper(Eval("institutie_sursa"), sNULLs)) %></ItemTemplate></asp:Repeater></td>
<td><asp:Repeater ID="nestedCircuitIntern" runat="server"><ItemTemplate><%# FormatCircuitIntern(FormatHelper(Eval("in_out"), sNULLs), FormatHelper(Eval("locatie_sursa"), sNULLs), FormatHelper(Eval("locatie_destinatie"), sNULLs), FormatHelper(Eval("data_operatie"), sNULLs)) %><br /></ItemTemplate></asp:Repeater></td>
<td><asp:Repeater ID="nestedRelatiiIntreDosare" runat="server"><ItemTemplate><%# Eval("tiprelatie") %> <%# Eval("numar_destinatie") %><br /></ItemTemplate></asp:Repeater></td>
<td><asp:Repeater ID="nestedDosareComponente" runat="server"><ItemTemplate><%# FormatDosareComponente(FormatHelper(Eval("numar"), sNULLs), FormatHelper(Eval("institutie"), sNULLs), FormatHelper(Eval("data"), sNULLs), FormatHelper(Eval("nr_volume"), sNULLs), FormatHelper(Eval("numar_decizie"), ""), FormatHelper(Eval("data_decizie"), sNULLs)) %><br /></ItemTemplate></asp:Repeater></td>
</tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</div>
</asp:Content>
