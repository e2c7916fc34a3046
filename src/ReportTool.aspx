<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ReportTool.aspx.vb" Inherits="CALRIVEX._Default" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Report Tool</title></head>
<body>
<form id="form1" runat="server">
<h3>Report Tool</h3>
</form>
</body>
</html>
