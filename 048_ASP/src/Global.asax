<%@ Application Inherits="GlobalApplication" Language="C#" %>
