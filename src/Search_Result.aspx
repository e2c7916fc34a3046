<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Search_Result.aspx.vb" Inherits="CALRIVEX.Search_Result" MasterPageFile="~/sytanix_admin.master" Title="Search Result" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<telerik:RadScriptBlock ID="RadScriptBlock1" runat="server"></telerik:RadScriptBlock>
<p><asp:Button ID="btnExportTOExel" runat="server" Text="Export to Excel" /> <asp:Button ID="btnExportToWord" runat="server" Text="Export to Word" />
<asp:Button ID="btnTemplate" runat="server" Text="Template" Visible="false" />
<asp:Button ID="btnBackToSearch" runat="server" Text="Back to Search" /> <asp:Button ID="btnBack" runat="server" Text="Back" /></p>
<telerik:RadGrid ID="RadGrid1" runat="server" AutoGenerateColumns="true" AllowPaging="true" PageSize="10" ShowGroupPanel="true" />
</asp:Content>
