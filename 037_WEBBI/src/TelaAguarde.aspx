<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="TelaAguarde.cs" Inherits="WEBBI.TelaAguarde" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>TelaAguarde</title></head>
<body>
    <form id="form1" runat="server">

    </form>
</body>
</html>
