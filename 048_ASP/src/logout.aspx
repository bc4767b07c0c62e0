<%@ Page Language="C#" Inherits="Logout" AutoEventWireup="false" %>
