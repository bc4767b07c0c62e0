<%@ Page Language="C#" Inherits="DosarStatisticalExecutions" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcAltNrDosar" Src="~/controls/wcAltNrDosar.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Date statistice executări</title></head>
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<uc:wcAltNrDosar ID="WcAltNrDosar1" runat="server" />
<asp:Literal ID="UserMessagesPlaceHolder" runat="server" />
<div id="divError" runat="server" class="error"></div>
<div id="divInfo" runat="server" class="info"></div>
<asp:Label ID="lblObject" runat="server" Text="Obiect" />
<court:CourtDropDownListActive ID="ddlObject" runat="server" AutoPostBack="true" />
<asp:RequiredFieldValidator ID="rfvddlObject" runat="server" ControlToValidate="ddlObject" InitialValue="0" ErrorMessage="Selectaţi obiectul." />
<asp:CheckBox ID="chkCuAplicarea13" runat="server" Text="Cu aplicarea art. 13 CP" />
<asp:CheckBox ID="chkFamilyViolence" runat="server" Text="Violenţă în familie" Visible="false" />
<asp:TextBox ID="tbxCompletareObiect" runat="server" />
<asp:HiddenField ID="hfPrincipal" runat="server" /><asp:HiddenField ID="hfDosarObjectID" runat="server" />
<court:CourtButton ID="btnAddObject" runat="server" Text="Adaugă" ButtonAction="Adaugare" />
<court:CourtButton ID="btnModifyObject" runat="server" Text="Modifică" ButtonAction="Modificare" Enabled="false" />
<court:CourtButton ID="btnDeleteObject" runat="server" Text="Şterge" ButtonAction="Stergere" Enabled="false" CausesValidation="false" />
<asp:Panel ID="pnlSecObjects" runat="server">
<ecris:CourtsGridView ID="uxJFDossierObjectsGrid" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateField HeaderText="Obiect"><ItemTemplate><asp:LinkButton ID="uxJFDossierObjectsGridLinkButton" runat="server" CommandName="Incarca" CausesValidation="false" Text='<%# Eval("ObjectTypeName") %>' /><asp:HiddenField ID="uxJFDossierObjectsGridID" runat="server" Value='<%# Eval("object_id") %>' /><asp:HiddenField ID="uxJFDossierObjectsGridSimpleName" runat="server" Value='<%# Eval("ObjectTypeName") %>' /><asp:HiddenField ID="uxJFDossierObjectsGridHasAttributes" runat="server" Value='<%# Eval("HasAttributes") %>' /><asp:HiddenField ID="uxJFDossierObjectsGridExtraInfo" runat="server" Value='<%# Eval("ObjectExtraInfo") %>' /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="ObjectExtraInfo" HeaderText="Completare obiect" />
<asp:CheckBoxField DataField="IsMainDossierObject" HeaderText="Principal" />
<asp:CheckBoxField DataField="IsClosed" HeaderText="Închis" />
</Columns>
</ecris:CourtsGridView>
</asp:Panel>
<asp:Label ID="uxJFDossierObjectsSelectedObjectLabel" runat="server" Text="Selectaţi un obiect din lista de mai sus." />
<asp:UpdatePanel ID="updatePanel" runat="server"><ContentTemplate>
<asp:TreeView ID="uxAttributesTreeView" runat="server" ShowCheckBoxes="All" />
<asp:Label ID="uxFeedBackForAttributesCountLabel" runat="server" />
</ContentTemplate></asp:UpdatePanel>
<asp:Button ID="uxJFSaveObjectDetailsButton" runat="server" Text="Salvează atributele" CausesValidation="false" />
</form>
</body>
</html>
