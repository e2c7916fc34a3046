<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Student_Status.aspx.vb" Inherits="CALRIVEX.Student_Status" MasterPageFile="~/sytanix_admin.master" Title="Student Status" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function addEventToControls() { }
function fnPDF(id) { window.open('Report_View.aspx?RepType=Certificate&Id=' + id); return false; }
function fnPDFD(id) { window.open('Report_View.aspx?RepType=DCertificate&Id=' + id); return false; }
function fnPDFINV(id) { window.open('Report_View.aspx?RepType=Inv&Id=' + id); return false; }
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="up1" runat="server"><Triggers><asp:PostBackTrigger ControlID="btn_Export" /></Triggers><ContentTemplate>
<table>
<tr><td>School</td><td><asp:DropDownList ID="ddl_school" runat="server" AutoPostBack="true" /></td>
<td>Course</td><td><asp:DropDownList ID="ddlCourse" runat="server" /></td></tr>
<tr><td>Enrolled From</td><td><asp:TextBox ID="txtFrmDate" runat="server" placeholder="dd/mm/yyyy" /><ajaxToolkit:CalendarExtender ID="CalendarExtender1" runat="server" TargetControlID="txtFrmDate" Format="dd/MM/yyyy" /></td>
<td>Enrolled To</td><td><asp:TextBox ID="txtToDate" runat="server" placeholder="dd/mm/yyyy" /><ajaxToolkit:CalendarExtender ID="cal_End" runat="server" TargetControlID="txtToDate" Format="dd/MM/yyyy" /></td></tr>
<tr><td>Course Start From</td><td><asp:TextBox ID="txtFrDate" runat="server" placeholder="dd/mm/yyyy" /><ajaxToolkit:CalendarExtender ID="Cal_Start" runat="server" TargetControlID="txtFrDate" Format="dd/MM/yyyy" /></td>
<td>Student Name</td><td><asp:TextBox ID="txtName" runat="server" /><ajaxToolkit:AutoCompleteExtender ID="AutoCompleteExtender1" runat="server" TargetControlID="txtName" ServicePath="Auto_Fill_Search.asmx" ServiceMethod="SearchStudents" MinimumPrefixLength="2" /></td></tr>
<tr><td>Student ID</td><td><asp:TextBox ID="txtStuID" runat="server" /></td>
<td></td><td><asp:Button ID="btnLoad" runat="server" Text="Search" /> <asp:Button ID="btnReset" runat="server" Text="Reset" CausesValidation="false" /></td></tr>
</table>
<asp:GridView ID="gvStu_Status" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="20" AllowSorting="true" DataKeyNames="Student_Course_Id">
<Columns>
<asp:BoundField DataField="Student_Id" HeaderText="Student ID" SortExpression="Student_Id" />
<asp:BoundField DataField="Name" HeaderText="Name" SortExpression="Name" />
<asp:BoundField DataField="School_Loc" HeaderText="School" SortExpression="School_Loc" />
<asp:BoundField DataField="Course_Name" HeaderText="Course" SortExpression="Course_Name" />
<asp:BoundField DataField="Start_Date" HeaderText="Start" />
<asp:BoundField DataField="Enrolled_Date" HeaderText="Enrolled" />
<asp:TemplateField HeaderText="Result"><ItemTemplate><asp:RadioButton ID="chkP" runat="server" GroupName="res" Text="Pass" /><asp:RadioButton ID="chkF" runat="server" GroupName="res" Text="Fail" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Active"><ItemTemplate><asp:RadioButton ID="chkY" runat="server" GroupName="act" Text="Y" /><asp:RadioButton ID="chkN" runat="server" GroupName="act" Text="N" /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="Total_Amt" HeaderText="Amount" />
<asp:TemplateField HeaderText="Paid"><ItemTemplate><asp:TextBox ID="txtPaidAmt" runat="server" Text='<%# Eval("Paid_Amt") %>' Width="60" />
<asp:HiddenField ID="hidCouseStuID" runat="server" Value='<%# Eval("Student_Course_Id") %>' />
<asp:HiddenField ID="hidSchool" runat="server" Value='<%# Eval("Sch_Id") %>' />
<asp:HiddenField ID="hid_sch" runat="server" Value='<%# Eval("Sch_Id") %>' />
<asp:HiddenField ID="hid_rec_count" runat="server" Value='<%# Eval("Record_Modified_Count") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Documents"><ItemTemplate>
<asp:ImageButton ID="imgBtnCertPdf" runat="server" ImageUrl="~/IMAGES/pdf.gif" AlternateText="Certificate" ToolTip="Certificate" />
<asp:ImageButton ID="imgBtnInvPdf" runat="server" ImageUrl="~/IMAGES/pdf.gif" AlternateText="Invoice" ToolTip="Invoice" />
<asp:ImageButton ID="imgBtnInvPdfC" runat="server" ImageUrl="~/IMAGES/pdf.gif" AlternateText="Credit Note" ToolTip="Credit Note" /></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
<asp:Button ID="btn_Save" runat="server" Text="Save" />
<asp:Button ID="btn_Export" runat="server" Text="Export" />
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
