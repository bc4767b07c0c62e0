<%@ Page Language="C#" Inherits="InteractionProbation" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcAltNrDosar" Src="~/controls/wcAltNrDosar.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcCombo" Src="~/controls/wcCombo.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcDateInput" Src="~/controls/wcDateInput.ascx" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<uc:wcAltNrDosar ID="WcAltNrDosar1" runat="server" />
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<h3><div id="divTitle" runat="server"></div></h3>
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<table>
<tr><td><asp:Label ID="lblParte" runat="server" Text="Partea" /></td><td><uc:wcCombo ID="WcComboParte" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblTemeiulCererii" runat="server" Text="Temeiul cererii" /></td><td><asp:DropDownList ID="ddlTemeiulCererii" runat="server">
<asp:ListItem Value="0" Text="-- Alegeţi din listă --" />
<asp:ListItem Value="1" Text="Art. 17 din Legea nr. 252/2013 (referat de evaluare)" />
<asp:ListItem Value="2" Text="Art. 18 din Legea nr. 252/2013 (referat la cererea instanţei)" />
</asp:DropDownList></td></tr>
<tr><td><asp:Label ID="lblProbationOffice" runat="server" Text="Serviciul de probaţiune" /></td><td><uc:wcCombo ID="WcComboProbationOffice" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblObiectulCererii" runat="server" Text="Obiectul cererii" /></td><td><asp:TextBox ID="txtObiectulCererii" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td><asp:Label ID="lblDateOfRequest" runat="server" Text="Data cererii" /></td><td><uc:wcDateInput ID="WcDateOfRequest" runat="server" /></td></tr>
<tr><td><asp:Label ID="lblAttachAdresa" runat="server" Text="Adresa ataşată" /></td><td><uc:wcCombo ID="WcComboAttachAdresa" runat="server" /></td></tr>
</table>
<table>
<tr><td>Obiectul principal</td><td id="tdPrimaryObiect" runat="server"></td></tr>
<tr><td>Obiecte secundare</td><td id="tdSecondaryObiects" runat="server"></td></tr>
<tr><td>Locul de detenţie</td><td id="tdDetentionPlace" runat="server"></td></tr>
<tr><td>Nume</td><td id="tdParteName" runat="server"></td><td>Locul naşterii</td><td id="tdPlaceOfBirth" runat="server"></td></tr>
<tr><td>Prenume</td><td id="tdParteSurname" runat="server"></td><td>Data naşterii</td><td id="tdDateOfBirth" runat="server"></td></tr>
<tr><td>Adresa</td><td id="tdAddress" runat="server"></td><td>CNP</td><td id="tdCNP" runat="server"></td></tr>
<tr><td>Iniţiator</td><td id="tdInitiator" runat="server"></td><td>Data cererii</td><td id="tdDateOfRequest" runat="server"></td></tr>
</table>
<court:CourtButton ID="btnFiltreaza" runat="server" Text="Trimite cererea" ButtonAction="Adaugare" />
<table id="tblReferatDeEvaluare" runat="server" visible="false">
<tr><td>Data răspunsului</td><td id="tdDateOfResponse" runat="server"></td></tr>
<tr><td>Modalitatea de soluţionare</td><td id="tdModalitateSolutionare" runat="server"></td></tr>
<tr><td>Soluţia intermediară</td><td id="tdSolutieIntermediara" runat="server"></td></tr>
<tr><td>Observaţii</td><td id="tdNotes" runat="server"></td></tr>
<tr><td>Servicii de probaţiune secundare</td><td id="tdSecondaryProbationServices" runat="server"></td></tr>
<tr><td id="Td1" runat="server">Referatul de evaluare</td><td><asp:HyperLink ID="hypReferatDeEvaluare" runat="server" /></td></tr>
</table>
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateField HeaderText="Data cererii" SortExpression="DateOfRequest"><ItemTemplate><asp:Label ID="lblDateRequest" runat="server" Text='<%# Eval("DateOfRequest", "{0:dd/MM/yyyy}") %>' /><asp:Label ID="lblRequestGUID" runat="server" Visible="false" Text='<%# Eval("RequestGUID") %>' /><asp:Label ID="lblParteID" runat="server" Visible="false" Text='<%# Eval("ParteID") %>' /><asp:Label ID="lblDosarID" runat="server" Visible="false" Text='<%# Eval("DosarID") %>' /><asp:Label ID="lblAttachedAdresaID" runat="server" Visible="false" Text='<%# Eval("AttachedAdresaID") %>' /><asp:Label ID="lblProbationOfficeID" runat="server" Visible="false" Text='<%# Eval("ProbationOfficeID") %>' /><asp:Label ID="lblSolutionID" runat="server" Visible="false" Text='<%# Eval("SolutionID") %>' /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="ParteNume" HeaderText="Nume" SortExpression="ParteNume" />
<asp:BoundField DataField="PartePrenume" HeaderText="Prenume" />
<asp:BoundField DataField="ProbationOfficeNume" HeaderText="Serviciul de probaţiune" />
<asp:BoundField DataField="StatusName" HeaderText="Stare" />
<asp:BoundField DataField="DateOfResponse" HeaderText="Data răspunsului" DataFormatString="{0:dd/MM/yyyy}" />
<asp:TemplateField HeaderText="Reînnoiri"><ItemTemplate><%# GetRenewal(Eval("RenewalDate"), Eval("RenewalCount")) %></ItemTemplate></asp:TemplateField>
<asp:ButtonField CommandName="RenewRequest" Text="Reînnoieşte" />
<asp:ButtonField CommandName="Details" Text="Detalii" />
</Columns>
</ecris:CourtsGridView>
</asp:Content>
