<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="vendas.aspx.cs" Inherits="WEBBI.vendas" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>vendas</title></head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:ImageButton ID="ImageButton4" runat="server" OnClick="ImageButton4_Click" AlternateText="ImageButton4" />
        <asp:TextBox ID="DataIni" runat="server" />
        <asp:ImageButton ID="BtDataini" runat="server" OnClick="BtDataini_Click" AlternateText="BtDataini" />
        <asp:TextBox ID="DataFim" runat="server" />
        <asp:ImageButton ID="ImageButton2" runat="server" OnClick="ImageButton2_Click" AlternateText="ImageButton2" />
        <asp:TextBox ID="tbLoja" runat="server" />
        <asp:ImageButton ID="ImageButton3" runat="server" OnClick="ImageButton3_Click" AlternateText="ImageButton3" />
        <asp:Calendar ID="Calendar1" runat="server" OnSelectionChanged="Calendar1_SelectionChanged2" Visible="false" />
        <asp:Label ID="Mensagem" runat="server" />
        <asp:GridView ID="GridView1" runat="server" OnSelectedIndexChanged="GridView1_SelectedIndexChanged" AutoGenerateSelectButton="true" />
    </form>
</body>
</html>
