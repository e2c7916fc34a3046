' Stand-in for AjaxControlToolkit, written from the project's callers: extenders keep their properties and add a little script; AsyncFileUpload is a plain file upload.
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Script.Serialization

Namespace AjaxControlToolkit

    Public MustInherit Class ExtenderBase
        Inherits Control
        Public Property TargetControlID As String
        Public Property Enabled As Boolean = True
        Protected Shared ReadOnly Json As New JavaScriptSerializer()

        Protected Function ClientIdOf(id As String) As String
            ' An id that no control in the naming container has is passed on as written, whereas
            ' the toolkit throws for a TargetControlID it cannot find.
            Dim c = If(String.IsNullOrEmpty(id) OrElse NamingContainer Is Nothing, Nothing, NamingContainer.FindControl(id))
            Return If(c Is Nothing, id, c.ClientID)
        End Function

        Protected Sub Script(js As String)
            If Not Enabled Then Return
            ' Without a ScriptManager the script goes through ClientScript here, while the
            ' toolkit's extenders throw when the page has none.
            If ScriptManager.GetCurrent(Page) IsNot Nothing Then
                ScriptManager.RegisterStartupScript(Me, GetType(ExtenderBase), ClientID, js, True)
            Else
                Page.ClientScript.RegisterStartupScript(GetType(ExtenderBase), ClientID, js, True)
            End If
        End Sub
    End Class

    ' The date stays as typed; the popup button only focuses the text box instead of posting back.
    Public Class CalendarExtender
        Inherits ExtenderBase
        Public Property Format As String
        Public Property PopupButtonID As String
        Public Property CssClass As String

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            If Not String.IsNullOrEmpty(PopupButtonID) Then Script(String.Format("(function(b,t){{b=document.getElementById(b);if(b)b.onclick=function(){{var x=document.getElementById(t);if(x)x.focus();return false}}}})({0},{1});", Json.Serialize(ClientIdOf(PopupButtonID)), Json.Serialize(ClientIdOf(TargetControlID))))
        End Sub
    End Class

    Public Class MaskedEditExtender
        Inherits ExtenderBase
        Public Property Mask As String
        Public Property MaskType As String
        Public Property UserDateFormat As String

        ' Digits typed into the box are laid into the mask's 9s, with the mask's other characters between them.
        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            ' Only 9 is a placeholder here, so L, $, C, A, N and ? are copied as literals, and
            ' MaskType and UserDateFormat are never read; in the toolkit, L, A, N and ? take
            ' letters or other characters, and MaskType selects date, time or number handling.
            If Mask <> "" Then Script(String.Format("(function(t,m){{t=document.getElementById(t);if(t)t.oninput=function(){{var d=t.value.replace(/\D/g,''),r='';for(var i=0;i<m.length&&d.length;i++){{r+=m[i]=='9'?d.charAt(0):m[i];if(m[i]=='9')d=d.substr(1)}}t.value=r}}}})({0},{1});", Json.Serialize(ClientIdOf(TargetControlID)), Json.Serialize(Mask)))
        End Sub
    End Class

    ' FilterType: any of Numbers, LowercaseLetters, UppercaseLetters, Custom (comma separated); ValidChars are allowed too.
    Public Class FilteredTextBoxExtender
        Inherits ExtenderBase
        Public Property FilterType As String = ""
        Public Property ValidChars As String = ""

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Dim ok = ValidChars
            If FilterType.Contains("Numbers") Then ok &= "0123456789"
            If FilterType.Contains("LowercaseLetters") Then ok &= "abcdefghijklmnopqrstuvwxyz"
            If FilterType.Contains("UppercaseLetters") Then ok &= "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
            If ok <> "" Then Script(String.Format("(function(t,ok){{t=document.getElementById(t);if(t)t.onkeypress=function(e){{e=e||window.event;var c=e.charCode||e.keyCode;return c<32||ok.indexOf(String.fromCharCode(c))>=0}}}})({0},{1});", Json.Serialize(ClientIdOf(TargetControlID)), Json.Serialize(ok)))
        End Sub
    End Class

    ' Clicking the target shows the popup panel over a backdrop; Cancel/OK hide it. Show/Hide do the same from the server.
    Public Class ModalPopupExtender
        Inherits ExtenderBase
        Public Property PopupControlID As String
        Public Property BackgroundCssClass As String
        Public Property CancelControlID As String
        Public Property OkControlID As String
        ''' <summary>
        ''' DropShadow is kept but never read, so no shadow is drawn, unlike the toolkit.
        ''' </summary>
        Public Property DropShadow As Boolean
        Private shown As Boolean

        Private ReadOnly Property Popup As Control
            Get
                Return If(String.IsNullOrEmpty(PopupControlID), Nothing, NamingContainer.FindControl(PopupControlID))
            End Get
        End Property

        Public Sub Show()
            shown = True
            ' Show and Hide change the panel's server-side Visible, so after Hide the panel is not
            ' rendered at all, whereas the toolkit keeps it in the page and hides it on the
            ' client.
            If Popup IsNot Nothing Then Popup.Visible = True
        End Sub

        Public Sub Hide()
            shown = False
            If Popup IsNot Nothing Then Popup.Visible = False
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Dim p = Popup
            If p Is Nothing OrElse Not p.Visible Then Return
            If TypeOf p Is WebControl Then DirectCast(p, WebControl).Style("display") = "none"
            Script(String.Format("(function(t,p,c,o,bc,s){{t=document.getElementById(t);p=document.getElementById(p);if(!p)return;var bg=null;" &
                "function show(){{if(!bg){{bg=document.createElement('div');bg.className=bc;bg.style.cssText='position:fixed;left:0;top:0;width:100%;height:100%;z-index:10000;background:rgba(0,0,0,.3)';document.body.appendChild(bg)}}" &
                "p.style.display='block';p.style.position='fixed';p.style.left='50%';p.style.top='50%';p.style.transform='translate(-50%,-50%)';p.style.zIndex=10001;return false}}" &
                "function hide(){{p.style.display='none';if(bg){{bg.parentNode.removeChild(bg);bg=null}}return false}}" &
                "if(t)t.onclick=show;[c,o].forEach(function(i){{i=i&&document.getElementById(i);if(i)i.onclick=hide}});if(s)show()}})({0},{1},{2},{3},{4},{5});",
                Json.Serialize(ClientIdOf(TargetControlID)), Json.Serialize(p.ClientID), Json.Serialize(ClientIdOf(CancelControlID)),
                Json.Serialize(ClientIdOf(OkControlID)), Json.Serialize(If(BackgroundCssClass, "")), If(shown, "true", "false")))
        End Sub
    End Class

    ' On keyup (after MinimumPrefixLength characters) posts {prefixText, count[, contextKey]} as JSON to ServicePath/ServiceMethod
    ' and lists the answer (d) under the text box; choosing an item calls OnClientItemSelected(sender, e) with e.get_text()/e.get_value().
    Public Class AutoCompleteExtender
        Inherits ExtenderBase
        Public Property ServicePath As String
        Public Property ServiceMethod As String
        Public Property MinimumPrefixLength As Integer = 3
        Public Property CompletionSetCount As Integer = 10
        Public Property CompletionInterval As Integer = 300
        Public Property ContextKey As String
        Public Property UseContextKey As Boolean
        ''' <summary>
        ''' EnableCaching is never read, so each keyup posts again after the delay, where the
        ''' toolkit reuses answers it already has for a prefix.
        ''' </summary>
        Public Property EnableCaching As Boolean
        Public Property CompletionListCssClass As String
        Public Property OnClientItemSelected As String

        Public Shared Function CreateAutoCompleteItem(text As String, value As String) As String
            Return Json.Serialize(New Dictionary(Of String, String) From {{"First", text}, {"Second", value}})
        End Function

        Private Const Code As String = "(function(id,o){var t=document.getElementById(id);if(!t)return;t.setAttribute('autocomplete','off');" &
            "var l=document.createElement('div'),tm;l.className=o.css;l.style.cssText='position:absolute;z-index:9999;background:#fff;border:1px solid #999;display:none';" &
            "t.parentNode.insertBefore(l,t.nextSibling);t.onblur=function(){setTimeout(function(){l.style.display='none'},200)};" &
            "t.onkeyup=function(){clearTimeout(tm);tm=setTimeout(function(){var v=t.value;if(v.length<o.min){l.style.display='none';return}" &
            "var x=new XMLHttpRequest();x.open('POST',o.url,true);x.setRequestHeader('Content-Type','application/json; charset=utf-8');" &
            "x.onreadystatechange=function(){if(x.readyState!=4||x.status!=200)return;var r=JSON.parse(x.responseText);r=(r&&r.d!==undefined?r.d:r)||[];l.innerHTML='';" &
            "r.forEach(function(s){var it;try{it=JSON.parse(s)}catch(e){}if(!it||typeof it!='object')it={First:s,Second:s};" &
            "var d=document.createElement('div');d.textContent=it.First;d.style.cursor='pointer';d.onmousedown=function(){t.value=it.First;l.style.display='none';" &
            "if(o.sel&&window[o.sel])window[o.sel]({get_element:function(){return t}},{get_text:function(){return it.First},get_value:function(){return it.Second}})};l.appendChild(d)});" &
            "l.style.display=r.length?'block':'none'};" &
            "var p={prefixText:v,count:o.count};if(o.ctx!==null)p.contextKey=o.ctx;x.send(JSON.stringify(p))},o.delay)}})"

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Dim url = If(String.IsNullOrEmpty(ServicePath), Page.Request.FilePath, ResolveUrl(ServicePath)) & "/" & ServiceMethod
            Dim o As New Dictionary(Of String, Object) From {{"url", url}, {"min", MinimumPrefixLength}, {"count", CompletionSetCount},
                {"delay", CompletionInterval}, {"ctx", If(UseContextKey, If(ContextKey, ""), Nothing)}, {"css", If(CompletionListCssClass, "")}, {"sel", OnClientItemSelected}}
            Script(Code & "(" & Json.Serialize(ClientIdOf(TargetControlID)) & "," & Json.Serialize(o) & ");")
        End Sub
    End Class

    ''' <summary>
    ''' Carries no data here, while the toolkit's version carries the file name, size and state.
    ''' </summary>
    Public Class AsyncFileUploadEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub AsyncFileUploadEventHandler(sender As Object, e As AsyncFileUploadEventArgs)

    ' <input type=file name=UniqueID>; choosing a file submits the form (multipart), and on that postback UploadedComplete is raised.
    Public Class AsyncFileUpload
        Inherits WebControl
        Public Event UploadedComplete As AsyncFileUploadEventHandler
        Public Property OnClientUploadComplete As String

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Input)
        End Sub

        Public ReadOnly Property PostedFile As HttpPostedFile
            Get
                Return If(Page Is Nothing, Nothing, Page.Request.Files(UniqueID))
            End Get
        End Property

        Public ReadOnly Property HasFile As Boolean
            Get
                Return PostedFile IsNot Nothing AndAlso PostedFile.FileName <> ""
            End Get
        End Property

        Public ReadOnly Property FileName As String
            Get
                Return If(HasFile, Path.GetFileName(PostedFile.FileName), "")
            End Get
        End Property

        Public ReadOnly Property FileBytes As Byte()
            Get
                If Not HasFile Then Return New Byte() {}
                Dim ms As New MemoryStream()
                PostedFile.InputStream.Position = 0
                PostedFile.InputStream.CopyTo(ms)
                Return ms.ToArray()
            End Get
        End Property

        Public Sub SaveAs(fileName As String)
            PostedFile.SaveAs(fileName)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            If Page.IsPostBack AndAlso HasFile Then
                RaiseEvent UploadedComplete(Me, New AsyncFileUploadEventArgs())
                ' The client callback's second argument offers only get_fileName here, while the
                ' toolkit's also reports the length and content type.
                If Not String.IsNullOrEmpty(OnClientUploadComplete) Then Page.ClientScript.RegisterStartupScript(GetType(AsyncFileUpload), ClientID,
                    String.Format("if(window[{0}])window[{0}](document.getElementById({1}),{{get_fileName:function(){{return {2}}}}});", Json.Serialize(OnClientUploadComplete), Json.Serialize(ClientID), Json.Serialize(FileName)), True)
            End If
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            If Page.Form IsNot Nothing Then Page.Form.Enctype = "multipart/form-data"
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "file")
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            writer.AddAttribute("onchange", "if(this.value)this.form.submit()")
            MyBase.AddAttributesToRender(writer)
        End Sub

        Private Shared ReadOnly Json As New JavaScriptSerializer()
    End Class

End Namespace
