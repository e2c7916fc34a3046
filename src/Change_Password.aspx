<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Change_Password.aspx.vb" Inherits="CALRIVEX.Change_Password" MasterPageFile="~/sytanix_admin.master" Title="Change Password" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function ValidForm() {
    var f = ['txtUName', 'txtOld', 'txtNew'];
    for (var i = 0; i < f.length; i++) if (document.getElementById(pref_id + f[i]).value == '') { cntrl = pref_id + f[i]; ShowMsgBox('Enter all fields'); return false; }
    if (document.getElementById(pref_id + 'txtNew').value != document.getElementById(pref_id + 'txtConfirm').value) { cntrl = pref_id + 'txtConfirm'; ShowMsgBox('New and confirm passwords differ'); return false; }
    return true;
}
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="up1" runat="server"><ContentTemplate>
<table>
<tr><td>User Name</td><td><asp:TextBox ID="txtUName" runat="server" /></td></tr>
<tr><td>Old Password</td><td><asp:TextBox ID="txtOld" runat="server" TextMode="Password" /></td></tr>
<tr><td>New Password</td><td><asp:TextBox ID="txtNew" runat="server" TextMode="Password" /></td></tr>
<tr><td>Confirm Password</td><td><asp:TextBox ID="txtConfirm" runat="server" TextMode="Password" /></td></tr>
<tr><td></td><td><asp:Button ID="btn_submit" runat="server" Text="Submit" OnClientClick="return ValidForm();" />
<asp:Button ID="btnReset" runat="server" Text="Reset" CausesValidation="false" /></td></tr>
</table>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
