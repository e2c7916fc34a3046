Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

Public Class InvoiceTests
    ''' <summary>
    ''' Posted field names use this '$' form, while the element ids matched by Val use '_'.
    ''' </summary>
    Private Const P As String = "ctl00$ContentPlaceHolder1$"

    Private Shared Function Val(html As String, id As String) As String
        ' id goes into the pattern unescaped, so it must hold no regex metacharacters; a missing
        ' tag or a missing value attribute both give an empty string, so an assertion for "" also
        ' passes when the field is absent.
        Dim tag = Regex.Match(html, "<input[^>]*id=""ctl00_ContentPlaceHolder1_" & id & """[^>]*>").Value
        Return WebUtility.HtmlDecode(Regex.Match(tag, "value=""([^""]*)""").Groups(1).Value)
    End Function

    ' A student (with e-mail) enrolled in course 1 at school 1 with a 10% discount; returns (student id, course line id, name).
    Private Shared Function NewStudentCourse() As (Student As Integer, Line As Integer, Name As String)
        Dim name = "Inv" & NewId()
        Dim sid = CInt(Db.Scalar("INSERT INTO com_student_mst_t (location_mst_id, first_name, last_name, email) VALUES (1, @n, 'Test', @n || '@example.com') RETURNING student_mst_id", "n", name))
        ' A reception row for the new student id, carrying the same e-mail as the student.
        Db.Scalar("INSERT INTO sytanix_reception_mst_t (customer_mst_id, location_mst_id, email) VALUES (@s, 1, @e)", "s", sid, "e", name & "@example.com")
        ' The stored amount is the expected gross for this enrolment: 1500 less the 10 discount is
        ' 1350, plus 21 VAT (283.50) gives 1633.50, the same figures the invoice page must
        ' compute.
        Dim line = CInt(Db.Scalar("INSERT INTO com_stu_course_mst_t (student_mst_id, course_mst_id, course_schedule_id, sch_id, location_mst_id, amount, course_amt, vat_value, paid_amt, currency_id, discount, disc_type, enrolled_date) VALUES (@s, 1, 1, 1, 1, 1633.50, 1500, 21, 0, 1, 10, 1, '2025-02-01') RETURNING student_course_id", "s", sid))
        Return (sid, line, name)
    End Function

    ' Invoice page: customer, school 1, course (fills the lines); returns the page before saving.
    Private Shared Function FillFromCourse(b As Browser, sc As (Student As Integer, Line As Integer, Name As String)) As String
        ' Three requests in order: load the blank page, post the customer, school 1 and the
        ' Courses button, then change ddl_course to the enrolled line, whose response carries the
        ' filled invoice lines.
        b.Get("Invoice.aspx")
        b.Post("", "", P & "hfCustId", sc.Student.ToString(), P & "txtCustomerName", sc.Name, P & "ddl_Sch", "1", P & "btnCourse", "Courses")
        Return b.Post(P & "ddl_course", "", P & "ddl_course", sc.Line.ToString())
    End Function

    Private Shared Function NewInvoice(b As Browser, Optional sc As (Student As Integer, Line As Integer, Name As String) = Nothing) As Integer
        ' For a value tuple, Nothing leaves Student at 0, so omitting sc makes a fresh enrolment;
        ' passing one lets the caller check the invoice against that student.
        If sc.Student = 0 Then sc = NewStudentCourse()
        FillFromCourse(b, sc)
        ' The due date is the only field added to the course-filled form; the new invoice id is
        ' then read back from the hidInvoiceId field of the saved page.
        Dim html = b.Post("", "", P & "txtDueDate", "31/01/2027", P & "btnSubmit", "Save")
        Assert.Contains("ShowMsgBox('Data Saved Successfully')", html)
        Return CInt(Val(html, "hidInvoiceId"))
    End Function

    Private Shared Function LoggedIn() As Browser
        Dim b As New Browser()
        b.Login()
        Return b
    End Function

    <Fact>
    Public Sub NewInvoice_CourseFillsCurrencyLinesVatAndTotals_AndSaves()
        Dim b = LoggedIn(), sc = NewStudentCourse()
        Dim html = FillFromCourse(b, sc)
        Assert.Matches("<option selected=""selected"" value=""1"">EUR</option>", html)
        ' Grid rows start at ctl02: course name, certificate, course dates, then the discount line
        ' at ctl05.
        Assert.Equal("Course Name - Diamond Grading", Val(html, "gvInvoice_ctl02_txtDesc"))
        Assert.Equal("1500.00", Val(html, "gvInvoice_ctl02_txtAmt"))
        Assert.Equal("Diploma/Certificate - Diamond Grader", Val(html, "gvInvoice_ctl03_txtDesc"))
        Assert.Equal("Course Date 10/03/2025 - 14/03/2025", Val(html, "gvInvoice_ctl04_txtDesc"))
        Assert.Equal("Discount 10.00%", Val(html, "gvInvoice_ctl05_txtDesc"))
        ' 10% of 1500 is 150, shown as a negative line.
        Assert.Equal("-150.00", Val(html, "gvInvoice_ctl05_txtAmt"))
        ' Net 1350 at 21% gives 283.50 tax, and 1350 + 283.50 gives the gross 1633.5, matching the
        ' stored course amount.
        Assert.Equal("283.50", Val(html, "txtTax"))
        Assert.Equal("1350", Val(html, "txtTotal"))
        Assert.Equal("1633.5", Val(html, "txtTotalAmount"))
        html = b.Post("", "", P & "btnSubmit", "Save")
        Assert.Contains("ShowMsgBox('Data Saved Successfully')", html)
        Assert.Contains("open_print_window();", html)
        ' One query fetches the saved master row for this course line plus a count of its detail
        ' rows; today compares invoice_date with the date in SQL.
        Dim row = Db.Table("SELECT invoice_ref_no, school_mst_id, currency_id, amount, service_tax, total_amount, balance_amount, invoice_type, invoice_date::date = current_date AS today, (SELECT count(*) FROM sytanix_invoice_dtl_t d WHERE d.invoice_mst_id = i.invoice_mst_id) AS lines FROM sytanix_invoice_mst_t i WHERE student_course_id = @l", "l", sc.Line).Rows(0)
        Assert.StartsWith("SYA-", CStr(row("invoice_ref_no")))
        ' School 1, currency 1 (the EUR option above) and invoice type 52 are the expected stored
        ' values.
        Assert.Equal({1, 1, 52}, {CInt(row("school_mst_id")), CInt(row("currency_id")), CInt(row("invoice_type"))})
        ' Balance is expected to equal the full 1633.5 total; the enrolment was inserted with
        ' paid_amt 0.
        Assert.Equal({1350D, 283.5D, 1633.5D, 1633.5D}, {CDec(row("amount")), CDec(row("service_tax")), CDec(row("total_amount")), CDec(row("balance_amount"))})
        Assert.True(CBool(row("today")))
        ' Four detail rows, one for each grid line from ctl02 to ctl05.
        Assert.Equal(4L, CLng(row("lines")))
    End Sub

    <Fact>
    Public Sub LinesAddedAndRemoved_RecomputeTotals()
        Dim b = LoggedIn()
        FillFromCourse(b, NewStudentCourse())
        ' Add Row appends an empty ctl06 row after the four course lines.
        Dim html = b.Post("", "", P & "btnAddRow", "Add Row")
        Assert.Equal("", Val(html, "gvInvoice_ctl06_txtDesc"))
        ' Books 100 is posted together with the next Add Row, so it is kept and an empty ctl07
        ' follows; the total becomes 1350 + 100 = 1450.
        html = b.Post("", "", P & "gvInvoice$ctl06$txtDesc", "Books", P & "gvInvoice$ctl06$txtAmt", "100", P & "btnAddRow", "Add Row")
        Assert.Equal("Books", Val(html, "gvInvoice_ctl06_txtDesc"))
        Assert.Equal("", Val(html, "gvInvoice_ctl07_txtDesc"))
        Assert.Equal("1450", Val(html, "txtTotal"))
        ' Deleting the discount row (ctl05) and the empty ctl07 moves Books up to ctl05. The total
        ' becomes 1500 + 100 = 1600, and the gross 1883.5 is 1600 plus the earlier tax 283.50, so
        ' the tax is expected to stay unchanged here.
        html = b.Post("", "", P & "gvInvoice$ctl05$chk", "on", P & "gvInvoice$ctl07$chk", "on", P & "btnDeleteRow", "Delete Row")
        Assert.Equal("Books", Val(html, "gvInvoice_ctl05_txtDesc"))
        Assert.Equal("", Val(html, "gvInvoice_ctl06_txtDesc"))
        Assert.Equal("1600", Val(html, "txtTotal"))
        Assert.Equal("1883.5", Val(html, "txtTotalAmount"))
    End Sub

    <Fact>
    Public Sub OpenExistingInvoice_ShowsItsData()
        Dim b = LoggedIn(), sc = NewStudentCourse()
        Dim id = NewInvoice(b, sc)
        ' Opening by INVOICE_MST_ID reloads the saved invoice: the customer shows first and last
        ' name, the invoice date is the day of the save and the course dropdown lists the line
        ' with its start date.
        Dim html = b.Get("Invoice.aspx?INVOICE_MST_ID=" & id)
        Assert.Equal(CStr(Db.Scalar("SELECT invoice_ref_no FROM sytanix_invoice_mst_t WHERE invoice_mst_id = @i", "i", id)), Val(html, "txtInvoiceNo"))
        Assert.Equal(sc.Name & " Test", Val(html, "txtCustomerName"))
        Assert.Equal(Date.Today.ToString("dd/MM/yyyy"), Val(html, "txtInvoiceDate"))
        Assert.Equal("31/01/2027", Val(html, "txtDueDate"))
        Assert.Equal("Discount 10.00%", Val(html, "gvInvoice_ctl05_txtDesc"))
        Assert.Equal({"1350", "283.50", "1633.5"}, {Val(html, "txtTotal"), Val(html, "txtTax"), Val(html, "txtTotalAmount")})
        Assert.Contains("<option selected=""selected"" value=""" & sc.Line & """>Diamond Grading - 10/03/2025</option>", html)
    End Sub

    <Fact>
    Public Sub UpdateInvoice_SavesAmountsAndNewLine()
        Dim b = LoggedIn()
        Dim id = NewInvoice(b)
        b.Get("Invoice.aspx?INVOICE_MST_ID=" & id)
        b.Post("", "", P & "btnAddRow", "Add Row")
        ' The course line goes from 1500 to 1600 and Books 100 fills the row added by the previous
        ' request; with the discount still -150, net is 1600 - 150 + 100 = 1550, tax at 21% is
        ' 325.50 and gross is 1875.50. The totals are posted along with the lines.
        Dim html = b.Post("", "", P & "gvInvoice$ctl02$txtAmt", "1600", P & "gvInvoice$ctl06$txtDesc", "Books", P & "gvInvoice$ctl06$txtAmt", "100",
                          P & "txtTotal", "1550", P & "txtTax", "325.50", P & "txtTotalAmount", "1875.50", P & "btnSubmit", "Save")
        Assert.Contains("ShowMsgBox('Data Updated Successfully')", html)
        Dim row = Db.Table("SELECT amount, service_tax, total_amount, record_modified_count, (SELECT string_agg(description || '=' || value, ';' ORDER BY invoice_dtl_id) FROM sytanix_invoice_dtl_t d WHERE d.invoice_mst_id = i.invoice_mst_id) AS lines FROM sytanix_invoice_mst_t i WHERE invoice_mst_id = @i", "i", id).Rows(0)
        Assert.Equal({1550D, 325.5D, 1875.5D}, {CDec(row("amount")), CDec(row("service_tax")), CDec(row("total_amount"))})
        ' Expected count after the invoice is created and then updated once.
        Assert.Equal(2, CInt(row("record_modified_count")))
        ' Lines are ordered by invoice_dtl_id: the edited course line stays first and the new
        ' Books line comes last.
        Assert.StartsWith("Course Name - Diamond Grading=1600.00;", CStr(row("lines")))
        Assert.EndsWith(";Books=100.00", CStr(row("lines")))
    End Sub

    <Fact>
    Public Sub DeleteInvoice_RemovesItAndItsLines()
        Dim b = LoggedIn()
        Dim id = NewInvoice(b)
        b.Get("Invoice.aspx?INVOICE_MST_ID=" & id)
        Dim html = b.Post("", "", P & "btnDelete", "Delete")
        Assert.Contains("ShowMsgBoxOnSuccess('Data Deleted Successfully','Invoice.aspx')", html)
        ' Both the master row and its detail rows must be gone.
        Assert.Equal(0L, CLng(Db.Scalar("SELECT count(*) FROM sytanix_invoice_mst_t WHERE invoice_mst_id = @i", "i", id)))
        Assert.Equal(0L, CLng(Db.Scalar("SELECT count(*) FROM sytanix_invoice_dtl_t WHERE invoice_mst_id = @i", "i", id)))
    End Sub

    <Fact>
    Public Sub DeleteInvoice_LinesAlreadyGoneRefused()
        Dim b = LoggedIn()
        Dim id = NewInvoice(b)
        b.Get("Invoice.aspx?INVOICE_MST_ID=" & id)
        ' The detail rows are removed after the page has loaded; the delete must then fail and
        ' leave the master row.
        Db.Scalar("DELETE FROM sytanix_invoice_dtl_t WHERE invoice_mst_id = @i", "i", id)
        Dim html = b.Post("", "", P & "btnDelete", "Delete")
        Assert.Contains("ShowMsgBoxOnSuccess('Data Deletion Failed','Invoice.aspx')", html)
        Assert.Equal(1L, CLng(Db.Scalar("SELECT count(*) FROM sytanix_invoice_mst_t WHERE invoice_mst_id = @i", "i", id)))
    End Sub

    Private Shared Function LoadBills(b As Browser) As String
        b.Get("Invoice.aspx")
        ' Customer 1 is a seeded customer; Load Bills fills the grid from that customer's bills
        ' instead of from a course.
        Return b.Post("", "", P & "hfCustId", "1", P & "btnLoad", "Load Bills")
    End Function

    <Fact>
    Public Sub LoadCustomerBills_FillsLinesAndReports()
        Dim html = LoadBills(LoggedIn())
        Assert.Equal("Jan Peeters", Val(html, "txtPartyName"))
        Assert.Equal("Bill B-0001: 3 report(s)", Val(html, "gvInvoice_ctl03_txtDesc"))
        Assert.Equal("150.00", Val(html, "gvInvoice_ctl03_txtAmt"))
        ' The first element is the report number cell just before the ctl03 quantity input;
        ' quantity 2 at rate 25 gives the 50.00 amount, in ct.
        Assert.Equal({"R250002", "2.00", "25.00", "50.00", "ct"}, {Regex.Match(html, "<td>(R25000\d)</td>\s*<td>\s*<input[^>]*ctl03_txtQty1").Groups(1).Value,
                     Val(html, "gvInvoice_Details_ctl03_txtQty1"), Val(html, "gvInvoice_Details_ctl03_txtRate1"), Val(html, "gvInvoice_Details_ctl03_txtAmt1"), Val(html, "gvInvoice_Details_ctl03_txtPer1")})
        Assert.Contains("<td>B-0001</td><td>08/01/2025</td>", html)
    End Sub

    <Fact>
    Public Sub Out_HandsReportNumbersToReturnPage()
        Dim b = LoggedIn()
        LoadBills(b)
        Dim html = b.Post("", "", P & "btnOut", "Out")
        ' Out moves to the return page, so b.Url is checked after the response.
        Assert.EndsWith("Return.aspx?RET=Y", b.Url)
        ' The loaded report numbers reach that page as a quoted, comma-separated list,
        ' HTML-encoded.
        Assert.Contains("<span id=""returnNos"">&#39;R250001&#39;,&#39;R250002&#39;,&#39;R250003&#39;</span>", html)
    End Sub

    <Fact>
    Public Sub EmailPopup_ThenEmailsInvoicePdf()
        Dim b = LoggedIn(), sc = NewStudentCourse()
        Dim id = NewInvoice(b, sc)
        b.Get("Invoice.aspx?INVOICE_MST_ID=" & id)
        Dim html = b.Post("", "", P & "btnEmailPopup", "E-Mail")
        ' The popup is shown by script in the response, prefilled with the customer's e-mail and a
        ' subject built from the customer name.
        Assert.Contains("document.getElementById('divEMail').style.display = '';", html)
        Assert.Equal(sc.Name & "@example.com", Val(html, "txtEMailTo"))
        Assert.Equal("SYTANIX INVOICE FOR " & sc.Name & " Test", Val(html, "txtSubject"))
        Dim root = New DirectoryInfo(AppContext.BaseDirectory)
        ' Walks up from the test output folder until one holds run.sh; the PDF export folder and
        ' the mail drop are found under it. If no folder up to the root holds it, root becomes
        ' Nothing and the loop throws.
        While Not File.Exists(Path.Combine(root.FullName, "run.sh")) : root = root.Parent : End While
        ' A file whose name starts with this invoice's export name plus an extra 0; it must still
        ' exist after a successful send, so the export cleanup may not touch neighbouring names.
        Dim other = Path.Combine(root.FullName, "src", "PDF", "Invoice#" & id & "0.pdf")
        File.WriteAllText(other, "another invoice's export")
        html = b.Post("", "", P & "btnEMailSend", "Send")
        Assert.Contains("ShowMsgBoxOnSuccess('EMail Sent successfully','Invoice.aspx');", html)
        Assert.True(File.Exists(other))
        File.Delete(other)
        ' An address that cannot be used makes the send fail.
        html = b.Post("", "", P & "txtEMailTo", "no address", P & "btnEMailSend", "Send")
        Assert.Contains("ShowMsgBox('EMail Sending Failed');", html)
        ' A directory at the exact export path stops the PDF from being written, so this send must
        ' fail too; the directory is deleted before the assertion, so a failing assertion leaves
        ' nothing behind.
        Dim blocked = Directory.CreateDirectory(Path.Combine(root.FullName, "src", "PDF", "Invoice#" & id & ".pdf"))
        html = b.Post("", "", P & "txtEMailTo", sc.Name & "@example.com", P & "btnEMailSend", "Send")
        blocked.Delete()
        Assert.Contains("ShowMsgBox('EMail Sending Failed');", html)
        ' Single needs exactly one message to this student in the mail drop, so neither failed
        ' attempt may have produced mail, and that one message must carry the PDF named after the
        ' invoice.
        Dim mail = Directory.GetFiles(Path.Combine(root.FullName, "run", "mail", "new")).Select(AddressOf File.ReadAllText).Single(Function(m) m.Contains("To: " & sc.Name & "@example.com"))
        Assert.Contains("application/pdf", mail)
        Assert.Contains("filename=Invoice#" & id & ".pdf", mail)
        ' No export file for this invoice may be left in the PDF folder.
        Assert.Empty(Directory.GetFiles(Path.Combine(root.FullName, "src", "PDF"), "Invoice#" & id & ".pdf"))
    End Sub

    <Fact>
    Public Sub AjaxMethods_TaxAndHistory_AsThePageScriptCallsThem()
        Dim b = LoggedIn()
        Dim id = NewInvoice(b)
        Dim html = b.Get("Invoice.aspx?INVOICE_MST_ID=" & id)
        ' The URL is taken from the script the page emits, so the test posts where the page's own
        ' script would.
        Dim url = Regex.Match(html, "GetTaxAmount:function\(\)\{return __ajax\('([^']*)'").Groups(1).Value
        Assert.Contains("Invoice.GetTaxAmount(t, num(g('hidLocId').value)).value", html)
        Using http As New HttpClient()
            ' Posts a raw body to a path relative to Browser.BaseUrl and blocks on the result;
            ' this HttpClient carries none of the logged-in Browser's cookies.
            Dim send = Function(u As String, body As String) http.PostAsync(New Uri(New Uri(Browser.BaseUrl), u), New StringContent(body)).Result.Content.ReadAsStringAsync().Result
            ' Arguments go as a JSON array in parameter order: amount 1000 at location 1 gives 21%
            ' tax, 210.00.
            Assert.Contains("""tax_percent"":21.00,""tax_amount"":210.00", send(url, "[1000,1]"))
            ' The history method uses the same URL form; for the new invoice it must return a
            ' single INSERT entry.
            Dim hist = send(url.Replace("GetTaxAmount", "GetHistory"), "[1," & id & "]")
            Assert.Contains("""action"":""INSERT""", hist)
            Assert.Contains("""cnt"":1", hist)
        End Using
    End Sub

    <Fact>
    Public Sub Print_ShowsInvoiceReport()
        Dim b = LoggedIn()
        Dim id = NewInvoice(b)
        ' b.Html still holds the save response, which must contain the print script that opens the
        ' report view.
        Assert.Contains("window.open('Report_View.aspx?RepType=Inv&Id=' + id", b.Html)
        Dim html = b.Get("Report_View.aspx?RepType=Inv&Id=" & id)
        Assert.Contains("<h3>Invoice</h3>", html)
        Assert.Contains(CStr(Db.Scalar("SELECT invoice_ref_no FROM sytanix_invoice_mst_t WHERE invoice_mst_id = @i", "i", id)), html)
        ' The discount line row shows -150.00, EUR, the tax 283.50 and the gross 1633.50.
        Assert.Contains("<td>Discount 10.00%</td><td>-150.00</td><td>EUR</td><td>283.50</td><td>1633.50</td>", html)
    End Sub

    <Fact>
    Public Sub SearchInvoice_ByNumberCustomerAndDates_SortPageOpen()
        Dim b = LoggedIn(), sc = NewStudentCourse()
        Dim id = NewInvoice(b, sc)
        Dim refNo = CStr(Db.Scalar("SELECT invoice_ref_no FROM sytanix_invoice_mst_t WHERE invoice_mst_id = @i", "i", id))
        b.Get("Search_Invoice.aspx")
        Dim html = b.Post("", "", P & "txtInvoiceNo", refNo, P & "btnSearch", "Search")
        ' Searching by the reference gives exactly one invoice link.
        Assert.Equal(1, Regex.Matches(html, "Invoice.aspx\?INVOICE_MST_ID=\d+").Count)
        Assert.Contains("Invoice.aspx?INVOICE_MST_ID=" & id & """>" & refNo & "</a>", html)
        ' Clearing the number and filtering by the customer finds the same single invoice, since
        ' this student has only the one.
        html = b.Post("", "", P & "txtInvoiceNo", "", P & "hfCustId", sc.Student.ToString(), P & "btnSearch", "Search")
        Assert.Contains(">" & refNo & "</a>", html)
        Assert.Equal(1, Regex.Matches(html, "Invoice.aspx\?INVOICE_MST_ID=\d+").Count)
        ' hfCustId 0 drops the customer filter; 2019 holds the seeded PRO-19xx invoices, ten on
        ' the first page, with a paid box shown checked.
        html = b.Post("", "", P & "hfCustId", "0", P & "txtFrom", "01/01/2019", P & "txtTo", "31/12/2019", P & "btnSearch", "Search")
        Assert.Equal(10, Regex.Matches(html, ">PRO-19\d\d</a>").Count)
        Assert.Matches("chkPaid""[^>]*checked=""checked""", html)
        ' Sorting the same column twice reverses the order: PRO-1912 leads first, then PRO-1901.
        html = b.Post(P & "gvInvoice", "Sort$TOTAL_AMOUNT")
        Assert.Equal("PRO-1912", Regex.Match(html, ">(PRO-19\d\d)</a>").Groups(1).Value)
        html = b.Post(P & "gvInvoice", "Sort$TOTAL_AMOUNT")
        Assert.Equal("PRO-1901", Regex.Match(html, ">(PRO-19\d\d)</a>").Groups(1).Value)
        ' Page 2 holds the remaining two of the twelve 2019 invoices.
        html = b.Post(P & "gvInvoice", "Page$2")
        Assert.Equal({"PRO-1911", "PRO-1912"}, Regex.Matches(html, ">(PRO-19\d\d)</a>").Select(Function(m) m.Groups(1).Value).ToArray())
        ' The href is HTML-encoded in the page, so it is decoded before it is followed.
        html = b.Get(WebUtility.HtmlDecode(Regex.Match(html, "href=""(Invoice.aspx\?INVOICE_MST_ID=\d+)"">PRO-1911<").Groups(1).Value))
        Assert.Equal("PRO-1911", Val(html, "txtInvoiceNo"))
        b.Get("Invoice.aspx")
        ' Search Result on the invoice page goes back to the search page with query=y, which
        ' brings back the earlier results: ten rows and a pager.
        b.Post("", "", P & "searchResult", "Search Result")
        Assert.EndsWith("Search_Invoice.aspx?query=y", b.Url)
        Assert.Equal(10, Regex.Matches(b.Html, ">PRO-19\d\d</a>").Count)
        Assert.Contains("Page$2", b.Html)
    End Sub

    <Fact>
    Public Sub MisInvoice_GridPagesGroupsAndTotals()
        Dim b = LoggedIn()
        b.Get("MisInvoice.aspx")
        Dim html = b.Post("", "", P & "ddl_Sch", "1", P & "txtFromI", "01/01/2019", P & "txtToI", "31/12/2019", P & "btnSearch", "Search")
        Assert.Equal(10, Regex.Matches(html, "<td>PRO-19\d\d</td>").Count)
        Assert.Contains("<td>Total</td>", html)
        ' Footer sums over all twelve 2019 invoices: 7800 net, 1638 tax (21%), 9438 gross, and
        ' 9438 - 1210 = 8228.
        Assert.Contains("<td>7800.00</td><td>1638.00</td><td>9438.00</td><td>1210.00</td><td>8228.00</td>", html)
        ' On this grid Page$1 returns the two rows that Page$2 returns on the search page.
        html = b.Post(P & "RadGrid1", "Page$1")
        Assert.Equal({"PRO-1911", "PRO-1912"}, Regex.Matches(html, "<td>(PRO-19\d\d)</td>").Select(Function(m) m.Groups(1).Value).ToArray())
        html = b.Post(P & "RadGrid1", "Group$CURRENCY")
        Assert.Contains("Grouped by: Currency", html)
        Assert.Contains("<b>Currency: USD</b>", html)
        ' A range that starts in 2030 with no end date matches nothing.
        html = b.Post("", "", P & "ddl_Sch", "1", P & "txtFromI", "01/01/2030", P & "txtToI", "", P & "btnSearch", "Search")
        Assert.Contains("No Records Found", html)
    End Sub

    <Fact>
    Public Sub MisInvoice_ExportsExcelWithTitleAndFooter()
        Dim b = LoggedIn()
        b.Get("MisInvoice.aspx")
        b.Post("", "", P & "ddl_Sch", "1", P & "txtFromI", "01/01/2019", P & "txtToI", "31/12/2019", P & "btnSearch", "Search")
        Dim html = b.Post("", "", P & "btnExportTOExel", "Export to Excel")
        ' Only the media type is compared; any charset after ';' is ignored.
        Assert.Equal("application/vnd.ms-excel", b.ContentType.Split(";"c)(0))
        Assert.StartsWith("<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"" /><title>Invoice Details</title>", html)
        Assert.Contains("<tr><td colspan=""12"">Invoice Details</td></tr><tr><td colspan=""12"">=====", html)
        ' Unlike the paged grid, the export holds all twelve 2019 rows, with the same footer
        ' totals at the end.
        Assert.Equal(12, Regex.Matches(html, "<td>PRO-19\d\d</td>").Count)
        Assert.EndsWith("<td>Total</td><td></td><td></td><td></td><td></td><td></td><td></td><td>7800.00</td><td>1638.00</td><td>9438.00</td><td>1210.00</td><td>8228.00</td></tr></table></body></html>", html)
    End Sub

    <Fact>
    Public Sub CheckReportNo_ListsLocationNumbersAndPages()
        Dim b = LoggedIn()
        b.Get("Check_Report_No.aspx")
        Dim html = b.Post("", "", P & "ddlLocation", "1", P & "btnload", "Load")
        ' The available count must equal the number of status 'A' rows for location 1, compared as
        ' text.
        Assert.Equal(CStr(Db.Scalar("SELECT count(*) FROM sytanix_report_no_t WHERE location_mst_id = 1 AND status = 'A'")), Val(html, "txtAvailable"))
        ' Twenty numbers per page.
        Assert.Equal(20, Regex.Matches(html, "<td>R25\d{4}</td>").Count)
        Assert.Contains("<td>R250001</td><td>Head Office</td><td>Used</td><td>B-0001</td><td>07/01/2025</td>", html)
        ' Page 2 is reached once through the pager link and once by posting Page$2; both show
        ' R250021 and not R250001.
        html = b.Post(LinkOf(html, "2"), "")
        Assert.Contains("<td>R250021</td>", html)
        Assert.DoesNotContain("<td>R250001</td>", html)
        html = b.Post(P & "gvReportNumber", "Page$2")
        Assert.Contains("<td>R250021</td>", html)
        Assert.DoesNotContain("<td>R250001</td>", html)
        ' A partial number filters by prefix; six seeded numbers start with R25004.
        html = b.Post("", "", P & "txtReport", "R25004", P & "btnload", "Load")
        Assert.Equal(6, Regex.Matches(html, "<td>R25004\d</td>").Count)
    End Sub

    <Fact>
    Public Sub CheckReportNo_UnknownNumber_SaysNoRecord()
        Dim b = LoggedIn()
        b.Get("Check_Report_No.aspx")
        ' NOPE plus NewId is expected to match no report number.
        Dim html = b.Post("", "", P & "txtReport", "NOPE" & NewId(), P & "btnload", "Load")
        Assert.Contains("ShowMsgBoxOnSuccess('No Record Found.','Check_Report_No.aspx');", html)
    End Sub

    <Fact>
    Public Sub ReportView_CertificateDuplicateAndInvoice()
        Dim b = LoggedIn(), sc = NewStudentCourse()
        ' Certificate views take the course line id, not an invoice id.
        Dim html = b.Get("Report_View.aspx?RepType=Certificate&Id=" & sc.Line)
        Assert.Contains("<h3>Certificate</h3>", html)
        Assert.Contains("<td>Diploma</td><td>" & sc.Name & " Test</td><td>Diamond Grading</td><td>Diamond Grader</td><td>10/03/2025</td><td>14/03/2025</td><td>Sytanix Diamond School</td>", html)
        html = b.Get("Report_View.aspx?RepType=DCertificate&Id=" & sc.Line)
        Assert.Contains("<h3>Duplicate Certificate</h3>", html)
        Assert.Contains("<td>Diploma (Duplicate)</td><td>" & sc.Name & " Test</td>", html)
        ' The invoice view takes the id of the seeded PRO-1903 invoice, looked up by its
        ' reference.
        html = b.Get("Report_View.aspx?RepType=Inv&Id=" & CStr(Db.Scalar("SELECT invoice_mst_id FROM sytanix_invoice_mst_t WHERE invoice_ref_no = 'PRO-1903'")))
        Assert.Contains("<td>PRO-1903</td><td>10/03/2019</td><td>Sytanix Diamond School</td><td>Jan Peeters</td><td>Course Name - Diamond Grading (part)</td><td>300.00</td><td>USD</td>", html)
    End Sub

    <Fact>
    Public Sub ReportTool_Opens()
        Dim html = LoggedIn().Get("ReportTool.aspx")
        Assert.Contains("<h3>Report Tool</h3>", html)
    End Sub

    <Fact>
    Public Sub SecondInvoiceForSameCourse_IsRefused()
        Dim b = LoggedIn(), sc = NewStudentCourse()
        NewInvoice(b, sc)
        ' Same course line again: the save must be refused and only one invoice may exist for it.
        FillFromCourse(b, sc)
        Dim html = b.Post("", "", P & "btnSubmit", "Save")
        Assert.Contains("ShowMsgBoxOnSuccess('Invoice already exists','Invoice.aspx')", html)
        Assert.Equal(1L, CLng(Db.Scalar("SELECT count(*) FROM sytanix_invoice_mst_t WHERE student_course_id = @l", "l", sc.Line)))
    End Sub

    <Fact>
    Public Sub StaleUpdate_IsRefused()
        ' Two separate sessions load the same invoice before either saves; a's update changes it,
        ' so b's save from the older page is refused and the line keeps a's 1400.
        Dim a = LoggedIn(), b = LoggedIn()
        Dim id = NewInvoice(a)
        a.Get("Invoice.aspx?INVOICE_MST_ID=" & id)
        b.Get("Invoice.aspx?INVOICE_MST_ID=" & id)
        Assert.Contains("Data Updated Successfully", a.Post("", "", P & "gvInvoice$ctl02$txtAmt", "1400", P & "btnSubmit", "Save"))
        Dim html = b.Post("", "", P & "gvInvoice$ctl02$txtAmt", "1200", P & "btnSubmit", "Save")
        Assert.Contains("ShowMsgBoxOnSuccess('Data Updation Failed','Invoice.aspx')", html)
        Assert.Equal(1400D, CDec(Db.Scalar("SELECT value FROM sytanix_invoice_dtl_t WHERE invoice_mst_id = @i ORDER BY invoice_dtl_id LIMIT 1", "i", id)))
    End Sub

    <Fact>
    Public Sub WithoutInvoiceRights_SaveAndDeleteAreHidden()
        Dim login = "inv" & NewId()
        ' A role with one action row (screen 2500, action 1) and a user that copies admin's stored
        ' password, so it logs in with the admin password; the user is linked to the role and to
        ' school 1.
        Dim role = CInt(Db.Scalar("INSERT INTO sec_user_role_mst_t (user_role_name, location_mst_id) VALUES (@n, 1) RETURNING user_role_id", "n", login))
        Db.Scalar("INSERT INTO sec_user_role_action_mst_t (user_role_id, screen_id, action_id, location_mst_id) VALUES (@r, 2500, 1, 1)", "r", role)
        Dim userId = CInt(Db.Scalar("INSERT INTO sec_user_mst_t (user_login_name, user_login_password, username, location_mst_id) SELECT @n, user_login_password, @n, 1 FROM sec_user_mst_t WHERE user_login_name = 'admin' RETURNING user_id", "n", login))
        Db.Scalar("INSERT INTO sec_user_to_user_role_mst_t (user_id, user_role_id, location_mst_id) VALUES (@u, @r, 1)", "u", userId, "r", role)
        Db.Scalar("INSERT INTO sec_user_to_school_mst_t (user_id, sch_mst_id) VALUES (@u, 1)", "u", userId)
        Dim b As New Browser()
        b.Login(login, "admin")
        Dim html = b.Get("Invoice.aspx")
        Assert.Contains("Sytanix Diamond School", html)
        Assert.DoesNotContain(P & "btnSubmit", html)
        ' The closing quote keeps btnDeleteRow from matching.
        Assert.DoesNotContain(P & "btnDelete""", html)
        ' E-mail stays available without the other rights.
        Assert.Contains(P & "btnEmailPopup", html)
    End Sub
End Class
