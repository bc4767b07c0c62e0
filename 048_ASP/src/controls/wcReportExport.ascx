<%@ Control Language="C#" Inherits="_controls_wcRaportExport" AutoEventWireup="false" %>
<input type="radio" name="OutputType" value="radioXLS" checked="checked" />Excel
<input type="radio" name="OutputType" value="radioDOC" />Word
<input type="radio" name="OutputType" value="radioHTM" />HTML
<input type="radio" name="OutputType" value="radioSCR" />Afişare
Număr maxim de înregistrări: <asp:TextBox ID="txtTopLimit" runat="server" />
<asp:Button ID="btnSubmit" runat="server" Text="Export" OnClick="btnSubmit_Click" />
