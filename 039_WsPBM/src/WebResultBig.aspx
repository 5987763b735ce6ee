<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebResultBig.aspx.cs" Inherits="WsPBM.WebResultBig" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>WebResultBig</title></head>
<body>
    <form id="form1" runat="server">

    </form>
</body>
</html>
