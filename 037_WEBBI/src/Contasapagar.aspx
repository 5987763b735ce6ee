<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Contasapagar.aspx.cs" Inherits="WEBBI.Contasapagar" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Contasapagar</title></head>
<body>
    <form id="form1" runat="server">
        <asp:ImageButton ID="ImageButton4" runat="server" OnClick="ImageButton4_Click" AlternateText="ImageButton4" />
        <asp:Label ID="Label3" runat="server" />
        <asp:TextBox ID="DataIni" runat="server" />
        <asp:ImageButton ID="ImageButton1" runat="server" OnClick="ImageButton1_Click" AlternateText="ImageButton1" />
        <asp:TextBox ID="DataFim" runat="server" />
        <asp:ImageButton ID="ImageButton2" runat="server" OnClick="ImageButton2_Click" AlternateText="ImageButton2" />
        <asp:TextBox ID="lojas" runat="server" />
        <asp:ImageButton ID="ImageButton3" runat="server" OnClick="ImageButton3_Click" AlternateText="ImageButton3" />
        <asp:Calendar ID="Calendar1" runat="server" OnSelectionChanged="Calendar1_SelectionChanged2" Visible="false" />
        <asp:Label ID="Mensagem" runat="server" />
        <asp:GridView ID="GridView1" runat="server" />
    </form>
</body>
</html>
