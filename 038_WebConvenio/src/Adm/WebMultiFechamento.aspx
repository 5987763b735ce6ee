<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebMultiFechamento.aspx.cs" Inherits="WebConvenio.Adm.WebMultiFechamento" MasterPageFile="~/Site.Master" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:UpdatePanel ID="UpdatePanel1" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
    <asp:Label ID="lblMensagem" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:DropDownList ID="cmbDataFecha" runat="server" OnSelectedIndexChanged="cmbDataFecha_SelectedIndexChanged" AutoPostBack="true" />
    <asp:TextBox ID="txtDataFecha" runat="server" />
    <asp:CheckBox ID="CheckBox1" runat="server" OnCheckedChanged="CheckBox1_CheckedChanged" AutoPostBack="true" />
    <asp:GridView ID="grdCompras" runat="server" AutoGenerateColumns="false">
        <Columns><asp:BoundField DataField="CodConvenio" HeaderText="Código" /><asp:BoundField DataField="RazaoSocial" HeaderText="Empresa" /><asp:BoundField DataField="TaxaJuros" HeaderText="Juros" /><asp:BoundField DataField="Status" HeaderText="Status" /><asp:BoundField DataField="TotFatura" HeaderText="Total" />
            <asp:TemplateField><ItemTemplate><asp:CheckBox ID="CheckBox2" runat="server" /></ItemTemplate></asp:TemplateField></Columns>
    </asp:GridView>
    <asp:LinkButton ID="LinkButton2" runat="server" OnClick="LinkButton2_Click" Text="Fechar faturas" />
</asp:Content>
