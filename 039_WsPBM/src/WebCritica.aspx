<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebCritica.aspx.cs" Inherits="WsPBM.WebCritica" MasterPageFile="~/Site.Master" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <asp:ImageButton ID="tolProcessar" runat="server" OnClick="tolProcessa_Click" />
    <asp:ImageButton ID="tolSair" runat="server" OnClick="tolSair_Click" />
    <asp:Label ID="Label5" runat="server" />
    <asp:TextBox ID="dtDe" runat="server" />
    <asp:Label ID="Label6" runat="server" />
    <asp:TextBox ID="dtAte" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:FileUpload ID="FileUpload1" runat="server" />
    <asp:GridView ID="GridView1" runat="server" OnRowDataBound="GridView1_RowDataBound" />
</asp:Content>
