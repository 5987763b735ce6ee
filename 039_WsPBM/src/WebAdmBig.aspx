<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebAdmBig.aspx.cs" Inherits="WsPBM.WebAdmBig" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>WebAdmBig</title></head>
<body>
    <form id="form1" runat="server">
        <asp:Label ID="Label2" runat="server" />
        <asp:TextBox ID="txtLogin" runat="server" />
        <asp:Label ID="Label3" runat="server" />
        <asp:TextBox ID="txtSenha" runat="server" />
        <asp:Label ID="Label4" runat="server" />
        <asp:TextBox ID="txtRede" runat="server" />
        <asp:Button ID="Button8" runat="server" OnClick="Button8_Click" />
        <asp:Button ID="Button1" runat="server" OnClick="Button1_Click" />
        <asp:Button ID="Button2" runat="server" OnClick="Button2_Click" />
        <asp:Button ID="Button4" runat="server" OnClick="Button4_Click" />
        <asp:Button ID="Button5" runat="server" OnClick="Button5_Click" />
        <asp:Button ID="Button6" runat="server" OnClick="Button6_Click" />
        <asp:Button ID="Button3" runat="server" OnClick="Button3_Click" />
        <asp:Label ID="lblmensagem" runat="server" />
        <asp:Label ID="Label1" runat="server" />
        <asp:TextBox ID="TextBox1" runat="server" />
        <asp:Button ID="Button7" runat="server" OnClick="Button7_Click" />
        <asp:GridView ID="GridView1" runat="server" OnSelectedIndexChanged="GridView1_SelectedIndexChanged" AutoGenerateSelectButton="true" />
    </form>
</body>
</html>
