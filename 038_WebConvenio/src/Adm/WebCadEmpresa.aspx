<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebCadEmpresa.aspx.cs" Inherits="WebConvenio.Adm.WebCadEmpresa" MasterPageFile="~/Site.Master" %>
<%@ Register Assembly="DevExpress" Namespace="DevExpress.Web" TagPrefix="dx" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <dx:ASPxButton ID="BtnGravar" runat="server" OnClick="BtnGravar_Click" Text="Gravar" />
    <dx:ASPxButton ID="BtnExcluir" runat="server" OnClick="BtnExcluir_Click" Text="Excluir" />
    <dx:ASPxButton ID="BtnPesquisar" runat="server" OnClick="BtnPesquisar_Click" Text="Pesquisar" />
    <dx:ASPxButton ID="BtnSair" runat="server" OnClick="BtnSair_Click" Text="Sair" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
    <asp:Label ID="Label1" runat="server" />
    <asp:TextBox ID="txtCodigo" runat="server" />
    <asp:Label ID="Label20" runat="server" />
    <asp:TextBox ID="txtCodPessoa" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:TextBox ID="txtRazao" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:TextBox ID="txtCnpj" runat="server" />
    <asp:Label ID="Label22" runat="server" />
    <asp:TextBox ID="txtLojaOrigem" runat="server" />
    <asp:Label ID="Label5" runat="server" />
    <asp:TextBox ID="txtEnd" runat="server" />
    <asp:Label ID="Label6" runat="server" />
    <asp:DropDownList ID="cmbUf" runat="server" OnSelectedIndexChanged="cmbUf_SelectedIndexChanged" AutoPostBack="true" />
    <asp:Label ID="Label7" runat="server" />
    <asp:DropDownList ID="cmbCidade" runat="server" />
    <asp:Label ID="Label8" runat="server" />
    <asp:TextBox ID="txtContato" runat="server" />
    <asp:Label ID="Label14" runat="server" />
    <asp:TextBox ID="txtlimiteG" runat="server" />
    <asp:Label ID="Label9" runat="server" />
    <asp:TextBox ID="txtTelefone" runat="server" />
    <asp:Label ID="Label15" runat="server" />
    <asp:TextBox ID="txtFax" runat="server" />
    <asp:Label ID="Label16" runat="server" />
    <asp:TextBox ID="txtVenc1" runat="server" />
    <asp:Label ID="Label17" runat="server" />
    <asp:TextBox ID="txtFechamento" runat="server" />
    <asp:Label ID="Label21" runat="server" />
    <asp:TextBox ID="txtJuros" runat="server" />
    <asp:CheckBox ID="chkCrediario" runat="server" />
    <asp:Label ID="Label24" runat="server" />
    <asp:TextBox ID="txtJurosApos" runat="server" />
    <asp:Label ID="Label10" runat="server" />
    <asp:DropDownList ID="CmbStatus" runat="server"><asp:ListItem Value="A" Text="Ativo" /><asp:ListItem Value="B" Text="Bloqueado" /></asp:DropDownList>
    <asp:TextBox ID="txtObs" runat="server" />
    <dx:ASPxRoundPanel ID="ASPxRoundPanel1" runat="server" />
    <asp:Label ID="Label25" runat="server" />
    <asp:TextBox ID="txtSaldoTot" runat="server" />
    <asp:Label ID="Label26" runat="server" />
    <asp:TextBox ID="txtTotCom" runat="server" />
    <asp:Label ID="Label27" runat="server" />
    <asp:TextBox ID="txtSaldo" runat="server" />
    <asp:Label ID="Label28" runat="server" />
    <asp:TextBox ID="txtValProxF" runat="server" />
    <asp:LinkButton ID="CmdFechar" runat="server" OnClick="CmdFechar_Click" Text="Fechar fatura" />
    <asp:Label ID="lblFFat" runat="server" Text="Data do fechamento" Visible="false" />
    <asp:TextBox ID="DtFech" runat="server" Visible="false" />
    <asp:LinkButton ID="CmdOk" runat="server" OnClick="CmdOk_Click1" Text="OK" Visible="false" />
    <asp:Label ID="Label29" runat="server" />
    <asp:LinkButton ID="cmdCompras" runat="server" OnClick="cmdCompras_Click" Text="Compras" />
    <asp:LinkButton ID="CmdFuncionarios" runat="server" OnClick="CmdFuncionarios_Click" Text="Funcionários" />
    <asp:LinkButton ID="LinkButton2" runat="server" OnClick="LinkButton1_Click" Text="Administrar empresa" />
    <asp:Timer ID="Timer1" runat="server" OnTick="Timer1_Tick" Enabled="false" Interval="1000" />
</asp:Content>
