' Lists invoices for one school, chosen from the schools in the user's session, filtered by the
' entered date, invoice and venue values, in a Telerik RadGrid with Excel export. A search stores
' its result table in ViewState("check"), and the grid's PreRender handler binds from that table
' on every request, so the grid survives paging and grouping postbacks. When no result is stored,
' PreRender hides the grid and the export button. During export, a footer row, a title row and a
' separator row are added to the worksheet.
Imports CALRIVEX.ClsConnection
Imports System.Data.SqlClient
Imports Telerik.Web.UI
Public Class MisInvoice
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Created fresh on every request by fnInitialize, which Page_Load calls before any handler
    ''' uses it.
    ''' </summary>
    Dim objInvoice As clsInvoice
#Region "PAGE LOAD"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        fnInitialize()
        If Page.IsPostBack = False Then
            fnFillDropDown()

            ViewState("Sort_expre") = ""
            ViewState("sortOrder") = ""
        End If

        ' Registered on postbacks too, so the client script runs after every render.
        System.Web.UI.ScriptManager.RegisterStartupScript(Page, Page.GetType(), "tab", "addEventToControls();", True)
    End Sub
    Private Sub fnInitialize()
        objInvoice = New clsInvoice
    End Sub
    Private Sub fnFillDropDown()
        Dim dt As DataTable = objInvoice.Search_School(0)
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                Dim Dv As New DataView(dt)
                ' Session("SCHOOL") holds IDs joined by underscores, such as "3_7", which becomes
                ' "3,7" and gives the filter "SCH_MST_ID in(3,7)".
                Dim strSchool As String = Session("SCHOOL").ToString.Replace("_", ",")
                Dv.RowFilter = "SCH_MST_ID in(" + strSchool + ")"
                Dim dtSch As DataTable = Dv.ToTable()
                fncFillDropDownListWithDt(ddl_Sch, dtSch, "SCHOOL_LOC", "SCH_MST_ID", "")
                ' Preselects the second item, the first school, when the list holds one.
                If ddl_Sch.Items.Count > 1 Then
                    ddl_Sch.SelectedValue = ddl_Sch.Items(1).Value
                End If
            End If
        End If
    End Sub

    Private Sub RadGrid1_PageIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridPageChangedEventArgs) Handles RadGrid1.PageIndexChanged
        RadGrid1.MasterTableView.Rebind()
    End Sub

    Private Sub RadGrid1_GroupsChanging(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridGroupsChangingEventArgs) Handles RadGrid1.GroupsChanging
        If e.Action = Telerik.Web.UI.GridGroupsChangingAction.Ungroup Then
            ' Counts grouping changes: an ungroup lowers the count and any other action raises it.
            ViewState("Group") = ViewState("Group") - 1
        Else
            ViewState("Group") = ViewState("Group") + 1
        End If
        RadGrid1.MasterTableView.Rebind()
    End Sub

    Private Sub RadGrid1_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadGrid1.PreRender
        ' Binding from the stored table here, not only in the search handler, keeps the rows
        ' available after postbacks that do not run a search.
        If ViewState("check") Is Nothing Then
            RadGrid1.ShowGroupPanel = False
            RadGrid1.DataSource = Nothing
            RadGrid1.DataBind()
            RadGrid1.Visible = False
            btnExportTOExel.Visible = False
        Else

            RadGrid1.Visible = True
            RadGrid1.ShowGroupPanel = True
            RadGrid1.DataSource = ViewState("check")
            RadGrid1.DataBind()
            btnExportTOExel.Visible = True
            btnExportTOExel.Focus()
        End If

    End Sub
    'Handles export to Excel

    Private Sub btnExportTOExel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExportTOExel.Click
        ' Makes the export include all rows, not only the current page.
        RadGrid1.ExportSettings.IgnorePaging = True

        RadGrid1.MasterTableView.ExportToExcel()

    End Sub
#End Region
    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        Dim Invoicedt As New DataTable
        Dim txtFromD As String = txtFrom.Text
        Dim txtToD As String = txtTo.Text
        Dim txtFromIn As String = txtFromI.Text
        Dim txtToIn As String = txtToI.Text
        Dim txtVen As String = txtVenue.Text
        ' The dropdown value is converted to an integer; the date, invoice and venue filters are
        ' passed as the raw text typed in.
        Invoicedt = objInvoice.getMisInvoice(CInt(ddl_Sch.SelectedValue), txtFromD, txtToD, txtFromIn, txtToIn, txtVen)
        ViewState("Invoice") = Invoicedt
        ' A null result and an empty table both clear ViewState("check"), so PreRender also hides
        ' the grid and the export button.
        If Invoicedt Is Nothing Then
            lblmsg.Text = "No Records Found"
            RadGrid1.Visible = False
            RadGrid1.DataSource = Nothing
            RadGrid1.DataBind()
            btnExportTOExel.Visible = False
            ViewState("check") = Nothing
        Else
            If Invoicedt.Rows.Count > 0 Then
                RadGrid1.Visible = True
                RadGrid1.DataSource = Invoicedt
                RadGrid1.DataBind()
                lblmsg.Text = ""
                btnExportTOExel.Visible = True
                ViewState("check") = Invoicedt
                ViewState("group") = 0
            Else
                RadGrid1.Visible = False
                RadGrid1.DataSource = Nothing
                RadGrid1.DataBind()
                lblmsg.Text = "No Records Found"
                btnExportTOExel.Visible = False
                ViewState("check") = Nothing

            End If
        End If
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        ' Reloading the page discards ViewState and the filter inputs, so the search starts over.
        Response.Redirect("MisInvoice.aspx")
    End Sub
    ' Handles footer
    Protected Sub RadGrid1_ExcelMLExportRowCreated(ByVal source As Object, ByVal e As Telerik.Web.UI.GridExcelBuilder.GridExportExcelMLRowCreatedArgs)
        ' Runs as each row is created; with 10 grid items, the check passes once the worksheet
        ' holds 11 rows (the header plus all data rows), so the footer goes after the last row.
        If e.Worksheet.Table.Rows.Count = RadGrid1.Items.Count + 1 Then '+1 for the header row

            Dim newRow As New GridExcelBuilder.RowElement()
            ' Reads the first footer item, whose cells give the footer text for each column.
            Dim footerItem As GridFooterItem = TryCast((TryCast(source, RadGrid)).MasterTableView.GetItems(GridItemType.Footer)(0), GridFooterItem)


            For Each column As GridColumn In (TryCast(source, RadGrid)).MasterTableView.Columns
                Dim cell As New GridExcelBuilder.CellElement()


                Dim value As String = footerItem(column.UniqueName).Text

                ' Empty footer cells render as "&nbsp;" and are written as blank cells.
                cell.Data.DataItem = If(value = "&nbsp;", "", value)
                newRow.Cells.Add(cell)
            Next
            e.Worksheet.Name = "Invoice Details"
            e.Worksheet.Table.Rows.Add(newRow)

            'Add Report Header
            Dim repHead As New GridExcelBuilder.CellElement

            repHead.Data.DataItem = "Invoice Details"
            Dim rowObj As New Telerik.Web.UI.GridExcelBuilder.RowElement
            rowObj.Cells.Add(repHead)
            ' The title spans every column; with 6 cells it merges across 5 more.
            repHead.MergeAcross = e.Row.Cells.Count - 1
            ' Inserting at index 0 moves the existing rows down, and the separator inserted at
            ' index 1 then sits below the title.
            e.Worksheet.Table.Rows.Insert(0, rowObj)

            'Add Report Filters
            Dim repFilter As New GridExcelBuilder.CellElement
            repFilter.Data.DataItem = "================================================"
            Dim RowObj1 As New Telerik.Web.UI.GridExcelBuilder.RowElement
            RowObj1.Cells.Add(repFilter)
            repFilter.MergeAcross = e.Row.Cells.Count - 1
            e.Worksheet.Table.Rows.Insert(1, RowObj1)
            ' The two inserted rows move the header from row 1 to row 3, so the filter range is
            ' shifted to match.
            e.Worksheet.AutoFilter.Range = e.Worksheet.AutoFilter.Range.Replace("R1", "R3")
        End If
    End Sub
End Class
