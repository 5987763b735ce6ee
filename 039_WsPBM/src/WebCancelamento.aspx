<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebCancelamento.aspx.cs" Inherits="WsPBM.WebCancelamento" MasterPageFile="~/Site.Master" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <asp:ImageButton ID="ImageButton1" runat="server" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
    <asp:TextBox ID="txtNsu" runat="server" OnTextChanged="txtCpf_TextChanged" AutoPostBack="true" />
    <asp:Label ID="Label5" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:TextBox ID="txtNumCupom" runat="server" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:TextBox ID="txtEan" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:TextBox ID="txtQuant" runat="server" />
    <asp:ImageButton ID="btnInserir" runat="server" OnClick="btnInserir_Click" />
    <asp:ImageButton ID="btnExcluir" runat="server" OnClick="btnExcluir_Click" />
    <asp:GridView ID="dgProdutos" runat="server" />
    <asp:ImageButton ID="cmdOK" runat="server" OnClick="cmdOK_Click1" />
    <asp:ImageButton ID="cmdCancela" runat="server" OnClick="cmdCancela_Click" />
</asp:Content>
