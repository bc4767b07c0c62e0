<%@ Page Language="C#" Inherits="EcrisWseConnector.PageBase" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<html>
<head runat="server"><title>Situaţia repartizării zilnice</title></head>
<body>
<uc:TopMenu ID="uxMainMenu" runat="server" />
<form method="get" action="situatie_repartizare_zilnica_show.aspx">
<table>
<tr><td>De la</td><td><input type="text" name="dt_z" size="2" />/<input type="text" name="dt_l" size="2" />/<input type="text" name="dt_a" size="4" /></td></tr>
<tr><td>Până la</td><td><input type="text" name="dtTo_z" size="2" />/<input type="text" name="dtTo_l" size="2" />/<input type="text" name="dtTo_a" size="4" /></td></tr>
<tr><td>Complet</td><td><select name="id_complet"><option value="0">-- Toate completele --</option>
<asp:Repeater ID="rptComplete" runat="server" DataSourceID="dsComplete"><ItemTemplate><option value="<%# Eval("id_complet") %>"><%# Eval("nume") %></option></ItemTemplate></asp:Repeater>
</select></td></tr>
</table>
<input type="submit" value="Afişează" />
</form>
<asp:SqlDataSource ID="dsComplete" runat="server" ConnectionString="<%$ ConnectionStrings:ConnectionString %>" SelectCommand="SELECT id_complet, nume FROM v_Complet WHERE id_departament = @id_departament AND activ = 1 ORDER BY nume">
<SelectParameters><asp:SessionParameter Name="id_departament" SessionField="id_departament" /></SelectParameters>
</asp:SqlDataSource>
</body>
</html>
