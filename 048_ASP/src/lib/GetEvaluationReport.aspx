<%@ Page Language="C#" Inherits="lib_GetEvaluationReport" AutoEventWireup="false" %>
<html>
<body>
<form id="form1" runat="server"></form>
</body>
</html>
