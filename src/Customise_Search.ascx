<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="Customise_Search.ascx.vb" Inherits="CALRIVEX.Customise_Search" %>
<script runat="server">
    Protected Overrides Sub OnInit(e As EventArgs)
        MyBase.OnInit(e)
        Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "fnSelTab", "function fnSelTab(){document.addEventListener('DOMContentLoaded',function(){showTab('')})}", True)
    End Sub
</script>
<script type="text/javascript">
var cs = '<%= ClientID %>_';
function showTab(t) {
    var h = document.getElementById(cs + 'hidSelTab');
    if (t) h.value = t; else t = h.value;
    if (!t) return false;
    ['Report', 'Display', 'Filter', 'Sort'].forEach(function (n) { document.getElementById(cs + n).style.display = (n == t ? '' : 'none'); });
    return false;
}
function fnValid(id) {
    var c = window.event && window.event.target;
    if (c && c.type == 'checkbox' && c.checked) {
        var l = document.querySelectorAll('#' + cs + 'ChklFilter input[type=checkbox]');
        for (var i = 0; i < l.length; i++) if (l[i] != c) l[i].checked = false;
    }
    return true;
}
function fnToggle(id, hid) { return true; }
</script>
<p><a href="#" onclick="return showTab('Report')">Saved Reports</a> | <a href="#" onclick="return showTab('Display')">Display Columns</a> |
<a href="#" onclick="return showTab('Filter')">Filter</a> | <a href="#" onclick="return showTab('Sort')">Sort</a>
<asp:HiddenField ID="hidSelTab" runat="server" /><asp:HiddenField ID="hidValidate" runat="server" /></p>
<div id="Report" runat="server"><div id="divReport" runat="server">Saved report <asp:DropDownList ID="drdReport" runat="server" /></div></div>
<div id="Display" runat="server"><table><tr>
<td>Columns<div id="divDisplay" runat="server"><asp:CheckBoxList ID="chklDisplay" runat="server" /></div></td>
<td><asp:Button ID="btnDisRight" runat="server" Text="&gt;" /><br /><asp:Button ID="btnDisAllRight" runat="server" Text="&gt;&gt;" /><br />
<asp:Button ID="btnDisLeft" runat="server" Text="&lt;" /><br /><asp:Button ID="btnDisAllLeft" runat="server" Text="&lt;&lt;" /></td>
<td>Shown<div id="divSelDisplay" runat="server"><asp:CheckBoxList ID="chklSelDisplay" runat="server" /></div></td>
<td><asp:Button ID="btnMoveUp" runat="server" Text="Up" /><br /><asp:Button ID="btnMoveDown" runat="server" Text="Down" /></td>
</tr></table></div>
<div id="Filter" runat="server"><table><tr>
<td>Fields<div id="divFilter" runat="server"><asp:CheckBoxList ID="ChklFilter" runat="server" /></div></td>
<td><asp:Button ID="btnConRight" runat="server" Text="&gt;" /></td>
<td><input type="hidden" id="hidConId" runat="server" /><asp:Label ID="lblCondition" runat="server" Font-Bold="true" />
<div id="divNumCond" runat="server" visible="false">
<asp:RadioButton ID="rdNumNull" runat="server" GroupName="NumCond" AutoPostBack="true" Text="Is Null" />
<asp:RadioButton ID="rdNumNotNull" runat="server" GroupName="NumCond" AutoPostBack="true" Text="Is Not Null" />
<asp:RadioButton ID="rdNumEqual" runat="server" GroupName="NumCond" AutoPostBack="true" Text="Is Equal to" />
<asp:RadioButton ID="rdNumNotEqual" runat="server" GroupName="NumCond" AutoPostBack="true" Text="Is Not Equal to" />
<asp:RadioButton ID="rdNumGreater" runat="server" GroupName="NumCond" AutoPostBack="true" Text="Is Greater than" />
<asp:RadioButton ID="rdNumLess" runat="server" GroupName="NumCond" AutoPostBack="true" Text="Is Less than" />
<asp:RadioButton ID="rdNumBetween" runat="server" GroupName="NumCond" AutoPostBack="true" Text="Is Between" /></div>
<div id="divStrCond" runat="server" visible="false">
<asp:RadioButton ID="rdStrNull" runat="server" GroupName="StrCond" AutoPostBack="true" Text="Is Null" />
<asp:RadioButton ID="rdStrNotNull" runat="server" GroupName="StrCond" AutoPostBack="true" Text="Is Not Null" />
<asp:RadioButton ID="rdStrEqualTo" runat="server" GroupName="StrCond" AutoPostBack="true" Text="Is Equal to" />
<asp:RadioButton ID="rdStrNotEqualTo" runat="server" GroupName="StrCond" AutoPostBack="true" Text="Is Not Equal to" />
<asp:RadioButton ID="rdStrStart" runat="server" GroupName="StrCond" AutoPostBack="true" Text="Start with" />
<asp:RadioButton ID="rdStrNotStart" runat="server" GroupName="StrCond" AutoPostBack="true" Text="Not Start with" /><br />
<asp:RadioButton ID="rdStrContain" runat="server" GroupName="StrCond" AutoPostBack="true" Text="Contain" />
<asp:RadioButton ID="rdStrNotContain" runat="server" GroupName="StrCond" AutoPostBack="true" Text="Not Contain" />
<asp:RadioButton ID="rdStrEnd" runat="server" GroupName="StrCond" AutoPostBack="true" Text="End" />
<asp:RadioButton ID="rdStrNotEnd" runat="server" GroupName="StrCond" AutoPostBack="true" Text="Not End" />
<asp:RadioButton ID="rdStrOneOf" runat="server" GroupName="StrCond" AutoPostBack="true" Text="One of" />
<asp:RadioButton ID="rdStrNotOneOf" runat="server" GroupName="StrCond" AutoPostBack="true" Text="Not One of" /></div>
<div id="divText" runat="server" visible="false"><asp:Label ID="lblCon_1" runat="server" /> <asp:TextBox ID="txtCon_1" runat="server" />
<asp:Label ID="lblCon_2" runat="server" /> <asp:TextBox ID="txtCon_2" runat="server" /></div>
<div id="divCondition" runat="server"><asp:CheckBoxList ID="chkCondition" runat="server" /></div>
<div id="divCon" runat="server" visible="false"><asp:Label ID="lblCon" runat="server" /> <asp:TextBox ID="txtCon" runat="server" /></div>
<div id="divBtnAdd" runat="server"><asp:Button ID="btnAddCon" runat="server" Text="Add Condition" /></div>
</td></tr></table>
<div id="div1" runat="server">
<asp:GridView ID="gvCondition" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="Label" HeaderText="Label" />
<asp:BoundField DataField="Field" HeaderText="Field" />
<asp:BoundField DataField="Condition" HeaderText="Condition" />
<asp:TemplateField HeaderText="And (unticked: Or)"><ItemTemplate><asp:CheckBox ID="chkCon" runat="server" Checked='<%# Eval("LogicalCon").ToString() = "Y" %>' />
<asp:HiddenField ID="hidCrit" runat="server" Value='<%# Eval("Crit") %>' /><asp:HiddenField ID="hidConType" runat="server" Value='<%# Eval("ConType") %>' />
<asp:HiddenField ID="hidCon" runat="server" Value='<%# Eval("Con") %>' /><asp:HiddenField ID="hidData_Field" runat="server" Value='<%# Eval("Data_Field") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:LinkButton ID="lnkRemove" runat="server" Text="Remove" CommandName='<%# Eval("Label") %>' /></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView></div>
<div id="divModifyQuery" runat="server"><asp:Button ID="btnModQuery" runat="server" Text="Combine Conditions" /> <asp:TextBox ID="txtSelCon" runat="server" Width="400" /></div>
</div>
<div id="Sort" runat="server"><table><tr>
<td>Fields<div id="divSort" runat="server"><asp:CheckBoxList ID="ChklSort" runat="server" /></div></td>
<td><asp:Button ID="btnSrtRight" runat="server" Text="&gt;" /><br /><asp:Button ID="btnSrtAllRight" runat="server" Text="&gt;&gt;" /><br />
<asp:Button ID="btnSrtLeft" runat="server" Text="&lt;" /><br /><asp:Button ID="btnSrtAllLeft" runat="server" Text="&lt;&lt;" /></td>
<td>Sort by<div id="divSelSort" runat="server"><asp:CheckBoxList ID="ChklSelSort" runat="server" />
<asp:Repeater ID="rptSelSort" runat="server"><ItemTemplate><div><asp:CheckBox ID="chkSort" runat="server" Text='<%# Eval("DISPLAY_FIELD_NAME") %>' />
<asp:HiddenField ID="hidField" runat="server" Value='<%# Eval("FIELD_NAME") %>' /><asp:HiddenField ID="hidImage" runat="server" />
<asp:ImageButton ID="imgSort" runat="server" AlternateText="asc/desc" /></div></ItemTemplate></asp:Repeater></div></td>
</tr></table></div>
<p>Save as report <asp:TextBox ID="txtReportName" runat="server" MaxLength="100" />
<asp:Button ID="btnSearch" runat="server" Text="Search" /> <asp:Button ID="btnBack" runat="server" Text="Back" /> <asp:Button ID="btnReset" runat="server" Text="Reset" /></p>
