<%@ Page Language="C#" Inherits="Attachments" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<div id="divError" runat="server" class="mesajEroare"></div>
<div id="divInfo" runat="server"></div>
<asp:HyperLink ID="hlReturnToDocument" runat="server" Text="Înapoi la document" />
<table>
<tr><td>Descriere</td><td><asp:TextBox ID="txtDescription" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td>Fişier</td><td><asp:FileUpload ID="uxFileUpload" runat="server" /></td></tr>
</table>
<court:CourtButton ID="btnUpload" runat="server" Text="Ataşează" ButtonAction="Adaugare" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" DataSourceID="SqlDataSource1" DataKeyNames="AttachmentId">
<Columns>
<asp:TemplateField HeaderText="Fişier"><ItemTemplate><asp:HyperLink runat="server" NavigateUrl='<%# "attachments.aspx?did=" + Eval("DocumentId") + "&aid=" + Eval("AttachmentId") %>' Text='<%# Eval("AttachmentName") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Descriere"><ItemTemplate><%# Eval("Description") %></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Dimensiune"><ItemTemplate><%# Eval("AttachmentSize") %></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Data"><ItemTemplate><%# Eval("DateCreated", "{0:dd/MM/yyyy}") %></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><court:CourtButton ID="btnDelete" runat="server" Text="Şterge" ButtonAction="Stergere" CommandName="Delete" CommandArgument='<%# Eval("AttachmentId") %>' /></ItemTemplate></asp:TemplateField>
</Columns>
</ecris:CourtsGridView>
<asp:SqlDataSource ID="SqlDataSource1" runat="server" />
</asp:Content>
