<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebGerarRel.aspx.cs" Inherits="WebConvenio.Adm.WebGerarRel" MasterPageFile="~/Site.Master" %>
<%@ Register Assembly="DevExpress" Namespace="DevExpress.Web" TagPrefix="dx" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <dx:ASPxRoundPanel ID="ASPxRoundPanel1" runat="server" />
    <asp:RadioButtonList ID="RadioButtonList1" runat="server">
        <asp:ListItem Value="0" Text="Detalhado por conveniado" Selected="True" /><asp:ListItem Value="1" Text="Detalhado por convênio (empresa)" />
        <asp:ListItem Value="2" Text="Relatório de conveniados" /><asp:ListItem Value="3" Text="Detalhado por produto" />
        <asp:ListItem Value="4" Text="Sintético por empresa" /><asp:ListItem Value="5" Text="Boleto por conveniado" />
    </asp:RadioButtonList>
    <dx:ASPxRoundPanel ID="ASPxRoundPanel2" runat="server" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
    <asp:Label ID="Label9" runat="server" />
    <asp:TextBox ID="txtEmp" runat="server" />
    <dx:ASPxComboBox ID="cmbEmp" runat="server" OnSelectedIndexChanged="cmbEmp_SelectedIndexChanged1" AutoPostBack="true" />
    <asp:UpdatePanel ID="UpdatePanel2" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
    <dx:ASPxRoundPanel ID="ASPxRoundPanel3" runat="server" />
    <asp:RadioButtonList ID="RadioButtonList2" runat="server" OnSelectedIndexChanged="RadioButtonList2_SelectedIndexChanged" AutoPostBack="true">
        <asp:ListItem Text="Empresa" Selected="True" /><asp:ListItem Text="Conveniados selecionados" />
    </asp:RadioButtonList>
    <asp:MultiView ID="MultiView1" runat="server" ActiveViewIndex="0">
        <asp:View ID="View1" runat="server"></asp:View>
        <asp:View ID="View2" runat="server">
            <dx:ASPxGridView ID="ASPxGridView1" runat="server" OnLoad="ASPxGridView1_Load" OnSelectionChanged="ASPxGridView1_SelectionChanged" />
        </asp:View>
    </asp:MultiView>
    <asp:Label ID="Label5" runat="server" />
    <asp:TextBox ID="dtDe" runat="server" />
    <asp:Label ID="Label6" runat="server" />
    <asp:TextBox ID="dtAte" runat="server" />
    <dx:ASPxRoundPanel ID="ASPxRoundPanel4" runat="server" />
    <asp:RadioButtonList ID="rblStatus" runat="server">
        <asp:ListItem Value="%" Text="Todas" Selected="True" /><asp:ListItem Value="A" Text="Abertas" /><asp:ListItem Value="P" Text="Pendentes" /><asp:ListItem Value="B" Text="Baixadas" />
    </asp:RadioButtonList>
    <asp:LinkButton ID="LinkButton1" runat="server" OnClick="LinkButton1_Click" Text="LinkButton1" />
    <asp:LinkButton ID="cmdGerar" runat="server" OnClick="cmdGerar_Click" Text="Gerar" />
</asp:Content>
