<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="MisInvoice.aspx.vb" Inherits="CALRIVEX.MisInvoice" MasterPageFile="~/sytanix_admin.master" Title="MIS Invoice" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function addEventToControls() { var d = document.getElementById(pref_id + 'ddl_Sch'); if (d) d.focus(); }
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<telerik:RadScriptBlock ID="RadScriptBlock1" runat="server">
</telerik:RadScriptBlock>
<table>
<tr><td>School</td><td><asp:DropDownList ID="ddl_Sch" runat="server" /></td><td>Venue</td><td><asp:TextBox ID="txtVenue" runat="server" /></td></tr>
<tr><td>Enrolled From</td><td><asp:TextBox ID="txtFrom" runat="server" /><ajaxToolkit:CalendarExtender ID="Cal_From" runat="server" TargetControlID="txtFrom" Format="dd/MM/yyyy" /></td>
<td>To</td><td><asp:TextBox ID="txtTo" runat="server" /><ajaxToolkit:CalendarExtender ID="Cal_To" runat="server" TargetControlID="txtTo" Format="dd/MM/yyyy" /></td></tr>
<tr><td>Invoiced From</td><td><asp:TextBox ID="txtFromI" runat="server" /><ajaxToolkit:CalendarExtender ID="CalendarExtender1" runat="server" TargetControlID="txtFromI" Format="dd/MM/yyyy" /></td>
<td>To</td><td><asp:TextBox ID="txtToI" runat="server" /><ajaxToolkit:CalendarExtender ID="CalendarExtender2" runat="server" TargetControlID="txtToI" Format="dd/MM/yyyy" /></td></tr>
</table>
<asp:Button ID="btnSearch" runat="server" Text="Search" />
<asp:Button ID="btnReset" runat="server" Text="Reset" />
<asp:Label ID="lblmsg" runat="server" />
<telerik:RadGrid ID="RadGrid1" runat="server" AllowPaging="true" PageSize="10" ShowFooter="true" AutoGenerateColumns="false" OnExcelMLExportRowCreated="RadGrid1_ExcelMLExportRowCreated">
<ExportSettings FileName="MisInvoice" />
<MasterTableView>
<Columns>
<telerik:GridBoundColumn DataField="INVOICE_REF_NO" HeaderText="Invoice No" FooterText="Total" />
<telerik:GridBoundColumn DataField="INVOICE_DATE" HeaderText="Invoice Date" />
<telerik:GridBoundColumn DataField="STUDENT_NAME" HeaderText="Student" />
<telerik:GridBoundColumn DataField="COURSE_NAME" HeaderText="Course" />
<telerik:GridBoundColumn DataField="VENUE_NAME" HeaderText="Venue" />
<telerik:GridBoundColumn DataField="ENROLLED_DATE" HeaderText="Enrolled" />
<telerik:GridBoundColumn DataField="CURRENCY" HeaderText="Currency" />
<telerik:GridBoundColumn DataField="AMOUNT" HeaderText="Amount" Aggregate="Sum" />
<telerik:GridBoundColumn DataField="SERVICE_TAX" HeaderText="VAT" Aggregate="Sum" />
<telerik:GridBoundColumn DataField="TOTAL_AMOUNT" HeaderText="Total" Aggregate="Sum" />
<telerik:GridBoundColumn DataField="PAID_AMT" HeaderText="Paid" Aggregate="Sum" />
<telerik:GridBoundColumn DataField="BALANCE_AMOUNT" HeaderText="Balance" Aggregate="Sum" />
</Columns>
</MasterTableView>
</telerik:RadGrid>
<asp:Button ID="btnExportTOExel" runat="server" Text="Export to Excel" />
</asp:Content>
