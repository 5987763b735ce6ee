<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebComprasDetalhes.aspx.cs" Inherits="WebConvenio.Adm.WebComprasDetalhes" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>WebComprasDetalhes</title></head>
<body>
    <form id="form1" runat="server">
        <asp:Label ID="Label1" runat="server" />
        <asp:TreeView ID="treeView1" runat="server" />
    </form>
</body>
</html>
