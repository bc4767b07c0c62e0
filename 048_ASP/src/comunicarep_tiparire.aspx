<%@ Page Language="C#" Inherits="dosar_comunicarep_tiparire" AutoEventWireup="false" %>
<html>
<head runat="server"><title>Comunicări prealabile - tipărire</title></head>
<body>
<form id="form1" runat="server">
<asp:Repeater ID="comunicari" runat="server" OnItemDataBound="comunicariDataBound">
<ItemTemplate>
<asp:Label ID="pageBreakFin1" runat="server" />
<asp:PlaceHolder ID="phAntet" runat="server" />
<asp:Panel ID="completPanel" runat="server"><asp:Label ID="disclaimer" runat="server" Text="Comunicarea se face în temeiul art. 200 Cod procedură civilă." /></asp:Panel>
<h3>COMUNICARE</h3>
<p>Către <asp:Label ID="destinatar" runat="server" Text='<%# Eval("NumeParte") %>' /><asp:Label ID="introdusL1" runat="server" />, <asp:Label ID="prinReclamant" runat="server" /><asp:Label ID="domiciliuUpdated" runat="server" /></b></p>
<p>Adresa: <asp:Label ID="adresaDestinatar" runat="server" /></p>
<asp:Table ID="regularizareTable" runat="server">
<asp:TableRow ID="depuneRow"><asp:TableCell>Vă depuneţi în <%# Eval("nrExemplare") %> exemplare: <asp:Label ID="cerereChemareRow" runat="server" Text="cererea de chemare în judecată, " /><asp:Label ID="inscrisuri" runat="server" Text="înscrisurile, " /><asp:Label ID="reprezentant" runat="server" Text="dovada calităţii de reprezentant, " /><asp:Label ID="extras" runat="server" Text="extrasul de carte funciară, " /><asp:Label ID="indeplinireProcedura" runat="server" Text="dovada îndeplinirii procedurii prealabile" /></asp:TableCell></asp:TableRow>
<asp:TableRow ID="indica"><asp:TableCell>Să indicaţi: <asp:Label ID="numeParat" runat="server" Text="numele pârâtului, " /><asp:Label ID="detaliiParti" runat="server" Text="domiciliul părţilor, " /><asp:Label ID="CNP" runat="server" Text="codul numeric personal, " /><asp:Label ID="domiciliu" runat="server" Text="domiciliul ales, " /><asp:Label ID="reprezentantDetalii" runat="server" Text="numele reprezentantului, " /><asp:Label ID="obiect" runat="server" Text="obiectul cererii, " /><asp:Label ID="valoare" runat="server" Text="valoarea obiectului, " /><asp:Label ID="detaliiImobil" runat="server" Text="adresa imobilului, " /><asp:Label ID="motive" runat="server" Text="motivele cererii, " /><asp:Label ID="dovezi" runat="server" Text="dovezile" /></asp:TableCell></asp:TableRow>
<asp:TableRow ID="taxaTimbru"><asp:TableCell>Să achitaţi taxa de timbru de <%# Eval("valoareTaxa", "{0:0.00}") %> lei.</asp:TableCell></asp:TableRow>
<asp:TableRow ID="dataEmitereComunicare"><asp:TableCell>Data emiterii: <%# Eval("dataEmitereComunicare", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="dataComunicare"><asp:TableCell>Data comunicării: <%# Eval("dataComunicare", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="dataRestituirii"><asp:TableCell>Data restituirii: <%# Eval("dataRestituirii", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="termenLipsuri"><asp:TableCell>Termen: <%# Eval("termenComunicare", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="indeplinireObligatii"><asp:TableCell>Obligaţii îndeplinite la: <%# Eval("indeplinireObligatii", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="neindeplinireObligatii"><asp:TableCell>Obligaţii neîndeplinite la: <%# Eval("neindeplinireObligatii", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
</asp:Table>
<p><asp:Label ID="sanctiuneObligatie" runat="server" Text="Sub sancţiunea suspendării judecăţii." /> Acte: <asp:Label ID="acteProcedura" runat="server" /></p>
<asp:Table ID="tblHide1" runat="server"><asp:TableRow ID="hide1"><asp:TableCell><hr /></asp:TableCell></asp:TableRow></asp:Table>
<asp:Table ID="comunicareParat" runat="server">
<asp:TableRow ID="dataEmitereParat"><asp:TableCell>Către pârât, emisă: <%# Eval("dataEmitereParat", "{0:dd.MM.yyyy}") %> <asp:Label ID="numeNumit" runat="server" Text='<%# Eval("NumeParte") %>' /><asp:Label ID="introdusL2" runat="server" /> <asp:Label ID="adresaDestinatar2" runat="server" /> <asp:Label ID="acteProcedura2" runat="server" /> <asp:Label ID="locatieDetalii" runat="server" /></asp:TableCell></asp:TableRow>
<asp:TableRow ID="dataParat"><asp:TableCell>Comunicată: <%# Eval("dataParat", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="restituireParat"><asp:TableCell>Restituită: <%# Eval("restituireParat", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="termenParat"><asp:TableCell>Termen: <%# Eval("termenParat", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="depusParat"><asp:TableCell>Depusă: <%# Eval("depusParat", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="nedepusParat"><asp:TableCell>Nedepusă: <%# Eval("nedepusParat", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Table ID="tblHide2" runat="server"><asp:TableRow ID="hide2"><asp:TableCell><hr /></asp:TableCell></asp:TableRow></asp:Table>
<asp:Table ID="comunicareReclamant" runat="server">
<asp:TableRow ID="dataEmitereReclamant"><asp:TableCell>Către reclamant, emisă: <%# Eval("dataEmitereReclamant", "{0:dd.MM.yyyy}") %> <asp:Label ID="numeNumit2" runat="server" Text='<%# Eval("NumeParte") %>' /><asp:Label ID="introdusL3" runat="server" />, <asp:Label ID="prinReclamant1" runat="server" /> <asp:Label ID="adresaDestinatar3" runat="server" /> <asp:Label ID="acteProcedura3" runat="server" /> <asp:Label ID="locatieDetalii2" runat="server" /></asp:TableCell></asp:TableRow>
<asp:TableRow ID="dataReclamant"><asp:TableCell>Comunicată: <%# Eval("dataReclamant", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="restituireReclamant"><asp:TableCell>Restituită: <%# Eval("restituireReclamant", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="termenReclamant"><asp:TableCell>Termen: <%# Eval("termenReclamant", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="depusReclamant"><asp:TableCell>Depusă: <%# Eval("depusReclamant", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="nedepusReclamant"><asp:TableCell>Nedepusă: <%# Eval("nedepusReclamant", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Table ID="tblHide3" runat="server"><asp:TableRow ID="hide3"><asp:TableCell><hr /></asp:TableCell></asp:TableRow></asp:Table>
<asp:Table ID="comunicareProcFiltru" runat="server">
<asp:TableRow ID="trFiltruDataEmitere"><asp:TableCell>Raport art. 493 NCPC către <asp:Label ID="destinatar2Label" runat="server" Text='<%# Eval("NumeParte") %>' /><asp:Label ID="introdusL4" runat="server" />, <asp:Label ID="prinReclamant2" runat="server" /> <asp:Label ID="lblDestinatarFiltru" runat="server" /><asp:Label ID="acteProcedura4" runat="server" /> <asp:Label ID="locatieDetalii3" runat="server" />, emis: <%# Eval("dataEmitereRaport", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="trFiltruDataComunicare"><asp:TableCell>Comunicat: <%# Eval("dataComunicareaRaport", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="trFiltruDataRestituire"><asp:TableCell>Restituit: <%# Eval("dataRestituireRaport", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="trFiltruDataTermenComunicare"><asp:TableCell>Termen de depunere: <%# Eval("dataTermenDepunereRaport", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="trFiltruDataDepunere"><asp:TableCell>Depus: <%# Eval("dataDepusReclamantRaport", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
<asp:TableRow ID="trFiltruDataNedepunere"><asp:TableCell>Nedepus: <%# Eval("dataNedepusReclamantRaport", "{0:dd.MM.yyyy}") %></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Table ID="tblHide4" runat="server"><asp:TableRow ID="hide4"><asp:TableCell><hr /></asp:TableCell></asp:TableRow></asp:Table>
<p>Actele se pot ridica de la <asp:Label ID="locatieDetalii4" runat="server" /> (<asp:Label ID="locatieDetalii5" runat="server" />)</p>
<asp:Label ID="info_utilizator" runat="server" /> <asp:Label ID="lblComAdresaEnd" runat="server" />
<h4>DOVADA DE PRIMIRE</h4>
<p><asp:Label ID="destinatar2" runat="server" Text='<%# Eval("NumeParte") %>' />, <asp:Label ID="adresa2" runat="server" />; <asp:Label ID="numeNumit3" runat="server" Text='<%# Eval("NumeParte") %>' /> <asp:Label ID="adresaNumitului" runat="server" />; <asp:Label ID="destinatar3" runat="server" Text='<%# Eval("NumeParte") %>' /> <asp:Label ID="adresaNumitului2" runat="server" /></p>
<asp:Label ID="lblComAdresaEnd2" runat="server" /> <asp:Label ID="lblComAdresaEnd3" runat="server" /> <asp:Label ID="lblComAdresaEnd4" runat="server" />
<asp:Label ID="pageBreakFin2" runat="server" />
</ItemTemplate>
</asp:Repeater>
</form>
</body>
</html>
