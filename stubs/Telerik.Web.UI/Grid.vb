' Stand-in for Telerik.Web.UI (RadGrid with columns, items, paging, grouping, footer and export), written from the project's callers.
Imports System.Text.RegularExpressions

Namespace Telerik.Web.UI

    Public Enum GridItemType
        Item
        AlternatingItem
        Header
        Footer
        Pager
        GroupHeader
    End Enum

    Public Enum GridAggregateFunction
        None
        Sum
        Count
        Avg
        Min
        Max
    End Enum

    Public Enum GridGroupsChangingAction
        Group
        Ungroup
    End Enum

    Public Class GridColumn
        Private _name As String = ""
        Public Property HeaderText As String
        Public Property FooterText As String = ""
        Public Property Display As Boolean = True
        Public Property Visible As Boolean = True
        Public Property Aggregate As GridAggregateFunction
        Public ReadOnly Property HeaderStyle As New TableItemStyle
        Public ReadOnly Property ItemStyle As New TableItemStyle
        Public ReadOnly Property FooterStyle As New TableItemStyle
        Friend IsData As Boolean = True

        Public Property UniqueName As String
            Get
                Return If(_name <> "", _name, Field)
            End Get
            Set(v As String)
                _name = v
            End Set
        End Property

        Friend Overridable ReadOnly Property Field As String
            Get
                Return ""
            End Get
        End Property

        Friend ReadOnly Property Title As String
            Get
                Return If(HeaderText, Field)
            End Get
        End Property

        Friend Overridable Sub InitCell(cell As TableCell, item As GridItem)
        End Sub

        Friend Overridable Sub BindCell(cell As TableCell, item As GridItem)
        End Sub

        Friend Overridable Function Format(v As Object) As String
            Return If(v Is Nothing OrElse IsDBNull(v), "", v.ToString())
        End Function
    End Class

    Public Class GridBoundColumn
        Inherits GridColumn
        Public Property DataField As String = ""
        Public Property DataFormatString As String = ""

        Friend Overrides ReadOnly Property Field As String
            Get
                Return DataField
            End Get
        End Property

        Friend Overrides Function Format(v As Object) As String
            If DataFormatString = "" OrElse v Is Nothing OrElse IsDBNull(v) Then Return MyBase.Format(v)
            Return String.Format(DataFormatString, v)
        End Function

        ''' <summary>
        ''' Values are always HTML-encoded here, while RadGrid's GridBoundColumn encodes only when
        ''' its HtmlEncode property is set.
        ''' </summary>
        Friend Overrides Sub BindCell(cell As TableCell, item As GridItem)
            Dim s = Format(DataBinder.Eval(item.DataItem, DataField))
            cell.Text = If(s = "", "&nbsp;", HttpUtility.HtmlEncode(s))
        End Sub
    End Class

    Public Class GridHyperLinkColumn
        Inherits GridColumn
        Public Property DataTextField As String = ""
        Public Property DataTextFormatString As String = ""
        <TypeConverter(GetType(StringArrayConverter))>
        Public Property DataNavigateUrlFields As String() = {}
        Public Property DataNavigateUrlFormatString As String = ""
        Public Property Text As String = ""
        Public Property NavigateUrl As String = ""
        Public Property Target As String = ""

        Friend Overrides ReadOnly Property Field As String
            Get
                Return DataTextField
            End Get
        End Property

        Friend Overrides Sub BindCell(cell As TableCell, item As GridItem)
            Dim h As New HyperLink With {.Text = Text, .NavigateUrl = NavigateUrl, .Target = Target}
            If DataTextField <> "" Then
                Dim v = DataBinder.Eval(item.DataItem, DataTextField)
                h.Text = HttpUtility.HtmlEncode(If(DataTextFormatString = "", Format(v), String.Format(DataTextFormatString, v)))
            End If
            If DataNavigateUrlFields.Length > 0 Then
                h.NavigateUrl = String.Format(DataNavigateUrlFormatString, DataNavigateUrlFields.Select(Function(f) DataBinder.Eval(item.DataItem, f.Trim())).ToArray())
            End If
            cell.Controls.Add(h)
        End Sub
    End Class

    Public Class GridTemplateColumn
        Inherits GridColumn
        Public Property DataField As String = ""

        <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(GridDataItem))>
        Public Property ItemTemplate As ITemplate

        Friend Overrides ReadOnly Property Field As String
            Get
                Return DataField
            End Get
        End Property

        Friend Overrides Sub InitCell(cell As TableCell, item As GridItem)
            If TypeOf item Is GridDataItem AndAlso ItemTemplate IsNot Nothing Then ItemTemplate.InstantiateIn(cell)
        End Sub
    End Class

    Public Class GridItem
        Inherits TableRow
        Implements INamingContainer, IDataItemContainer
        Private ReadOnly _owner As RadGrid, _type As GridItemType, _data As Object, _index As Integer

        Public Sub New(owner As RadGrid, type As GridItemType, data As Object, index As Integer)
            _owner = owner : _type = type : _data = data : _index = index
        End Sub

        Public ReadOnly Property ItemType As GridItemType
            Get
                Return _type
            End Get
        End Property

        Public ReadOnly Property DataItem As Object Implements IDataItemContainer.DataItem
            Get
                Return _data
            End Get
        End Property

        Public ReadOnly Property ItemIndex As Integer Implements IDataItemContainer.DataItemIndex, IDataItemContainer.DisplayIndex
            Get
                Return _index
            End Get
        End Property

        ''' <summary>
        ''' A unique name with no matching cell gives Nothing in this stub, unlike RadGrid, which
        ''' throws a GridException.
        ''' </summary>
        Default Public ReadOnly Property Cell(uniqueName As String) As TableCell
            Get
                Dim i = Array.FindIndex(_owner.MasterTableView.RenderColumns, Function(c) c.UniqueName = uniqueName)
                Return If(i >= 0 AndAlso i < Cells.Count, Cells(i), Nothing)
            End Get
        End Property
    End Class

    Public Class GridDataItem
        Inherits GridItem
        Public Sub New(owner As RadGrid, type As GridItemType, data As Object, index As Integer)
            MyBase.New(owner, type, data, index)
        End Sub
    End Class

    Public Class GridFooterItem
        Inherits GridItem
        Public Sub New(owner As RadGrid)
            MyBase.New(owner, GridItemType.Footer, Nothing, -1)
        End Sub
    End Class

    <ParseChildren(True), PersistChildren(False)>
    Public Class GridTableView
        Private ReadOnly _owner As RadGrid
        Friend _render As GridColumn() = {}
        Public Property AutoGenerateColumns As Boolean = True
        Public Property ShowFooter As Boolean

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Columns As New List(Of GridColumn)

        Public Sub New(owner As RadGrid)
            _owner = owner
        End Sub

        Public ReadOnly Property RenderColumns As GridColumn()
            Get
                Return _render
            End Get
        End Property

        ''' <summary>
        ''' Rebind only runs DataBind again on the DataSource already set, because this stub has no
        ''' NeedDataSource event, which RadGrid raises on Rebind to fetch the data.
        ''' </summary>
        Public Sub Rebind()
            _owner.DataBind()
        End Sub

        Public Sub ExportToExcel()
            _owner._export = "xls"
        End Sub

        Public Sub ExportToWord()
            _owner._export = "doc"
        End Sub

        Public Function GetItems(ParamArray types As GridItemType()) As GridItem()
            Return _owner._all.Where(Function(i) types.Contains(i.ItemType)).ToArray()
        End Function
    End Class

    Public Class GridExportSettings
        Public Property IgnorePaging As Boolean
        Public Property FileName As String = "RadGridExport"
    End Class

    Public Class GridItemEventArgs
        Inherits EventArgs
        Public ReadOnly Property Item As GridItem
        Public Sub New(item As GridItem)
            Me.Item = item
        End Sub
    End Class

    Public Class GridPageChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property NewPageIndex As Integer
        Public Sub New(index As Integer)
            NewPageIndex = index
        End Sub
    End Class

    Public Class GridGroupsChangingEventArgs
        Inherits EventArgs
        Public ReadOnly Property Action As GridGroupsChangingAction
        Public ReadOnly Property ColumnName As String
        Public Sub New(action As GridGroupsChangingAction, column As String)
            Me.Action = action : ColumnName = column
        End Sub
    End Class

    Public Delegate Sub GridItemEventHandler(sender As Object, e As GridItemEventArgs)
    Public Delegate Sub GridPageChangedEventHandler(sender As Object, e As GridPageChangedEventArgs)
    Public Delegate Sub GridGroupsChangingEventHandler(sender As Object, e As GridGroupsChangingEventArgs)

    <ParseChildren(True), PersistChildren(False)>
    Public Class RadGrid
        Inherits DataBoundControl
        Implements INamingContainer, IPostBackEventHandler
        ''' <summary>
        ''' Skin is stored but never read, so no RadGrid skin styles or scripts are rendered.
        ''' </summary>
        Public Property Skin As String
        Public Property AllowPaging As Boolean
        Public Property PageSize As Integer = 10
        Public Property AllowSorting As Boolean
        Public Property ShowGroupPanel As Boolean

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property MasterTableView As GridTableView

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property ExportSettings As New GridExportSettings

        Public ReadOnly Property Items As New List(Of GridDataItem)
        Public Event ItemCreated As GridItemEventHandler
        Public Event ItemDataBound As GridItemEventHandler
        Public Event PageIndexChanged As GridPageChangedEventHandler
        Public Event GroupsChanging As GridGroupsChangingEventHandler
        Public Event ExcelMLExportRowCreated As GridExcelBuilder.GridExportExcelMLRowCreatedEventHandler
        Friend _all As New List(Of GridItem), _export As String
        Private _table As Table, _paged As Boolean

        Public Sub New()
            MasterTableView = New GridTableView(Me)
        End Sub

        Public Property ShowFooter As Boolean
            Get
                Return MasterTableView.ShowFooter
            End Get
            Set(v As Boolean)
                MasterTableView.ShowFooter = v
            End Set
        End Property

        Public Property AutoGenerateColumns As Boolean
            Get
                Return MasterTableView.AutoGenerateColumns
            End Get
            Set(v As Boolean)
                MasterTableView.AutoGenerateColumns = v
            End Set
        End Property

        Public Property CurrentPageIndex As Integer
            Get
                Return If(ViewState("Page"), 0)
            End Get
            Set(v As Integer)
                ViewState("Page") = v
            End Set
        End Property

        Public Property SortExpression As String
            Get
                Return If(ViewState("Sort"), "")
            End Get
            Set(v As String)
                ViewState("Sort") = v
            End Set
        End Property

        Public Property GroupByColumns As String()
            Get
                Return If(ViewState("Groups"), New String() {})
            End Get
            Set(v As String())
                ViewState("Groups") = v
            End Set
        End Property

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Private Shared Function Compare(a As Object, b As Object) As Integer
            Dim na = a Is Nothing OrElse IsDBNull(a), nb = b Is Nothing OrElse IsDBNull(b)
            If na OrElse nb Then Return If(na, 0, 1) - If(nb, 0, 1)
            If a.GetType() Is b.GetType() AndAlso TypeOf a Is IComparable Then Return CType(a, IComparable).CompareTo(b)
            Return String.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCultureIgnoreCase)
        End Function

        Private Function Link(arg As String, text As String) As String
            Return "<a href=""" & HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackClientHyperlink(Me, arg)) & """>" & text & "</a>"
        End Function

        Protected Overrides Sub PerformSelect()
            OnDataBinding(EventArgs.Empty)
            Bind(ToList(DataSource))
            RequiresDataBinding = False
            MarkAsDataBound()
            OnDataBound(EventArgs.Empty)
        End Sub

        Private Sub Bind(rows As List(Of Object))
            Dim src = DataSource, cols As New List(Of GridColumn)(MasterTableView.Columns)
            If TypeOf src Is System.Data.DataSet Then src = CType(src, System.Data.DataSet).Tables(0)
            If TypeOf src Is System.Data.DataView Then src = CType(src, System.Data.DataView).Table
            If AutoGenerateColumns Then
                Dim names = If(TypeOf src Is System.Data.DataTable, CType(src, System.Data.DataTable).Columns.Cast(Of System.Data.DataColumn).Select(Function(c) c.ColumnName),
                               If(rows.Count > 0, TypeDescriptor.GetProperties(rows(0)).Cast(Of PropertyDescriptor).Select(Function(p) p.Name), Enumerable.Empty(Of String)()))
                For Each nm In names : cols.Add(New GridBoundColumn With {.DataField = nm}) : Next
            End If
            Dim groups = GroupByColumns.Select(Function(g) cols.FirstOrDefault(Function(c) c.UniqueName = g)).Where(Function(c) c IsNot Nothing AndAlso c.Field <> "").ToList()
            Dim render As New List(Of GridColumn)
            For Each g In groups : render.Add(New GridColumn With {.UniqueName = "GroupSplitter", .IsData = False}) : Next
            render.Add(New GridColumn With {.UniqueName = "ExpandColumn", .Display = False, .IsData = False})
            render.Add(New GridColumn With {.UniqueName = "RowIndicator", .Display = False, .IsData = False})
            render.AddRange(cols)
            MasterTableView._render = render.ToArray()

            Dim keys = groups.Select(Function(g) g.Field & " ASC").ToList()
            If SortExpression <> "" Then keys.Add(SortExpression)
            If keys.Count > 0 Then
                rows = rows.OrderBy(Function(r) r, Comparer(Of Object).Create(
                    Function(x, y)
                        For Each k In keys
                            Dim f = k.Substring(0, k.LastIndexOf(" "c)), c = Compare(DataBinder.Eval(x, f), DataBinder.Eval(y, f))
                            If c <> 0 Then Return If(k.EndsWith(" DESC"), -c, c)
                        Next
                        Return 0
                    End Function)).ToList()
            End If

            _paged = AllowPaging AndAlso Not (_export IsNot Nothing AndAlso ExportSettings.IgnorePaging)
            Dim pageCount = If(_paged, Math.Max(1, CInt(Math.Ceiling(rows.Count / PageSize))), 1)
            Dim page = Math.Min(Math.Max(CurrentPageIndex, 0), pageCount - 1)
            Dim shown = If(_paged, rows.Skip(page * PageSize).Take(PageSize).ToList(), rows)

            Controls.Clear() : Items.Clear() : _all.Clear()
            _table = New Table With {.EnableViewState = False, .GridLines = GridLines.Both, .CellSpacing = 0, .CssClass = "rgMasterTable", .Width = Unit.Percentage(100)}
            Controls.Add(_table)

            Dim head = NewItem(New GridItem(Me, GridItemType.Header, Nothing, -1), True)
            For i = 0 To render.Count - 1
                Dim c = render(i)
                If Not c.IsData Then Continue For
                head.Cells(i).Text = If(AllowSorting AndAlso c.Field <> "", Link("Sort$" & c.Field, HttpUtility.HtmlEncode(c.Title)), HttpUtility.HtmlEncode(c.Title))
                If ShowGroupPanel AndAlso c.Field <> "" AndAlso Not groups.Contains(c) Then head.Cells(i).Text &= " " & Link("Group$" & c.UniqueName, "[group]")
            Next
            RaiseEvent ItemDataBound(Me, New GridItemEventArgs(head))

            Dim prev(groups.Count - 1) As Object
            Dim n = 0
            For Each r In shown
                Dim changed = -1
                For g = 0 To groups.Count - 1
                    If n = 0 OrElse Not Equals(DataBinder.Eval(r, groups(g).Field), prev(g)) Then changed = g : Exit For
                Next
                If changed >= 0 Then
                    For g = changed To groups.Count - 1
                        prev(g) = DataBinder.Eval(r, groups(g).Field)
                        Dim gh = NewItem(New GridItem(Me, GridItemType.GroupHeader, r, -1), False)
                        For k = 1 To g : gh.Cells.Add(New TableCell With {.Text = "&nbsp;"}) : Next
                        gh.Cells.Add(New TableCell With {.Text = "<b>" & HttpUtility.HtmlEncode(groups(g).Title & ": " & groups(g).Format(prev(g))) & "</b>"})
                    Next
                End If
                Dim it = CType(NewItem(New GridDataItem(Me, If(n Mod 2 = 0, GridItemType.Item, GridItemType.AlternatingItem), r, n), True), GridDataItem)
                For i = 0 To render.Count - 1 : render(i).BindCell(it.Cells(i), it) : Next
                it.DataBind()
                Items.Add(it)
                RaiseEvent ItemDataBound(Me, New GridItemEventArgs(it))
                n += 1
            Next

            Dim foot = NewItem(New GridFooterItem(Me), True)
            For i = 0 To render.Count - 1
                Dim c = render(i)
                Dim s = c.FooterText
                If c.IsData AndAlso c.Aggregate <> GridAggregateFunction.None AndAlso c.Field <> "" Then
                    Dim v = rows.Select(Function(r) DataBinder.Eval(r, c.Field)).Where(Function(x) x IsNot Nothing AndAlso Not IsDBNull(x)).ToList()
                    Dim a As Object = Nothing
                    Select Case c.Aggregate
                        Case GridAggregateFunction.Sum : a = v.Sum(Function(x) Convert.ToDecimal(x))
                        Case GridAggregateFunction.Count : a = v.Count
                        Case GridAggregateFunction.Avg : If v.Count > 0 Then a = v.Average(Function(x) Convert.ToDecimal(x))
                        Case GridAggregateFunction.Min : If v.Count > 0 Then a = v.OrderBy(Function(x) x, Comparer(Of Object).Create(AddressOf Compare)).First()
                        Case GridAggregateFunction.Max : If v.Count > 0 Then a = v.OrderBy(Function(x) x, Comparer(Of Object).Create(AddressOf Compare)).Last()
                    End Select
                    s = (s & " " & c.Format(a)).Trim()
                End If
                foot.Cells(i).Text = If(s = "", "&nbsp;", HttpUtility.HtmlEncode(s))
            Next
            RaiseEvent ItemDataBound(Me, New GridItemEventArgs(foot))

            If _paged AndAlso pageCount > 1 Then
                Dim pg = NewItem(New GridItem(Me, GridItemType.Pager, Nothing, -1), False), t = "Page " & (page + 1) & " of " & pageCount & ": "
                If page > 0 Then t &= Link("Page$" & (page - 1), "&lt; Prev") & " "
                For p = Math.Max(0, page - 5) To Math.Min(pageCount - 1, page + 5)
                    t &= If(p = page, "<b>" & (p + 1) & "</b>", Link("Page$" & p, (p + 1).ToString())) & " "
                Next
                If page < pageCount - 1 Then t &= Link("Page$" & (page + 1), "Next &gt;")
                pg.Cells.Add(New TableCell With {.Text = t})
            End If
        End Sub

        Private Function NewItem(it As GridItem, withCells As Boolean) As GridItem
            it.CssClass = "rg" & it.ItemType.ToString()
            If withCells Then
                For Each c In MasterTableView._render
                    Dim cell = If(it.ItemType = GridItemType.Header, New TableHeaderCell(), New TableCell())
                    cell.ApplyStyle(If(it.ItemType = GridItemType.Header, c.HeaderStyle, If(it.ItemType = GridItemType.Footer, c.FooterStyle, c.ItemStyle)))
                    it.Cells.Add(cell)
                    c.InitCell(cell, it)
                Next
            End If
            _table.Rows.Add(it)
            _all.Add(it)
            RaiseEvent ItemCreated(Me, New GridItemEventArgs(it))
            Return it
        End Function

        Public Sub RaisePostBackEvent(arg As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim cmd = arg.Substring(0, arg.IndexOf("$"c)), v = arg.Substring(arg.IndexOf("$"c) + 1)
            Select Case cmd
                Case "Page"
                    CurrentPageIndex = CInt(v)
                    ' PageIndexChanged fires after the index is stored, and nothing is rebound
                    ' here, while RadGrid using NeedDataSource binding rebinds on its own.
                    RaiseEvent PageIndexChanged(Me, New GridPageChangedEventArgs(CInt(v)))
                Case "Sort"
                    ' Sorting only flips between ASC and DESC on a single field and raises no
                    ' SortCommand event, which RadGrid raises before it sorts.
                    SortExpression = v & If(SortExpression = v & " ASC", " DESC", " ASC")
                Case "Group"
                    GroupByColumns = GroupByColumns.Concat({v}).ToArray()
                    ' GroupsChanging fires after GroupByColumns has already changed, and its
                    ' arguments offer no way to cancel, unlike RadGrid, which raises it before
                    ' regrouping and lets a handler cancel.
                    RaiseEvent GroupsChanging(Me, New GridGroupsChangingEventArgs(GridGroupsChangingAction.Group, v))
                Case "Ungroup"
                    GroupByColumns = GroupByColumns.Where(Function(g) g <> v).ToArray()
                    RaiseEvent GroupsChanging(Me, New GridGroupsChangingEventArgs(GridGroupsChangingAction.Ungroup, v))
            End Select
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Page.ClientScript.GetPostBackEventReference(Me, "")
            If _export IsNot Nothing Then Export()
        End Sub

        Protected Overrides Sub RenderContents(w As HtmlTextWriter)
            If ShowGroupPanel Then
                w.Write("<div class=""rgGroupPanel"" style=""padding:3px;border:1px solid #999"">Grouped by: ")
                For Each g In GroupByColumns
                    Dim c = MasterTableView._render.FirstOrDefault(Function(x) x.IsData AndAlso x.UniqueName = g)
                    If c IsNot Nothing Then w.Write(HttpUtility.HtmlEncode(c.Title) & " " & Link("Ungroup$" & g, "[x]") & "&nbsp; ")
                Next
                If GroupByColumns.Length = 0 Then w.Write("none (click [group] in a column header)")
                w.Write("</div>")
            End If
            If _table Is Nothing Then Return
            Dim show = MasterTableView._render.Select(Function(c) c.Display AndAlso c.Visible).ToArray()
            For Each it As GridItem In _table.Rows
                If it.ItemType = GridItemType.Pager OrElse it.ItemType = GridItemType.GroupHeader Then
                    it.Cells(it.Cells.Count - 1).ColumnSpan = Math.Max(1, show.Count(Function(b) b) - it.Cells.Count + 1)
                Else
                    If it.ItemType = GridItemType.Footer Then it.Visible = ShowFooter
                    For i = 0 To Math.Min(show.Length, it.Cells.Count) - 1
                        If Not show(i) Then it.Cells(i).Style("display") = "none"
                    Next
                End If
            Next
            _table.RenderControl(w)
        End Sub

        Private Shared Function CellText(cell As TableCell) As String
            Dim s = cell.Text
            If cell.HasControls() Then
                Dim sw As New StringWriter
                Try
                    For Each c As Control In cell.Controls : c.RenderControl(New HtmlTextWriter(sw)) : Next
                Catch
                End Try
                s = Regex.Replace(sw.ToString(), "<[^>]*>", "")
            End If
            Return HttpUtility.HtmlDecode(s).Replace(ChrW(160), " ").Trim()
        End Function

        ''' <summary>
        ''' Both Excel and Word exports are written as one HTML table under an .xls or .doc name,
        ''' while RadGrid's ExcelML format writes an XML spreadsheet, so the AutoFilter range set
        ''' below never reaches the file.
        ''' </summary>
        Private Sub Export()
            If _paged AndAlso ExportSettings.IgnorePaging AndAlso DataSource IsNot Nothing Then DataBind()
            Dim render = MasterTableView._render
            Dim idx = Enumerable.Range(0, render.Length).Where(Function(i) render(i).IsData AndAlso render(i).Display AndAlso render(i).Visible).ToList()
            Dim ws As New GridExcelBuilder.WorksheetElement With {.Name = ExportSettings.FileName}
            ws.AutoFilter.Range = "R1C1:R1C" & idx.Count
            Dim head As New GridExcelBuilder.RowElement
            For Each i In idx : head.Cells.Add(New GridExcelBuilder.CellElement(render(i).Title)) : Next
            ws.Table.Rows.Add(head)
            For Each it In Items
                Dim r As New GridExcelBuilder.RowElement
                For Each i In idx : r.Cells.Add(New GridExcelBuilder.CellElement(CellText(it.Cells(i)))) : Next
                ws.Table.Rows.Add(r)
                If _export = "xls" Then RaiseEvent ExcelMLExportRowCreated(Me, New GridExcelBuilder.GridExportExcelMLRowCreatedArgs(ws, r))
            Next
            Dim sb As New System.Text.StringBuilder("<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"" /><title>" & HttpUtility.HtmlEncode(ws.Name) & "</title></head><body><table border=""1"">")
            For Each r In ws.Table.Rows
                sb.Append("<tr>")
                For Each c In r.Cells
                    sb.Append(If(c.MergeAcross > 0, "<td colspan=""" & (c.MergeAcross + 1) & """>", "<td>") & HttpUtility.HtmlEncode(Convert.ToString(c.Data.DataItem)) & "</td>")
                Next
                sb.Append("</tr>")
            Next
            sb.Append("</table></body></html>")
            Dim resp = Page.Response
            resp.Clear()
            resp.ContentType = If(_export = "xls", "application/vnd.ms-excel", "application/msword")
            resp.ContentEncoding = System.Text.Encoding.UTF8
            resp.AddHeader("Content-Disposition", "attachment; filename=" & ExportSettings.FileName & If(_export = "xls", ".xls", ".doc"))
            resp.Write(sb.ToString())
            resp.End()
        End Sub
    End Class
End Namespace

Namespace Telerik.Web.UI.GridExcelBuilder

    Public Class CellData
        Public Property DataItem As Object
    End Class

    Public Class CellElement
        Public ReadOnly Property Data As New CellData
        Public Property MergeAcross As Integer
        Public Sub New()
        End Sub
        Public Sub New(value As Object)
            Data.DataItem = value
        End Sub
    End Class

    Public Class RowElement
        Public ReadOnly Property Cells As New List(Of CellElement)
    End Class

    Public Class TableElement
        Public ReadOnly Property Rows As New List(Of RowElement)
    End Class

    Public Class AutoFilterElement
        Public Property Range As String = ""
    End Class

    Public Class WorksheetElement
        Public Property Name As String = ""
        Public ReadOnly Property Table As New TableElement
        Public ReadOnly Property AutoFilter As New AutoFilterElement
    End Class

    Public Class GridExportExcelMLRowCreatedArgs
        Inherits EventArgs
        Public ReadOnly Property Worksheet As WorksheetElement
        Public ReadOnly Property Row As RowElement
        Public Sub New(ws As WorksheetElement, row As RowElement)
            Worksheet = ws : Me.Row = row
        End Sub
    End Class

    Public Delegate Sub GridExportExcelMLRowCreatedEventHandler(sender As Object, e As GridExportExcelMLRowCreatedArgs)
End Namespace
