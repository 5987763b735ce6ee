<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="ConsultaSaldo.aspx.cs" Inherits="WebConvenio.Cli.ConsultaSaldo" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ConsultaSaldo</title></head>
<body>
    <form id="form1" runat="server">
        <asp:Label ID="Label2" runat="server" />
        <asp:Label ID="Label3" runat="server" />
        <asp:DataList ID="DataList1" runat="server" />
        <asp:Label ID="Label1" runat="server" />
        <asp:TextBox ID="txtLimite" runat="server" />
        <asp:TextBox ID="txtCompras" runat="server" />
        <asp:TextBox ID="txtSaldo" runat="server" />
    </form>
</body>
</html>
