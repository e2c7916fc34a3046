<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CourseCompletion.aspx.vb" Inherits="CALRIVEX.CourseCOmpletion" MasterPageFile="~/sytanix_admin.master" Title="Course Completion" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<table>
<tr><td>Location</td><td><asp:DropDownList ID="Ddl_loc" runat="server" AutoPostBack="true" /></td>
<td>Course</td><td><asp:DropDownList ID="cousr_drop" runat="server" /></td></tr>
<tr><td>Start Date</td><td><asp:TextBox ID="txtStartDate" runat="server" placeholder="dd/mm/yyyy" /><ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender1" runat="server" TargetControlID="txtStartDate" Mask="99/99/9999" MaskType="Date" /></td>
<td>End Date</td><td><asp:TextBox ID="txtEndDate" runat="server" placeholder="dd/mm/yyyy" /><ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender2" runat="server" TargetControlID="txtEndDate" Mask="99/99/9999" MaskType="Date" /></td></tr>
</table>
<asp:Button ID="btnSearch" runat="server" Text="Search" />
<asp:UpdatePanel ID="std_up1" runat="server"><ContentTemplate>
<asp:GridView ID="GvCourse" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateField HeaderText="Completed"><ItemTemplate><asp:CheckBox ID="chk_row" runat="server" />
<asp:HiddenField ID="hidChk" runat="server" Value='<%# Eval("Course_Complete") %>' />
<asp:HiddenField ID="hidCourseID" runat="server" Value='<%# Eval("Student_Course_Id") %>' /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="Student_Id" HeaderText="Student ID" />
<asp:BoundField DataField="Student_Name" HeaderText="Student" />
<asp:BoundField DataField="Course_Name" HeaderText="Course" />
<asp:BoundField DataField="Start_Date" HeaderText="Start" />
<asp:BoundField DataField="End_Date" HeaderText="End" />
<asp:BoundField DataField="Location_Name" HeaderText="Location" />
</Columns>
</asp:GridView>
<asp:Button ID="btnSubmit" runat="server" Text="Save" />
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
