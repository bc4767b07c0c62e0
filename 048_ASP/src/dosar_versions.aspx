<%@ Page Language="C#" Inherits="DosarVersions" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcAltNrDosar" Src="~/controls/wcAltNrDosar.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Versiunile dosarului</title></head>
<body>
<form id="form1" runat="server">
<uc:wcAltNrDosar ID="WcAltNrDosar1" runat="server" />
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<uc:wcMessagePlaceholder ID="WcMessagePlaceholder1" runat="server" />
<asp:Literal ID="litTitle" runat="server" />
<asp:LinkButton ID="NameLink" runat="server" Visible="false" />
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:HyperLinkField DataTextField="NumarNational" DataNavigateUrlFields="DossierID" DataNavigateUrlFormatString="dosar_info_generale.aspx?id_dosar={0}" HeaderText="Număr dosar" SortExpression="NumarNational" />
<asp:BoundField DataField="Date" HeaderText="Data" SortExpression="DateOfMovement" />
<asp:BoundField DataField="TypeOfMovement" HeaderText="Tipul mişcării" />
<asp:BoundField DataField="Actiune" HeaderText="Acţiune" />
<asp:BoundField DataField="departament_sursa" HeaderText="Secţia sursă" />
<asp:BoundField DataField="departament_destinatie" HeaderText="Secţia destinaţie" />
<asp:BoundField DataField="institutie_sursa" HeaderText="Instituţia sursă" />
<asp:BoundField DataField="institutie_destinatie" HeaderText="Instituţia destinaţie" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
