<%@ Page Language="C#" Inherits="DosarInfoGenerale" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcAltNrDosar" Src="~/controls/wcAltNrDosar.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcCombo" Src="~/controls/wcCombo.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Informaţii generale</title></head>
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<div id="divHiddenFields" runat="server"><asp:HiddenField ID="hfSource" runat="server" /><asp:HiddenField ID="hfDosarObjectIDSecondary" runat="server" /></div>
<uc:wcAltNrDosar ID="WcAltNrDosar1" runat="server" />
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<div id="div4btn_dosarparti" runat="server"></div>
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<table>
<tr><td>Număr unic</td><td><asp:Label ID="lblNrUnicCaz" runat="server" /> <asp:HyperLink ID="hyperLinkSolutiaSedinteiPentruDosarul" runat="server" /> <asp:HyperLink ID="hlRepartizare" runat="server" Text="Repartizare" /></td></tr>
<tr><td>Număr în format vechi</td><td><asp:TextBox ID="tbxNumar" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblDataComponenta" runat="server" Text="Data dosarului" /></td><td><asp:PlaceHolder ID="phDataDosar" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblDataInitialaComponenta" runat="server" Text="Data iniţială" /></td><td><uc:wcDateInput ID="WcDataInitiala" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblTipStadiuProcesual" runat="server" Text="Stadiu procesual" /></td><td><uc:wcCombo ID="WcComboTipStadiuProcesual" runat="server" /></td></tr>
<tr id="trCompoundProceduralStage" runat="server"><td>Al doilea stadiu procesual</td><td><uc:wcCombo ID="WcComboCompoundProceduralStage" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblMateriaJuridica" runat="server" Text="Materie juridică" /></td><td><uc:wcCombo ID="WcComboIdCategorieCaz" runat="server" /></td></tr>
<tr><td>Dosar</td><td><asp:ListBox ID="lstMinoriArestati" runat="server" SelectionMode="Multiple" /></td></tr>
<tr><td>Confidenţial</td><td><asp:CheckBox ID="chkConfidential" runat="server" /> Rejudecare NCPP <asp:CheckBox ID="chkRejudecare" runat="server" /> <asp:CheckBox ID="chkVisibleDossier" runat="server" Text="Vizibil" /></td></tr>
<asp:PlaceHolder ID="phSesizareICCJ" runat="server">
<tr><td>Texte de lege</td><td><asp:TextBox ID="txtLawTexts" runat="server" /></td></tr>
<tr><td>Întrebarea prealabilă</td><td><asp:TextBox ID="txtContent" runat="server" /></td></tr>
<tr><td>Cuvinte cheie</td><td><asp:TextBox ID="txtKeyWords" runat="server" /></td></tr>
<tr><td>Secţii</td><td><asp:ListBox ID="lstDepartments" runat="server" SelectionMode="Multiple" /></td></tr>
</asp:PlaceHolder>
<tr id="rowObCauzei" runat="server"><td>Obiectul cauzei</td><td><asp:Label ID="lblObCauzei" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblObiectulPrincipal" runat="server" Text="Obiect principal" /></td><td>
<asp:Label ID="lbPenalCode" runat="server" Text="Cod penal" /> <asp:DropDownList ID="cbPenalCode" runat="server" AutoPostBack="true" />
<asp:UpdatePanel ID="ajaxPanelPrimaryObject" runat="server"><ContentTemplate>
<asp:Label ID="lblInactiveObjectPrincipal" runat="server" /><uc:wcCombo ID="WcComboObiectulPrincipal" runat="server" />
<asp:TextBox ID="txtObjectId" runat="server" /><asp:Button ID="btnCauta" runat="server" Text="Caută" OnClick="btnCauta_Click" />
<asp:PlaceHolder ID="phPrimaryObjectError" runat="server">Obiectul cu acest cod nu există în lista materiei.</asp:PlaceHolder>
<asp:CheckBox ID="chkCuAplicarea13Primary" runat="server" Text="Cu aplicarea art. 13 CP" /> <asp:CheckBox ID="chkFamilyViolence" runat="server" Text="Violenţă în familie" />
</ContentTemplate></asp:UpdatePanel>
</td></tr>
<tr><td>Completare obiect</td><td><asp:TextBox ID="tbxCompletareObiect" runat="server" /></td></tr>
<tr><td>Corpuri delicte</td><td><asp:CheckBox ID="chkCorpuriDelicte" runat="server" /><div id="divCorpuriDelicte" runat="server"><asp:TextBox ID="txtCorpuriDelicte" runat="server" /></div></td></tr>
<tr><td>Număr de părţi</td><td><asp:TextBox ID="txtNumberOfPersons" runat="server" /></td></tr>
<tr><td>Număr de volume</td><td><asp:TextBox ID="txtNumberOfComponents" runat="server" /></td></tr>
<tr><td>Judecător responsabil</td><td><asp:DropDownList ID="id_presedinte" runat="server" /></td></tr>
<tr><td>Finalizate</td><td><asp:CheckBox ID="acte_prealabile" runat="server" Text="acte prealabile" /> <asp:CheckBox ID="procedura_filtru" runat="server" Text="procedura de filtru" /> <asp:CheckBox ID="camera_preliminara" runat="server" Text="camera preliminară" /></td></tr>
<tr><td>Alte persoane de alertat</td><td><asp:ListBox ID="lstAltePersAlertabile" runat="server" SelectionMode="Multiple" /></td></tr>
</table>
<court:CourtButton ID="btnDosarModifica" runat="server" Text="Modifică" ButtonAction="Modificare" />
<p><asp:Label ID="lblPerioadaArhivare" runat="server" Text="Perioada de arhivare" /> <asp:DropDownList ID="cmbPerioadaArhivare" runat="server" />
<court:CourtButton ID="btnArchivare" runat="server" Text="Arhivează" ButtonAction="Modificare" /></p>
<asp:Panel ID="pnlDelete" runat="server">Motivul ştergerii <asp:TextBox ID="txtMotivulStergerii" runat="server" /> <court:CourtButton ID="btnStergeDossar" runat="server" ButtonAction="Stergere" /></asp:Panel>
<h3><asp:Label ID="lblObjectSecondary" runat="server" Text="Obiecte secundare" /></h3>
<asp:UpdatePanel ID="ajaxPanelSecondaryObject" runat="server"><ContentTemplate>
<asp:Label ID="lblInactiveObjectSecondary" runat="server" /><uc:wcCombo ID="WcComboObiectulSec" runat="server" />
<asp:TextBox ID="txtSecondaryObjectId" runat="server" /><asp:Button ID="btnSecondaryCauta" runat="server" Text="Caută" OnClick="btnSecondaryCauta_Click" />
<asp:PlaceHolder ID="phSecondaryObjectError" runat="server" Visible="false">Obiectul cu acest cod nu există în lista materiei.</asp:PlaceHolder>
<asp:CheckBox ID="chkCuAplicarea13Secondary" runat="server" Text="Cu aplicarea art. 13 CP" /> <asp:CheckBox ID="chkFamilyViolenceSecondary" runat="server" Text="Violenţă în familie" Visible="false" />
</ContentTemplate></asp:UpdatePanel>
Completare <asp:TextBox ID="tbxCompletareObiectSecundar" runat="server" />
<court:CourtButton ID="btnAdaugaSecondaryObject" runat="server" Text="Adaugă" ButtonAction="Adaugare" />
<court:CourtButton ID="btnModificaSecondaryObject" runat="server" Text="Modifică" ButtonAction="Modificare" Enabled="false" />
<court:CourtButton ID="btnStergeSecondaryObject" runat="server" Text="Şterge" ButtonAction="Stergere" Enabled="false" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:HyperLinkField DataTextField="obiect" DataNavigateUrlFields="id_dosar,id_dosar_obiect" DataNavigateUrlFormatString="dosar_info_generale.aspx?id_dosar={0}&amp;id_dosar_obiect_secondary={1}" HeaderText="Obiect" SortExpression="obiect" />
<asp:BoundField DataField="obiectdosar" HeaderText="Completare" />
<asp:BoundField DataField="complexitate" HeaderText="Complexitate" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
