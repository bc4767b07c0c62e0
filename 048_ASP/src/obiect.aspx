<%@ Page Language="C#" Inherits="Obiect" AutoEventWireup="false" MasterPageFile="~/ClientMasterPageSimple.master" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcCombo" Src="~/controls/wcCombo.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<div id="divHiddenFields" runat="server">
<asp:HiddenField ID="hidObiectSearch" runat="server" />
<asp:HiddenField ID="hidMaterieSearch" runat="server" />
</div>
<table>
<tr><td>Obiect</td><td><asp:TextBox ID="txtObjectName" runat="server" /></td></tr>
<tr><td>Materie</td><td><uc:wcCombo ID="WcComboIdCategorieCaz" runat="server" /></td></tr>
<tr><td>Complexitate</td><td><asp:Label ID="lblComplexity" runat="server" /></td></tr>
<tr><td>Tip termen</td><td><uc:wcCombo ID="WcComboIdTiptermen" runat="server" /></td></tr>
<tr><td>Perioada de arhivare</td><td><asp:DropDownList ID="cmbPerioadaArhivare" runat="server" /></td></tr>
</table>
<court:CourtButton ID="btnModifica" runat="server" Text="Modifică" ButtonAction="Modificare" Enabled="false" />
<court:CourtButton ID="btnCauta" runat="server" Text="Caută" ButtonAction="Cauta" />
<asp:Button ID="btnListaCompleta" runat="server" Text="Lista completă" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:HyperLinkField DataTextField="denumire" DataNavigateUrlFields="id_tipobiectdosar" DataNavigateUrlFormatString="obiect.aspx?id_tipobiectdosar={0}" HeaderText="Obiect" SortExpression="denumire" />
<asp:BoundField DataField="tipcategoriecaz" HeaderText="Materie" SortExpression="tipcategoriecaz" />
<asp:BoundField DataField="complexitate" HeaderText="Complexitate" SortExpression="complexitate" />
<asp:BoundField DataField="tiptermen" HeaderText="Tip termen" SortExpression="tiptermen" />
<asp:BoundField DataField="zile_stop" HeaderText="Zile" SortExpression="zile_stop" />
<asp:BoundField DataField="perioda_archivare" HeaderText="Arhivare (ani)" SortExpression="perioda_archivare" />
<asp:CheckBoxField DataField="IsContraventional" HeaderText="Contravenţional" SortExpression="IsContraventional" />
</Columns>
</ecris:CourtsGridView>
</asp:Content>
