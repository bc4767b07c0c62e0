<%@ Page Language="C#" Inherits="Executions_PreviousObjects" MasterPageFile="~/ClientMasterPageForExecutions.Master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:HiddenField ID="uxCurrentPreviousObjectID" runat="server" />
<asp:HiddenField ID="uxExecutionID" runat="server" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
<Columns>
<asp:TemplateField HeaderText="Fapte"><ItemTemplate><asp:LinkButton ID="uxGridLink" runat="server" CommandName="incarca" Text='<%# Eval("Fapte") %>' /><asp:HiddenField ID="uxGridCurrentObjectValue" runat="server" Value='<%# Eval("id") %>' /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="Dossier_Number" HeaderText="Dosarul" />
<asp:BoundField DataField="SolutionDocument_Number" HeaderText="Hotărârea" />
<asp:BoundField DataField="SolutionDate" HeaderText="Data hotărârii" DataFormatString="{0:dd/MM/yyyy}" />
<asp:BoundField DataField="Imprisonment_Years" HeaderText="Ani" />
<asp:BoundField DataField="Imprisonment_Months" HeaderText="Luni" />
<asp:BoundField DataField="Imprisonment_Days" HeaderText="Zile" />
<asp:BoundField DataField="FineAmount" HeaderText="Amendă" />
<asp:CheckBoxField DataField="HasUnmergedObjects" HeaderText="Descontopită" />
<asp:CheckBoxField DataField="IsMerged" HeaderText="Contopită" />
</Columns>
</ecris:CourtsGridView>
<p>
<asp:Label ID="Label1" runat="server" Text="Fapte" />
<asp:TextBox ID="uxtxtFapte" runat="server" />
<asp:Label ID="Label2" runat="server" Text="Dosarul" />
<asp:TextBox ID="uxtxtDossierID" runat="server" />
<asp:Label ID="Label3" runat="server" Text="Instanţa" />
<asp:DropDownList ID="uxddlCourtsSelect" runat="server" />
<asp:Label ID="Label4" runat="server" Text="Hotărârea" />
<asp:TextBox ID="uxtxtHotarareID" runat="server" />
</p><p>
<asp:Label ID="Label5" runat="server" Text="Data hotărârii" />
<uc:wcDateInput ID="uxtxtDateHotararii" runat="server" />
<asp:Label ID="Label6" runat="server" Text="Data faptei" />
<uc:wcDateInput ID="uxtxtDateFapte" runat="server" />
<asp:Label ID="Label7" runat="server" Text="Data rămânerii definitive" />
<uc:wcDateInput ID="uxtxtDateRamaneri" runat="server" />
</p>
<table id="uxtxtPunishement" runat="server">
<tr><td>
<asp:Label ID="Label8" runat="server" Text="Pedeapsa" />
<asp:Label ID="Label9" runat="server" Text="Închisoare:" />
<asp:Label ID="Label10" runat="server" Text="ani" />
<court:TextBoxForNumerics ID="uxtxtPedeapsa1" runat="server" />
<asp:Label ID="Label11" runat="server" Text="luni" />
<court:TextBoxForNumerics ID="uxtxtPedeapsa2" runat="server" />
<asp:Label ID="Label12" runat="server" Text="zile" />
<court:TextBoxForNumerics ID="uxtxtPedeapsa3" runat="server" />
<asp:Label ID="Label13" runat="server" Text="Amendă" />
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
<asp:Button ID="uxbtnDescontopeste" runat="server" Text="Descontopeşte" />
<asp:Button ID="uxReturnBtn" runat="server" Text="Înapoi" />
</p>
<asp:SqlDataSource ID="SqlDataSource1" runat="server" />
</asp:Content>
