<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebCadLogin.aspx.cs" Inherits="WebConvenio.Telas.WebCadLogin" MasterPageFile="~/Site.Master" %>
<%@ Register Assembly="DevExpress" Namespace="DevExpress.Web" TagPrefix="dx" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <dx:ASPxButton ID="BtnGravar" runat="server" OnClick="BtnGravar_Click" Text="Gravar" />
    <dx:ASPxButton ID="BtnExcluir" runat="server" OnClick="BtnExcluir_Click" Text="Excluir" />
    <dx:ASPxButton ID="BtnPesquisar" runat="server" OnClick="BtnPesquisar_Click" Text="Pesquisar" />
    <dx:ASPxButton ID="BtnSair" runat="server" OnClick="BtnSair_Click" Text="Sair" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
    <asp:Label ID="Label1" runat="server" />
    <asp:TextBox ID="txtUsr" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:TextBox ID="txtSenha" runat="server" />
    <asp:Timer ID="Timer1" runat="server" OnTick="Timer1_Tick" Enabled="false" Interval="1000" />
</asp:Content>
