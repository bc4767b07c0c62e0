<%@ Page Language="C#" Inherits="export_sql" AutoEventWireup="false" %>
