<%@ Page Language="C#" Inherits="Executions_Penal_Merging" MasterPageFile="~/ClientMasterPageForExecutions.Master" AutoEventWireup="false" %>
<%@ Register TagPrefix="ecris" Namespace="EcrisControl" Assembly="ECRIS" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<ecris:CourtsGridView ID="CourtsGridView1" runat="server" />
<p>
<asp:Button ID="uxbtnRevoAnu" runat="server" Text="Revocare / anulare" />
<asp:Label ID="Label1" runat="server" Text="Pedeapsa" />
<asp:DropDownList ID="DropDownList3" runat="server" />
<asp:Button ID="Button1" runat="server" Text="Adaugă" />
</p><p>
<asp:Label ID="Label2" runat="server" Text="Pedeapsa rezultantă" />
<asp:Label ID="Label3" runat="server" Text="Închisoare:" />
<asp:Label ID="Label4" runat="server" Text="ani" />
<asp:TextBox ID="uxtxtPedeapsa1" runat="server" />
<asp:Label ID="Label5" runat="server" Text="luni" />
<asp:TextBox ID="uxtxtPedeapsa2" runat="server" />
<asp:Label ID="Label6" runat="server" Text="zile" />
<asp:TextBox ID="uxtxtPedeapsa3" runat="server" />
<asp:Label ID="Label7" runat="server" Text="Amendă penală" />
<asp:TextBox ID="uxtxtAmendaPenala" runat="server" />
<asp:Label ID="Label8" runat="server" Text="Moneda" />
<asp:DropDownList ID="uxDDLCurrency_1" runat="server" />
<asp:Button ID="Button2" runat="server" Text="Calculează" />
</p><p>
<asp:Label ID="Label9" runat="server" Text="Spor" />
<asp:Label ID="Label10" runat="server" Text="Închisoare:" />
<asp:Label ID="Label11" runat="server" Text="ani" />
<asp:TextBox ID="TextBox1" runat="server" />
<asp:Label ID="Label12" runat="server" Text="luni" />
<asp:TextBox ID="TextBox2" runat="server" />
<asp:Label ID="Label13" runat="server" Text="zile" />
<asp:TextBox ID="TextBox3" runat="server" />
<asp:Label ID="Label14" runat="server" Text="Amendă" />
<asp:TextBox ID="uxtxtAmendaPenala_1" runat="server" />
<asp:Label ID="uxtxtCurrency_1" runat="server" Text="Moneda" />
<asp:DropDownList ID="uxDDLCurrency_2" runat="server" />
<asp:Button ID="Button3" runat="server" Text="Adaugă sporul" />
</p><p>
<asp:Label ID="Label15" runat="server" Text="Pedeapsa de executat" />
<asp:Label ID="Label16" runat="server" Text="Închisoare:" />
<asp:Label ID="Label17" runat="server" Text="ani" />
<asp:TextBox ID="TextBox4" runat="server" />
<asp:Label ID="Label18" runat="server" Text="luni" />
<asp:TextBox ID="TextBox5" runat="server" />
<asp:Label ID="Label19" runat="server" Text="zile" />
<asp:TextBox ID="TextBox6" runat="server" />
<asp:Label ID="Label20" runat="server" Text="Amendă" />
<asp:TextBox ID="TextBox7" runat="server" />
<asp:Label ID="Label21" runat="server" Text="Moneda" />
<asp:DropDownList ID="uxDDLCurrency_3" runat="server" />
<asp:CheckBox ID="CheckBox1" runat="server" Text="Deducere" />
<asp:TextBox ID="TextBox8" runat="server" />
</p>
<ecris:CourtsGridView ID="CourtsGridView2" runat="server" />
<p>
<asp:Button ID="Button4" runat="server" Text="Salvează" />
<asp:Button ID="Button5" runat="server" Text="Înapoi" />
</p>
</asp:Content>
