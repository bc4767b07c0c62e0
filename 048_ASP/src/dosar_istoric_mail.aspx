<%@ Page Language="C#" Inherits="dosar_istoric_mail" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<input type="hidden" id="hnd_id_dosar" runat="server" />
<input type="hidden" id="hnd_id_document" runat="server" />
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<asp:PlaceHolder ID="phCampuri" runat="server" />
<asp:Button ID="btnSearch" runat="server" Text="Caută" OnClick="btnSearch_Click" />
<ecris:NewCourtGridView ID="grdMail" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true"
 OnRowCommand="grdMail_RowCommand" OnPageIndexChanged="grdMail_PageIndexChanged" OnSorting="grdMail_Sorting" OnRowDataBound="grdMail_RowDataBound">
<Columns>
<asp:BoundField DataField="utilizator" HeaderText="Utilizator" SortExpression="utilizator" />
<asp:BoundField DataField="data_creare" HeaderText="Dată creare" SortExpression="data_creare" DataFormatString="{0:dd/MM/yyyy HH:mm}" />
<asp:TemplateField HeaderText="Detalii"><ItemTemplate><asp:LinkButton ID="lnkSelect" runat="server" Text="..." CommandName="SelectMail" CommandArgument='<%# Eval("id_mailsending") %>' /></ItemTemplate></asp:TemplateField>
</Columns>
</ecris:NewCourtGridView>
<ecris:NewCourtGridView ID="grdDetail" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
<Columns>
<asp:BoundField DataField="adrese_email" HeaderText="Adrese e-mail" SortExpression="adrese_email" />
<asp:BoundField DataField="data_trimitere" HeaderText="Dată trimitere" SortExpression="data_trimitere" DataFormatString="{0:dd/MM/yyyy HH:mm}" />
<asp:BoundField DataField="status" HeaderText="Stare" SortExpression="status" />
<asp:BoundField DataField="data_raspuns" HeaderText="Dată răspuns" DataFormatString="{0:dd/MM/yyyy HH:mm}" />
</Columns>
</ecris:NewCourtGridView>
</asp:Content>
