<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Report_View.aspx.vb" Inherits="CALRIVEX.Report_View" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Report</title></head>
<body>
<form id="form1" runat="server">
<asp:Label ID="Label1" runat="server" />
<dd:WebReportViewer ID="RepViewer" runat="server" />
</form>
</body>
</html>
