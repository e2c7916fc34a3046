<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Config_Comments.aspx.vb" Inherits="CALRIVEX.Config_Comments" MasterPageFile="~/sytanix_admin.master" Title="Comments" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function ValidForm() {
    if (document.getElementById(pref_id + 'ddlComments').value == '-1') { cntrl = pref_id + 'ddlComments'; ShowMsgBox('Select Comment Type'); return false; }
    if (document.getElementById(pref_id + 'txtName').value.replace(/\s/g, '') == '') { cntrl = pref_id + 'txtName'; ShowMsgBox('Enter Name'); return false; }
    return true;
}
document.addEventListener('click', function (e) { var h = e.target.getAttribute && e.target.getAttribute('href'); if (h && h.indexOf("'Page$") > 0) e.stopPropagation(); }, true);
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="up1" runat="server"><ContentTemplate>
<table>
<tr><td>Comment Type</td><td><asp:DropDownList ID="ddlComments" runat="server" AutoPostBack="true" /></td></tr>
<tr><td>Name</td><td><asp:TextBox ID="txtName" runat="server" MaxLength="50" /> <asp:CheckBox ID="chkDefault" runat="server" Text="Default" /></td></tr>
<tr><td>Comment</td><td><asp:TextBox ID="txtCom1" runat="server" Width="400" /></td></tr>
<tr><td></td><td><asp:TextBox ID="txtCom2" runat="server" Width="400" /></td></tr>
<tr><td></td><td><asp:TextBox ID="txtCom3" runat="server" Width="400" /></td></tr>
<tr><td></td><td><asp:TextBox ID="txtCom4" runat="server" Width="400" /></td></tr>
</table>
<asp:Button ID="btnNew" runat="server" Text="New" />
<asp:Button ID="btnSubmit" runat="server" Text="Save" OnClientClick="return ValidForm();" />
<asp:Button ID="btnReset" runat="server" Text="Reset" />
<asp:Button ID="btnDelete" runat="server" Text="Delete" OnClientClick="return confirm('Delete the checked comments?');" />
<asp:HiddenField ID="hidConfgComm_Id" runat="server" />
<asp:HiddenField ID="hidCheck" runat="server" Value="0" />
<asp:GridView ID="gvConfgComm" runat="server" AutoGenerateColumns="false" DataKeyNames="CONFIG_COMMENT_ID" AllowPaging="true" PageSize="5">
<Columns>
<asp:TemplateField><ItemTemplate><asp:CheckBox ID="chk_row" runat="server" onclick="event.stopPropagation();" /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="COMMENT_NAME" HeaderText="Name" />
<asp:TemplateField HeaderText="Comment"><ItemTemplate><asp:Label ID="lblComment1" runat="server" /><br /><asp:Label ID="lblComment2" runat="server" /><br /><asp:Label ID="lblComment3" runat="server" /><br /><asp:Label ID="lblComment4" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="DEFAULT_FLAG" HeaderText="Default" />
</Columns>
</asp:GridView>
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
