' Lets the user pick a location and optionally type a report number, then lists the matching
' report numbers from ObjCommon.getReportNos in a paged grid. The same query copies the first
' row's "Available" value into a text box. A new clsCommon is created on every request in
' Page_Load, before any event handler uses it. The load button, the page-size change and pager
' clicks all go through bindGrid, which caches the table in ViewState and sets the row count and
' current page that the grid footer reads to build its page links.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DataDynamics.Reports
Imports DataDynamics.Reports.Graphics
' --------------------------------------------------------------------
' Class   : Check_Report_No
' ClassID : Page_Load
' --------------------------------------------------------------------
Public Class Check_Report_No
    Inherits System.Web.UI.Page
#Region "Form Level Variable Declaration"
    Private ObjCommon As clsCommon
#End Region
#Region "PageLoad Methods"
    '/// <DevComments>
    '/// <Method>Page_Load</Method>
    '/// <Arguments> Sender , EventArgs e </Arguments>
    '/// </DevComments>

    Dim pageSize As Integer = 20  'Define number of records to display per page.
    ''' <summary>
    ''' Row count of the last bound table; bindGrid sets it before DataBind so the footer can work
    ''' out the page count, and it starts at 0 on every request.
    ''' </summary>
    Dim _TotalRowCount As Integer = 0
    ''' <summary>
    ''' One-based page number, set by bindGrid and compared against page numbers in the footer.
    ''' </summary>
    Dim _CurrentPage As Object = 1
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Must run on postbacks too, because every event handler calls ObjCommon after Load.
        Initialization()
        If Not Page.IsPostBack Then

            ' Only on first load, so postbacks keep the user's selected location.
            Call Fill_Combo()
        End If
    End Sub
#End Region
#Region "Private Function"
    '/// <DevComments>
    '/// <Method>Fill_Combo</Method>
    '/// <Arguments> </Arguments>
    '/// <Purpose>
    '///     1. This method for Fill combobox as per table.
    '/// </Purpose>   
    '/// </DevComments>
    Protected Sub Fill_Combo()
        Dim DT As New DataTable
        DT = ObjCommon.getLocation()
        Call ModComm.fncFillDropDownListWithDt(ddlLocation, DT, "LoCATION_Name", "Location_Mst_Id", "")
    End Sub


    '/// <Summary>
    '///     1. This method for Initialization.
    '/// </Summary>   
    Protected Sub Initialization()
        ObjCommon = New clsCommon()
    End Sub
#End Region
#Region "Private EVENTS"
    '/// <DevComments>
    '/// <Event>btnload_Click</Event>
    '/// </DevComments>

    Private Sub btnload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnload.Click

        Dim dt As New DataTable
        Dim loc As Integer
        Dim rno As String
        ' Index 0 counts as no location chosen, and 0 is sent as the location filter.
        If ddlLocation.SelectedIndex <> 0 Then
            loc = CInt(ddlLocation.SelectedValue)

        Else
            loc = 0
        End If

        If txtReport.Text <> "" Then
            rno = txtReport.Text
        Else
            rno = ""

        End If
        Call bindGrid(1, loc, rno)

    End Sub

    Protected Sub PageSize_Changed(ByVal sender As Object, ByVal e As EventArgs)
        ' Restarts at page 1 using the current filter values.
        Call bindGrid(1, CInt(ddlLocation.SelectedValue), txtReport.Text)
    End Sub

    Public Sub generatePager(totalRowCount As Integer, pageSize As Integer, currentPage As Integer)
    End Sub
    Protected Sub dlPager_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs)
        ' CommandArgument holds the page number taken from the pager item's value.
        If e.CommandName = "PageNo" Then
            Dim loc As Integer
            Dim rno As String
            If ddlLocation.SelectedIndex <> 0 Then
                loc = ddlLocation.SelectedValue

            Else
                loc = 0
            End If

            If txtReport.Text <> "" Then
                rno = txtReport.Text
            Else
                rno = ""

            End If
            Call bindGrid(Convert.ToInt32(e.CommandArgument), loc, rno)
        End If
    End Sub

    Private Sub gvReportNumber_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles gvReportNumber.PageIndexChanging

        gvReportNumber.PageIndex = e.NewPageIndex
        ' Rebinds from the cached table without querying again; NewPageIndex is zero-based.
        gvReportNumber.DataSource = DirectCast(Me.ViewState("dtReportNos"), DataTable)
        gvReportNumber.DataBind()


    End Sub
    ''' <summary>
    ''' <Method>bindGrid</Method>
    ''' <Arguments></Arguments>
    ''' <Purpose>
    '''     1. This method for assign data to grid.
    ''' </Purpose>   
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub bindGrid(ByVal currentPage As Integer, ByVal LOC As Integer, Optional ByVal Report_No As String = "")
        Dim dt As New DataTable
        Dim conn As String
        _CurrentPage = currentPage
        conn = ConfigurationManager.ConnectionStrings("CALRIVEXConnectionString").ConnectionString
        dt = ObjCommon.getReportNos(LOC, Report_No)
        If dt.Rows.Count > 0 Then

            ' Only the first row's Available value is shown.
            txtAvailable.Text = dt.Rows(0)("Available").ToString()
            Me.ViewState("dtReportNos") = dt
            _TotalRowCount = dt.Rows.Count
            ' Converts the one-based page to the grid's zero-based index, e.g. page 3 becomes
            ' index 2.
            gvReportNumber.PageIndex = currentPage - 1
            gvReportNumber.DataSource = dt
            gvReportNumber.DataBind()
        Else
            ' With no rows, both inputs are cleared, the grid is emptied and a message script is
            ' registered; the ViewState table is left as it was.
            txtReport.Text = ""
            txtAvailable.Text = ""
            gvReportNumber.DataSource = Nothing
            gvReportNumber.DataBind()
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('No Record Found.','Check_Report_No.aspx');", True)
            Exit Sub
        End If
    End Sub

    Private Sub gvReportNumber_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles gvReportNumber.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
        ElseIf e.Row.RowType = DataControlRowType.Footer Then
            Dim pagerSize As Integer = 3 'Define No of Records wants to display as set.
            ' Rounds up, e.g. 45 rows at 20 per page gives 2.25, so 3 pages.
            Dim pageCount As Integer = Math.Ceiling(New Decimal(_TotalRowCount) / New Decimal(pageSize))
            ' Centres a window of pagerSize links on the current page; half of 3 floors to 1, so
            ' page 5 starts at 4.
            Dim startPage As Integer = Math.Max(_CurrentPage - CInt(Math.Floor(New Decimal(pagerSize) / New Decimal(2))), 1)
            Dim endPage As Integer = Math.Min(startPage + pagerSize - 1, pageCount)
            ' Near the end, the window is shifted back; with current page 5 of 5, end becomes 5
            ' and start becomes 3, showing pages 3 to 5.
            If startPage + pagerSize - 1 > pageCount Then
                endPage = Math.Min(_CurrentPage + CInt(Math.Floor(New Decimal(pagerSize) / New Decimal(2))), pageCount)
                startPage = Math.Max(endPage - pagerSize + 1, 1)
            End If
            Dim pgItems As List(Of ListItem) = New List(Of ListItem)()
            'Add First Page
            If startPage <> 1 Then
                ' The third ListItem argument disables the link for the page already shown.
                pgItems.Add(New ListItem("First", "1", _CurrentPage <> 1))
            End If

            For i As Integer = startPage To endPage
                pgItems.Add(New ListItem(i.ToString(), i.ToString(), _CurrentPage <> i))
            Next

            If endPage <> pageCount Then
                pgItems.Add(New ListItem("Last", pageCount.ToString(), _CurrentPage <> pageCount))
            End If
            ' dlPager sits in the footer row, and its commands are handled by dlPager_ItemCommand.
            DirectCast(e.Row.FindControl("dlPager"), DataList).DataSource = pgItems
            DirectCast(e.Row.FindControl("dlPager"), DataList).DataBind()
            Exit Sub
        End If
    End Sub
#End Region
End Class
