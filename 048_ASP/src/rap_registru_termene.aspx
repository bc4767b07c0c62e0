<%@ Page Language="C#" Inherits="rap_registru_termene" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcCombo" Src="~/controls/wcCombo.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<div id="divBasic" runat="server">
<div id="divTitle" runat="server" class="TitluPagina"></div>
<table>
<tr><td><asp:Label ID="lblDataSedinta" runat="server" Text="Data şedinţei" /></td><td><asp:Calendar ID="Calendar1" runat="server" />
<uc:wcDateInput ID="WcData" runat="server" /> <court:CourtButton ID="btnAlege" runat="server" Text="Alege" ButtonAction="Cauta" />
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder3" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblComplet" runat="server" Text="Complet" /></td><td><uc:wcCombo ID="WcComboIdComplet" runat="server" /><uc:wcMessagePlaceholder ID="WcMessagePlaceholder2" runat="server" /></td></tr>
<tr><td>Stadiu procesual</td><td><uc:wcCombo ID="WcComboTipStadiuProcesual" runat="server" /></td></tr>
<tr><td>Pagina</td><td><asp:RadioButton ID="rbA4" runat="server" GroupName="format" Text="A4" Checked="true" /><asp:RadioButton ID="rbA3" runat="server" GroupName="format" Text="A3" />
<asp:RadioButton ID="rbPortrait" runat="server" GroupName="orientare" Text="Portret" Checked="true" /><asp:RadioButton ID="rbLandscape" runat="server" GroupName="orientare" Text="Peisaj" /></td></tr>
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
<HeaderTemplate><table border="1" cellspacing="0"><tr><th>Nr.</th><th>Dosar</th><th>Data înregistrării</th><th>Parte</th><th>Obiect</th><th>Stadiu procesual</th><th>Termenul anterior</th><th>Soluţia</th></tr></HeaderTemplate>
<ItemTemplate><tr>
<td><asp:Label ID="lblNrCrt" runat="server" /><asp:Label ID="lblID" runat="server" Visible="false" Text='<%# Eval("id_dosar") %>' /></td>
<td><%# Eval("numar_national") %></td><td><%# DataInregistrarii((long)Eval("id_dosar")) %></td><td><%# ParteInDosar((long)Eval("id_dosar")) %></td>
<td><%# FormatHelper(Eval("obiect"), "") %></td><td><%# FormatHelper(Eval("tipstadiuprocesual"), "") %></td>
<td><%# TermenAnterior((long)Eval("id_dosar"), (DateTime)Eval("data")) %></td><td><%# FormatHelper(Eval("solutie"), "") %></td>
</tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</div>
</asp:Content>
