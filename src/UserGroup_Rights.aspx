<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="UserGroup_Rights.aspx.vb" Inherits="CALRIVEX.UserGroup_Rights" MasterPageFile="~/sytanix_admin.master" Title="User Group Rights" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function selAllRow(r) { for (var i = 1; i < arguments.length; i++) arguments[i].checked = r.checked; }
function selAllCol(c) { for (var i = 1; i < arguments.length; i++) arguments[i].checked = c.checked; }
function ValidLoad() {
    var d = ['ddlModule', 'ddlType', 'ddlGroup'];
    for (var i = 0; i < d.length; i++) if (document.getElementById(pref_id + d[i]).selectedIndex == 0) { cntrl = pref_id + d[i]; ShowMsgBox('Select Module, Screen Type and Group'); return false; }
    return true;
}
function BuildPattern() {
    var p = [];
    for (var n = 1; document.getElementById(pref_id + 'hidScreen' + n); n++) {
        var s = [document.getElementById(pref_id + 'hidScreen' + n).value];
        for (var a = 1; a <= 4; a++) { var c = document.getElementById(pref_id + 'chk_' + n + '_' + a); s.push(c && c.checked ? 1 : 0); }
        p.push(s.join(','));
    }
    document.getElementById(pref_id + 'hidActionPattern').value = p.join('@');
    return true;
}
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="up1" runat="server"><ContentTemplate>
<table>
<tr><td>Module</td><td><asp:DropDownList ID="ddlModule" runat="server" /></td>
<td>Screen Type</td><td><asp:DropDownList ID="ddlType" runat="server" /></td>
<td>Group</td><td><asp:DropDownList ID="ddlGroup" runat="server" /></td>
<td><asp:Button ID="btnLoadScreen" runat="server" Text="Load" OnClientClick="return ValidLoad();" /></td></tr>
</table>
<asp:PlaceHolder ID="PlaceHolder1" runat="server"><asp:Table ID="tbUserRight" runat="server" /></asp:PlaceHolder>
<asp:Label ID="lblMessage" runat="server" />
<asp:HiddenField ID="hid1" runat="server" />
<asp:HiddenField ID="hid2" runat="server" />
<asp:HiddenField ID="hid3" runat="server" />
<asp:HiddenField ID="hidfilter1" runat="server" />
<asp:HiddenField ID="hidfilter2" runat="server" />
<asp:HiddenField ID="hidfilter3" runat="server" />
<input type="hidden" id="hidGridCount" runat="server" />
<input type="hidden" id="hidActionPattern" runat="server" />
<asp:Button ID="btnNew" runat="server" Text="New" />
<asp:Button ID="btnSubmit" runat="server" Text="Save" OnClientClick="return BuildPattern();" />
<asp:Button ID="btnReset" runat="server" Text="Reset" />
<asp:Button ID="btnHidDelete" runat="server" Text="Delete" CssClass="hid" />
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
