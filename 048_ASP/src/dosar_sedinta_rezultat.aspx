<%@ Page Language="C#" Inherits="DosarSedintaRezultat" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcCombo" Src="~/controls/wcCombo.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<script type="text/javascript">
function afisare_pagina(url) { document.location = url; }
function CopyMinutaToHiddenField() { document.forms[0].minutes.value = document.getElementById('ctl00_ContentPlaceHolder1_tbxMinutes').value; }
</script>
<div id="divHiddenFields" runat="server"></div>
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<p>Şedinţa din <asp:HyperLink ID="hyperLinkSeadintaDinDataDe" runat="server" />, soluţia pentru dosarul <asp:HyperLink ID="hyperLinkSolutiaSedinteiPentruDosarul" runat="server" /></p>
<table>
<tr><td><asp:Label ID="lblTipDecizie" runat="server" Text="Tipul deciziei" /></td><td><asp:PlaceHolder ID="phDecizie" runat="server" /></td></tr>
<tr><td><asp:Label ID="data_p" runat="server" /></td><td><uc:wcDateInput ID="WcDateInput1" runat="server" /></td></tr>
<tr><td>Soluţia pe scurt</td><td><asp:TextBox ID="tbxInformatii" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td></td><td><court:CourtButton ID="btn_modifica" runat="server" Text="Salvează soluţia" ButtonAction="Modificare" /></td></tr>
<tr><td>Minuta</td><td><asp:TextBox ID="tbxMinutes" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td></td><td><court:CourtButton ID="btn_modifica_minutes" runat="server" Text="Salvează minuta" ButtonAction="Modificare" /> <court:CourtButton ID="btn_tipareste" runat="server" Text="Tipăreşte minuta" ButtonAction="Print" /></td></tr>
</table>
<table>
<tr><td><asp:Label ID="lblTipdocument" runat="server" Text="Tipul documentului" /></td><td><uc:wcCombo ID="WcComboTipdocument" runat="server" /></td></tr>
<tr><td><asp:Label ID="c_nr_doc" runat="server" /></td><td><asp:Label ID="lblNr_document" runat="server" /><asp:TextBox ID="tbxNr_document" runat="server" Visible="false" /></td></tr>
<tr><td><asp:Label ID="data_d" runat="server" /></td><td><uc:wcDateInput ID="WcDateInput3" runat="server" /></td></tr>
<tr><td><asp:Label ID="c_id_dactilograf" runat="server" /></td><td><uc:wcCombo ID="WcComboDactilograf" runat="server" /></td></tr>
<tr><td><asp:Label ID="data_conceptei" runat="server" /></td><td><uc:wcDateInput ID="WcDateInput4" runat="server" /></td></tr>
<tr><td><asp:Label ID="data_r" runat="server" /></td><td><uc:wcDateInput ID="WcDateInput2" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblReasonForNotEditing" runat="server" /></td><td><asp:TextBox ID="tbxReasonForDelayedEditing" runat="server" /></td></tr>
<tr><td></td><td><court:CourtButton ID="btn_adauga" runat="server" Text="Salvează documentul" ButtonAction="Adaugare" /></td></tr>
</table>
<table id="tableSendSolutionDocumentToEVDET" runat="server">
<tr><td><asp:Label ID="lblParte" runat="server" Text="Partea" /></td><td><uc:wcCombo ID="WcComboParte" runat="server" /><asp:Label ID="labelSendSolutionDocStatus" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblPenitenciar" runat="server" Text="Penitenciarul" /></td><td><uc:wcCombo ID="WcComboPenitenciar" runat="server" /></td></tr>
<tr><td></td><td><court:CourtButton ID="btn_SendDocToEVDET" runat="server" ButtonAction="Adaugare" /></td></tr>
</table>
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" DataKeyNames="id_document">
<Columns>
<asp:TemplateField HeaderText="Document"><ItemTemplate><a href="dosar_sedinta_rezultat.aspx?id_dosar=<%# Eval("id_dosar") %>&amp;id_sedinta=<%# Eval("id_sedinta") %>&amp;id_document=<%# Eval("id_document") %>&amp;id_tipdocument=<%# Eval("id_tipdocument") %>&amp;id_dactilograf=<%# Eval("id_personal_redactare") %>&amp;data_redactare=<%# Eval("fdata_redactare") %>&amp;data_document=<%# Eval("fdata") %>"><%# Eval("tipdocument") %></a></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Număr"><ItemTemplate><%# Eval("redactor_numar") %></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Data"><ItemTemplate><%# Eval("fdata") %></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Redactat de"><ItemTemplate><%# Eval("RedactatDe") %></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Data redactării"><ItemTemplate><%# Eval("fdata_redactare") %></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate>
<button id="btnModify" runat="server" type="button">Editează</button>
<button id="btnShow" runat="server" type="button">Vizualizează</button>
<court:CourtButton ID="btnDelete" runat="server" Text="Şterge" CommandName="Delete" CommandArgument='<%# Eval("id_document") %>' OnClick="btnDelete_Click" ButtonAction="Stergere" />
<asp:DropDownList ID="ddlParchet" runat="server" Visible="false" />
<asp:Button ID="btnSend" runat="server" Text="Expediază" Visible="false" CommandArgument='<%# Eval("id_document") %>' OnClick="btnSend_Click" />
</ItemTemplate></asp:TemplateField>
</Columns>
</ecris:CourtsGridView>
</asp:Content>
