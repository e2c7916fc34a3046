<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="SYTANIX_School.aspx.vb" Inherits="CALRIVEX.SYTANIX_School" MasterPageFile="~/sytanix_admin.master" Title="School" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function ValidForm() {
    var f = [['txtLoc', 'Enter School Location'], ['txt_name', 'Enter School Name']];
    for (var i = 0; i < f.length; i++) if (document.getElementById(pref_id + f[i][0]).value.replace(/\s/g, '') == '') { cntrl = pref_id + f[i][0]; ShowMsgBox(f[i][1]); return false; }
    if (document.getElementById(pref_id + 'cboCountry').selectedIndex < 1) { cntrl = pref_id + 'cboCountry'; ShowMsgBox('Select Country'); return false; }
    return true;
}
function InvSchool(other) {
    var d = document.getElementById(pref_id + 'ddl_sch');
    d.disabled = !other;
    if (!other) { d.selectedIndex = 0; document.getElementById(pref_id + 'txtInv').disabled = false; }
}
function addEventToControls() { }
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
<asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="UpdatePanel1"><ProgressTemplate>Loading...</ProgressTemplate></asp:UpdateProgress>
<asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
<asp:Button ID="searchResult" runat="server" Text="Search Result" CausesValidation="false" />
<asp:Button ID="normalSearch" runat="server" Text="Search" CausesValidation="false" OnClientClick="location.href='Search_School.aspx';return false;" />
<telerik:RadTabStrip ID="School_tab" runat="server" MultiPageID="RadMultiPage1">
<Tabs><telerik:RadTab Text="Details" PageViewID="Details" /><telerik:RadTab Text="Bank" PageViewID="bank" /></Tabs>
</telerik:RadTabStrip>
<asp:Panel runat="server" DefaultButton="btn_submit">
<telerik:RadMultiPage ID="RadMultiPage1" runat="server">
<telerik:RadPageView ID="Details" runat="server">
<table>
<tr><td>School Location</td><td><asp:TextBox ID="txtLoc" runat="server" MaxLength="100" /></td>
<td>School Name</td><td><asp:TextBox ID="txt_name" runat="server" MaxLength="100" /></td></tr>
<tr><td>Contact 1</td><td><asp:TextBox ID="txtFn1" runat="server" /> <asp:TextBox ID="txtLn1" runat="server" /></td>
<td>Contact 2</td><td><asp:TextBox ID="txtFn2" runat="server" /> <asp:TextBox ID="txtLn2" runat="server" /></td></tr>
<tr><td>Contact 3</td><td><asp:TextBox ID="txtFn3" runat="server" /> <asp:TextBox ID="txtLn3" runat="server" /></td></tr>
<tr><td>Address</td><td><asp:TextBox ID="txtAdd1" runat="server" /><br /><asp:TextBox ID="txtAdd2" runat="server" /><br /><asp:TextBox ID="txtAdd3" runat="server" /></td>
<td>Zip Code</td><td><asp:TextBox ID="txtPin" runat="server" /></td></tr>
<tr><td>City</td><td><asp:TextBox ID="txt_city" runat="server" /></td>
<td>State</td><td><asp:TextBox ID="txtState" runat="server" /></td></tr>
<tr><td>Country</td><td><asp:DropDownList ID="cboCountry" runat="server" AutoPostBack="true" /></td></tr>
<tr><td>Telephone 1</td><td><asp:TextBox ID="tCouCode" runat="server" Width="40" />-<asp:TextBox ID="tArCode" runat="server" Width="40" />-<asp:TextBox ID="txtTel1" runat="server" /></td>
<td>Telephone 2</td><td><asp:TextBox ID="tCouCode1" runat="server" Width="40" />-<asp:TextBox ID="tArCode1" runat="server" Width="40" />-<asp:TextBox ID="txtTel2" runat="server" /></td></tr>
<tr><td>Fax</td><td><asp:TextBox ID="tFaxCode" runat="server" Width="40" />-<asp:TextBox ID="tFaxArCode" runat="server" Width="40" />-<asp:TextBox ID="txtFax" runat="server" /></td>
<td>Mobile</td><td><asp:TextBox ID="txtMobile" runat="server" /></td></tr>
<tr><td>E-mail</td><td><asp:TextBox ID="txtEmail" runat="server" /></td>
<td>VAT</td><td><asp:TextBox ID="txtVat" runat="server" /> <asp:HyperLink ID="hplVat" runat="server" Text="VAT" /></td></tr>
<tr><td>Invoicing School</td><td><asp:RadioButton ID="rdSelf" runat="server" GroupName="inv" Text="Self" onclick="InvSchool(false)" /><asp:RadioButton ID="rdOther" runat="server" GroupName="inv" Text="Other" onclick="InvSchool(true)" />
<asp:DropDownList ID="ddl_sch" runat="server" AutoPostBack="true" /></td>
<td>Invoice Prefix</td><td><asp:TextBox ID="txtInv" runat="server" /></td></tr>
<tr><td>Instructor</td><td><asp:RadioButton ID="rdInstY" runat="server" GroupName="inst" Text="Yes" /><asp:RadioButton ID="rdInstN" runat="server" GroupName="inst" Text="No" Checked="true" /></td>
<td>Discount</td><td><asp:RadioButton ID="rdDiscY" runat="server" GroupName="disc" Text="Yes" /><asp:RadioButton ID="rdDiscN" runat="server" GroupName="disc" Text="No" Checked="true" /></td></tr>
</table>
</telerik:RadPageView>
<telerik:RadPageView ID="bank" runat="server">
<table>
<tr><th></th><th>Bank 1<asp:HiddenField ID="hidBankId" runat="server" Value="0" /></th><th>Bank 2<asp:HiddenField ID="hid2BankId" runat="server" Value="0" /></th></tr>
<tr><td>Name</td><td><asp:TextBox ID="txtBName" runat="server" /></td><td><asp:TextBox ID="txt2BName" runat="server" /></td></tr>
<tr><td>Address</td><td><asp:TextBox ID="txtBAdd1" runat="server" /><br /><asp:TextBox ID="txtBAdd2" runat="server" /><br /><asp:TextBox ID="txtBAdd3" runat="server" /></td>
<td><asp:TextBox ID="txt2BAdd1" runat="server" /><br /><asp:TextBox ID="txt2BAdd2" runat="server" /><br /><asp:TextBox ID="txt2BAdd3" runat="server" /></td></tr>
<tr><td>Zip Code</td><td><asp:TextBox ID="txtBZipCode" runat="server" /></td><td><asp:TextBox ID="txt2BZipCode" runat="server" /></td></tr>
<tr><td>City</td><td><asp:TextBox ID="txtBCity" runat="server" /></td><td><asp:TextBox ID="txt2BCity" runat="server" /></td></tr>
<tr><td>Account 1</td><td><asp:TextBox ID="txtBAcc1" runat="server" /></td><td><asp:TextBox ID="txt2BAcc1" runat="server" /></td></tr>
<tr><td>Account 2</td><td><asp:TextBox ID="txtBAcc2" runat="server" /></td><td><asp:TextBox ID="txt2BAcc2" runat="server" /></td></tr>
<tr><td>SWIFT</td><td><asp:TextBox ID="txtBSwift" runat="server" /></td><td><asp:TextBox ID="txt2BSwift" runat="server" /></td></tr>
<tr><td>IBAN</td><td><asp:TextBox ID="txtBIBAN" runat="server" /></td><td><asp:TextBox ID="txt2BIAN" runat="server" /></td></tr>
</table>
</telerik:RadPageView>
</telerik:RadMultiPage>
</asp:Panel>
<asp:HiddenField ID="hid_sch_id" runat="server" Value="0" />
<asp:Button ID="Btn_New" runat="server" Text="New" CausesValidation="false" OnClientClick="location.href='SYTANIX_School.aspx';return false;" />
<asp:Button ID="btn_submit" runat="server" Text="Save" OnClientClick="return ValidForm();" />
<asp:Button ID="btn_reset" runat="server" Text="Reset" CausesValidation="false" />
<asp:Button ID="btn_delete" runat="server" Text="Delete" CausesValidation="false" OnClientClick="return confirm('Delete this school?');" />
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
