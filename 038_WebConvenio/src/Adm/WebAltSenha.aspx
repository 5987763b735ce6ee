<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebAltSenha.aspx.cs" Inherits="WebConvenio.Adm.WebAltSenha" MasterPageFile="~/Site.Master" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:ImageButton ID="ImageButton1" runat="server" AlternateText="ImageButton1" />
    <asp:ImageButton ID="TolGravar" runat="server" OnClick="TolGravar_Click" AlternateText="Gravar" />
    <asp:ImageButton ID="TolExcluir" runat="server" OnClick="TolExcluir_Click" AlternateText="Excluir" />
    <asp:ImageButton ID="TolPesquisar" runat="server" OnClick="TolPesquisar_Click" AlternateText="Pesquisar" />
    <asp:ImageButton ID="tolSair" runat="server" AlternateText="Sair" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
    <asp:Label ID="Label1" runat="server" />
    <asp:TextBox ID="txtUsr" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:TextBox ID="txtSenha" runat="server" />
    <asp:Timer ID="Timer1" runat="server" OnTick="Timer1_Tick" Enabled="false" Interval="1000" />
</asp:Content>
