<%@ Page Language="C#" Inherits="pop_dosar_parti" AutoEventWireup="false" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head runat="server"><title>Părţi</title></head>
<body>
<form id="form1" runat="server">
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" DataKeyNames="id_parte,id_dosar,IsStatistical">
<Columns>
<asp:TemplateField HeaderText="Calitate" SortExpression="tipparteindosar"><ItemTemplate><%# Eval("tipparteindosar") %> <%# Eval("completare_tipcalitateparte") %></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Nume" SortExpression="nume"><ItemTemplate><%# Eval("nume") %></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Adrese"><ItemTemplate></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Statistica"><ItemTemplate><a id="hlStatistical" runat="server" target="_top" visible="false"><img id="imgStatistics" runat="server" alt="" /></a></ItemTemplate></asp:TemplateField>
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
