<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Default.aspx.cs" Inherits="WsPBM.Default" MasterPageFile="~/Site.Master" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Label ID="Label3" runat="server" />
    <asp:ImageButton ID="ImageButton5" runat="server" />
    <asp:ImageButton ID="ImageButton6" runat="server" OnClick="ImageButton6_Click" />
    <asp:Label ID="Label2" runat="server" />
</asp:Content>
