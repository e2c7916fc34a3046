<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Search_School.aspx.vb" Inherits="CALRIVEX.Search_School" MasterPageFile="~/sytanix_admin.master" Title="Search School" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="up1" runat="server"><ContentTemplate>
<asp:Panel runat="server" DefaultButton="btnSearch"><table>
<tr><td>Country</td><td><asp:DropDownList ID="cboCountry" runat="server" /></td>
<td>School</td><td><asp:TextBox ID="txtName" runat="server" /></td></tr>
</table></asp:Panel>
<asp:Button ID="btnNew" runat="server" Text="New" CausesValidation="false" OnClientClick="location.href='SYTANIX_School.aspx';return false;" />
<asp:Button ID="btnSearch" runat="server" Text="Search" />
<asp:Button ID="btnReset" runat="server" Text="Reset" CausesValidation="false" />
<asp:Button ID="btn_delete" runat="server" Text="Delete" OnClientClick="return confirm('Delete the ticked schools?');" />
<asp:Button ID="btnHidDelete" runat="server" Text="Delete" CssClass="hid" CausesValidation="false" />
<asp:GridView ID="gvCourse" runat="server" AutoGenerateColumns="false" DataKeyNames="SCH_MST_ID" AllowSorting="true">
<Columns>
<asp:TemplateField><ItemTemplate><asp:CheckBox ID="cust_grid_check" runat="server" /><asp:HiddenField ID="SCHOOL_NAME" runat="server" Value='<%# Eval("SCHOOL_NAME") %>' /></ItemTemplate></asp:TemplateField>
<asp:HyperLinkField DataTextField="SCHOOL_LOC" DataNavigateUrlFields="SCH_MST_ID" DataNavigateUrlFormatString="SYTANIX_School.aspx?sch_id={0}" HeaderText="School" SortExpression="SCHOOL_LOC" />
<asp:BoundField DataField="SCHOOL_NAME" HeaderText="Name" SortExpression="SCHOOL_NAME" />
<asp:BoundField DataField="contact_Person" HeaderText="Contact" SortExpression="contact_Person" HtmlEncode="false" />
<asp:BoundField DataField="TELEPHONE1" HeaderText="Telephone" SortExpression="TELEPHONE1" />
<asp:BoundField DataField="EMAIL" HeaderText="E-mail" SortExpression="EMAIL" />
</Columns>
</asp:GridView>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
