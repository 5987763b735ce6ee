<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebCadLogin.aspx.cs" Inherits="WsPBM.WebCadLogin" MasterPageFile="~/Site.Master" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <asp:ImageButton ID="ImageButton1" runat="server" />
    <asp:ImageButton ID="TolGravar" runat="server" OnClick="TolGravar_Click" />
    <asp:ImageButton ID="TolExcluir" runat="server" OnClick="TolExcluir_Click" />
    <asp:ImageButton ID="TolPesquisar" runat="server" OnClick="TolPesquisar_Click" />
    <asp:ImageButton ID="tolSair" runat="server" OnClick="tolSair_Click" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
    <asp:Label ID="Label1" runat="server" />
    <asp:TextBox ID="txtUsr" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:TextBox ID="txtSenha" runat="server" />
    <asp:Timer ID="Timer1" runat="server" OnTick="Timer1_Tick" Enabled="false" Interval="1000" />
</asp:Content>
