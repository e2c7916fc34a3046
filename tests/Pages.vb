Imports System.Text.RegularExpressions

' What the page tests share: a logged-in browser on a page, and reading inputs, links and grid rows from its HTML.
Public Module Pages
    Public Function NewId() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    Public Function Open(page As String, Optional user As String = "admin", Optional password As String = "admin") As Browser
        Dim b As New Browser()
        b.Login(user, password)
        b.Get(page)
        Return b
    End Function

    ' Event target of the link button whose text is the given text.
    Public Function LinkOf(html As String, text As String) As String
        Return Regex.Match(html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">" & Regex.Escape(text) & "<").Groups(1).Value
    End Function

    Public Function Value(html As String, id As String) As String
        Dim tag = Regex.Match(html, "<input[^>]*id=""([^""]*_)?" & id & """[^>]*>").Value
        Return Net.WebUtility.HtmlDecode(Regex.Match(tag, "value=""([^""]*)""").Groups(1).Value)
    End Function

    ' Name prefix of the grid row that shows the given text, e.g. ctl00$ContentPlaceHolder1$grid$ctl03$.
    Public Function RowOf(html As String, grid As String, text As String) As String
        Dim table = html.Substring(Math.Max(0, html.IndexOf("id=""ctl00_ContentPlaceHolder1_" & grid & """")))
        For Each row As Match In Regex.Matches(table, "<tr\b.*?</tr>", RegexOptions.Singleline)
            If row.Value.Contains(">" & text & "<") OrElse row.Value.Contains("value=""" & text & """") Then
                Return Regex.Match(row.Value, "name=""(ctl00\$ContentPlaceHolder1\$" & grid & "\$ctl\d+\$)").Groups(1).Value
            End If
        Next
        Return ""
    End Function
End Module
