' Shows the rows returned by the search query stored in Session("Query") in a Telerik RadGrid. It
' hides the primary-key columns and turns one visible cell per row into a hyperlink to
' Session("form_name") that carries those key values as query-string pairs. The first Page_Load
' binds the data and sets ViewState("check"). PreRender uses that flag to skip re-querying on that
' same request, then clears it so later postbacks rebind from the database. ItemCreated and
' ItemDataBound share the param array, and grouping changes adjust a ViewState counter that shifts
' the link cell's index.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Public Class Search_Result
    Inherits System.Web.UI.Page
    Dim objSearch As clsSearch
    Dim dtSerchResult As DataTable
    Dim dvSearchResult As DataView
    Dim params As String = ""
    Dim param_1 As String = ""
    Dim param_2 As String = ""
    Dim param_3 As String = ""
    ''' <summary>
    ''' Key field names split from the comma-separated Session("screen_primary_key_field"). Both
    ''' item handlers refill it on each call.
    ''' </summary>
    Dim param() As String

    ''' <summary>
    ''' On the first request, it redirects anonymous users to the login page. Otherwise it loads and
    ''' binds the query result and keeps a DataView of it in session and in ViewState("check").
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            If Session("LoginUser") Is Nothing Then
                Response.Redirect("Login.aspx")
            End If
            objSearch = New clsSearch
            dtSerchResult = objSearch.getQueryFData(Session("Query").ToString)
            RadGrid1.DataSource = dtSerchResult
            RadGrid1.DataBind()
            dvSearchResult = New DataView(dtSerchResult)
            Session("dvSearchResult") = dvSearchResult
            ' A non-null "check" tells RadGrid1_PreRender that the grid was already bound on this
            ' request.
            Me.ViewState("check") = dvSearchResult
            Me.ViewState("group") = 0
        End If
    End Sub
    Private Sub btnExportTOExel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExportTOExel.Click
        ' IgnorePaging makes the export include every row instead of only the current page.
        ' ExportToWord below does the same.
        RadGrid1.ExportSettings.IgnorePaging = True
        RadGrid1.MasterTableView.ExportToExcel()
    End Sub

    ''' <summary>
    ''' Keeps a count of active group levels in ViewState("Group"): ungrouping lowers it by one and
    ''' any other action raises it. ItemDataBound adds this count to the link cell index.
    ''' </summary>
    Private Sub RadGrid1_GroupsChanging(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridGroupsChangingEventArgs) Handles RadGrid1.GroupsChanging
        If e.Action = GridGroupsChangingAction.Ungroup Then
            Me.ViewState("Group") = Me.ViewState("Group") - 1
        Else : Me.ViewState("Group") = Me.ViewState("Group") + 1
        End If
        RadGrid1.MasterTableView.Rebind()
    End Sub
    ''' <summary>
    ''' Builds the row hyperlink from the cell text when an item is created, so the link also
    ''' appears on items recreated from view state without a data item.
    ''' </summary>
    Private Sub RadGrid1_ItemCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles RadGrid1.ItemCreated
        Dim params As String = ""
        params = Session("screen_primary_key_field").ToString
        Dim i As Integer
        If Session("screen_primary_key_field") IsNot Nothing Then
            param = Split(Session("screen_primary_key_field").ToString, ",")
        End If

        ' Cells 2 through param.Length-1 hold key values, so they are hidden. With fewer than
        ' three keys this loop does nothing, and the branches below hide the remaining key cells.
        If e.Item.ItemType = GridItemType.AlternatingItem Or e.Item.ItemType = GridItemType.Item Then
            If param IsNot Nothing Then
                For i = 2 To param.Length - 1
                    DirectCast(e.Item, TableRow).Cells(i).Enabled = False
                    DirectCast(e.Item, TableRow).Cells(i).Visible = False
                Next
            End If
        End If
        If e.Item.ItemType = GridItemType.AlternatingItem Or e.Item.ItemType = GridItemType.Item Then

            Dim hyp As New HyperLink
            ' The link text comes from the first cell after the key cells. For example, with
            ' screen_primary_key_field "ID,Code", param.Length is 2, key cells are 2 and 3, and
            ' the text is read from cell 4.
            hyp.Text = DirectCast(e.Item, TableRow).Cells(param.Length + 2).Text

            If param.Length = 1 Then
                ' With one key "ID" and a cell 2 value of 17, the URL is form_name?ID=17.
                hyp.NavigateUrl = Session("form_name").ToString & "?" & param(0) & "=" & DirectCast(e.Item, TableRow).Cells(2).Text
                DirectCast(e.Item, TableRow).Cells(2).Enabled = False
                DirectCast(e.Item, TableRow).Cells(2).Visible = False
            ElseIf param.Length = 2 Then
                hyp.NavigateUrl = Session("form_name").ToString & "?" & param(0) & "=" & DirectCast(e.Item, TableRow).Cells(2).Text & "&" & param(1) & "=" & DirectCast(e.Item, TableRow).Cells(3).Text
                DirectCast(e.Item, TableRow).Cells(2).Enabled = False
                DirectCast(e.Item, TableRow).Cells(3).Enabled = False
                DirectCast(e.Item, TableRow).Cells(2).Visible = False
                DirectCast(e.Item, TableRow).Cells(3).Visible = False
            ElseIf param.Length = 3 Then
                hyp.NavigateUrl = Session("form_name").ToString & "?" & param(0) & "=" & DirectCast(e.Item, TableRow).Cells(2).Text & "&" & param(1) & "=" & DirectCast(e.Item, TableRow).Cells(3).Text & "&" & param(2) & "=" & DirectCast(e.Item, TableRow).Cells(4).Text
                DirectCast(e.Item, TableRow).Cells(2).Enabled = False
                DirectCast(e.Item, TableRow).Cells(2).Visible = False
                DirectCast(e.Item, TableRow).Cells(3).Enabled = False
                DirectCast(e.Item, TableRow).Cells(3).Visible = False
                DirectCast(e.Item, TableRow).Cells(4).Enabled = False
                DirectCast(e.Item, TableRow).Cells(4).Visible = False
            ElseIf param.Length >= 4 Then
                hyp.NavigateUrl = Session("form_name").ToString & "?" & param(0) & "=" & DirectCast(e.Item, TableRow).Cells(2).Text & "&" & param(1) & "=" & DirectCast(e.Item, TableRow).Cells(3).Text & "&" & param(2) & "=" & DirectCast(e.Item, TableRow).Cells(4).Text & "&" & param(3) & "=" & DirectCast(e.Item, TableRow).Cells(5).Text
                For i = 2 To param.Length - 1
                    DirectCast(e.Item, TableRow).Cells(i).Enabled = False
                    DirectCast(e.Item, TableRow).Cells(i).Visible = False
                Next i
            End If
            ' The hyperlink is added to the same cell whose text it copied.
            DirectCast(e.Item, TableRow).Cells(param.Length + 2).Controls.Add(hyp)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the hyperlink while data binding. Here the key values come from the bound data item
    ''' by field name rather than by cell position, so column order does not affect the URL.
    ''' </summary>
    Private Sub RadGrid1_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles RadGrid1.ItemDataBound
        Dim params As String = ""
        params = Session("screen_primary_key_field").ToString
        Dim i As Integer
        If Session("screen_primary_key_field") IsNot Nothing Then
            param = Split(Session("screen_primary_key_field").ToString, ",")
        End If

        If e.Item.ItemType = GridItemType.AlternatingItem Or e.Item.ItemType = GridItemType.Item Then
            If param IsNot Nothing Then
                For i = 2 To param.Length - 1
                    DirectCast(e.Item, TableRow).Cells(i).Enabled = False
                    DirectCast(e.Item, TableRow).Cells(i).Visible = False
                Next
            End If
        End If

        If e.Item.ItemType = GridItemType.AlternatingItem Or e.Item.ItemType = GridItemType.Item Then
            Dim hyp As New HyperLink
            ' Each group level adds one cell at the front of a row, so the group count from
            ' ViewState("Group") is added to the index. With two keys and one grouping, the text
            ' is taken from cell 5.
            hyp.Text = DirectCast(e.Item, TableRow).Cells(param.Length + 2 + Me.ViewState("Group")).Text


            If param.Length = 1 Then
                ' DataBinder.Eval looks up the named field on the row's data item. The field name
                ' in param(0) must match a column of the query result.
                hyp.NavigateUrl = Session("form_name").ToString & "?" & param(0) & "=" & DataBinder.Eval(e.Item.DataItem, param(0)).ToString()
                DirectCast(e.Item, TableRow).Cells(2).Enabled = False
                DirectCast(e.Item, TableRow).Cells(2).Visible = False
            ElseIf param.Length = 2 Then
                hyp.NavigateUrl = Session("form_name").ToString & "?" & param(0) & "=" & DataBinder.Eval(e.Item.DataItem, param(0)).ToString() & "&" & param(1) & "=" & DataBinder.Eval(e.Item.DataItem, param(1)).ToString()
                DirectCast(e.Item, TableRow).Cells(2).Enabled = False
                DirectCast(e.Item, TableRow).Cells(3).Enabled = False
                DirectCast(e.Item, TableRow).Cells(2).Visible = False
                DirectCast(e.Item, TableRow).Cells(3).Visible = False
            ElseIf param.Length = 3 Then
                hyp.NavigateUrl = Session("form_name").ToString & "?" & param(0) & "=" & DataBinder.Eval(e.Item.DataItem, param(0)).ToString() & "&" & param(1) & "=" & DataBinder.Eval(e.Item.DataItem, param(1)).ToString() & "&" & param(2) & "=" & DataBinder.Eval(e.Item.DataItem, param(2)).ToString()
                DirectCast(e.Item, TableRow).Cells(2).Enabled = False
                DirectCast(e.Item, TableRow).Cells(2).Visible = False
                DirectCast(e.Item, TableRow).Cells(3).Enabled = False
                DirectCast(e.Item, TableRow).Cells(3).Visible = False
                DirectCast(e.Item, TableRow).Cells(4).Enabled = False
                DirectCast(e.Item, TableRow).Cells(4).Visible = False
            ElseIf param.Length >= 4 Then
                hyp.NavigateUrl = Session("form_name").ToString & "?" & param(0) & "=" & DataBinder.Eval(e.Item.DataItem, param(0)).ToString() & "&" & param(1) & "=" & DataBinder.Eval(e.Item.DataItem, param(1)).ToString() & "&" & param(2) & "=" & DataBinder.Eval(e.Item.DataItem, param(2)).ToString() & "&" & param(3) & "=" & DataBinder.Eval(e.Item.DataItem, param(3)).ToString()
                For i = 2 To param.Length - 1
                    DirectCast(e.Item, TableRow).Cells(i).Enabled = False
                    DirectCast(e.Item, TableRow).Cells(i).Visible = False
                Next i
            End If
            DirectCast(e.Item, TableRow).Cells(param.Length + 2 + Me.ViewState("Group")).Controls.Add(hyp)

        End If
    End Sub
    ''' <summary>
    ''' Paging rebinds the grid; the rebinding itself is handled in PreRender.
    ''' </summary>
    Private Sub RadGrid1_PageIndexChanged(ByVal source As Object, ByVal e As Telerik.Web.UI.GridPageChangedEventArgs) Handles RadGrid1.PageIndexChanged
        RadGrid1.MasterTableView.Rebind()
    End Sub
    ''' <summary>
    ''' When "check" is absent, which is every postback after the first render, the query is run
    ''' again and the grid is rebound. Otherwise the bind from Page_Load is reused and the flag is
    ''' cleared. In both cases render columns 2 and 3 are hidden once the grid has more than two
    ''' columns.
    ''' </summary>
    Private Sub RadGrid1_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadGrid1.PreRender
        If Me.ViewState("check") Is Nothing Then
            objSearch = New clsSearch
            dtSerchResult = objSearch.getQueryFData(Session("Query").ToString)
            RadGrid1.DataSource = dtSerchResult
            RadGrid1.DataBind()
            dvSearchResult = New DataView(dtSerchResult)
            ' The session copy of the DataView is refreshed along with the grid data.
            Session("dvSearchResult") = dvSearchResult

            If RadGrid1.MasterTableView.RenderColumns.Length > 2 Then
                RadGrid1.MasterTableView.RenderColumns(2).Display = False
                RadGrid1.MasterTableView.RenderColumns(3).Display = False
            End If
        Else
            If RadGrid1.MasterTableView.RenderColumns.Length > 2 Then
                RadGrid1.MasterTableView.RenderColumns(2).Display = False
                RadGrid1.MasterTableView.RenderColumns(3).Display = False
            End If
            Me.ViewState("check") = Nothing
        End If
    End Sub

    Protected Sub btnExportToWord_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExportToWord.Click
        RadGrid1.ExportSettings.IgnorePaging = True
        RadGrid1.MasterTableView.ExportToWord()
    End Sub

    Protected Sub btnBackToSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBackToSearch.Click
        ' Passes the current FormID through so the search page reopens the same form.
        Response.Redirect("search_utility.aspx?FormID=" + Request.QueryString("FormID"))
    End Sub

    Protected Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        ' Session keys are not case-sensitive, so this is the same form_name used as the hyperlink
        ' target.
        Response.Redirect(Session("FORM_NAME"))
    End Sub
End Class
