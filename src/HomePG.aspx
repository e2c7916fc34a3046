<%@ Page Language="vb" Inherits="System.Web.UI.Page" MasterPageFile="~/sytanix_admin.master" Title="Home" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<h3>Welcome</h3>
</asp:Content>
