<%@ Page Language="C#" Inherits="DosarCreare" AutoEventWireup="true" EnableEventValidation="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<%@ Register TagPrefix="ajax" Namespace="AjaxControlToolkit" Assembly="AjaxControlToolkit" %>
<html>
<head runat="server"><title>Creare dosar</title></head>
<body>
<form id="form2" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<uc:TopMenu ID="TopMenu1" runat="server" />
<asp:HiddenField ID="MaterialWorkAround" runat="server" />
<asp:PlaceHolder ID="phMesaje" runat="server" />
<asp:Panel ID="uxNumarChWarning" runat="server" Visible="false"><asp:CheckBox ID="uxOverrideNumarChar" runat="server" Text="Salvează cu acest număr în format vechi" /></asp:Panel>
<asp:PlaceHolder ID="phCampuri" runat="server" />
<table>
<tr><td>Materie juridică</td><td><asp:DropDownList ID="id_tipcategoriecaz_cnt" runat="server" AutoPostBack="true" /></td></tr>
<tr><td><asp:Label ID="lbPenalCode" runat="server" /></td><td><asp:DropDownList ID="cbPenalCode" runat="server" AutoPostBack="true" /></td></tr>
<asp:PlaceHolder ID="phSesizareICCJ" runat="server">
<tr><td>Texte de lege</td><td><asp:TextBox ID="txtLawTexts" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td>Întrebarea prealabilă</td><td><asp:TextBox ID="txtContent" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td>Cuvinte cheie</td><td><asp:TextBox ID="txtKeyWords" runat="server" /></td></tr>
<tr><td>Secţii</td><td><asp:ListBox ID="lstDepartments" runat="server" SelectionMode="Multiple" /></td></tr>
</asp:PlaceHolder>
<tr><td>Obiect principal</td><td>
<asp:UpdatePanel ID="ajaxPanelPrimaryObject" runat="server" UpdateMode="Conditional"><ContentTemplate>
<asp:DropDownList ID="id_tipobiect_cnt" runat="server" AutoPostBack="true" />
<ajax:ListSearchExtender ID="id_tipobiectListExtender" runat="server" TargetControlID="id_tipobiect_cnt" />
<asp:TextBox ID="txtObjectId" runat="server" /><asp:Button ID="btnObjectCauta" runat="server" Text="Caută" OnClick="btnObjectCauta_Click" />
<asp:PlaceHolder ID="phPrimaryObjectError" runat="server">Obiectul cu acest cod nu există în lista materiei.</asp:PlaceHolder>
<asp:CheckBox ID="obiectdosarart13cp" runat="server" Text="Cu aplicarea art. 13 CP" />
</ContentTemplate></asp:UpdatePanel>
</td></tr>
<tr id="MyViolentRow" runat="server"><td>
<asp:UpdatePanel ID="ajaxPanelViolanceLabel" runat="server"><ContentTemplate><asp:PlaceHolder ID="phViolanceLabel" runat="server" Visible="false"><asp:Label ID="lblViolance" runat="server" Text="Violenţă în familie" /></asp:PlaceHolder></ContentTemplate></asp:UpdatePanel>
</td><td>
<asp:UpdatePanel ID="ajaxPanelViolance" runat="server"><ContentTemplate><asp:PlaceHolder ID="phViolanceRadio" runat="server" Visible="false"><asp:RadioButton ID="ViolentYes" runat="server" GroupName="violent" Text="Da" /><asp:RadioButton ID="ViolentNo" runat="server" GroupName="violent" Text="Nu" /></asp:PlaceHolder></ContentTemplate></asp:UpdatePanel>
</td></tr>
<tr><td>Obiecte secundare</td><td>
<asp:UpdatePanel ID="uiSecondaryObjectsUpdatePanel" runat="server"><ContentTemplate>
<asp:ListBox ID="uiSecondaryObjectsList" runat="server" SelectionMode="Multiple" />
<ajax:ListSearchExtender ID="ListSearchExtender2" runat="server" TargetControlID="uiSecondaryObjectsList" />
</ContentTemplate></asp:UpdatePanel>
</td></tr>
<tr><td>Număr de părţi</td><td><asp:TextBox ID="uxNumberOfPersonsText" runat="server" Text="2" /></td></tr>
<tr><td>Număr de volume</td><td><asp:TextBox ID="uxNumberOfComponentsText" runat="server" Text="1" /></td></tr>
<tr><td>Confidenţial</td><td><asp:CheckBox ID="uxPrivateDossierCheckBox" runat="server" /></td></tr>
<tr><td>Rejudecare NCPP</td><td><asp:CheckBox ID="chkRejudecare" runat="server" /></td></tr>
</table>
<input type="submit" name="btnSalveaza" value="Salvează" onclick="this.form.actiune.value='adauga';" />
<asp:CheckBox ID="chbDistributionPerDepartment" runat="server" AutoPostBack="true" Text="Dosarele repartizate pe secţii" />
<ecris:NewCourtGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateField HeaderText="Număr dosar"><ItemTemplate><asp:LinkButton ID="lnkDosar" runat="server" CommandArgument='<%# Eval("id_dosar") %>' OnClick="GridLinkBtn_Click" Text='<%# GetGridRowLinkText(Eval("numar_national"), Eval("numar_chr")) %>' /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="data" HeaderText="Data" DataFormatString="{0:dd.MM.yyyy}" SortExpression="data" />
<asp:BoundField DataField="tipstadiuprocesual" HeaderText="Stadiu procesual" SortExpression="tipstadiuprocesual" />
<asp:TemplateField HeaderText="Obiect"><ItemTemplate><%# GetObjectGridLineText(Eval("tipstadiuprocesualobiectdosar"), Eval("tipobiectdosar"), Eval("obiectdosar"), Eval("obiect")) %></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="DepartamentNume" HeaderText="Secţia" />
<asp:TemplateField><ItemTemplate><asp:Button ID="btnDetalii" runat="server" Text="Detalii" CommandArgument='<%# Eval("id_dosar") %>' OnClick="GridDetailsBtn_Click" /></ItemTemplate></asp:TemplateField>
</Columns>
</ecris:NewCourtGridView>
</form>
</body>
</html>
