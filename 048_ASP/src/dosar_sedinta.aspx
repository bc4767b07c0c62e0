<%@ Page Language="C#" Inherits="DosarSedinta" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<script type="text/javascript">
function submitform(page) { var f = document.forms[0]; f.action = page; f.submit(); }
</script>
<div id="divHiddenFields" runat="server"></div>
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<p>Şedinţa din <asp:Label ID="lblDataSedinta" runat="server" /> a dosarului <asp:HyperLink ID="hyperLinkDosarul" runat="server" /> <asp:HyperLink ID="hlListaSedintei" runat="server" Text="Lista şedinţei" /></p>
<table>
<tr id="trModificaComponentaComplet" runat="server"><td>Compunerea completului</td><td><asp:Button ID="btnModificaComponentaCompletuluiDJ" runat="server" Text="Modifică" /></td></tr>
<asp:Repeater ID="repComponentaCompletului" runat="server"><ItemTemplate><tr><td><%# Eval("Title") %></td><td><%# Eval("Nume") %></td><td><%# Eval("Functie") %></td></tr></ItemTemplate></asp:Repeater>
<tr><td>Procuror</td><td id="tdProcuror" runat="server"><asp:DropDownList ID="cmbProcuror" runat="server" /> <asp:Button ID="btnModificaProcuror" runat="server" Text="Salvează procurorul" /></td></tr>
<tr><td>Părţi în dosar</td><td id="tdCountPartiInDosar" runat="server"></td><td>prezente</td><td id="tdCountCarePrezente" runat="server"></td></tr>
<tr><td>Participanţi în dosar</td><td id="tdCountParticipantiInDosar" runat="server"></td><td>prezenţi</td><td id="tdCountCarePrezenti" runat="server"></td></tr>
</table>
<asp:Button ID="btnModificaPresentaLaSedintaDJ" runat="server" Text="Prezenţa la şedinţă" />
<asp:Panel ID="pnlSolutiaSedinteiDeJudecata" runat="server">
<table>
<tr><td>Soluţia</td><td id="tdSolutiaField" runat="server"></td><td><asp:HyperLink ID="hlRezultatSedinta" runat="server" Text="Stabileşte soluţia" /></td></tr>
<tr><td>Soluţia pe scurt</td><td id="tdSolutiaPeScurt" runat="server"></td></tr>
<tr><td>Data pronunţării</td><td id="tdSolutieDataPronuntarii" runat="server"></td></tr>
</table>
<table>
<tr><th>Document</th><th>Număr</th><th>Data</th><th>Redactat de</th><th>Data redactării</th></tr>
<asp:Repeater ID="repDocumentDeSolutionare" runat="server"><ItemTemplate><tr><td><%# Eval("DocumentDeSolutionare") %></td><td><%# Eval("Numar") %></td><td><%# Eval("DataDocument") %></td><td><%# Eval("RedactatDe") %></td><td><%# Eval("DataRedactarii") %></td></tr></ItemTemplate></asp:Repeater>
</table>
</asp:Panel>
<div id="testDiv" runat="server"></div>
</asp:Content>
