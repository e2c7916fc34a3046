' Stand-in for DataDynamics.Reports, written from the project's callers: reads a plain .rdlx, runs its query through SqlClient and writes the rows as a plain PDF or an HTML table.
Imports System.Collections.Specialized
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml.Linq
Imports DataDynamics.Reports.ReportObjectModel

Namespace DataDynamics.Reports

    Public Class ReportDefinition
        Public ReadOnly Property Report As New Report()

        Public Sub New(file As FileInfo)
            Dim x = XDocument.Load(file.FullName).Root
            Report.Title = If(Val(x, "Title"), Path.GetFileNameWithoutExtension(file.Name))
            [Enum].TryParse(Val(x, "PaperOrientation"), True, Report.PaperOrientation)
            For Each e In Els(x, "DataSource")
                Dim d As New DataSource With {.Name = Attr(e, "Name")}
                d.ConnectionProperties.ConnectString = Val(e, "ConnectString")
                Report.DataSources.Add(d)
            Next
            For Each e In Els(x, "DataSet")
                Dim s As New DataSet With {.Name = Attr(e, "Name")}
                s.Query.CommandText = Val(e, "CommandText")
                s.Query.DataSourceName = Val(e, "DataSourceName")
                For Each p In Els(e, "QueryParameter")
                    ' The Value text goes to SQL as it stands, so an expression beginning with =
                    ' is not evaluated the way the report engine would evaluate it.
                    s.Query.QueryParameters.Add(New QueryParameter With {.Name = Attr(p, "Name"), .Value = Val(p, "Value")})
                Next
                For Each f In Els(e, "Field")
                    ' Only DataField is read, so a field defined by a Value expression falls back
                    ' to its own name as the column.
                    s.Fields.Add({Attr(f, "Name"), If(Val(f, "DataField"), Attr(f, "Name"))})
                Next
                Report.DataSets.Add(s)
            Next
        End Sub

        Private Shared Function Els(x As XElement, name As String) As IEnumerable(Of XElement)
            Return x.Descendants().Where(Function(e) e.Name.LocalName = name)
        End Function

        Private Shared Function Val(x As XElement, name As String) As String
            Return Els(x, name).Select(Function(e) e.Value).FirstOrDefault()
        End Function

        Private Shared Function Attr(x As XElement, name As String) As String
            Return x.Attributes().Where(Function(a) a.Name.LocalName = name).Select(Function(a) a.Value).FirstOrDefault()
        End Function
    End Class

    Public Class ReportRuntime
        Private ReadOnly def As ReportDefinition

        Public Sub New(def As ReportDefinition)
            Me.def = def
        End Sub

        Friend ReadOnly Property Title As String
            Get
                Return def.Report.Title
            End Get
        End Property

        ' Each data set's query (a procedure name when it has no blank, else SQL text) with its parameters; Fields, when given, pick and name the columns.
        Friend Function Tables() As List(Of DataTable)
            Dim r = def.Report, list As New List(Of DataTable)
            For Each s In r.DataSets
                Dim src = If(r.DataSources.FirstOrDefault(Function(d) d.Name = s.Query.DataSourceName), r.DataSources(0))
                Dim text = s.Query.CommandText.Trim()
                Dim t As New DataTable(s.Name)
                Using cn As New SqlConnection(src.ConnectionProperties.ConnectString), cmd As New SqlCommand(text, cn)
                    If Not text.Any(AddressOf Char.IsWhiteSpace) Then cmd.CommandType = CommandType.StoredProcedure
                    For Each p In s.Query.QueryParameters
                        cmd.Parameters.AddWithValue(If(p.Name.StartsWith("@"), p.Name, "@" & p.Name), If(p.Value, DBNull.Value))
                    Next
                    Dim da As New SqlDataAdapter(cmd)
                    da.Fill(t)
                End Using
                If s.Fields.Count > 0 Then
                    Dim v As New DataTable(s.Name)
                    For Each f In s.Fields
                        v.Columns.Add(f(0), GetType(Object))
                    Next
                    For Each row As DataRow In t.Rows
                        v.Rows.Add(s.Fields.Select(Function(f) row(f(1))).ToArray())
                    Next
                    t = v
                End If
                list.Add(t)
            Next
            Return list
        End Function

        Friend Shared Function Cell(v As Object) As String
            ' Dates come out as dd/MM/yyyy, with HH:mm added when there is a time part, and the
            ' report's own Format properties are not applied.
            If TypeOf v Is Date Then Return CDate(v).ToString("dd/MM/yyyy" & If(CDate(v).TimeOfDay.Ticks = 0, "", " HH:mm"), CultureInfo.InvariantCulture)
            Return If(TypeOf v Is DBNull, "", Convert.ToString(v, CultureInfo.InvariantCulture))
        End Function

        ' The PDF extension writes <dir>/<primaryName>.pdf; the print extension has no printer here and writes nothing.
        Public Sub Render(extension As Rendering.IRenderingExtension, provider As Rendering.IO.FileStreamProvider, settings As NameValueCollection)
            If Not TypeOf extension Is Rendering.Pdf.PdfRenderingExtension Then Return
            provider.Dir.Create()
            Rendering.Pdf.PdfRenderingExtension.Write(Path.Combine(provider.Dir.FullName, provider.PrimaryName & ".pdf"), Title, Tables(), def.Report.PaperOrientation = PaperOrientation.Landscape)
        End Sub
    End Class

End Namespace

Namespace DataDynamics.Reports.ReportObjectModel

    Public Enum PaperOrientation
        Portrait
        Landscape
    End Enum

    Public Class Report
        Public ReadOnly Property DataSources As New List(Of DataSource)
        Public ReadOnly Property DataSets As New List(Of DataSet)
        Public Property PaperOrientation As PaperOrientation
        Friend Property Title As String
    End Class

    Public Class DataSource
        Public Property Name As String
        Public ReadOnly Property ConnectionProperties As New ConnectionProperties()
    End Class

    Public Class ConnectionProperties
        Public Property ConnectString As String
    End Class

    Public Class DataSet
        Public Property Name As String
        Public ReadOnly Property Query As New Query()
        Friend ReadOnly Property Fields As New List(Of String())
    End Class

    Public Class Query
        Public Property CommandText As String = ""
        Public Property DataSourceName As String
        Public ReadOnly Property QueryParameters As New List(Of QueryParameter)
    End Class

    Public Class QueryParameter
        Public Property Name As String
        Public Property Value As Object
    End Class

    ''' <summary>
    ''' An empty class here, unlike the library's, which holds a parameter's name and values.
    ''' </summary>
    Public Class ReportParameter
    End Class

End Namespace

Namespace DataDynamics.Reports.Rendering

    Public Interface IRenderingExtension
    End Interface

    Public Class SupportedSettings
        Public Function GetSettings() As NameValueCollection
            ' Always an empty collection here, unlike the library, which lists the extension's
            ' settings.
            Return New NameValueCollection()
        End Function
    End Class

End Namespace

Namespace DataDynamics.Reports.Rendering.IO

    Public Class FileStreamProvider
        Friend ReadOnly Dir As DirectoryInfo, PrimaryName As String

        Public Sub New(dir As DirectoryInfo, primaryName As String)
            Me.Dir = dir
            Me.PrimaryName = primaryName
        End Sub
    End Class

End Namespace

Namespace DataDynamics.Reports.Rendering.Graphics

    Public Class PrintDocumentRenderingExtension
        Implements IRenderingExtension

        Public Function GetSupportedSettings() As SupportedSettings
            Return New SupportedSettings()
        End Function
    End Class

End Namespace

Namespace DataDynamics.Reports.Rendering.Pdf

    ' Plain PDF 1.4: Helvetica text lines (title, column names, rows), as many A4 pages as the rows need.
    Public Class PdfRenderingExtension
        Implements IRenderingExtension

        Friend Shared Sub Write(file As String, title As String, tables As List(Of DataTable), landscape As Boolean)
            Dim w = If(landscape, 842, 595), h = If(landscape, 595, 842), m = 40, y = 0
            Dim pages As New List(Of Text.StringBuilder)
            ' A value wider than its column goes on over the next lines, broken at a space where there is one.
            Dim wrap = Function(s As String, max As Integer) As List(Of String)
                           Dim lines As New List(Of String)
                           Do While s.Length > max
                               Dim cut = s.LastIndexOf(" "c, max)
                               If cut <= 0 Then cut = max
                               lines.Add(s.Substring(0, cut).TrimEnd())
                               s = s.Substring(cut).TrimStart()
                           Loop
                           lines.Add(s)
                           Return lines
                       End Function
            Dim line = Sub(font As String, size As Integer, cells As IList(Of String))
                           Dim cw = (w - 2 * m) / Math.Max(cells.Count, 1), max = Math.Max(1, CInt(cw / (size * 0.55)))
                           Dim wrapped = cells.Select(Function(c) wrap(c.Replace(vbCr, " ").Replace(vbLf, " "), max)).ToList()
                           Dim n = wrapped.Select(Function(c) c.Count).DefaultIfEmpty(1).Max()
                           If pages.Count = 0 OrElse y < m + (size + 4) * n Then pages.Add(New Text.StringBuilder()) : y = h - m
                           For i = 0 To wrapped.Count - 1
                               For k = 0 To wrapped(i).Count - 1
                                   Dim s = wrapped(i)(k).Replace("\", "\\").Replace("(", "\(").Replace(")", "\)")
                                   pages.Last().Append(String.Format(CultureInfo.InvariantCulture, "BT /{0} {1} Tf {2:0.##} {3} Td ({4}) Tj ET" & vbLf, font, size, m + i * cw, y - k * (size + 4), s))
                               Next
                           Next
                           y -= (size + 4) * n
                       End Sub
            line("F2", 14, {title})
            For Each t In tables
                y -= 8
                line("F2", 9, t.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName).ToList())
                For Each r As DataRow In t.Rows
                    line("F1", 9, r.ItemArray.Select(AddressOf ReportRuntime.Cell).ToList())
                Next
            Next
            Dim objs As New List(Of String) From {"<< /Type /Catalog /Pages 2 0 R >>", "",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica-Bold /Encoding /WinAnsiEncoding >>"}
            Dim kids As New List(Of String)
            For Each p In pages
                objs.Add(String.Format("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 {0} {1}] /Resources << /Font << /F1 3 0 R /F2 4 0 R >> >> /Contents {2} 0 R >>", w, h, objs.Count + 2))
                kids.Add(objs.Count & " 0 R")
                objs.Add("<< /Length " & p.Length & " >>" & vbLf & "stream" & vbLf & p.ToString() & "endstream")
            Next
            objs(1) = "<< /Type /Pages /Kids [" & String.Join(" ", kids) & "] /Count " & kids.Count & " >>"
            Dim sb As New Text.StringBuilder("%PDF-1.4" & vbLf), offsets As New List(Of Integer)
            For i = 0 To objs.Count - 1
                offsets.Add(sb.Length)
                sb.Append(i + 1 & " 0 obj" & vbLf & objs(i) & vbLf & "endobj" & vbLf)
            Next
            Dim xref = sb.Length
            sb.Append("xref" & vbLf & "0 " & objs.Count + 1 & vbLf & "0000000000 65535 f " & vbLf)
            For Each o In offsets
                sb.Append(o.ToString("D10") & " 00000 n " & vbLf)
            Next
            sb.Append("trailer" & vbLf & "<< /Size " & objs.Count + 1 & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
            ' Characters above code 255 are written as ?, so text outside that range is lost in
            ' the PDF, where the library can embed fonts.
            System.IO.File.WriteAllBytes(file, sb.ToString().Select(Function(c) If(AscW(c) < 256, CByte(AscW(c)), CByte(63))).ToArray())
        End Sub
    End Class

End Namespace

Namespace DataDynamics.Reports.Web

    Public Enum SidebarVisibility
        SavePrinter
    End Enum

    ' Shows the report's title and each data set's rows as an HTML table.
    Public Class WebReportViewer
        Inherits WebControl
        Private runtime As ReportRuntime
        ''' <summary>
        ''' Kept but never read, so the viewer draws no sidebar or toolbar, only a heading and one
        ''' table per data set.
        ''' </summary>
        Public Property SidebarVisibility As SidebarVisibility

        Public Sub SetReport(runtime As ReportRuntime)
            Me.runtime = runtime
        End Sub

        Protected Overrides Sub RenderContents(w As HtmlTextWriter)
            If runtime Is Nothing Then Return
            w.Write("<h3>" & HttpUtility.HtmlEncode(runtime.Title) & "</h3>")
            For Each t In runtime.Tables()
                w.Write("<table border=""1"" cellspacing=""0"" cellpadding=""3""><tr>")
                For Each c As DataColumn In t.Columns
                    w.Write("<th>" & HttpUtility.HtmlEncode(c.ColumnName) & "</th>")
                Next
                w.Write("</tr>")
                For Each r As DataRow In t.Rows
                    w.Write("<tr>" & String.Concat(r.ItemArray.Select(Function(v) "<td>" & HttpUtility.HtmlEncode(ReportRuntime.Cell(v)) & "</td>")) & "</tr>")
                Next
                w.Write("</table>")
            Next
        End Sub
    End Class

End Namespace
