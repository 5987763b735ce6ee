<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="AdmEmpresa.aspx.cs" Inherits="WebConvenio.Emp.AdmEmpresa" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>AdmEmpresa</title>
<script type="text/javascript">function AbrirJanela2(url, h, w) { window.open(url, '', 'height=' + h + ',width=' + w); }</script></head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:Label ID="Label2" runat="server" />
        <asp:Label ID="Label7" runat="server" />
        <asp:Label ID="lblEmp" runat="server" />
        <asp:Label ID="Label3" runat="server" />
        <asp:Label ID="Label4" runat="server" />
        <asp:Label ID="Label5" runat="server" />
        <asp:Label ID="Label6" runat="server" />
        <asp:Label ID="Label9" runat="server" />
        <asp:TextBox ID="txtConv" runat="server" />
        <asp:TextBox ID="txtLimite" runat="server" />
        <asp:TextBox ID="txtCompras" runat="server" />
        <asp:TextBox ID="txtSaldo" runat="server" />
        <asp:TextBox ID="txtProxFat" runat="server" />
        <asp:Label ID="Label8" runat="server" />
        <asp:UpdatePanel ID="UpdatePanel1" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
        <asp:GridView ID="GridView1" runat="server">
            <Columns><asp:TemplateField><ItemTemplate><asp:ImageButton ID="ImageButton1" runat="server" OnClick="ImageButton1_Click" AlternateText='<%# Eval("CodPessoa") %>' /></ItemTemplate></asp:TemplateField></Columns>
        </asp:GridView>
    </form>
</body>
</html>
