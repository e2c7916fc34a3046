Imports System.Text.RegularExpressions
Imports Xunit

' Students: Student, Search_student, Student_Status, CourseCompletion, LoginClient and StudentClietnt.
Public Class StudentTests
    ''' <summary>
    ''' Same naming-container prefix as in the other test class.
    ''' </summary>
    Const P As String = "ctl00$ContentPlaceHolder1$"
    ''' <summary>
    ''' GridView data rows are numbered from ctl02, since ctl01 is the header, so this prefixes
    ''' controls of the first course line. ctl03 is the second.
    ''' </summary>
    Const Row0 As String = P & "grvStudentCourse$ctl02$"

    Private Shared Function Selected(html As String, name As String) As String
        ' The Singleline option lets the lazy match span lines up to the first closing select tag.
        ' The selected option's value comes back, or empty if nothing is selected.
        Dim sel = Regex.Match(html, "<select[^>]*name=""" & Regex.Escape(name) & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        Return Regex.Match(sel, "<option selected=""selected"" value=""([^""]*)""").Groups(1).Value
    End Function

    ' A student with one course line (course 1, its first schedule), made in the database; returns Student_Mst_Id.
    Private Shared Function NewStudent(last As String, Optional course As Integer = 1, Optional complete As String = Nothing) As Integer
        ' student_id is "T" plus the last name, and the birth date 25 December 1990 is what later
        ' tests type as 25/12/1990 or 25121990. The company contains the last name, so searches by
        ' company find it.
        Dim id = CInt(Db.Scalar("insert into com_student_mst_t (location_mst_id, student_id, first_name, last_name, birth_date, company_name, entered_on) values (1, @s, 'Test', @l, '1990-12-25', 'Co' || @l, now()) returning student_mst_id",
                                "s", "T" & last, "l", last))
        ' Selecting from com_course_mst_t means an unknown course id inserts no line. The schedule
        ' is the course's lowest schedule id. Amount 1815, pay_type 2 and venue Room A are checked
        ' after edits. Enrolment on 2025-01-10 falls inside the Student_Status date window.
        Db.Scalar("insert into com_stu_course_mst_t (student_mst_id, course_mst_id, course_schedule_id, sch_id, location_mst_id, course_complete, amount, paid_amt, pay_type, currency_id, enrolled_date, discount, disc_type, record_modified_count, venue_name) " &
                  "select @i, c.course_mst_id, (select min(course_schedule_id) from com_course_schedule_mst_t where course_mst_id = c.course_mst_id), c.sch_mst_id, 1, @p, 1815, 0, 2, 1, '2025-01-10', 0, 1, 1, 'Room A' from com_course_mst_t c where c.course_mst_id = @c",
                  "i", id, "c", course, "p", complete)
        Return id
    End Function

    Private Shared Function LineOf(student As Integer) As Integer
        ' NewStudent makes one line, so the lowest line id is that line.
        Return CInt(Db.Scalar("select min(student_course_id) from com_stu_course_mst_t where student_mst_id = @i", "i", student))
    End Function

    ' ---------- Student ----------
    <Fact> Sub Student_NewWithGeneratedIdAndCourseLine()
        Dim last = "New" & NewId()
        Dim b = Open("Student.aspx")
        ' A new student has no ID until saving generates one.
        Assert.Equal("", Value(b.Html, "txtStudentId"))
        ' Posting the school dropdown as event target mimics its auto-postback, which fills the
        ' row's course list.
        b.Post(Row0 & "cboSch", "", Row0 & "cboSch", "1")
        Assert.Contains(">" & CStr(Db.Scalar("select course_name::text from com_course_mst_t where course_mst_id = 1")) & "<", b.Html)
        b.Post(Row0 & "cboCourse", "", Row0 & "cboCourse", "1")
        ' Value looks fields up by client id, where the dollar signs of the name become
        ' underscores.
        Assert.Equal(CStr(Db.Scalar("select diploma::text from com_course_mst_t where course_mst_id = 1")), Value(b.Html, "grvStudentCourse_ctl02_txtD_C"))
        Dim sched = CStr(Db.Scalar("select min(course_schedule_id)::text from com_course_schedule_mst_t where course_mst_id = 1"))
        b.Post(Row0 & "cboCourseDate", "", Row0 & "cboCourseDate", sched)
        ' Choosing a schedule prices the line at 1815.00. Ticking chkNoVAT shows 1500.00, since
        ' 1815 is 1500 × 1.21.
        Assert.Equal("1815.00", Value(b.Html, "txtAmt"))
        b.Post(Row0 & "chkNoVAT", "", Row0 & "chkNoVAT", "on")
        Assert.Equal("1500.00", Value(b.Html, "txtAmt"))
        ' The birth date is typed day first.
        b.Post("", "", P & "txtfName", "Eva", P & "txtlName", last, P & "txtBirthDate", "25/12/1990", P & "btnSubmit", "Save")
        Dim row = Db.Table("select student_mst_id, student_id, birth_date from com_student_mst_t where last_name = @l", "l", last).Rows(0)
        Assert.Contains("Data Saved, Student ID: " & row("student_id").ToString(), b.Html)
        ' The generated ID is all digits, unlike the "T…" ids that NewStudent writes.
        Assert.Matches("^\d+$", row("student_id").ToString())
        Assert.Equal(New Date(1990, 12, 25), CDate(row("birth_date")))
        Dim line = Db.Table("select course_mst_id, course_schedule_id, amount, currency_id from com_stu_course_mst_t where student_mst_id = @i", "i", row("student_mst_id")).Rows(0)
        Assert.Equal(1, CInt(line("course_mst_id")))
        Assert.Equal(CInt(sched), CInt(line("course_schedule_id")))
        ' The saved amount is the figure shown after the box was ticked.
        Assert.Equal(1500D, CDec(line("amount")))
        Assert.Equal(1, CInt(line("currency_id")))
    End Sub
    <Fact> Sub Student_OpenExisting()
        Dim last = "Open" & NewId()
        Dim id = NewStudent(last)
        ' The page loads a saved student by STUDENT_MST_ID. It shows the birth date day first and
        ' the amount with two decimals.
        Dim b = Open("Student.aspx?STUDENT_MST_ID=" & id)
        Assert.Equal(last, Value(b.Html, "txtlName"))
        Assert.Equal("T" & last, Value(b.Html, "txtStudentId"))
        Assert.Equal("25/12/1990", Value(b.Html, "txtBirthDate"))
        Assert.Equal("1", Selected(b.Html, Row0 & "cboCourse"))
        Assert.Equal("1815.00", Value(b.Html, "grvStudentCourse_ctl02_txtAmt"))
    End Sub

    <Fact> Sub Student_CountryChangeFillsPhoneCode()
        Dim b = Open("Student.aspx")
        ' Country 1 fills the phone and fax codes with 32 and prefixes the misc number fields with
        ' "BE-".
        b.Post(P & "cboCountry", "", P & "cboCountry", "1")
        Assert.Equal("32", Value(b.Html, "tCouCode"))
        Assert.Equal("32", Value(b.Html, "tFaxCode"))
        Assert.Matches("value=""BE-"" name=""[^""]*\$txt_mics_number_type""", b.Html)
        ' The contact country dropdown fills its own code field; country 5 gives 44.
        b.Post(P & "ddlC_country", "", P & "ddlC_country", "5")
        Assert.Equal("44", Value(b.Html, "txtC_cntryCode1"))
    End Sub

    <Fact> Sub Student_AddAndRemoveCourseLines()
        Dim last = "Lines" & NewId()
        Dim id = NewStudent(last)
        Dim b = Open("Student.aspx?STUDENT_MST_ID=" & id)
        ' For a student with one saved line, the page renders three course dropdowns.
        Assert.Equal(3, Regex.Matches(b.Html, "\$cboCourse""").Count)
        Dim row1 = P & "grvStudentCourse$ctl03$"
        ' Choosing then clearing a course on the second row before Add Line checks that the grid
        ' state survives these postbacks.
        b.Post(row1 & "cboCourse", "", row1 & "cboCourse", "2")
        b.Post(row1 & "cboCourse", "", row1 & "cboCourse", "---Select---")
        b.Post("", "", P & "btnAdd", "Add Line")
        ' Add Line appends one more row.
        Assert.Equal(4, Regex.Matches(b.Html, "\$cboCourse""").Count)
        b.Post(row1 & "cboCourse", "", row1 & "cboCourse", "2")
        b.Post(row1 & "cboCourseDate", "", row1 & "cboCourseDate", CStr(Db.Scalar("select min(course_schedule_id)::text from com_course_schedule_mst_t where course_mst_id = 2")))
        b.Post(row1 & "cboCourseDate", "", row1 & "cboCourseDate", "---Select---")
        ' Clearing the date after choosing one puts the placeholder into the amount box.
        Assert.Equal("---Select Date---", Value(b.Html, "grvStudentCourse_ctl03_txtAmt"))
        b.Post("", "", P & "btnSubmit", "Save")
        Assert.Contains("Data Updated Successfully", b.Html)
        ' The second row keeps course 2 without a schedule and is still saved, giving two lines.
        Assert.Equal(2L, Db.Scalar("select count(*) from com_stu_course_mst_t where student_mst_id = @i", "i", id))
        b.Get("Student.aspx?STUDENT_MST_ID=" & id)
        ' Reloading first gives a clean form. Then the second row's delete box is ticked and
        ' Remove Lines is posted.
        b.Post("", "", row1 & "chkDelete", "on", P & "btn_del_level", "Remove Lines")
        Assert.Equal(2, Regex.Matches(b.Html, "\$cboCourse""").Count)
        ' The first line survives the removal with course 1 still selected.
        Assert.Equal("1", Selected(b.Html, Row0 & "cboCourse"))
        b.Post("", "", P & "btnSubmit", "Save")
        Assert.Contains("Data Updated Successfully", b.Html)
        Dim lines = Db.Table("select course_mst_id, pay_type, venue_name from com_stu_course_mst_t where student_mst_id = @i", "i", id)
        Assert.Equal(1, lines.Rows.Count)
        Assert.Equal(1, CInt(lines.Rows(0)("course_mst_id")))
        ' pay_type and venue come from NewStudent and are not on the form, so the save must keep
        ' them.
        Assert.Equal(2, CInt(lines.Rows(0)("pay_type")))
        Assert.Equal("Room A", lines.Rows(0)("venue_name").ToString())
    End Sub

    <Fact> Sub Student_PhotoUpload()
        Dim last = "Photo" & NewId()
        Dim id = NewStudent(last)
        Dim b = Open("Student.aspx?STUDENT_MST_ID=" & id)
        ' A minimal PNG image is used for the upload.
        Dim png = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mNk+M9QDwADhgGAWjR9awAAAABJRU5ErkJggg==")
        ' The same bytes under a non-image file name must be rejected, so no preview data URI
        ' appears.
        b.PostFile(P & "AsyncUpload1", "me.aspx", png)
        Assert.DoesNotContain("data:image/", b.Html)
        b.PostFile(P & "AsyncUpload1", "me.png", png)
        ' The accepted upload is previewed inline as a base64 data URI before any save.
        Assert.Contains("data:image/png;base64,", b.Html)
        b.Post("", "", P & "btnSubmit", "Save")
        Assert.Contains("Data Updated Successfully", b.Html)
        ' On save the image is stored as STU_ plus the student id with the .png extension, and
        ' that name is kept in student_image.
        Assert.Equal("STU_" & id & ".png", CStr(Db.Scalar("select student_image::text from com_student_mst_t where student_mst_id = @i", "i", id)))
        b.Get("Student.aspx?STUDENT_MST_ID=" & id)
        Assert.Contains("src=""Images/Students/STU_" & id & ".png""", b.Html)
        b.Get("Images/Students/STU_" & id & ".png")
        ' The file served back is byte-for-byte the uploaded one.
        Assert.Equal(png, b.Bytes)
    End Sub

    <Fact> Sub Student_Update()
        Dim last = "Upd" & NewId()
        Dim id = NewStudent(last)
        Dim b = Open("Student.aspx?STUDENT_MST_ID=" & id)
        ' Only company and profession are posted.
        b.Post("", "", P & "txtCompany", "Newco " & last, P & "txtProfession", "Polisher", P & "btnSubmit", "Save")
        Assert.Contains("ShowMsgBoxOnSuccess('Data Updated Successfully','Student.aspx')", b.Html)
        Dim row = Db.Table("select company_name, profession, student_id, birth_date from com_student_mst_t where student_mst_id = @i", "i", id).Rows(0)
        Assert.Equal("Newco " & last, row("company_name").ToString())
        Assert.Equal("Polisher", row("profession").ToString())
        ' The student ID and birth date stay as NewStudent set them.
        Assert.Equal("T" & last, row("student_id").ToString())
        Assert.Equal(New Date(1990, 12, 25), CDate(row("birth_date")))
        Assert.Equal(1L, Db.Scalar("select count(*) from com_stu_course_mst_t where student_mst_id = @i", "i", id))
        ' Changing the company records exactly one history row with the new name.
        Assert.Equal(1L, Db.Scalar("select count(*) from com_stu_company_history_mst_t where student_mst_id = @i and company_name = @c", "i", id, "c", "Newco " & last))
    End Sub

    <Fact> Sub Student_Delete()
        Dim id = NewStudent("Del" & NewId())
        Dim b = Open("Student.aspx?STUDENT_MST_ID=" & id)
        b.Post("", "", P & "btnDelete", "Delete")
        Assert.Contains("ShowMsgBoxOnSuccess('Student deleted Successfully','Student.aspx')", b.Html)
        Assert.Equal(0L, Db.Scalar("select count(*) from com_student_mst_t where student_mst_id = @i", "i", id))
        ' Deleting a student also removes its course lines.
        Assert.Equal(0L, Db.Scalar("select count(*) from com_stu_course_mst_t where student_mst_id = @i", "i", id))
    End Sub

    <Fact> Sub Student_Navigation()
        Dim last = "Nav" & NewId()
        Dim id = NewStudent(last)
        Dim b = Open("Student.aspx?STUDENT_MST_ID=" & id)
        ' Reset reloads the same student URL, while New opens a blank form.
        b.Post("", "", P & "btnReset", "Reset")
        Assert.EndsWith("Student.aspx?STUDENT_MST_ID=" & id, b.Url)
        b.Post("", "", P & "btnNew", "New")
        Assert.EndsWith("/Student.aspx", b.Url)
        Assert.Equal("", Value(b.Html, "txtlName"))
        b.Get("Search_student.aspx")
        ' This search is remembered and later restored through query=y.
        b.Post("", "", P & "txtname", last, P & "btnSearch", "Search")
        b.Get("Student.aspx")
        ' The Search Result button on Student goes back to the search page with query=y, which
        ' shows the last results.
        b.Post("", "", P & "searchResult", "Search Result")
        Assert.EndsWith("Search_student.aspx?query=y", b.Url)
        Assert.Contains(">Test " & last & "<", b.Html)
    End Sub

    <Fact> Sub Student_AdvancedSearch()
        Dim b = Open("Student.aspx")
        b.Post("", "", P & "advancesearch", "Advanced Search")
        ' Advanced Search leads to a URL carrying FormID=2100.
        Assert.Contains("FormID=2100", b.Url)
    End Sub
    <Fact> Sub Student_EnrolmentAndCompletionMail()
        Dim last = "Mail" & NewId(), address = last & "@example.com"
        Dim b = Open("Student.aspx")
        ' Each tuple pairs a grid row prefix with a course id. Both rows get their course and its
        ' lowest schedule.
        For Each line In {(Row0, 1), (P & "grvStudentCourse$ctl03$", 2)}
            b.Post(line.Item1 & "cboCourse", "", line.Item1 & "cboCourse", line.Item2.ToString())
            b.Post(line.Item1 & "cboCourseDate", "", line.Item1 & "cboCourseDate", CStr(Db.Scalar("select min(course_schedule_id)::text from com_course_schedule_mst_t where course_mst_id = @c", "c", line.Item2)))
        Next
        ' The address is unique per run, so filtering mail by its To line finds only this test's
        ' messages.
        b.Post("", "", P & "txtfName", "Eva", P & "txtlName", last, P & "txtBirthDate", "25/12/1990", P & "txtEmail", address, P & "btnSubmit", "Save")
        Dim student = Db.Table("select student_mst_id, student_id from com_student_mst_t where last_name = @l", "l", last).Rows(0)
        Dim root = New IO.DirectoryInfo(AppContext.BaseDirectory)
        ' Walks up from the test binary folder to the folder holding run.sh. The mail drop lies
        ' under run/mail/new there.
        While Not IO.File.Exists(IO.Path.Combine(root.FullName, "run.sh")) : root = root.Parent : End While
        ' The lambda rereads every file on each call, so later calls see mail written since.
        Dim mails = Function() IO.Directory.GetFiles(IO.Path.Combine(root.FullName, "run", "mail", "new")).Select(AddressOf IO.File.ReadAllText).Where(Function(m) m.Contains("To: " & address)).ToList()
        ' Saving a new student sends exactly one enrolment mail, listing both courses.
        Dim enrolled = mails().Single()
        Assert.Contains("Subject: Student Enrollment Details", enrolled)
        For Each course In {1, 2}
            Assert.Contains("<td>" & CStr(Db.Scalar("select course_name::text from com_course_mst_t where course_mst_id = @c", "c", course)) & "</td>", enrolled)
        Next
        ' The username is the generated student ID, and the password is the birth date as ddMMyyyy
        ' digits.
        Assert.Contains("<td>Username</td><td>" & student("student_id").ToString(), enrolled)
        Assert.Contains("<td>Password</td><td>25121990", enrolled)
        b.Get("Student.aspx?STUDENT_MST_ID=" & student("student_mst_id").ToString())
        ' Posts the first line's res choice as chkP, which brings the completion mail.
        b.Post("", "", Row0 & "res", "chkP", P & "btnSubmit", "Save")
        Assert.Contains("Data Updated Successfully", b.Html)
        Dim completed = mails().Single(Function(m) m.Contains("Subject: Student Course completion Details"))
        Assert.Contains("<td>" & CStr(Db.Scalar("select course_name::text from com_course_mst_t where course_mst_id = 1")) & "</td>", completed)
        ' Two mails in total: the update sent only the completion mail, not a second enrolment
        ' mail.
        Assert.Equal(2, mails().Count)
    End Sub

    <Fact> Sub Student_MiscNumbers()
        Dim id = NewStudent("Misc" & NewId())
        Dim b = Open("Student.aspx?STUDENT_MST_ID=" & id)
        ' Finds a misc number row's name prefix by its hidden type id. The id is looked up from
        ' the type name, so none is hard-coded.
        Dim row = Function(type As String) Regex.Match(b.Html, "name=""([^""]*\$)mics_grid_hid_id"" value=""" &
                      CStr(Db.Scalar("select misc_number_type_id::text from com_misc_number_type_mst_t where misc_number_type = @t", "t", type)) & """").Groups(1).Value
        Dim vat = row("VAT Number"), passport = row("Passport No")
        ' Dates in the misc grid are typed day first.
        b.Post("", "", vat & "txt_mics_number_type", "BE-0123", passport & "txt_mics_number_type", "P555", passport & "txt_issue_Date", "01/02/2020",
               passport & "txt_exp_date", "01/02/2030", P & "btnSubmit", "Save")
        Assert.Contains("Data Updated Successfully", b.Html)
        b.Get("Student.aspx?STUDENT_MST_ID=" & id)
        Assert.Contains("value=""BE-0123""", b.Html)
        Assert.Contains("value=""P555""", b.Html)
        Assert.Contains("value=""01/02/2030""", b.Html)
        ' The VAT number is emptied and the passport number changed.
        b.Post("", "", vat & "txt_mics_number_type", "", passport & "txt_mics_number_type", "P777", P & "btnSubmit", "Save")
        Dim rows = Db.Table("select misc_number::text, expiry_date from com_stu_misc_no_detl_mst_t where student_mst_id = @i", "i", id)
        ' An emptied number leaves no row. The passport row keeps its expiry although the expiry
        ' was not posted again.
        Assert.Equal(1, rows.Rows.Count)
        Assert.Equal("P777", CStr(rows.Rows(0)(0)))
        Assert.Equal(New Date(2030, 2, 1), CDate(rows.Rows(0)(1)))
    End Sub

    ' ---------- Search_student ----------
    Private Shared Function Search(what As String, value As String) As Browser
        ' Each search starts on a fresh page and fills one field, named by the control ID in what.
        Dim b = Open("Search_student.aspx")
        b.Post("", "", P & what, value, P & "btnSearch", "Search")
        Return b
    End Function

    <Fact> Sub SearchStudent_Search()
        Dim last = "Find" & NewId()
        NewStudent(last)
        ' The lowercase search term matches "Test" plus the last name, so the name search spans
        ' first and last names without regard to case.
        Dim b = Search("txtname", "test " & last)
        Assert.Contains(">Test " & last & "<", b.Html)
        Assert.Contains(">T" & last & "<", b.Html)
        Assert.Contains("25/12/1990", b.Html)
        Assert.Contains("btndelete", b.Html)
    End Sub

    <Fact> Sub SearchStudent_Sort()
        Dim id = NewId()
        NewStudent("A" & id)
        NewStudent("B" & id)
        ' Both student IDs contain id, so one search finds both.
        Dim b = Search("txt_student_id", id)
        b.Post(P & "student_grid", "Sort$Name")
        ' The first Name sort puts B before A; the second click reverses it.
        Assert.True(b.Html.IndexOf("Test B" & id) < b.Html.IndexOf("Test A" & id))
        b.Post(P & "student_grid", "Sort$Name")
        Assert.True(b.Html.IndexOf("Test A" & id) < b.Html.IndexOf("Test B" & id))
    End Sub

    <Fact> Sub SearchStudent_Page()
        Dim id = NewId()
        For i = 1 To 12
            ' Two-digit numbering makes the name order match the number order.
            NewStudent("Pg" & i.ToString("00") & id)
        Next
        Dim b = Search("txtCompany", id)
        ' Page one holds ten rows, and page two the remaining two of twelve.
        Assert.Equal(10, Regex.Matches(b.Html, "\$chk_row""").Count)
        b.Post(P & "student_grid", "Page$2")
        Assert.Equal(2, Regex.Matches(b.Html, "\$chk_row""").Count)
        b.Post(P & "student_grid", "Sort$Name")
        b.Post(P & "student_grid", "Page$2")
        ' After the Name sort, page two holds Pg02 then Pg01, while Pg12 went to page one. This
        ' matches the order seen in SearchStudent_Sort.
        Assert.True(b.Html.IndexOf(">Test Pg02" & id & "<") < b.Html.IndexOf(">Test Pg01" & id & "<"))
        Assert.DoesNotContain("Pg12" & id, b.Html)
        Dim row = Regex.Match(b.Html, "name=""([^""]*\$)std_name"" value=""Test Pg02" & id & """").Groups(1).Value
        ' A box ticked on page two is posted while moving to page one. The delete after returning
        ' still removes Pg02, so ticks survive paging.
        b.Post(P & "student_grid", "Page$1", row & "chk_row", "on")
        b.Post(P & "student_grid", "Page$2")
        b.Post("", "", P & "btndelete", "Delete")
        Assert.Equal(0L, Db.Scalar("select count(*) from com_student_mst_t where last_name = @n", "n", "Pg02" & id))
    End Sub

    <Fact> Sub SearchStudent_DeleteTicked()
        Dim last = "Tick" & NewId()
        Dim id = NewStudent(last)
        Dim keep = NewStudent(last & "K")
        Dim b = Search("txtname", last)
        ' The hidden name with the exact full name picks this student, not the one whose name has
        ' a trailing K, although the search finds both.
        Dim row = Regex.Match(b.Html, "name=""([^""]*\$)std_name"" value=""Test " & last & """").Groups(1).Value
        b.Post("", "", row & "chk_row", "on", P & "btndelete", "Delete")
        Assert.Contains("ShowMsgBoxOnSuccess('Data Deleted Sucessfully','Search_Student.aspx')", b.Html)
        Assert.Equal(0L, Db.Scalar("select count(*) from com_student_mst_t where student_mst_id = @i", "i", id))
        Assert.Equal(1L, Db.Scalar("select count(*) from com_student_mst_t where student_mst_id = @i", "i", keep))
    End Sub

    <Fact> Sub SearchStudent_QueryRestoresLastSearch()
        Dim last = "Back" & NewId()
        NewStudent(last)
        Dim b = Search("txtname", last)
        b.Get("Search_student.aspx")
        ' A plain visit shows no results.
        Assert.DoesNotContain(">Test " & last & "<", b.Html)
        b.Get("Search_student.aspx?query=y")
        ' query=y restores the last search.
        Assert.Contains(">Test " & last & "<", b.Html)
    End Sub

    ' ---------- Student_Status ----------
    <Fact> Sub StudentStatus_Filter()
        Dim id = NewId()
        ' Two students on courses 1 and 3. Only the course 1 student passes the course filter.
        Dim a = NewStudent("StA" & id, 1)
        NewStudent("StB" & id, 3)
        Dim b = Open("Student_Status.aspx")
        ' The school dropdown starts on school 1.
        Assert.Equal("1", Selected(b.Html, P & "ddl_school"))
        b.Post("", "", P & "ddlCourse", "1", P & "txtFrmDate", "01/01/2025", P & "txtToDate", "31/01/2025", P & "txtName", id, P & "btnLoad", "Search")
        Assert.Contains(">Test StA" & id & "<", b.Html)
        Assert.DoesNotContain("StB" & id, b.Html)
        Dim paid = Regex.Match(b.Html, "name=""([^""]*\$)txtPaidAmt""").Groups(1).Value
        ' The paid amount is edited in the grid and saved.
        b.Post("", "", paid & "txtPaidAmt", "12.50", P & "btn_Save", "Save")
        Assert.Contains("Data Saved Successfully", b.Html)
        Assert.Equal(12.5D, CDec(Db.Scalar("select paid_amt from com_stu_course_mst_t where student_mst_id = @i", "i", a)))
        ' A from-date after the 10 January enrolment drops the line.
        b.Post("", "", P & "txtFrmDate", "11/01/2025", P & "btnLoad", "Search")
        Assert.DoesNotContain("StA" & id, b.Html)
    End Sub

    <Fact> Sub StudentStatus_OpenInvoiceCreditNoteAndCertificate()
        Dim id = NewId()
        ' Only this student's line is marked complete ("P"). The other line is not, so it gets no
        ' certificate link.
        Dim a = NewStudent("InvA" & id, 1, "P")
        Dim c = NewStudent("InvC" & id, 2)
        ' Two invoice rows of different types, one per line, so each gets a link.
        Dim inv = Db.Scalar("insert into sytanix_invoice_mst_t (invoice_ref_no, school_mst_id, invoice_type, invoice_date, student_id, student_course_id, amount, total_amount) values (@r, 1, 52, now(), @s, @l, 1815, 1815) returning invoice_mst_id", "r", "I" & id, "s", a, "l", LineOf(a))
        Dim cn = Db.Scalar("insert into sytanix_invoice_mst_t (invoice_ref_no, school_mst_id, invoice_type, invoice_date, student_id, student_course_id, amount, total_amount) values (@r, 1, 179, now(), @s, @l, 10, 10) returning invoice_mst_id", "r", "C" & id, "s", c, "l", LineOf(c))
        Db.Scalar("insert into sytanix_invoice_dtl_t (invoice_mst_id, description, value) values (@i, 'Course fee', 1815)", "i", inv)
        Dim b = Open("Student_Status.aspx")
        b.Post("", "", P & "txtName", id, P & "btnLoad", "Search")
        Assert.Contains("fnPDFINV(" & inv.ToString() & ")", b.Html)
        Assert.Contains("fnPDFINV(" & cn.ToString() & ")", b.Html)
        ' The certificate link function depends on the course's diploma_cert: "D" gives fnPDFD,
        ' anything else gives fnPDF.
        Dim cert = If(CStr(Db.Scalar("select diploma_cert::text from com_course_mst_t where course_mst_id = 1")) = "D", "fnPDFD(", "fnPDF(")
        Assert.Contains(cert & LineOf(a) & ")", b.Html)
        Assert.DoesNotContain("(" & LineOf(c) & ")", b.Html)
        ' The report page serves the certificate for a line id and the invoice for an invoice id.
        ' Each output must carry the student name or the invoice reference.
        b.Get("Report_View.aspx?RepType=" & If(cert = "fnPDFD(", "DCertificate", "Certificate") & "&Id=" & LineOf(a))
        Assert.Contains("InvA" & id, b.Html)
        b.Get("Report_View.aspx?RepType=Inv&Id=" & inv.ToString())
        Assert.Contains("I" & id, b.Html)
    End Sub

    ' ---------- CourseCompletion ----------
    <Fact> Sub CourseCompletion_FilterMarkAndSave()
        Dim last = "Cmp" & NewId()
        Dim id = NewStudent(last, 2)
        Dim b = Open("CourseCompletion.aspx")
        ' Choosing the location first posts back and fills the course dropdown.
        b.Post(P & "Ddl_loc", "", P & "Ddl_loc", "1")
        ' The start date of course 2's first schedule is read as text and used as the filter
        ' start.
        Dim start = CStr(Db.Scalar("select start_date::text from com_course_schedule_mst_t where course_schedule_id = (select min(course_schedule_id) from com_course_schedule_mst_t where course_mst_id = 2)"))
        b.Post("", "", P & "cousr_drop", "2", P & "txtStartDate", start, P & "txtEndDate", "31/12/2099", P & "btnSearch", "Search")
        Assert.Contains(">Test " & last & "<", b.Html)
        Assert.DoesNotContain(">Jan Peeters<", b.Html)
        ' The grid row is found by the hidden course line id, so the save marks this line.
        Dim row = Regex.Match(b.Html, "name=""([^""]*\$)hidCourseID"" value=""" & LineOf(id) & """").Groups(1).Value
        Assert.NotEqual("", row)
        b.Post("", "", row & "chk_row", "on", P & "btnSubmit", "Save")
        Assert.Contains("ShowMsgBoxOnSuccess('Data Saved Successfully','CourseCompletion.aspx')", b.Html)
        ' Ticking the row and saving stores "P" as course_complete.
        Assert.Equal("P", CStr(Db.Scalar("select course_complete::text from com_stu_course_mst_t where student_mst_id = @i", "i", id)))
    End Sub

    ' ---------- LoginClient / StudentClietnt ----------
    <Fact> Sub LoginClient_ByUserNameAndBirthDate()
        Dim last = "Cli" & NewId()
        Dim id = NewStudent(last, 1, "P")
        Dim b As New Browser()
        b.Get("LoginClient.aspx")
        ' This page has no master, so its field names carry no prefix. The user name is the
        ' student ID with a day-first birth date.
        b.Post("", "", "txtUserName", "T" & last, "txtBirthDate1", "25/12/1990", "btnLogin", "Login")
        ' Success lands on StudentClietnt.aspx with the student_mst_id as id.
        Assert.EndsWith("StudentClietnt.aspx?id=" & id, b.Url)
        Assert.Contains(">Test " & last & "<", b.Html)
        Assert.Contains(">T" & last & "<", b.Html)
        Assert.Contains(">25/12/1990<", b.Html)
        Assert.Contains(">" & CStr(Db.Scalar("select course_name::text from com_course_mst_t where course_mst_id = 1")) & "<", b.Html)
    End Sub

    <Fact> Sub LoginClient_ByNamesAndBirthDate()
        Dim last = "Nam" & NewId()
        Dim id = NewStudent(last)
        Dim b As New Browser()
        b.Get("LoginClient.aspx")
        ' The other sign-in route takes first and last names, with the lowercase first name
        ' accepted, and the birth date as eight digits ddMMyyyy.
        b.Post("", "", "txtfirstName", "test", "txtLastName", last, "txtBirthDate2", "25121990", "btnLogin", "Login")
        Assert.EndsWith("StudentClietnt.aspx?id=" & id, b.Url)
        Assert.Contains(">Test " & last & "<", b.Html)
    End Sub

    <Fact> Sub StudentClient_CertificatePdf()
        Dim last = "Pdf" & NewId()
        Dim id = NewStudent(last, 2, "P")
        Dim b As New Browser()
        b.Get("LoginClient.aspx")
        b.Post("", "", "txtUserName", "T" & last, "txtBirthDate1", "25/12/1990", "btnLogin", "Login")
        ' A completed line shows the fnPDF link.
        Assert.Contains("fnPDF(" & LineOf(id) & ")", b.Html)
        ' Posting the line id and the hidden view button returns the certificate as a PDF.
        b.Post("", "", P & "hidCoursePDF", LineOf(id).ToString(), P & "HidBtnViewPDF", "View PDF")
        Assert.Equal("application/pdf", b.ContentType)
        ' Latin1 maps each byte to one character, so the PDF bytes can be searched as text.
        Dim pdf = Text.Encoding.Latin1.GetString(b.Bytes)
        Assert.StartsWith("%PDF", pdf)
        Assert.Contains("Test " & last, pdf)
        ' Text may be split over several Tj operators, so their string operands are joined before
        ' searching.
        Assert.Contains("Sytanix Diamond School", String.Join(" ", Regex.Matches(pdf, "\((.*?)\) Tj").Select(Function(m) m.Groups(1).Value)))
    End Sub

    ' ---------- rules and error paths ----------
    <Fact> Sub Student_MissingNameRefused()
        Dim last = "Miss" & NewId()
        Dim b = Open("Student.aspx")
        b.Post("", "", P & "txtlName", last, P & "btnSubmit", "Save")
        ' With only a last name the save fails, and no student row is written.
        Assert.Contains("ShowMsgBoxOnSuccess('Data Save Failed','Student.aspx')", b.Html)
        Assert.Equal(0L, Db.Scalar("select count(*) from com_student_mst_t where last_name = @l", "l", last))
    End Sub

    <Fact> Sub Student_InvoicedStudentNotDeletedNorLineChanged()
        Dim id = NewStudent("Inv" & NewId())
        ' A minimal invoice on the student's only line.
        Db.Scalar("insert into sytanix_invoice_mst_t (invoice_ref_no, school_mst_id, invoice_type, student_id, student_course_id) values ('X', 1, 52, @s, @l)", "s", id, "l", LineOf(id))
        Dim b = Open("Student.aspx?STUDENT_MST_ID=" & id)
        ' After an invoice exists, the line amount can no longer be changed.
        b.Post("", "", Row0 & "txtAmt", "999", P & "btnSubmit", "Save")
        Assert.Contains("Data can not be Updated as Invoice has been generated.", b.Html)
        ' The amount stays at the 1815 NewStudent set.
        Assert.Equal(1815D, CDec(Db.Scalar("select amount from com_stu_course_mst_t where student_mst_id = @i", "i", id)))
        b.Get("Student.aspx?STUDENT_MST_ID=" & id)
        ' Reloading first gives a clean form before trying to delete.
        b.Post("", "", P & "btnDelete", "Delete")
        Assert.Contains("Student can not be deleted, Invoice has been generated for the student.", b.Html)
        ' The invoiced student is still there after the refused delete.
        Assert.Equal(1L, Db.Scalar("select count(*) from com_student_mst_t where student_mst_id = @i", "i", id))
    End Sub

    <Fact> Sub LoginClient_WrongBirthDateRefused()
        Dim last = "Bad" & NewId()
        NewStudent(last)
        Dim b As New Browser()
        b.Get("LoginClient.aspx")
        ' A birth date one day off is refused, and the browser stays on LoginClient.aspx.
        b.Post("", "", "txtUserName", "T" & last, "txtBirthDate1", "26/12/1990", "btnLogin", "Login")
        Assert.EndsWith("LoginClient.aspx", b.Url)
        Assert.Contains("divInvalid", b.Html)
        ' Without a client sign-in, asking for a student by id must not show that student's
        ' details.
        b.Get("StudentClietnt.aspx?id=1")
        Assert.DoesNotContain("Peeters", b.Html)
    End Sub

    <Fact> Sub SearchStudent_NoRightsGoesHome()
        Dim id = NewId()
        ' A role with no rights rows, linked to a new user below.
        Dim role = Db.Scalar("insert into sec_user_role_mst_t (user_role_name, location_mst_id) values (@n, 1) returning user_role_id", "n", "NoStu" & id)
        Dim user = Db.Scalar("insert into sec_user_mst_t (user_login_name, user_login_password, username, location_mst_id) values (@n, 'W3V4y4YRwOM=', @n, 1) returning user_id", "n", "ns" & id)
        Db.Scalar("insert into sec_user_to_user_role_mst_t (user_id, user_role_id, location_mst_id) values (@u, @r, 1)", "u", user, "r", role)
        Dim b As New Browser()
        ' The new user signs in with the password admin.
        b.Login("ns" & id, "admin")
        b.Get("Search_student.aspx")
        ' Without rights on the search page the user is sent home.
        Assert.EndsWith("HomePG.aspx", b.Url)
    End Sub
End Class
