<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="AdmFuncionario.aspx.cs" Inherits="WebConvenio.Emp.AdmFuncionario" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>AdmFuncionario</title></head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:Label ID="Label1" runat="server" />
        <asp:Label ID="lnlNome" runat="server" />
        <asp:Label ID="Label3" runat="server" />
        <asp:TextBox ID="txtLimite" runat="server" OnTextChanged="txtLimite_TextChanged" AutoPostBack="true" />
        <asp:LinkButton ID="cmdAlterar" runat="server" OnClick="cmdAlterar_Click" Text="cmdAlterar" />
        <asp:LinkButton ID="cmdBloqueio" runat="server" OnClick="cmdBloqueio_Click" Text="cmdBloqueio" />
        <asp:LinkButton ID="cmdExcluir" runat="server" OnClick="cmdExcluir_Click" Text="cmdExcluir" />
        <asp:Label ID="Label4" runat="server" />
    </form>
</body>
</html>
