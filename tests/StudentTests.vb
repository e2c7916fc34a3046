Imports System.Text.RegularExpressions
Imports Xunit

' Students: Student, Search_student, Student_Status, CourseCompletion, LoginClient and StudentClietnt.
Public Class StudentTests
    Const P As String = "ctl00$ContentPlaceHolder1$"
    Const Row0 As String = P & "grvStudentCourse$ctl02$"

    Private Shared Function NewId() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    Private Shared Function Open(page As String) As Browser
        Dim b As New Browser()
        b.Login()
        b.Get(page)
        Return b
    End Function

    Private Shared Function Value(html As String, id As String) As String
        Dim tag = Regex.Match(html, "<input[^>]*id=""([^""]*_)?" & id & """[^>]*>").Value
        Return Net.WebUtility.HtmlDecode(Regex.Match(tag, "value=""([^""]*)""").Groups(1).Value)
    End Function

    Private Shared Function Selected(html As String, name As String) As String
        Dim sel = Regex.Match(html, "<select[^>]*name=""" & Regex.Escape(name) & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        Return Regex.Match(sel, "<option selected=""selected"" value=""([^""]*)""").Groups(1).Value
    End Function

    ' A student with one course line (course 1, its first schedule), made in the database; returns Student_Mst_Id.
    Private Shared Function NewStudent(last As String, Optional course As Integer = 1, Optional complete As String = Nothing) As Integer
        Dim id = CInt(Db.Scalar("insert into com_student_mst_t (location_mst_id, student_id, first_name, last_name, birth_date, company_name, entered_on) values (1, @s, 'Test', @l, '1990-12-25', 'Co' || @l, now()) returning student_mst_id",
                                "s", "T" & last, "l", last))
        Db.Scalar("insert into com_stu_course_mst_t (student_mst_id, course_mst_id, course_schedule_id, sch_id, location_mst_id, course_complete, amount, paid_amt, pay_type, currency_id, enrolled_date, discount, disc_type, record_modified_count, venue_name) " &
                  "select @i, c.course_mst_id, (select min(course_schedule_id) from com_course_schedule_mst_t where course_mst_id = c.course_mst_id), c.sch_mst_id, 1, @p, 1815, 0, 2, 1, '2025-01-10', 0, 1, 1, 'Room A' from com_course_mst_t c where c.course_mst_id = @c",
                  "i", id, "c", course, "p", complete)
        Return id
    End Function

    Private Shared Function LineOf(student As Integer) As Integer
        Return CInt(Db.Scalar("select min(student_course_id) from com_stu_course_mst_t where student_mst_id = @i", "i", student))
    End Function

    ' ---------- Student ----------
    <Fact> Sub Student_NewWithGeneratedIdAndCourseLine()
        Dim last = "New" & NewId()
        Dim b = Open("Student.aspx")
        Assert.Equal("", Value(b.Html, "txtStudentId"))
        b.Post(Row0 & "cboCourse", "", Row0 & "cboCourse", "1")
        Assert.Equal(CStr(Db.Scalar("select diploma::text from com_course_mst_t where course_mst_id = 1")), Value(b.Html, "grvStudentCourse_ctl02_txtD_C"))
        Dim sched = CStr(Db.Scalar("select min(course_schedule_id)::text from com_course_schedule_mst_t where course_mst_id = 1"))
        b.Post(Row0 & "cboCourseDate", "", Row0 & "cboCourseDate", sched)
        Assert.Equal("1815.00", Value(b.Html, "txtAmt"))
        b.Post("", "", P & "txtfName", "Eva", P & "txtlName", last, P & "txtBirthDate", "25/12/1990", P & "btnSubmit", "Save")
        Dim row = Db.Table("select student_mst_id, student_id, birth_date from com_student_mst_t where last_name = @l", "l", last).Rows(0)
        Assert.Contains("Data Saved, Student ID: " & row("student_id").ToString(), b.Html)
        Assert.Matches("^\d+$", row("student_id").ToString())
        Assert.Equal(New Date(1990, 12, 25), CDate(row("birth_date")))
        Dim line = Db.Table("select course_mst_id, course_schedule_id, amount, currency_id from com_stu_course_mst_t where student_mst_id = @i", "i", row("student_mst_id")).Rows(0)
        Assert.Equal(1, CInt(line("course_mst_id")))
        Assert.Equal(CInt(sched), CInt(line("course_schedule_id")))
        Assert.Equal(1815D, CDec(line("amount")))
    End Sub
    <Fact> Sub Student_OpenExisting()
        Dim last = "Open" & NewId()
        Dim id = NewStudent(last)
        Dim b = Open("Student.aspx?STUDENT_MST_ID=" & id)
        Assert.Equal(last, Value(b.Html, "txtlName"))
        Assert.Equal("T" & last, Value(b.Html, "txtStudentId"))
        Assert.Equal("25/12/1990", Value(b.Html, "txtBirthDate"))
        Assert.Equal("1", Selected(b.Html, Row0 & "cboCourse"))
        Assert.Equal("1815.00", Value(b.Html, "grvStudentCourse_ctl02_txtAmt"))
    End Sub

    <Fact> Sub Student_CountryChangeFillsPhoneCode()
        Dim b = Open("Student.aspx")
        b.Post(P & "cboCountry", "", P & "cboCountry", "1")
        Assert.Equal("32", Value(b.Html, "tCouCode"))
        Assert.Equal("32", Value(b.Html, "tFaxCode"))
        Assert.Matches("value=""BE-"" name=""[^""]*\$txt_mics_number_type""", b.Html)
        b.Post(P & "ddlC_country", "", P & "ddlC_country", "5")
        Assert.Equal("44", Value(b.Html, "txtC_cntryCode1"))
    End Sub

    <Fact> Sub Student_AddAndRemoveCourseLines()
        Dim last = "Lines" & NewId()
        Dim id = NewStudent(last)
        Dim b = Open("Student.aspx?STUDENT_MST_ID=" & id)
        Assert.Equal(3, Regex.Matches(b.Html, "\$cboCourse""").Count)
        b.Post("", "", P & "btnAdd", "Add Line")
        Assert.Equal(4, Regex.Matches(b.Html, "\$cboCourse""").Count)
        Dim row1 = P & "grvStudentCourse$ctl03$"
        b.Post(row1 & "cboCourse", "", row1 & "cboCourse", "2")
        b.Post("", "", P & "btnSubmit", "Save")
        IO.File.WriteAllText("/tmp/stu/last.html", b.Url & vbLf & b.Html)
        Assert.Contains("Data Updated Successfully", b.Html)
        Assert.Equal(2L, Db.Scalar("select count(*) from com_stu_course_mst_t where student_mst_id = @i", "i", id))
        b.Get("Student.aspx?STUDENT_MST_ID=" & id)
        b.Post("", "", row1 & "chkDelete", "on", P & "btn_del_level", "Remove Lines")
        Assert.Equal(3, Regex.Matches(b.Html, "\$cboCourse""").Count)
        Assert.Equal("1", Selected(b.Html, Row0 & "cboCourse"))
        Assert.Equal("---Select---", Selected(b.Html, row1 & "cboCourse"))
        b.Post("", "", P & "btnSubmit", "Save")
        Assert.Contains("Data Updated Successfully", b.Html)
        Dim lines = Db.Table("select course_mst_id, pay_type, venue_name from com_stu_course_mst_t where student_mst_id = @i", "i", id)
        Assert.Equal(1, lines.Rows.Count)
        Assert.Equal(1, CInt(lines.Rows(0)("course_mst_id")))
        Assert.Equal(2, CInt(lines.Rows(0)("pay_type")))
        Assert.Equal("Room A", lines.Rows(0)("venue_name").ToString())
    End Sub

    <Fact> Sub Student_PhotoUpload()
        Dim last = "Photo" & NewId()
        Dim id = NewStudent(last)
        Dim b = Open("Student.aspx?STUDENT_MST_ID=" & id)
        Dim png = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mNk+M9QDwADhgGAWjR9awAAAABJRU5ErkJggg==")
        b.PostFile(P & "AsyncUpload1", "me.png", png)
        Assert.Contains("data:image/png;base64,", b.Html)
        b.Post("", "", P & "btnSubmit", "Save")
        Assert.Contains("Data Updated Successfully", b.Html)
        Assert.Equal("STU_" & id & ".png", CStr(Db.Scalar("select student_image::text from com_student_mst_t where student_mst_id = @i", "i", id)))
        b.Get("Student.aspx?STUDENT_MST_ID=" & id)
        Assert.Contains("src=""Images/Students/STU_" & id & ".png""", b.Html)
        b.Get("Images/Students/STU_" & id & ".png")
        Assert.Equal(png, b.Bytes)
    End Sub

    <Fact> Sub Student_Update()
        Dim last = "Upd" & NewId()
        Dim id = NewStudent(last)
        Dim b = Open("Student.aspx?STUDENT_MST_ID=" & id)
        b.Post("", "", P & "txtCompany", "Newco " & last, P & "txtProfession", "Polisher", P & "btnSubmit", "Save")
        Assert.Contains("ShowMsgBoxOnSuccess('Data Updated Successfully','Student.aspx')", b.Html)
        Dim row = Db.Table("select company_name, profession, student_id, birth_date from com_student_mst_t where student_mst_id = @i", "i", id).Rows(0)
        Assert.Equal("Newco " & last, row("company_name").ToString())
        Assert.Equal("Polisher", row("profession").ToString())
        Assert.Equal("T" & last, row("student_id").ToString())
        Assert.Equal(New Date(1990, 12, 25), CDate(row("birth_date")))
        Assert.Equal(1L, Db.Scalar("select count(*) from com_stu_course_mst_t where student_mst_id = @i", "i", id))
        Assert.Equal(1L, Db.Scalar("select count(*) from com_stu_company_history_mst_t where student_mst_id = @i and company_name = @c", "i", id, "c", "Newco " & last))
    End Sub

    <Fact> Sub Student_Delete()
        Dim id = NewStudent("Del" & NewId())
        Dim b = Open("Student.aspx?STUDENT_MST_ID=" & id)
        b.Post("", "", P & "btnDelete", "Delete")
        Assert.Contains("ShowMsgBoxOnSuccess('Student deleted Successfully','Student.aspx')", b.Html)
        Assert.Equal(0L, Db.Scalar("select count(*) from com_student_mst_t where student_mst_id = @i", "i", id))
        Assert.Equal(0L, Db.Scalar("select count(*) from com_stu_course_mst_t where student_mst_id = @i", "i", id))
    End Sub

    <Fact> Sub Student_Navigation()
        Dim last = "Nav" & NewId()
        Dim id = NewStudent(last)
        Dim b = Open("Student.aspx?STUDENT_MST_ID=" & id)
        b.Post("", "", P & "btnReset", "Reset")
        Assert.EndsWith("Student.aspx?STUDENT_MST_ID=" & id, b.Url)
        b.Post("", "", P & "btnNew", "New")
        Assert.EndsWith("/Student.aspx", b.Url)
        Assert.Equal("", Value(b.Html, "txtlName"))
        b.Get("Search_student.aspx")
        b.Post("", "", P & "txtname", last, P & "btnSearch", "Search")
        b.Get("Student.aspx")
        b.Post("", "", P & "searchResult", "Search Result")
        Assert.EndsWith("Search_student.aspx?query=y", b.Url)
        Assert.Contains(">Test " & last & "<", b.Html)
    End Sub

    <Fact> Sub Student_AdvancedSearch()
        Dim b = Open("Student.aspx")
        b.Post("", "", P & "advancesearch", "Advanced Search")
        Assert.Contains("FormID=2100", b.Url)
    End Sub
End Class
