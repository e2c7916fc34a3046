<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="User.aspx.vb" Inherits="CALRIVEX.User" MasterPageFile="~/sytanix_admin.master" Title="User" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function el(id) { return document.getElementById(pref_id + id); }
function CheckFields(pwd) {
    if (el('txtLoginName').value.replace(/\s/g, '') == '') { cntrl = pref_id + 'txtLoginName'; ShowMsgBox('Enter Login Name'); return false; }
    if (pwd && el('txtPassword').value == '') { cntrl = pref_id + 'txtPassword'; ShowMsgBox('Enter Password'); return false; }
    if (el('ddlStatus').selectedIndex == 0) { cntrl = pref_id + 'ddlStatus'; ShowMsgBox('Select Status'); return false; }
    syncSchools();
    if (el('hidSchoolIndex').value == '') { ShowMsgBox('Select School'); return false; }
    if (el('txtPassword').value != '') el('hidPassword').value = el('txtPassword').value;
    return true;
}
function ValidForm() { return CheckFields(true) && CheckCode(); }
function ValidForm_S() { return CheckFields(false); }
function CheckCode() {
    var r = User.fnCheckCode('', '<%= Session("LocationId") %>', el('txtLoginName').value);
    if (r.value > 0) { cntrl = pref_id + 'txtLoginName'; ShowMsgBox('User Already Exist'); return false; }
    return true;
}
function schoolBoxes() { var s = el('ddlMultipleSchool').getElementsByTagName('span'), r = []; for (var i = 0; i < s.length; i++) if (s[i].getAttribute('sid') != null) r.push(s[i]); return r; }
function syncSchools() {
    var s = schoolBoxes(), ids = '', names = '';
    for (var i = 0; i < s.length; i++) if (s[i].getElementsByTagName('input')[0].checked) { ids += s[i].getAttribute('sid') + ','; names += s[i].getElementsByTagName('label')[0].innerHTML + ','; }
    el('hidSchoolIndex').value = ids; el('hidSchoolNameIndex').value = names;
    el('hfSch').value = el('ddlMultipleSchool_Input').value = names.replace(/,$/, '').replace(/,/g, ', ');
}
function addEventToControls() { window.addEventListener('load', function () { var s = schoolBoxes(); for (var i = 0; i < s.length; i++) s[i].onclick = syncSchools; }); }
function ResetPassword() { el('txtPassword').disabled = false; el('txtPassword').value = ''; el('txtPassword').focus(); return false; }
function DeleteUser() { if (confirm('Delete this user?')) el('btnHidDelete').click(); return false; }
addEventToControls();
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="up1" runat="server"><ContentTemplate>
<table width="100%"><tr>
<td valign="top" width="25%"><telerik:RadTreeView ID="RadTreeView1" runat="server" /></td>
<td valign="top">
<table id="tbluserDtl" runat="server">
<tr><td>Login Name</td><td><asp:TextBox ID="txtLoginName" runat="server" MaxLength="50" /></td></tr>
<tr><td>Password</td><td><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" />
<asp:LinkButton ID="lnkReset" runat="server" Text="Reset Password" Visible="false" OnClientClick="return ResetPassword();" /></td></tr>
<tr><td>Status</td><td><asp:DropDownList ID="ddlStatus" runat="server" /></td></tr>
<tr><td>Default Page</td><td><asp:DropDownList ID="ddlDefaultPage" runat="server" /></td></tr>
<tr id="tr_tab" runat="server"><td>Default Tab</td><td><asp:DropDownList ID="ddlDefaultTab" runat="server" /></td></tr>
<tr><td>Schools</td><td>
<telerik:RadComboBox ID="ddlMultipleSchool" runat="server"><ItemTemplate><asp:CheckBox ID="chk2" runat="server" Text='<%# Container.Text %>' sid='<%# Container.Value %>' /></ItemTemplate></telerik:RadComboBox>
<asp:DropDownList ID="ddl_sch" runat="server" CssClass="hid" /></td></tr>
<tr><td>Employee</td><td><asp:DropDownList ID="drop_emp" runat="server"><asp:ListItem Value="0">---Select---</asp:ListItem></asp:DropDownList></td></tr>
</table>
<table id="tbluserDtls" runat="server"><tr><td>Groups
<asp:GridView ID="gvGroup" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateField><ItemTemplate><asp:CheckBox ID="chkGroupSelected" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="USER_ROLE_ID" HeaderText="Id" />
<asp:BoundField DataField="USER_ROLE_NAME" HeaderText="Group" />
<asp:BoundField DataField="SELECTED" HeaderText="Selected" />
</Columns>
</asp:GridView>
<asp:GridView ID="gvDepartment" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateField HeaderText="Select"><ItemTemplate><asp:CheckBox ID="chkDeptSelected" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="DEPARTMENT_ID" HeaderStyle-CssClass="hid" ItemStyle-CssClass="hid" />
<asp:BoundField DataField="DEPARTMENT_NAME" HeaderText="Department" />
<asp:TemplateField HeaderText="Default"><ItemTemplate><asp:CheckBox ID="chkDeptDefault" runat="server" /><asp:HiddenField ID="hfRmc" runat="server" Value='<%# Eval("RMC") %>' /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="SELECTED" HeaderStyle-CssClass="hid" ItemStyle-CssClass="hid" />
<asp:BoundField DataField="DEFAULT_FLAG" HeaderStyle-CssClass="hid" ItemStyle-CssClass="hid" />
</Columns>
</asp:GridView>
</td></tr></table>
<asp:Label ID="lblMessage" runat="server" />
<asp:Label ID="lblUserID" runat="server" CssClass="hid" />
<input type="hidden" id="hidgdCountUgroup" runat="server" />
<input type="hidden" id="hidgdCountComp" runat="server" />
<input type="hidden" id="hidgdCountDept" runat="server" />
<input type="hidden" id="hidUserId" runat="server" value="0" />
<input type="hidden" id="hfRmc" runat="server" value="0" />
<input type="hidden" id="hidGrpId" runat="server" />
<input type="hidden" id="Hidden1" runat="server" />
<asp:HiddenField ID="hid_list_id" runat="server" Value="0" />
<asp:HiddenField ID="hidPassword" runat="server" />
<asp:HiddenField ID="hidSchoolIndex" runat="server" />
<asp:HiddenField ID="hidSchoolNameIndex" runat="server" />
<asp:HiddenField ID="hfSch" runat="server" />
<asp:Button ID="btnNew" runat="server" Text="New" />
<asp:Button ID="btnSubmit" runat="server" Text="Save" />
<asp:Button ID="btnReset" runat="server" Text="Reset" />
<asp:Button ID="btnDelete" runat="server" Text="Delete" OnClientClick="return DeleteUser();" UseSubmitBehavior="false" />
<asp:Button ID="btnHidDelete" runat="server" Text="Delete" CssClass="hid" />
</td></tr></table>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
