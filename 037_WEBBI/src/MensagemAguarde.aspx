<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="MensagemAguarde.cs" Inherits="WEBBI.MensagemAguarde" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>MensagemAguarde</title></head>
<body>
    <form id="form1" runat="server">

    </form>
</body>
</html>
