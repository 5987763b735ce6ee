<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="About.aspx.cs" Inherits="WEBBI.About" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>About</title></head>
<body><form id="form1" runat="server"></form></body>
</html>
