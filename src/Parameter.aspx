<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Parameter.aspx.vb" Inherits="CALRIVEX.Parameter" MasterPageFile="~/sytanix_admin.master" Title="Parameter" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function hid_div() { var p = document.getElementById(pref_id + 'Panel1'); if (p) p.style.display = sho_hid ? 'block' : 'none'; }
function closeMessage() { }
function DeleteRows() {
    if (confirm('Remove the checked rows?')) document.getElementById(pref_id + 'btn_reldelete').click();
    return false;
}
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="up_pararmeter" runat="server"><ContentTemplate>
<asp:HiddenField ID="hid_ddl_select" runat="server" />
<asp:HiddenField ID="hid_global" runat="server" />
<asp:HiddenField ID="hid_edit" runat="server" />
<table width="100%"><tr>
<td valign="top" width="25%"><telerik:RadTreeView ID="Par_tree" runat="server" /></td>
<td valign="top">
<asp:DropDownList ID="ddl_parameter_type" runat="server" AutoPostBack="true" />
<asp:Button ID="btn_load" runat="server" Text="Load" />
<asp:Label ID="lb_group" runat="server" Text="Group" /> <asp:DropDownList ID="ddl_groupe" runat="server" /> <asp:Button ID="btn_load1" runat="server" Text="Load" />
<asp:Panel ID="Panel1" runat="server">
<asp:Label ID="lb_message" runat="server" Text="&nbsp;" />
<asp:GridView ID="grid_parameter" runat="server" AutoGenerateColumns="false" DataKeyNames="Lookup_Value_Id">
<Columns>
<asp:TemplateField><ItemTemplate><asp:CheckBox ID="chk_par_item" runat="server" /><asp:HiddenField ID="hid_edit_status" runat="server" /><asp:HiddenField ID="hid_record_count" runat="server" Value='<%# Eval("Record_Modified_Count") %>' /><asp:HiddenField ID="hid_loc_id" runat="server" Value='<%# Eval("Location_Mst_Id") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Code"><ItemTemplate><asp:TextBox ID="txt_grid_code" runat="server" Text='<%# Eval("Lookup_Name_Code") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Name"><ItemTemplate><asp:TextBox ID="txt_grid_name" runat="server" Text='<%# Eval("Lookup_Value_Name") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="UK Spelling"><ItemTemplate><asp:TextBox ID="txt_grid_uk_name" runat="server" Text='<%# Eval("Lookup_UK_Spelling") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Short Name"><ItemTemplate><asp:TextBox ID="txt_grid_short_name" runat="server" Text='<%# Eval("Lookup_Short_Name") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Inactive"><ItemTemplate><asp:CheckBox ID="chkStatus" runat="server" /></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
<asp:Button ID="btn_add" runat="server" Text="Add Row" />
<asp:Button ID="btn_delete" runat="server" Text="Remove Rows" OnClientClick="return DeleteRows();" />
<asp:Button ID="btn_reldelete" runat="server" Text="Remove" CssClass="hid" />
</asp:Panel>
<asp:Button ID="btn_submit" runat="server" Text="Save" />
<asp:Button ID="btn_reset" runat="server" Text="Reset" />
<asp:Button ID="btn_undo" runat="server" Text="Undo" OnClientClick="document.forms[0].reset(); return false;" />
<asp:Button ID="btn_index" runat="server" Text="Order" />
</td></tr></table>
<script type="text/javascript">if (window.sho_hid) hid_div();</script>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
