<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Login.aspx.vb" Inherits="CALRIVEX.Login" %>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title>Login</title></head>
<body>
<form id="form1" runat="server">
<table>
<tr><td>User Name</td><td><asp:TextBox ID="txtUserName" runat="server" /></td></tr>
<tr><td>Password</td><td><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></td></tr>
<tr><td colspan="2">
<div id="divInvalid" runat="server" visible="false">Invalid user name or password.</div>
<div id="divInactive" runat="server" visible="false">This user is inactive.</div>
</td></tr>
<tr><td></td><td><asp:Button ID="btnLogin" runat="server" Text="Login" /></td></tr>
</table>
</form>
</body>
</html>
