<%@ Page Language="C#" Inherits="CautaIXRIDEX" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<html>
<head id="Head1" runat="server"><title>Căutare în registrul comerţului</title>
<script type="text/javascript">
function SelectPJ() { if (window.opener && window.opener.SelectPJ) window.opener.SelectPJ.apply(null, arguments); window.close(); }
</script>
</head>
<body>
<form id="form1" runat="server">
Denumire <asp:TextBox ID="txtDenumire" runat="server" />
CUI <asp:TextBox ID="txtCUI" runat="server" />
Nr. înmatriculare <asp:TextBox ID="txtJ" runat="server" />
<asp:Button ID="btnCauta" runat="server" Text="Caută" OnClick="btnCauta_Click" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<ecris:CourtsGridView ID="gvResult" runat="server" AutoGenerateColumns="false" AllowPaging="true" OnPageIndexChanging="gvResult_PageIndexChanging" OnRowDataBound="gvResult_RowDataBound">
<Columns>
<asp:TemplateField><ItemTemplate><asp:Button ID="SelectButton" runat="server" Text="Selectează" /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="Denumire" HeaderText="Denumire" />
<asp:BoundField DataField="CUI" HeaderText="CUI" />
<asp:BoundField DataField="J" HeaderText="Nr. înmatriculare" />
</Columns>
</ecris:CourtsGridView>
</form>
</body>
</html>
