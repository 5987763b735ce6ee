<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebProdFp.aspx.cs" Inherits="WsPBM.WebProdFp" MasterPageFile="~/Site.Master" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <asp:ImageButton ID="ImageButton1" runat="server" />
    <asp:ImageButton ID="TolGravar" runat="server" OnClick="TolGravar_Click" />
    <asp:ImageButton ID="TolExcluir" runat="server" OnClick="TolExcluir_Click" />
    <asp:ImageButton ID="tolSair" runat="server" OnClick="tolSair_Click" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
    <asp:Label ID="Label1" runat="server" />
    <asp:TextBox ID="txtCodProd" runat="server" OnTextChanged="txtCpf_TextChanged" AutoPostBack="true" />
    <asp:Label ID="lblDescricao" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:TextBox ID="txtUn" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:TextBox ID="txtQtdA" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:TextBox ID="txtPreco" runat="server" />
</asp:Content>
