<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Links.aspx.cs" Inherits="WEBBI.Links" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Links</title></head>
<body>
    <form id="form1" runat="server">
        <asp:ImageButton ID="btVoltar" runat="server" OnClick="ImageButton4_Click" AlternateText="Voltar" />
        <asp:Label ID="CodEmpresa" runat="server" />
        <asp:Label ID="DesEmpresa" runat="server" />
        <asp:Label ID="Mensagem" runat="server" />
        <asp:LinkButton ID="btTotaisLojas" runat="server" OnClick="btTotaisLojas_Click" Text="Totais lojas" />
        <asp:LinkButton ID="btFechaCaixa" runat="server" OnClick="btFechaCaixa_Click" Text="Fecha Caixa" /><br />
        <asp:LinkButton ID="btVendas" runat="server" OnClick="btVendas_Click" Text="Total Venda" /><br />
        <asp:LinkButton ID="btRentVendedor" runat="server" OnClick="btRentVendedor_Click" Text="Rent Vendedor" /><br />
        <asp:LinkButton ID="btComicao" runat="server" OnClick="btComicao_Click" Text="Comissões" /><br />
        <asp:LinkButton ID="btContasPagar" runat="server" OnClick="btContasPagar_Click" Text="Contas a pagar" /><br />
        <asp:LinkButton ID="btContasReceber" runat="server" OnClick="btContasReceber_Click" Text="Contas a receber" /><br />
        <asp:LinkButton ID="btSangrias" runat="server" OnClick="btSangrias_Click" Text="Sangrias" /><br />
        <asp:LinkButton ID="btGraficos" runat="server" OnClick="btGraficos_Click" Text="Gráficos" /><br />
    </form>
</body>
</html>
