<%@ Page Language="C#" Inherits="dosar_asociere_responsabil" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Asocierea responsabililor</title></head>
<body>
<form id="form1" runat="server">
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:PlaceHolder ID="phFiltru" runat="server" />
<court:CourtButton ID="btnSearch" runat="server" Text="Caută" ButtonAction="Cauta" OnClick="btnSearch_Click" />
<asp:Button ID="btnClearFilter" runat="server" Text="Goleşte filtrul" OnClick="btnClearFilter_Click" />
<ecris:NewCourtGridView ID="gvDossier" runat="server" AutoGenerateColumns="false" OnPageIndexChanging="gvDossier_PageIndexChanging" OnSorting="gvDossier_Sorting">
<Columns>
<asp:TemplateField><ItemTemplate><input type="checkbox" name='chk_dosar_<%# Container.DisplayIndex %>' value='<%# Eval("id_dosar") %>' /></ItemTemplate></asp:TemplateField>
<asp:HyperLinkField DataTextField="numar_national" DataNavigateUrlFields="id_dosar" DataNavigateUrlFormatString="dosar_info_generale.aspx?id_dosar={0}" HeaderText="Număr dosar" SortExpression="numar_national" />
<asp:BoundField DataField="data" HeaderText="Data" DataFormatString="{0:dd.MM.yyyy}" SortExpression="data" />
<asp:BoundField DataField="nume_complet" HeaderText="Complet" />
<asp:BoundField DataField="Responsabil" HeaderText="Judecător responsabil" />
<asp:BoundField DataField="tipobiectdosar" HeaderText="Obiect" />
</Columns>
</ecris:NewCourtGridView>
<p>Judecător responsabil <asp:DropDownList ID="id_presedinte" runat="server" /> Persoane de alertat <asp:ListBox ID="lstAltePersAlertabile" runat="server" SelectionMode="Multiple" />
<court:CourtButton ID="btnAssign" runat="server" Text="Asociază" ButtonAction="Modificare" OnClick="btnAssign_Click" /></p>
</form>
</body>
</html>
