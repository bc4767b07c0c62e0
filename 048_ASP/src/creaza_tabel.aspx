<%@ Page Language="C#" Inherits="creaza_tabel" AutoEventWireup="false" %>
