<%@ WebService Language="C#" CodeBehind="WsIntegrador.asmx.cs" Class="WsPBM.Ws.WsIntegrador" %>
