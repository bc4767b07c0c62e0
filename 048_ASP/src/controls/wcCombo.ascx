<%@ Control Language="C#" Inherits="_controls_wcCombo" AutoEventWireup="false" %>
<%@ Register TagPrefix="cc1" Namespace="ECRIS.Court.Controls" Assembly="ECRIS" %>
<cc1:CourtDropDownListActive ID="DropDownList1" runat="server" />
