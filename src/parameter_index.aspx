<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="parameter_index.aspx.vb" Inherits="CALRIVEX.parameter_index" MasterPageFile="~/sytanix_admin.master" Title="Order" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function keep() {
    var l = document.getElementById(pref_id + 'list_old'), v = [];
    for (var i = 0; i < l.options.length; i++) v.push(l.options[i].value);
    document.getElementById(pref_id + 'HiddenField1').value = v.join(',');
    return true;
}
function mv(how) {
    var l = document.getElementById(pref_id + 'list_old'), i = l.selectedIndex, n = l.options.length;
    if (i < 0) return false;
    var o = l.options[i], to = how == 'top' ? 0 : how == 'up' ? i - 1 : how == 'down' ? i + 1 : n - 1;
    if (to < 0 || to >= n || to == i) return false;
    l.removeChild(o);
    l.insertBefore(o, to < n - 1 ? l.options[to] : null);
    o.selected = true;
    keep();
    return false;
}
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:HiddenField ID="HiddenField1" runat="server" />
<table>
<tr><td><asp:Label ID="lblVal" runat="server" /></td><td></td></tr>
<tr><td><asp:ListBox ID="list_old" runat="server" Rows="15" Width="300" /></td>
<td valign="top">
<asp:Button ID="Button1" runat="server" Text="Top" OnClientClick="return mv('top');" /><br />
<asp:Button ID="btn_left" runat="server" Text="Up" OnClientClick="return mv('up');" /><br />
<asp:Button ID="btn_right" runat="server" Text="Down" OnClientClick="return mv('down');" /><br />
<asp:Button ID="Button2" runat="server" Text="Bottom" OnClientClick="return mv('bottom');" />
</td></tr>
</table>
<asp:Button ID="btn_submit" runat="server" Text="Save" OnClientClick="return keep();" />
<asp:Button ID="btn_cancle" runat="server" Text="Cancel" />
<asp:Button ID="btn_back" runat="server" Text="Back" />
</asp:Content>
