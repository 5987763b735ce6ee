<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Login.cs" Inherits="WEBBI.Login" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Login</title></head>
<body>
    <form id="Form1" runat="server">
        <asp:Label ID="Label3" runat="server" Text="Usuário" />
        <asp:DropDownList ID="Cmbusuario" runat="server" />
        <asp:Label ID="Label4" runat="server" Text="Senha" />
        <asp:TextBox ID="txtSenha" runat="server" TextMode="Password" OnTextChanged="txtSenha_TextChanged" />
        <asp:Button ID="Button1" runat="server" OnClick="Button1_Click" Text="Entrar" />
        <asp:Label ID="Valida" runat="server" Visible="false" />
    </form>
</body>
</html>
