<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Currency.aspx.vb" Inherits="CALRIVEX.Currency" MasterPageFile="~/sytanix_admin.master" Title="Currency" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function ValidForm() {
    if (document.getElementById(pref_id + 'txtCurrency').value.replace(/\s/g, '') == '') { cntrl = pref_id + 'txtCurrency'; ShowMsgBox('Enter Currency'); return false; }
    return true;
}
function addEventToControls() { var t = document.getElementById(pref_id + 'txtUnit'); if (t) t.focus(); }
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="up1" runat="server"><ContentTemplate>
<table>
<tr><td>Currency</td><td><asp:TextBox ID="txtCurrency" runat="server" MaxLength="50" /></td></tr>
<tr><td>Unit</td><td><asp:TextBox ID="txtUnit" runat="server" MaxLength="50" /></td></tr>
<tr><td>Sub Unit</td><td><asp:TextBox ID="txtSubUnit" runat="server" MaxLength="50" /></td></tr>
<tr><td>Symbol</td><td><asp:TextBox ID="txtSymbol" runat="server" MaxLength="10" /></td></tr>
</table>
<asp:Button ID="btnNew" runat="server" Text="New" />
<asp:Button ID="btnSubmit" runat="server" Text="Save" OnClientClick="return ValidForm();" />
<asp:Button ID="btnReset" runat="server" Text="Reset" />
<asp:Button ID="btnDelete" runat="server" Text="Delete" OnClientClick="return confirm('Delete the checked currencies?');" />
<asp:HiddenField ID="hid_currency_id" runat="server" />
<asp:GridView ID="gvCurrency" runat="server" AutoGenerateColumns="false" DataKeyNames="CURRENCY_ID" AllowSorting="true" OnSorting="grid_currency_Sorting">
<Columns>
<asp:TemplateField><ItemTemplate><asp:CheckBox ID="chk_row" runat="server" /><asp:HiddenField ID="hid_loc_id" runat="server" Value='<%# Eval("LOCATION_MST_ID") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Currency" SortExpression="CURRENCY_NAME"><ItemTemplate><asp:LinkButton ID="lnkName" runat="server" Text='<%# Eval("CURRENCY_NAME") %>' OnClick="grid_name_link_Click" /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="CURRENCY_UNIT" HeaderText="Unit" SortExpression="CURRENCY_UNIT" />
<asp:BoundField DataField="CURRENCY_SUB_UNIT" HeaderText="Sub Unit" SortExpression="CURRENCY_SUB_UNIT" />
<asp:BoundField DataField="CURRENCY_SYMBOL" HeaderText="Symbol" SortExpression="CURRENCY_SYMBOL" />
</Columns>
</asp:GridView>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
