<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Search_student.aspx.vb" Inherits="CALRIVEX.Search_student" MasterPageFile="~/sytanix_admin.master" Title="Search Student" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function addEventToControls() { }
function ConfirmDelete() { return confirm('Delete the selected students?'); }
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<asp:Button ID="advancesearch" runat="server" Text="Advanced Search" CausesValidation="false" />
<asp:Panel runat="server" DefaultButton="btnSearch"><table>
<tr><td>Student ID</td><td><asp:TextBox ID="txt_student_id" runat="server" /></td>
<td>Name</td><td><asp:TextBox ID="txtname" runat="server" /></td></tr>
<tr><td>Profession</td><td><asp:TextBox ID="txtprofession" runat="server" /></td>
<td>Company</td><td><asp:TextBox ID="txtCompany" runat="server" /></td></tr>
</table></asp:Panel>
<asp:Button ID="btnNew" runat="server" Text="New" CausesValidation="false" OnClientClick="location.href='Student.aspx';return false;" />
<asp:Button ID="btnSearch" runat="server" Text="Search" />
<asp:Button ID="btnReset" runat="server" Text="Reset" CausesValidation="false" />
</ContentTemplate></asp:UpdatePanel>
<asp:UpdatePanel ID="std_up1" runat="server"><ContentTemplate>
<asp:GridView ID="student_grid" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10" AllowSorting="true" DataKeyNames="Student_Mst_Id">
<Columns>
<asp:TemplateField><ItemTemplate><asp:CheckBox ID="chk_row" runat="server" /><asp:HiddenField ID="std_name" runat="server" Value='<%# Eval("Name") %>' /></ItemTemplate></asp:TemplateField>
<asp:HyperLinkField DataTextField="Name" HeaderText="Name" SortExpression="Name" DataNavigateUrlFields="Student_Mst_Id" DataNavigateUrlFormatString="Student.aspx?STUDENT_MST_ID={0}" />
<asp:BoundField DataField="Student_Id" HeaderText="Student ID" SortExpression="Student_Id" />
<asp:BoundField DataField="Company_Name" HeaderText="Company" SortExpression="Company_Name" />
<asp:BoundField DataField="Profession" HeaderText="Profession" SortExpression="Profession" />
<asp:BoundField DataField="Diploma_Name_1" HeaderText="Name on Diploma" SortExpression="Diploma_Name_1" />
<asp:BoundField DataField="Birth_Date" HeaderText="Birth Date" />
</Columns>
</asp:GridView>
<asp:Button ID="btndelete" runat="server" Text="Delete" OnClientClick="return ConfirmDelete();" />
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
