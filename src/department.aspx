<%@ Page Language="vb" MasterPageFile="~/sytanix_admin.master" Title="Department" %>
<%@ Import Namespace="System.Data" %>
<%@ Import Namespace="CALRIVEX" %>
<script runat="server">
    ' The department list in its saved order; parameter_index.aspx?page=2 reorders it from this query.
    Sub Page_Load()
        Session("RESULT_QUERY") = "SELECT DM.Dept_Mst_Id, DM.Dept_Code, DM.Dept_Name, DM.Dept_Order, DM.Mobile FROM COM_DEPARTMENT_MST_T DM WHERE DM.Dept_Mst_Id > 0 ORDER BY DM.Dept_Order, DM.Dept_Mst_Id"
        gvDept.DataSource = SQLHelper.ExecuteDataTable(CommandType.Text, Session("RESULT_QUERY").ToString())
        gvDept.DataBind()
    End Sub
</script>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:GridView ID="gvDept" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="Dept_Code" HeaderText="Code" />
<asp:BoundField DataField="Dept_Name" HeaderText="Department" />
<asp:BoundField DataField="Dept_Order" HeaderText="Order" />
<asp:BoundField DataField="Mobile" HeaderText="Mobile" />
</Columns>
</asp:GridView>
<a href="parameter_index.aspx?page=2">Order</a>
</asp:Content>
