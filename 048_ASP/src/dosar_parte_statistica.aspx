<%@ Page Language="C#" Inherits="DosarParteStatistica" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<div id="divError" runat="server" class="mesajEroare"></div>
<div id="divInfo" runat="server" class="mesajInfo"></div>
<p><asp:Label ID="uxPersonNameText" runat="server" Text="Partea:" /> <asp:Label ID="uxPersonName" runat="server" /></p>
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
<tr><td><asp:Label ID="lblJudecat" runat="server" Text="Era arestat în această cauză" /></td><td><asp:RadioButtonList ID="rblJudecatAltaCauza" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="1">Da</asp:ListItem><asp:ListItem Value="0">Nu</asp:ListItem></asp:RadioButtonList>
<asp:RequiredFieldValidator ID="rfvJudecat" runat="server" ControlToValidate="rblJudecatAltaCauza" ErrorMessage="Precizaţi starea de arest în această cauză." Text="*" /></td></tr>
<tr><td><asp:Label ID="lblJudecatCauza" runat="server" Text="Judecat în stare de arest" /></td><td><asp:RadioButtonList ID="rblJudecatCauzaCurenta" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="1">Da</asp:ListItem><asp:ListItem Value="0">Nu</asp:ListItem></asp:RadioButtonList>
<asp:RequiredFieldValidator ID="rfvJudecatCauza" runat="server" ControlToValidate="rblJudecatCauzaCurenta" ErrorMessage="Precizaţi dacă a fost judecat în stare de arest." Text="*" /></td></tr>
<tr><td><asp:Label ID="lblInterpret" runat="server" Text="Interpret" /></td><td><asp:RadioButtonList ID="rblInterpret" runat="server" RepeatDirection="Horizontal" AutoPostBack="true"><asp:ListItem Value="1">Da</asp:ListItem><asp:ListItem Value="0">Nu</asp:ListItem></asp:RadioButtonList>
<asp:RequiredFieldValidator ID="rfvInterpret" runat="server" ControlToValidate="rblInterpret" ErrorMessage="Precizaţi dacă este nevoie de interpret." Text="*" /></td></tr>
<tr><td><asp:Label ID="lblLimba" runat="server" Text="Limba" /></td><td><asp:DropDownList ID="ddlLimba" runat="server" />
<asp:RequiredFieldValidator ID="rfvLimba" runat="server" ControlToValidate="ddlLimba" InitialValue="0" ErrorMessage="Alegeţi limba." Text="*" /></td></tr>
</asp:PlaceHolder>
<asp:PlaceHolder ID="phOcupatieMandatory" runat="server">
<tr><td><asp:Label ID="lblOcupatieMandatory" runat="server" Text="Ocupaţia" /></td><td><asp:PlaceHolder ID="phTextOcupatieMandatory" runat="server"><asp:TextBox ID="txtOcupatieMandatory" runat="server" /></asp:PlaceHolder>
<asp:DropDownList ID="ddlOcupatieMandatory" runat="server" /><asp:RequiredFieldValidator ID="rfvOcupatie" runat="server" ControlToValidate="ddlOcupatieMandatory" InitialValue="0" ErrorMessage="Alegeţi ocupaţia." Text="*" /></td></tr>
</asp:PlaceHolder>
<asp:PlaceHolder ID="phStudiiMandatory" runat="server">
<tr><td><asp:Label ID="lblStudiiMandatory" runat="server" Text="Studii" /></td><td><asp:DropDownList ID="ddlStudiiMandatory" runat="server" />
<asp:RequiredFieldValidator ID="rfvStudiiMandatory" runat="server" ControlToValidate="ddlStudiiMandatory" InitialValue="0" ErrorMessage="Alegeţi studiile." Text="*" /></td></tr>
</asp:PlaceHolder>
<asp:PlaceHolder ID="phQualityOfAccusedPartyMandatory" runat="server">
<tr><td><asp:Label ID="lblQualityOfAccusedPartyMandatory" runat="server" Text="Calitatea inculpatului" /></td><td><asp:DropDownList ID="ddlQualityOfAccusedPartyMandatory" runat="server" />
<asp:RequiredFieldValidator ID="rfvQualityOfAccusedPartyMandatory" runat="server" ControlToValidate="ddlQualityOfAccusedPartyMandatory" InitialValue="0" ErrorMessage="Alegeţi calitatea inculpatului." Text="*" /></td></tr>
</asp:PlaceHolder>
</asp:PlaceHolder>
<tr><td><asp:Label ID="lblCetatenie" runat="server" Text="Cetăţenie" /></td><td><asp:ListBox ID="lbCetatenie" runat="server" SelectionMode="Multiple" />
<asp:RequiredFieldValidator ID="rfvCetatenie" runat="server" ControlToValidate="lbCetatenie" Text="*" /></td></tr>
<asp:PlaceHolder ID="phAntecedente" runat="server">
<tr><td><asp:Label ID="lblAntecedente" runat="server" Text="Antecedente" /></td><td><asp:DropDownList ID="ddlAntecedente" runat="server" />
<asp:RequiredFieldValidator ID="rfvAntecedente" runat="server" ControlToValidate="ddlAntecedente" InitialValue="0" ErrorMessage="Alegeţi antecedentele." Text="*" /></td></tr>
</asp:PlaceHolder>
<tr id="pnlCompanyAntecedente" runat="server"><td runat="server"><asp:Label ID="lblCompanyAntecedente" runat="server" Text="Antecedente" /></td><td runat="server"><asp:RadioButtonList ID="rdlCompanyAntecedente" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="1">Da</asp:ListItem><asp:ListItem Value="0">Nu</asp:ListItem></asp:RadioButtonList><asp:RequiredFieldValidator ID="rfvCompanyAntecedente" runat="server" ControlToValidate="rdlCompanyAntecedente" ErrorMessage="Precizaţi antecedentele." Text="*" /></td></tr>
<asp:PlaceHolder ID="phFacultative" runat="server">
<tr><td>Data naşterii</td><td><uc:wcDateInput ID="wcDataNasterii" runat="server" /></td></tr>
<tr><td>Locul naşterii</td><td><asp:TextBox ID="txtLocalitate" runat="server" /> <asp:DropDownList ID="ddlJudetNastere" runat="server" /></td></tr>
<tr><td>Numele mamei</td><td><asp:TextBox ID="txtNumeMama" runat="server" /></td></tr>
<tr><td>Numele tatălui</td><td><asp:TextBox ID="txtNumeTata" runat="server" /></td></tr>
<tr><td>Stagiu militar</td><td><asp:DropDownList ID="ddlMilitar" runat="server"><asp:ListItem Value="0">-- Alegeţi din listă --</asp:ListItem><asp:ListItem Value="1">Satisfăcut</asp:ListItem><asp:ListItem Value="2">Nesatisfăcut</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Cazier fiscal</td><td><asp:CheckBox ID="chkFiscalPerson" runat="server" /> <uc:wcDateInput ID="dtStartPerson" runat="server" /> <uc:wcDateInput ID="dtExpPerson" runat="server" /></td></tr>
<asp:PlaceHolder ID="phStudiFacultative" runat="server">
<tr><td><asp:Label ID="lblStudiiFacultative" runat="server" Text="Studii" /></td><td><asp:DropDownList ID="ddlStudiiFacultative" runat="server" /></td></tr>
</asp:PlaceHolder>
<asp:PlaceHolder ID="phOcupatieFacultative" runat="server">
<tr><td><asp:Label ID="Label1" runat="server" Text="Ocupaţia" /></td><td><asp:PlaceHolder ID="phTextOcupatieFacultative" runat="server"><asp:TextBox ID="txtOcupatieFacultative" runat="server" /></asp:PlaceHolder>
<asp:DropDownList ID="ddlOcupatieFacultative" runat="server" /><asp:RequiredFieldValidator ID="rfvOcupatieFacultative" runat="server" ControlToValidate="ddlOcupatieFacultative" Enabled="false" Text="*" /></td></tr>
</asp:PlaceHolder>
</asp:PlaceHolder>
<asp:PlaceHolder ID="phCompany" runat="server">
<tr><td>Număr de înregistrare</td><td><asp:TextBox ID="txtRegNumber" runat="server" /></td></tr>
<tr><td>Cod fiscal</td><td><asp:TextBox ID="txtFiscalCode" runat="server" /></td></tr>
<tr><td>IBAN</td><td><asp:TextBox ID="txtIBAN" runat="server" /></td></tr>
<tr><td>Cazier fiscal</td><td><asp:CheckBox ID="chkFiscalCompany" runat="server" /> <uc:wcDateInput ID="dtStartCompany" runat="server" /> <uc:wcDateInput ID="dtExpCompany" runat="server" /></td></tr>
</asp:PlaceHolder>
</table>
<court:CourtButton ID="btnModifica" runat="server" Text="Salvează" ButtonAction="Modificare" />
</asp:Content>
