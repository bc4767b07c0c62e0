<%@ Page Language="C#" Inherits="AdminRedactor" AutoEventWireup="true" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcCombo" Src="~/controls/wcCombo.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Redactori</title></head>
<body>
<form id="formRunatServer" runat="server">
<uc:TopMenu ID="TopMenu1" runat="server" SiteMapProviderName="AdminSiteMap" />
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" EnableViewState="false" />
<asp:Label ID="lblRedactorID" runat="server" Visible="false" />
<table>
<tr><td>Nume</td><td><asp:TextBox ID="txtNume" runat="server" MaxLength="50" /></td></tr>
<tr><td>Departament</td><td><uc:wcCombo ID="WcComboDepartment" runat="server" /></td></tr>
<tr><td>Materie juridică</td><td><asp:ListBox ID="lstMatter" runat="server" SelectionMode="Multiple" /></td></tr>
<tr><td>Stadiu procesual</td><td><asp:ListBox ID="lstStadiuProcesual" runat="server" SelectionMode="Multiple" /></td></tr>
<tr><td>Tipul documentului</td><td><asp:ListBox ID="lstTipDocument" runat="server" SelectionMode="Multiple" /></td></tr>
<tr><td>Contor</td><td><asp:TextBox ID="txtCounter" runat="server" /></td></tr>
<tr><td></td><td><asp:CheckBox ID="chkActiv" runat="server" Text="Activ" /></td></tr>
</table>
<court:CourtButton ID="btnAdauga" runat="server" Text="Adaugă" ButtonAction="Adaugare" />
<court:CourtButton ID="btnModifica" runat="server" Text="Modifică" ButtonAction="Modificare" />
<court:CourtButton ID="btnSterge" runat="server" Text="Şterge" ButtonAction="Stergere" OnClick="btnSterge_Click" />
<court:CourtButton ID="btnCauta" runat="server" Text="Caută" ButtonAction="Cauta" OnClick="btnCauta_Click" />
<court:CourtButton ID="btnShowAll" runat="server" Text="Toţi redactorii" ButtonAction="Cauta" OnClick="btnShowAll_Click" />
<asp:HyperLink ID="hypDownloadDocument" runat="server" Text="Word" /> <asp:HyperLink ID="hypDownloadExcel" runat="server" Text="Excel" /> <asp:HyperLink ID="hypDownloadXML" runat="server" Text="XML" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="20" AllowSorting="true"
 OnRowCommand="CourtsGridView1_RowCommand" OnPageIndexChanging="CourtsGridView1_PageIndexChanging" OnSorting="CourtsGridView1_Sorting">
<Columns>
<asp:BoundField DataField="ID" HeaderText="ID" SortExpression="ID" />
<asp:TemplateField HeaderText="Nume" SortExpression="Name"><ItemTemplate> <asp:LinkButton ID="NameLink" runat="server" CommandName="Alege" Text='<%# Eval("Name") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Contor"><ItemTemplate><asp:Label ID="lblTheCounter" runat="server" Text='<%# Eval("TheCounter") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField Visible="false"><ItemTemplate><asp:TextBox ID="txbDepartmentID" runat="server" Text='<%# Eval("DepartmentID") %>' /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="Departament" HeaderText="Departament" SortExpression="Departament" />
<asp:BoundField DataField="activ" HeaderText="Activ" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
