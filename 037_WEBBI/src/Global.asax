<%@ Application Codebehind="Global.asax.cs" Inherits="WEBBI.Global" Language="C#" %>
