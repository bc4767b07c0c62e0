<%@ Page Language="C#" Inherits="SendMail" MasterPageFile="~/ClientMasterPageSimple.master" AutoEventWireup="false" %>
<%@ Register TagPrefix="court" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<script type="text/javascript">
function checkParti() {
    var list = document.getElementById('ctl00_ContentPlaceHolder1_chkMemberList');
    if (list) list.style.display = document.getElementById('ctl00_ContentPlaceHolder1_ddlSendToType').value == '1' ? '' : 'none';
}
</script>
<div id="divError" runat="server" visible="false"></div>
<div id="divInfo" runat="server" visible="false"></div>
Trimite documentul <asp:DropDownList ID="ddlSendToType" runat="server">
<asp:ListItem Value="1" Text="părţilor şi participanţilor aleşi" />
<asp:ListItem Value="0" Text="tuturor părţilor şi participanţilor cu adresă de e-mail" />
</asp:DropDownList>
<asp:CheckBoxList ID="chkMemberList" runat="server" />
<court:CourtButton ID="btnSend" runat="server" Text="Trimite" ButtonAction="Adaugare" />
</asp:Content>
