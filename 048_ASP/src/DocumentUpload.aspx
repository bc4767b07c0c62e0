<%@ Page Language="C#" Inherits="DocumentUpload" AutoEventWireup="false" %>
