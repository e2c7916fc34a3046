<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Check_Report_No.aspx.vb" Inherits="CALRIVEX.Check_Report_No" MasterPageFile="~/sytanix_admin.master" Title="Report Numbers" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="up_reportno" runat="server"><ContentTemplate>
<table>
<tr><td>Location</td><td><asp:DropDownList ID="ddlLocation" runat="server" /></td>
<td>Report No</td><td><asp:TextBox ID="txtReport" runat="server" /></td>
<td><asp:Button ID="btnload" runat="server" Text="Load" /></td>
<td>Available</td><td><asp:TextBox ID="txtAvailable" runat="server" ReadOnly="true" /></td></tr>
</table>
<asp:GridView ID="gvReportNumber" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="20" ShowFooter="true">
<Columns>
<asp:BoundField DataField="REPORT_NUMBER" HeaderText="Report No" />
<asp:BoundField DataField="LOCATION_NAME" HeaderText="Location" />
<asp:BoundField DataField="STATUS" HeaderText="Status" />
<asp:BoundField DataField="BILL_NO" HeaderText="Bill No" />
<asp:TemplateField HeaderText="Date"><ItemTemplate><%# Eval("ENTERED_ON", "{0:dd/MM/yyyy}") %></ItemTemplate>
<FooterTemplate><asp:DataList ID="dlPager" runat="server" RepeatDirection="Horizontal" OnItemCommand="dlPager_ItemCommand">
<ItemTemplate><asp:LinkButton ID="lnkPage" runat="server" CommandName="PageNo" CommandArgument='<%# Eval("Value") %>' Text='<%# Eval("Text") %>' Enabled='<%# Eval("Enabled") %>' /></ItemTemplate>
</asp:DataList></FooterTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
