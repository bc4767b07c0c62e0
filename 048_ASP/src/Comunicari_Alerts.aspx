<%@ Page Language="C#" Inherits="Comunicari_Alerts" MasterPageFile="~/ClientMasterPageForExecutions.Master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:Label ID="errorLabel" runat="server" />
Judecător <asp:DropDownList ID="id_presedinte" runat="server" />
Complet <asp:DropDownList ID="id_complet" runat="server" />
<court:CourtButton ID="btnSearch" runat="server" Text="Caută" ButtonAction="Cauta" OnClick="btnSearch_Click" />
<asp:Button ID="uxReturnBtn" runat="server" Text="Înapoi" />
<asp:SqlDataSource ID="SqlDataSource1" runat="server" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="numar_national" HeaderText="Dosar" />
<asp:BoundField DataField="parte" HeaderText="Parte" />
<asp:BoundField DataField="dataEmitereComunicare" HeaderText="Data emiterii" DataFormatString="{0:dd.MM.yyyy}" />
<asp:BoundField DataField="termenComunicare" HeaderText="Termen" DataFormatString="{0:dd.MM.yyyy}" />
<asp:TemplateField><ItemTemplate><asp:Button ID="GridDetailsBtn" runat="server" Text="Deschide" CommandArgument='<%# Eval("id_comunicare_prealabila") + "|" + Eval("id_dosar") + "|" + Eval("id_versiune") %>' OnClick="GridDetailsBtn_Click" /></ItemTemplate></asp:TemplateField>
</Columns>
</ecris:CourtsGridView>
<div id="uxAlertDetailsSection" runat="server"><asp:Label ID="uxAlertDetailsCaption" runat="server" /><asp:Literal ID="uxAlertDetailsData" runat="server" /></div>
</asp:Content>
