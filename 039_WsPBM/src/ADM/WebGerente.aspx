<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebGerente.aspx.cs" Inherits="WsPBM.ADM.WebGerente" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>WebGerente</title></head>
<body>
    <form id="form1" runat="server">
        <asp:Label ID="lblUsuario" runat="server" />
        <asp:ImageButton ID="ImageButton2" runat="server" OnClick="ImageButton2_Click" />
        <asp:MultiView ID="MultiView1" runat="server" ActiveViewIndex="0">
            <asp:View ID="View1" runat="server">
                <asp:GridView ID="GridView1" runat="server" OnRowDataBound="GridView1_RowDataBound">
                    <Columns>
                        <asp:TemplateField><ItemTemplate><asp:ImageButton ID="ImageButton1" runat="server" OnClick="ImageButton1_Click" /></ItemTemplate></asp:TemplateField>
                    </Columns>
                </asp:GridView>
            </asp:View>
            <asp:View ID="View2" runat="server">
                <asp:Label ID="Label1" runat="server" />
                <asp:Label ID="lblObs" runat="server" />
                <asp:Button ID="btnAutoriza" runat="server" OnClick="btnAutoriza_Click" Text="Autorizar" />
                <asp:Button ID="btnNegar" runat="server" OnClick="btnNegar_Click" Text="Negar" />
            </asp:View>
        </asp:MultiView>
    </form>
</body>
</html>
