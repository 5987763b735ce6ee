<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebEmAberto.aspx.cs" Inherits="WsPBM.WebEmAberto" MasterPageFile="~/Site.Master" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:DropDownList ID="DropDownList1" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:TextBox ID="txtDe" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:TextBox ID="txtAte" runat="server" />
    <asp:LinkButton ID="lnkGerar" runat="server" OnClick="lnkGerar_Click" />
    <asp:GridView ID="GridView1" runat="server" />
</asp:Content>
