<%@ WebService Language="C#" Class="DataTransferWebService.Service, DataTransferWS" %>
