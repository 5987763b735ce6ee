<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="PagConveniado.aspx.cs" Inherits="WebConvenio.Loja.WebPagConveniado" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>WebPagConveniado</title>
<script type="text/javascript">function AbrirJanela2(url, h, w) { window.open(url, '', 'height=' + h + ',width=' + w); }</script></head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:UpdatePanel ID="UpdatePanel2" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
        <asp:Label ID="Label1" runat="server" />
        <asp:Label ID="Label7" runat="server" />
        <asp:TextBox ID="txtCodConv" runat="server" />
        <asp:Panel ID="Panel1" runat="server" />
        <asp:ImageButton ID="ImageButton1" runat="server" OnClick="ImageButton1_Click" AlternateText="ImageButton1" />
        <asp:LinkButton ID="LinkButton5" runat="server" OnClick="LinkButton5_Click" Text="LinkButton5" />
        <asp:TextBox ID="txtNome" runat="server" />
        <asp:TextBox ID="txtAS" runat="server" />
        <asp:Label ID="Label9" runat="server" />
        <asp:TextBox ID="txtValAtual" runat="server" />
        <asp:Label ID="Label8" runat="server" />
        <asp:TextBox ID="txtValPag" runat="server" />
        <asp:LinkButton ID="lnkGravar" runat="server" OnClick="LinkButton2_Click" Text="Gravar" />
        <asp:CheckBox ID="CheckBox1" runat="server" OnCheckedChanged="CheckBox1_CheckedChanged" AutoPostBack="true" />
        <asp:GridView ID="grdCompras" runat="server" AutoGenerateColumns="false" OnSelectedIndexChanged="grdCompras_SelectedIndexChanged">
            <Columns><asp:BoundField DataField="Autorizacao" HeaderText="Autorização" /><asp:BoundField DataField="Data" HeaderText="Data" /><asp:BoundField DataField="Parcela" HeaderText="Parcela" /><asp:BoundField DataField="Valor" HeaderText="Valor" /><asp:BoundField DataField="Status" HeaderText="Status" />
                <asp:TemplateField><ItemTemplate><asp:CheckBox ID="CheckBox2" runat="server" AutoPostBack="true" OnCheckedChanged="CheckBox2_CheckedChanged" /></ItemTemplate></asp:TemplateField></Columns>
        </asp:GridView>
        <asp:Timer ID="Timer1" runat="server" OnTick="Timer1_Tick" Enabled="false" Interval="1000" />
    </form>
</body>
</html>
