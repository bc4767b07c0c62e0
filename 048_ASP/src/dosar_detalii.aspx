<%@ Page Language="C#" Inherits="EcrisWseConnector.PageBase" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcFMenu" Src="~/controls/wcFMenu.ascx" %>
<html>
<head runat="server"><title>Dosar</title></head>
<body>
<form id="form1" runat="server">
<uc:wcFMenu ID="WcFMenu1" runat="server" />
<asp:ObjectDataSource ID="odsDosar" runat="server" TypeName="ECRIS.Court.BusinessLogic.DossierController, ECRISCourtBusinessLogic" SelectMethod="GetDossierObjectById">
<SelectParameters><asp:QueryStringParameter Name="id_dosar" QueryStringField="id_dosar" Type="Int64" /></SelectParameters>
</asp:ObjectDataSource>
<asp:FormView ID="fvDosar" runat="server" DataSourceID="odsDosar"><ItemTemplate>
<h3>Dosarul <%# Eval("Numar_national") %></h3>
<ul>
<li><a href='dosar_componente.aspx?id_dosar=<%# Eval("Id_dosar") %>'>Componenţa dosarului</a></li>
<li><a href='StatisticalParte.aspx?id_dosar=<%# Eval("Id_dosar") %>'>Statistica părţilor</a></li>
<li><a href='associateddossier.aspx?id_dosar=<%# Eval("Id_dosar") %>'>Dosare asociate</a></li>
<li><a href='dosar_relatie.aspx?id_dosar=<%# Eval("Id_dosar") %>'>Relaţii</a></li>
<li><a href='dosar_versions.aspx?id_dosar=<%# Eval("Id_dosar") %>'>Versiuni</a></li>
<li><a href='dosar_statistical_executions.aspx?id_dosar=<%# Eval("Id_dosar") %>'>Date statistice executări</a></li>
<li><a href='dosar_camerapreliminara_creare.aspx?id_dosar=<%# Eval("Id_dosar") %>'>Cameră preliminară</a></li>
<li><a href='dosar_comunicarep_creare.aspx?id_dosar=<%# Eval("Id_dosar") %>'>Comunicări prealabile</a></li>
<li><a href='bulkparte.aspx?id_dosar=<%# Eval("Id_dosar") %>'>Import părţi</a></li>
<li><a href='InteractionProbation.aspx?id_dosar=<%# Eval("Id_dosar") %>'>Interacţiune probaţiune</a></li>
<li><a href='interactionexternal.aspx?id_dosar=<%# Eval("Id_dosar") %>'>Interacţiune externă</a></li>
<li><a href='ProsecutorFisa.aspx?id_dosar=<%# Eval("Id_dosar") %>'>Fişa procurorului</a></li>
<li><a href='departament_movements.aspx?id_dosar=<%# Eval("Id_dosar") %>'>Mişcări între secţii</a></li>
</ul>
</ItemTemplate></asp:FormView>
</form>
</body>
</html>
