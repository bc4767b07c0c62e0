<%@ Page Language="C#" Inherits="AdminExcludedDistributionDays" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Zile excluse de la repartizare</title></head>
<body>
<form id="frmExcludedDistributionDays" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:HiddenField ID="hfID" runat="server" />
<asp:HiddenField ID="hfPersonalID" runat="server" />
<table>
<tr><td>Data</td><td><uc:wcDateInput ID="dpDate" runat="server" /></td></tr>
<tr><td>Motiv</td><td><asp:TextBox ID="txaReason" runat="server" TextMode="MultiLine" /></td></tr>
</table>
<court:CourtButton ID="btnAdd" runat="server" Text="Adaugă" />
<court:CourtButton ID="btnModify" runat="server" Text="Modifică" Visible="false" />
<court:CourtButton ID="btnDelete" runat="server" Text="Şterge" Visible="false" />
<court:CourtButton ID="btnSearch" runat="server" Text="Caută" />
<court:CourtButton ID="btnReset" runat="server" Text="Resetează" Visible="false" />
<ecris:CourtsGridView ID="gvExcludedDistributionDays" runat="server" AutoGenerateColumns="false" OnPageIndexChanging="gvExcludedDistributionDays_PageIndexChanging" OnSorting="gvExcludedDistributionDays_Sorting">
<Columns>
<asp:TemplateField HeaderText="Data" SortExpression="ExcludedDay"><ItemTemplate><asp:LinkButton ID="lbDate" runat="server" OnCommand="lbDate_Command" CommandArgument='<%# Eval("id") %>' Text='<%# Eval("ExcludedDay", "{0:dd/MM/yyyy}") %>' /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="Reason" HeaderText="Motiv" SortExpression="Reason" />
<asp:BoundField DataField="CreationDate" HeaderText="Data înregistrării" DataFormatString="{0:dd/MM/yyyy}" SortExpression="CreationDate" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
