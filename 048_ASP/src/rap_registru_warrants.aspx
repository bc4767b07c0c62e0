<%@ Page Language="C#" Inherits="rap_registru_warrants" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcCombo" Src="~/controls/wcCombo.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<div id="divBasic" runat="server">
<div id="divTitle" runat="server" class="TitluPagina"></div>
<table>
<tr><td>Data</td><td><uc:wcDateInput ID="WcDataStart" runat="server" /> - <uc:wcDateInput ID="WcDataStop" runat="server" /></td></tr>
<tr><td>Tip document</td><td><uc:wcCombo ID="WcComboTipDocument" runat="server" /></td></tr>
<tr><td>Cale de atac</td><td><uc:wcCombo ID="WcComboTipStadiuProcesual" runat="server" /></td></tr>
<tr><td>Redactor</td><td><uc:wcCombo ID="WcComboRedactors" runat="server" /></td></tr>
<tr><td>Judecător</td><td><court:CourtDropDownListActive ID="ddlJudges" runat="server" /></td></tr>
<tr><td>Complet</td><td><uc:wcCombo ID="WcComboComplet" runat="server" /></td></tr>
<tr><td>Redactare</td><td><asp:RadioButtonList ID="rblSolutionEditingTimes" runat="server" AutoPostBack="true" RepeatDirection="Horizontal">
<asp:ListItem Value="0" Text="În curs de redactare" /><asp:ListItem Value="1" Text="Redactate la termen" /><asp:ListItem Value="2" Text="Cu redactare întârziată" />
</asp:RadioButtonList>
<asp:Panel ID="pnlReferencePeriod" runat="server"><asp:Label ID="lblRefDate" runat="server" Text="Redactate între" /> <uc:wcDateInput ID="diEditingDateFrom" runat="server" /> - <uc:wcDateInput ID="diEditingDateTo" runat="server" /></asp:Panel></td></tr>
<tr><td>Număr</td><td><asp:TextBox ID="txtNRtextbox" runat="server" /></td></tr>
<tr><td></td><td><asp:CheckBox ID="chkNoNumbersOnly" runat="server" Text="Fără număr" /> <asp:CheckBox ID="chk3DaysExpiration" runat="server" Text="Perioada critică (3 zile)" /></td></tr>
<tr><td>Pagina</td><td><asp:RadioButton ID="rbA4" runat="server" GroupName="format" Text="A4" Checked="true" /><asp:RadioButton ID="rbA3" runat="server" GroupName="format" Text="A3" />
<asp:RadioButton ID="rbPortrait" runat="server" GroupName="orientare" Text="Portret" Checked="true" /><asp:RadioButton ID="rbLandscape" runat="server" GroupName="orientare" Text="Peisaj" /></td></tr>
</table>
<court:CourtButton ID="btnFiltreaza" runat="server" Text="Filtrează" ButtonAction="Cauta" />
<court:CourtButton ID="btnPreview" runat="server" Text="Previzualizare" ButtonAction="Print" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="50">
<Columns>
<asp:TemplateField HeaderText="Număr"><ItemTemplate>
<asp:TextBox ID="txbNumar" runat="server" Enabled="false" Width="50" Text='<%# Eval("numar_int") %>' /><asp:Label ID="lblYear" runat="server" Visible="false" Text='<%# Eval("numar_year", "/{0}") %>' />
<asp:Label ID="lblOriginalNumber" runat="server" Visible="false" Text='<%# Eval("numar") %>' /><asp:Label ID="lblDocumentID" runat="server" Visible="false" Text='<%# Eval("id_document") %>' />
<asp:Label ID="lblRedactorID" runat="server" Visible="false" Text='<%# Eval("RedactorID") %>' /><asp:Label ID="lblProposedNumar" runat="server" Visible="false" Text='<%# Eval("proposed_numar") %>' />
</ItemTemplate></asp:TemplateField>
<asp:ButtonField ButtonType="Button" CommandName="EditButtonField" Text="Propune" />
<asp:ButtonField ButtonType="Button" CommandName="SaveButtonField" Text="Salvează" />
<asp:BoundField DataField="numar_national" HeaderText="Dosar" />
<asp:BoundField DataField="tipdocument" HeaderText="Tip document" />
<asp:BoundField DataField="data" HeaderText="Data" DataFormatString="{0:dd/MM/yyyy}" />
<asp:BoundField DataField="RedactorName" HeaderText="Redactor" />
<asp:BoundField DataField="numar_full" HeaderText="Număr complet" />
<asp:BoundField DataField="data_conceptei" HeaderText="Data conceptului" DataFormatString="{0:dd/MM/yyyy}" />
<asp:BoundField DataField="reasonForDelayedEditing" HeaderText="Motivul amânării redactării" />
<asp:BoundField DataField="DaysToGo" HeaderText="Zile rămase" />
</Columns>
</ecris:CourtsGridView>
</div>
<div id="divPreview" runat="server" visible="false">
<asp:Button ID="btnInapoi" runat="server" Text="Înapoi" />
Pagini: <asp:Label ID="lblNumberOfPages" runat="server" /> Pagina curentă: <asp:Label ID="lblCurrentPage" runat="server" />
<asp:DropDownList ID="comboPages" runat="server" AutoPostBack="true" />
Documentul Word: <asp:HyperLink ID="hypDownloadDocument" runat="server" />
<asp:HiddenField ID="hiddenReportStamp" runat="server" />
<div id="divTitle2" runat="server" style="text-align:center;"></div>
<asp:Repeater ID="Repeater1" runat="server">
<HeaderTemplate><table border="1" cellspacing="0"><tr><th>Nr.</th><th>Număr</th><th>Dosar</th><th>Tip document</th><th>Data</th><th>Redactor</th><th>Data conceptului</th></tr></HeaderTemplate>
<ItemTemplate><tr>
<td><asp:Label ID="lblNrCrt" runat="server" /><asp:Label ID="lblID" runat="server" Visible="false" Text='<%# Eval("id_document") %>' /></td>
<td><%# GetNumarFull(Eval("numar_int"), Eval("numar_year"), Eval("numar")) %></td><td><%# Eval("numar_national") %></td><td><%# Eval("tipdocument") %></td>
<td><%# FormatHelper(Eval("data"), "") %></td><td><%# FormatHelper(Eval("RedactorName"), "") %></td><td><%# FormatHelper(Eval("data_conceptei"), "") %></td>
</tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</div>
</asp:Content>
