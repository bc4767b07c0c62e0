<%@ Page Language="C#" Inherits="SolutionsFromOtherCourts" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div id="divTitle" runat="server"></div>
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<asp:PlaceHolder ID="phCampuri" runat="server" />
Număr naţional: <asp:TextBox ID="numar_national" runat="server" />
<asp:Button ID="butCauta" runat="server" Text="Caută" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="source_institute_name" HeaderText="Instanţa" />
<asp:BoundField DataField="source_numar_national" HeaderText="Dosarul la instanţă" />
<asp:BoundField DataField="source_session_date" HeaderText="Data şedinţei" DataFormatString="{0:dd/MM/yyyy}" />
<asp:BoundField DataField="source_solution_type_name" HeaderText="Soluţia" />
<asp:BoundField DataField="source_solution_document_number" HeaderText="Document" />
<asp:BoundField DataField="source_minutes" HeaderText="Minuta" />
<asp:BoundField DataField="d_received_date" HeaderText="Primit la" DataFormatString="{0:dd/MM/yyyy}" />
<asp:BoundField DataField="d_numar_national" HeaderText="Dosarul nostru" />
</Columns>
</ecris:CourtsGridView>
</asp:Content>
