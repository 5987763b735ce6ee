<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebLogin.aspx.cs" Inherits="WsPBM.ADM.WebLogin" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>WebLogin</title></head>
<body>
    <form id="form1" runat="server">
        <asp:Label ID="Label1" runat="server" />
        <asp:DropDownList ID="Cmbusuario" runat="server" />
        <asp:Label ID="Label2" runat="server" />
        <asp:TextBox ID="txtSenha" runat="server" />
        <asp:Button ID="Button1" runat="server" OnClick="Button1_Click" />
        <asp:Label ID="Valida" runat="server" />
    </form>
</body>
</html>
