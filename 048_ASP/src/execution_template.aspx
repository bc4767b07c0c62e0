<%@ Page Language="C#" Inherits="Execution_Template" MasterPageFile="~/ClientMasterPageForExecutions.Master" AutoEventWireup="false" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<p><asp:Button ID="Button1" runat="server" Text="Caută" OnClientClick="SetAction(this.form,'cauta');" />
<asp:Button ID="Button2" runat="server" Text="Adaugă" OnClientClick="SetAction(this.form,'adauga');" /></p>
</asp:Content>
