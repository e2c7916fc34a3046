<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="StudentClietnt.aspx.vb" Inherits="CALRIVEX.StudentClietnt" MasterPageFile="~/sytanix_admin.master" Title="My Courses" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function fnPDF(id) { document.getElementById(pref_id + 'hidCoursePDF').value = id; document.getElementById(pref_id + 'HidBtnViewPDF').click(); return false; }
function fnPDFD(id) { window.open('Report_View.aspx?RepType=DCertificate&Id=' + id); return false; }
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<table>
<tr><td>Student ID</td><td><asp:Label ID="lblstudent_id" runat="server" /></td></tr>
<tr><td>Name</td><td><asp:Label ID="lblname" runat="server" /></td></tr>
<tr><td>Birth Date</td><td><asp:Label ID="lblDob" runat="server" /></td></tr>
</table>
</ContentTemplate></asp:UpdatePanel>
<asp:UpdatePanel ID="std_up1" runat="server"><Triggers><asp:PostBackTrigger ControlID="HidBtnViewPDF" /></Triggers><ContentTemplate>
<asp:GridView ID="gvCourse" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="Course_Name" HeaderText="Course" />
<asp:BoundField DataField="School_Loc" HeaderText="School" />
<asp:BoundField DataField="Start_Date" HeaderText="Start" />
<asp:BoundField DataField="End_Date" HeaderText="End" />
<asp:BoundField DataField="Venue_Name" HeaderText="Venue" />
<asp:BoundField DataField="Result" HeaderText="Result" />
<asp:TemplateField HeaderText="Certificate"><ItemTemplate>
<asp:HiddenField ID="hidCourse" runat="server" Value='<%# Eval("Course_Complete") %>' />
<asp:HiddenField ID="hidStuCourseID" runat="server" Value='<%# Eval("Student_Course_Id") %>' />
<asp:ImageButton ID="imgBtnPdf" runat="server" ImageUrl="~/IMAGES/pdf.gif" AlternateText="Certificate PDF" /></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
<asp:HiddenField ID="hidCoursePDF" runat="server" />
<asp:Button ID="HidBtnViewPDF" runat="server" Text="View PDF" CssClass="hid" />
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
