<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Invoice.aspx.vb" Inherits="CALRIVEX.Invoice" MasterPageFile="~/sytanix_admin.master" Title="Invoice" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function g(id) { return document.getElementById(pref_id + id); }
function num(v) { v = parseFloat(v); return isNaN(v) ? 0 : v; }
function amts() { return document.querySelectorAll('#' + pref_id + 'gvInvoice input[id$="_txtAmt"]'); }
function recalc(withTax) {
    var t = 0, a = amts();
    for (var i = 0; i < a.length; i++) t += num(a[i].value);
    if (withTax) { var r = Invoice.GetTaxAmount(t, num(g('hidLocId').value)).value; if (r && r.length) g('txtTax').value = r[0].tax_amount; }
    g('txtTotal').value = t; g('txtTotalAmount').value = t + num(g('txtTax').value);
}
function addEventToControls() {
    var a = amts();
    for (var i = 0; i < a.length; i++) a[i].onchange = function () { recalc(true); };
    if (g('txtTax')) g('txtTax').onchange = function () { recalc(false); };
}
function custSelected(s, e) { g('hfCustId').value = e.get_value(); g('btnCourse').click(); }
function ValidForm() {
    if (g('hfCustId').value == '0') { cntrl = pref_id + 'txtCustomerName'; ShowMsgBox('Select Customer'); return false; }
    if (g('ddl_Sch').selectedIndex < 1) { cntrl = pref_id + 'ddl_Sch'; ShowMsgBox('Select School'); return false; }
    if (g('ddlCurrency').value == '-1') { cntrl = pref_id + 'ddlCurrency'; ShowMsgBox('Select Currency'); return false; }
    recalc(false); g('txtTotal').disabled = false; g('txtTotalAmount').disabled = false;
    return true;
}
function open_print_window() { var id = g('hidInvoiceId').value; if (id != '') window.open('Report_View.aspx?RepType=Inv&Id=' + id, '_blank'); }
function showHistory() {
    var r = Invoice.GetHistory(num(g('hidLocId').value), num(g('hidInvoiceId').value)).value || [];
    var h = '<table border="1"><tr><th>Action</th><th>Modified On</th><th>By</th><th>Amount</th><th>Tax</th><th>Total</th><th>Count</th></tr>';
    for (var i = 0; i < r.length; i++) h += '<tr><td>' + r[i].action + '</td><td>' + r[i].modified_on + '</td><td>' + r[i].modified_by + '</td><td>' + r[i].amount + '</td><td>' + r[i].service_tax + '</td><td>' + r[i].total_amount + '</td><td>' + r[i].record_modified_count + '</td></tr>';
    g('divHistory').innerHTML = h + '</table>'; g('sp1').innerHTML = r.length ? r[0].cnt : 0; g('divHistoryMain').style.display = '';
}
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="up1" runat="server"><ContentTemplate>
<asp:Button ID="searchResult" runat="server" Text="Search Result" />
<asp:Button ID="normalSearch" runat="server" Text="Search" OnClientClick="location.href='Search_Invoice.aspx';return false;" />
<asp:Button ID="advancesearch" runat="server" Text="Advance Search" />
<table>
<tr><td>Company</td><td><asp:DropDownList ID="ddlCompany" runat="server" /></td>
<td>School</td><td><asp:DropDownList ID="ddl_Sch" runat="server" /></td></tr>
<tr><td>Customer</td><td colspan="3"><asp:TextBox ID="txtCustomerName" runat="server" Width="300" />
<ajaxToolkit:AutoCompleteExtender ID="AutoCompleteExtender1" runat="server" TargetControlID="txtCustomerName" ServicePath="Auto_Fill_Search.asmx" ServiceMethod="SearchCustomers" MinimumPrefixLength="1" OnClientItemSelected="custSelected" />
<input type="button" id="btnOpenDiv" runat="server" value="Bills" onclick="radTab(pref_id+'Invoice_tab',2,pref_id+'RadMultiPage1',2);" />
<asp:RadioButton ID="rdoCustomer" runat="server" GroupName="party" Text="Customer" />
<asp:RadioButton ID="rdoStudent" runat="server" GroupName="party" Text="Student" /></td></tr>
<tr><td>Party</td><td><asp:TextBox ID="txtPartyName" runat="server" />
<ajaxToolkit:AutoCompleteExtender ID="AutoCompleteExtender2" runat="server" TargetControlID="txtPartyName" ServicePath="Auto_Fill_Search.asmx" ServiceMethod="SearchCustomers" MinimumPrefixLength="1" OnClientItemSelected="custSelected" /></td>
<td>Student</td><td><asp:TextBox ID="txtPartyName1" runat="server" />
<ajaxToolkit:AutoCompleteExtender ID="AutoCompleteExtender3" runat="server" TargetControlID="txtPartyName1" ServicePath="Auto_Fill_Search.asmx" ServiceMethod="SearchStudents" MinimumPrefixLength="1" OnClientItemSelected="custSelected" /></td></tr>
<tr><td>Bill No</td><td><asp:TextBox ID="txtBillNo" runat="server" /> <asp:Button ID="btnLoad" runat="server" Text="Load Bills" /></td>
<td>Type</td><td><asp:RadioButton ID="rdoProforma" runat="server" GroupName="invtype" Text="Proforma" />
<asp:RadioButton ID="rdoInvoice" runat="server" GroupName="invtype" Text="Invoice" Checked="true" />
<asp:RadioButton ID="rdoCNote" runat="server" GroupName="invtype" Text="Credit Note" /></td></tr>
<tr><td>Course</td><td><asp:DropDownList ID="ddl_course" runat="server" AutoPostBack="true" /> <asp:Button ID="btnCourse" runat="server" Text="Courses" /></td>
<td>Invoice No</td><td><asp:TextBox ID="txtInvoiceNo" runat="server" /></td></tr>
<tr><td>Currency</td><td><asp:DropDownList ID="ddlCurrency" runat="server" /></td>
<td>Invoice Date</td><td><asp:TextBox ID="txtInvoiceDate" runat="server" />
<ajaxToolkit:CalendarExtender ID="Cal_Inv_dt" runat="server" TargetControlID="txtInvoiceDate" Format="dd/MM/yyyy" /></td></tr>
<tr><td>Due Date</td><td><asp:TextBox ID="txtDueDate" runat="server" />
<ajaxToolkit:CalendarExtender ID="cal_dueDt" runat="server" TargetControlID="txtDueDate" Format="dd/MM/yyyy" /></td>
<td>Tally Head / Purpose</td><td><asp:DropDownList ID="ddlTallyHead" runat="server" /> <asp:DropDownList ID="ddlPurpose" runat="server" /></td></tr>
<tr><td>Print as</td><td colspan="3"><asp:CheckBox ID="chkProforma" runat="server" Text="Proforma" /> <asp:CheckBox ID="chkInvoice" runat="server" Text="Invoice" /></td></tr>
</table>
<telerik:RadTabStrip ID="Invoice_tab" runat="server" MultiPageID="RadMultiPage1">
<Tabs><telerik:RadTab Text="Summary" PageViewID="Summary" /><telerik:RadTab Text="Details" PageViewID="Details" /><telerik:RadTab Text="Bill Details" PageViewID="Bill_Details" /></Tabs>
</telerik:RadTabStrip>
<telerik:RadMultiPage ID="RadMultiPage1" runat="server">
<telerik:RadPageView ID="Summary" runat="server">
<asp:GridView ID="gvInvoice" runat="server" AutoGenerateColumns="false" DataKeyNames="INVOICE_DTL_ID" ShowFooter="true">
<Columns>
<asp:TemplateField><ItemTemplate><asp:CheckBox ID="chk" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Description"><ItemTemplate><asp:TextBox ID="txtDesc" runat="server" Width="400" Text='<%# Eval("DESCRIPTION") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Amount"><ItemTemplate><asp:TextBox ID="txtAmt" runat="server" Text='<%# Eval("VALUE") %>' /></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
<asp:Button ID="btnAddRow" runat="server" Text="Add Row" />
<asp:Button ID="btnDeleteRow" runat="server" Text="Delete Row" />
<input type="button" id="btInvoiceHistory" runat="server" value="History" onclick="showHistory();" />
<table>
<tr><td>Comment</td><td><asp:TextBox ID="txtComment" runat="server" TextMode="MultiLine" /><asp:TextBox ID="did" runat="server" CssClass="hid" /></td></tr>
<tr><td>Total</td><td><asp:TextBox ID="txtTotal" runat="server" /></td></tr>
<tr><td>VAT</td><td><asp:TextBox ID="txtTax" runat="server" />
<ajaxToolkit:FilteredTextBoxExtender ID="FilteredTextBoxExtender3" runat="server" TargetControlID="txtTax" FilterType="Custom, Numbers" ValidChars="." /></td></tr>
<tr><td>Total Amount</td><td><asp:TextBox ID="txtTotalAmount" runat="server" /></td></tr>
</table>
<div id="divHistoryMain" runat="server" style="display:none">History (<span id="sp1" runat="server"></span>)<div id="divHistory" runat="server"></div></div>
</telerik:RadPageView>
<telerik:RadPageView ID="Details" runat="server">
<asp:GridView ID="gvInvoice_Details" runat="server" AutoGenerateColumns="false" DataKeyNames="REPORT_NUMBER">
<Columns>
<asp:BoundField DataField="REPORT_NUMBER" HeaderText="Report No" />
<asp:TemplateField HeaderText="Qty"><ItemTemplate><asp:TextBox ID="txtQty1" runat="server" Width="60" Text='<%# Eval("QUANTITY") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Rate"><ItemTemplate><asp:TextBox ID="txtRate1" runat="server" Width="60" /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="DESCRIPTION" HeaderText="Description" />
<asp:TemplateField HeaderText="Amount / Per"><ItemTemplate><asp:TextBox ID="txtAmt1" runat="server" Width="80" Text='<%# Eval("VALUE") %>' /><asp:TextBox ID="txtPer1" runat="server" Width="40" /></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
<asp:Button ID="btnOut" runat="server" Text="Out" />
</telerik:RadPageView>
<telerik:RadPageView ID="Bill_Details" runat="server">
<asp:GridView ID="gvBill_Details" runat="server" AutoGenerateColumns="false">
<Columns><asp:BoundField DataField="BILL_NO" HeaderText="Bill No" /><asp:BoundField DataField="BILL_DATE" HeaderText="Date" /><asp:BoundField DataField="CUSTOMER_NAME" HeaderText="Customer" /><asp:BoundField DataField="REPORTS" HeaderText="Reports" /><asp:BoundField DataField="BILL_VALUE" HeaderText="Value" /></Columns>
</asp:GridView>
</telerik:RadPageView>
</telerik:RadMultiPage>
<asp:HiddenField ID="hid_stu_course" runat="server" Value="0" />
<asp:HiddenField ID="hidLocId" runat="server" />
<asp:HiddenField ID="hidGridCur" runat="server" />
<asp:HiddenField ID="hidGridCur1" runat="server" />
<asp:HiddenField ID="hidComment" runat="server" />
<asp:HiddenField ID="hidInvoiceId" runat="server" />
<asp:HiddenField ID="hidrmc" runat="server" />
<asp:HiddenField ID="hidPaidAmt" runat="server" Value="0" />
<asp:HiddenField ID="hfCustId" runat="server" Value="0" />
<asp:HiddenField ID="hfPartyId" runat="server" Value="0" />
<br />
<asp:Button ID="btnNew" runat="server" Text="New" />
<asp:Button ID="btnSubmit" runat="server" Text="Save" OnClientClick="return ValidForm();" />
<asp:Button ID="btnReset" runat="server" Text="Reset" />
<asp:Button ID="btnDelete" runat="server" Text="Delete" OnClientClick="return confirm('Delete this invoice?');" />
<asp:Button ID="btnPrint" runat="server" Text="Print" OnClientClick="open_print_window();return false;" />
<asp:Button ID="btnEmailPopup" runat="server" Text="E-Mail" />
<div id="divEMail" style="display:none">
<table>
<tr><td>To</td><td><asp:TextBox ID="txtEMailTo" runat="server" Width="300" /></td></tr>
<tr><td>Cc</td><td><asp:TextBox ID="txtEMailCc" runat="server" Width="300" /></td></tr>
<tr><td>Bcc</td><td><asp:TextBox ID="txtEMailBcc" runat="server" Width="300" /></td></tr>
<tr><td>Subject</td><td><asp:TextBox ID="txtSubject" runat="server" Width="300" /></td></tr>
<tr><td>Body</td><td><asp:TextBox ID="txtBody" runat="server" TextMode="MultiLine" Rows="5" Width="300" /></td></tr>
<tr><td>Footer</td><td><asp:TextBox ID="txtfooter" runat="server" TextMode="MultiLine" Rows="2" Width="300" /></td></tr>
</table>
<asp:Label ID="lblMsg" runat="server" />
<asp:Button ID="btnEMailSend" runat="server" Text="Send" />
<asp:Button ID="btnEMailClose" runat="server" Text="Close" OnClientClick="document.getElementById('divEMail').style.display='none';return false;" />
</div>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
