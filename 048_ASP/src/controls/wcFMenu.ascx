<%@ Control Language="C#" Inherits="_controls_wcFMenu" AutoEventWireup="false" %>
