' Stand-in for Telerik.Web.UI (menu, tree, tabs, page views, containers), written from the project's callers.
Namespace Telerik.Web.UI

    ''' <summary>
    ''' Empty in this stub, so no AJAX settings are read and nothing is ajaxified: every postback is
    ''' a full page request, whereas Telerik's RadAjaxManager turns configured postbacks into
    ''' partial page updates.
    ''' </summary>
    Public Class RadAjaxManager
        Inherits Control
    End Class

    Public Class RadScriptBlock
        Inherits Control
    End Class

    Public Class RadMenuItem
        Public Property Text As String = ""
        Public Property NavigateUrl As String = ""
        Public Property AccessKey As String = ""
        Public Property Width As Unit
        Public Property IsSeparator As Boolean
        Public ReadOnly Property Items As New List(Of RadMenuItem)

        Friend Function SaveState() As Object
            Return New Object() {Text, NavigateUrl, AccessKey, Width.ToString(), IsSeparator, Items.Select(Function(i) i.SaveState()).ToArray()}
        End Function

        Friend Shared Function LoadState(s As Object()) As RadMenuItem
            Dim m As New RadMenuItem With {.Text = s(0), .NavigateUrl = s(1), .AccessKey = s(2), .IsSeparator = s(4)}
            If s(3) <> "" Then m.Width = Unit.Parse(s(3))
            For Each c As Object() In s(5) : m.Items.Add(LoadState(c)) : Next
            Return m
        End Function
    End Class

    Public Class RadMenu
        Inherits WebControl
        ''' <summary>
        ''' Skin is ignored, and menu items have no server click event or postback, so they act only
        ''' as plain links, while Telerik's RadMenu also offers an ItemClick server event.
        ''' </summary>
        Public Property Skin As String
        Public ReadOnly Property Items As New List(Of RadMenuItem)

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Protected Overrides Function SaveViewState() As Object
            Return New Pair(MyBase.SaveViewState(), Items.Select(Function(i) i.SaveState()).ToArray())
        End Function

        Protected Overrides Sub LoadViewState(state As Object)
            Dim p As Pair = state
            MyBase.LoadViewState(p.First)
            Items.Clear()
            For Each c As Object() In p.Second : Items.Add(RadMenuItem.LoadState(c)) : Next
        End Sub

        Protected Overrides Sub AddAttributesToRender(w As HtmlTextWriter)
            If CssClass = "" Then w.AddAttribute("class", "RadMenu")
            MyBase.AddAttributesToRender(w)
        End Sub

        Protected Overrides Sub RenderContents(w As HtmlTextWriter)
            w.Write("<style>.RadMenu ul{list-style:none;margin:0;padding:0}.RadMenu>ul>li{display:inline-block;position:relative}" &
                    ".RadMenu ul ul{display:none;position:absolute;z-index:100;background:#fff;border:1px solid #999;min-width:180px}" &
                    ".RadMenu li:hover>ul{display:block}.RadMenu a{display:block;padding:3px 8px}.RadMenu .rmSeparator{border-top:1px solid #999}</style>")
            RenderItems(w, Items)
        End Sub

        Private Sub RenderItems(w As HtmlTextWriter, list As List(Of RadMenuItem))
            w.RenderBeginTag(HtmlTextWriterTag.Ul)
            For Each m In list
                If m.IsSeparator Then w.AddAttribute("class", "rmSeparator")
                If Not m.Width.IsEmpty Then w.AddStyleAttribute("width", m.Width.ToString())
                w.RenderBeginTag(HtmlTextWriterTag.Li)
                If Not m.IsSeparator Then
                    w.AddAttribute("href", If(m.NavigateUrl = "", "#", ResolveClientUrl(m.NavigateUrl)))
                    If m.AccessKey <> "" Then w.AddAttribute("accesskey", m.AccessKey)
                    w.RenderBeginTag(HtmlTextWriterTag.A)
                    w.WriteEncodedText(m.Text)
                    w.RenderEndTag()
                End If
                If m.Items.Count > 0 Then RenderItems(w, m.Items)
                w.RenderEndTag()
            Next
            w.RenderEndTag()
        End Sub
    End Class

    Public Class RadTreeNode
        Private ReadOnly _style As New Style
        Public Property Text As String = ""
        Public Property Value As String = ""
        Public Property Selected As Boolean
        Public Property Expanded As Boolean
        Public ReadOnly Property Nodes As New List(Of RadTreeNode)

        Public Property ForeColor As System.Drawing.Color
            Get
                Return _style.ForeColor
            End Get
            Set(v As System.Drawing.Color)
                _style.ForeColor = v
            End Set
        End Property

        Public ReadOnly Property Font As FontInfo
            Get
                Return _style.Font
            End Get
        End Property

        Friend Function SaveState() As Object
            Return New Object() {Text, Value, Selected, Expanded, If(ForeColor.IsEmpty, "", System.Drawing.ColorTranslator.ToHtml(ForeColor)), Font.Bold,
                                 Nodes.Select(Function(n) n.SaveState()).ToArray()}
        End Function

        Friend Shared Function LoadState(s As Object()) As RadTreeNode
            Dim n As New RadTreeNode With {.Text = s(0), .Value = s(1), .Selected = s(2), .Expanded = s(3)}
            If s(4) <> "" Then n.ForeColor = System.Drawing.ColorTranslator.FromHtml(s(4))
            n.Font.Bold = s(5)
            For Each c As Object() In s(6) : n.Nodes.Add(LoadState(c)) : Next
            Return n
        End Function

        Friend Iterator Function All() As IEnumerable(Of RadTreeNode)
            Yield Me
            For Each c In Nodes
                For Each d In c.All() : Yield d : Next
            Next
        End Function
    End Class

    Public Class RadTreeNodeEventArgs
        Inherits EventArgs
        Public Property Node As RadTreeNode
        Public Sub New(node As RadTreeNode)
            Me.Node = node
        End Sub
    End Class

    Public Delegate Sub RadTreeViewEventHandler(sender As Object, e As RadTreeNodeEventArgs)

    Public Class RadTreeView
        Inherits WebControl
        Implements IPostBackEventHandler
        Public Property Skin As String
        Public ReadOnly Property Nodes As New List(Of RadTreeNode)
        Public Event NodeClick As RadTreeViewEventHandler

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Private Function AllNodes() As IEnumerable(Of RadTreeNode)
            Return Nodes.SelectMany(Function(n) n.All())
        End Function

        Public Function FindNodeByValue(value As String) As RadTreeNode
            Return AllNodes().FirstOrDefault(Function(n) n.Value = value)
        End Function

        Public ReadOnly Property SelectedNode As RadTreeNode
            Get
                Return AllNodes().FirstOrDefault(Function(n) n.Selected)
            End Get
        End Property

        Public ReadOnly Property SelectedValue As String
            Get
                Dim n = SelectedNode
                Return If(n Is Nothing, "", n.Value)
            End Get
        End Property

        Public Sub ExpandAllNodes()
            For Each n In AllNodes() : n.Expanded = True : Next
        End Sub

        Protected Overrides Function SaveViewState() As Object
            Return New Pair(MyBase.SaveViewState(), Nodes.Select(Function(n) n.SaveState()).ToArray())
        End Function

        Protected Overrides Sub LoadViewState(state As Object)
            Dim p As Pair = state
            MyBase.LoadViewState(p.First)
            Nodes.Clear()
            For Each c As Object() In p.Second : Nodes.Add(RadTreeNode.LoadState(c)) : Next
        End Sub

        Public Sub RaisePostBackEvent(arg As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim list = Nodes, node As RadTreeNode = Nothing
            For Each i In arg.Split("_"c)
                node = list(CInt(i))
                list = node.Nodes
            Next
            For Each n In AllNodes() : n.Selected = False : Next
            node.Selected = True
            RaiseEvent NodeClick(Me, New RadTreeNodeEventArgs(node))
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Page.ClientScript.GetPostBackEventReference(Me, "")
        End Sub

        Protected Overrides Sub RenderContents(w As HtmlTextWriter)
            RenderNodes(w, Nodes, "", True)
        End Sub

        Private Sub RenderNodes(w As HtmlTextWriter, list As List(Of RadTreeNode), path As String, show As Boolean)
            If Not show Then w.AddStyleAttribute("display", "none")
            w.AddStyleAttribute("list-style", "none")
            w.AddStyleAttribute("padding-left", "16px")
            w.AddStyleAttribute("margin", "0")
            w.RenderBeginTag(HtmlTextWriterTag.Ul)
            For i = 0 To list.Count - 1
                Dim n = list(i), p = path & i
                w.RenderBeginTag(HtmlTextWriterTag.Li)
                If n.Nodes.Count > 0 Then
                    w.AddAttribute("href", "#")
                    ' Expanding or collapsing happens only in the browser, and the new state is
                    ' never posted back, so after a postback each node shows its saved Expanded
                    ' value; Telerik's tree view keeps the client-side expand state across
                    ' postbacks.
                    w.AddAttribute("onclick", "var u=this.parentNode.getElementsByTagName('ul')[0];u.style.display=u.style.display=='none'?'':'none';this.innerHTML=u.style.display=='none'?'+':'-';return false;")
                    w.RenderBeginTag(HtmlTextWriterTag.A)
                    w.Write(If(n.Expanded, "-", "+"))
                    w.RenderEndTag()
                    w.Write(" ")
                End If
                w.AddAttribute("href", Page.ClientScript.GetPostBackClientHyperlink(Me, p))
                If Not n.ForeColor.IsEmpty Then w.AddStyleAttribute("color", System.Drawing.ColorTranslator.ToHtml(n.ForeColor))
                If n.Font.Bold Then w.AddStyleAttribute("font-weight", "bold")
                If n.Selected Then w.AddAttribute("class", "rtSelected") : w.AddStyleAttribute("background-color", "#cde")
                w.RenderBeginTag(HtmlTextWriterTag.A)
                w.WriteEncodedText(n.Text)
                w.RenderEndTag()
                If n.Nodes.Count > 0 Then RenderNodes(w, n.Nodes, p & "_", n.Expanded)
                w.RenderEndTag()
            Next
            w.RenderEndTag()
        End Sub
    End Class

    Public Class RadTab
        Public Property Text As String = ""
        Public Property Value As String = ""
        Public Property PageViewID As String = ""
    End Class

    Public Class RadPageView
        Inherits Panel

        Protected Overrides Sub AddAttributesToRender(w As HtmlTextWriter)
            MyBase.AddAttributesToRender(w)
            w.AddAttribute("data-pv", "1")
            Dim mp = TryCast(Parent, RadMultiPage)
            If mp IsNot Nothing AndAlso mp.PageViews.IndexOf(Me) <> mp.SelectedIndex Then w.AddStyleAttribute("display", "none")
        End Sub
    End Class

    <ParseChildren(False), PersistChildren(True)>
    Public Class RadMultiPage
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Property SelectedIndex As Integer
            Get
                Return If(ViewState("SelectedIndex"), 0)
            End Get
            Set(v As Integer)
                ViewState("SelectedIndex") = v
            End Set
        End Property

        Public ReadOnly Property PageViews As List(Of RadPageView)
            Get
                ' A new list is built from the child controls on every call, so adding to it does
                ' not add a page view, unlike Telerik's PageViews collection, where adding a view
                ' also makes it a child control.
                Return Controls.OfType(Of RadPageView).ToList()
            End Get
        End Property

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Protected Overrides Sub RenderContents(w As HtmlTextWriter)
            w.Write("<input type=""hidden"" name=""{0}"" id=""{1}_sel"" value=""{2}"" />", UniqueID, ClientID, SelectedIndex)
            MyBase.RenderContents(w)
        End Sub

        Public Function LoadPostData(key As String, values As Collections.Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim v As Integer
            If Integer.TryParse(values(key), v) Then SelectedIndex = v
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub
    End Class

    <ParseChildren(True), PersistChildren(False)>
    Public Class RadTabStrip
        Inherits WebControl
        Implements IPostBackDataHandler
        Public Property Skin As String
        Public Property MultiPageID As String = ""
        Public Property AutoPostBack As Boolean

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Tabs As New List(Of RadTab)

        Public Property SelectedIndex As Integer
            Get
                Return If(ViewState("SelectedIndex"), 0)
            End Get
            Set(v As Integer)
                ViewState("SelectedIndex") = v
            End Set
        End Property

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Protected Overrides Sub RenderContents(w As HtmlTextWriter)
            Dim mp As RadMultiPage = Nothing
            If MultiPageID <> "" Then mp = TryCast(If(NamingContainer.FindControl(MultiPageID), Page.FindControl(MultiPageID)), RadMultiPage)
            w.Write("<script type=""text/javascript"">function radTab(ts,i,mp,k){{document.getElementById(ts+'_sel').value=i;" &
                    "var l=document.getElementById(ts).getElementsByTagName('li');for(var j=0;j<l.length;j++)l[j].className=j==i?'rtsSelected':'';" &
                    "if(!mp)return false;document.getElementById(mp+'_sel').value=k;var c=document.getElementById(mp).children,n=0;" &
                    "for(var j=0;j<c.length;j++)if(c[j].getAttribute('data-pv')){{c[j].style.display=n==k?'':'none';n++;}}return false;}}</script>" &
                    "<style>.rtsSelected a{{font-weight:bold;background:#cde}}</style><input type=""hidden"" name=""{0}"" id=""{1}_sel"" value=""{2}"" />",
                    UniqueID, ClientID, SelectedIndex)
            w.AddStyleAttribute("list-style", "none")
            w.AddStyleAttribute("margin", "0")
            w.AddStyleAttribute("padding", "0")
            w.RenderBeginTag(HtmlTextWriterTag.Ul)
            For i = 0 To Tabs.Count - 1
                Dim t = Tabs(i), k = i
                If mp IsNot Nothing AndAlso t.PageViewID <> "" Then k = mp.PageViews.FindIndex(Function(v) v.ID = t.PageViewID)
                If i = SelectedIndex Then w.AddAttribute("class", "rtsSelected")
                w.AddStyleAttribute("display", "inline-block")
                w.AddStyleAttribute("border", "1px solid #999")
                w.RenderBeginTag(HtmlTextWriterTag.Li)
                Dim js = String.Format("radTab('{0}',{1},{2},{3})", ClientID, i, If(mp Is Nothing, "null", "'" & mp.ClientID & "'"), k)
                If AutoPostBack Then js &= ";" & Page.ClientScript.GetPostBackEventReference(Me, i.ToString()) Else js = "return " & js
                w.AddAttribute("href", "#")
                w.AddAttribute("onclick", js)
                w.AddStyleAttribute("padding", "3px 10px")
                w.AddStyleAttribute("display", "block")
                w.RenderBeginTag(HtmlTextWriterTag.A)
                w.WriteEncodedText(t.Text)
                w.RenderEndTag()
                w.RenderEndTag()
            Next
            w.RenderEndTag()
        End Sub

        Public Function LoadPostData(key As String, values As Collections.Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim v As Integer
            If Integer.TryParse(values(key), v) Then SelectedIndex = v
            Return False
        End Function

        ''' <summary>
        ''' Empty here, and the stub declares no TabClick event, unlike Telerik's RadTabStrip, which
        ''' raises TabClick when a tab causes a postback; Skin is also ignored in this stub.
        ''' </summary>
        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub
    End Class
End Namespace
