<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="User_Group.aspx.vb" Inherits="CALRIVEX.User_Group" MasterPageFile="~/sytanix_admin.master" Title="User Group" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function ValidForm() {
    if (document.getElementById(pref_id + 'txtGroupName').value.replace(/\s/g, '') == '') { cntrl = pref_id + 'txtGroupName'; ShowMsgBox('Enter Group Name'); return false; }
    return true;
}
function DeleteGroup() {
    if (confirm('Delete this group?')) document.getElementById(pref_id + 'btnHidDelete').click();
    return false;
}
function addEventToControls() { var t = document.getElementById(pref_id + 'txtDescription'); if (t) t.focus(); }
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="up1" runat="server"><ContentTemplate>
<table width="100%"><tr>
<td valign="top" width="25%"><telerik:RadTreeView ID="RadTreeView1" runat="server" /></td>
<td valign="top">
<table>
<tr><td>Group Name</td><td><asp:TextBox ID="txtGroupName" runat="server" MaxLength="50" /></td></tr>
<tr><td>Description</td><td><asp:TextBox ID="txtDescription" runat="server" MaxLength="200" /></td></tr>
</table>
<asp:GridView ID="gdUsers" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateField><ItemTemplate><asp:CheckBox ID="chkUserSelected" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="UserId" HeaderText="Id" Visible="false" />
<asp:BoundField DataField="UserName" HeaderText="Users" />
<asp:BoundField DataField="Selected" HeaderText="Selected" Visible="false" />
</Columns>
</asp:GridView>
<asp:GridView ID="gdOverride" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateField><ItemTemplate><asp:CheckBox ID="chkOverrideSelected" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="OverrideId" HeaderText="Id" Visible="false" />
<asp:BoundField DataField="OverrideName" HeaderText="Override" />
<asp:BoundField DataField="Selected" HeaderText="Selected" Visible="false" />
</Columns>
</asp:GridView>
<asp:Label ID="lblMessage" runat="server" />
<asp:Label ID="lblUserID" runat="server" CssClass="hid" />
<asp:HiddenField ID="hid_list_id" runat="server" Value="0" />
<asp:HiddenField ID="hidUserId" runat="server" Value="0" />
<asp:HiddenField ID="hidgdCountAss" runat="server" />
<asp:HiddenField ID="hidgdCountUs" runat="server" />
<asp:HiddenField ID="hfRmc" runat="server" Value="0" />
<asp:Button ID="btnNew" runat="server" Text="New" CausesValidation="false" />
<asp:Button ID="btnSubmit" runat="server" Text="Save" OnClientClick="return ValidForm();" />
<asp:Button ID="btnReset" runat="server" Text="Reset" CausesValidation="false" />
<asp:Button ID="btnDelete" runat="server" Text="Delete" OnClientClick="return DeleteGroup();" UseSubmitBehavior="false" />
<asp:Button ID="btnHidDelete" runat="server" Text="Delete" CssClass="hid" />
</td></tr></table>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
