<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Search_Invoice.aspx.vb" Inherits="CALRIVEX.Search_Invoice" MasterPageFile="~/sytanix_admin.master" Title="Search Invoice" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function custSelected(s, e) { document.getElementById(pref_id + 'hfCustId').value = e.get_value(); }
function studSelected(s, e) { document.getElementById(pref_id + 'hfStud_Id').value = e.get_value(); custSelected(s, e); }
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="up1" runat="server"><ContentTemplate>
<asp:Button ID="advancesearch" runat="server" Text="Advance Search" />
<table>
<tr><td>Invoice No</td><td><asp:TextBox ID="txtInvoiceNo" runat="server" /></td></tr>
<tr><td>From</td><td><asp:TextBox ID="txtFrom" runat="server" />
<ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender1" runat="server" TargetControlID="txtFrom" Mask="99/99/9999" MaskType="Date" UserDateFormat="DayMonthYear" />
<ajaxToolkit:CalendarExtender ID="cal_From" runat="server" TargetControlID="txtFrom" Format="dd/MM/yyyy" /></td></tr>
<tr><td>To</td><td><asp:TextBox ID="txtTo" runat="server" />
<ajaxToolkit:MaskedEditExtender ID="MaskedEditExtender2" runat="server" TargetControlID="txtTo" Mask="99/99/9999" MaskType="Date" UserDateFormat="DayMonthYear" />
<ajaxToolkit:CalendarExtender ID="Cal_To" runat="server" TargetControlID="txtTo" Format="dd/MM/yyyy" /></td></tr>
<tr><td><asp:RadioButton ID="rdoCutomer" runat="server" GroupName="party" Text="Customer" Checked="true" /></td><td><asp:TextBox ID="txtParty" runat="server" Width="300" />
<ajaxToolkit:AutoCompleteExtender ID="AutoCompleteExtender1" runat="server" TargetControlID="txtParty" ServicePath="Auto_Fill_Search.asmx" ServiceMethod="SearchCustomers" MinimumPrefixLength="1" OnClientItemSelected="custSelected" /></td></tr>
<tr><td><asp:RadioButton ID="rdoStudent" runat="server" GroupName="party" Text="Student" /></td><td><asp:TextBox ID="txtParty1" runat="server" Width="300" />
<ajaxToolkit:AutoCompleteExtender ID="AutoCompleteExtender2" runat="server" TargetControlID="txtParty1" ServicePath="Auto_Fill_Search.asmx" ServiceMethod="SearchStudents" MinimumPrefixLength="1" OnClientItemSelected="studSelected" /></td></tr>
</table>
<asp:HiddenField ID="hfCustId" runat="server" Value="0" />
<asp:HiddenField ID="hfStud_Id" runat="server" Value="0" />
<asp:Button ID="btnNew" runat="server" Text="New" />
<asp:Button ID="btnSearch" runat="server" Text="Search" />
<asp:Button ID="btnUndo" runat="server" Text="Reset" />
<asp:GridView ID="gvInvoice" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10" AllowSorting="true" DataKeyNames="INVOICE_MST_ID">
<Columns>
<asp:HyperLinkField DataTextField="INVOICE_REF_NO" DataNavigateUrlFields="INVOICE_MST_ID" DataNavigateUrlFormatString="Invoice.aspx?INVOICE_MST_ID={0}" HeaderText="Invoice No" SortExpression="INVOICE_REF_NO" />
<asp:BoundField DataField="STUDENT_NAME" HeaderText="Student" SortExpression="STUDENT_NAME" />
<asp:BoundField DataField="INVOICE_DATE" HeaderText="Date" SortExpression="INVOICE_DATE" />
<asp:BoundField DataField="INVOICE_DUE_DATE" HeaderText="Due Date" SortExpression="INVOICE_DUE_DATE" />
<asp:BoundField DataField="AMOUNT" HeaderText="Amount" SortExpression="AMOUNT" />
<asp:BoundField DataField="TOTAL_AMOUNT" HeaderText="Total" SortExpression="TOTAL_AMOUNT" />
<asp:BoundField DataField="BALANCE_AMOUNT" HeaderText="Balance" SortExpression="BALANCE_AMOUNT" />
<asp:TemplateField HeaderText="Paid"><ItemTemplate><asp:CheckBox ID="chkPaid" runat="server" Enabled="false" /></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
