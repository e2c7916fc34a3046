' Stand-in for Telerik.Web.UI (combo box, binary image, async upload), written from the project's callers.
Namespace Telerik.Web.UI

    Friend Module DataUtil
        Function ToList(ds As Object) As List(Of Object)
            If ds Is Nothing Then Return New List(Of Object)
            ' A DataSet always binds its first table here, because DataMember is never read;
            ' Telerik's combo box, like other data-bound controls, binds the table named by
            ' DataMember.
            If TypeOf ds Is System.Data.DataSet Then ds = CType(ds, System.Data.DataSet).Tables(0)
            If TypeOf ds Is IListSource Then ds = CType(ds, IListSource).GetList()
            Return CType(ds, Collections.IEnumerable).Cast(Of Object).ToList()
        End Function

        Function Field(item As Object, name As String) As Object
            If String.IsNullOrEmpty(name) Then Return item
            Return DataBinder.GetPropertyValue(item, name)
        End Function
    End Module

    Public Class RadComboBoxItem
        Inherits Control
        Implements INamingContainer, IDataItemContainer
        Public Property Text As String = ""
        Public Property Value As String = ""
        Public Property Checked As Boolean
        Public Property Selected As Boolean
        Friend _dataItem As Object, _index As Integer

        Public ReadOnly Property DataItem As Object Implements IDataItemContainer.DataItem
            Get
                Return _dataItem
            End Get
        End Property

        Public ReadOnly Property DataItemIndex As Integer Implements IDataItemContainer.DataItemIndex, IDataItemContainer.DisplayIndex
            Get
                Return _index
            End Get
        End Property
    End Class

    <ParseChildren(True), PersistChildren(False)>
    Public Class RadComboBox
        Inherits DataBoundControl
        Implements INamingContainer, IPostBackDataHandler
        ''' <summary>
        ''' Skin is stored but never used, so no Telerik skin styling is rendered; the box appears
        ''' as a plain select, or as a read-only input over a bordered list.
        ''' </summary>
        Public Property Skin As String
        Public Property CheckBoxes As Boolean
        Public Property AutoPostBack As Boolean

        <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(RadComboBoxItem))>
        Public Property ItemTemplate As ITemplate

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Items As New List(Of RadComboBoxItem)

        Public Property DataTextField As String
            Get
                Return If(ViewState("DataTextField"), "")
            End Get
            Set(v As String)
                ViewState("DataTextField") = v
            End Set
        End Property

        Public Property DataValueField As String
            Get
                Return If(ViewState("DataValueField"), "")
            End Get
            Set(v As String)
                ViewState("DataValueField") = v
            End Set
        End Property

        Public Property Text As String
            Get
                Return If(ViewState("Text"), "")
            End Get
            Set(v As String)
                ViewState("Text") = v
            End Set
        End Property

        ''' <summary>
        ''' SelectedIndex has no setter in this stub, while Telerik's RadComboBox lets callers set
        ''' it to change the selection.
        ''' </summary>
        Public ReadOnly Property SelectedIndex As Integer
            Get
                Dim i = Items.FindIndex(Function(x) x.Selected)
                Return If(i < 0 AndAlso Items.Count > 0 AndAlso Not CheckBoxes AndAlso ItemTemplate Is Nothing, 0, i)
            End Get
        End Property

        Public ReadOnly Property SelectedValue As String
            Get
                Return If(SelectedIndex < 0, "", Items(SelectedIndex).Value)
            End Get
        End Property

        Public Function FindItemByValue(value As String) As RadComboBoxItem
            Return Items.FirstOrDefault(Function(i) i.Value = value)
        End Function

        Public Function FindItemByText(text As String) As RadComboBoxItem
            Return Items.FirstOrDefault(Function(i) i.Text = text)
        End Function

        Private Sub AddItem(it As RadComboBoxItem)
            If Not Items.Contains(it) Then Items.Add(it)
            it.ID = "i" & Items.IndexOf(it)
            If ItemTemplate IsNot Nothing Then ItemTemplate.InstantiateIn(it)
            Controls.Add(it)
        End Sub

        Protected Overrides Sub OnInit(e As EventArgs)
            MyBase.OnInit(e)
            For Each it In Items.ToList() : AddItem(it) : Next
        End Sub

        Protected Overrides Sub PerformSelect()
            OnDataBinding(EventArgs.Empty)
            Items.Clear()
            Controls.Clear()
            For Each d In ToList(DataSource)
                Dim it As New RadComboBoxItem With {.Text = Convert.ToString(Field(d, DataTextField)), .Value = Convert.ToString(Field(d, DataValueField)), ._dataItem = d, ._index = Items.Count}
                AddItem(it)
                it.DataBind()
            Next
            RequiresDataBinding = False
            MarkAsDataBound()
            OnDataBound(EventArgs.Empty)
        End Sub

        Protected Overrides Function SaveViewState() As Object
            Return New Pair(MyBase.SaveViewState(), Items.Select(Function(i) New Object() {i.Text, i.Value, i.Checked, i.Selected}).ToArray())
        End Function

        Protected Overrides Sub LoadViewState(state As Object)
            Dim p As Pair = state
            MyBase.LoadViewState(p.First)
            Items.Clear()
            Controls.Clear()
            For Each s As Object() In p.Second
                AddItem(New RadComboBoxItem With {.Text = s(0), .Value = s(1), .Checked = s(2), .Selected = s(3), ._index = Items.Count})
            Next
        End Sub

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Protected Overrides Sub RenderContents(w As HtmlTextWriter)
            If AutoPostBack Then w.AddAttribute("onchange", Page.ClientScript.GetPostBackEventReference(Me, ""))
            w.AddAttribute("name", UniqueID)
            w.AddAttribute("id", ClientID & "_Input")
            If Not IsEnabled Then w.AddAttribute("disabled", "disabled")
            If ItemTemplate Is Nothing AndAlso Not CheckBoxes Then
                w.RenderBeginTag(HtmlTextWriterTag.Select)
                For i = 0 To Items.Count - 1
                    w.AddAttribute("value", Items(i).Value)
                    If i = SelectedIndex Then w.AddAttribute("selected", "selected")
                    w.RenderBeginTag(HtmlTextWriterTag.Option)
                    w.WriteEncodedText(Items(i).Text)
                    w.RenderEndTag()
                Next
                w.RenderEndTag()
                Return
            End If
            w.AddAttribute("type", "text")
            w.AddAttribute("readonly", "readonly")
            w.AddAttribute("value", Text)
            w.AddStyleAttribute("width", "100%")
            w.RenderBeginTag(HtmlTextWriterTag.Input)
            w.RenderEndTag()
            w.Write("<div class=""rcbList"" style=""border:1px solid #999;max-height:160px;overflow:auto"">")
            For Each it In Items
                w.Write("<div class=""rcbItem"">")
                If ItemTemplate IsNot Nothing Then
                    it.RenderControl(w)
                Else
                    w.Write("<label><input type=""checkbox"" name=""{0}$cb"" value=""{1}""{2} /> ", UniqueID, HttpUtility.HtmlAttributeEncode(it.Value), If(it.Checked, " checked=""checked""", ""))
                    w.WriteEncodedText(it.Text)
                    w.Write("</label>")
                End If
                w.Write("</div>")
            Next
            w.Write("</div>")
        End Sub

        Public Function LoadPostData(key As String, values As Collections.Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            If ItemTemplate IsNot Nothing Then
                Text = values(key)
            ElseIf CheckBoxes Then
                Dim chk = If(values.GetValues(key & "$cb"), New String() {})
                For Each it In Items : it.Checked = chk.Contains(it.Value) : Next
                Text = String.Join(", ", Items.Where(Function(i) i.Checked).Select(Function(i) i.Text))
            Else
                For Each it In Items : it.Selected = (it.Value = values(key)) : Next
                If SelectedIndex >= 0 Then Text = Items(SelectedIndex).Text
            End If
            ' Returning False means RaisePostDataChangedEvent is never called, and the stub
            ' declares no SelectedIndexChanged or TextChanged events, which Telerik's combo box
            ' raises on a postback that changed the selection or text.
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub
    End Class

    Public Class RadBinaryImage
        Inherits Image

        Public Property DataValue As Byte()
            Get
                Dim s As String = ViewState("DataValue")
                Return If(s Is Nothing, Nothing, Convert.FromBase64String(s))
            End Get
            Set(v As Byte())
                ViewState("DataValue") = If(v Is Nothing, Nothing, Convert.ToBase64String(v))
            End Set
        End Property

        ''' <summary>
        ''' The bytes are written inline as a data URI, with PNG as the fallback type, whereas
        ''' Telerik's RadBinaryImage serves the image data through its HTTP handler.
        ''' </summary>
        Protected Overrides Sub Render(w As HtmlTextWriter)
            Dim d = DataValue
            If d Is Nothing OrElse d.Length = 0 Then MyBase.Render(w) : Return
            Dim mime = "image/png"
            If d.Length > 1 AndAlso d(0) = &HFF AndAlso d(1) = &HD8 Then mime = "image/jpeg"
            If d.Length > 1 AndAlso d(0) = &H47 AndAlso d(1) = &H49 Then mime = "image/gif"
            If d.Length > 1 AndAlso d(0) = &H42 AndAlso d(1) = &H4D Then mime = "image/bmp"
            If ID <> "" Then w.AddAttribute("id", ClientID)
            If CssClass <> "" Then w.AddAttribute("class", CssClass)
            If Not Width.IsEmpty Then w.AddStyleAttribute("width", Width.ToString())
            If Not Height.IsEmpty Then w.AddStyleAttribute("height", Height.ToString())
            w.AddAttribute("alt", AlternateText)
            w.AddAttribute("src", "data:" & mime & ";base64," & Convert.ToBase64String(d))
            w.RenderBeginTag(HtmlTextWriterTag.Img)
            w.RenderEndTag()
        End Sub
    End Class

    <Serializable>
    Public Class UploadedFile
        Private ReadOnly _data As Byte()
        Public ReadOnly Property FileName As String
        Public ReadOnly Property ContentType As String

        Public Sub New(fileName As String, contentType As String, data As Byte())
            Me.FileName = fileName
            Me.ContentType = contentType
            _data = data
        End Sub

        Public ReadOnly Property ContentLength As Long
            Get
                Return _data.Length
            End Get
        End Property

        Public ReadOnly Property InputStream As Stream
            Get
                Return New MemoryStream(_data, False)
            End Get
        End Property

        Public Function GetName() As String
            Return FileName
        End Function

        Public Function GetExtension() As String
            Return Path.GetExtension(FileName)
        End Function

        Public Sub SaveAs(fileName As String)
            File.WriteAllBytes(fileName, _data)
        End Sub
    End Class

    Public Class FileUploadedEventArgs
        Inherits EventArgs
        Public Property File As UploadedFile
        Public Sub New(file As UploadedFile)
            Me.File = file
        End Sub
    End Class

    Public Delegate Sub FileUploadedEventHandler(sender As Object, e As FileUploadedEventArgs)

    Public Class RadAsyncUpload
        Inherits WebControl
        Implements IPostBackDataHandler
        Public Property Skin As String
        Public Event FileUploaded As FileUploadedEventHandler
        Private _file As UploadedFile

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Page.RegisterRequiresPostBack(Me)
            If Page.Form IsNot Nothing Then Page.Form.Enctype = "multipart/form-data"
        End Sub

        Protected Overrides Sub Render(w As HtmlTextWriter)
            AddAttributesToRender(w)
            w.AddAttribute("type", "file")
            w.AddAttribute("name", UniqueID)
            ' Choosing a file posts the whole form back through a plain file input, and only one
            ' file is kept, whereas Telerik's RadAsyncUpload uploads files in the background
            ' before the postback and can hold several in its UploadedFiles collection.
            w.AddAttribute("onchange", Page.ClientScript.GetPostBackEventReference(Me, ""))
            w.RenderBeginTag(HtmlTextWriterTag.Input)
            w.RenderEndTag()
        End Sub

        Public Function LoadPostData(key As String, values As Collections.Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim f = Page.Request.Files(UniqueID)
            If f Is Nothing OrElse f.ContentLength = 0 Then Return False
            Dim ms As New MemoryStream
            f.InputStream.CopyTo(ms)
            _file = New UploadedFile(f.FileName.Split("\"c, "/"c).Last(), f.ContentType, ms.ToArray())
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseEvent FileUploaded(Me, New FileUploadedEventArgs(_file))
        End Sub
    End Class
End Namespace
