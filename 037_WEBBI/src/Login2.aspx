<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Login2.cs" Inherits="WEBBI.Login2" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Login2</title></head>
<body>
    <form runat="server">
        <asp:Label ID="Label3" runat="server" />
        <asp:DropDownList ID="Cmbusuario" runat="server" />
        <asp:Label ID="Label4" runat="server" />
        <asp:TextBox ID="txtSenha" runat="server" />
        <asp:Button ID="Button1" runat="server" />
        <asp:Label ID="Valida" runat="server" />
    </form>
</body>
</html>
