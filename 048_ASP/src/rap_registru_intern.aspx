<%@ Page Language="C#" Inherits="rap_registru_intern" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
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
<HeaderTemplate><table border="1" cellspacing="0"><tr><th>Nr.</th><th>Dosar</th><th>Data</th><th>Organul de cercetare</th><th>Prima instanţă</th><th>Părţi</th><th>Obiect</th><th>Termene</th><th>Documente</th><th>Calea de atac</th><th>Dosare componente</th><th>Soluţia</th></tr></HeaderTemplate>
<ItemTemplate><tr>
<td><asp:Label ID="lblNrCrt" runat="server" /><asp:Label ID="lblID" runat="server" Visible="false" Text='<%# Eval("id_dosar") %>' /></td>
<td><%# Eval("numar_national") %></td><td><%# FormatHelper(Eval("data"), "") %></td>
<td><%# GetOrganCercetare((long)Eval("id_dosar")) %></td><td><%# GetPrimaInstanta((int)Eval("id_tipcategoriecaz"), (long)Eval("id_dosar")) %></td>
<td><asp:Repeater ID="nestedParti" runat="server"><ItemTemplate><asp:Label ID="lblRepPartiCounter" runat="server" /> <%# Eval("nume") %> (<%# Eval("tipparteindosar") %>) <%# Eval("adresa") %><br /></ItemTemplate></asp:Repeater></td>
<td><%# FormatHelper(Eval("denumire_obiect"), "") %> <%# FormatHelper(Eval("obiect"), "") %></td>
<td><asp:Repeater ID="nestedTermene" runat="server"><ItemTemplate><%# FormatHelper(Eval("Termene"), "") %> <%# Eval("Complete") %><br /></ItemTemplate></asp:Repeater></td>
<td><asp:Repeater ID="nestedDocumenteInDosar" runat="server"><ItemTemplate><asp:Label ID="lblDocumentCounter" runat="server" /> <%# Eval("tipdocument") %> <%# Eval("numar") %> <%# FormatHelper(Eval("data"), "") %><br /></ItemTemplate></asp:Repeater></td>
<td><%# GetCaleAtac((long)Eval("id_dosar")) %></td>
<td><asp:Repeater ID="nestedDosareComponente" runat="server"><ItemTemplate><%# Eval("numar") %> <%# Eval("institutie") %> <%# Eval("sectia") %> <%# FormatHelper(Eval("data"), "") %><br /></ItemTemplate></asp:Repeater></td>
<td><%# FormatHelper(Eval("solutie"), "") %> <%# FormatHelper(Eval("data_solutionare"), "") %></td>
</tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</div>
</asp:Content>
