<%@ Control Language="C#" Inherits="_controls_Executions_ExecutionInfoLabelExt" AutoEventWireup="false" %>
<table><tr>
<td><asp:Label ID="uxQuickRefRegistryBookValue" runat="server" /> <asp:Label ID="uxQuickRefExecutionNumberValue" runat="server" />
<asp:Image ID="uxQuickRefExecutionIncomingIndicator" runat="server" ImageUrl="~/imagesNEW/Incoming_small.gif" Visible="false" ToolTip="Primită" /></td>
<td>Dosar: <a id="uxQuickRefDossierNumberValue" runat="server"></a></td>
<td>Persoana: <a id="uxQuickRefPersonValue" runat="server"></a></td>
<td><asp:Label ID="uxQuickRefExecutionStageValue" runat="server" /></td>
<td><a id="uxQuickRefDocumentValue" runat="server"></a></td>
<td>Nr. executare instanţa superioară: <asp:Label ID="uxQuickRefHigherExecutionNumberValue" runat="server" /> primită la <asp:Label ID="uxQuickRefHigherExecutionReceivedDateValue" runat="server" /></td>
</tr></table>
