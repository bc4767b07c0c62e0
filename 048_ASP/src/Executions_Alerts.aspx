<%@ Page Language="C#" Inherits="Executions_Alerts" MasterPageFile="~/ClientMasterPageForExecutions.Master" AutoEventWireup="false" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div id="uxAlertDetailsSection" runat="server" visible="false">
<h3><asp:Label ID="uxAlertDetailsCaption" runat="server" /></h3>
<asp:Literal ID="uxAlertDetailsData" runat="server" />
</div>
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" PageSize="20">
<Columns>
<asp:BoundField DataField="ExecutionNumber" HeaderText="Nr. executare" />
<asp:BoundField DataField="ExecutionNumberYear" HeaderText="Anul" />
<asp:BoundField DataField="Stage_Name" HeaderText="Stadiul" />
<asp:BoundField DataField="DossierNumarNational" HeaderText="Dosar" />
<asp:BoundField DataField="Institution_Name" HeaderText="Instituţia" />
<asp:BoundField DataField="AlertStartDate" HeaderText="Data alertei" DataFormatString="{0:dd/MM/yyyy}" />
<asp:BoundField DataField="Message" HeaderText="Mesaj" />
<asp:BoundField DataField="DateReaded" HeaderText="Citită la" DataFormatString="{0:dd/MM/yyyy}" />
<asp:TemplateField><ItemTemplate><asp:Button ID="GridDetailsBtn" runat="server" Text="Deschide" OnClick="GridDetailsBtn_Click" CommandArgument='<%# Eval("id_alert") + "|" + Eval("ExecutionID") %>' /></ItemTemplate></asp:TemplateField>
</Columns>
</ecris:CourtsGridView>
<asp:SqlDataSource ID="SqlDataSource1" runat="server" />
<p><asp:Button ID="uxReturnBtn" runat="server" Text="Înapoi" /></p>
</asp:Content>
