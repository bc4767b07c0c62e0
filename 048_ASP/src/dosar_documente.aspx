<%@ Page Language="C#" Inherits="_contents_dossiers_dosar_documente" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcAltNrDosar" Src="~/controls/wcAltNrDosar.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcCombo" Src="~/controls/wcCombo.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:HiddenField ID="hId_document" runat="server" />
<asp:HiddenField ID="hid_document_flux_extern" runat="server" />
<asp:HiddenField ID="hStatisticComplete" runat="server" />
<asp:PlaceHolder ID="phHiddenReOpen" runat="server" />
<uc:wcAltNrDosar ID="WcAltNrDosar1" runat="server" />
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<div id="divError" runat="server" class="mesajEroare"></div>
<div id="divInfo" runat="server" class="mesajInfo"></div>
<asp:RadioButtonList ID="rblDocument" runat="server" AutoPostBack="true" RepeatDirection="Horizontal">
<asp:ListItem Value="0" Selected="True">Document de intrare</asp:ListItem>
<asp:ListItem Value="1">Document de ieşire</asp:ListItem>
</asp:RadioButtonList>
<asp:Panel ID="pnlExecutionObjects" runat="server" Visible="false"><asp:Label ID="lblExecutionObjects" runat="server" Text="Executare" /> <asp:DropDownList ID="ddlExecutionObjects" runat="server" /></asp:Panel>
<table>
<tr><td><asp:Label ID="lblTypeDocument" runat="server" Text="Tip document" /><asp:RequiredFieldValidator ID="rfvTipDocument" runat="server" ControlToValidate="lbTipDocumente" ErrorMessage="Alegeţi tipul documentului." Text="*" /></td>
<td><asp:ListBox ID="lbTipDocumente" runat="server" SelectionMode="Multiple" Rows="8" />
<asp:Button ID="btnTypeDocument" runat="server" Text="Executări" CommandArgument="1" CausesValidation="false" />
<asp:Button ID="btnIncheiere" runat="server" Text="Încheieri" CommandArgument="2" CausesValidation="false" /></td></tr>
<tr><td><asp:Label ID="lblDocumentNumber" runat="server" Text="Număr" /></td><td><asp:TextBox ID="txtNumar" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblDate" runat="server" Text="Data" /></td><td><uc:wcDateInput ID="dtData" runat="server" /></td></tr>
<asp:PlaceHolder ID="phRegistru" runat="server" Visible="false">
<tr><td><asp:Label ID="lblRegistru" runat="server" Text="Registru" /></td><td><uc:wcCombo ID="ddlRegistru" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblCodECLI" runat="server" Text="Cod ECLI" /></td><td><asp:Literal ID="litCodECLI" runat="server" /></td></tr>
</asp:PlaceHolder>
<tr><td><asp:Label ID="lblParti" runat="server" Text="Părţi" /></td><td><asp:ListBox ID="lbParti" runat="server" SelectionMode="Multiple" /></td></tr>
<tr><td>Şedinţa</td><td><asp:DropDownList ID="ddlHearings" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblDescription" runat="server" Text="Descriere" /></td><td><asp:TextBox ID="txtDescriere" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td><asp:Label ID="lblSediu" runat="server" Text="Sediul" /></td><td><asp:DropDownList ID="ddlSediu" runat="server" /></td></tr>
<asp:PlaceHolder ID="phRedacte" runat="server">
<tr><td><asp:Label ID="lblRedacte" runat="server" Text="Redactat de" /></td><td><asp:DropDownList ID="ddlRedacte" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblDateRedacte" runat="server" Text="Data redactării" /></td><td><uc:wcDateInput ID="dtDataRedacte" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblMotivul" runat="server" Text="Motivul întârzierii" /></td><td><asp:TextBox ID="txtMotivul" runat="server" /></td></tr>
</asp:PlaceHolder>
<tr><td><asp:Label ID="lblExample" runat="server" Text="Număr exemplare" /><a id="helpLink3" runat="server"><img id="Img3" runat="server" alt="" /></a></td>
<td><asp:TextBox ID="txtNumarExemplare" runat="server" /><asp:RangeValidator ID="rvNumarExemplare" runat="server" ControlToValidate="txtNumarExemplare" Type="Integer" MinimumValue="0" MaximumValue="32767" ErrorMessage="Numărul de exemplare nu este corect." Text="*" /><a id="helpLink2" runat="server"><img id="Img4" runat="server" alt="" /></a></td></tr>
<tr><td></td><td><asp:CheckBox ID="chkInchis" runat="server" Text="Închis" /> <asp:CheckBox ID="chkGenereazaDosar" runat="server" Text="Generează dosar" />
<asp:CheckBox ID="chkPrincipal" runat="server" Text="Pedeapsă principală" Visible="false" /> <asp:CheckBox ID="chkComplementary" runat="server" Text="Pedeapsă complementară" Visible="false" />
<asp:CheckBox ID="chkComunicareaHotarari" runat="server" Text="Comunicarea hotărârii" Visible="false" /> <asp:CheckBox ID="chkConfirmareaInceperii" runat="server" Text="Confirmarea începerii executării" Visible="false" /></td></tr>
</table>
<asp:PlaceHolder ID="phAttachment" runat="server" Visible="false"><asp:Label ID="lblAttachment" runat="server" /> </asp:PlaceHolder>
<asp:PlaceHolder ID="phSendMail" runat="server" Visible="false" />
<asp:PlaceHolder ID="phMailHistory" runat="server" Visible="false" />
<asp:Label ID="lblEmitent" runat="server" Text="Emitent" />
<asp:Label ID="lblDestinatar" runat="server" Text="Destinatar" />
<table>
<tr><td><asp:RadioButton ID="rbEmitent1" runat="server" GroupName="emitent" Checked="true" /> <asp:DropDownList ID="ddlInstitution" runat="server" />
<asp:RequiredFieldValidator ID="rfvInstitution" runat="server" ControlToValidate="ddlInstitution" InitialValue="0" ValidationGroup="flux" ErrorMessage="Alegeţi instituţia sau scrieţi denumirea." Text="*" /></td></tr>
<tr><td><asp:Label ID="lblSau" runat="server" Text="sau" /> <asp:RadioButton ID="rbEmitent2" runat="server" GroupName="emitent" /> <asp:TextBox ID="txtSau" runat="server" />
<asp:RequiredFieldValidator ID="rfvInstManual" runat="server" ControlToValidate="txtSau" ValidationGroup="flux" ErrorMessage="Alegeţi instituţia sau scrieţi denumirea." Text="*" /></td></tr>
</table>
<asp:PlaceHolder ID="phEmitent" runat="server">
<asp:Label ID="lblNumarLaSursa" runat="server" Text="Număr la sursă" /> <asp:TextBox ID="txtNumarLaSursa" runat="server" />
<asp:Label ID="lblDataLaSursa" runat="server" Text="Data la sursă" /> <uc:wcDateInput ID="dtDataLaSursa" runat="server" />
<court:CourtButton ID="btnAddIntrare" runat="server" Text="Adaugă emitent" ButtonAction="Adaugare" ValidationGroup="flux" />
<court:CourtButton ID="btnEditIntrare" runat="server" Text="Modifică emitent" ButtonAction="Modificare" ValidationGroup="flux" />
<court:CourtButton ID="btnDeleteIntrare" runat="server" Text="Şterge emitent" ButtonAction="Stergere" CausesValidation="false" />
</asp:PlaceHolder>
<asp:PlaceHolder ID="phDestinatar" runat="server">
<asp:Label ID="lblDataIesire" runat="server" Text="Data ieşirii" /> <uc:wcDateInput ID="dtDataIesire" runat="server" />
<asp:Label ID="lblDestinationDate" runat="server" Text="Data la destinaţie" /> <uc:wcDateInput ID="dtDestinationDate" runat="server" />
<asp:Label ID="lblDataConfirmare" runat="server" Text="Data confirmării" /> <uc:wcDateInput ID="dtDataConfirmare" runat="server" />
<court:CourtButton ID="btnAddIesire" runat="server" Text="Adaugă destinatar" ButtonAction="Adaugare" ValidationGroup="flux" />
<court:CourtButton ID="btnEditIesire" runat="server" Text="Modifică destinatar" ButtonAction="Modificare" ValidationGroup="flux" />
<court:CourtButton ID="btnDeleteIesire" runat="server" Text="Şterge destinatar" ButtonAction="Stergere" CausesValidation="false" />
</asp:PlaceHolder>
<br />
<court:CourtButton ID="btnAddDocument" runat="server" Text="Adaugă" ButtonAction="Adaugare" />
<court:CourtButton ID="btnEditDocument" runat="server" Text="Modifică" ButtonAction="Modificare" />
<court:CourtButton ID="btnDeleteDocument" runat="server" Text="Şterge" ButtonAction="Stergere" CausesValidation="false" OnClick="btnDeleteDocument_Click" />
<asp:PlaceHolder ID="phReason" runat="server">
<asp:PlaceHolder ID="phReasonText" runat="server"><asp:Label ID="lblReason" runat="server" Text="Motivul redeschiderii" /> <asp:TextBox ID="txtReason" runat="server" /></asp:PlaceHolder>
<court:CourtButton ID="btnReOpen" runat="server" Text="Redeschide" ButtonAction="Modificare" CausesValidation="false" />
</asp:PlaceHolder>
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
<Columns>
<asp:TemplateField><ItemTemplate><asp:Literal ID="ltrIsExecutionDocument" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Tip document" SortExpression="tipdocument"><ItemTemplate><a href='dosar_documente.aspx?id_dosar=<%# Eval("id_dosar") %>&amp;id_document=<%# Eval("id_document") %>'><%# Eval("tipdocument") %></a></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Număr" SortExpression="numar_full"><ItemTemplate><%# Eval("numar_full") %></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Data" SortExpression="data"><ItemTemplate><%# Eval("data", "{0:dd/MM/yyyy}") %></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Descriere"><ItemTemplate><%# Eval("descriere") %></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Secţia"><ItemTemplate><%# Eval("sectia") %></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Emitent / Destinatar"><ItemTemplate><asp:PlaceHolder ID="phFlux" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Instituţia"><ItemTemplate><asp:PlaceHolder ID="phInst" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:PlaceHolder ID="phButtons" runat="server" /></ItemTemplate></asp:TemplateField>
</Columns>
</ecris:CourtsGridView>
</asp:Content>
