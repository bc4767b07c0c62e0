<%@ Page Language="C#" Inherits="complete2" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TopMenu" Src="~/controls/TopMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="wcMessagePlaceholder" Src="~/controls/wcMessagePlaceholder.ascx" %>
<html>
<head runat="server"><title>Complete</title></head>
<body>
<form id="form1" runat="server">
<uc:TopMenu ID="uxMainMenu" runat="server" />
<uc:wcMessagePlaceholder ID="mpMessage" runat="server" />
<asp:Panel ID="pnlAdd" runat="server"><input type="submit" name="btn_adauga" value="Adaugă" onclick="this.form.actiune.value='adauga';" /></asp:Panel>
<asp:Panel ID="pnlMod" runat="server"><input type="submit" name="btn_modifica" value="Modifică" onclick="this.form.actiune.value='modifica';" /></asp:Panel>
<asp:Panel ID="pnlDel" runat="server"><input type="submit" name="btn_sterge" value="Şterge" onclick="this.form.actiune.value='sterge';" /></asp:Panel>
<asp:PlaceHolder ID="phCampuri" runat="server" />
</form>
</body>
</html>
