<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Diamond_Picture.aspx.vb" Inherits="CALRIVEX.Diamond_Picture" MasterPageFile="~/sytanix_admin.master" Title="Diamond Picture" %>
<asp:Content ContentPlaceHolderID="head" runat="server">
<script type="text/javascript">
function ss(path) {
    document.getElementById('preview').innerHTML = "<embed src='" + path + "' type='application/x-shockwave-flash' width='160' height='120'></embed><br />" + path.substring(path.lastIndexOf('/') + 1);
}
function ValidForm() {
    if (document.getElementById(pref_id + 'hidcode').value == '') { cntrl = pref_id + 'txtShapeCode'; ShowMsgBox('Load a Shape'); return false; }
    return true;
}
</script>
</asp:Content>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="up1" runat="server"><ContentTemplate>
<asp:HiddenField ID="hidcode" runat="server" />
<asp:HiddenField ID="hidShapeCode" runat="server" />
<asp:HiddenField ID="hidDiamondCode" runat="server" />
<asp:HiddenField ID="hidnewimage" runat="server" />
<asp:HiddenField ID="hidnewimage1" runat="server" />
<asp:HiddenField ID="hid_CTL_ID" runat="server" />
<asp:HiddenField ID="hid_CTL_ID1" runat="server" />
<asp:HiddenField ID="hid_CTL_NEW_ID" runat="server" />
<asp:HiddenField ID="hid_CTL_NEW_ID1" runat="server" />
<table>
<tr><td>Shape Code</td><td><asp:TextBox ID="txtShapeCode" runat="server" MaxLength="20" /> <asp:Button ID="btnLoad" runat="server" Text="Load" /> <asp:Label ID="msg_label" runat="server" /></td></tr>
<tr><td>Shape</td><td><asp:TextBox ID="txtShape" runat="server" /></td></tr>
<tr><td></td><td><asp:CheckBox ID="chkSpecialShape" runat="server" Text="Special Shape" /> <asp:CheckBox ID="chkCutGrade" runat="server" Text="Cut Grade" /> <asp:CheckBox ID="chkAngle" runat="server" Text="Angle" /></td></tr>
<tr><td>Default Top</td><td><asp:TextBox ID="txtShape3" runat="server" /> <ajaxToolkit:AsyncFileUpload ID="AsyncFileUpload3" runat="server" /> <asp:Button ID="btnP2" runat="server" Text="Preview" /></td></tr>
<tr><td>Default Bottom</td><td><asp:TextBox ID="txtShape4" runat="server" /> <ajaxToolkit:AsyncFileUpload ID="AsyncFileUpload4" runat="server" /> <asp:Button ID="btnP3" runat="server" Text="Preview" /></td></tr>
<tr><td>Picture</td><td><asp:RadioButton ID="optShape1" runat="server" GroupName="grpShape" Text="Top" /> <asp:RadioButton ID="optShape2" runat="server" GroupName="grpShape" Text="Bottom" />
 <asp:TextBox ID="txtShape1" runat="server" /> <ajaxToolkit:AsyncFileUpload ID="AsyncFileUpload1" runat="server" /> <asp:Button ID="btnP" runat="server" Text="Preview" /></td></tr>
</table>
<table><tr>
<td valign="top"><asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate><asp:Panel ID="Panel2" runat="server">Top<br /><asp:Label ID="Literal2" runat="server" /></asp:Panel></ContentTemplate></asp:UpdatePanel></td>
<td valign="top"><asp:UpdatePanel ID="UpdatePanel2" runat="server"><ContentTemplate><asp:Panel ID="Panel3" runat="server">Bottom<br /><asp:Label ID="Literal3" runat="server" /></asp:Panel></ContentTemplate></asp:UpdatePanel></td>
<td valign="top"><asp:UpdatePanel ID="UpdatePanel4" runat="server"><ContentTemplate><asp:Panel ID="Panel5" runat="server">Picture<br /><asp:Label ID="Literal5" runat="server" /></asp:Panel></ContentTemplate></asp:UpdatePanel></td>
<td valign="top"><div id="preview"></div></td>
</tr></table>
<table><tr>
<td valign="top">Top pictures (tick the default)
<asp:DataList ID="DataList1" runat="server" DataKeyField="CTL_IMAGE_ID" RepeatColumns="4"><ItemTemplate>
<span id="sp1" runat="server"><%# Eval("IMAGE_NAME") %></span> <asp:CheckBox ID="chkDiamond2" runat="server" /><asp:HiddenField ID="hid_IMAGE_NAME" runat="server" Value='<%# Eval("IMAGE_NAME") %>' />
</ItemTemplate></asp:DataList></td>
<td valign="top">Bottom pictures (tick the default)
<asp:DataList ID="DataList2" runat="server" DataKeyField="CTL_IMAGE_ID" RepeatColumns="4"><ItemTemplate>
<span id="sp2" runat="server"><%# Eval("IMAGE_NAME") %></span> <asp:CheckBox ID="chkDiamond3" runat="server" /><asp:HiddenField ID="hid_IMAGE_NAME1" runat="server" Value='<%# Eval("IMAGE_NAME") %>' />
</ItemTemplate></asp:DataList></td>
</tr></table>
<asp:Button ID="btn_submit" runat="server" Text="Save" OnClientClick="return ValidForm();" />
<asp:Button ID="btnReset" runat="server" Text="Reset" />
<asp:Button ID="btnP1" runat="server" Text="Clear Preview" OnClientClick="document.getElementById('preview').innerHTML=''; return false;" />
<asp:Button ID="btnP4" runat="server" Text="Help" OnClientClick="return false;" />
<asp:Button ID="btnModel1" runat="server" Text="?" />
<asp:Panel ID="ModalPanel" runat="server">Load a shape by its code, type a file name, then choose the .swf file to upload it. Tick one top and one bottom picture as default and save.
<asp:Button ID="btnCan" runat="server" Text="Close" /></asp:Panel>
<ajaxToolkit:ModalPopupExtender ID="mpe" runat="server" TargetControlID="btnModel1" PopupControlID="ModalPanel" CancelControlID="btnCan" />
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
