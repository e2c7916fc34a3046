<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Course.aspx.vb" Inherits="CALRIVEX.Course" MasterPageFile="~/sytanix_admin.master" Title="Course" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function ValidForm() {
    if (document.getElementById(pref_id + 'ddl_Sch').selectedIndex < 1) { cntrl = pref_id + 'ddl_Sch'; ShowMsgBox('Select School'); return false; }
    if (document.getElementById(pref_id + 'txt_name').value.replace(/\s/g, '') == '') { cntrl = pref_id + 'txt_name'; ShowMsgBox('Enter Course Name'); return false; }
    return true;
}
function addEventToControls() { }
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="UpdatePanel1"><ProgressTemplate>Loading...</ProgressTemplate></asp:UpdateProgress>
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<table>
<tr><td>School</td><td><asp:DropDownList ID="ddl_Sch" runat="server" AutoPostBack="true" /></td></tr>
<tr><td>Course Name</td><td><asp:TextBox ID="txt_name" runat="server" MaxLength="100" /></td></tr>
<tr><td>Diploma</td><td><asp:TextBox ID="txt_diploma" runat="server" MaxLength="100" /></td></tr>
<tr><td>Diploma / Certificate</td><td><asp:RadioButton ID="rdDip" runat="server" GroupName="dip" Text="Diploma" Checked="true" /><asp:RadioButton ID="rdCer" runat="server" GroupName="dip" Text="Certificate" /></td></tr>
<tr><td>Schedule</td><td><asp:RadioButton ID="rdScY" runat="server" GroupName="sch" Text="Yes" Checked="true" /><asp:RadioButton ID="rdScN" runat="server" GroupName="sch" Text="No" /></td></tr>
<tr><td>Amount</td><td><asp:TextBox ID="txtAmt" runat="server" /> <asp:DropDownList ID="ddlCurr" runat="server" /></td></tr>
<tr><td>VAT</td><td><asp:TextBox ID="txtVat" runat="server" /> <asp:RadioButton ID="rdoVatY" runat="server" GroupName="vat" Text="Yes" /><asp:RadioButton ID="rdoVatN" runat="server" GroupName="vat" Text="No" Checked="true" /></td></tr>
</table>
<asp:HiddenField ID="hid_rec_mo_count" runat="server" Value="0" />
<asp:HiddenField ID="hidId" runat="server" Value="0" />
<asp:Button ID="Btn_New" runat="server" Text="New" CausesValidation="false" />
<asp:Button ID="btn_submit" runat="server" Text="Save" OnClientClick="return ValidForm();" />
<asp:Button ID="btn_reset" runat="server" Text="Reset" CausesValidation="false" />
<asp:Button ID="btn_delete" runat="server" Text="Delete" OnClick="btn_delete_Click" OnClientClick="return confirm('Delete the ticked courses?');" />
<asp:GridView ID="grid_course" runat="server" AutoGenerateColumns="false" DataKeyNames="Course_Mst_Id" AllowSorting="true" OnSorting="grid_course_Sorting">
<Columns>
<asp:TemplateField><ItemTemplate><asp:CheckBox ID="chk_row" runat="server" /><asp:HiddenField ID="hid_loc_id" runat="server" Value='<%# Eval("Location_Mst_Id") %>' /><asp:HiddenField ID="HiddenField1" runat="server" Value='<%# Eval("Course_Name") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Course" SortExpression="Course_Name"><ItemTemplate><asp:LinkButton ID="lnkCourse" runat="server" OnClick="grid_code_link_Click" Text='<%# Eval("Course_Name") %>' CausesValidation="false" /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="Diploma" HeaderText="Diploma" SortExpression="Diploma" />
<asp:BoundField DataField="Amount" HeaderText="Amount" SortExpression="Amount" />
<asp:BoundField DataField="CURRENCY_SYMBOL" HeaderText="Currency" SortExpression="CURRENCY_SYMBOL" />
<asp:BoundField DataField="VAT" HeaderText="VAT" SortExpression="VAT" />
<asp:BoundField DataField="SCHOOL_LOC" HeaderText="School" SortExpression="SCHOOL_LOC" />
</Columns>
</asp:GridView>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
