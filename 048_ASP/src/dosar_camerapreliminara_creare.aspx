<%@ Page Language="C#" Inherits="dosar_camerapreliminara_creare" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<html>
<head runat="server"><title>Cameră preliminară</title>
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
<asp:CheckBox ID="parteSelected" runat="server" /> <%# Eval("nume") %> (<%# Eval("tipparteindosar") %>) - <%# Eval("adresa") %>
<asp:Label ID="nuSeEmitLabel" runat="server" Visible="false" Text="Nu se emit citaţii la această adresă." />
<asp:HiddenField ID="parteId" runat="server" Value='<%# Eval("id_parte") %>' />
<asp:HiddenField ID="adresaId" runat="server" Value='<%# Eval("id_adresa") %>' />
<asp:HiddenField ID="idCameraPreliminara" runat="server" Value="-1" />
<asp:HiddenField ID="citare_reprezentant" runat="server" />
<asp:Panel ID="reprezentantTd" runat="server">Citare reprezentant <asp:Image ID="repImage" runat="server" ImageUrl="images/uncheck.gif" /></asp:Panel>
<asp:CheckBox ID="chkRechizitoriu" runat="server" /><asp:Literal ID="litCommunicationParty" runat="server" /> <uc:wcDateInput ID="dtRechizitoriu" runat="server" />
<asp:CheckBox ID="aparatorOficiu" runat="server" Text="Apărător din oficiu" />
<asp:Literal ID="litToCommunicateToParty" runat="server" />
<asp:Literal ID="litTermenCereri" runat="server" /> <asp:TextBox ID="txtTermenCereri" runat="server" />
Comunicat <uc:wcDateInput ID="dtComunicare" runat="server" /> <asp:Literal ID="litLimitaCereri" runat="server" /> <uc:wcDateInput ID="dtLimitaCereri" runat="server" />
<asp:Literal ID="litFormularParty" runat="server" /> <uc:wcDateInput ID="dtFormulareCereri" runat="server" />
<asp:CheckBox ID="chkNote" runat="server" /><asp:Literal ID="litNotes" runat="server" />
<asp:Table ID="tableMentiune" runat="server"><asp:TableRow><asp:TableCell><asp:TextBox ID="txtNote" runat="server" TextMode="MultiLine" /></asp:TableCell></asp:TableRow></asp:Table>
Prezentare la instanţă (zile) <asp:TextBox ID="txtPrezentareInstanta" runat="server" />
<asp:PlaceHolder ID="phCommunicationParchetAndSolution" runat="server">
<asp:CheckBox ID="chkFaraParchet" runat="server" Text="Fără comunicare la parchet" />
<asp:Table ID="tblComunicareParchet" runat="server">
<asp:TableRow><asp:TableCell>Cererile comunicate parchetului <uc:wcDateInput ID="dtComunicareCereriLaParchet" runat="server" /> Termen <uc:wcDateInput ID="dtTermenParchet" runat="server" /></asp:TableCell></asp:TableRow>
<asp:TableRow ID="trRaspunsParchet"><asp:TableCell>Răspunsul parchetului <uc:wcDateInput ID="dtRaspunsParchet" runat="server" />
<asp:RadioButtonList ID="rbRaspunsParchet" runat="server"><asp:ListItem Value="1" Text="Menţine trimiterea în judecată" /><asp:ListItem Value="2" Text="Solicită restituirea cauzei" /></asp:RadioButtonList></asp:TableCell></asp:TableRow>
<asp:TableRow ID="trComunicareIncheiere"><asp:TableCell>Încheierea comunicată <uc:wcDateInput ID="dtComunicareIncheiere" runat="server" /></asp:TableCell></asp:TableRow>
<asp:TableRow ID="trTermenRemediere"><asp:TableCell>Termen de remediere <uc:wcDateInput ID="dtTermenRemediere" runat="server" /></asp:TableCell></asp:TableRow>
</asp:Table>
Soluţia finală <asp:RadioButtonList ID="rbSolutieFinala" runat="server"><asp:ListItem Value="1" Text="Începerea judecăţii" /><asp:ListItem Value="2" Text="Restituirea cauzei la parchet" /></asp:RadioButtonList>
Începerea judecăţii <uc:wcDateInput ID="dtIncepereJudecata" runat="server" /> Temei <asp:TextBox ID="txtTemei" runat="server" />
</asp:PlaceHolder>
<hr />
</ItemTemplate>
</asp:Repeater>
<asp:Button ID="submitButton" runat="server" OnClientClick="this.form.actiune.value='adauga';" OnClick="saveForm" />
<asp:Button ID="deleteButton" runat="server" Visible="false" OnClientClick="this.form.actiune.value='sterge'; return confirm('Ştergeţi comunicările?');" OnClick="deleteForm" />
</form>
</body>
</html>
