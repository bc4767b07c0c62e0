<%@ Page Language="C#" Inherits="_contents_dossiers_dosar_transfer" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<%@ Register TagPrefix="ajax" Namespace="AjaxControlToolkit" Assembly="AjaxControlToolkit" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" OnAsyncPostBackError="ScriptManager1_AsyncPostBackError" />
<asp:Timer ID="Timer1" runat="server" Interval="60000" OnTick="Timer_Tick" />
<asp:HiddenField ID="hObjectId" runat="server" />
<asp:HiddenField ID="hAlreadyClick" runat="server" />
<h3>Transfer dosare</h3>
<div id="divError" runat="server" visible="false" class="mesajEroare"></div>
<div id="divInfo" runat="server" visible="false" class="mesajInfo"></div>
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<table>
<tr><td><asp:Label ID="lblInstanta" runat="server" Text="Instituţia sursă" /></td><td><asp:DropDownList ID="ddlInstanta" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlInstanta_SelectedIndexChanged" /><asp:RequiredFieldValidator ID="rfvInstanta" runat="server" ControlToValidate="ddlInstanta" InitialValue="0" ErrorMessage="*" /></td></tr>
<tr><td><asp:Label ID="lblNumarNational" runat="server" Text="Număr dosar" /></td><td><asp:TextBox ID="txtNumarNational" runat="server" MaxLength="25" /><asp:RequiredFieldValidator ID="rfvNumarNational" runat="server" ControlToValidate="txtNumarNational" ErrorMessage="*" /> <asp:CheckBox ID="chkUniqueNumNat" runat="server" Text="Generează număr unic" /></td></tr>
<tr><td><asp:Label ID="lblAutomat" runat="server" Text="Repartizare automată" /></td><td><asp:CheckBox ID="chkAutomat" runat="server" /> <asp:CheckBox ID="chkRejudecare" runat="server" Text="Rejudecare NCPP" /></td></tr>
<tr><td><asp:Label ID="lblStadiuProcesual" runat="server" Text="Stadiu procesual" /></td><td><asp:DropDownList ID="ddlStadiuProcesual" runat="server" /><asp:RequiredFieldValidator ID="rfvStadiuProcesual" runat="server" ControlToValidate="ddlStadiuProcesual" InitialValue="0" ErrorMessage="*" /></td></tr>
<tr><td><asp:Label ID="lblMateriaJuridica" runat="server" Text="Materie juridică" /></td><td><asp:DropDownList ID="ddlMateriaJuridica" runat="server" AutoPostBack="true" /><asp:RequiredFieldValidator ID="rfvMateriaJuridica" runat="server" ControlToValidate="ddlMateriaJuridica" InitialValue="0" ErrorMessage="*" Enabled="false" /></td></tr>
<tr><td><asp:Label ID="lblObiectDosar" runat="server" Text="Obiect principal" /></td><td>
<asp:UpdatePanel ID="ajaxPanelPrimaryObject" runat="server"><ContentTemplate>
<asp:DropDownList ID="ddlObiectDosar" runat="server" /><asp:RequiredFieldValidator ID="rfvObiectDosar" runat="server" ControlToValidate="ddlObiectDosar" InitialValue="0" ErrorMessage="*" Enabled="false" />
<ajax:ListSearchExtender ID="id_tipobiectListExtender" runat="server" TargetControlID="ddlObiectDosar" />
<asp:TextBox ID="txtObjectId" runat="server" /><asp:Button ID="btnObjectCauta" runat="server" Text="Caută" CausesValidation="false" OnClick="btnObjectCauta_Click" />
<asp:PlaceHolder ID="phPrimaryObjectError" runat="server">Obiectul cu acest cod nu există în lista materiei.</asp:PlaceHolder>
</ContentTemplate></asp:UpdatePanel>
</td></tr>
<tr><td><asp:Label ID="lblSecondaryObject" runat="server" Text="Obiecte secundare" /></td><td><asp:ListBox ID="lbSecondaryObject" runat="server" /> <court:CourtButton ID="btnAddSecObj" runat="server" Text="Adaugă" ButtonAction="Adaugare" CausesValidation="false" /><asp:PlaceHolder ID="phSecondaryObjects" runat="server" /></td></tr>
</table>
<court:CourtButton ID="btnTransfer" runat="server" Text="Iniţiază transferul" ButtonAction="Adaugare" />
<court:CourtButton ID="btnRefresh" runat="server" Text="Reîmprospătează" ButtonAction="Cauta" CausesValidation="false" />
<asp:Literal ID="litResult" runat="server" />
<h4>Cereri în aşteptare</h4>
<asp:UpdatePanel ID="UpdatePanel3" runat="server"><ContentTemplate>
<asp:Repeater ID="rptRequest" runat="server" OnItemCommand="rptRequest_ItemCommand" OnItemDataBound="rptRequest_ItemDataBound">
<HeaderTemplate><table><tr><th>Număr dosar</th><th>Instituţia</th><th>Iniţiat la</th><th>Stare</th><th></th></tr></HeaderTemplate>
<ItemTemplate><tr><td><%# Eval("numar_national") %></td><td><%# Eval("institutie") %></td><td><%# Eval("data_initiere_transfer", "{0:dd.MM.yyyy HH:mm}") %></td><td>
<asp:PlaceHolder ID="phWaiting" runat="server" Visible="false">Se aşteaptă dosarul.</asp:PlaceHolder>
<asp:PlaceHolder ID="phError" runat="server" Visible="false">Dosarul nu a fost primit. <court:CourtButton ID="btnRequest" runat="server" Text="Cere din nou" ButtonAction="Adaugare" CausesValidation="false" CommandName="Request" CommandArgument='<%# Eval("id_dosar_transfer") %>' /></asp:PlaceHolder>
<asp:PlaceHolder ID="phMessage" runat="server" Visible="false"><%# Eval("mesaj") %></asp:PlaceHolder>
</td><td><court:CourtButton ID="btnDelete" runat="server" Text="Şterge" ButtonAction="Stergere" CausesValidation="false" CommandName="Delete" CommandArgument='<%# Eval("id_dosar_transfer") %>' /></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</ContentTemplate></asp:UpdatePanel>
<h4>Dosare primite</h4>
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<ecris:CourtsGridView ID="gvReceived" runat="server" AutoGenerateColumns="false" OnRowDataBound="gvReceived_RowDataBound" OnPageIndexChanging="gvReceived_PageIndexChanging" OnSorting="gvReceived_Sorting">
<Columns>
<asp:BoundField DataField="numar_national" HeaderText="Număr dosar" SortExpression="numar_national" />
<asp:BoundField DataField="institutie" HeaderText="Instituţia" SortExpression="institutie" />
<asp:BoundField DataField="data_finalizare_transfer" HeaderText="Primit la" DataFormatString="{0:dd.MM.yyyy HH:mm}" SortExpression="data_finalizare_transfer" />
<asp:BoundField DataField="mesaj" HeaderText="Rezultat" />
<asp:TemplateField><ItemTemplate><asp:PlaceHolder ID="phMesaj" runat="server" Visible="false" /></ItemTemplate></asp:TemplateField>
</Columns>
</ecris:CourtsGridView>
</ContentTemplate></asp:UpdatePanel>
<asp:UpdatePanel ID="UpdatePanel2" runat="server"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
</asp:Content>
