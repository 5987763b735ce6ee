<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="WebRelatorio.aspx.cs" Inherits="WebConvenio.Adm.WebRelatorio" %>
<%@ Register Assembly="CrystalDecisions" Namespace="CrystalDecisions.Web" TagPrefix="CR" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>WebRelatorio</title></head>
<body>
    <form id="form1" runat="server">
        <CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
    </form>
</body>
</html>
