' Stand-in for Ajax (AjaxPro-style), written from the project's callers: serves <AjaxMethod> methods as JSON at ajax/<type>,<assembly>.ashx.
Imports System.IO
Imports System.Reflection
Imports System.Web
Imports System.Web.Script.Serialization

Namespace Ajax

    ''' <summary>
    ''' The attribute takes no arguments in this stub, and every method gets session state because
    ''' the handler always requests it, unlike the library, where a method sees the session only
    ''' when its AjaxMethod attribute asks for it with an HttpSessionStateRequirement.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public Class AjaxMethodAttribute
        Inherits Attribute
    End Class

    Public Class Utility
        ' __ajax(url, arguments, n): the first n arguments are posted as a JSON array; a function after them makes the call asynchronous.
        Private Const Core As String = "function __ajax(u,a,n){var p=[].slice.call(a,0,n),cb=typeof a[n]=='function'?a[n]:null,x=new XMLHttpRequest();" &
            "x.open('POST',u,!!cb);x.setRequestHeader('Content-Type','application/json; charset=utf-8');" &
            "var r=function(){try{return JSON.parse(x.responseText)}catch(e){return {value:null,error:{Message:x.status+' '+x.statusText}}}};" &
            "if(cb)x.onreadystatechange=function(){if(x.readyState==4)cb(r())};x.send(JSON.stringify(p));return cb?x:r()}"

        Public Shared Sub RegisterTypeForAjax(t As Type)
            Dim page = TryCast(HttpContext.Current.Handler, UI.Page)
            If page Is Nothing Then Return
            Dim url = VirtualPathUtility.ToAbsolute("~/ajax/" & t.FullName & "," & t.Assembly.GetName().Name & ".ashx")
            Dim js As New Text.StringBuilder("var " & t.Name & "={")
            For Each m In AjaxHandlerFactory.Methods(t)
                js.AppendFormat("{0}:function(){{return __ajax('{1}?method={0}',arguments,{2})}},", m.Name, url, m.GetParameters().Length)
            Next
            page.ClientScript.RegisterClientScriptBlock(GetType(Utility), "core", Core, True)
            page.ClientScript.RegisterClientScriptBlock(GetType(Utility), t.FullName, js.ToString().TrimEnd(","c) & "};", True)
        End Sub
    End Class

    ' Handler for ajax/*.ashx: runs the named <AjaxMethod> of the type in the file name and answers {"value":..., "error":...}.
    Public Class AjaxHandlerFactory
        Implements IHttpHandler, SessionState.IRequiresSessionState

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                Return True
            End Get
        End Property

        Friend Shared Function Methods(t As Type) As IEnumerable(Of MethodInfo)
            Return t.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static).Where(Function(m) m.IsDefined(GetType(AjaxMethodAttribute), True))
        End Function

        Public Sub ProcessRequest(ctx As HttpContext) Implements IHttpHandler.ProcessRequest
            Dim js As New JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}
            Dim value As Object = Nothing, err As Object = Nothing
            Try
                Dim t = Type.GetType(Path.GetFileNameWithoutExtension(ctx.Request.FilePath), True, True)
                Dim m = Methods(t).First(Function(x) x.Name = ctx.Request.QueryString("method"))
                Dim body = New StreamReader(ctx.Request.InputStream).ReadToEnd()
                Dim args = If(body.Trim() = "", New Object() {}, js.Deserialize(Of Object())(body))
                Dim ps = m.GetParameters()
                Dim vals(ps.Length - 1) As Object
                For i = 0 To ps.Length - 1
                    vals(i) = Conv(If(i < args.Length, args(i), Nothing), ps(i).ParameterType)
                Next
                value = Plain(m.Invoke(If(m.IsStatic, Nothing, Activator.CreateInstance(t)), vals))
            Catch ex As Exception
                If TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing Then ex = ex.InnerException
                err = New Dictionary(Of String, Object) From {{"Message", ex.Message}, {"Type", ex.GetType().FullName}}
            End Try
            ctx.Response.ContentType = "application/json"
            ctx.Response.Write(js.Serialize(New Dictionary(Of String, Object) From {{"value", value}, {"error", err}}))
        End Sub

        Private Shared Function Conv(v As Object, t As Type) As Object
            If v Is Nothing Then Return If(t.IsValueType, Activator.CreateInstance(t), Nothing)
            If t.IsInstanceOfType(v) Then Return v
            Return Convert.ChangeType(v, If(Nullable.GetUnderlyingType(t), t), System.Globalization.CultureInfo.InvariantCulture)
        End Function

        ' DataTable -> array of {column: value}; DataSet -> array of those; everything else as JavaScriptSerializer writes it.
        Private Shared Function Plain(o As Object) As Object
            If TypeOf o Is DataSet Then Return DirectCast(o, DataSet).Tables.Cast(Of DataTable)().Select(Function(t) Plain(t)).ToList()
            Dim dt = TryCast(o, DataTable)
            If dt Is Nothing Then Return o
            Return dt.Rows.Cast(Of DataRow)().Select(Function(r) dt.Columns.Cast(Of DataColumn)().ToDictionary(Function(c) c.ColumnName, Function(c) If(r.IsNull(c), Nothing, r(c)))).ToList()
        End Function
    End Class

End Namespace
