<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebCompras.aspx.cs" Inherits="WebConvenio.Adm.WebCompras" MasterPageFile="~/Site.Master" %>
<%@ Register Assembly="DevExpress" Namespace="DevExpress.Web" TagPrefix="dx" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <dx:ASPxButton ID="BtnGravar" runat="server" OnClick="BtnGravar_Click" Text="Gravar" />
    <dx:ASPxButton ID="BtnExcluir" runat="server" OnClick="BtnExcluir_Click" Text="Excluir" />
    <dx:ASPxButton ID="BtnPesquisar" runat="server" OnClick="BtnPesquisar_Click" Text="Pesquisar" />
    <dx:ASPxButton ID="BtnSair" runat="server" OnClick="BtnSair_Click" Text="Sair" />
    <asp:Label ID="lblMensagem" runat="server" />
    <asp:MultiView ID="MultiView1" runat="server" ActiveViewIndex="0">
        <asp:View ID="View1" runat="server">
    <asp:UpdatePanel ID="UpdatePanel1" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
    <asp:Label ID="Label15" runat="server" />
    <asp:TextBox ID="txtAutori" runat="server" OnTextChanged="txtAutori_TextChanged" AutoPostBack="true" />
    <asp:Label ID="Label1" runat="server" />
    <asp:TextBox ID="txtConv" runat="server" OnTextChanged="txtConv_TextChanged" AutoPostBack="true" />
    <asp:LinkButton ID="LinkButton5" runat="server" OnClick="LinkButton5_Click" Text="LinkButton5" />
    <asp:Label ID="Label24" runat="server" />
    <asp:TextBox ID="txtEmp" runat="server" OnTextChanged="txtEmp_TextChanged" AutoPostBack="true" />
    <dx:ASPxComboBox ID="cmbEmp" runat="server" OnSelectedIndexChanged="cmbEmp_SelectedIndexChanged" AutoPostBack="true" />
    <asp:Label ID="Label4" runat="server" />
    <asp:TextBox ID="txtNome" runat="server" />
    <asp:Label ID="Label5" runat="server" />
    <asp:TextBox ID="txtTerm" runat="server" />
    <asp:Label ID="Label16" runat="server" />
    <asp:TextBox ID="txtLoja" runat="server" />
    <asp:Label ID="Label17" runat="server" />
    <asp:TextBox ID="txtParcela" runat="server" />
    <asp:Label ID="Label10" runat="server" />
    <asp:DropDownList ID="CmbStatus" runat="server"><asp:ListItem Value="A" Text="Aberta" /><asp:ListItem Value="P" Text="Pendente" /><asp:ListItem Value="B" Text="Baixada" /></asp:DropDownList>
    <asp:Label ID="Label23" runat="server" />
    <asp:TextBox ID="txtEmissao" runat="server" />
    <asp:Label ID="Label18" runat="server" />
    <asp:TextBox ID="txtVenc" runat="server" />
    <asp:Label ID="Label19" runat="server" />
    <asp:TextBox ID="txtValor" runat="server" />
        </asp:View>
        <asp:View ID="View2" runat="server">
    <asp:Label ID="Label20" runat="server" />
    <asp:TextBox ID="txtCodConv" runat="server" />
    <asp:Label ID="Label21" runat="server" />
    <asp:TextBox ID="dtDe" runat="server" />
    <asp:Label ID="Label22" runat="server" />
    <asp:TextBox ID="dtAte" runat="server" />
    <asp:LinkButton ID="LinkButton1" runat="server" OnClick="LinkButton1_Click" Text="LinkButton1" />
    <asp:LinkButton ID="LinkButton2" runat="server" OnClick="LinkButton2_Click" Text="LinkButton2" />
        </asp:View>
    </asp:MultiView>
    <asp:Timer ID="Timer2" runat="server" OnTick="Timer2_Tick" Enabled="false" Interval="1000" />
    <asp:Timer ID="Timer1" runat="server" OnTick="Timer1_Tick" Enabled="false" Interval="1000" />
</asp:Content>
