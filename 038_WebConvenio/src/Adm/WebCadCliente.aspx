<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebCadCliente.aspx.cs" Inherits="WebConvenio.Adm.WebCadCliente" MasterPageFile="~/Site.Master" %>
<%@ Register Assembly="DevExpress" Namespace="DevExpress.Web" TagPrefix="dx" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <dx:ASPxButton ID="BtnGravar" runat="server" OnClick="BtnGravar_Click" Text="Gravar" />
    <dx:ASPxButton ID="BtnExcluir" runat="server" OnClick="BtnExcluir_Click" Text="Excluir" />
    <dx:ASPxButton ID="BtnPesquisar" runat="server" OnClick="BtnPesquisar_Click" Text="Pesquisar" />
    <dx:ASPxButton ID="BtnSair" runat="server" OnClick="BtnSair_Click" Text="Sair" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
    <asp:Label ID="Label1" runat="server" />
    <asp:TextBox ID="txtCodigo" runat="server" OnTextChanged="txtCodigo_TextChanged" AutoPostBack="true" />
    <asp:Label ID="Label2" runat="server" />
    <asp:TextBox ID="txtcodEmp" runat="server" OnTextChanged="txtcodEmp_TextChanged" AutoPostBack="true" />
    <dx:ASPxComboBox ID="cmbEmp" runat="server" OnSelectedIndexChanged="cmbEmp_SelectedIndexChanged" AutoPostBack="true" />
    <asp:Label ID="Label3" runat="server" />
    <asp:TextBox ID="txtInscr" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:TextBox ID="txtNome" runat="server" />
    <asp:RegularExpressionValidator ID="ValNome" runat="server" ControlToValidate="txtNome" ValidationExpression=".+" ErrorMessage="*" />
    <asp:Label ID="Label5" runat="server" />
    <asp:TextBox ID="txtEnd" runat="server" />
    <asp:Label ID="Label6" runat="server" />
    <asp:DropDownList ID="cmbUf" runat="server" OnSelectedIndexChanged="cmbUf_SelectedIndexChanged" AutoPostBack="true" />
    <asp:RegularExpressionValidator ID="ValUF" runat="server" ControlToValidate="cmbUf" ValidationExpression=".+" ErrorMessage="*" />
    <asp:Label ID="Label7" runat="server" />
    <asp:DropDownList ID="cmbCidade" runat="server" />
    <asp:RegularExpressionValidator ID="ValCidade" runat="server" ControlToValidate="cmbCidade" ValidationExpression=".+" ErrorMessage="*" />
    <asp:Label ID="Label15" runat="server" />
    <asp:TextBox ID="txtBairro" runat="server" />
    <asp:Label ID="Label8" runat="server" />
    <asp:TextBox ID="txtCpf" runat="server" />
    <asp:Label ID="Label14" runat="server" />
    <asp:TextBox ID="txtDataNasc" runat="server" />
    <asp:Label ID="Label9" runat="server" />
    <asp:TextBox ID="txtTelefone" runat="server" />
    <asp:Label ID="Label10" runat="server" />
    <asp:DropDownList ID="CmbStatus" runat="server"><asp:ListItem Value="A" Text="Ativo" /><asp:ListItem Value="B" Text="Bloqueado" /></asp:DropDownList>
    <asp:RegularExpressionValidator ID="ValSatus" runat="server" ControlToValidate="CmbStatus" ValidationExpression=".+" ErrorMessage="*" />
    <asp:TextBox ID="txtObs" runat="server" />
    <dx:ASPxRoundPanel ID="ASPxRoundPanel1" runat="server" />
    <asp:Label ID="Label11" runat="server" />
    <asp:TextBox ID="txtLimite" runat="server" />
    <asp:Label ID="Label12" runat="server" />
    <asp:TextBox ID="txtCompras" runat="server" />
    <asp:LinkButton ID="CmdVizual" runat="server" OnClick="CmdVizual_Click" Text="CmdVizual" />
    <asp:Label ID="Label13" runat="server" />
    <asp:TextBox ID="txtSaldo" runat="server" />
    <asp:Timer ID="Timer1" runat="server" OnTick="Timer1_Tick" Enabled="false" Interval="1000" />
</asp:Content>
