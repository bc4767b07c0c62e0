<%@ Page Language="C#" Inherits="rap_executari_civile2" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Raport executări civile</title></head>
<body>
<form id="frmReport" runat="server">
<uc:TopMenu ID="uxMainMenu" runat="server" />
<div id="dvPagetitle" runat="server"><h1>Raport executări civile</h1></div>
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<table id="tblFilters" runat="server">
<tr><td>Modalitatea de executare</td><td><asp:RadioButtonList ID="rblExecutionMode" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="0" Text="Modalitatea 0" /><asp:ListItem Value="1" Text="Modalitatea 1" /></asp:RadioButtonList></td></tr>
<tr><td>Birou executor</td><td><court:CourtDropDownListActive ID="cddlBirouExecutor" runat="server" /></td></tr>
<tr><td>Denumire titlu</td><td><court:CourtDropDownListActive ID="cddlDenumire" runat="server" /></td></tr>
<tr><td>Stadiu procesual</td><td><court:CourtDropDownListActive ID="cddlTipStadiu" runat="server" /></td></tr>
<tr><td>De la data</td><td><uc:wcDateInput ID="dpDateFrom" runat="server" /></td></tr>
<tr><td>Până la data</td><td><uc:wcDateInput ID="dpDateTo" runat="server" /></td></tr>
<tr><td>Număr dosar</td><td><asp:TextBox ID="txbnumar_national" runat="server" /></td></tr>
<tr><td></td><td><asp:Button ID="btbGenerate" runat="server" Text="Generează" /></td></tr>
</table>
<table id="tblHeader" runat="server" visible="false">
<tr><td><h1>Raport executări civile</h1></td><td><asp:Button ID="btnBack" runat="server" Text="Înapoi" OnClick="btnBack_Click" /></td></tr>
</table>
<asp:Repeater ID="rptCivilReportOutput" runat="server" OnItemDataBound="rptCivilReportOutput_ItemDataBound">
<ItemTemplate>
<h2>Dosar <%# Eval("numar_national") %> din <%# Eval("data", "{0:dd.MM.yyyy}") %></h2>
<asp:Repeater ID="rptCivilReportOutputDetail" runat="server" OnItemDataBound="rptCivilReportOutputDetail_ItemDataBound">
<HeaderTemplate><table class="executari"><tr><th>Birou executor</th><th>Dosar executor</th><th>Tip executare</th><th>Încetare</th><th>Modalitate încetare</th><th>Titluri</th></tr></HeaderTemplate>
<ItemTemplate><tr><td><%# nuNULL(Eval("birou_executor")) %></td><td><%# nuNULL(Eval("numar_dosar_executor")) %></td><td><%# nuNULL(Eval("tipexecutare")) %></td><td><%# Eval("data_incetare_executor", "{0:dd.MM.yyyy}") %></td><td><%# nuNULL(Eval("modalitate_incetare_executor")) %></td><td>
<asp:Repeater ID="rptCivilReportTitlu0" runat="server" OnItemDataBound="rptCivilReportTitlu_ItemDataBound">
<ItemTemplate><div class="titlu">Titlu: <%# nuNULL(Eval("denumire")) %>; <%# nuNULL(Eval("tipexecutareobligatie")) %>; obligaţia: <%# nuNULL(Eval("obligatia_de_executat")) %>; înregistrat la <%# Eval("data_inregistrare", "{0:dd.MM.yyyy}") %>
<asp:Repeater ID="rptCivilReportPlati" runat="server"><ItemTemplate><div class="plata">Plată: <%# Eval("suma") %> <%# Eval("mentiuni") %></div></ItemTemplate></asp:Repeater></div></ItemTemplate>
</asp:Repeater>
<asp:Repeater ID="rptCivilReportTitlu1" runat="server" OnItemDataBound="rptCivilReportTitlu_ItemDataBound">
<ItemTemplate><div class="titlu">Titlu: <%# nuNULL(Eval("denumire")) %>; proces-verbal: <%# nuNULL(Eval("proces_verbal_contraventie")) %>; obligaţia: <%# nuNULL(Eval("obligatia_de_executat")) %>; înregistrat la <%# Eval("data_inregistrare", "{0:dd.MM.yyyy}") %></div></ItemTemplate>
</asp:Repeater></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
<asp:Repeater ID="rptCivilReportParte" runat="server">
<HeaderTemplate><h3>Părţi</h3><ul></HeaderTemplate>
<ItemTemplate><li class="parte"><%# Eval("nume") %> (<%# nuNULL(Eval("tipparteindosar")) %>)</li></ItemTemplate>
<FooterTemplate></ul></FooterTemplate>
</asp:Repeater>
<asp:Repeater ID="rptCivilReportTermeneJudecata" runat="server">
<HeaderTemplate><h3>Termene de judecată</h3><ul></HeaderTemplate>
<ItemTemplate><li><%# Eval("data", "{0:dd.MM.yyyy}") %> <%# nuNULL(Eval("tipdecizie")) %></li></ItemTemplate>
<FooterTemplate></ul></FooterTemplate>
</asp:Repeater>
<asp:Repeater ID="rptCivilReportDocuments" runat="server">
<HeaderTemplate><h3>Documente</h3><ul></HeaderTemplate>
<ItemTemplate><li class="document"><%# Eval("tipdocument") %> nr. <%# Eval("numar") %> din <%# Eval("data", "{0:dd.MM.yyyy}") %>, emitent/destinatar: <%# GetEmitdest(Convert.ToInt64(Eval("id_document"))) %></li></ItemTemplate>
<FooterTemplate></ul></FooterTemplate>
</asp:Repeater>
<asp:Repeater ID="rptCivilReportTermene" runat="server" OnItemDataBound="rptCivilReportTermene_ItemDataBound">
<HeaderTemplate><h3>Termene</h3><ul></HeaderTemplate>
<ItemTemplate><li><%# Eval("data", "{0:dd.MM.yyyy}") %> <%# nuNULL(Eval("tipdecizie")) %> <%# nuNULL(Eval("solutie_sumar")) %> <%# Eval("data_pronuntare", "{0:dd.MM.yyyy}") %>
<asp:Repeater ID="rptCivilReportTermeneSolutia" runat="server"><ItemTemplate> <%# Eval("tipdocument") %> nr. <%# Eval("numar") %> din <%# Eval("data", "{0:dd.MM.yyyy}") %></ItemTemplate></asp:Repeater></li></ItemTemplate>
<FooterTemplate></ul></FooterTemplate>
</asp:Repeater>
<asp:Repeater ID="rptCivilReportCaideatac" runat="server">
<HeaderTemplate><h3>Căi de atac</h3><ul></HeaderTemplate>
<ItemTemplate><li class="caleatac"><%# Eval("tipcaleatac") %> declarat de <%# nuNULL(Eval("declarator")) %> la <%# Eval("data_declarare", "{0:dd.MM.yyyy}") %> împotriva: <%# nuNULL(Eval("impotriva_tipdecizie")) %> <%# nuNULL(Eval("impotriva_institutie")) %> nr. <%# nuNULL(Eval("impotriva_decizie_numar")) %> din <%# Eval("impotriva_decizie_data", "{0:dd.MM.yyyy}") %>; soluţia: <%# nuNULL(Eval("solutie_tipdecizie")) %> <%# nuNULL(Eval("solutie_institutie")) %> nr. <%# nuNULL(Eval("solutie_numar")) %> din <%# Eval("solutie_data", "{0:dd.MM.yyyy}") %> <%# nuNULL(Eval("solutie_pe_scurt")) %></li></ItemTemplate>
<FooterTemplate></ul></FooterTemplate>
</asp:Repeater>
<asp:Repeater ID="rptCivilReportCircuitExtern" runat="server">
<HeaderTemplate><h3>Circuitul dosarului</h3><ul></HeaderTemplate>
<ItemTemplate><li><%# nuNULL(Eval("institutie_sursa")) %> <%# Eval("data_iesire", "{0:dd.MM.yyyy}") %> &rarr; <%# nuNULL(Eval("institutie_destinatie")) %> <%# Eval("data_intrare", "{0:dd.MM.yyyy}") %> <%# nuNULL(Eval("motiv")) %></li></ItemTemplate>
<FooterTemplate></ul></FooterTemplate>
</asp:Repeater>
</ItemTemplate>
</asp:Repeater>
</form>
</body>
</html>
