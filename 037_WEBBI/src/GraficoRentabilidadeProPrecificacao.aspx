<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="GraficoRentabilidadeProPrecificacao.aspx.cs" Inherits="WEBBI.GraficoRentabilidadeProPrecificacao" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>GraficoRentabilidadeProPrecificacao</title></head>
<body>
    <form id="form1" runat="server">
        <asp:ImageButton ID="ImageButton1" runat="server" OnClick="ImageButton4_Click" AlternateText="Voltar" />
        <asp:TextBox ID="DataIni" runat="server" />
        <asp:ImageButton ID="BtDataini" runat="server" OnClick="BtDataini_Click" AlternateText="BtDataini" />
        <asp:TextBox ID="DataFim" runat="server" />
        <asp:ImageButton ID="BtDataFim" runat="server" OnClick="BtDataFim_Click" AlternateText="BtDataFim" />
        <asp:TextBox ID="tbloja" runat="server" />
        <asp:Label ID="Mensagem" runat="server" />
        <asp:Calendar ID="Calendar1" runat="server" OnSelectionChanged="Calendar1_SelectionChanged2" Visible="false" />
        <input type="button" value="Gerar" onclick="grafico('graficoRentabilidadeProPrecificacao', {dataIni: v('DataIni'), dataFim: v('DataFim'), loja: v('tbloja')})" />
        <div id="grafico"></div>
    </form>
    <script src="Scripts/graficos.js"></script>
</body>
</html>
