<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="LoginClient.aspx.vb" Inherits="CALRIVEX.LoginClient" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Student Login</title></head>
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<table>
<tr><td>User Name</td><td><asp:TextBox ID="txtUserName" runat="server" /></td></tr>
<tr><td>Birth Date</td><td><asp:TextBox ID="txtBirthDate1" runat="server" placeholder="dd/mm/yyyy" /><ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender1" runat="server" TargetControlID="txtBirthDate1" Mask="99/99/9999" MaskType="Date" /></td></tr>
<tr><td colspan="2">or</td></tr>
<tr><td>First Name</td><td><asp:TextBox ID="txtfirstName" runat="server" /></td></tr>
<tr><td>Last Name</td><td><asp:TextBox ID="txtLastName" runat="server" /></td></tr>
<tr><td>Birth Date</td><td><asp:TextBox ID="txtBirthDate2" runat="server" placeholder="dd/mm/yyyy" /><ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender2" runat="server" TargetControlID="txtBirthDate2" Mask="99/99/9999" MaskType="Date" /></td></tr>
<tr><td colspan="2">
<div id="divInvalid" runat="server" visible="false">Invalid user name, name or birth date.</div>
<div id="divInactive" runat="server" visible="false">This student is inactive.</div>
</td></tr>
<tr><td></td><td><asp:Button ID="btnLogin" runat="server" Text="Login" /></td></tr>
</table>
</form>
</body>
</html>
