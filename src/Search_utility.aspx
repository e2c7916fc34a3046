<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Search_utility.aspx.vb" Inherits="CALRIVEX.Search_utility" MasterPageFile="~/sytanix_admin.master" Title="Search" %>
<%@ Register Src="~/Customise_Search.ascx" TagPrefix="uc" TagName="Customise_Search" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:UpdatePanel ID="upMain" runat="server"><ContentTemplate>
<uc:Customise_Search ID="Search" runat="server" />
<asp:Button ID="Btn_New" runat="server" Text="New" /> <asp:Button ID="btn_reset" runat="server" Text="Reset" />
</ContentTemplate></asp:UpdatePanel>
</asp:Content>
