<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="MiscNoType.aspx.vb" Inherits="CALRIVEX.MiscNoType" MasterPageFile="~/sytanix_admin.master" Title="Misc. No. Type" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function ValidForm() {
    if (document.getElementById(pref_id + 'TextBox1').value.replace(/\s/g, '') == '') { cntrl = pref_id + 'TextBox1'; ShowMsgBox('Enter Misc. No. Type'); return false; }
    return true;
}
function closeMessage() { var p = document.getElementById(pref_id + 'ModalPanel'); if (p) p.style.display = 'none'; }
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="up1" runat="server"><ContentTemplate>
<asp:HiddenField ID="hid_micy_type_id" runat="server" />
<asp:HiddenField ID="hidmiscid" runat="server" Value="0" />
<table width="100%"><tr>
<td valign="top" width="25%"><telerik:RadTreeView ID="mics_type_tree" runat="server" /></td>
<td valign="top">
<table>
<tr><td>Type</td><td><asp:DropDownList ID="ddl_Mics_type" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddl_Mics_type_SelectedIndexChanged" /></td></tr>
<tr><td>Misc. No. Type</td><td><asp:TextBox ID="TextBox1" runat="server" MaxLength="50" /> <asp:CheckBox ID="chkPrefix" runat="server" Text="Prefix" /></td></tr>
<tr><td>Issuing Authority</td><td><asp:TextBox ID="txt_issu_auth" runat="server" MaxLength="100" /> <asp:Button ID="btnLoad" runat="server" Text="Load" /></td></tr>
</table>
<asp:GridView ID="mics_grid" runat="server" AutoGenerateColumns="false" DataKeyNames="SCREEN_ID">
<Columns>
<asp:BoundField DataField="SCREEN_NAME" HeaderText="Screen" />
<asp:TemplateField HeaderText="Display"><ItemTemplate><asp:CheckBox ID="grid_display_check" runat="server" /><asp:HiddenField ID="hid_modify_count" runat="server" Value="0" /><asp:HiddenField ID="Hid_insert_status" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Required"><ItemTemplate><asp:CheckBox ID="grid_required_check" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Expiry Date"><ItemTemplate><asp:CheckBox ID="chk_exp_date" runat="server" /></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
<asp:Button ID="btn_new" runat="server" Text="New" />
<asp:Button ID="btn_submit" runat="server" Text="Save" OnClientClick="return ValidForm();" />
<asp:Button ID="btn_reset" runat="server" Text="Reset" />
<asp:Button ID="btn_delete" runat="server" Text="Delete" OnClientClick="return confirm('Delete this type?');" />
<asp:Button ID="btnModel1" runat="server" Text="Help" />
<asp:Panel ID="ModalPanel" runat="server">Tick Display for each screen that shows this number, Required where it must be entered, Expiry Date where it expires.
<asp:Button ID="btnCan" runat="server" Text="Close" /></asp:Panel>
<ajaxToolkit:ModalPopupExtender ID="mpe" runat="server" TargetControlID="btnModel1" PopupControlID="ModalPanel" CancelControlID="btnCan" />
</td></tr></table>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
