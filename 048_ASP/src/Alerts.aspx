<%@ Page Language="C#" Inherits="Alerts" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:UpdateProgress ID="UpdateProgress1" runat="server"><ProgressTemplate>Se încarcă...</ProgressTemplate></asp:UpdateProgress>
<h3>Şedinţe fără soluţie</h3>
<asp:UpdatePanel ID="FirstGridPanel" runat="server"><ContentTemplate>
<ecris:NewCourtGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" DataKeyNames="id_dosar">
<Columns>
<asp:HyperLinkField DataTextField="numar_national" DataNavigateUrlFields="id_dosar" DataNavigateUrlFormatString="dosar_info_generale.aspx?id_dosar={0}" HeaderText="Număr dosar" SortExpression="numar_national" />
<asp:BoundField DataField="data" HeaderText="Data şedinţei" DataFormatString="{0:dd/MM/yyyy}" SortExpression="data" />
<asp:BoundField DataField="tipstadiuprocesual" HeaderText="Stadiu procesual" />
<asp:BoundField DataField="obiectdosar" HeaderText="Obiect" />
<asp:BoundField DataField="DelayedDays" HeaderText="Zile de întârziere" SortExpression="DelayedDays" />
</Columns>
</ecris:NewCourtGridView>
</ContentTemplate></asp:UpdatePanel>
<h3>Dosare suspendate</h3>
<asp:UpdatePanel ID="UpdatePanel2" runat="server"><ContentTemplate>
<ecris:NewCourtGridView ID="CourtsGridView2" runat="server" AutoGenerateColumns="false" DataKeyNames="id_dosar">
<Columns>
<asp:HyperLinkField DataTextField="numar_national" DataNavigateUrlFields="id_dosar" DataNavigateUrlFormatString="dosar_info_generale.aspx?id_dosar={0}" HeaderText="Număr dosar" SortExpression="numar_national" />
<asp:BoundField DataField="data_pronuntare" HeaderText="Data suspendării" DataFormatString="{0:dd/MM/yyyy}" SortExpression="data_pronuntare" />
<asp:BoundField DataField="RemainingSuspensionDays" HeaderText="Zile rămase" SortExpression="RemainingSuspensionDays" />
</Columns>
</ecris:NewCourtGridView>
</ContentTemplate></asp:UpdatePanel>
<h3>Mişcări ale deţinuţilor</h3>
<asp:UpdatePanel ID="PanelPersonMovements" runat="server"><ContentTemplate>
<ecris:NewCourtGridView ID="GridPersonMovements" runat="server" AutoGenerateColumns="false" DataKeyNames="Notification_id">
<Columns>
<asp:BoundField DataField="LastName" HeaderText="Nume" />
<asp:BoundField DataField="FirstName" HeaderText="Prenume" />
<asp:BoundField DataField="CNP" HeaderText="CNP" />
<asp:BoundField DataField="SourcePenitentiary" HeaderText="De la" />
<asp:BoundField DataField="DestPenitentiary" HeaderText="La" />
<asp:BoundField DataField="dtTransferDate" HeaderText="Data transferului" DataFormatString="{0:dd/MM/yyyy HH:mm}" SortExpression="dtTransferDate" />
<asp:BoundField DataField="TransferReason" HeaderText="Motiv" />
</Columns>
</ecris:NewCourtGridView>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
