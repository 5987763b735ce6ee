<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebSenhaDia.aspx.cs" Inherits="WebConvenio.Adm.WebSenhaDia" MasterPageFile="~/Site.Master" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="lblSenha" runat="server" />
</asp:Content>
