Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

' Custom search: Search_utility with Customise_Search.ascx (students, FormID 2100), Search_Result, Auto_Fill_Search.asmx.
Public Class SearchTests
    ''' <summary>
    ''' P is the name prefix of every control inside the embedded Search user control, so posted
    ''' field names are built as P plus the control id; R is the page's own content prefix, and Grid
    ''' is the result grid's postback event target.
    ''' </summary>
    Const P As String = "ctl00$ContentPlaceHolder1$Search$"
    Const R As String = "ctl00$ContentPlaceHolder1$"
    Const Grid As String = "ctl00$ContentPlaceHolder1$RadGrid1"

    ' Students with a unique first name; last names N01.., cities Gent/Lier; returns the first name.
    Private Shared Function Students(count As Integer, Optional lastName As String = Nothing) As String
        ' The Zq prefix plus eight hex characters makes the first name unique per test, so
        ' conditions on it see only this test's rows; Substring(2, 6) is the first six hex
        ' characters, giving Student_Id values such as abc1231, abc1232 for i = 1, 2.
        Dim name = "Zq" & NewId()
        For i = 1 To count
            ' Rows alternate F for odd i and M for even i; City is Gent when i is a multiple of 3
            ' and Lier otherwise, so Students(4) gives N01 F Lier, N02 M Lier, N03 F Gent, N04 M
            ' Lier; a lastName argument replaces every N-number.
            Db.Scalar("INSERT INTO COM_STUDENT_MST_T (Location_Mst_Id, Student_Id, First_Name, Last_Name, Sex, City, Country) VALUES (1, @id, @f, @l, @s, @c, 1)",
                      "id", name.Substring(2, 6) & i, "f", name, "l", If(lastName, "N" & i.ToString("00")), "s", If(i Mod 2 = 0, "M", "F"), "c", If(i Mod 3 = 0, "Gent", "Lier"))
        Next
        Return name
    End Function

    ' Index of the item with this label in a CheckBoxList of the control.
    Private Shared Function Item(html As String, list As String, label As String) As String
        ' Matches the checkbox id suffix list_n directly followed by the label text and turns it
        ' into the posted name P, list, $, n; if the label is not on the page the index is empty
        ' and the name ends in $.
        Return P & list & "$" & Regex.Match(html, list & "_(\d+)"">" & Regex.Escape(label) & "<").Groups(1).Value
    End Function

    ' Filter field -> condition radio -> values -> Add Condition.
    Private Shared Sub AddCondition(b As Browser, field As String, radio As String, ParamArray values() As String)
        ' Three postbacks in order: tick the field and move it right, post the condition radio as
        ' the event target with its group value, then post the values with Add Condition; radios
        ' named rdNum… belong to NumCond and all others to StrCond.
        b.Post("", "", Item(b.Html, "ChklFilter", field), "on", P & "btnConRight", ">")
        b.Post(P & radio, "", P & If(radio.StartsWith("rdNum"), "NumCond", "StrCond"), radio)
        ' Values are flat name/value pairs, and the button pair goes last.
        b.Post("", "", values.Concat({P & "btnAddCon", "Add Condition"}).ToArray())
    End Sub

    Private Shared Function Search(b As Browser, ParamArray fields() As String) As String
        ' Extra pairs such as a report name, a typed condition text or a saved report id are sent
        ' together with the Search button.
        Return b.Post("", "", fields.Concat({P & "btnSearch", "Search"}).ToArray())
    End Function

    ' The result grid's data rows as cell texts.
    Private Shared Function Rows(html As String) As List(Of String())
        ' Only rgItem and rgAlternatingItem rows are data rows, so group headers and the pager are
        ' skipped; tags inside cells are stripped and empty cells dropped, so with the default
        ' display columns (Student No, First Name, Last Name, Student City) index 2 is Last Name.
        Return Regex.Matches(html, "<tr class=""rg(?:Alternating)?Item"">(.*?)</tr>", RegexOptions.Singleline).Select(
            Function(m) Regex.Matches(m.Groups(1).Value, "<td[^>]*>(.*?)</td>").Select(Function(c) Regex.Replace(c.Groups(1).Value, "<[^>]+>", "")).Where(Function(t) t <> "").ToArray()).ToList()
    End Function

    ' ---------- Search_utility / Customise_Search ----------
    <Fact> Sub PickDisplayColumns()
        Dim name = Students(2)
        Dim b = Open("Search_utility.aspx?FormID=2100")
        ' Gender is appended to the selected list, Student City is removed and Gender moves up one
        ' place, which yields the order asserted below.
        b.Post("", "", Item(b.Html, "chklDisplay", "Gender"), "on", P & "btnDisRight", ">")
        b.Post("", "", Item(b.Html, "chklSelDisplay", "Student City"), "on", P & "btnDisLeft", "<")
        b.Post("", "", Item(b.Html, "chklSelDisplay", "Gender"), "on", P & "btnMoveUp", "Up")
        Dim shown = Regex.Matches(b.Html, "chklSelDisplay_\d+"">([^<]*)<").Select(Function(m) m.Groups(1).Value).ToArray()
        Assert.Equal({"Student No", "First Name", "Gender", "Last Name"}, shown)
        AddCondition(b, "First Name", "rdStrEqualTo", P & "txtCon", name)
        Search(b)
        Assert.Contains("Search_Result.aspx", b.Url, StringComparison.OrdinalIgnoreCase)
        Dim found = Rows(b.Html)
        Assert.Equal(2, found.Count)
        ' Student 1 has the Student_Id prefix plus 1, sex F and last name N01, and no city column
        ' because it was removed.
        Assert.Contains(found, Function(r) r.SequenceEqual({name.Substring(2, 6) & "1", name, "F", "N01"}))
        Assert.DoesNotContain("Student City", b.Html)
    End Sub

    <Fact> Sub AddAndRemoveConditions()
        Dim name = Students(3)
        Dim b = Open("Search_utility.aspx?FormID=2100")
        ' The first nine characters (Zq plus seven hex) match all three students, Gent keeps only
        ' i = 3, and the ends-with-02 condition is removed again before searching.
        AddCondition(b, "First Name", "rdStrStart", P & "txtCon", name.Substring(0, 9))
        AddCondition(b, "Student City", "rdStrEqualTo", P & "txtCon", "Gent")
        AddCondition(b, "Last Name", "rdStrEnd", P & "txtCon", "02")
        Assert.Contains(">Start with " & name.Substring(0, 9) & "<", b.Html)
        Assert.Contains(">End 02<", b.Html)
        ' The last lnkRemove link belongs to the most recently added condition, so posting its
        ' event target drops End 02.
        b.Post(Regex.Matches(b.Html, "__doPostBack\(&#39;([^&]*lnkRemove)").Last().Groups(1).Value, "")
        Assert.DoesNotContain(">End 02<", b.Html)
        Search(b)
        Assert.Equal({"N03"}, Rows(b.Html).Select(Function(r) r(2)))
    End Sub

    <Fact> Sub CombineConditions()
        Dim name = Students(3)
        Dim b = Open("Search_utility.aspx?FormID=2100")
        AddCondition(b, "First Name", "rdStrEqualTo", P & "txtCon", name)
        AddCondition(b, "Last Name", "rdStrEqualTo", P & "txtCon", "N01")
        AddCondition(b, "Last Name", "rdStrEqualTo", P & "txtCon", "N03")
        ' Each condition row has a chkCon checkbox; the second one is posted with no value before
        ' Combine Conditions, and the generated expression then puts OR between [b] and [c].
        Dim ands = Regex.Matches(b.Html, "name=""([^""]*chkCon)""").Select(Function(m) m.Groups(1).Value).ToArray()
        b.Post("", "", ands(1), Nothing, P & "btnModQuery", "Combine Conditions")
        Assert.Contains("value=""[a] AND [b] OR [c]""", b.Html)
        ' The typed expression with parentheses is what runs: this name and (N01 or N03); with no
        ' sort column the result is ordered before comparing.
        Search(b, P & "txtSelCon", "[a] AND ([b] OR [c])")
        Assert.Equal({"N01", "N03"}, Rows(b.Html).Select(Function(r) r(2)).OrderBy(Function(x) x))
    End Sub

    <Fact> Sub PickSortColumns()
        Dim name = Students(4)
        Dim b = Open("Search_utility.aspx?FormID=2100")
        AddCondition(b, "First Name", "rdStrEqualTo", P & "txtCon", name)
        ' The sort is by City, then by Last Name.
        b.Post("", "", Item(b.Html, "ChklSort", "Student City"), "on", P & "btnSrtRight", ">")
        b.Post("", "", Item(b.Html, "ChklSort", "Last Name"), "on", P & "btnSrtRight", ">")
        ' The last imgSort image belongs to Last Name; an image click posts .x and .y coordinates
        ' and switches that column to descending.
        Dim img = Regex.Matches(b.Html, "name=""([^""]*imgSort)""").Last().Groups(1).Value
        b.Post("", "", img & ".x", "1", img & ".y", "1")
        Assert.Contains("down_arrow.gif", b.Html)
        Search(b)
        ' City ascending puts Gent (N03) first, then the Lier rows with last names descending:
        ' N04, N02, N01.
        Assert.Equal({"N03", "N04", "N02", "N01"}, Rows(b.Html).Select(Function(r) r(2)))
    End Sub

    <Fact> Sub SaveAndRunNamedReport()
        Dim name = Students(2)
        Dim report = "Rep " & name
        Dim b = Open("Search_utility.aspx?FormID=2100")
        AddCondition(b, "First Name", "rdStrEqualTo", P & "txtCon", name)
        b.Post("", "", Item(b.Html, "ChklSort", "Last Name"), "on", P & "btnSrtRight", ">")
        Search(b, P & "txtReportName", report)
        Assert.Equal(2, Rows(b.Html).Count)
        ' The saved report keeps the conditions in Quary_I with the name as a quoted literal and
        ' the ordering in Quary_II.
        Dim saved = Db.Table("SELECT Report_Id, Quary_I, Quary_II FROM SYTANIX_REPORT_MST_T WHERE Report_Name = @n AND Screen_Id = 2100", "n", report)
        Assert.Equal(1, saved.Rows.Count)
        Assert.Contains("'" & name & "'", CStr(saved.Rows(0)("Quary_I")))
        Assert.Contains("order by S.LAST_NAME asc", CStr(saved.Rows(0)("Quary_II")))
        ' A fresh browser sees the report in the dropdown, and choosing it reruns the saved query
        ' with its ascending last-name order.
        Dim c = Open("Search_utility.aspx?FormID=2100")
        Assert.Contains(">" & report & "<", c.Html)
        Search(c, P & "drdReport", saved.Rows(0)("Report_Id").ToString())
        Assert.Equal({"N01", "N02"}, Rows(c.Html).Select(Function(r) r(2)))
        c = Open("Search_utility.aspx?FormID=2100")
        ' A condition added on top of the saved report narrows its result to N02.
        AddCondition(c, "Last Name", "rdStrEqualTo", P & "txtCon", "N02")
        Search(c, P & "drdReport", saved.Rows(0)("Report_Id").ToString())
        Assert.Equal({"N02"}, Rows(c.Html).Select(Function(r) r(2)))
    End Sub

    <Fact> Sub NewAndReset()
        Dim b = Open("Search_utility.aspx?FormID=2100")
        AddCondition(b, "First Name", "rdStrEqualTo", P & "txtCon", "Nobody")
        ' The reset inside the control and the page-level btn_reset both return to the bare
        ' FormID=2100 page without conditions, while the filter field list stays.
        b.Post("", "", P & "btnReset", "Reset")
        Assert.EndsWith("FormID=2100", b.Url)
        Assert.DoesNotContain(">Is Equal to Nobody<", b.Html)
        AddCondition(b, "First Name", "rdStrEqualTo", P & "txtCon", "Nobody")
        b.Post("", "", R & "btn_reset", "Reset")
        Assert.EndsWith("FormID=2100", b.Url)
        Assert.DoesNotContain(">Is Equal to Nobody<", b.Html)
        Assert.Contains(">First Name<", b.Html)
        ' New leads to the entry screen of the searched form.
        b.Post("", "", R & "Btn_New", "New")
        Assert.EndsWith("/Student.aspx", b.Url)
    End Sub

    ' ---------- Search_Result ----------
    <Fact> Sub ResultRowsLinkToTheirScreen()
        ' The apostrophe in the last name shows the condition value going through the search and
        ' into the result link intact.
        Dim name = Students(1, "O'Brien")
        Dim id = Db.Scalar("SELECT Student_Mst_Id FROM COM_STUDENT_MST_T WHERE First_Name = @f", "f", name)
        Dim b = Open("Search_utility.aspx?FormID=2100")
        AddCondition(b, "Last Name", "rdStrEqualTo", P & "txtCon", "O'Brien")
        AddCondition(b, "First Name", "rdStrEqualTo", P & "txtCon", name)
        Search(b)
        Dim link = Regex.Match(b.Html, "<a href=""(Student\.aspx\?[^""]*)"">([^<]*)</a>")
        Assert.Equal("Student.aspx?STUDENT_MST_ID=" & id.ToString() & "&amp;STUDENT_ID=" & name.Substring(2, 6) & "1", link.Groups(1).Value)
        ' The href is HTML-encoded (&amp;), so it is decoded before being requested.
        b.Get(Net.WebUtility.HtmlDecode(link.Groups(1).Value))
        Assert.Contains("value=""" & name & """", b.Html)
    End Sub

    <Fact> Sub ResultGroupingAndPaging()
        ' Thirteen rows give Page 1 of 2 with ten rows per page; Page$1 is the zero-based index of
        ' the second page, which holds N11 to N13.
        Dim name = Students(13)
        Dim b = Open("Search_utility.aspx?FormID=2100")
        AddCondition(b, "First Name", "rdStrEqualTo", P & "txtCon", name)
        Search(b)
        Assert.Equal(10, Rows(b.Html).Count)
        Assert.Contains("Page 1 of 2", b.Html)
        b.Post(Grid, "Page$1")
        Assert.Equal({"N11", "N12", "N13"}, Rows(b.Html).Select(Function(r) r(2)))
        ' Grouping by city puts a bold header before each group; N11 and N13 are Lier (not
        ' multiples of 3), and rows keep their links.
        b.Post(Grid, "Group$Student City")
        Assert.Contains("<b>Student City: Lier</b>", b.Html)
        Assert.Contains("href=""Student.aspx?STUDENT_MST_ID=", b.Html)
    End Sub

    <Fact> Sub ResultExportToExcelAndWord()
        Dim name = Students(12)
        Dim b = Open("Search_utility.aspx?FormID=2100")
        AddCondition(b, "First Name", "rdStrEqualTo", P & "txtCon", name)
        Search(b)
        Dim result = b.Html
        b.Post("", "", R & "btnExportTOExel", "Export to Excel")
        Assert.Equal("application/vnd.ms-excel", b.ContentType.Split(";"c)(0))
        ' Twelve students plus one header row give 13 rows, so the export holds every match and
        ' not just the first page of ten.
        Assert.Equal(13, Regex.Matches(b.Html, "<tr>").Count)
        Assert.Contains("<td>N12</td>", b.Html)
        ' The search result HTML is restored so that the Word export posts from the result form,
        ' not from the Excel response.
        b.Html = result
        b.Post("", "", R & "btnExportToWord", "Export to Word")
        Assert.Equal("application/msword", b.ContentType.Split(";"c)(0))
        Assert.Contains("<td>First Name</td>", b.Html)
        Assert.Contains("<td>N12</td>", b.Html)
    End Sub

    ' ---------- Auto_Fill_Search.asmx ----------
    <Fact> Sub AutoFillWebMethods()
        Dim name = Students(1)
        Dim emp = "Emp" & name
        ' Two employees share the first name; only Taken gets a user row below, and SearchEmployee
        ' must return just the one without a login.
        Db.Scalar("INSERT INTO COM_EMPLOYEE_MST_T (Location_Mst_Id, First_Name, Last_Name) VALUES (1, @f, 'Free'), (1, @f, 'Taken')", "f", emp)
        Db.Scalar("INSERT INTO SEC_USER_MST_T (User_Login_Name, Employee_Id, Location_Mst_Id) SELECT @l, Employee_Mst_Id, 1 FROM COM_EMPLOYEE_MST_T WHERE First_Name = @f AND Last_Name = 'Taken'", "l", "u" & name, "f", emp)
        Dim http As New HttpClient()
        ' JSON requests return {"d":…} with each entry as a JSON string, which is why the inner
        ' quotes appear escaped in the assertions.
        Dim [call] = Function(method As String, prefix As String) http.PostAsync(Browser.BaseUrl & "Auto_Fill_Search.asmx/" & method,
            New StringContent("{""prefixText"":""" & prefix & """,""count"":10}", Text.Encoding.UTF8, "application/json")).Result.Content.ReadAsStringAsync().Result
        ' SearchCustomers matches on the Student_Id prefix and returns name, last name and
        ' Student_Id as one text.
        Assert.Contains("\""First\"":\""" & name & " N01 " & name.Substring(2, 6) & "1\""", [call]("SearchCustomers", name.Substring(2, 6)))
        Assert.Contains("\""First\"":\""" & name & " N01\""", [call]("SearchStudents", name))
        Dim emps = [call]("SearchEmployee", emp)
        Assert.Contains(emp & " Free", emps)
        Assert.DoesNotContain(emp & " Taken", emps)
        ' The shape, stone and job lookups rely on rows already present in the database; a prefix
        ' that matches nothing returns an empty d array.
        Assert.Contains("Round Brilliant", [call]("getDiamond_Shapes", "rou"))
        Assert.Contains("Oval", [call]("Get_Dia_Shapes", "ov"))
        Assert.Contains("Corundum", [call]("Get_ColorStone_Species", "cor"))
        Assert.Contains("Sapphire", [call]("Get_ColorStone_Variety", "sap"))
        Assert.Contains("Vivid", [call]("Get_ColorStone_ColorQuality", "viv"))
        Assert.Contains("Grading Report", [call]("getDiamond_Jobs", "gra"))
        Assert.Equal("{""d"":[]}", [call]("getDiamond_Shapes", "zzz"))
        ' A form-encoded post gets the XML response, where each entry sits unescaped inside a
        ' string element.
        Dim xml = http.PostAsync(Browser.BaseUrl & "Auto_Fill_Search.asmx/SearchStudents", New FormUrlEncodedContent({KeyValuePair.Create("prefixText", name)})).Result.Content.ReadAsStringAsync().Result
        Assert.Contains("<string>{""First"":""" & name & " N01""", xml)
    End Sub

    ' ---------- rules and error paths ----------
    <Fact> Sub DuplicateReportNameRefused()
        Dim name = Students(1)
        ' Saving the same report name from two separate sessions leaves only one row.
        For i = 1 To 2
            Dim b = Open("Search_utility.aspx?FormID=2100")
            AddCondition(b, "First Name", "rdStrEqualTo", P & "txtCon", name)
            Search(b, P & "txtReportName", "Dup " & name)
        Next
        Assert.Equal(1L, Db.Scalar("SELECT count(*) FROM SYTANIX_REPORT_MST_T WHERE Report_Name = @n", "n", "Dup " & name))
    End Sub

    <Fact> Sub NumberConditionAndNoDisplayColumns()
        Dim name = Students(3)
        ' With the three inserted ids consecutive starting at first, the range first+1 to first+5
        ' covers N02 and N03 only.
        Dim first = CInt(Db.Scalar("SELECT min(Student_Mst_Id) FROM COM_STUDENT_MST_T WHERE First_Name = @f", "f", name))
        Dim b = Open("Search_utility.aspx?FormID=2100")
        AddCondition(b, "First Name", "rdStrEqualTo", P & "txtCon", name)
        AddCondition(b, "Student Ref", "rdNumBetween", P & "txtCon_1", (first + 1).ToString(), P & "txtCon_2", (first + 5).ToString())
        Assert.Contains(">Is Between " & (first + 1) & " And " & (first + 5) & "<", b.Html)
        Dim page = b.Html
        ' Removing every display column keeps the search on Search_utility; the page saved before
        ' the removal is then restored, so the second search posts the columns again and reaches
        ' the results.
        b.Post("", "", P & "btnDisAllLeft", "<<")
        Search(b)
        Assert.Contains("Search_utility.aspx", b.Url, StringComparison.OrdinalIgnoreCase)
        b.Html = page
        Search(b)
        Assert.Equal({"N02", "N03"}, Rows(b.Html).Select(Function(r) r(2)))
    End Sub

    <Fact> Sub NotLoggedIn()
        Dim b As New Browser()
        ' Without Login, both pages redirect to Login.aspx.
        b.Get("Search_Result.aspx?FormID=2100")
        Assert.Contains("Login.aspx", b.Url, StringComparison.OrdinalIgnoreCase)
        b.Get("Search_utility.aspx?FormID=2100")
        Assert.Contains("Login.aspx", b.Url, StringComparison.OrdinalIgnoreCase)
    End Sub
End Class
