<%@ Page Language="C#" Inherits="DosarAssociatedDossier" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcAltNrDosar" Src="~/controls/wcAltNrDosar.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Dosare asociate</title></head>
<body>
<form id="form1" runat="server">
<uc:wcAltNrDosar ID="WcAltNrDosar1" runat="server" />
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<div id="divTitle" runat="server"></div>
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:HyperLinkField DataTextField="numar_national" DataNavigateUrlFields="id_dosar" DataNavigateUrlFormatString="dosar_info_generale.aspx?id_dosar={0}" HeaderText="Număr dosar" SortExpression="numar_national" />
<asp:BoundField DataField="data" HeaderText="Data" DataFormatString="{0:dd.MM.yyyy}" SortExpression="data" />
<asp:BoundField DataField="DepartamentNume" HeaderText="Secţia" />
<asp:BoundField DataField="tipstadiuprocesual" HeaderText="Stadiu procesual" />
<asp:BoundField DataField="tipobiectdosar" HeaderText="Obiect" />
</Columns>
</ecris:CourtsGridView>
<div id="divTitle2" runat="server"></div>
<ecris:CourtsGridView ID="CourtsGridView2" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:HyperLinkField DataTextField="numar_national" DataNavigateUrlFields="id_dosar" DataNavigateUrlFormatString="dosar_info_generale.aspx?id_dosar={0}" HeaderText="Număr dosar" />
<asp:BoundField DataField="data" HeaderText="Data" DataFormatString="{0:dd.MM.yyyy}" />
<asp:BoundField DataField="DepartamentNume" HeaderText="Secţia" />
<asp:BoundField DataField="tipobiectdosar" HeaderText="Obiect" />
</Columns>
</ecris:CourtsGridView>
<asp:Repeater ID="Repeater1" runat="server" />
</form>
</body>
</html>
