<%@ Page Language="C#" Inherits="dosar_comunicarep_creare" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<html>
<head runat="server"><title>Comunicări prealabile</title>
<script type="text/javascript">
function HideControl(id) { var e = document.getElementById(id); e.style.display = e.style.display == 'none' ? 'block' : 'none'; }
function modifica(form) { form.actiune.value = 'modifica'; }
function DeschidePopCitareReprezentant(idParte, idAdresa, hiddenId) {
    var v = prompt('Reprezentantul citat (id participant):', document.getElementById(hiddenId).value);
    if (v != null) document.getElementById(hiddenId).value = v;
}
</script>
</head>
<body>
<form id="form_comunicarip" runat="server">
<input type="hidden" name="actiune" value="" />
<uc:TopMenu ID="uxMainMenu" runat="server" />
<asp:Label ID="errorLabel" runat="server" />
<asp:Repeater ID="partiRepeater" runat="server" OnItemDataBound="RepeaterDataBound">
<ItemTemplate>
<asp:Table ID="tblParte" runat="server"><asp:TableRow><asp:TableCell>
<asp:CheckBox ID="parteSelected" runat="server" /> <%# Eval("nume") %> (<%# Eval("tipparteindosar") %>) - <%# Eval("adresa") %>
<asp:Label ID="nuSeEmitLabel" runat="server" Visible="false" Text="Nu se emit citaţii la această adresă." />
<asp:HiddenField ID="parteId" runat="server" Value='<%# Eval("id_parte") %>' />
<asp:HiddenField ID="adresaId" runat="server" Value='<%# Eval("id_adresa") %>' />
<asp:HiddenField ID="idComunicarePrealabila" runat="server" Value="-1" />
<asp:HiddenField ID="citare_reprezentant" runat="server" />
<asp:Panel ID="reprezentantTd" runat="server">Citare reprezentant <asp:Image ID="repImage" runat="server" ImageUrl="images/uncheck.gif" /></asp:Panel>
<asp:Button ID="btnComunicareNoua" runat="server" Text="Comunicare nouă" OnClientClick="this.form.actiune.value='noua';" OnClick="addAnotherUser" />
</asp:TableCell></asp:TableRow></asp:Table>

<asp:CheckBox ID="chkComunicare" runat="server" Text="Comunicare către parte" />
<asp:Table ID="tableComunicare" runat="server"><asp:TableRow><asp:TableCell>
Data emiterii <asp:TextBox ID="dataEmitere" runat="server" /> Termen (zile) <asp:TextBox ID="txtZileComunicare" runat="server" Text="10" />
<asp:CheckBox ID="depuneInExemplare" runat="server" Text="Depune în exemplare" />
<asp:Table ID="depuneTable" runat="server"><asp:TableRow><asp:TableCell>
Număr exemplare <asp:TextBox ID="nrExemplare" runat="server" />
<asp:CheckBox ID="chkCerereChemare" runat="server" Text="cererea de chemare în judecată" />
<asp:CheckBox ID="chkInscris" runat="server" Text="înscrisurile doveditoare" />
<asp:CheckBox ID="chkReprezentant" runat="server" Text="dovada calităţii de reprezentant" />
<asp:CheckBox ID="chkExtras" runat="server" Text="extras de carte funciară" />
<asp:CheckBox ID="chkIndeplinireProcedura" runat="server" Text="dovada îndeplinirii procedurii prealabile" />
</asp:TableCell></asp:TableRow></asp:Table>
<asp:CheckBox ID="chkIndica" runat="server" Text="Indică" />
<asp:Table ID="indicaTable" runat="server"><asp:TableRow><asp:TableCell>
<asp:CheckBox ID="chkNumeParat" runat="server" Text="numele pârâtului" />
<asp:CheckBox ID="chkDetaliiParti" runat="server" Text="domiciliul părţilor" />
<asp:CheckBox ID="chkCNP" runat="server" Text="codul numeric personal" />
<asp:CheckBox ID="chkDomiciliu" runat="server" Text="domiciliul ales pentru comunicări" />
<asp:CheckBox ID="chkReprezentantDetalii" runat="server" Text="numele reprezentantului" />
<asp:CheckBox ID="chkObiect" runat="server" Text="obiectul cererii" />
<asp:CheckBox ID="chkValoare" runat="server" Text="valoarea obiectului" />
<asp:CheckBox ID="chkDetaliiImobil" runat="server" Text="adresa imobilului" />
<asp:CheckBox ID="chkMotive" runat="server" Text="motivele cererii" />
<asp:CheckBox ID="chkDovezi" runat="server" Text="dovezile" />
</asp:TableCell></asp:TableRow></asp:Table>
<asp:CheckBox ID="chkTaxaTimbru" runat="server" Text="Taxa de timbru" /> <asp:TextBox ID="txtCuantumTaxa" runat="server" />
<asp:CheckBox ID="chkSanctiune" runat="server" Text="Sancţiune" Checked="true" />
Comunicată <uc:wcDateInput ID="dataComunicare" runat="server" /> Restituită <uc:wcDateInput ID="dataRestituire" runat="server" />
Termen <uc:wcDateInput ID="dataTermen" runat="server" /> Obligaţii îndeplinite <uc:wcDateInput ID="dataObligIndeplinite" runat="server" />
<asp:Panel ID="neIndeplinireObligatii" runat="server">Obligaţii neîndeplinite <uc:wcDateInput ID="dataObligNeindeplinite" runat="server" /></asp:Panel>
</asp:TableCell></asp:TableRow></asp:Table>

<asp:CheckBox ID="comunicareParat" runat="server" Text="Comunicare către pârât" />
<asp:Table ID="tableComParat" runat="server">
<asp:TableRow><asp:TableCell>Data emiterii <asp:TextBox ID="dataEmitereParat" runat="server" /> Termen (zile) <asp:TextBox ID="txtZileParat" runat="server" Text="25" />
Comunicată <uc:wcDateInput ID="dataComParat" runat="server" /> Restituită <uc:wcDateInput ID="dataRestParat" runat="server" />
Termen <uc:wcDateInput ID="dataTermenParat" runat="server" /> Depusă <uc:wcDateInput ID="dataDepunereParat" runat="server" /></asp:TableCell></asp:TableRow>
<asp:TableRow ID="nedepusParat"><asp:TableCell>Nedepusă <uc:wcDateInput ID="dataNeDepunereParat" runat="server" /></asp:TableCell></asp:TableRow>
</asp:Table>

<asp:CheckBox ID="comunicareReclamant" runat="server" Text="Comunicare către reclamant" />
<asp:Table ID="tableComReclamant" runat="server">
<asp:TableRow><asp:TableCell>Data emiterii <asp:TextBox ID="dataEmitereReclamant" runat="server" /> Termen (zile) <asp:TextBox ID="txtZileReclamant" runat="server" Text="10" />
Comunicată <uc:wcDateInput ID="dataComRec" runat="server" /> Restituită <uc:wcDateInput ID="dataRestRec" runat="server" />
Termen <uc:wcDateInput ID="dataTermenRec" runat="server" /> Depusă <uc:wcDateInput ID="dataDepunereRec" runat="server" /></asp:TableCell></asp:TableRow>
<asp:TableRow ID="nedepusReclamant"><asp:TableCell>Nedepusă <uc:wcDateInput ID="dataNeDepunereRec" runat="server" /></asp:TableCell></asp:TableRow>
</asp:Table>

<asp:CheckBox ID="chkCitare" runat="server" Text="Citarea părţilor" />
<asp:Table ID="tableMentiune" runat="server"><asp:TableRow><asp:TableCell>Menţiuni <asp:TextBox ID="mentiuni" runat="server" TextMode="MultiLine" /></asp:TableCell></asp:TableRow></asp:Table>

Acte trimise <asp:ListBox ID="selActeTrimitere" runat="server" SelectionMode="Multiple">
<asp:ListItem Value="1" Text="Cererea de chemare în judecată" /><asp:ListItem Value="2" Text="Înscrisurile" /><asp:ListItem Value="3" Text="Întâmpinarea" />
</asp:ListBox>
Prezentare la primărie <asp:DropDownList ID="selPrezentarePrimarie" runat="server"><asp:ListItem Value="0" Text="Nu" /><asp:ListItem Value="1" Text="Da" /></asp:DropDownList>
Locaţie <asp:DropDownList ID="selLocatiePrezentare" runat="server"><asp:ListItem Value="1" Text="În afara localităţii instanţei" /><asp:ListItem Value="2" Text="În localitatea instanţei" /></asp:DropDownList>
<asp:TextBox ID="selLocatieDetalii" runat="server" />

<asp:PlaceHolder ID="phCivilRecoursReport" runat="server">
<asp:CheckBox ID="chkReport" runat="server" Text="Raport art. 493 NCPC" />
<asp:Table ID="tblReport" runat="server"><asp:TableRow><asp:TableCell>
Termen (zile) <asp:TextBox ID="txtReportTerm" runat="server" Text="10" /> Data emiterii <asp:TextBox ID="dtReportEmitted" runat="server" />
Comunicat <uc:wcDateInput ID="dtReportCommunicated" runat="server" /> Restituit <uc:wcDateInput ID="dtReportReturned" runat="server" />
Termen depunere <asp:TextBox ID="txtReportDeadline" runat="server" /> Termen alertare <asp:TextBox ID="txtReportAlert" runat="server" />
Depus <uc:wcDateInput ID="dtPartyMetDate" runat="server" /> Nedepus <uc:wcDateInput ID="dtPartyMissedDate" runat="server" />
</asp:TableCell></asp:TableRow></asp:Table>
</asp:PlaceHolder>
<hr />
</ItemTemplate>
</asp:Repeater>
<asp:Button ID="submitButton" runat="server" Text="Creează comunicare" OnClientClick="this.form.actiune.value='adauga';" OnClick="saveForm" />
<asp:Button ID="deleteButton" runat="server" Text="Şterge comunicarea" Visible="false" OnClientClick="this.form.actiune.value='sterge'; return confirm('Ştergeţi comunicările?');" OnClick="deleteForm" />
</form>
</body>
</html>
