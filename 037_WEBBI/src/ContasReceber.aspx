<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="ContasReceber.aspx.cs" Inherits="WEBBI.ContasReceber" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ContasReceber</title></head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:ImageButton ID="ImageButton4" runat="server" OnClick="ImageButton4_Click" AlternateText="ImageButton4" />
        <asp:TextBox ID="DataIni" runat="server" />
        <asp:ImageButton ID="ImageButton1" runat="server" OnClick="ImageButton1_Click" AlternateText="ImageButton1" />
        <asp:TextBox ID="DataFim" runat="server" />
        <asp:ImageButton ID="ImageButton2" runat="server" OnClick="ImageButton2_Click" AlternateText="ImageButton2" />
        <asp:TextBox ID="tbloja" runat="server" />
        <asp:ImageButton ID="ImageButton3" runat="server" OnClick="ImageButton3_Click" AlternateText="ImageButton3" />
        <asp:Calendar ID="Calendar1" runat="server" OnSelectionChanged="Calendar1_SelectionChanged2" Visible="false" />
        <asp:Label ID="Mensagem" runat="server" />
        <asp:GridView ID="GridView1" runat="server" />
    </form>
</body>
</html>
