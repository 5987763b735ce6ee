<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="GraficoRentabilidadeLojaTotal.aspx.cs" Inherits="WEBBI.GraficoRentabilidadeLojaTotal" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>GraficoRentabilidadeLojaTotal</title></head>
<body>
    <form id="form1" runat="server">
        <asp:ImageButton ID="ImageButton1" runat="server" OnClick="ImageButton4_Click" AlternateText="Voltar" />
        <asp:TextBox ID="DataIni" runat="server" />
        <asp:ImageButton ID="BtDataini" runat="server" OnClick="BtDataini_Click" AlternateText="BtDataini" />
        <asp:TextBox ID="DataFim" runat="server" />
        <asp:ImageButton ID="BtDataFim" runat="server" OnClick="BtDataFim_Click" AlternateText="BtDataFim" />
        <asp:Label ID="Mensagem" runat="server" />
        <asp:Calendar ID="Calendar1" runat="server" OnSelectionChanged="Calendar1_SelectionChanged2" Visible="false" />
        <select id="tipo"><option>LUCRO</option><option>VENDAREAL</option><option>PRECO CADASTRADO</option><option>DESCONTOMAXIMO</option><option>IMPOSTO VENDA</option><option>DESPESAS</option></select>
        <input type="button" value="Gerar" onclick="grafico('graficoRentabilidadeLojaTotal', {dataIni: v('DataIni'), dataFim: v('DataFim'), tipo: v('tipo')})" />
        <div id="grafico"></div>
    </form>
    <script src="Scripts/graficos.js"></script>
</body>
</html>
