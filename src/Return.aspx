<%@ Page Language="vb" MasterPageFile="~/sytanix_admin.master" Title="Return" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<h3>Return</h3>
Report numbers: <span id="returnNos"><%= HttpUtility.HtmlEncode(Session("ReturnNos")) %></span>
</asp:Content>
