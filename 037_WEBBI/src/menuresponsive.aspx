<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="menuresponsive.aspx.cs" Inherits="WEBBI.menuresponsive" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>menuresponsive</title></head>
<body>
    <form id="form2" runat="server">

    </form>
</body>
</html>
