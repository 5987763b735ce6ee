<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="comissoes.aspx.cs" Inherits="WEBBI.comissoes" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>comissoes</title></head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:ImageButton ID="ImageButton1" runat="server" OnClick="ImageButton4_Click" AlternateText="Voltar" />
        <asp:TextBox ID="DataIni" runat="server" />
        <asp:ImageButton ID="BtDataini" runat="server" OnClick="BtDataini_Click" AlternateText="BtDataini" />
        <asp:TextBox ID="DataFim" runat="server" />
        <asp:ImageButton ID="BtDataFim" runat="server" OnClick="BtDataFim_Click" AlternateText="BtDataFim" />
        <asp:TextBox ID="tbloja" runat="server" />
        <asp:ImageButton ID="ImageButton4" runat="server" OnClick="ImageButton3_Click" AlternateText="ImageButton4" />
        <asp:Label ID="Mensagem" runat="server" />
        <asp:Calendar ID="Calendar1" runat="server" OnSelectionChanged="Calendar1_SelectionChanged2" Visible="false" />
        <asp:GridView ID="GridView1" runat="server" />
    </form>
</body>
</html>
