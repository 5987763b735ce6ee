<%@ Application Codebehind="Global.asax.cs" Inherits="WsPBM.Global" Language="C#" %>
