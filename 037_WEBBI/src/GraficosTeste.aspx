<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="GraficosTeste.cs" Inherits="WEBBI.GraficosTeste" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>GraficosTeste</title></head>
<body>
    <form id="form1" runat="server">
        <asp:TextBox ID="dataIni" runat="server" />
        <asp:TextBox ID="dataFim" runat="server" />
        <input type="button" value="Gerar" onclick="grafico('graficoDescontoMedioCompra', {dataIni: v('dataIni'), dataFim: v('dataFim')})" />
        <div id="grafico"></div>
    </form>
    <script src="Scripts/graficos.js"></script>
</body>
</html>
