<%@ Register Assembly="System.Web.DataVisualization" Namespace="System.Web.UI.DataVisualization.Charting" TagPrefix="asp" %>
<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="RendiVendedor.aspx.cs" Inherits="WEBBI.RendiVendedor" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>RendiVendedor</title></head>
<body>
    <form id="form1" runat="server">
        <asp:ImageButton ID="ImageButton4" runat="server" OnClick="ImageButton4_Click" AlternateText="ImageButton4" />
        <asp:Label ID="Label3" runat="server" />
        <asp:TextBox ID="DataIni" runat="server" />
        <asp:ImageButton ID="ImageButton2" runat="server" OnClick="ImageButton2_Click" AlternateText="ImageButton2" />
        <asp:Label ID="Label5" runat="server" />
        <asp:TextBox ID="DataFim" runat="server" />
        <asp:ImageButton ID="ImageButton3" runat="server" OnClick="ImageButton3_Click" AlternateText="ImageButton3" />
        <asp:Label ID="Label6" runat="server" />
        <asp:TextBox ID="NumLoja" runat="server" />
        <asp:ImageButton ID="ImageButton1" runat="server" OnClick="ImageButton1_Click" AlternateText="ImageButton1" />
        <asp:Calendar ID="Calendar1" runat="server" OnSelectionChanged="Calendar1_SelectionChanged2" Visible="false" />
        <asp:Label ID="Mensagem" runat="server" />
        <asp:GridView ID="GridView1" runat="server" />
        <asp:Chart ID="chrRenta" runat="server"><Series><asp:Series Name="Rentabilidade" /></Series></asp:Chart>
    </form>
</body>
</html>
