<%@ Page Language="C#" Inherits="Executions_PreviousObjectsUnmerged" MasterPageFile="~/ClientMasterPageForExecutions.Master" AutoEventWireup="false" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:HiddenField ID="uxPreviousObjectID" runat="server" />
<asp:HiddenField ID="uxCurrentPreviousID" runat="server" />
<asp:HiddenField ID="uxExecutionID" runat="server" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
<Columns>
<asp:TemplateField HeaderText="Fapte"><ItemTemplate><asp:LinkButton ID="uxGridLink" runat="server" CommandName="incarca" Text='<%# Eval("Fapte") %>' /><asp:HiddenField ID="uxGridCurrentObjectValue" runat="server" Value='<%# Eval("id") %>' /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="PunishmentInchisoare_Years" HeaderText="Ani" />
<asp:BoundField DataField="PunishmentInchisoare_Months" HeaderText="Luni" />
<asp:BoundField DataField="PunishmentInchisoare_Days" HeaderText="Zile" />
<asp:BoundField DataField="PunishmentAmendaPenal_Value" HeaderText="Amendă" />
<asp:CheckBoxField DataField="IsMerged" HeaderText="Contopită" />
</Columns>
</ecris:CourtsGridView>
<p>
<asp:Label ID="uxtxtFaptelbl" runat="server" Text="Fapte" />
<asp:TextBox ID="uxtxtFapte" runat="server" />
</p>
<table id="uxtxtPunishement" runat="server">
<tr><td>
<asp:Label ID="Label8" runat="server" Text="Pedeapsa" />
<asp:Label ID="Label9" runat="server" Text="Închisoare:" />
<asp:Label ID="uxtxtPedeapsa1LBL" runat="server" Text="ani" />
<court:TextBoxForNumerics ID="uxtxtPedeapsa1" runat="server" />
<asp:Label ID="uxtxtPedeapsa2LBL" runat="server" Text="luni" />
<court:TextBoxForNumerics ID="uxtxtPedeapsa2" runat="server" />
<asp:Label ID="uxtxtPedeapsa3LBL" runat="server" Text="zile" />
<court:TextBoxForNumerics ID="uxtxtPedeapsa3" runat="server" />
<asp:Label ID="uxtxtPedeapsa4LBL" runat="server" Text="Amendă" />
<court:TextBoxForNumerics ID="uxtxtPedeapsa4" runat="server" />
<asp:Label ID="Label14" runat="server" Text="Moneda" />
<asp:DropDownList ID="uxddlCurrency" runat="server" />
</td></tr>
</table>
<p>
<asp:Label ID="Label15" runat="server" Text="De efectuat" />
<asp:DropDownList ID="uxddlslctField" runat="server" />
</p><p>
<asp:Button ID="uxbtnSave" runat="server" Text="Salvează" OnClientClick="SetAction(this.form,'adauga');" />
<asp:Button ID="uxbtnModify" runat="server" Text="Modifică" OnClientClick="SetAction(this.form,'modifica');" />
<asp:Button ID="uxbtnDelete" runat="server" Text="Şterge" OnClientClick="SetAction(this.form,'sterge');" />
<asp:Button ID="uxbtnClearForm" runat="server" Text="Nou" />
<asp:Button ID="uxReturnBtn" runat="server" Text="Înapoi" />
</p>
<asp:SqlDataSource ID="SqlDataSource1" runat="server" />
</asp:Content>
