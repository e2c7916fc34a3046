<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Course_schedule.aspx.vb" Inherits="CALRIVEX.Course_schedule" MasterPageFile="~/sytanix_admin.master" Title="Course Schedule" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function ValidForm() {
    if (document.getElementById(pref_id + 'ddl_sch').selectedIndex < 1) { cntrl = pref_id + 'ddl_sch'; ShowMsgBox('Select School'); return false; }
    if (document.getElementById(pref_id + 'ddlCourse').selectedIndex < 1) { cntrl = pref_id + 'ddlCourse'; ShowMsgBox('Select Course'); return false; }
    return true;
}
function DeleteSchedule() {
    if (document.getElementById(pref_id + 'hidScheduleId').value == '') { ShowMsgBox('Open a schedule first'); return false; }
    if (confirm('Delete this schedule?')) document.getElementById(pref_id + 'btnHidDelete').click();
    return false;
}
function addEventToControls() { }
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="UpdatePanel1"><ProgressTemplate>Loading...</ProgressTemplate></asp:UpdateProgress>
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<asp:Button ID="searchResult" runat="server" Text="Search Result" CausesValidation="false" />
<asp:Button ID="normalSearch" runat="server" Text="Search" CausesValidation="false" OnClientClick="location.href='Search_Schedule.aspx';return false;" />
<asp:Button ID="advancesearch" runat="server" Text="Advance Search" CausesValidation="false" OnClientClick="location.href='Search_Schedule.aspx';return false;" />
<asp:Panel runat="server" DefaultButton="btnSubmit"><table>
<tr><td>School</td><td><asp:DropDownList ID="ddl_sch" runat="server" AutoPostBack="true" /></td>
<td>Course</td><td><asp:DropDownList ID="ddlCourse" runat="server" AutoPostBack="true" /></td></tr>
<tr><td>Contact</td><td><asp:TextBox ID="txtContact" runat="server" /></td>
<td>Amount</td><td><asp:DropDownList ID="ddlCurr" runat="server" /> <asp:TextBox ID="txtAmt" runat="server" /></td></tr>
<tr><td>VAT</td><td><asp:TextBox ID="txtVat" runat="server" /> <asp:RadioButton ID="rdoVatY" runat="server" GroupName="hvat" Text="Yes" /><asp:RadioButton ID="rdoVatN" runat="server" GroupName="hvat" Text="No" /></td>
<td>From / To</td><td><asp:TextBox ID="txtFrDate" runat="server" /><ajaxToolkit:CalendarExtender ID="cal_st" runat="server" TargetControlID="txtFrDate" Format="dd/MM/yyyy" />
<asp:TextBox ID="txtToDate" runat="server" /><ajaxToolkit:CalendarExtender ID="Calend" runat="server" TargetControlID="txtToDate" Format="dd/MM/yyyy" /></td></tr>
<tr><td>Duration</td><td><asp:TextBox ID="txtDuration" runat="server" /> <asp:RadioButton ID="rdDay" runat="server" GroupName="hdur" Text="Day/s" /><asp:RadioButton ID="rdWeek" runat="server" GroupName="hdur" Text="Week/s" /><asp:RadioButton ID="rdMonth" runat="server" GroupName="hdur" Text="Month/s" /></td>
<td>Hours</td><td><asp:TextBox ID="txtHours" runat="server" /> <asp:RadioButton ID="rdHalf" runat="server" GroupName="hhf" Text="Half Day" /><asp:RadioButton ID="rdFull" runat="server" GroupName="hhf" Text="Full Day" />
<ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender1" runat="server" TargetControlID="txtHours" /></td></tr>
<tr><td>Venue</td><td><asp:TextBox ID="txtVenue" runat="server" /></td>
<td>Address</td><td><asp:TextBox ID="txtAddress" runat="server" /></td></tr>
<tr><td>City</td><td><asp:TextBox ID="txtCity" runat="server" /></td>
<td>State</td><td><asp:TextBox ID="txtState" runat="server" /></td></tr>
<tr><td>Country</td><td><asp:DropDownList ID="ddlCountry" runat="server" /></td></tr>
</table>
<asp:GridView ID="grvStudentCourse" runat="server" AutoGenerateColumns="false" DataKeyNames="Course_Schedule_Id">
<Columns>
<asp:TemplateField HeaderText="Start Date"><ItemTemplate><asp:TextBox ID="txtFrDate" runat="server" Text='<%# Eval("START_DATE") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="End Date"><ItemTemplate><asp:TextBox ID="txtToDate" runat="server" Text='<%# Eval("END_DATE") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Hours"><ItemTemplate><asp:TextBox ID="txtHours" runat="server" Text='<%# Eval("hour1") %>' />-<asp:TextBox ID="txtHourEnd" runat="server" Text='<%# Eval("hour2") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Duration"><ItemTemplate><asp:TextBox ID="txtDuration" runat="server" /><asp:RadioButton ID="rdDay" runat="server" GroupName="dur" Text="Day/s" /><asp:RadioButton ID="rdWeek" runat="server" GroupName="dur" Text="Week/s" /><asp:RadioButton ID="rdMonth" runat="server" GroupName="dur" Text="Month/s" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Day"><ItemTemplate><asp:RadioButton ID="rdHalf" runat="server" GroupName="hf" Text="Half" /><asp:RadioButton ID="rdFull" runat="server" GroupName="hf" Text="Full" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Remove"><ItemTemplate><asp:CheckBox ID="chkDelete" runat="server" /><asp:HiddenField ID="hid_rec_count" runat="server" Value='<%# Eval("Record_Modified_Count") %>' /></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
<asp:Button ID="btnAdd" runat="server" Text="Add Line" CausesValidation="false" />
<asp:Button ID="btn_del_level" runat="server" Text="Remove Lines" CausesValidation="false" /></asp:Panel>
<br />
<asp:Button ID="btnNew" runat="server" Text="New" CausesValidation="false" />
<asp:Button ID="btnSubmit" runat="server" Text="Save" OnClientClick="return ValidForm();" />
<asp:Button ID="btnReset" runat="server" Text="Reset" CausesValidation="false" />
<input type="button" value="Delete" onclick="return DeleteSchedule();" />
<input type="hidden" id="hidScheduleId" runat="server" />
<input type="hidden" id="hidRMC" runat="server" />
<asp:Button ID="btnHidDelete" runat="server" Text="Delete" CssClass="hid" CausesValidation="false" />
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
