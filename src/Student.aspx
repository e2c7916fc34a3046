<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Student.aspx.vb" Inherits="CALRIVEX.Student" MasterPageFile="~/sytanix_admin.master" Title="Student" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function addEventToControls() { }
function ValidForm() {
    var f = [['txtfName', 'Enter First Name'], ['txtlName', 'Enter Last Name']];
    for (var i = 0; i < f.length; i++)
        if (document.getElementById(pref_id + f[i][0]).value.replace(/\s/g, '') == '') { cntrl = pref_id + f[i][0]; ShowMsgBox(f[i][1]); return false; }
    return true;
}
function DeleteStudent() {
    if (confirm('Delete this student?')) document.getElementById(pref_id + 'btnDelete').click();
    return false;
}
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
<asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="upd1"><ProgressTemplate>Please wait...</ProgressTemplate></asp:UpdateProgress>
<asp:UpdatePanel ID="upd1" runat="server"><ContentTemplate>
<asp:Button ID="searchResult" runat="server" Text="Search Result" CausesValidation="false" />
<asp:Button ID="normalSearch" runat="server" Text="Search" CausesValidation="false" OnClientClick="location.href='Search_student.aspx';return false;" />
<asp:Button ID="advancesearch" runat="server" Text="Advanced Search" CausesValidation="false" />
<telerik:RadTabStrip ID="Student_tab" runat="server" MultiPageID="RadMultiPage1">
<Tabs>
<telerik:RadTab Text="Details" PageViewID="Details" />
<telerik:RadTab Text="Address" PageViewID="Address" />
<telerik:RadTab Text="Misc Numbers" PageViewID="Misc" />
<telerik:RadTab Text="Courses" PageViewID="Course" />
</Tabs>
</telerik:RadTabStrip>
<asp:Panel runat="server" DefaultButton="btnSubmit">
<telerik:RadMultiPage ID="RadMultiPage1" runat="server">
<telerik:RadPageView ID="Details" runat="server">
<table>
<tr><td>Student ID</td><td><asp:TextBox ID="txtStudentId" runat="server" /></td></tr>
<tr><td>Prefix</td><td><asp:DropDownList ID="cboPrefix" runat="server" /></td></tr>
<tr><td>First Name</td><td><asp:TextBox ID="txtfName" runat="server" MaxLength="50" /></td></tr>
<tr><td>Maiden Name</td><td><asp:TextBox ID="txtmName" runat="server" MaxLength="50" /></td></tr>
<tr><td>Last Name</td><td><asp:TextBox ID="txtlName" runat="server" MaxLength="50" /></td></tr>
<tr><td>Sex</td><td><asp:RadioButton ID="ra_Male" runat="server" GroupName="sex" Text="Male" /><asp:RadioButton ID="ra_female" runat="server" GroupName="sex" Text="Female" /></td></tr>
<tr><td>Birth Date</td><td><asp:TextBox ID="txtBirthDate" runat="server" placeholder="dd/mm/yyyy" /><ajaxToolkit:CalendarExtender ID="cal_birth" runat="server" TargetControlID="txtBirthDate" Format="dd/MM/yyyy" /></td></tr>
<tr><td>Language</td><td><asp:TextBox ID="txtLanguage" runat="server" /></td></tr>
<tr><td>Company</td><td><asp:TextBox ID="txtCompany" runat="server" /><asp:HiddenField ID="hidComp" runat="server" /></td></tr>
<tr><td>VAT</td><td><asp:TextBox ID="txtVat" runat="server" /> <asp:HyperLink ID="hplVat" runat="server" Text="Check VAT" NavigateUrl="https://ec.europa.eu/taxation_customs/vies/" Target="_blank" /></td></tr>
<tr><td>Profession Title</td><td><asp:TextBox ID="txtProf" runat="server" /></td></tr>
<tr><td>Profession</td><td><asp:TextBox ID="txtProfession" runat="server" /></td></tr>
<tr><td>Name on Diploma 1</td><td><asp:TextBox ID="txtNameDip1" runat="server" /></td></tr>
<tr><td>Name on Diploma 2</td><td><asp:TextBox ID="txtNameDip2" runat="server" /></td></tr>
<tr><td>Photo</td><td><telerik:RadBinaryImage ID="Thumbnail" runat="server" Width="120" Height="100" AlternateText="Photo" />
<telerik:RadAsyncUpload ID="AsyncUpload1" runat="server" />
<asp:UpdatePanel ID="UpdatePanel2" runat="server"><ContentTemplate>
<asp:Panel ID="Panel1" runat="server" />
<ajaxToolkit:AsyncFileUpload ID="AsyncFileUpload1" runat="server" CssClass="hid" />
<asp:Button ID="Button2" runat="server" Text="Show" CssClass="hid" />
</ContentTemplate></asp:UpdatePanel></td></tr>
<tr><td colspan="2"><asp:Label ID="lblHistory" runat="server" Text="Company History" />
<asp:GridView ID="gvCompHistory" runat="server" /></td></tr>
<tr><td>Comments</td><td><asp:TextBox ID="txtGenComments" runat="server" TextMode="MultiLine" /></td></tr>
</table>
</telerik:RadPageView>
<telerik:RadPageView ID="Address" runat="server">
<table>
<tr><th colspan="2">Home Address</th><th colspan="2">Correspondence Address</th></tr>
<tr><td>Address</td><td><asp:TextBox ID="txtAdd1" runat="server" /><br /><asp:TextBox ID="txtAdd2" runat="server" /><br /><asp:TextBox ID="txtAdd3" runat="server" /></td>
<td>Address</td><td><asp:TextBox ID="txtC_Add1" runat="server" /><br /><asp:TextBox ID="txtC_Add2" runat="server" /><br /><asp:TextBox ID="txtC_Add3" runat="server" /></td></tr>
<tr><td>Zip Code</td><td><asp:TextBox ID="txtPin" runat="server" /></td><td>Zip Code</td><td><asp:TextBox ID="txtC_zip" runat="server" /></td></tr>
<tr><td>City</td><td><asp:TextBox ID="txt_city" runat="server" /></td><td>City</td><td><asp:TextBox ID="txtC_city" runat="server" /></td></tr>
<tr><td>State</td><td><asp:TextBox ID="txtState" runat="server" /></td><td>State</td><td><asp:TextBox ID="txtC_state" runat="server" /></td></tr>
<tr><td>Country</td><td><asp:DropDownList ID="cboCountry" runat="server" AutoPostBack="true" /></td><td>Country</td><td><asp:DropDownList ID="ddlC_country" runat="server" AutoPostBack="true" /></td></tr>
<tr><td>Telephone 1</td><td><asp:TextBox ID="tCouCode" runat="server" Width="40" />-<asp:TextBox ID="tArCode" runat="server" Width="40" />-<asp:TextBox ID="txtTel1" runat="server" /></td>
<td>Telephone 1</td><td><asp:TextBox ID="txtC_cntryCode1" runat="server" Width="40" />-<asp:TextBox ID="txtC_Ar_code1" runat="server" Width="40" />-<asp:TextBox ID="txtC_tel1" runat="server" /></td></tr>
<tr><td>Telephone 2</td><td><asp:TextBox ID="tCouCode1" runat="server" Width="40" />-<asp:TextBox ID="tArCode1" runat="server" Width="40" />-<asp:TextBox ID="txtTel2" runat="server" /></td>
<td>Telephone 2</td><td><asp:TextBox ID="txtC_cntryCode2" runat="server" Width="40" />-<asp:TextBox ID="txtC_Ar_code2" runat="server" Width="40" />-<asp:TextBox ID="txtC_tel2" runat="server" /></td></tr>
<tr><td>Fax</td><td><asp:TextBox ID="tFaxCode" runat="server" Width="40" />-<asp:TextBox ID="tFaxArCode" runat="server" Width="40" />-<asp:TextBox ID="txtFax" runat="server" /></td>
<td>Fax</td><td><asp:TextBox ID="txtC_FaxCntryCode" runat="server" Width="40" />-<asp:TextBox ID="txtC_FaxArCode" runat="server" Width="40" />-<asp:TextBox ID="txtC_FaxNo" runat="server" /></td></tr>
<tr><td>Mobile</td><td><asp:TextBox ID="txtMobile" runat="server" /></td><td>Mobile</td><td><asp:TextBox ID="txtC_mobile" runat="server" /></td></tr>
<tr><td>E-mail</td><td><asp:TextBox ID="txtEmail" runat="server" /></td><td>E-mail</td><td><asp:TextBox ID="txtC_Email" runat="server" /></td></tr>
</table>
</telerik:RadPageView>
<telerik:RadPageView ID="Misc" runat="server">
<asp:GridView ID="mics_grid" runat="server" AutoGenerateColumns="false" DataKeyNames="Student_MiscNo_Id">
<Columns>
<asp:TemplateField HeaderText="Type"><ItemTemplate><%# Eval("Misc_Number_Type") %><asp:Label ID="Label2" runat="server" Text="*" Visible="false" />
<asp:HiddenField ID="mics_grid_hid_id" runat="server" Value='<%# Eval("Misc_Number_Type_Id") %>' />
<asp:HiddenField ID="mics_grid_hid" runat="server" Value='<%# Eval("Record_Modified_Count") %>' />
<asp:HiddenField ID="hid_cust_requred" runat="server" />
<asp:HiddenField ID="hid_prefix" runat="server" Value='<%# Eval("Prefix") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Number"><ItemTemplate><asp:TextBox ID="txt_mics_number_type" runat="server" Text='<%# Eval("Number") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Comments"><ItemTemplate><asp:TextBox ID="txt_mics_comments" runat="server" Text='<%# Eval("Comments") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Issue Date"><ItemTemplate><asp:TextBox ID="txt_issue_Date" runat="server" Width="80" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Expiry Date"><ItemTemplate><asp:TextBox ID="txt_exp_date" runat="server" Width="80" /></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
</telerik:RadPageView>
<telerik:RadPageView ID="Course" runat="server">
<asp:GridView ID="grvStudentCourse" runat="server" AutoGenerateColumns="false" DataKeyNames="Student_Course_Id">
<Columns>
<asp:TemplateField HeaderText="Del"><ItemTemplate><asp:CheckBox ID="chkDelete" runat="server" /><asp:HiddenField ID="hid_rec_count" runat="server" Value='<%# Eval("Record_Modified_Count") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="School"><ItemTemplate><asp:DropDownList ID="cboSch" runat="server" AutoPostBack="true" OnSelectedIndexChanged="Load_Course" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Course"><ItemTemplate><asp:DropDownList ID="cboCourse" runat="server" AutoPostBack="true" OnSelectedIndexChanged="Load_Course_Schedule_Data" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Diploma/Certificate"><ItemTemplate><asp:TextBox ID="txtD_C" runat="server" Text='<%# Eval("Diploma") %>' Width="90" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Schedule Date"><ItemTemplate><asp:DropDownList ID="cboCourseDate" runat="server" AutoPostBack="true" OnSelectedIndexChanged="Load_Amt"><asp:ListItem Value="---Select---" /></asp:DropDownList></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Venue"><ItemTemplate><asp:TextBox ID="txtOffSet" runat="server" Text='<%# Eval("Venue_Name") %>' Width="80" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="No VAT"><ItemTemplate><asp:CheckBox ID="chkNoVAT" runat="server" AutoPostBack="true" OnCheckedChanged="Load_Amt_Checkbox" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Course Amt"><ItemTemplate><asp:TextBox ID="txtCAmt" runat="server" Text='<%# Eval("Course_Amt") %>' Width="60" />
<asp:HiddenField ID="Hid_CourseAmt" runat="server" Value='<%# Eval("Course_Amt") %>' /><asp:HiddenField ID="Hid_Vat" runat="server" Value='<%# Eval("Vat") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Discount"><ItemTemplate><asp:DropDownList ID="ddlDisc" runat="server"><asp:ListItem Value="1" Text="%" /><asp:ListItem Value="2" Text="Amt" /></asp:DropDownList>
<asp:TextBox ID="txtDiscAmt" runat="server" Text='<%# Eval("Discount") %>' Width="50" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Amount"><ItemTemplate><asp:TextBox ID="txtAmt" runat="server" Text='<%# Eval("Total_amt") %>' Width="60" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Currency"><ItemTemplate><asp:DropDownList ID="ddlCurr" runat="server" /><asp:HiddenField ID="Hid_Curr" runat="server" Value='<%# Eval("Currency_id") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Paid"><ItemTemplate><asp:TextBox ID="txtPaidAmt" runat="server" Text='<%# Eval("Paid_Amt") %>' Width="60" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Balance"><ItemTemplate><asp:TextBox ID="txtBalAmt" runat="server" Text='<%# Eval("Bal_Amt") %>' Width="60" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Payment"><ItemTemplate><asp:DropDownList ID="cboPayType" runat="server"><asp:ListItem Value="1" Text="Cash" /><asp:ListItem Value="2" Text="Cheque" /><asp:ListItem Value="3" Text="Bank Transfer" /><asp:ListItem Value="4" Text="Card" /></asp:DropDownList></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Enrolled"><ItemTemplate><asp:TextBox ID="txtEnrolledDate" runat="server" Text='<%# Eval("Enrolled_Date") %>' Width="80" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Result"><ItemTemplate><asp:RadioButton ID="chkP" runat="server" GroupName="res" Text="Pass" /><asp:RadioButton ID="chkF" runat="server" GroupName="res" Text="Fail" /></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
<asp:Button ID="btnAdd" runat="server" Text="Add Line" CausesValidation="false" />
<asp:Button ID="btn_del_level" runat="server" Text="Remove Lines" CausesValidation="false" />
</telerik:RadPageView>
</telerik:RadMultiPage>
</asp:Panel>
<asp:HiddenField ID="hid_studid" runat="server" />
<asp:Button ID="btnNew" runat="server" Text="New" CausesValidation="false" />
<asp:Button ID="btnSubmit" runat="server" Text="Save" OnClientClick="return ValidForm();" />
<asp:Button ID="btnReset" runat="server" Text="Reset" CausesValidation="false" />
<asp:Button ID="hidDelete" runat="server" Text="Delete" OnClientClick="return DeleteStudent();" UseSubmitBehavior="false" />
<asp:Button ID="btnDelete" runat="server" Text="Delete" CssClass="hid" />
<asp:Button ID="btnPrint" runat="server" Text="Print" OnClientClick="window.print();return false;" />
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
