<%@ Page Language="C#" Inherits="DosarMovements" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div id="divTitle" runat="server" class="TitluPagina"></div>
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<table>
<tr><td>Număr naţional</td><td><asp:TextBox ID="txtNumarNational" runat="server" /></td></tr>
<tr><td>De la data</td><td><uc:wcDateInput ID="WcDateFrom" runat="server" /></td></tr>
<tr><td>Până la data</td><td><uc:wcDateInput ID="WcDateTo" runat="server" /></td></tr>
</table>
<court:CourtButton ID="btnFiltreaza" runat="server" Text="Filtrează" ButtonAction="Cauta" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
<Columns>
<asp:BoundField DataField="NumarNational" HeaderText="Număr naţional" SortExpression="NumarNational" />
<asp:BoundField DataField="DateOfMovement" HeaderText="Data" SortExpression="data" />
<asp:BoundField DataField="InstantaSursa" HeaderText="Instanţa sursă" />
<asp:BoundField DataField="DepartamentSursa" HeaderText="Secţia sursă" SortExpression="DepartamentSursa" />
<asp:BoundField DataField="InstantaDestinatie" HeaderText="Instanţa destinaţie" />
<asp:BoundField DataField="DepartamentDestinatie" HeaderText="Secţia destinaţie" SortExpression="DepartamentDestinatie" />
</Columns>
</ecris:CourtsGridView>
</asp:Content>
