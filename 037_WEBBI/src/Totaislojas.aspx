<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Totaislojas.aspx.cs" Inherits="WEBBI.Totaislojas" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Totaislojas</title></head>
<body>
    <form id="form1" runat="server">
        <asp:HiddenField ID="hdColuna" runat="server" />
        <asp:TextBox ID="DataIni" runat="server" />
        <asp:ImageButton ID="BtDataini" runat="server" OnClick="BtDataini_Click" AlternateText="BtDataini" />
        <asp:TextBox ID="DataFim" runat="server" />
        <asp:ImageButton ID="ImageButton3" runat="server" OnClick="ImageButton3_Click" AlternateText="ImageButton3" />
        <asp:ImageButton ID="ImageButton4" runat="server" OnClick="ImageButton4_Click" AlternateText="ImageButton4" />
        <asp:DropDownList ID="DropDownList1" runat="server" OnSelectedIndexChanged="DropDownList1_SelectedIndexChanged" AutoPostBack="true"><asp:ListItem Value="0" Text="Crescente" /><asp:ListItem Value="1" Text="Decrescente" /></asp:DropDownList>
        <asp:ImageButton ID="imgVenDinheiro" runat="server" OnClick="imgVenDinheiro_Click" AlternateText="imgVenDinheiro" />
        <asp:Label ID="Mensagem" runat="server" />
        <asp:Calendar ID="Calendar1" runat="server" OnSelectionChanged="Calendar1_SelectionChanged2" Visible="false" />
        <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="false" AllowSorting="true" OnSorting="GridView1_Sorting" OnSelectedIndexChanged="GridView1_SelectedIndexChanged">
            <Columns>
                <asp:TemplateField><ItemTemplate><asp:ImageButton ID="ImageButton1" runat="server" OnClick="ImageButton1_Click" AlternateText='<%# Eval("CoEmpresa") %>' /></ItemTemplate></asp:TemplateField>
                <asp:BoundField DataField="CoEmpresa" HeaderText="Loja" SortExpression="CoEmpresa" />
                <asp:BoundField DataField="RazaoSocial" HeaderText="Razão social" SortExpression="RazaoSocial" />
                <asp:BoundField DataField="ValorTotal" HeaderText="Venda" SortExpression="ValorTotal" />
                <asp:BoundField DataField="Depositos" HeaderText="Depósitos" SortExpression="Depositos" />
                <asp:BoundField DataField="Boletos" HeaderText="Boletos" SortExpression="Boletos" />
            </Columns>
        </asp:GridView>
        <asp:Panel ID="Panel1" runat="server" />
        <asp:Label ID="lbltotalgeral" runat="server" />
        <asp:Label ID="lbltotaldeposito" runat="server" />
        <asp:Label ID="lbltotalboletos" runat="server" />
    </form>
</body>
</html>
