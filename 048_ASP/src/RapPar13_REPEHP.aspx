<%@ Page Language="C#" Inherits="RapPar13_REPEHP" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcCombo" Src="~/controls/wcCombo.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<html>
<head runat="server"><title>REPEHP</title></head>
<body>
<form id="form1" runat="server">
<div id="divBasic" runat="server">
<div id="divTitle" runat="server"></div>
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<table>
<tr><td>Registrul</td><td><uc:wcCombo ID="WcComboExecutionsRegistryBooks" runat="server" /></td></tr>
<tr><td>Înregistrate între</td><td><uc:wcDateInput ID="WcDateFrom" runat="server" /> şi <uc:wcDateInput ID="WcDateTo" runat="server" /></td></tr>
<tr><td>Pagina</td><td><asp:RadioButton ID="rbA4" runat="server" GroupName="format" Text="A4" Checked="true" /><asp:RadioButton ID="rbA3" runat="server" GroupName="format" Text="A3" />
<asp:RadioButton ID="rbLandscape" runat="server" GroupName="orientare" Text="Landscape" Checked="true" /><asp:RadioButton ID="rbPortrait" runat="server" GroupName="orientare" Text="Portrait" /></td></tr>
</table>
<court:CourtButton ID="btnFiltreaza" runat="server" Text="Generează" ButtonAction="Print" />
</div>
<div id="divPreview" runat="server" visible="false">
<asp:Button ID="btnInapoi" runat="server" Text="Înapoi" />
Pagini: <asp:Label ID="lblNumberOfPages" runat="server" /> Pagina curentă: <asp:Label ID="lblCurrentPage" runat="server" />
<asp:DropDownList ID="comboPages" runat="server" AutoPostBack="true" />
<asp:HyperLink ID="hypDownloadDocument" runat="server" />
<asp:HiddenField ID="hiddenReportStamp" runat="server" />
<div id="divTitle2" runat="server"></div>
<asp:Repeater ID="Repeater1" runat="server">
<HeaderTemplate><table border="1" cellspacing="0"><tr><th>Nr. crt.</th><th>Nr. execuţie</th><th>Număr dosar</th><th>Hotărârea</th><th>Persoana condamnată</th><th>Condamnarea</th><th>Pedepse complementare, măsuri</th><th>Căi de atac</th><th>Comunicarea hotărârii</th><th>Rămasă definitivă</th><th>Organul căruia i s-a transmis</th><th>Punerea în executare</th><th>Confirmarea începerii executării</th><th>Acte de executare</th><th>Data transferului</th><th>Închisă</th></tr></HeaderTemplate>
<ItemTemplate><tr><td><asp:Label ID="lblNrCrt" runat="server" /><asp:Label ID="lblExecutionID" runat="server" Visible="false" Text='<%# Eval("id_execution") %>' /></td><td><%# Eval("NumarExecutare") %></td><td><asp:Label ID="lblNumarNational" runat="server" Text='<%# Eval("numar_national") %>' /><asp:Label ID="lblDossier_ID" runat="server" Visible="false" Text='<%# Eval("Dossier_ID") %>' /></td><td><%# Eval("DocumentTypeName") %> <%# Eval("DocumentNumber") %> / <%# FormatHelper(Eval("SessionDate"), "") %><br /><%# getJudecatorName(Eval("N_ResponsiblyJudicator_ID")) %></td><td><%# Eval("Person_FullName") %><br /><%# GetDomiciliul(Eval("Person_Addresses"), Eval("Person_IsArested"), Eval("Person_IsInMilitaryService")) %></td><td><%# GetCondamnare(Eval("id_execution"), Eval("N_WayOfExecution_ID"), Eval("WayOfExecution_Name"), Eval("AttempPeriod_Years"), Eval("AttempPeriod_Months"), Eval("AttempPeriod_Days"), Eval("ObligationsIDs"), Eval("N_ReeducationCenter_ID"), Eval("WorkPlace"), Eval("Minutes")) %></td><td><%# GetPedepseComplimentare(Convert.ToInt64(Eval("id_execution")), Eval("ComplimentaryPunishmentsIDs"), Eval("ParallerPunishmentsIDs"), Eval("N_EducativeMeasures_ID"), Eval("SafetyMeasuresIDs")) %></td><td><%# GetCaiDeAtac(Eval("id_execution")) %></td><td><asp:Label ID="lblComunicareaHotarari1" runat="server" /> <asp:Label ID="lblComunicareaHotarari2" runat="server" /> <asp:Label ID="lblComunicareaHotarari3" runat="server" /></td><td><%# FormatHelper(Eval("DateWhenDecisionBecameFinal"), "") %></td><td><%# GetOrganulCaruiaTransmis(Eval("id_execution")) %></td><td><%# GetPunereaInExecutarePedepsePrincipale(Eval("id_execution")) %><%# GetPunereaInExecutare(Eval("id_execution")) %></td><td><%# GetConfirmaIncepereExecutare(Eval("id_execution")) %><%# ShowLabeledValue("Număr:", Eval("ConfirmationOfBegining_Number")) %> <%# GetInstitutionNume(Eval("ConfirmationOfBegining_Institution")) %></td><td><%# GetActionTermAndDocumentNumber(Eval("id_execution")) %><%# GetComunicareaHotarariiDefinitive(Eval("id_execution")) %></td><td><asp:Label ID="lblTransferDate" runat="server" /></td><td><%# Get19(Eval("IsClosed"), Eval("ClosingComments")) %></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</div>
</form>
</body>
</html>
