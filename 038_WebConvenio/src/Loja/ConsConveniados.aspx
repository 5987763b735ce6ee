<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="ConsConveniados.aspx.cs" Inherits="WebConvenio.Loja.ConsConveniados" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ConsConveniados</title>
<script type="text/javascript">function AbrirJanela(url) { window.open(url); }</script></head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:Timer ID="Timer1" runat="server" OnTick="Timer1_Tick" Enabled="false" Interval="1000" />
        <asp:UpdatePanel ID="UpdatePanel1" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
        <asp:Label ID="Label1" runat="server" />
        <asp:TextBox ID="txtCodigo" runat="server" />
        <asp:Label ID="Label2" runat="server" />
        <asp:TextBox ID="txtcodEmp" runat="server" />
        <asp:DropDownList ID="cmbEmp" runat="server" OnSelectedIndexChanged="cmbEmp_SelectedIndexChanged" AutoPostBack="true" />
        <asp:Label ID="Label3" runat="server" />
        <asp:TextBox ID="txtInscr" runat="server" />
        <asp:Label ID="Label4" runat="server" />
        <asp:TextBox ID="txtNome" runat="server" />
        <asp:Label ID="Label10" runat="server" />
        <asp:DropDownList ID="CmbStatus" runat="server"><asp:ListItem Value="A" Text="Ativo" /><asp:ListItem Value="B" Text="Bloqueado" /></asp:DropDownList>
        <asp:TextBox ID="txtObs" runat="server" />
        <asp:Label ID="Label11" runat="server" />
        <asp:TextBox ID="txtLimite" runat="server" />
        <asp:Label ID="Label12" runat="server" />
        <asp:TextBox ID="txtCompras" runat="server" />
        <asp:LinkButton ID="CmdVizual" runat="server" OnClick="CmdVizual_Click" Text="CmdVizual" />
        <asp:Label ID="Label13" runat="server" />
        <asp:TextBox ID="txtSaldo" runat="server" />
        <asp:Label ID="Label14" runat="server" />
        <asp:Label ID="Label15" runat="server" />
        <asp:TextBox ID="TextBox1" runat="server" OnTextChanged="TextBox1_TextChanged" AutoPostBack="true" />
        <asp:GridView ID="GridView1" runat="server" OnSelectedIndexChanged="GridView1_SelectedIndexChanged" OnPreRender="GridView1_PreRender" AutoGenerateSelectButton="true" />
    </form>
</body>
</html>
