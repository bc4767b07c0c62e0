<%@ Page Language="C#" Inherits="DosarStatisticalParte" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcAltNrDosar" Src="~/controls/wcAltNrDosar.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<uc:wcAltNrDosar ID="WcAltNrDosar1" runat="server" />
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<div id="divError" runat="server" class="mesajEroare"></div>
<div id="divInfo" runat="server" class="mesajInfo"></div>
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
<Columns>
<asp:TemplateField HeaderText="Calitate" SortExpression="tipparteindosar"><ItemTemplate><%# Eval("tipparteindosar") %> <%# Server.HtmlEncode(Convert.ToString(Eval("completare_tipcalitateparte"))) %></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Nume" SortExpression="nume"><ItemTemplate><a href='StatisticalParte.aspx?id_dosar=<%# Eval("id_dosar") %>&amp;id_parte=<%# Eval("id_parte") %>'><%# Eval("nume") %></a></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Clasa" SortExpression="tipclassnume"><ItemTemplate><%# Eval("tipclassnume") %></ItemTemplate></asp:TemplateField>
<asp:CheckBoxField DataField="IsCompleted" HeaderText="Completată" />
<asp:CheckBoxField DataField="Closed" HeaderText="Închisă" />
</Columns>
</ecris:CourtsGridView>
<div id="divContent" runat="server">
<p><asp:Literal ID="ltrNume" runat="server" /></p>
<table>
<asp:PlaceHolder ID="phNonCompany" runat="server">
<tr><td><asp:Label ID="lblSex" runat="server" Text="Sex" /></td><td><asp:RadioButtonList ID="rblSex" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="1">Masculin</asp:ListItem><asp:ListItem Value="0">Feminin</asp:ListItem></asp:RadioButtonList>
<asp:RequiredFieldValidator ID="rfvSex" runat="server" ControlToValidate="rblSex" ErrorMessage="Alegeţi sexul." Text="*" /></td></tr>
<tr><td><asp:Label ID="lblMinor" runat="server" Text="Minor" /></td><td><asp:RadioButtonList ID="rblMinor" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="1">Da</asp:ListItem><asp:ListItem Value="0">Nu</asp:ListItem></asp:RadioButtonList>
<asp:RequiredFieldValidator ID="rfvMinor" runat="server" ControlToValidate="rblMinor" ErrorMessage="Precizaţi dacă partea este minoră." Text="*" /></td></tr>
<tr><td><asp:Label ID="lblAsistentaPenal" runat="server" Text="Apărător din oficiu" /><asp:Label ID="lblAsistentaCivil" runat="server" Text="Asistenţă juridică din oficiu" /></td>
<td><asp:RadioButtonList ID="rblAsistentaJuridica" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="1">Da</asp:ListItem><asp:ListItem Value="0">Nu</asp:ListItem></asp:RadioButtonList>
<asp:RequiredFieldValidator ID="rfvAsistenta" runat="server" ControlToValidate="rblAsistentaJuridica" ErrorMessage="Precizaţi asistenţa juridică." Text="*" /></td></tr>
<asp:PlaceHolder ID="phJudecat" runat="server">
<tr><td><asp:Label ID="lblJudecat" runat="server" Text="Era arestat în această cauză" /></td><td><asp:RadioButtonList ID="rblJudecat" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="1">Da</asp:ListItem><asp:ListItem Value="0">Nu</asp:ListItem></asp:RadioButtonList>
<asp:RequiredFieldValidator ID="rfvJudecat" runat="server" ControlToValidate="rblJudecat" ErrorMessage="Precizaţi starea de arest în această cauză." Text="*" /></td></tr>
<tr><td><asp:Label ID="lblJudecatCauza" runat="server" Text="Judecat în stare de arest" /></td><td><asp:RadioButtonList ID="rblJudecatCauza" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="1">Da</asp:ListItem><asp:ListItem Value="0">Nu</asp:ListItem></asp:RadioButtonList>
<asp:RequiredFieldValidator ID="rfvJudecatCauza" runat="server" ControlToValidate="rblJudecatCauza" ErrorMessage="Precizaţi dacă a fost judecat în stare de arest." Text="*" /></td></tr>
</asp:PlaceHolder>
<tr><td><asp:Label ID="lblInterpret" runat="server" Text="Interpret" /></td><td><asp:RadioButtonList ID="rblInterpret" runat="server" RepeatDirection="Horizontal" AutoPostBack="true"><asp:ListItem Value="1">Da</asp:ListItem><asp:ListItem Value="0">Nu</asp:ListItem></asp:RadioButtonList>
<asp:RequiredFieldValidator ID="rfvInterpret" runat="server" ControlToValidate="rblInterpret" ErrorMessage="Precizaţi dacă este nevoie de interpret." Text="*" /></td></tr>
<tr><td><asp:Label ID="lblLimba" runat="server" Text="Limba" /></td><td><asp:DropDownList ID="ddlLimba" runat="server" />
<asp:RequiredFieldValidator ID="rfvLimba" runat="server" ControlToValidate="ddlLimba" InitialValue="0" ErrorMessage="Alegeţi limba." Text="*" /></td></tr>
<asp:PlaceHolder ID="phQualityOfAccusedPartyMandatory" runat="server" Visible="false">
<tr><td><asp:Label ID="lblQualityOfAccusedPartyMandatory" runat="server" /></td><td><asp:DropDownList ID="ddlQualityOfAccusedPartyMandatory" runat="server" />
<asp:RequiredFieldValidator ID="rfvQualityOfAccusedPartyMandatory" runat="server" ControlToValidate="ddlQualityOfAccusedPartyMandatory" InitialValue="0" ErrorMessage="Alegeţi calitatea inculpatului." Text="*" /></td></tr>
</asp:PlaceHolder>
<asp:PlaceHolder ID="phOcupatie" runat="server">
<tr><td><asp:Label ID="lblOcupatie" runat="server" Text="Ocupaţia" /></td><td><asp:PlaceHolder ID="phOcupatieTxt" runat="server"><asp:TextBox ID="txtOcupatie" runat="server" /></asp:PlaceHolder>
<asp:DropDownList ID="ddlOcupatie" runat="server" /><asp:RequiredFieldValidator ID="rfvOcupatie" runat="server" ControlToValidate="ddlOcupatie" InitialValue="0" ErrorMessage="Alegeţi ocupaţia." Text="*" /></td></tr>
</asp:PlaceHolder>
</asp:PlaceHolder>
<asp:PlaceHolder ID="phStudiiMandatory" runat="server">
<tr><td><asp:Label ID="lblStudiiMandatory" runat="server" Text="Studii" /></td><td><asp:DropDownList ID="ddlStudiiMandatory" runat="server" />
<asp:RequiredFieldValidator ID="rfvStudiiMandatory" runat="server" ControlToValidate="ddlStudiiMandatory" InitialValue="0" ErrorMessage="Alegeţi studiile." Text="*" /></td></tr>
</asp:PlaceHolder>
<tr><td><asp:Label ID="lblCetatenie" runat="server" Text="Cetăţenie" /></td><td><asp:ListBox ID="lbCetatenie" runat="server" SelectionMode="Multiple" />
<asp:RequiredFieldValidator ID="rfvCetatenie" runat="server" ControlToValidate="lbCetatenie" Text="*" /></td></tr>
<asp:PlaceHolder ID="phAntecedente" runat="server">
<tr><td><asp:Label ID="lblAntecedente" runat="server" Text="Antecedente" /></td><td><asp:DropDownList ID="ddlAntecedente" runat="server" />
<asp:RequiredFieldValidator ID="rfvAntecedente" runat="server" ControlToValidate="ddlAntecedente" InitialValue="0" ErrorMessage="Alegeţi antecedentele." Text="*" /></td></tr>
</asp:PlaceHolder>
<tr id="pnlCompanyAntecedente" runat="server"><td runat="server"><asp:Label ID="lblCompanyAntecedente" runat="server" Text="Antecedente" /></td><td runat="server"><asp:RadioButtonList ID="rdlCompanyAntecedente" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="1">Da</asp:ListItem><asp:ListItem Value="0">Nu</asp:ListItem></asp:RadioButtonList><asp:RequiredFieldValidator ID="rfvCompanyAntecedente" runat="server" ControlToValidate="rdlCompanyAntecedente" ErrorMessage="Precizaţi antecedentele." Text="*" /></td></tr>
</table>
<court:CourtButton ID="btnModifica" runat="server" Text="Salvează" ButtonAction="Modificare" />
</div>
</asp:Content>
