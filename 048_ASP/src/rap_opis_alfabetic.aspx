<%@ Page Language="C#" Inherits="rap_opis_alfabetic" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcCombo" Src="~/controls/wcCombo.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<div id="divBasic" runat="server">
<div id="divTitle" runat="server" class="TitluPagina"></div>
<asp:PlaceHolder ID="PlaceHolder1" runat="server" />
<table>
<tr><td>Litera</td><td><asp:DropDownList ID="cmbOpis" runat="server" /></td></tr>
<tr><td>Numele părţii</td><td><asp:TextBox ID="txtNumeParte" runat="server" /> <asp:CheckBox ID="chkNumeNp" runat="server" Text="Cuvinte complete" /></td></tr>
<tr><td>Număr naţional</td><td><asp:TextBox ID="txtNumarDosar" runat="server" /></td></tr>
<tr><td>Data</td><td><uc:wcDateInput ID="WcData" runat="server" /></td></tr>
<tr><td>Materia</td><td><uc:wcCombo ID="WcComboIdCategorieCaz" runat="server" /></td></tr>
<tr><td>Obiectul</td><td><uc:wcCombo ID="WcComboObiectul" runat="server" /></td></tr>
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
<HeaderTemplate><table border="1" cellspacing="0"><tr><th>Nr.</th><th>Numele părţii</th><th>Calitatea</th><th>Dosar</th><th>Data</th><th>Obiect</th></tr></HeaderTemplate>
<ItemTemplate><tr>
<td><asp:Label ID="lblNrCrt" runat="server" /><asp:Label ID="lblID" runat="server" Visible="false" Text='<%# Eval("nume") %>' /></td>
<td><%# Eval("nume") %></td><td><%# FormatHelper(Eval("calitate"), "") %></td><td><%# Eval("numar_national") %></td>
<td><%# FormatHelper(Eval("data"), "") %></td><td><%# FormatHelper(Eval("obiect"), "") %></td>
</tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</div>
</asp:Content>
