Imports System.Text.RegularExpressions
Imports Xunit

' Courses and schools: Course, Course_schedule, Search_Schedule, SYTANIX_School, Search_School.
Public Class CourseSchoolTests
    ''' <summary>
    ''' This is the name prefix of controls inside the master page's content placeholder. Every
    ''' posted field name in these tests is built from it.
    ''' </summary>
    Const P As String = "ctl00$ContentPlaceHolder1$"

    ''' <summary>
    ''' Rows are counted by counting inputs whose name has a "$ctlNN$" row segment followed by the
    ''' field. For example, "ctl00$ContentPlaceHolder1$grvStudentCourse$ctl03$txtFrDate" counts for
    ''' "txtFrDate", while a control outside a row does not.
    ''' </summary>
    Private Shared Function Rows(html As String, field As String) As Integer
        Return Regex.Matches(html, "name=""[^""]*\$ctl\d+\$" & field & """").Count
    End Function

    ' A course of school 1 (schedules shown) with n schedule lines, made in the database.
    Private Shared Function NewCourse(name As String, Optional lines As Integer = 0) As Integer
        ' The new course_mst_id is read back through the returning clause. Each course made here
        ' belongs to location 1 and school 1, costs 100 in currency 1, and has its schedule flag
        ' set to 'Y'.
        Dim id = CInt(Db.Scalar("insert into com_course_mst_t (location_mst_id, sch_mst_id, course_name, amount, currency_id, schedule_flag) values (1, 1, @n, 100, 1, 'Y') returning course_mst_id", "n", name))
        ' Line i starts and ends on day i of November 2025, written as dd/MM/yyyy text; for
        ' example, i = 7 gives "07/11/2025". Later tests find lines by these dates.
        For i = 1 To lines
            Db.Scalar("insert into com_course_schedule_mst_t (location_mst_id, course_mst_id, sch_id, start_date, end_date, duration, hours, h_f_day) values (1, @c, 1, @d, @d, '1 Day/s', '09:00-17:00', 'F')",
                      "c", id, "d", i.ToString("00") & "/11/2025")
        Next
        Return id
    End Function

    Private Shared Function NewSchool(loc As String) As Integer
        ' The school is placed in location 1 with country 4 and prefix 'T', and named "School "
        ' followed by loc. The Search_School tests search for and pick rows by loc.
        Return CInt(Db.Scalar("insert into com_sytanix_school_mst_t (location_mst_id, school_name, school_loc, country_id, inv_prefix) values (1, 'School ' || @l, @l, 4, 'T') returning sch_mst_id", "l", loc))
    End Function

    ' ---------- Course ----------
    <Fact> Sub Course_CoursesOfSchool()
        ' The assertions expect the page to open on school 1's courses. Posting the dropdown as
        ' its own event target with value "2" makes the server reload the grid for school 2.
        Dim b = Open("Course.aspx")
        Assert.Contains(">Diamond Grading<", b.Html)
        Assert.DoesNotContain(">Pearl Course<", b.Html)
        b.Post(P & "ddl_Sch", "", P & "ddl_Sch", "2")
        Assert.Contains(">Pearl Course<", b.Html)
        Assert.DoesNotContain(">Gemmology<", b.Html)
    End Sub

    <Fact> Sub Course_Select()
        Dim b = Open("Course.aspx")
        ' Clicking a grid link is a postback with only the link's target in __EVENTTARGET and no
        ' other fields.
        b.Post(LinkOf(b.Html, "Gemmology"), "")
        Assert.Equal("Gemmologist", Value(b.Html, "txt_diploma"))
        Assert.Equal("2000.00", Value(b.Html, "txtAmt"))
        ' After a course is selected, its name box is expected to be rendered disabled, so an
        ' existing course keeps its name.
        Assert.Contains("disabled", Regex.Match(b.Html, "<input[^>]*_txt_name""[^>]*>").Value)
    End Sub

    <Fact> Sub Course_Add()
        Dim name = "Course " & NewId()
        Dim b = Open("Course.aspx")
        ' Radio groups post the id of the chosen button as their value, for example "vat" =
        ' "rdoVatY". The asserts expect that to become vat_flag "Y", "rdCer" to become
        ' diploma_cert "C", and "250.50" to be stored as 250.5.
        b.Post("", "", P & "txt_name", name, P & "txt_diploma", "Dip", P & "txtAmt", "250.50", P & "ddlCurr", "2", P & "txtVat", "21",
               P & "vat", "rdoVatY", P & "dip", "rdCer", P & "btn_submit", "Save")
        Assert.Contains("Data Saved Successfully", b.Html)
        Dim r = Db.Table("select sch_mst_id, amount, currency_id, vat_flag, diploma_cert from com_course_mst_t where course_name = @n", "n", name).Rows(0)
        Assert.Equal(1, CInt(r("sch_mst_id")))
        Assert.Equal(250.5D, CDec(r("amount")))
        Assert.Equal(2, CInt(r("currency_id")))
        Assert.Equal("Y", CStr(r("vat_flag")))
        Assert.Equal("C", CStr(r("diploma_cert")))
    End Sub

    <Fact> Sub Course_Update()
        Dim id = NewCourse("Course " & NewId())
        ' CID in the query string loads an existing course into the form, so Save updates that row
        ' instead of inserting a new one.
        Dim b = Open("Course.aspx?CID=" & id)
        b.Post("", "", P & "txt_diploma", "Updated diploma", P & "sch", "rdScN", P & "btn_submit", "Save")
        Assert.Contains("Data Saved Successfully", b.Html)
        Dim r = Db.Table("select diploma, schedule_flag, record_modified_count from com_course_mst_t where course_mst_id = @i", "i", id).Rows(0)
        Assert.Equal("Updated diploma", CStr(r("diploma")))
        Assert.Equal("N", CStr(r("schedule_flag")))
        ' A single save is expected to leave the modification count at one.
        Assert.Equal(1, CInt(r("record_modified_count")))
    End Sub

    <Fact> Sub Course_Delete()
        Dim name = "Course " & NewId()
        Dim id = NewCourse(name)
        Dim b = Open("Course.aspx")
        ' The value RowOf gives for the new course's row is joined to "chk_row" to name that row's
        ' checkbox, so only this course is ticked for deletion.
        b.Post("", "", RowOf(b.Html, "grid_course", name) & "chk_row", "on", P & "btn_delete", "Delete")
        Assert.Contains("Data Deleted Successfully", b.Html)
        Assert.Equal(0L, CLng(Db.Scalar("select count(*) from com_course_mst_t where course_mst_id = @i", "i", id)))

    End Sub

    <Fact> Sub Course_Sort()
        Dim b = Open("Course.aspx")
        ' The same sort command sent twice toggles the order. The first post puts Gemmology before
        ' Diamond Grading, and the second reverses it.
        b.Post(P & "grid_course", "Sort$Course_Name")
        Assert.True(b.Html.IndexOf(">Gemmology<") < b.Html.IndexOf(">Diamond Grading<"))
        b.Post(P & "grid_course", "Sort$Course_Name")
        Assert.True(b.Html.IndexOf(">Diamond Grading<") < b.Html.IndexOf(">Gemmology<"))
    End Sub

    <Fact> Sub Course_DuplicateNameAndMissingNameRefused()
        Dim b = Open("Course.aspx")
        ' Saving an existing name is refused, and a name of only a space fails. The count check
        ' proves that neither post added a second Gemmology row.
        b.Post("", "", P & "txt_name", "Gemmology", P & "btn_submit", "Save")
        Assert.Contains("Duplicate Name Found", b.Html)
        b.Post("", "", P & "txt_name", " ", P & "btn_submit", "Save")
        Assert.Contains("Data Save Failed", b.Html)
        Assert.Equal(1L, CLng(Db.Scalar("select count(*) from com_course_mst_t where course_name = 'Gemmology'")))

    End Sub

    <Fact> Sub Course_DeleteInUseRefused()
        Dim b = Open("Course.aspx")
        ' The site reports Diamond Grading as in use, and the count confirms that course 1
        ' survives the delete.
        b.Post("", "", RowOf(b.Html, "grid_course", "Diamond Grading") & "chk_row", "on", P & "btn_delete", "Delete")
        Assert.Contains("Diamond Grading is being used, Deletion Failed", b.Html)
        Assert.Equal(1L, CLng(Db.Scalar("select count(*) from com_course_mst_t where course_mst_id = 1")))

    End Sub

    ' ---------- Course_schedule ----------
    <Fact> Sub Schedule_LinesOfCourse()
        Dim b = Open("Course_schedule.aspx")
        Assert.Equal("Antwerp", Value(b.Html, "txtCity"))
        b.Post(P & "ddlCourse", "", P & "ddlCourse", "1")
        Assert.Contains("value=""10/03/2025""", b.Html)
        Assert.Contains("value=""07/04/2025""", b.Html)
        Assert.DoesNotContain("value=""05/05/2025""", b.Html)
    End Sub

    <Fact> Sub Schedule_AddAndRemoveLines()
        Dim b = Open("Course_schedule.aspx")
        b.Post(P & "ddlCourse", "", P & "ddlCourse", "1")
        ' Add Line gives course 1 a third line on the form. Removing the 10/03 line then leaves
        ' two, which changes only the form, since saving happens in the next test.
        b.Post("", "", P & "btnAdd", "Add Line")
        Assert.Equal(3, Rows(b.Html, "txtFrDate"))
        b.Post("", "", RowOf(b.Html, "grvStudentCourse", "10/03/2025") & "chkDelete", "on", P & "btn_del_level", "Remove Lines")
        Assert.Equal(2, Rows(b.Html, "txtFrDate"))
        Assert.DoesNotContain("value=""10/03/2025""", b.Html)
    End Sub

    <Fact> Sub Schedule_RemovedLinesDeletedOnSave()
        Dim id = NewCourse("Course " & NewId(), 2)
        ' A student row is linked to the course's smallest course_schedule_id, which the later
        ' asserts treat as the 01/11/2025 line. That makes the line count as in use.
        Db.Scalar("insert into com_stu_course_mst_t (student_mst_id, course_mst_id, course_schedule_id) select 0, @i, min(course_schedule_id) from com_course_schedule_mst_t where course_mst_id = @i", "i", id)
        ' Each call opens a fresh page, picks the course, ticks the line with the given date and
        ' checks that it has left the form. It then saves and returns the page the save produced.
        Dim remove = Function(line As String)
                         Dim b = Open("Course_schedule.aspx")
                         b.Post(P & "ddlCourse", "", P & "ddlCourse", id.ToString())
                         b.Post("", "", RowOf(b.Html, "grvStudentCourse", line) & "chkDelete", "on", P & "btn_del_level", "Remove Lines")
                         Assert.DoesNotContain("value=""" & line & """", b.Html)
                         Return b.Post("", "", P & "btnSubmit", "Save")
                     End Function
        ' Removing the free line saves and leaves only 01/11/2025. Removing the linked line is
        ' then refused on save, and one line remains.
        Assert.Contains("Data Saved Successfully", remove("02/11/2025"))
        Assert.Equal("01/11/2025", CStr(Db.Scalar("select string_agg(start_date::text, ',') from com_course_schedule_mst_t where course_mst_id = @i", "i", id)))
        Assert.Contains("can not be deleted ,this schedule is in used.", remove("01/11/2025"))
        Assert.Equal(1L, CLng(Db.Scalar("select count(*) from com_course_schedule_mst_t where course_mst_id = @i", "i", id)))
    End Sub

    <Fact> Sub Schedule_Save()
        Dim id = NewCourse("Course " & NewId())
        Dim b = Open("Course_schedule.aspx")
        b.Post(P & "ddlCourse", "", P & "ddlCourse", id.ToString())
        ' ctl02 names the first data row of the grid, and the fields below are built on it.
        Dim row = P & "grvStudentCourse$ctl02$"
        ' A line ticked for deletion is expected not to be stored at all, so the course still has
        ' no schedule rows afterwards.
        b.Post("", "", row & "txtFrDate", "01/10/2025", row & "txtToDate", "03/10/2025", row & "chkDelete", "on", P & "btnSubmit", "Save")
        Assert.Equal(0L, CLng(Db.Scalar("select count(*) from com_course_schedule_mst_t where course_mst_id = @i", "i", id)))
        b = Open("Course_schedule.aspx")
        b.Post(P & "ddlCourse", "", P & "ddlCourse", id.ToString())
        ' The page is expected to combine the inputs. A duration of 3 with rdDay becomes "3
        ' Day/s", and the times "09:00" and "17:00" become "09:00-17:00". rdHalf becomes 'H', and
        ' sch_id comes from the course's school 1.
        b.Post("", "", row & "txtFrDate", "01/10/2025", row & "txtToDate", "03/10/2025", row & "txtHours", "09:00", row & "txtHourEnd", "17:00",
               row & "txtDuration", "3", row & "dur", "rdDay", row & "hf", "rdHalf", P & "btnSubmit", "Save")
        Assert.Contains("Data Saved Successfully", b.Html)
        Dim r = Db.Table("select start_date, end_date, duration, hours, h_f_day, sch_id from com_course_schedule_mst_t where course_mst_id = @i", "i", id).Rows(0)
        Assert.Equal("01/10/2025", CStr(r("start_date")))
        Assert.Equal("03/10/2025", CStr(r("end_date")))
        Assert.Equal("3 Day/s", CStr(r("duration")))
        Assert.Equal("09:00-17:00", CStr(r("hours")))
        Assert.Equal("H", CStr(r("h_f_day")))
        Assert.Equal(1, CInt(r("sch_id")))
    End Sub

    <Fact> Sub Schedule_Delete()
        Dim id = NewCourse("Course " & NewId(), 1)
        Dim sid = Db.Scalar("select course_schedule_id from com_course_schedule_mst_t where course_mst_id = @i", "i", id)
        ' SchId opens one schedule line directly, and the hidden delete button then removes that
        ' line alone.
        Dim b = Open("Course_schedule.aspx?SchId=" & sid.ToString())
        Assert.Equal("01/11/2025", Value(b.Html, "txtFrDate"))
        b.Post("", "", P & "btnHidDelete", "Delete")
        Assert.Contains("Data Deleted Successfully", b.Html)
        Assert.Equal(0L, CLng(Db.Scalar("select count(*) from com_course_schedule_mst_t where course_mst_id = @i", "i", id)))

    End Sub

    <Fact> Sub Schedule_Navigation()
        Dim b = Open("Course_schedule.aspx")
        ' Before any search, Search Result shows "No record found". After a course 2 search on
        ' Search_Schedule in the same session, the same button goes to
        ' Search_Schedule.aspx?query=y with that search's rows, so the assertions expect the
        ' search to be kept between pages.
        b.Post("", "", P & "searchResult", "Search Result")
        Assert.Contains("No record found", b.Html)
        b.Get("Search_Schedule.aspx")
        b.Post("", "", P & "ddlCourse", "2", P & "btnCouSearch", "Search")
        b.Get("Course_schedule.aspx")
        b.Post("", "", P & "searchResult", "Search Result")
        Assert.Contains("Search_Schedule.aspx?query=y", b.Url)
        Assert.Contains("05/05/2025", b.Html)
        b.Post("", "", P & "btnNew", "New")
        ' The URL is compared in lower case so that the letter case of the target page does not
        ' matter.
        Assert.Contains("course_schedule.aspx", b.Url.ToLower())
    End Sub

    ' ---------- Search_Schedule ----------
    <Fact> Sub SearchSchedule_Search()
        Dim b = Open("Search_Schedule.aspx")
        b.Post("", "", P & "ddlCourse", "1", P & "btnCouSearch", "Search")
        Assert.Contains(">10/03/2025<", b.Html)
        Assert.Contains(">07/04/2025<", b.Html)
        Assert.DoesNotContain(">05/05/2025<", b.Html)
    End Sub

    <Fact> Sub SearchSchedule_Sort()
        Dim b = Open("Search_Schedule.aspx")
        b.Post("", "", P & "ddlCourse", "1", P & "btnCouSearch", "Search")
        ' Three END_DATE sort posts give ascending, then descending, then ascending order again.
        ' Reloading with query=y is expected to keep the last order.
        b.Post(P & "gvCourse", "Sort$END_DATE")
        Assert.True(b.Html.IndexOf(">14/03/2025<") < b.Html.IndexOf(">11/04/2025<"))
        b.Post(P & "gvCourse", "Sort$END_DATE")
        Assert.True(b.Html.IndexOf(">11/04/2025<") < b.Html.IndexOf(">14/03/2025<"))
        b.Post(P & "gvCourse", "Sort$END_DATE")
        b.Get("Search_Schedule.aspx?query=y")
        Assert.True(b.Html.IndexOf(">14/03/2025<") < b.Html.IndexOf(">11/04/2025<"))
    End Sub

    <Fact> Sub SearchSchedule_PageAndReturn()
        Dim id = NewCourse("Course " & NewId(), 7)
        Dim b = Open("Search_Schedule.aspx")
        b.Post("", "", P & "ddlCourse", id.ToString(), P & "btnCouSearch", "Search")
        ' Seven lines at five per page give five rows on page 1 and two on page 2, namely 06/11
        ' and 07/11. Returning with query=y is expected to reopen page 2.
        Assert.Equal(5, Rows(b.Html, "cust_grid_check"))
        b.Post(P & "gvCourse", "Page$2")
        Assert.Equal(2, Rows(b.Html, "cust_grid_check"))
        Assert.Contains(">07/11/2025<", b.Html)
        b.Get("Search_Schedule.aspx?query=y")
        Assert.Equal(2, Rows(b.Html, "cust_grid_check"))
        Assert.Contains(">06/11/2025<", b.Html)
    End Sub

    <Fact> Sub SearchSchedule_Delete()
        Dim id = NewCourse("Course " & NewId(), 2)
        Dim b = Open("Search_Schedule.aspx")
        b.Post("", "", P & "ddlCourse", id.ToString(), P & "btnCouSearch", "Search")
        ' Ticking the 01/11/2025 row and deleting it leaves only the 02/11/2025 line in the
        ' database.
        b.Post("", "", RowOf(b.Html, "gvCourse", "01/11/2025") & "cust_grid_check", "on", P & "btnHidDelete", "Delete")
        Assert.Contains("Deleted Successfully", b.Html)
        Assert.Equal("02/11/2025", CStr(Db.Scalar("select string_agg(start_date, ',') from com_course_schedule_mst_t where course_mst_id = @i", "i", id)))
    End Sub

    ' ---------- SYTANIX_School ----------
    <Fact> Sub School_WithTwoBanks()
        ' School 1 is expected to load two bank accounts, the first into the txtB fields and the
        ' second into the txt2B fields. The Btn_New id shows that the New button is rendered.
        Dim b = Open("SYTANIX_School.aspx?sch_id=1")
        Assert.Equal("Sytanix Diamond School", Value(b.Html, "txt_name"))
        Assert.Equal("2345678", Value(b.Html, "txtTel1"))
        Assert.Equal("KBC Bank", Value(b.Html, "txtBName"))
        Assert.Equal("BNP Paribas Fortis", Value(b.Html, "txt2BName"))
        Assert.Equal("BE71096123456769", Value(b.Html, "txt2BIAN"))
        Assert.Contains("id=""ctl00_ContentPlaceHolder1_Btn_New""", b.Html)
    End Sub

    <Fact> Sub School_CountryFillsPhoneCode()
        Dim b = Open("SYTANIX_School.aspx")
        ' Choosing country 5 by postback is expected to fill both the phone code and the fax code
        ' with 44.
        b.Post(P & "cboCountry", "", P & "cboCountry", "5")
        Assert.Equal("44", Value(b.Html, "tCouCode"))
        Assert.Equal("44", Value(b.Html, "tFaxCode"))
    End Sub

    <Fact> Sub School_InvoicingSchoolGivesPrefix()
        Dim b = Open("SYTANIX_School.aspx")
        ' rdOther is posted together with the dropdown change, so school 1 is taken as the
        ' invoicing school and its prefix "SYA" is copied in.
        b.Post(P & "ddl_sch", "", P & "inv", "rdOther", P & "ddl_sch", "1")
        Assert.Equal("SYA", Value(b.Html, "txtInv"))
    End Sub

    <Fact> Sub School_InsertUpdateDelete()
        Dim loc = "Loc " & NewId()
        Dim b = Open("SYTANIX_School.aspx")
        ' Country 3 is chosen by postback first so the page fills its code. The stored phone,
        ' "33-1-23456789", joins that code, area code "1" and the number with dashes.
        b.Post(P & "cboCountry", "", P & "cboCountry", "3")
        b.Post("", "", P & "txtLoc", loc, P & "txt_name", "Paris School", P & "txtFn1", "Marie", P & "txt_city", "Paris", P & "tArCode", "1", P & "txtTel1", "23456789",
               P & "txtInv", "PAR", P & "txtBName", "Bank One", P & "txtBIBAN", "FR7630006000011234567890189", P & "txt2BName", "Bank Two", P & "btn_submit", "Save")
        Assert.Contains("Data Saved Successfully", b.Html)
        Dim s = Db.Table("select sch_mst_id, inv_school, inv_prefix, telephone1, country_id from com_sytanix_school_mst_t where school_loc = @l", "l", loc).Rows(0)
        Dim id = CInt(s("sch_mst_id"))
        ' With no other invoicing school chosen, inv_school is expected to point to the new school
        ' itself.
        Assert.Equal(id, CInt(s("inv_school")))
        Assert.Equal("PAR", CStr(s("inv_prefix")))
        Assert.Equal("33-1-23456789", CStr(s("telephone1")))
        ' Banks are separate rows numbered by bank_no, so ordering by bank_no gives "Bank One,Bank
        ' Two".
        Assert.Equal("Bank One,Bank Two", CStr(Db.Scalar("select string_agg(bank_name, ',' order by bank_no) from com_company_bank_mst_t where sch_mst_id = @i", "i", id)))

        b.Get("SYTANIX_School.aspx?sch_id=" & id)
        ' Renaming only the second bank is expected to keep the first and replace the second. The
        ' delete that follows must remove the bank rows as well as the school.
        b.Post("", "", P & "txt_city", "Lyon", P & "txt2BName", "Bank Three", P & "btn_submit", "Save")
        Assert.Contains("Data Updated Successfully", b.Html)
        Assert.Equal("Lyon", CStr(Db.Scalar("select city from com_sytanix_school_mst_t where sch_mst_id = @i", "i", id)))
        Assert.Equal("Bank One,Bank Three", CStr(Db.Scalar("select string_agg(bank_name, ',' order by bank_no) from com_company_bank_mst_t where sch_mst_id = @i", "i", id)))

        b.Get("SYTANIX_School.aspx?sch_id=" & id)
        b.Post("", "", P & "btn_delete", "Delete")
        Assert.Contains("School deleted Successfully", b.Html)
        Assert.Equal(0L, CLng(Db.Scalar("select count(*) from com_company_bank_mst_t where sch_mst_id = @i", "i", id)))

        Assert.Equal(0L, CLng(Db.Scalar("select count(*) from com_sytanix_school_mst_t where sch_mst_id = @i", "i", id)))

    End Sub

    <Fact> Sub School_DuplicateLocationAndSchoolInUseRefused()
        Dim b = Open("SYTANIX_School.aspx")
        b.Post(P & "cboCountry", "", P & "cboCountry", "1")
        ' Antwerp is already a location, so the save is refused and the count stays one. School 2
        ' has a course assigned, so its delete is refused.
        b.Post("", "", P & "txtLoc", "Antwerp", P & "txt_name", "Another", P & "btn_submit", "Save")
        Assert.Contains("Duplicate School Location Found", b.Html)
        Assert.Equal(1L, CLng(Db.Scalar("select count(*) from com_sytanix_school_mst_t where school_loc = 'Antwerp'")))

        b.Get("SYTANIX_School.aspx?sch_id=2")
        b.Post("", "", P & "btn_delete", "Delete")
        Assert.Contains("Kindly Delete Course Assigned with this school", b.Html)
    End Sub

    ' ---------- Search_School ----------
    <Fact> Sub SearchSchool_ByNameAndCountry()
        Dim b = Open("Search_School.aspx")
        ' The name search matches part of the location, so "werp" finds Antwerp. Clearing the name
        ' and choosing country 5 shows London only.
        b.Post("", "", P & "txtName", "werp", P & "btnSearch", "Search")
        Assert.Contains(">Antwerp<", b.Html)
        Assert.DoesNotContain(">London<", b.Html)
        b.Post("", "", P & "txtName", "", P & "cboCountry", "5", P & "btnSearch", "Search")
        Assert.Contains(">London<", b.Html)
        Assert.DoesNotContain(">Antwerp<", b.Html)
    End Sub

    <Fact> Sub SearchSchool_Sort()
        Dim b = Open("Search_School.aspx")
        b.Post("", "", P & "btnSearch", "Search")
        ' The first sort on SCHOOL_LOC is expected to put London before Antwerp, and the second to
        ' reverse it.
        b.Post(P & "gvCourse", "Sort$SCHOOL_LOC")
        Assert.True(b.Html.IndexOf(">London<") < b.Html.IndexOf(">Antwerp<"))
        b.Post(P & "gvCourse", "Sort$SCHOOL_LOC")
        Assert.True(b.Html.IndexOf(">Antwerp<") < b.Html.IndexOf(">London<"))
    End Sub

    <Fact> Sub SearchSchool_Delete()
        Dim loc = "Loc " & NewId()
        Dim id = NewSchool(loc)
        Dim b = Open("Search_School.aspx")
        b.Post("", "", P & "txtName", loc, P & "btnSearch", "Search")
        ' The search narrows the grid to the new school, and its row checkbox is ticked before the
        ' delete.
        b.Post("", "", RowOf(b.Html, "gvCourse", loc) & "cust_grid_check", "on", P & "btn_delete", "Delete")
        Assert.Contains("Data Deleted Sucessfully", b.Html)
        Assert.Equal(0L, CLng(Db.Scalar("select count(*) from com_sytanix_school_mst_t where sch_mst_id = @i", "i", id)))

    End Sub

    <Fact> Sub SearchSchool_NoRightsGoesHome()
        Dim login = "u" & NewId()
        ' A role is created with no rights granted, then a user is linked to it. Opening
        ' Search_School as that user is expected to end on HomePG.aspx.
        Dim role = CInt(Db.Scalar("insert into sec_user_role_mst_t (user_role_name, location_mst_id) values (@n, 1) returning user_role_id", "n", login))
        Dim user = CInt(Db.Scalar("insert into sec_user_mst_t (user_login_name, user_login_password, username, location_mst_id) values (@n, 'W3V4y4YRwOM=', @n, 1) returning user_id", "n", login))
        Db.Scalar("insert into sec_user_to_user_role_mst_t (user_id, user_role_id, location_mst_id) values (@u, @r, 1)", "u", user, "r", role)
        ' A new Browser starts a separate cookie session, so this login does not affect other
        ' browsers.
        Dim b As New Browser()
        b.Login(login, "admin")
        b.Get("Search_School.aspx")
        Assert.Contains("HomePG.aspx", b.Url)
    End Sub
End Class
