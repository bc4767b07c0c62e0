<%@ WebService Language="C#" Class="EcrisWseConnector.SIMOWebService" %>
