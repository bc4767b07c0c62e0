<%@ Page Language="C#" Inherits="DepartamentMovements" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcAltNrDosar" Src="~/controls/wcAltNrDosar.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcCombo" Src="~/controls/wcCombo.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:Literal ID="litTitle" runat="server" />
<uc:wcAltNrDosar ID="WcAltNrDosar1" runat="server" />
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<div id="divHiddenFields" runat="server"></div>
<table>
<tr><td>Număr naţional</td><td><asp:Label ID="lblNumarNational" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblDate" runat="server" Text="Data" /></td><td><uc:wcDateInput ID="WcDate" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblDepartaments" runat="server" Text="Secţia destinaţie" /></td><td><uc:wcCombo ID="WcComboDepartaments" runat="server" /></td></tr>
<tr><td>Observaţii</td><td><asp:TextBox ID="txtNote" runat="server" TextMode="MultiLine" /></td></tr>
</table>
<court:CourtButton ID="btnAdauga" runat="server" Text="Mută dosarul" ButtonAction="Adaugare" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
<Columns>
<asp:TemplateField HeaderText="Data" SortExpression="data"><ItemTemplate><%# Eval("DateOfMovement") %></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Secţia sursă" SortExpression="DepartamentSursa"><ItemTemplate><%# Eval("DepartamentSursa") %></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Secţia destinaţie" SortExpression="DepartamentDestinatie"><ItemTemplate><%# Eval("DepartamentDestinatie") %></ItemTemplate></asp:TemplateField>
</Columns>
</ecris:CourtsGridView>
</asp:Content>
