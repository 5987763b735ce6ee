<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebPagamentos.aspx.cs" Inherits="WebConvenio.Adm.WebPagamentos" MasterPageFile="~/Site.Master" %>
<%@ Register Assembly="DevExpress" Namespace="DevExpress.Web" TagPrefix="dx" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:LinkButton ID="LinkButton3" runat="server" OnClick="LinkButton3_Click" Text="Faturas" />
    <asp:LinkButton ID="LinkButton4" runat="server" OnClick="LinkButton4_Click" Text="Fechamento avulso" />
    <asp:MultiView ID="MultiView1" runat="server" ActiveViewIndex="0">
    <asp:View ID="View1" runat="server">
    <asp:UpdatePanel ID="UpdatePanel1" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
    <asp:Label ID="Label2" runat="server" />
    <asp:TextBox ID="txtcodEmp" runat="server" />
    <dx:ASPxComboBox ID="cmbEmp" runat="server" OnSelectedIndexChanged="cmbEmp_SelectedIndexChanged" AutoPostBack="true" />
    <asp:Label ID="Label3" runat="server" />
    <asp:TextBox ID="txtNumero" runat="server" />
    <asp:Label ID="Label6" runat="server" />
    <asp:TextBox ID="txtTotal" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:TextBox ID="txtPago" runat="server" OnTextChanged="txtPago_TextChanged" AutoPostBack="true" />
    <asp:LinkButton ID="LinkButton1" runat="server" OnClick="LinkButton1_Click" Text="LinkButton1" />
    <asp:Label ID="Label5" runat="server" />
    <asp:TextBox ID="txtStatus" runat="server" />
    <asp:Label ID="Label10" runat="server" />
    <asp:TextBox ID="txtDataPagto" runat="server" />
    <asp:LinkButton ID="LinkButton6" runat="server" OnClick="LinkButton6_Click" Text="LinkButton6" />
    <asp:LinkButton ID="LinkButton7" runat="server" OnClick="LinkButton7_Click" Text="LinkButton7" />
    <asp:LinkButton ID="LinkButton8" runat="server" OnClick="LinkButton8_Click" Text="LinkButton8" />
    <asp:GridView ID="grdFatura" runat="server" AutoGenerateColumns="false" AutoGenerateSelectButton="true" OnSelectedIndexChanged="GridView1_SelectedIndexChanged">
        <Columns><asp:BoundField DataField="CodFatura" HeaderText="Fatura" /><asp:BoundField DataField="CodConvenio" HeaderText="Convênio" /><asp:BoundField DataField="Descricao" HeaderText="Descrição" /><asp:BoundField DataField="Valor" HeaderText="Valor" /><asp:BoundField DataField="Status" HeaderText="Status" /><asp:BoundField DataField="Data" HeaderText="Data" /></Columns>
    </asp:GridView>
    <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="false">
        <Columns>
            <asp:BoundField DataField="CodPessoa" HeaderText="Código" /><asp:BoundField DataField="Nome" HeaderText="Nome" /><asp:BoundField DataField="Valor" HeaderText="Valor" />
            <asp:TemplateField><ItemTemplate><asp:TextBox ID="txtValPago" runat="server" />
                <asp:ImageButton ID="ImageButton3" runat="server" OnClick="ImageButton3_Click" AlternateText='<%# Eval("CodPessoa") %>' ToolTip="Fechar" />
                <asp:ImageButton ID="ImageButton2" runat="server" OnClick="ImageButton2_Click" AlternateText='<%# Eval("CodPessoa") %>' ToolTip="Reabrir" /></ItemTemplate></asp:TemplateField>
        </Columns>
    </asp:GridView>
    <asp:GridView ID="dgTotLojas" runat="server" />
    </asp:View>
    <asp:View ID="View2" runat="server">
    <asp:UpdatePanel ID="UpdatePanel2" runat="server" UpdateMode="Conditional"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
    <asp:Label ID="Label7" runat="server" />
    <asp:TextBox ID="txtCodConv" runat="server" />
    <asp:ImageButton ID="ImageButton1" runat="server" OnClick="ImageButton1_Click" AlternateText="ImageButton1" />
    <asp:LinkButton ID="LinkButton5" runat="server" OnClick="LinkButton5_Click" Text="LinkButton5" />
    <asp:Label ID="Label9" runat="server" />
    <asp:TextBox ID="txtValAtual" runat="server" />
    <asp:Label ID="Label8" runat="server" />
    <asp:TextBox ID="txtValPag" runat="server" />
    <asp:LinkButton ID="LinkButton2" runat="server" OnClick="LinkButton2_Click" Text="LinkButton2" />
    <asp:CheckBox ID="CheckBox1" runat="server" OnCheckedChanged="CheckBox1_CheckedChanged" AutoPostBack="true" />
    <asp:GridView ID="grdCompras" runat="server" AutoGenerateColumns="false">
        <Columns><asp:BoundField DataField="Autorizacao" HeaderText="Autorização" /><asp:BoundField DataField="Data" HeaderText="Data" /><asp:BoundField DataField="Parcela" HeaderText="Parcela" /><asp:BoundField DataField="Valor" HeaderText="Valor" /><asp:BoundField DataField="Status" HeaderText="Status" />
            <asp:TemplateField><ItemTemplate><asp:CheckBox ID="CheckBox2" runat="server" AutoPostBack="true" OnCheckedChanged="CheckBox2_CheckedChanged" /></ItemTemplate></asp:TemplateField></Columns>
    </asp:GridView>
    </asp:View>
    </asp:MultiView>
    <asp:Timer ID="Timer1" runat="server" OnTick="Timer1_Tick" Enabled="false" Interval="1000" />
</asp:Content>
