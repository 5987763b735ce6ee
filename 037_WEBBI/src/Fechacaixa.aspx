<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Fechacaixa.aspx.cs" Inherits="WEBBI.Fechacaixa" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Fechacaixa</title></head>
<body>
    <form id="form1" runat="server">
        <asp:ImageButton ID="ImageButton4" runat="server" OnClick="ImageButton4_Click" AlternateText="ImageButton4" />
        <asp:Label ID="Label3" runat="server" />
        <asp:TextBox ID="DataIni" runat="server" />
        <asp:ImageButton ID="ImageButton2" runat="server" OnClick="ImageButton2_Click" AlternateText="ImageButton2" />
        <asp:Label ID="Label6" runat="server" />
        <asp:TextBox ID="numLoja" runat="server" />
        <asp:ImageButton ID="ImageButton1" runat="server" OnClick="ImageButton1_Click" AlternateText="ImageButton1" />
        <asp:Label ID="Mensagem" runat="server" />
        <asp:Calendar ID="Calendar1" runat="server" OnSelectionChanged="Calendar1_SelectionChanged" Visible="false" />
        <asp:Label ID="Label8" runat="server" />
        <asp:Label ID="Label7" runat="server" />
        <asp:Label ID="Label9" runat="server" />
        <asp:GridView ID="GridView1" runat="server" />
    </form>
</body>
</html>
