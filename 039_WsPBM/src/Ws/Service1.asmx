<%@ WebService Language="C#" CodeBehind="Service1.asmx.cs" Class="WsPBM.Ws.Service1" %>
