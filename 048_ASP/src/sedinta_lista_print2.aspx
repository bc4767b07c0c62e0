<%@ Page Language="C#" Inherits="sedinta_lista_print2" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<asp:Button ID="btnInapoi" runat="server" Text="Înapoi" />
<asp:RadioButton ID="RadioButton1" runat="server" GroupName="ordonare" AutoPostBack="true" Text="Părţile în ordinea din dosar" />
<asp:RadioButton ID="RadioButton2" runat="server" GroupName="ordonare" AutoPostBack="true" Text="Părţile în ordinea introducerii" />
Documentul Word: <asp:HyperLink ID="hypDownloadDocument" runat="server" />
<asp:HiddenField ID="hiddenReportStamp" runat="server" />
Pagini: <asp:Label ID="lblNumberOfPages" runat="server" /> <asp:Label ID="lblCurrentPage" runat="server" /> <asp:DropDownList ID="comboPages" runat="server" />
<div id="divPreview" runat="server">
<div id="divTitle2" runat="server" style="text-align:center;"></div>
<asp:Repeater ID="Repeater1" runat="server">
<HeaderTemplate><table id="Tablea_Cu_Raportul" border="1"><tr><th>Nr.</th><th>Dosar</th><th>Obiect</th><th>Părţi</th><th>Termene anterioare</th><th>Documente</th></tr></HeaderTemplate>
<ItemTemplate><tr>
<td><asp:Label ID="lblNrCrt" runat="server" /><asp:Label ID="lblID" runat="server" Visible="false" Text='<%# Eval("id_dosar") %>' /><asp:Label ID="lblVisible" runat="server" Visible="false" Text='<%# Eval("DossierIsVisible") %>' /><asp:Label ID="lblCreator" runat="server" Visible="false" Text='<%# Eval("creator") %>' /></td>
<td><%# Eval("numar_national") %><br /><%# Eval("tipstadiuprocesual") %></td>
<td><%# Eval("obiect_dosar") %><asp:Repeater ID="rptSecObject" runat="server"><ItemTemplate><br /><%# Eval("denumire") %></ItemTemplate></asp:Repeater></td>
<td><asp:Repeater ID="nestedParte" runat="server"><ItemTemplate><%# Eval("tipcalitateparte") %>: <%# Eval("nume") %><br /></ItemTemplate></asp:Repeater></td>
<td><asp:Repeater ID="nestedTermeneDeJudecata" runat="server"><ItemTemplate><%# Eval("data", "{0:dd/MM/yyyy}") %><br /></ItemTemplate></asp:Repeater></td>
<td><table id="table4NestedDocuments" style="WIDTH:100%;"><asp:Repeater ID="nestedDocument" runat="server"><ItemTemplate><tr><td><%# Eval("tipdocument") %></td><td><%# Eval("numar_full") %></td><td><%# Eval("data", "{0:dd/MM/yyyy}") %></td><td><%# GetInstitutieSursa(Eval("id_document")) %></td></tr></ItemTemplate></asp:Repeater></table></td>
</tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</div>
</asp:Content>
