<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebPesqBIGConc.aspx.cs" Inherits="WsPBM.WebPesqBIGConc" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>WebPesqBIGConc</title></head>
<body>
    <form id="form1" runat="server">
        <asp:Label ID="Label2" runat="server" />
        <asp:TextBox ID="txtFiltro" runat="server" />
        <asp:Label ID="Label3" runat="server" />
        <asp:DropDownList ID="cmbEmpresa" runat="server" OnSelectedIndexChanged="cmbEmpresa_SelectedIndexChanged" AutoPostBack="true" />
        <asp:LinkButton ID="lnkPesquisa" runat="server" OnClick="lnkPesquisa_Click" />
        <asp:LinkButton ID="lnkCancela" runat="server" OnClick="lnkCancela_Click" />
        <asp:Repeater ID="Repeater1" runat="server">
            <ItemTemplate><a href='<%# RetoraURL(Convert.ToString(Eval("NumCartao"))) %>'><%# Eval("NumCartao") %></a><br /></ItemTemplate>
        </asp:Repeater>
        <asp:LinkButton ID="LinkButton2" runat="server" OnClick="LinkButton2_Click" />
        <asp:Label ID="lblurl" runat="server" />
        <asp:Label ID="LblEmpId" runat="server" />
    </form>
</body>
</html>
