<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Graficos.aspx.cs" Inherits="WEBBI.Graficos" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Graficos</title></head>
<body>
    <form id="form1" runat="server">
        <asp:ImageButton ID="btVoltar" runat="server" OnClick="ImageButton4_Click" AlternateText="Voltar" />
        <asp:Label ID="CodEmpresa" runat="server" />
        <asp:Label ID="DesEmpresa" runat="server" />
        <asp:Label ID="Mensagem" runat="server" />
        <asp:LinkButton ID="btRentaLoja" runat="server" OnClick="btFechaCaixa_Click" Text="Rentabilidade por loja" /><br />
        <asp:LinkButton ID="btRentTotal" runat="server" OnClick="btVendas_Click" Text="Rentabilidade total" /><br />
        <asp:LinkButton ID="btRentprec" runat="server" OnClick="btRentprec_Click" Text="Rentabilidade por precificação" /><br />
        <asp:LinkButton ID="btDescCompra" runat="server" OnClick="btDescCompra_Click" Text="Desconto médio de compras" /><br />
        <asp:LinkButton ID="LinkButton1" runat="server" OnClick="LinkButton1_Click" Text="Vendas por faixa horária" /><br />
        <asp:LinkButton ID="LinkButton2" runat="server" OnClick="LinkButton2_Click" Text="Vendas por linha" /><br />
        <asp:LinkButton ID="LinkButton3" runat="server" OnClick="LinkButton3_Click" Text="Vendas por vendedor" /><br />
    </form>
</body>
</html>
