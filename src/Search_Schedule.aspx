<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Search_Schedule.aspx.vb" Inherits="CALRIVEX.Search_Schedule" MasterPageFile="~/sytanix_admin.master" Title="Search Schedule" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function DeleteRows() {
    if (confirm('Delete the ticked schedules?')) document.getElementById(pref_id + 'btnHidDelete').click();
    return false;
}
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="up1" runat="server"><ContentTemplate>
<asp:Button ID="advancesearch" runat="server" Text="Advance Search" CausesValidation="false" />
<asp:Panel runat="server" DefaultButton="btnCouSearch"><table>
<tr><td>School</td><td><asp:DropDownList ID="ddlschool" runat="server" AutoPostBack="true" /></td>
<td>Course</td><td><asp:DropDownList ID="ddlCourse" runat="server" /></td></tr>
<tr><td>City</td><td><asp:TextBox ID="txtCity" runat="server" /><input type="hidden" id="hidCityId" runat="server" /></td></tr>
<tr><td>Start Date</td><td><asp:TextBox ID="txtFrDate" runat="server" /><ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender1" runat="server" TargetControlID="txtFrDate" /><ajaxToolkit:CalendarExtender ID="Cal_Start" runat="server" TargetControlID="txtFrDate" Format="dd/MM/yyyy" /></td>
<td>End Date</td><td><asp:TextBox ID="txtToDate" runat="server" /><ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender2" runat="server" TargetControlID="txtToDate" /><ajaxToolkit:CalendarExtender ID="cal_End" runat="server" TargetControlID="txtToDate" Format="dd/MM/yyyy" /></td></tr>
</table></asp:Panel>
<asp:Button ID="btnNew" runat="server" Text="New" CausesValidation="false" />
<asp:Button ID="btnCouSearch" runat="server" Text="Search" />
<asp:Button ID="btnReset" runat="server" Text="Reset" CausesValidation="false" />
<asp:Button ID="btn_delete" runat="server" Text="Delete" OnClientClick="return DeleteRows();" />
<asp:Button ID="btnHidDelete" runat="server" Text="Delete" CssClass="hid" CausesValidation="false" />
<asp:GridView ID="gvCourse" runat="server" AutoGenerateColumns="false" DataKeyNames="Course_schedule_Id" AllowPaging="true" PageSize="5" AllowSorting="true">
<Columns>
<asp:TemplateField><ItemTemplate><asp:CheckBox ID="cust_grid_check" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Course" SortExpression="Course_Name"><ItemTemplate><asp:HyperLink ID="lnkSchedule" runat="server" NavigateUrl='<%# "Course_schedule.aspx?SchId=" & Eval("Course_schedule_Id") %>' Text='<%# Eval("Course_Name") %>' /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="SCHOOL_LOC" HeaderText="School" SortExpression="SCHOOL_LOC" />
<asp:BoundField DataField="START_DATE" HeaderText="Start Date" SortExpression="START_DATE" />
<asp:BoundField DataField="END_DATE" HeaderText="End Date" SortExpression="END_DATE" />
<asp:BoundField DataField="hour1" HeaderText="From" SortExpression="hour1" />
<asp:BoundField DataField="hour2" HeaderText="To" SortExpression="hour2" />
<asp:BoundField DataField="Duration" HeaderText="Duration" SortExpression="Duration" />
<asp:BoundField DataField="H_F_Day" HeaderText="Half/Full" SortExpression="H_F_Day" />
</Columns>
</asp:GridView>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
