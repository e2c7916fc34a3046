Imports System.IO
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
''' <summary>
''' The student entry page. Page_Load creates the helper objects on every request. On the first
''' request only, it fills the lookups and then either loads the student named by the STUDENT_MST_ID
''' query value or lays out blank grids. btnAdd_Click and btn_del_level_Click rebuild grid edits
''' from posted control values, and btnSubmit_Click gathers getStudentMst, getStudentCourse and
''' getStudent_mics_type into one Insert_Student call. Page state is held in ViewState (student_id,
''' rec_modify, oldfile, Delete_level) and in Session (imagename, uploafile, dt_Course).
''' </summary>
Public Class Student
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Form_initialization replaces this helper and the others like it on every request, so they
    ''' carry nothing from one postback to the next.
    ''' </summary>
    Dim clsStudent As clsStudent
    Dim clsCommon As clsCommon
    Dim objmaster As clsMaster
    Dim dtMisc As DataTable
    Dim dtCourse As New DataTable
    Dim mstRecCnt As Integer
    Dim miscRecCnt As Integer
    Dim courseRecCnt As Integer
    Dim count As Integer = 0
    Dim strCourseEnrolled = ""
    ' The only file types taken as a student photo.
    Private Shared ReadOnly ImageExtensions() As String = {".jpg", ".jpeg", ".png", ".gif", ".bmp"}
    ''' <summary>
    ''' fnemail sets this to 1 when it adds a row to the enrollment body, and sends the enrollment
    ''' mail only when it is 1. Each request makes a new page object, so the flag starts at 0 on
    ''' each save.
    ''' </summary>
    Dim FlagEnrolled As Int16 = 0
    ''' <summary>
    ''' Works like FlagEnrolled but for the completion mail: fnemail sets it to 1 when a course
    ''' moves from N to Y.
    ''' </summary>
    Dim FlagCourseComplete As Int16 = 0
    Dim clsSchool As Cls_SYTANIX_School
    Dim objInvoice As clsInvoice

    ''' <summary>
    ''' Runs on every request. It builds the helpers first, and on the first request it also fills
    ''' lookups and loads or blanks the form. On every load it then re-registers the client startup
    ''' script.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on every load, postbacks included, so the page type is registered with Ajax.Utility
        ' before any client call reaches it.
        Ajax.Utility.RegisterTypeForAjax(GetType(Student))
        ' This must come first. The handlers that fire after Load on a postback use clsStudent,
        ' clsCommon and the other helpers, which are only created here.
        Form_initialization()

        ' Runs on the first request only. On postbacks the controls and grids keep their posted
        ' state, and the event handlers rebuild them.
        If Not Page.IsPostBack Then
            lblHistory.Visible = False
            btnNew.Enabled = False
            hidDelete.Enabled = False
            btnPrint.Enabled = False
            Me.Page.Form.DefaultFocus = cboPrefix.ClientID
            ' rec_modify holds the loaded student's Record_Modified_Count. getStudentMst sends it
            ' plus one when updating.
            Me.ViewState("rec_modify") = 0
            ' imagename holds the extension of the chosen photo, such as ".jpg", or "" when none
            ' has been chosen. The dropdown handlers re-add a preview only when it is not empty.
            Session("imagename") = ""
            Me.ViewState("oldfile") = ""
            ' Cleared so that a photo uploaded earlier in the same session is not saved with this
            ' student. AsyncUpload1_FileUploaded fills it and btnSubmit_Click reads it.
            Session("uploafile") = Nothing
            ' Holds comma-separated Student_Course_Id values queued by btn_del_level_Click. Empty
            ' means nothing is waiting to be deleted after the next save.
            Me.ViewState("Delete_level") = ""
            ' Counter behind the IDs of the preview image controls built in
            ' AsyncFileUpload1_UploadedComplete and Button2_Click.
            Session("imageid") = "0"
            ' The prefix and country lists are filled before fnc_fill_student_mst runs, so that it
            ' has items among which to select the saved prefix and countries.
            Fill_prefix()
            Fill_country()
            ra_Male.Checked = True
            txtStudentId.Enabled = False

            ' A STUDENT_MST_ID in the query string means edit mode. The value must be numeric,
            ' because CInt converts it below.
            If Not Request("STUDENT_MST_ID") = "" Then
                hid_studid.Value = Request("STUDENT_MST_ID").ToString

                ' The rest of the page reads student_id as its key: 0 means a new student, and any
                ' other value is the Student_Mst_Id being edited.
                Me.ViewState("student_id") = CInt(Request("STUDENT_MST_ID"))
                fnc_fill_student_mst(CInt(Me.ViewState("student_id")))
                ' New, delete and print are enabled only once an existing student is on the form.
                btnNew.Enabled = True
                hidDelete.Enabled = True
                btnPrint.Enabled = True

                ' Passing Nothing for an empty result lays out one blank row per misc number type.
                ' The merge in Flll_mics_type gives the same result when there are no saved rows.
                Dim dt_Mics As DataTable = clsStudent.Get_Student_Mics_Type(CInt(Me.ViewState("student_id")), CInt(Session("LocationId")))
                If dt_Mics.Rows.Count > 0 Then
                    Flll_mics_type(dt_Mics)
                Else
                    Flll_mics_type(Nothing)
                End If

                Dim dt_course As DataTable = clsStudent.Get_Std_course(CInt(Me.ViewState("student_id")), CInt(Session("LocationId")))
                Dim dw_school As DataView = New DataView(dt_course)
                ' Session("SCHOOL") holds school ids joined by underscores. Swapping the
                ' underscores for commas makes an IN list, so "3_7" gives the filter Sch_ID IN (
                ' 3,7), and only courses at the user's schools reach the grid.
                Dim sch As String = Session("SCHOOL").ToString.Replace("_", ",")
                dw_school.RowFilter = ("Sch_ID IN ( " & sch & ")")
                dt_course = New DataTable
                dt_course = dw_school.ToTable
                ' The filtered rows are kept in Session as they stood at load time. fnemail reads
                ' them back (Session keys ignore case) to tell new enrollments and newly completed
                ' courses from unchanged ones.
                Session("dt_Course") = dt_course
                'Fill the grid
                fill_course_grid(dt_course, 3)
            Else
                ' New student: id 0, no history, one blank misc row for each type and three blank
                ' course rows.
                lblHistory.Visible = False
                Me.ViewState("rec_modify") = 0
                Me.ViewState("student_id") = 0
                Flll_mics_type(Nothing)
                fill_course_grid(Nothing, 3)
            End If
        End If

        ' Registered on every load so that addEventToControls runs again after each postback.
        ScriptManager.RegisterStartupScript(Page, Page.GetType, "tab", "addEventToControls();", True)
    End Sub

    ''' <summary>
    ''' Creates the helpers afresh. Page_Load calls it before anything else, and control events run
    ''' after Load, so every handler sees these instances.
    ''' </summary>
    Protected Sub Form_initialization()
        clsStudent = New clsStudent
        clsCommon = New clsCommon
        objmaster = New clsMaster
        clsSchool = New Cls_SYTANIX_School
        objInvoice = New clsInvoice
    End Sub
    ''' <summary>
    ''' One country table feeds both the main and the correspondence country lists. With no rows,
    ''' both lists are left untouched.
    ''' </summary>
    Protected Sub Fill_country()
        Dim dt As DataTable = clsCommon.getCountry()
        If dt.Rows.Count > 0 Then
            fncFillDropDownListWithDt(cboCountry, dt, "Country_Name", "Country_id", "")
            fncFillDropDownListWithDt(ddlC_country, dt, "Country_Name", "Country_id", "")
        End If
    End Sub
    ''' <summary>
    ''' Any exception is caught and dropped, so a lookup failure leaves the prefix list unfilled
    ''' instead of stopping the page.
    ''' </summary>
    Protected Sub Fill_prefix()
        Try
            Dim dt As DataTable = clsCommon.getPrefix(CInt(Session("LocationId")))
            If dt.Rows.Count > 0 Then
                fncFillDropDownListWithPrefix(cboPrefix, dt, "Lookup_Value_Name", "Lookup_Value_Id", "")
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Puts the value from getStudCode in the student ID box and keeps the box locked.
    ''' </summary>
    Protected Sub Fill_student_code()
        Dim cnt As Integer = clsStudent.getStudCode()
        txtStudentId.Text = cnt.ToString
        txtStudentId.Enabled = False
    End Sub


    ''' <summary>
    ''' Builds the misc number grid with exactly one row per type that Get_Mics_type returns for the
    ''' location, whether or not the student has a saved number of that type. All columns are
    ''' untyped strings. A Student_MiscNo_Id of "0" marks a type with no saved record, and
    ''' Record_Modified_Count starts at "0". Passing Nothing, or a table with no rows, gives the
    ''' same all-blank grid.
    ''' </summary>
    Protected Sub Flll_mics_type(ByVal dt As DataTable)
        Dim tbl As New DataTable
        If IsNothing(dt) Then
            tbl.Columns.Add("Student_MiscNo_Id")
            tbl.Columns.Add("Misc_Number_Type")
            tbl.Columns.Add("Misc_Number_Type_Id")
            tbl.Columns.Add("Number")
            tbl.Columns.Add("Comments")
            tbl.Columns.Add("Issue_Date")
            tbl.Columns.Add("Expiry_Date")
            tbl.Columns.Add("Record_Modified_Count")
            tbl.Columns.Add("Screen_Misc_No_Type_Status")
            tbl.Columns.Add("Screen_Mics_Exp_status")
            tbl.Columns.Add("Prefix")

            Dim dt_lvel As New DataTable
            ' The type list decides the row count. When it is empty, the grid is bound to Nothing
            ' and shows no rows.
            dt_lvel = clsStudent.Get_Mics_type(CInt(Session("LocationId")))
            If dt_lvel.Rows.Count > 0 Then
                For i As Integer = 0 To dt_lvel.Rows.Count - 1
                    Dim drow As DataRow
                    drow = tbl.NewRow
                    drow("Student_MiscNo_Id") = "0"
                    drow("Misc_Number_Type_Id") = dt_lvel.Rows(i)("Misc_Number_Type_Id").ToString()
                    drow("Misc_Number_Type") = dt_lvel.Rows(i)("Misc_Number_Type").ToString()
                    drow("Number") = ""
                    drow("Comments") = ""
                    drow("Issue_Date") = ""
                    drow("Expiry_Date") = ""
                    drow("Record_Modified_Count") = "0"
                    ' The screen status and prefix flags come from the type, not from the student.
                    ' mics_grid_RowDataBound and cboCountry_SelectedIndexChanged read them later
                    ' through the grid.
                    drow("Screen_Misc_No_Type_Status") = dt_lvel.Rows(i)("Screen_Misc_No_Type_Status").ToString
                    drow("Screen_Mics_Exp_status") = dt_lvel.Rows(i)("Screen_Mics_Exp_status").ToString
                    drow("Prefix") = dt_lvel.Rows(i)("Prefix").ToString
                    tbl.Rows.Add(drow)
                Next
                mics_grid.DataSource = tbl
                mics_grid.DataBind()
            Else
                mics_grid.DataSource = Nothing
                mics_grid.DataBind()
            End If
        Else
            tbl.Columns.Add("Student_MiscNo_Id")
            tbl.Columns.Add("Misc_Number_Type")
            tbl.Columns.Add("Misc_Number_Type_Id")
            tbl.Columns.Add("Number")
            tbl.Columns.Add("Comments")
            tbl.Columns.Add("Issue_Date")
            tbl.Columns.Add("Expiry_Date")
            tbl.Columns.Add("Record_Modified_Count")
            tbl.Columns.Add("Screen_Misc_No_Type_Status")
            tbl.Columns.Add("Screen_Mics_Exp_status")
            tbl.Columns.Add("Prefix")
            Dim dt_misc_type As New DataTable
            dt_misc_type = clsStudent.Get_Mics_type(CInt(Session("LocationId")))
            If dt_misc_type.Rows.Count > 0 Then
                ' When this branch finds no types, the grid is not rebound and keeps whatever it
                ' showed before.
                For a = 0 To dt_misc_type.Rows.Count - 1
                    Dim drow As DataRow
                    drow = tbl.NewRow
                    If Not dt.Rows.Count = 0 Then
                        ' Each saved row that does not match overwrites drow with blanks. A match
                        ' copies the saved values and leaves the loop, so the row ends blank
                        ' unless some saved row has this type. Example: with types A and B and one
                        ' saved row of type B, A gets a blank row and B gets the saved values.
                        For i As Integer = 0 To dt.Rows.Count - 1
                            ' Both ids are trimmed before the comparison, so padding on either
                            ' side does not prevent a match.
                            If Trim(dt_misc_type.Rows(a)("Misc_Number_Type_Id").ToString()) = Trim(dt.Rows(i)("MiscNo_Type").ToString()) Then
                                drow("Student_MiscNo_Id") = dt.Rows(i)("Student_MiscNo_Id").ToString
                                drow("Misc_Number_Type_Id") = dt_misc_type.Rows(a)("Misc_Number_Type_Id").ToString()
                                drow("Misc_Number_Type") = dt_misc_type.Rows(a)("Misc_Number_Type").ToString()
                                drow("Number") = dt.Rows(i)("Number").ToString
                                drow("Comments") = dt.Rows(i)("Comments").ToString
                                drow("Issue_Date") = dt.Rows(i)("Issue_Date").ToString
                                drow("Expiry_Date") = dt.Rows(i)("Expiry_Date").ToString
                                drow("Record_Modified_Count") = dt.Rows(i)("Record_Modified_Count").ToString
                                drow("Screen_Misc_No_Type_Status") = dt_misc_type.Rows(a)("Screen_Misc_No_Type_Status").ToString()
                                drow("Screen_Mics_Exp_status") = dt_misc_type.Rows(a)("Screen_Mics_Exp_status").ToString()
                                drow("Prefix") = dt_misc_type.Rows(a)("Prefix").ToString()
                                Exit For
                            Else
                                drow("Student_MiscNo_Id") = "0"
                                drow("Misc_Number_Type_Id") = dt_misc_type.Rows(a)("Misc_Number_Type_Id").ToString()
                                drow("Misc_Number_Type") = dt_misc_type.Rows(a)("Misc_Number_Type").ToString()
                                drow("Number") = ""
                                drow("Comments") = ""
                                drow("Issue_Date") = ""
                                drow("Expiry_Date") = ""
                                drow("Record_Modified_Count") = "0"
                                drow("Screen_Misc_No_Type_Status") = dt_misc_type.Rows(a)("Screen_Misc_No_Type_Status").ToString()
                                drow("Screen_Mics_Exp_status") = dt_misc_type.Rows(a)("Screen_Mics_Exp_status").ToString()
                                drow("Prefix") = dt_misc_type.Rows(a)("Prefix").ToString()
                            End If
                        Next
                        ' Added once per type, after the scan, whatever the scan found.
                        tbl.Rows.Add(drow)
                    Else
                        drow("Student_MiscNo_Id") = "0"
                        drow("Misc_Number_Type_Id") = dt_misc_type.Rows(a)("Misc_Number_Type_Id").ToString()
                        drow("Misc_Number_Type") = dt_misc_type.Rows(a)("Misc_Number_Type").ToString()
                        drow("Number") = ""
                        drow("Comments") = ""
                        drow("Issue_Date") = ""
                        drow("Expiry_Date") = ""
                        drow("Record_Modified_Count") = "0"
                        drow("Screen_Misc_No_Type_Status") = dt_misc_type.Rows(a)("Screen_Misc_No_Type_Status").ToString()
                        drow("Screen_Mics_Exp_status") = dt_misc_type.Rows(a)("Screen_Mics_Exp_status").ToString()
                        drow("Prefix") = dt_misc_type.Rows(a)("Prefix").ToString()
                        tbl.Rows.Add(drow)
                    End If

                Next a
                mics_grid.DataSource = tbl
                mics_grid.DataBind()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Binds grvStudentCourse with the given course rows, padded with blank rows up to no_of_row.
    ''' Nothing or an empty table gives no_of_row blank rows. Otherwise each row is copied, and
    ''' blanks are added only if there are fewer than no_of_row: 1 saved row with no_of_row 3 shows
    ''' 3 rows, while 5 saved rows show 5. Blank rows carry Course_Mst_Id 0, which
    ''' grvStudentCourse_RowDataBound treats as having no saved course, and Student_Course_Id 0,
    ''' which getStudentCourse sends as an INSERT.
    ''' </summary>
    Protected Sub fill_course_grid(ByVal dt As DataTable, ByVal no_of_row As Integer)
        Dim tbl As New DataTable
        If IsNothing(dt) Then
            ' The grid binds columns by name, so their order here does not matter.
            tbl.Columns.Add("Sch_Id")
            tbl.Columns.Add("Student_Course_Id")
            tbl.Columns.Add("Course_Mst_Id")
            tbl.Columns.Add("Course_Schedule_Id")
            tbl.Columns.Add("Venue_Name")
            tbl.Columns.Add("Course_Complete")
            tbl.Columns.Add("Record_Modified_Count")
            tbl.Columns.Add("Total_amt")
            tbl.Columns.Add("Paid_Amt")
            tbl.Columns.Add("Bal_Amt")
            tbl.Columns.Add("CURRENCY_SYMBOL")
            tbl.Columns.Add("Enrolled_Date")
            tbl.Columns.Add("Currency_id")
            tbl.Columns.Add("Payment_Type")
            tbl.Columns.Add("Diploma")
            tbl.Columns.Add("Discount")
            tbl.Columns.Add("Dics_Type")
            tbl.Columns.Add("Course_Amt")
            tbl.Columns.Add("Vat")
            tbl.Columns.Add()

            For j As Integer = 1 To no_of_row
                Dim drow As DataRow
                drow = tbl.NewRow
                drow("Sch_Id") = 0
                drow("Student_Course_Id") = 0
                drow("Course_Mst_Id") = 0
                drow("Course_Schedule_Id") = 0
                drow("Record_Modified_Count") = 0
                drow("Venue_Name") = ""
                ' Blank rows start as not complete ("N"). fnemail looks for this value when it
                ' spots a course moving to complete.
                drow("Course_Complete") = "N"
                drow("Total_amt") = 0
                drow("Paid_Amt") = 0
                drow("Bal_Amt") = 0
                drow("CURRENCY_SYMBOL") = ""
                drow("Currency_id") = 0
                drow("Enrolled_Date") = ""
                ' Payment_Type 1 and Dics_Type 1 are the defaults for a blank row. In
                ' grvStudentCourse_RowDataBound, a Dics_Type of 1 means a percentage discount.
                drow("Payment_Type") = 1
                drow("Diploma") = ""
                drow("Discount") = 0
                drow("Dics_Type") = 1
                drow("Course_Amt") = 0
                drow("Vat") = 0
                tbl.Rows.Add(drow)
            Next
            grvStudentCourse.DataSource = tbl
            grvStudentCourse.DataBind()

        Else
            ' An empty but non-null table takes the same path as Nothing.
            If dt.Rows.Count <= 0 Then
                tbl.Columns.Add("Sch_Id")
                tbl.Columns.Add("Student_Course_Id")
                tbl.Columns.Add("Course_Mst_Id")
                tbl.Columns.Add("Course_Schedule_Id")
                tbl.Columns.Add("Venue_Name")
                tbl.Columns.Add("Course_Complete")
                tbl.Columns.Add("Record_Modified_Count")
                tbl.Columns.Add("Total_amt")
                tbl.Columns.Add("Paid_Amt")
                tbl.Columns.Add("Bal_Amt")
                tbl.Columns.Add("CURRENCY_SYMBOL")
                tbl.Columns.Add("Enrolled_Date")
                tbl.Columns.Add("Currency_id")
                tbl.Columns.Add("Payment_Type")
                tbl.Columns.Add("Diploma")
                tbl.Columns.Add("Discount")
                tbl.Columns.Add("Dics_Type")
                tbl.Columns.Add("Course_Amt")
                tbl.Columns.Add("Vat")
                tbl.Columns.Add()

                For j As Integer = 1 To no_of_row
                    Dim drow As DataRow
                    drow = tbl.NewRow
                    drow("Sch_Id") = 0
                    drow("Student_Course_Id") = 0
                    drow("Course_Mst_Id") = 0
                    drow("Course_Schedule_Id") = 0
                    drow("Record_Modified_Count") = 0
                    drow("Venue_Name") = ""
                    drow("Course_Complete") = "N"
                    drow("Total_amt") = 0
                    drow("Paid_Amt") = 0
                    drow("Bal_Amt") = 0
                    drow("CURRENCY_SYMBOL") = ""
                    drow("Currency_id") = 0
                    drow("Enrolled_Date") = ""
                    drow("Payment_Type") = 1
                    drow("Diploma") = ""
                    drow("Discount") = 0
                    drow("Dics_Type") = 1
                    drow("Course_Amt") = 0
                    drow("Vat") = 0
                    tbl.Rows.Add(drow)
                Next
                grvStudentCourse.DataSource = tbl
                grvStudentCourse.DataBind()
            Else
                tbl.Columns.Add("Sch_Id")
                tbl.Columns.Add("Student_Course_Id")
                tbl.Columns.Add("Course_Mst_Id")
                tbl.Columns.Add("Course_Schedule_Id")
                tbl.Columns.Add("Venue_Name")
                tbl.Columns.Add("Course_Complete")
                tbl.Columns.Add("Record_Modified_Count")
                tbl.Columns.Add("Total_amt")
                tbl.Columns.Add("Paid_Amt")
                tbl.Columns.Add("Bal_Amt")
                tbl.Columns.Add("CURRENCY_SYMBOL")
                tbl.Columns.Add("Currency_id")
                tbl.Columns.Add("Enrolled_Date")
                tbl.Columns.Add("Payment_Type")
                tbl.Columns.Add("Diploma")
                tbl.Columns.Add("Discount")
                tbl.Columns.Add("Dics_Type")
                tbl.Columns.Add("Course_Amt")
                tbl.Columns.Add("Vat")

                ' Always true here, since the empty case was handled above.
                If dt.Rows.Count > 0 Then
                    For j As Integer = 0 To dt.Rows.Count - 1
                        Dim drow As DataRow
                        drow = tbl.NewRow
                        drow("Sch_Id") = dt.Rows(j)("Sch_Id").ToString
                        drow("Student_Course_Id") = dt.Rows(j)("Student_Course_Id").ToString
                        drow("Course_Mst_Id") = dt.Rows(j)("Course_Mst_Id").ToString
                        drow("Course_Schedule_Id") = dt.Rows(j)("Course_Schedule_Id").ToString
                        drow("Venue_Name") = dt.Rows(j)("Venue_Name").ToString
                        drow("Course_Complete") = dt.Rows(j)("Course_Complete").ToString
                        drow("Record_Modified_Count") = dt.Rows(j)("Record_Modified_Count").ToString
                        drow("Total_amt") = dt.Rows(j)("Total_amt").ToString
                        drow("Paid_Amt") = dt.Rows(j)("Paid_Amt").ToString
                        drow("Bal_Amt") = dt.Rows(j)("Bal_Amt").ToString
                        drow("CURRENCY_SYMBOL") = dt.Rows(j)("CURRENCY_SYMBOL").ToString
                        drow("Currency_id") = dt.Rows(j)("Currency_id").ToString
                        drow("Enrolled_Date") = dt.Rows(j)("Enrolled_Date").ToString
                        drow("Payment_Type") = dt.Rows(j)("Payment_Type").ToString
                        drow("Diploma") = dt.Rows(j)("Diploma").ToString
                        drow("Discount") = dt.Rows(j)("Discount").ToString
                        drow("Dics_Type") = dt.Rows(j)("Dics_Type").ToString
                        drow("Course_Amt") = dt.Rows(j)("Course_Amt").ToString
                        drow("Vat") = dt.Rows(j)("Vat").ToString
                        tbl.Rows.Add(drow)
                    Next
                    ' VB evaluates the For bound once on entry, so adding rows inside the loop
                    ' does not shorten it. With 1 copied row and no_of_row 3, the bound is 2 and
                    ' the table ends with 3 rows.
                    If tbl.Rows.Count < no_of_row Then
                        For i As Integer = 1 To no_of_row - tbl.Rows.Count
                            Dim drow As DataRow
                            drow = tbl.NewRow
                            drow("Sch_Id") = "0"
                            drow("Student_Course_Id") = "0"
                            drow("Course_Mst_Id") = "0"
                            drow("Course_Schedule_Id") = "0"
                            drow("Venue_Name") = ""
                            drow("Course_Complete") = "N"
                            drow("Record_Modified_Count") = "0"
                            drow("Total_amt") = 0
                            drow("Paid_Amt") = 0
                            drow("Bal_Amt") = 0
                            drow("CURRENCY_SYMBOL") = ""
                            drow("Currency_id") = 0
                            drow("Enrolled_Date") = ""
                            ' Payment_Type is 0 in these padding rows and 1 in the other blank
                            ' rows. grvStudentCourse_RowDataBound selects cboPayType only for rows
                            ' that have a course, so blank rows show the list's default either
                            ' way.
                            drow("Payment_Type") = 0
                            drow("Diploma") = ""
                            drow("Discount") = 0
                            drow("Dics_Type") = 1
                            drow("Course_Amt") = 0
                            drow("Vat") = 0
                            tbl.Rows.Add(drow)
                        Next
                    End If
                    grvStudentCourse.DataSource = tbl
                    grvStudentCourse.DataBind()
                End If

            End If

        End If

    End Sub


    ''' <summary>
    ''' Change handler for a dropdown inside a course grid row. NamingContainer gives the row, so
    ''' the venue list it fills is the one in the same row as the sender.
    ''' </summary>
    Protected Sub Load_Course_Schedule(ByVal sender As Object, ByVal e As EventArgs)
        Dim drpSender As DropDownList = CType(sender, DropDownList)
        Dim gvRow As GridViewRow = CType(drpSender.NamingContainer, GridViewRow)
        Dim drpListToAdd As DropDownList = CType(gvRow.FindControl("cboCourseVenue"), DropDownList)
        ' Index 0 is the placeholder. Choosing it clears the venue list back to a single
        ' placeholder with value "0".
        If Not drpSender.SelectedIndex = 0 Then
            ' Venues for the course chosen in the sender are listed by Venue_Name and keyed by
            ' Course_Schedule_Id.
            fncFillDropDownListWithDt(drpListToAdd, clsCommon.getCourseSchedule(0, CInt(drpSender.SelectedValue), CInt(Session("LocationId")), "", 0), "Venue_Name", "Course_Schedule_Id", "")
            drpListToAdd.Focus()
        Else
            drpListToAdd.Items.Clear()
            drpListToAdd.Items.Add(New ListItem("---Select Course---", "0"))
        End If

        ' Controls added in code are not kept across postbacks, so while a photo is pending the
        ' preview is added to Panel1 again on each of these postbacks. The URL follows the STU_ +
        ' MACHINE_NAME + extension pattern used in AsyncFileUpload1_UploadedComplete.
        If Not Session("imagename").ToString = "" Then
            Dim img As New Image
            img.ImageUrl = "STU_" + Session("MACHINE_NAME").ToString() + Session("imagename").ToString()
            img.Width = Unit.Pixel(120)
            img.Height = Unit.Pixel(100)
            Panel1.Controls.Add(img)
        End If
        ' Uses the "Msg" key. A second block with the same type and key in one request is ignored,
        ' so only the first "Msg" script registered in a request runs.
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "addEventToControls();", True)
    End Sub
    ''' <summary>
    ''' Runs when the school changes in a course row. It fills that row's cboCourse with the courses
    ''' Get_Std_Course_Details returns for the chosen school id, or clears the list when the
    ''' placeholder is chosen.
    ''' </summary>
    Protected Sub Load_Course(ByVal sender As Object, ByVal e As EventArgs)
        Dim drpSender As DropDownList = CType(sender, DropDownList)
        Dim gvRow As GridViewRow = CType(drpSender.NamingContainer, GridViewRow)
        Dim drpListToAdd As DropDownList = CType(gvRow.FindControl("cboCourse"), DropDownList)
        If Not drpSender.SelectedIndex = 0 Then
            Dim dt As DataTable = clsStudent.Get_Std_Course_Details(CInt(drpSender.SelectedValue))

            fncFillDropDownListWithDt(drpListToAdd, dt, "COURSE_NAME", "COURSE_MST_ID", "")
            drpListToAdd.Focus()
        Else
            drpListToAdd.Items.Clear()
            drpListToAdd.Text = "---Select School---"
        End If

        If Not Session("imagename").ToString = "" Then
            Dim img As New Image
            img.ImageUrl = "STU_" + Session("MACHINE_NAME").ToString() + Session("imagename").ToString()
            img.Width = Unit.Pixel(120)
            img.Height = Unit.Pixel(100)
            Panel1.Controls.Add(img)
        End If
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "addEventToControls();", True)
    End Sub
    ''' <summary>
    ''' Runs when the course changes in a course row. It copies the course's Diploma into txtD_C and
    ''' clears the row's amount and currency. When the course's schedule_flag is N, it fills the
    ''' price straight from the course through Load_Amt_1. It then lists the course's schedules by
    ''' start date in cboCourseDate.
    ''' </summary>
    Protected Sub Load_Course_Schedule_Data(sender As Object, e As EventArgs)
        Dim drpSender As DropDownList = CType(sender, DropDownList)
        ' gvr1 and gvRow are the same row, reached through the same NamingContainer.
        Dim gvr1 As GridViewRow = CType(CType(sender, Control).NamingContainer, GridViewRow)
        Dim gvRow As GridViewRow = CType(drpSender.NamingContainer, GridViewRow)
        Dim drpListToAdd As DropDownList = CType(gvRow.FindControl("cboCourseDate"), DropDownList)
        Dim drpCourse As DropDownList = CType(gvRow.FindControl("cboCourse"), DropDownList)
        Dim txtcourse As TextBox = CType(gvr1.FindControl("txtD_C"), TextBox)
        If Not drpSender.SelectedIndex = 0 Then
            ' The table returned for 0 is filtered in memory to the chosen course, so no separate
            ' query is made per course.
            Dim dt_course As DataTable = clsStudent.Get_Std_Course_Details(0)
            Dim dw As DataView = New DataView(dt_course)
            dw.RowFilter = ("COURSE_MST_ID=" & CInt(drpCourse.SelectedValue).ToString)
            Dim dt1 As DataTable = dw.ToTable()
            If dw.Count > 0 Then
                ' Only the first matching row's diploma is shown.
                txtcourse.Text = dt1.Rows(0)("Diploma").ToString
            End If
            Dim txtamt As TextBox = CType(gvr1.FindControl("txtAmt"), TextBox)
            Dim drpCurr As DropDownList = CType(gvr1.FindControl("ddlCurr"), DropDownList)
            Dim hid_Cur As HiddenField = CType(gvr1.FindControl("Hid_Curr"), HiddenField)
            ' Cleared first so that a previous course's price and currency do not stay on the row.
            ' Load_Amt_1, or Load_Amt once a date is chosen, fills them again.
            txtamt.Text = ""
            drpCurr.ClearSelection()
            hid_Cur.Value = "0"
            Dim dw1 As DataView = New DataView(dt_course)
            dw1.RowFilter = ("COURSE_MST_ID=" & CInt(drpCourse.SelectedValue).ToString() + "and schedule_flag='N'")
            If dw1.Count > 0 Then
                ' The same sender is passed on, so Load_Amt_1 reads the course id from this
                ' dropdown.
                Load_Amt_1(sender, e)
            End If
            ' Schedules are listed by start_date and keyed by Course_Schedule_Id. Load_Amt gets
            ' its schedule id from that key.
            fncFillDropDownListWithDt(drpListToAdd, clsCommon.getCourseSchedule(0, CInt(drpCourse.SelectedValue), CInt(Session("LocationId")), "", 0), "start_date", "Course_Schedule_Id", "")
            drpListToAdd.Focus()
        Else
            drpListToAdd.Items.Clear()
            drpListToAdd.Text = "---Select Course---"
        End If
        If Not Session("imagename").ToString = "" Then
            Dim img As New Image
            img.ImageUrl = "STU_" + Session("MACHINE_NAME").ToString() + Session("imagename").ToString()
            img.Width = Unit.Pixel(120)
            img.Height = Unit.Pixel(100)
            Panel1.Controls.Add(img)
        End If
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "addEventToControls();", True)
    End Sub
    ''' <summary>
    ''' Loads a saved student into the form. It shows the completion history first, then reads one
    ''' row of Get_Student_details into the personal, address, contact, correspondence and diploma
    ''' fields. Last, it stores the Record_Modified_Count in ViewState for the next update. If the
    ''' reader has no rows, every field keeps its first-load value.
    ''' </summary>
    Function fnc_fill_student_mst(ByVal stud_id As Integer) As Integer

        Dim dt1 As DataTable = clsStudent.Get_Stud_Comp_History(stud_id)
        ' The history label and grid appear only when the student has completion history.
        If Not dt1 Is Nothing Then
            If dt1.Rows.Count > 0 Then
                lblHistory.Visible = True
                gvCompHistory.DataSource = dt1
                gvCompHistory.DataBind()
            End If
        End If

        Dim reader As SqlClient.SqlDataReader = clsStudent.Get_Student_details(stud_id, CInt(Session("LocationId")))

        If reader.HasRows Then
            reader.Read()

            ' The prefix is matched by its display text, because the saved record holds
            ' Prefix_Name rather than an id.
            For Each li As ListItem In cboPrefix.Items
                If li.Text = reader("Prefix_Name").ToString Then
                    li.Selected = True
                End If
            Next
            ' Loaded names switch to the txt_normal_colr_add style. Empty ones keep their default
            ' style.
            If Not reader("First_Name").ToString = "" Then
                txtfName.Text = reader("First_Name").ToString
                txtfName.CssClass = "txt_normal_colr_add"
            End If
            If Not reader("Maiden_Name").ToString = "" Then
                txtmName.Text = reader("Maiden_Name").ToString
                txtmName.CssClass = "txt_normal_colr_add"
            End If
            If Not reader("Last_Name").ToString = "" Then
                txtlName.Text = reader("Last_Name").ToString
                txtlName.CssClass = "txt_normal_colr_add"
            End If

            ' Any value other than "M", including empty, selects female.
            If reader("Sex").ToString = "M" Then
                ra_Male.Checked = True
            Else
                ra_female.Checked = True
            End If

            txtCompany.Text = reader("Company_Name").ToString
            ' hidComp keeps a copy of the loaded company name alongside the editable box.
            hidComp.Value = reader("Company_Name").ToString
            txtVat.Text = reader("Company_VAT").ToString

            Dim dob As String = ""
            If Not reader("Birth_Date").ToString = "" Then
                txtBirthDate.Text = FormatDate(reader("Birth_Date").ToString)

            End If
            txtProf.Text = reader("Profession_Title").ToString
            txtProfession.Text = reader("Profession").ToString
            txtLanguage.Text = reader("Language").ToString
            txtStudentId.Text = reader("Student_Id").ToString
            txtGenComments.Text = reader("General_Comments").ToString

            'Load Image
            If Not reader("Student_Image").ToString = "" Then
                ' Not binds more loosely than =, so this reads Not (File.Exists(...) = False). The
                ' test passes only when the file exists on disk.
                If Not File.Exists(Server.MapPath(ConfigurationManager.AppSettings("stu_image").ToString & reader("Student_Image").ToString)) = False Then
                    ' The physical path is kept so that btnSubmit_Click can delete the old photo
                    ' when a new one replaces it.
                    Me.ViewState("oldfile") = Server.MapPath(ConfigurationManager.AppSettings("stu_image").ToString & reader("Student_Image").ToString)
                    Thumbnail.ImageUrl = ConfigurationManager.AppSettings("stu_image").ToString & reader("Student_Image").ToString
                End If
            End If

            ''Address
            txtAdd1.Text = reader("Address1").ToString
            txtAdd1.CssClass = "txt_normal_colr_add"
            If reader("Address2").ToString.Length > 0 Then
                txtAdd2.Text = reader("Address2").ToString
                txtAdd2.CssClass = "txt_normal_colr_add"
            End If
            If reader("Address3").ToString.Length > 0 Then
                txtAdd3.Text = reader("Address3").ToString
                txtAdd3.CssClass = "txt_normal_colr_add"
            End If
            ' A null Zipcode leaves the box as it was. An empty string still writes "".
            If Not IsDBNull(reader("Zipcode")) Then
                txtPin.Text = reader("Zipcode").ToString
            End If
            If Not reader("City").ToString = "" Then
                txt_city.Text = reader("City").ToString
            End If
            If Not reader("Country").ToString = "" Then
                ' The country id must be present in cboCountry, which Page_Load fills before
                ' calling this method.
                cboCountry.SelectedValue = reader("Country").ToString
            End If
            txtState.Text = reader("State").ToString

            'Contact
            txtEmail.Text = reader("Email").ToString
            If Not IsDBNull(reader("Telephone1")) Then
                If Not reader("Telephone1") = "" Then
                    ' getStudentMst stores phones as country-area-number joined by "-", so
                    ' "44-20-5550100" fills the three boxes with 44, 20 and 5550100. The value
                    ' needs at least two dashes. A fully empty phone is saved as "--", which
                    ' splits into three empty parts.
                    Dim tel1() As String = CStr(reader("Telephone1")).Split("-"c)
                    tCouCode.Text = tel1(0).ToString
                    tArCode.Text = tel1(1).ToString
                    txtTel1.Text = tel1(2).ToString
                Else
                    tCouCode.Text = ""
                    tArCode.Text = ""
                    txtTel1.Text = ""
                End If
            Else
                tCouCode.Text = ""
                tArCode.Text = ""
                txtTel1.Text = ""
            End If
            If Not IsDBNull(reader("Telephone2")) Then
                If Not reader("Telephone2") = "" Then
                    Dim tel1() As String = CStr(reader("Telephone2")).Split("-"c)
                    tCouCode1.Text = tel1(0).ToString
                    tArCode1.Text = tel1(1).ToString
                    txtTel2.Text = tel1(2).ToString
                Else
                    tCouCode1.Text = ""
                    tArCode1.Text = ""
                    txtTel2.Text = ""
                End If
            Else
                tCouCode1.Text = ""
                tArCode1.Text = ""
                txtTel2.Text = ""
            End If
            If Not IsDBNull(reader("Fax")) Then
                If Not reader("Fax") = "" Then
                    Dim tel1() As String = CStr(reader("Fax")).Split("-"c)
                    tFaxCode.Text = tel1(0).ToString
                    tFaxArCode.Text = tel1(1).ToString
                    txtFax.Text = tel1(2).ToString
                Else
                    tFaxCode.Text = ""
                    tFaxArCode.Text = ""
                    txtFax.Text = ""
                End If
            Else
                tFaxCode.Text = ""
                tFaxArCode.Text = ""
                txtFax.Text = ""
            End If

            'Correspondence Address
            txtC_Add1.Text = reader("C_Address1").ToString
            txtC_Add1.CssClass = "txt_normal_colr_add"
            If reader("C_Address2").ToString.Length > 0 Then
                txtC_Add2.Text = reader("C_Address2").ToString
                txtC_Add2.CssClass = "txt_normal_colr_add"
            End If
            If reader("C_Address3").ToString.Length > 0 Then
                txtC_Add3.Text = reader("C_Address3").ToString
                txtC_Add3.CssClass = "txt_normal_colr_add"
            End If
            If Not IsDBNull(reader("C_Zipcode")) Then
                txtC_zip.Text = reader("C_Zipcode").ToString
            End If

            If Not reader("C_City").ToString = "" Then
                txtC_city.Text = reader("C_City").ToString
            End If
            If Not reader("C_Country").ToString = "" Then
                ddlC_country.SelectedValue = reader("C_Country").ToString
            End If
            txtC_state.Text = reader("C_State").ToString

            txtC_Email.Text = reader("C_Email").ToString
            txtC_mobile.Text = reader("C_Mobile").ToString
            If Not IsDBNull(reader("C_Telephone1")) Then
                If Not reader("C_Telephone1") = "" Then
                    Dim tel5() As String = CStr(reader("C_Telephone1")).Split("-"c)
                    txtC_cntryCode1.Text = tel5(0).ToString
                    txtC_Ar_code1.Text = tel5(1).ToString
                    txtC_tel1.Text = tel5(2).ToString
                Else
                    txtC_cntryCode1.Text = ""
                    txtC_Ar_code1.Text = ""
                    txtC_tel1.Text = ""
                End If
            Else
                txtC_cntryCode1.Text = ""
                txtC_Ar_code1.Text = ""
                txtC_tel1.Text = ""
            End If
            If Not IsDBNull(reader("C_Telephone2")) Then
                If Not reader("C_Telephone2") = "" Then
                    Dim tel6() As String = CStr(reader("C_Telephone2")).Split("-"c)
                    txtC_cntryCode2.Text = tel6(0).ToString
                    txtC_Ar_code2.Text = tel6(1).ToString
                    txtC_tel2.Text = tel6(2).ToString
                Else
                    txtC_cntryCode2.Text = ""
                    txtC_Ar_code2.Text = ""
                    txtC_tel2.Text = ""
                End If
            Else
                txtC_cntryCode2.Text = ""
                txtC_Ar_code2.Text = ""
                txtC_tel2.Text = ""
            End If
            If Not IsDBNull(reader("C_Fax")) Then
                If Not reader("C_Fax") = "" Then
                    Dim tel7() As String = CStr(reader("C_Fax")).Split("-"c)
                    txtC_FaxCntryCode.Text = tel7(0).ToString
                    txtC_FaxArCode.Text = tel7(1).ToString
                    txtC_FaxNo.Text = tel7(2).ToString
                Else
                    txtC_FaxCntryCode.Text = ""
                    txtC_FaxArCode.Text = ""
                    txtC_FaxNo.Text = ""
                End If
            Else
                txtC_FaxCntryCode.Text = ""
                txtC_FaxArCode.Text = ""
                txtC_FaxNo.Text = ""
            End If

            If Not IsDBNull(reader("Diploma_Name_1")) Then
                txtNameDip1.Text = reader("Diploma_Name_1").ToString
            End If

            If Not IsDBNull(reader("Diploma_Name_2")) Then
                txtNameDip2.Text = reader("Diploma_Name_2").ToString
            End If
            txtMobile.Text = reader("Mobile").ToString
            ' rec_modify keeps the loaded count, and getStudentMst sends it plus one.
            Me.ViewState("rec_modify") = reader("Record_Modified_Count")

        End If
        reader.Close()

    End Function

    ''' <summary>
    ''' Binds the table from clsCommon.getCourse to the course grid, keyed by the student_id query
    ''' value. It first adds course columns, then copies misc number values across where the type
    ''' ids match. Every exception is caught and dropped, so on any failure the grid keeps its
    ''' earlier binding.
    ''' </summary>
    Protected Sub Flll_Course_Details()
        Try
            Dim dt_course As DataTable
            Dim dt_contact As DataTable
            dt_course = clsCommon.getCourse(CInt(Request("student_id")), CInt(Session("LocationId")))
            'Student_Course_Id,COURSE_MST_ID,COURSE_SCHEDULE_ID,start_date,COURSE_NAME 
            'MiscNo_Type_Id, Misc_Number, Comments, Issue_Date, Expiry_Date, Record_Modified_Count
            dt_course.Columns.Add("STUDENT_COURSE_ID")
            dt_course.Columns.Add("COURSE_MST_ID")
            dt_course.Columns.Add("COURSE_SCHEDULE_ID")
            dt_course.Columns.Add("START_DATE")
            dt_course.Columns.Add("COURSE_NAME")
            dt_course.Columns.Add("RECORD_MODIFIED_COUNT")
            dt_course.Columns("STUDENT_COURSE_ID").DefaultValue = 0
            If dt_course.Rows.Count > 0 Then
                If Not Request("student_id") = "" Then
                    If dt_contact.Rows.Count > 0 Then
                        For i As Integer = 0 To dt_course.Rows.Count - 1 Step 1
                            For j As Integer = 0 To dt_contact.Rows.Count - 1 Step 1
                                If dt_course.Rows(i)("Misc_Number_Type_Id").ToString() = dt_contact.Rows(j)("MiscNo_Type_Id").ToString() Then
                                    dt_course.Rows(i)("Student_MiscNo_Id") = dt_contact.Rows(j)("Student_MiscNo_Id")
                                    dt_course.Rows(i)("Misc_Number") = dt_contact.Rows(j)("Misc_Number")
                                    dt_course.Rows(i)("Comments") = dt_contact.Rows(j)("Comments")
                                    dt_course.Rows(i)("Issue_Date") = CDate(dt_contact.Rows(j)("Issue_Date")).Day.ToString & "/" & CDate(dt_contact.Rows(j)("Issue_Date")).Month.ToString & "/" & CDate(dt_contact.Rows(j)("Issue_Date")).Year.ToString
                                    dt_course.Rows(i)("Expiry_Date") = CDate(dt_contact.Rows(j)("Expiry_Date")).Day.ToString & "/" & CDate(dt_contact.Rows(j)("Expiry_Date")).Month.ToString & "/" & CDate(dt_contact.Rows(j)("Expiry_Date")).Year.ToString
                                    dt_course.Rows(i)("Record_Modified_Count") = dt_contact.Rows(j)("Record_Modified_Count")
                                End If
                            Next
                        Next
                    End If
                End If
            End If
            grvStudentCourse.DataSource = dt_course
            grvStudentCourse.DataBind()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Saves the whole form in one call: Insert_Student receives the master record, the course rows
    ''' and the misc number rows. A positive result is the student's master id; the method then runs
    ''' the queued course deletions, emails the student, stores the photo and shows a success
    ''' message. A result of -2 means a duplicate student ID, and -4 means an invoice blocks the
    ''' update. Any other result shows the failure message.
    ''' </summary>
    Protected Sub btnSubmit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSubmit.Click

        ' Disabled straight away so that the page sent back cannot post the same save again.
        btnSubmit.Enabled = False
        Dim stm As clsStudent.Student_Mst
        stm = getStudentMst()
        Dim upfile As Telerik.Web.UI.UploadedFile
        Try
            ' The photo's extension, such as ".png", is taken from the upload kept in Session. No
            ' upload, or any error reading it, means no photo.
            If Session("uploafile") Is Nothing Then
                Session("imagename") = ""
            Else
                upfile = CType(Session("uploafile"), UploadedFile)
                Session("imagename") = upfile.GetExtension()
            End If
        Catch ex As Exception
            Session("imagename") = ""
        End Try

        ' For an existing student the image name is fixed now: id 42 with ".png" gives
        ' "STU_42.png". A new student has no id yet, so only the extension is sent, and the file
        ' itself is saved below as STU_ plus the returned id.
        If (Not Session("imagename").ToString = "") And CInt(Me.ViewState("student_id")) <> 0 Then
            stm.Student_Image = "STU_" + Me.ViewState("student_id").ToString() + Session("imagename").ToString()
        ElseIf (Not Session("imagename").ToString = "") And CInt(Me.ViewState("student_id")) = 0 Then
            stm.Student_Image = Session("imagename").ToString()
        Else
            stm.Student_Image = ""
        End If
        Dim insert_status As Integer = clsStudent.Insert_Student(stm, getStudentCourse(), getStudent_mics_type())
        ' With -4 this message is registered under "Msg" first. The failure message that the final
        ' Else registers under the same key is then ignored, so this one shows.
        If insert_status = -4 Then
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl=pref_id + 'btnSubmit';ShowMsgBox('Data can not be Updated as Invoice has been generated. ');addEventToControls();", True)
        End If

        If insert_status > 0 Then
            ' Course rows removed with btn_del_level_Click are deleted from storage only after a
            ' successful save, using the queued id list such as "15,22". The returned status is
            ' not checked.
            If Not Me.ViewState("Delete_level").ToString = "" Then
                Dim del_status As Int16 = clsStudent.fcn_delete_couse_type(0, Me.ViewState("Delete_level").ToString)
            End If

        End If


        If insert_status > 0 Then
            Dim stud_id As String = ""
            ' Looks up the display student ID for the success message, using the returned master
            ' id.
            Dim reader As SqlClient.SqlDataReader = clsStudent.getStudentID(insert_status)
            If reader.HasRows Then
                reader.Read()

                stud_id = reader("STUDENT_ID").ToString
                reader.Close()
            End If

            ' Built again from the grid, giving the same rows that were sent to Insert_Student.
            ' The email goes out only when an address is given and at least one course row was
            ' sent.
            Dim course As Microsoft.VisualBasic.Collection = getStudentCourse()
            If Not txtEmail.Text.Trim = "" And course.Count > 0 Then fnemail(insert_status, course)
            ' upfile is set whenever imagename is non-empty, since both come from the same Session
            ' entry read above.
            If (Not Session("imagename").ToString = "") And (Me.ViewState("student_id").ToString() = "0") Then

                If Not Session("imagename").ToString = "" Then
                    Dim stu_path_1 As String = ConfigurationManager.AppSettings("stu_image").ToString
                    Dim Ext As String = Session("imagename").ToString
                    ' New student: the upload is saved under the stu_image folder as STU_ plus the
                    ' new id, e.g. STU_57.jpg.
                    upfile.SaveAs(Server.MapPath(stu_path_1 & "STU_" & insert_status.ToString & Ext))
                End If

            ElseIf (Not Me.ViewState("student_id").ToString() = "") And Not (Session("imagename").ToString = "") Then
                Dim stu_path_1 As String = ConfigurationManager.AppSettings("stu_image").ToString
                If (Not Me.ViewState("oldfile").ToString = "") Then
                    ' Uses the same Not precedence as fnc_fill_student_mst, so the old photo is
                    ' deleted only if it exists. A change from STU_42.jpg to a .png therefore does
                    ' not leave both files behind.
                    If Not File.Exists(Me.ViewState("oldfile").ToString) = False Then
                        File.Delete(Me.ViewState("oldfile").ToString)
                    End If
                    Dim stu_path_2 As String = ConfigurationManager.AppSettings("stu_image").ToString
                    Dim Ext As String = Session("imagename").ToString

                    upfile.SaveAs(Server.MapPath(stu_path_2 & "STU_" & insert_status.ToString & Ext))
                Else
                    Dim Ext As String = Session("imagename").ToString
                    Dim stu_path As String = ConfigurationManager.AppSettings("stu_image").ToString
                    upfile.SaveAs(Server.MapPath(stu_path & "STU_" & insert_status.ToString & Ext))
                End If
            End If
            ' Cleared so that the same photo is not saved again with the next record in this
            ' session.
            Me.ViewState("oldfile") = ""
            Session("imagename") = ""
            ' When the key is missing, Request returns Nothing and CInt gives 0, so a new student
            ' gets the "Data Saved" message with the student ID.
            If CInt(Request("STUDENT_MST_ID")) > 0 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Updated Successfully','Student.aspx');", True)
            Else
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Saved, Student ID: " & stud_id & "','Student.aspx');", True)
            End If
        ElseIf insert_status = -2 Then
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl=pref_id + 'btnSubmit';ShowMsgBox('Duplicate Student ID Found');addEventToControls();", True)
        Else
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Save Failed','Student.aspx');", True)
        End If

    End Sub

    ''' <summary>
    ''' Copies the form into a new Student_Mst. Empty name boxes leave those members at their
    ''' default, and a birth date still showing the "dd/mm/yyyy" hint becomes "". A country list at
    ''' index 0 gives 0. Every phone and fax is joined as country-area-number with "-", so three
    ''' empty boxes become "--". row_status is INSERT with count 0 for a new student, or UPDATE with
    ''' the loaded count plus one, so 3 becomes 4.
    ''' </summary>
    Public Function getStudentMst() As clsStudent.Student_Mst
        Dim stude_mst As New clsStudent.Student_Mst
        stude_mst.Student_Mst_Id = CInt(0)
        stude_mst.Location_Mst_Id = CInt(Session("LocationId"))
        stude_mst.Prefix_Name = cboPrefix.SelectedItem.Text
        If ra_Male.Checked = True Then
            stude_mst.Sex = "M"
        Else
            stude_mst.Sex = "F"
        End If
        If Not txtfName.Text = "" Then
            stude_mst.First_Name = txtfName.Text
        End If
        If Not txtmName.Text = "" Then
            stude_mst.Maiden_Name = txtmName.Text
        End If
        If Not txtlName.Text = "" Then
            stude_mst.Last_Name = txtlName.Text
        End If
        If Not txtBirthDate.Text = "dd/mm/yyyy" Then
            stude_mst.Birth_Date = txtBirthDate.Text
        Else
            stude_mst.Birth_Date = ""
        End If
        stude_mst.Profession = txtProfession.Text
        stude_mst.Profession_title = txtProf.Text
        stude_mst.Email = txtEmail.Text

        ' Overrides the prefix set above: the placeholder at index 0 is sent as a single space.
        If cboPrefix.SelectedIndex = 0 Then
            stude_mst.Prefix_Name = " "
        Else
            stude_mst.Prefix_Name = cboPrefix.SelectedItem.Text
        End If
        stude_mst.student_id = txtStudentId.Text
        stude_mst.Language = txtLanguage.Text
        stude_mst.General_Comments = txtGenComments.Text

        'Address
        stude_mst.Address1 = txtAdd1.Text
        stude_mst.Address2 = txtAdd2.Text
        stude_mst.Address3 = txtAdd3.Text
        stude_mst.Zipcode = txtPin.Text
        stude_mst.City = txt_city.Text
        stude_mst.State = txtState.Text
        If cboCountry.SelectedIndex > 0 Then
            stude_mst.Country = CInt(cboCountry.SelectedValue.ToString)
        Else
            stude_mst.Country = 0
        End If
        stude_mst.Telephone1 = tCouCode.Text + "-" + tArCode.Text + "-" + txtTel1.Text
        stude_mst.Telephone2 = tCouCode1.Text + "-" + tArCode1.Text + "-" + txtTel2.Text
        stude_mst.Fax = tFaxCode.Text + "-" + tFaxArCode.Text + "-" + txtFax.Text
        stude_mst.Mobile = txtMobile.Text
        stude_mst.Email = txtEmail.Text

        stude_mst.C_Address1 = txtC_Add1.Text
        stude_mst.C_Address2 = txtC_Add2.Text
        stude_mst.C_Address3 = txtC_Add3.Text
        stude_mst.C_Zipcode = txtC_zip.Text
        stude_mst.C_City = txtC_city.Text
        stude_mst.C_State = txtC_state.Text
        If ddlC_country.SelectedIndex > 0 Then
            stude_mst.C_Country = CInt(ddlC_country.SelectedValue.ToString)
        Else
            stude_mst.C_Country = 0
        End If

        stude_mst.C_Telephone1 = txtC_cntryCode1.Text + "-" + txtC_Ar_code1.Text + "-" + txtC_tel1.Text

        stude_mst.C_Telephone2 = txtC_cntryCode2.Text + "-" + txtC_Ar_code2.Text + "-" + txtC_tel2.Text

        stude_mst.C_Fax = txtC_FaxCntryCode.Text + "-" + txtC_FaxArCode.Text + "-" + txtC_FaxNo.Text

        stude_mst.C_Mobile = txtC_mobile.Text
        stude_mst.C_Email = txtC_Email.Text

        stude_mst.Company_Name = txtCompany.Text
        stude_mst.company_VAT = txtVat.Text
        stude_mst.Entered_by = Session("User_Name").ToString()
        stude_mst.Modified_by = Session("User_Name").ToString()
        stude_mst.Machine_Name = Session("MACHINE_NAME").ToString()
        If CInt(Me.ViewState("student_id")) = 0 Then
            stude_mst.row_status = "INSERT"
            stude_mst.Record_Modified_Count = 0
        Else
            stude_mst.row_status = "UPDATE"
            stude_mst.Student_Mst_Id = CInt(Me.ViewState("student_id"))
            stude_mst.Record_Modified_Count = CInt(Me.ViewState("rec_modify")) + 1
        End If
        stude_mst.DiplomaName1 = txtNameDip1.Text
        stude_mst.DiplomaName2 = txtNameDip2.Text
        Return stude_mst
    End Function

    ''' <summary>
    ''' Makes one Student_Course for each grid row that has a real course chosen (index above 0).
    ''' Rows left on the placeholder are skipped. The row's data key gives Student_Course_Id, so the
    ''' DataKeys and Rows indexes must stay aligned.
    ''' </summary>
    Public Function getStudentCourse() As Microsoft.VisualBasic.Collection
        Dim course As New Microsoft.VisualBasic.Collection
        For i As Integer = 0 To grvStudentCourse.Rows.Count - 1
            If CType(grvStudentCourse.Rows(i).FindControl("cboCourse"), DropDownList).Items.Count > 0 Then
                If Not CType(grvStudentCourse.Rows(i).FindControl("cboCourse"), DropDownList).SelectedItem.Text = "" And CType(grvStudentCourse.Rows(i).FindControl("cboCourse"), DropDownList).SelectedIndex > 0 Then
                    Dim stud_course As New clsStudent.Student_Course
                    If CInt(Me.ViewState("student_id")) = 0 Then
                        stud_course.Student_Mst_Id = 0
                    Else
                        stud_course.Student_Mst_Id = CInt(Me.ViewState("student_id"))
                    End If
                    Dim drpCourse As DropDownList = CType(grvStudentCourse.Rows(i).FindControl("cboCourse"), DropDownList)
                    stud_course.Student_Course_Id = CInt(grvStudentCourse.DataKeys(i).Value)
                    stud_course.Course_Mst_Id = CInt(drpCourse.SelectedValue)
                    Dim dcc As DropDownList = CType(grvStudentCourse.Rows(i).FindControl("ddlCurr"), DropDownList)
                    Dim strAmt As String = CType(grvStudentCourse.Rows(i).FindControl("txtAmt"), TextBox).Text
                    ' A non-numeric amount is sent as 0, and that includes the "---Select Date---"
                    ' text that Load_Amt writes.
                    stud_course.Amt = If(IsNumeric(strAmt), CDbl(strAmt), 0)
                    stud_course.Paid_Amt = CDbl(CType(grvStudentCourse.Rows(i).FindControl("txtPaidAmt"), TextBox).Text)
                    ' The currency is set only when one is chosen. Otherwise Curr_ID keeps its
                    ' default.
                    If dcc.SelectedIndex > 0 Then
                        stud_course.Curr_ID = CInt(dcc.SelectedValue)
                    End If
                    stud_course.Pay_Type = CInt(CType(grvStudentCourse.Rows(i).FindControl("cboPayType"), DropDownList).SelectedValue)
                    stud_course.enrDt = CType(grvStudentCourse.Rows(i).FindControl("txtEnrolledDate"), TextBox).Text
                    Dim dds As DropDownList = CType(grvStudentCourse.Rows(i).FindControl("ddlDisc"), DropDownList)
                    stud_course.Disc_Type = CInt(dds.SelectedValue)
                    stud_course.Disc = CDbl(CType(grvStudentCourse.Rows(i).FindControl("txtDiscAmt"), TextBox).Text)
                    stud_course.Venue_Name = CType(grvStudentCourse.Rows(i).FindControl("txtOffSet"), TextBox).Text


                    ' A row that was never saved is always an INSERT, even with chkDelete ticked.
                    ' A saved row is an UPDATE, unless chkDelete is ticked, which makes it a
                    ' DELETE.
                    If stud_course.Student_Course_Id = 0 Then
                        stud_course.row_status = "INSERT"
                    ElseIf (Not stud_course.Student_Course_Id = 0) And CType(grvStudentCourse.Rows(i).FindControl("chkDelete"), CheckBox).Checked = False Then
                        stud_course.row_status = "UPDATE"
                    Else
                        stud_course.row_status = "DELETE"
                    End If

                    stud_course.Location_Mst_Id = CInt(Session("LocationId"))
                    ' No date, or the "---Select---" placeholder, is sent as schedule 0.
                    If ((Not CType(grvStudentCourse.Rows(i).FindControl("cboCourseDate"), DropDownList).SelectedValue = "") And (Not CType(grvStudentCourse.Rows(i).FindControl("cboCourseDate"), DropDownList).SelectedValue = "---Select---")) Then
                        stud_course.Course_Schedule_Id = CInt(CType(grvStudentCourse.Rows(i).FindControl("cboCourseDate"), DropDownList).SelectedValue)
                    Else
                        stud_course.Course_Schedule_Id = 0
                    End If

                    ' New rows start their count at 1. Saved rows send the count from
                    ' hid_rec_count plus one.
                    If stud_course.Student_Course_Id = 0 Then
                        stud_course.Record_Modified_Count = 1
                    Else
                        stud_course.Record_Modified_Count = CInt(CType(grvStudentCourse.Rows(i).FindControl("hid_rec_count"), HiddenField).Value) + 1
                    End If
                    ' Sends P, F or "" from the two radio buttons. If neither is ticked, "" is
                    ' sent.
                    If CType(grvStudentCourse.Rows(i).FindControl("chkP"), RadioButton).Checked = True Then
                        stud_course.Course_Complete = "P"
                    ElseIf CType(grvStudentCourse.Rows(i).FindControl("chkF"), RadioButton).Checked = True Then
                        stud_course.Course_Complete = "F"
                    Else
                        stud_course.Course_Complete = ""
                    End If

                    stud_course.Entered_by = Session("User_Name").ToString()
                    stud_course.Modified_by = Session("User_Name").ToString()
                    stud_course.Machine_Name = Session("MACHINE_NAME").ToString()
                    course.Add(stud_course)
                End If

            End If
        Next
        Return course
    End Function
    ''' <summary>
    ''' Makes one Student_Misc_type for every row of the misc grid, blank rows included. A non-zero
    ''' data key means a saved number, sent as UPDATE with the current student id. A zero key is
    ''' sent as INSERT with Student_Mst_Id 0. The count sent is the hidden mics_grid_hid value plus
    ''' one.
    ''' </summary>
    Public Function getStudent_mics_type() As Microsoft.VisualBasic.Collection
        Dim Student_mics_typ As New Microsoft.VisualBasic.Collection
        For Each row As GridViewRow In mics_grid.Rows
            Dim stud_mics_type As New clsStudent.Student_Misc_type
            If Not CInt(mics_grid.DataKeys(row.RowIndex).Value) = 0 Then
                stud_mics_type.row_status = "UPDATE"
                stud_mics_type.Student_Mst_Id = CInt(Me.ViewState("student_id"))
            Else
                stud_mics_type.row_status = "INSERT"
                stud_mics_type.Student_Mst_Id = 0
            End If
            stud_mics_type.Student_MiscNo_Id = CInt(mics_grid.DataKeys(row.RowIndex).Value)
            stud_mics_type.MiscNo_Type_Id = CInt(CType(row.FindControl("mics_grid_hid_id"), HiddenField).Value)
            stud_mics_type.Misc_Number = CType(row.FindControl("txt_mics_number_type"), TextBox).Text
            stud_mics_type.Comments = CType(row.FindControl("txt_mics_comments"), TextBox).Text

            stud_mics_type.Issue_Date = CType(row.FindControl("txt_issue_Date"), TextBox).Text
            stud_mics_type.Expiry_Date = CType(row.FindControl("txt_exp_date"), TextBox).Text
            stud_mics_type.Record_Modified_Count = 1 + CInt(CType(row.FindControl("mics_grid_hid"), HiddenField).Value)

            stud_mics_type.Entered_by = Session("User_Name").ToString()
            stud_mics_type.Modified_by = Session("User_Name").ToString()
            stud_mics_type.Machine_Name = Session("MACHINE_NAME").ToString()
            stud_mics_type.Location_Mst_Id = CInt(Session("LocationId").ToString())
            Student_mics_typ.Add(stud_mics_type)
        Next
        Return Student_mics_typ
    End Function
    ''' <summary>
    ''' When ViewState("Course") holds a table, copies each grid row's chosen course text into its
    ''' class1 column, appends a new row, stores the table back and rebinds. NewRow is called on
    ''' each pass, but only the last row made is added, so with two rows the added row has RowNumber
    ''' 3.
    ''' </summary>
    Private Sub AddNewRowToGrid()
        Dim rowIndex As Integer = 0
        If Not Me.ViewState("Course") Is Nothing Then
            Dim dtCurrentTable As DataTable = CType(Me.ViewState("Course"), DataTable)
            Dim drCurrentRow As DataRow = Nothing
            If dtCurrentTable.Rows.Count > 0 Then
                For i As Integer = 1 To dtCurrentTable.Rows.Count
                    Dim dd As DropDownList = CType(grvStudentCourse.Rows(rowIndex).Cells(1).FindControl("cboCourse"), DropDownList)
                    drCurrentRow = dtCurrentTable.NewRow()
                    drCurrentRow("RowNumber") = i + 1
                    dtCurrentTable.Rows(i - 1)("class1") = dd.SelectedItem.Text
                    rowIndex = rowIndex + 1
                Next
                dtCurrentTable.Rows.Add(drCurrentRow)
                Me.ViewState("Course") = dtCurrentTable
                grvStudentCourse.DataSource = dtCurrentTable
                grvStudentCourse.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs for each bound row and queries the lookups again every time. It fills the school list,
    ''' preselects the first real school, and fills that school's courses and the currency list.
    ''' Rows whose Course_Mst_Id is not "0" then have their saved school, course, date, currency,
    ''' discount, completion and payment type selected. The lists must be filled before these
    ''' selections are made.
    ''' </summary>
    Private Sub grvStudentCourse_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles grvStudentCourse.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim dt As DataTable
            Dim drpCourse As DropDownList = CType(e.Row.FindControl("cboCourse"), DropDownList)
            Dim drpAccreditedAt As DropDownList = CType(e.Row.FindControl("cboSch"), DropDownList)
            Dim dtAccreditedAt As DataTable = clsStudent.Get_Std_Course_Details(0)

            fncFillDropDownListWithDt(drpAccreditedAt, dtAccreditedAt, "SCHOOL_LOC", "SCH_ID", "")
            ' The school list is filled again from Search_School, filtered to the user's schools
            ' (Session("SCHOOL") with underscores turned into commas) and sorted by SCHOOL_LOC.
            Dim dtSch As DataTable = clsSchool.Search_School("", 0)
            If dtSch.Rows.Count > 0 Then
                Dim sch_Dt As DataTable
                Dim dv_sch As New DataView(dtSch)
                Dim sch As String
                sch = Session("SCHOOL").ToString.Replace("_", ",")
                dv_sch.RowFilter = ("SCH_MST_ID in(" & sch & ")")
                dv_sch.Sort = "SCHOOL_LOC asc"
                sch_Dt = dv_sch.ToTable
                fncFillDropDownListWithDt(drpAccreditedAt, sch_Dt, "SCHOOL_LOC", "SCH_MST_ID", "")
                ' Items(1) is the first real school. If the list holds only the placeholder, the
                ' selection is left alone.
                If drpAccreditedAt.Items.Count > 1 Then
                    drpAccreditedAt.SelectedValue = drpAccreditedAt.Items(1).Value
                End If
            End If



            dt = clsStudent.Get_Std_Course_Details(CInt(drpAccreditedAt.SelectedValue))
            fncFillDropDownListWithDt(drpCourse, dt, "Course_Name", "Course_Mst_Id", "")

            Dim drpCurrency As DropDownList = CType(e.Row.FindControl("ddlCurr"), DropDownList)
            Dim dtCurr As DataTable = objInvoice.getCurrency()
            fncFillDropDownListWithDt(drpCurrency, dtCurr, "CURRENCY_SYMBOL", "CURRENCY_ID", "")

            Dim drpCourseName As DropDownList = CType(e.Row.FindControl("cboCourse"), DropDownList)
            ' chkP and chkF are RadioButtons elsewhere. RadioButton derives from CheckBox, so this
            ' cast also works.
            Dim chkP As CheckBox = CType(e.Row.FindControl("chkP"), CheckBox)
            Dim chkF As CheckBox = CType(e.Row.FindControl("chkF"), CheckBox)

            chkP.Checked = False
            chkF.Checked = False
            If Not DataBinder.Eval(e.Row.DataItem, "Course_Mst_Id").ToString() = "0" Then
                drpAccreditedAt.Enabled = True
                drpAccreditedAt.SelectedValue = CInt(DataBinder.Eval(e.Row.DataItem, "SCH_ID"))

                ' Only a user whose role string contains the superuser role may move a saved
                ' course row to another school.
                If Not Session("UserRoleId").ToString().Contains(ModComm.UserRole.Superuser) Then
                    drpAccreditedAt.Enabled = False
                End If

                Dim drpCourseDate As DropDownList = CType(e.Row.FindControl("cboCourseDate"), DropDownList)
                If drpAccreditedAt.SelectedIndex > 0 Then
                    Dim dtCourseName As DataTable = clsStudent.Get_Std_Course_Details(CInt(drpAccreditedAt.SelectedValue))
                    fncFillDropDownListWithDt(drpCourseName, dtCourseName, "Course_Name", "Course_Mst_Id", "")
                Else
                    drpCourseName.Text = "---Select School---"
                End If

                If CInt(DataBinder.Eval(e.Row.DataItem, "Course_Mst_Id")) > 0 Then
                    drpCourseName.SelectedValue = CInt(DataBinder.Eval(e.Row.DataItem, "Course_Mst_Id"))
                End If

                ' All schedules for the course are listed here so that the saved schedule can be
                ' selected.
                Dim dts As DataTable = clsCommon.getCourseScheduleAll(0, CInt(drpCourseName.SelectedValue), CInt(Session("LocationId")), 0)
                fncFillDropDownListWithDt(drpCourseDate, dts, "start_date", "Course_Schedule_Id", "")
                drpCourseDate.SelectedValue = (DataBinder.Eval(e.Row.DataItem, "Course_Schedule_Id")).ToString

                drpCurrency.SelectedValue = DataBinder.Eval(e.Row.DataItem, "Currency_id").ToString


                Dim txtcourseamt As TextBox = CType(e.Row.FindControl("txtCAmt"), TextBox)

                Dim drpDisc As DropDownList = CType(e.Row.FindControl("ddlDisc"), DropDownList)

                ' Dics_Type 1 is a percentage: Course_Amt 200 with Discount 10 gives 200 -
                ' 200*10/100 = 180. Any other positive type subtracts a fixed sum: 200 - 10 = 190.
                ' The result is shown in txtCAmt.
                If CInt(DataBinder.Eval(e.Row.DataItem, "Dics_Type")) > 0 Then
                    drpDisc.SelectedValue = CInt(DataBinder.Eval(e.Row.DataItem, "Dics_Type"))

                    If CInt(DataBinder.Eval(e.Row.DataItem, "Dics_Type")) = 1 Then

                        Dim AMT As Double = CDbl(DataBinder.Eval(e.Row.DataItem, "Course_Amt")) - (CDbl(DataBinder.Eval(e.Row.DataItem, "Course_Amt")) * DataBinder.Eval(e.Row.DataItem, "Discount")) / 100
                        txtcourseamt.Text = AMT.ToString
                    Else

                        Dim AMT As Double = CDbl(DataBinder.Eval(e.Row.DataItem, "Course_Amt")) - (CDbl(DataBinder.Eval(e.Row.DataItem, "Discount")))
                        txtcourseamt.Text = AMT.ToString

                    End If

                End If

                Dim b_value = IsDBNull(DataBinder.Eval(e.Row.DataItem, "Course_Complete"))
                ' b_value.ToString gives "True" or "False", which VB converts back to a Boolean
                ' for the If. A null status leaves both radio buttons clear.
                If b_value.ToString Then
                    chkP.Checked = False
                    chkF.Checked = False
                Else
                    If DataBinder.Eval(e.Row.DataItem, "Course_Complete").ToString = "P" Then
                        chkP.Checked = True
                    ElseIf DataBinder.Eval(e.Row.DataItem, "Course_Complete").ToString = "F" Then
                        chkF.Checked = True
                    End If
                End If

                CType(e.Row.FindControl("cboPayType"), DropDownList).SelectedValue = DataBinder.Eval(e.Row.DataItem, "Payment_Type").ToString
            End If

        End If
    End Sub
    ''' <summary>
    ''' Adds one blank course row. DataBind rebuilds the rows from data, so every current row's
    ''' posted values are copied into a table first; otherwise unsaved edits would be lost. Any
    ''' exception, such as a failed conversion, is caught, and the grid then stays as it was.
    ''' </summary>
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        Try
            Dim dtable As New DataTable
            dtable.Columns.Add("Sch_Id")
            dtable.Columns.Add("Student_Course_Id", System.Type.GetType("System.String"))
            dtable.Columns.Add("Record_Modified_Count")
            dtable.Columns.Add("Course_Mst_Id")
            dtable.Columns.Add("Course_Schedule_Id")
            dtable.Columns.Add("Venue_Name")
            dtable.Columns.Add("Course_Complete")
            dtable.Columns.Add("Total_amt")
            dtable.Columns.Add("Paid_Amt")
            dtable.Columns.Add("Bal_Amt")
            dtable.Columns.Add("CURRENCY_SYMBOL")
            dtable.Columns.Add("Enrolled_Date")
            dtable.Columns.Add("Currency_id")
            dtable.Columns.Add("Payment_Type")
            dtable.Columns.Add("Diploma")
            dtable.Columns.Add("Discount")
            dtable.Columns.Add("Dics_Type")
            dtable.Columns.Add("Course_Amt")
            dtable.Columns.Add("Vat")
            For Each rowGrid As GridViewRow In grvStudentCourse.Rows
                Dim addednewrow As DataRow = dtable.NewRow()
                If Not CType(rowGrid.FindControl("cboSch"), DropDownList).SelectedIndex = 0 Then
                    ' Text on a list control returns its selected value, so these calls read ids
                    ' rather than display text.
                    addednewrow("Sch_Id") = CInt(CType(rowGrid.FindControl("cboSch"), DropDownList).Text)
                Else
                    addednewrow("Sch_Id") = 0

                End If
                ' The data key is carried over so that a saved row keeps its Student_Course_Id and
                ' is still sent as an UPDATE.
                addednewrow("Student_Course_Id") = grvStudentCourse.DataKeys(rowGrid.RowIndex).Value
                addednewrow("Record_Modified_Count") = CType(rowGrid.FindControl("hid_rec_count"), HiddenField).Value
                If CType(rowGrid.FindControl("cboCourse"), DropDownList).SelectedIndex > 0 Then
                    addednewrow("Course_Mst_Id") = CInt(CType(rowGrid.FindControl("cboCourse"), DropDownList).Text)
                Else
                    addednewrow("Course_Mst_Id") = 0
                End If
                If CType(rowGrid.FindControl("cboCourseDate"), DropDownList).SelectedIndex <= 0 Then
                    addednewrow("Course_Schedule_Id") = 0
                Else
                    addednewrow("Course_Schedule_Id") = CInt(CType(rowGrid.FindControl("cboCourseDate"), DropDownList).Text)
                End If
                If CType(rowGrid.FindControl("chkP"), RadioButton).Checked = True Then
                    addednewrow("Course_Complete") = "P"
                ElseIf CType(rowGrid.FindControl("chkF"), RadioButton).Checked = True Then
                    addednewrow("Course_Complete") = "F"
                Else
                    addednewrow("Course_Complete") = ""
                End If
                addednewrow("Total_amt") = CType(rowGrid.FindControl("txtAmt"), TextBox).Text
                addednewrow("Paid_Amt") = CType(rowGrid.FindControl("txtPaidAmt"), TextBox).Text
                addednewrow("Bal_Amt") = CType(rowGrid.FindControl("txtBalAmt"), TextBox).Text
                addednewrow("CURRENCY_SYMBOL") = CType(rowGrid.FindControl("ddlCurr"), DropDownList).Text
                addednewrow("Enrolled_Date") = CType(rowGrid.FindControl("txtEnrolledDate"), TextBox).Text
                ' The currency comes from Hid_Curr, which Load_Amt and Load_Amt_1 keep in step
                ' with the currency list.
                addednewrow("Currency_id") = CType(rowGrid.FindControl("Hid_Curr"), HiddenField).Value
                addednewrow("Payment_Type") = CInt(CType(rowGrid.FindControl("cboPayType"), DropDownList).Text)
                addednewrow("Diploma") = CType(rowGrid.FindControl("txtD_C"), TextBox).Text

                addednewrow("Discount") = CType(rowGrid.FindControl("txtDiscAmt"), TextBox).Text
                addednewrow("Dics_Type") = CInt(CType(rowGrid.FindControl("ddlDisc"), DropDownList).Text)
                ' Hid_CourseAmt and Hid_vat hold the price parts from the last amount lookup on
                ' the row.
                addednewrow("Course_Amt") = CType(rowGrid.FindControl("Hid_CourseAmt"), HiddenField).Value
                addednewrow("Vat") = CType(rowGrid.FindControl("Hid_vat"), HiddenField).Value
                addednewrow("Venue_Name") = CType(rowGrid.FindControl("txtOffSet"), TextBox).Text
                dtable.Rows.Add(addednewrow)

            Next

            ' The new row carries zero ids, so it binds as a blank row and is sent as an INSERT
            ' once a course is chosen.
            Dim drow1 As DataRow
            drow1 = dtable.NewRow
            drow1("sch_id") = 0
            drow1("Student_Course_Id") = 0
            drow1("Record_Modified_Count") = 0
            drow1("Course_Mst_Id") = 0
            drow1("Course_Schedule_Id") = 0
            drow1("Venue_Name") = ""
            drow1("Course_Complete") = ""
            drow1("Total_amt") = 0
            drow1("Paid_Amt") = 0
            drow1("Bal_Amt") = 0
            drow1("Currency_id") = 0
            drow1("Enrolled_Date") = ""
            drow1("Payment_Type") = 1
            drow1("Diploma") = ""
            drow1("Discount") = 0
            drow1("Dics_Type") = 1
            drow1("Course_Amt") = 0
            drow1("Vat") = 0
            dtable.Rows.Add(drow1)

            grvStudentCourse.DataSource = dtable
            grvStudentCourse.DataBind()
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "addEventToControls(); ", True)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Resets the personal, address and phone fields, then lays out a blank misc grid and five
    ''' blank course rows.
    ''' </summary>
    Private Sub clearall()
        cboPrefix.SelectedIndex = 0
        txtfName.Text = ""
        txtmName.Text = ""
        txtlName.Text = ""
        txtCompany.Text = ""
        txtBirthDate.Text = ""
        ra_Male.Checked = True
        txtProfession.Text = ""
        txtLanguage.Text = ""
        txtStudentId.Text = ""
        txtGenComments.Text = ""
        Flll_mics_type(Nothing)
        fill_course_grid(Nothing, 5)
        txtAdd1.Text = ""
        txtAdd2.Text = ""
        txtAdd3.Text = ""
        txtPin.Text = ""
        txt_city.Text = ""
        txtState.Text = ""
        cboCountry.SelectedIndex = 0
        ddlC_country.SelectedIndex = 0
        txtEmail.Text = ""
        txtTel1.Text = ""
        txtTel2.Text = ""
        txtMobile.Text = ""
        txtFax.Text = ""
        ra_Male.Checked = True
        tCouCode.Text = ""
        tCouCode1.Text = ""
        tArCode.Text = ""
        tArCode1.Text = ""
        tFaxCode.Text = ""
        tFaxArCode.Text = ""
    End Sub

    ''' <summary>
    ''' Shows Label2 for types whose screen status is "Y" and copies that status into
    ''' hid_cust_requred. Saved issue and expiry dates are shown through FormatDate.
    ''' </summary>
    Protected Sub mics_grid_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles mics_grid.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            If DataBinder.Eval(e.Row.DataItem, "Screen_Misc_No_Type_Status").ToString = "Y" Then
                CType(e.Row.FindControl("Label2"), Label).Visible = True
            End If
            If Not DataBinder.Eval(e.Row.DataItem, "Issue_Date").ToString = "" Then
                CType(e.Row.FindControl("txt_issue_Date"), TextBox).Text = FormatDate(DataBinder.Eval(e.Row.DataItem, "Issue_Date").ToString)
            End If
            If Not DataBinder.Eval(e.Row.DataItem, "Expiry_Date").ToString = "" Then
                CType(e.Row.FindControl("txt_exp_date"), TextBox).Text = FormatDate(DataBinder.Eval(e.Row.DataItem, "Expiry_Date").ToString)
            End If
            CType(e.Row.FindControl("hid_cust_requred"), HiddenField).Value = DataBinder.Eval(e.Row.DataItem, "Screen_Misc_No_Type_Status").ToString
        End If
    End Sub


    ''' <summary>
    ''' Removes ticked rows from the course grid. For a ticked saved row, its Student_Course_Id is
    ''' appended to ViewState("Delete_level"), e.g. "15" and then "15,22", and btnSubmit_Click
    ''' deletes it after the next successful save. A ticked row that was never saved is simply
    ''' dropped. Unticked rows are copied from their posted values and rebound; when none remain,
    ''' fill_course_grid lays out three blank rows. Exceptions are caught, and the grid then stays
    ''' as it was.
    ''' </summary>
    Protected Sub btn_del_level_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_del_level.Click
        Try
            Dim dtable As New DataTable
            dtable.Columns.Add("Sch_Id")
            dtable.Columns.Add("Student_Course_Id", System.Type.GetType("System.String"))
            dtable.Columns.Add("Record_Modified_Count")
            dtable.Columns.Add("Course_Mst_Id")
            dtable.Columns.Add("Course_Schedule_Id")
            dtable.Columns.Add("Venue_Name")
            dtable.Columns.Add("Course_Complete")
            dtable.Columns.Add("Total_amt")
            dtable.Columns.Add("Paid_Amt")
            dtable.Columns.Add("Bal_Amt")
            dtable.Columns.Add("CURRENCY_SYMBOL")
            dtable.Columns.Add("Enrolled_Date")
            dtable.Columns.Add("Currency_id")
            dtable.Columns.Add("Payment_Type")
            dtable.Columns.Add("Diploma")
            dtable.Columns.Add("Discount")
            dtable.Columns.Add("Dics_Type")
            dtable.Columns.Add("Course_Amt")
            dtable.Columns.Add("Vat")
            For Each rowGrid As GridViewRow In grvStudentCourse.Rows
                If CType(rowGrid.FindControl("chkDelete"), CheckBox).Checked = True Then
                    ' The key "0" marks a row that was never saved, so there is nothing to delete
                    ' in storage.
                    If grvStudentCourse.DataKeys(rowGrid.RowIndex).Value <> "0" Then
                        If Me.ViewState("Delete_level").ToString = "" Then
                            Me.ViewState("Delete_level") = grvStudentCourse.DataKeys(rowGrid.RowIndex).Value
                        Else
                            Me.ViewState("Delete_level") = Me.ViewState("Delete_level") + "," + grvStudentCourse.DataKeys(rowGrid.RowIndex).Value
                        End If
                    End If

                Else
                    Dim addednewrow As DataRow = dtable.NewRow()
                    If Not CType(rowGrid.FindControl("cboSch"), DropDownList).SelectedIndex = 0 Then
                        addednewrow("Sch_Id") = CInt(CType(rowGrid.FindControl("cboSch"), DropDownList).Text)
                    Else
                        addednewrow("Sch_Id") = 0
                    End If
                    addednewrow("Student_Course_Id") = grvStudentCourse.DataKeys(rowGrid.RowIndex).Value
                    addednewrow("Record_Modified_Count") = CType(rowGrid.FindControl("hid_rec_count"), HiddenField).Value
                    If CType(rowGrid.FindControl("cboCourse"), DropDownList).SelectedIndex > 0 Then
                        addednewrow("Course_Mst_Id") = CInt(CType(rowGrid.FindControl("cboCourse"), DropDownList).Text)
                    Else
                        addednewrow("Course_Mst_Id") = 0
                    End If
                    If CType(rowGrid.FindControl("cboCourseDate"), DropDownList).SelectedIndex <= 0 Then
                        addednewrow("Course_Schedule_Id") = 0
                    Else
                        addednewrow("Course_Schedule_Id") = CInt(CType(rowGrid.FindControl("cboCourseDate"), DropDownList).Text)
                    End If
                    If CType(rowGrid.FindControl("chkP"), RadioButton).Checked = True Then
                        addednewrow("Course_Complete") = "P"
                    ElseIf CType(rowGrid.FindControl("chkF"), RadioButton).Checked = True Then
                        addednewrow("Course_Complete") = "F"
                    Else
                        addednewrow("Course_Complete") = ""
                    End If
                    addednewrow("Total_amt") = CType(rowGrid.FindControl("txtAmt"), TextBox).Text
                    addednewrow("Paid_Amt") = CType(rowGrid.FindControl("txtPaidAmt"), TextBox).Text
                    addednewrow("Bal_Amt") = CType(rowGrid.FindControl("txtBalAmt"), TextBox).Text
                    addednewrow("CURRENCY_SYMBOL") = CType(rowGrid.FindControl("ddlCurr"), DropDownList).Text
                    addednewrow("Enrolled_Date") = CType(rowGrid.FindControl("txtEnrolledDate"), TextBox).Text
                    ' An empty Hid_Curr is stored as 0.
                    If Not CType(rowGrid.FindControl("Hid_Curr"), HiddenField).Value = "" Then
                        addednewrow("Currency_id") = CType(rowGrid.FindControl("Hid_Curr"), HiddenField).Value
                    Else
                        addednewrow("Currency_id") = 0
                    End If
                    addednewrow("Diploma") = CType(rowGrid.FindControl("txtD_C"), TextBox).Text
                    addednewrow("Discount") = CType(rowGrid.FindControl("txtDiscAmt"), TextBox).Text
                    addednewrow("Dics_Type") = CInt(CType(rowGrid.FindControl("ddlDisc"), DropDownList).Text)
                    addednewrow("Course_Amt") = CType(rowGrid.FindControl("Hid_CourseAmt"), HiddenField).Value
                    addednewrow("Vat") = CType(rowGrid.FindControl("Hid_vat"), HiddenField).Value
                    addednewrow("Payment_Type") = CInt(CType(rowGrid.FindControl("cboPayType"), DropDownList).Text)
                    addednewrow("Venue_Name") = CType(rowGrid.FindControl("txtOffSet"), TextBox).Text
                    dtable.Rows.Add(addednewrow)
                End If

            Next
            ' If every row was ticked, the table is empty and the grid falls back to three blank
            ' rows.
            If dtable.Rows.Count > 0 Then
                grvStudentCourse.DataSource = dtable
                grvStudentCourse.DataBind()
            Else
                fill_course_grid(dtable, 3)
            End If
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "addEventToControls(); ", True)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Hides the add, save and delete buttons, then shows them according to the role's rights on
    ''' the student screen. The insert right shows add and save, update shows save, and delete shows
    ''' the row-delete button. A role with no rights on the screen is sent to HomePG.aspx.
    ''' </summary>
    Private Sub SetActions()
        btn_del_level.Visible = False
        btnAdd.Visible = False
        btnSubmit.Visible = False
        Dim dtl As SqlClient.SqlDataReader
        Dim mst As New clsCommon
        ' The rights query is keyed by the student screen id and the role stored in Session.
        dtl = mst.GetUserActionRights(ModComm.ScreenId.Student, Session("UserRoleId"))
        If Not dtl.HasRows Then
            dtl.Close()
            Response.Redirect("HomePG.aspx")
        Else
            While dtl.Read()
                If dtl("Action_Id") = ModComm.Action.ActionInsert Then
                    btnAdd.Visible = True
                    btnSubmit.Visible = True
                End If

                If dtl("Action_Id") = ModComm.Action.ActionUpdate Then
                    btnSubmit.Visible = True
                End If
                If dtl("Action_Id") = ModComm.Action.ActionDelete Then
                    btn_del_level.Visible = True
                End If
            End While
            dtl.Close()
        End If
    End Sub

    ''' <summary>
    ''' A missing RESULT_QUERY is Nothing, which VB treats as equal to "", so the user sees "No
    ''' record found". Redirect ends the response, so the message below it runs only when the saved
    ''' query is not the student search.
    ''' </summary>
    Protected Sub searchResult_Click(ByVal sender As Object, ByVal e As EventArgs) Handles searchResult.Click
        If Session("RESULT_QUERY") <> "" Then
            If Session("RESULT_QUERY").ToString.Contains("SELECT (First_Name + ' ' + Last_Name) as Name, Student_Mst_Id,First_Name,Last_Name, Maiden_Name, Company_Name, Student_Id, Profession,Diploma_Name_1,convert(varchar,Birth_Date,103)Birth_Date FROM COM_STUDENT_MST_T  WHERE 1=1 ") Then
                Response.Redirect("Search_student.aspx?query=y")
            End If
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl = pref_id + 'searchResult';ShowMsgBox('No record found');", True)
        Else
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl = pref_id + 'searchResult';ShowMsgBox('No record found');", True)
        End If
    End Sub
    ''' <summary>
    ''' Saves the upload as a preview under the stu_image folder, named STU_ plus MACHINE_NAME plus
    ''' the extension, replacing any earlier one. It records the extension in imagename and shows a
    ''' 40 by 40 preview in Panel1. Files without a dot, or with an extension not in
    ''' ImageExtensions, are ignored.
    ''' </summary>
    Protected Sub AsyncFileUpload1_UploadedComplete(sender As Object, e As AjaxControlToolkit.AsyncFileUploadEventArgs) Handles AsyncFileUpload1.UploadedComplete
        If AsyncFileUpload1.HasFile Then
            Dim str As String = ConfigurationManager.AppSettings("stu_image").ToString
            Dim fileName As String = AsyncFileUpload1.FileName
            Dim ind As Integer = fileName.LastIndexOf(".")
            ' The check lowercases the extension, so "Photo.JPG" passes as ".jpg". The name saved
            ' below keeps the original ".JPG".
            If ind < 0 OrElse Array.IndexOf(ImageExtensions, fileName.Substring(ind).ToLower()) < 0 Then Exit Sub

            Dim ext As String = fileName.Substring(ind, fileName.Length - ind)
            ' Any earlier preview with the same name and extension is removed first, so only one
            ' file per machine name and extension remains.
            If File.Exists(Server.MapPath(str & "STU_" & Session("MACHINE_NAME").ToString() & ext)) = True Then
                File.Delete(Server.MapPath(str & "STU_" & Session("MACHINE_NAME").ToString() & ext))
            End If

            AsyncFileUpload1.SaveAs(Server.MapPath(str & "STU_" & Session("MACHINE_NAME").ToString() & ext))
            Session("imagename") = ext

            Dim myImageControl As New Image()
            ' Both branches are the same. Session("imageid") is "0" from the first load and is not
            ' changed here, so the control ID comes out as image1.
            If Me.ViewState("imageid") = 0 Then
                myImageControl.ID = "image" & (CInt(Session("imageid")) + 1).ToString()
                Me.ViewState("imageid") = (CInt(Session("imageid")) + 1).ToString()
            Else
                myImageControl.ID = "image" & (CInt(Session("imageid")) + 1).ToString()
                Me.ViewState("imageid") = (CInt(Session("imageid")) + 1).ToString()
            End If

            myImageControl.ImageUrl = ("STU_" + Session("MACHINE_NAME").ToString()) + ext
            myImageControl.Height = Unit.Pixel(40)
            myImageControl.Width = Unit.Pixel(40)
            ' Panel1 is cleared so that only the latest preview shows.
            Panel1.Controls.Clear()
            Panel1.Controls.Add(myImageControl)
        End If
    End Sub
    ''' <summary>
    ''' Shows the pending photo at 120 by 100 in Panel1, using the same name pattern and ID counter
    ''' as AsyncFileUpload1_UploadedComplete.
    ''' </summary>
    Protected Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        Dim myImageControl As New Image()

        If Me.ViewState("imageid") = 0 Then
            myImageControl.ID = "image" & (CInt(Session("imageid")) + 1).ToString()
            Me.ViewState("imageid") = (CInt(Session("imageid")) + 1).ToString()
        Else
            myImageControl.ID = "image" & (CInt(Session("imageid")) + 1).ToString()
            Me.ViewState("imageid") = (CInt(Session("imageid")) + 1).ToString()
        End If
        myImageControl.ImageUrl = ("STU_" + Session("MACHINE_NAME").ToString()) + Session("imagename")
        myImageControl.Height = Unit.Pixel(100)
        myImageControl.Width = Unit.Pixel(120)
        Panel1.Controls.Clear()
        Panel1.Controls.Add(myImageControl)
    End Sub
    ''' <summary>
    ''' Discards unsaved input by reloading the page. An edited student is loaded again by id, and a
    ''' new one gets a blank form.
    ''' </summary>
    Protected Sub btnReset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReset.Click
        If Not Me.ViewState("student_id").ToString = "0" Then
            Response.Redirect("Student.aspx?STUDENT_MST_ID=" + Me.ViewState("student_id").ToString)
        Else
            Response.Redirect("Student.aspx")
        End If
    End Sub
    ''' <summary>
    ''' Fills the country code of both phones and the fax from the chosen country. It also writes
    ''' the country's VAT prefix plus "-" into each misc number row flagged with prefix "Y", so
    ''' prefix AB gives "AB-", replacing any text already there.
    ''' </summary>
    Private Sub cboCountry_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCountry.SelectedIndexChanged
        Dim code As String = ""
        ' "---Select---" is the placeholder value. Anything else is taken as a numeric country id.
        If Not (cboCountry.SelectedValue = "---Select---") Then
            Dim reader As SqlClient.SqlDataReader = objmaster.getCountry_Code(CInt(cboCountry.SelectedValue))
            If reader.HasRows Then
                reader.Read()
                If Not IsDBNull(reader("Phone_Code")) Then
                    tCouCode.Text = reader("Phone_Code")
                    tCouCode1.Text = reader("Phone_Code")
                    tFaxCode.Text = reader("Phone_Code")
                    ' Vat_Prefix is read only when the country has a phone code. Otherwise code
                    ' stays "", and flagged rows get just "-".
                    If Not IsDBNull(reader("Vat_Prefix")) Then
                        code = reader("Vat_Prefix")
                    End If
                Else
                    tCouCode.Text = ""
                    tCouCode1.Text = ""
                    tFaxCode.Text = ""
                End If
                reader.Close()
            End If
        Else
            tCouCode.Text = ""
            tCouCode1.Text = ""
            tFaxCode.Text = ""
        End If

        'Filling the misc grid 
        For Each row As GridViewRow In mics_grid.Rows
            Dim hid_mics_prefix As HiddenField = CType(row.FindControl("hid_prefix"), HiddenField)
            If hid_mics_prefix.Value = "Y" Then
                CType(row.FindControl("txt_mics_number_type"), TextBox).Text = code & "-"
            End If
        Next
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "addEventToControls(); ", True)
        ' Focus moves to the area code, the next part of the phone number.
        tArCode.Focus()
    End Sub
    ''' <summary>
    ''' Opens a blank form by reloading the page without an id.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        Response.Redirect("Student.aspx")
    End Sub
    ''' <summary>
    ''' Acts only for a saved student. Delete_std returns a positive value on success and -2 when an
    ''' invoice exists for the student. Any other value shows the failure message.
    ''' </summary>
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        If Not CInt(Me.ViewState("student_id")) = 0 Then
            Dim state As Integer = 0
            state = clsStudent.Delete_std(CInt(Me.ViewState("student_id")))
            If state > 0 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Student deleted Successfully','Student.aspx');", True)
            ElseIf state = -2 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Student can not be deleted, Invoice has been generated for the student.','Student.aspx');", True)
            Else
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Save Failed','Student.aspx');", True)
            End If

        End If

    End Sub
    ''' <summary>
    ''' Accepts only extensions in ImageExtensions, compared in lower case, so ".PNG" passes as
    ''' ".png". It keeps the uploaded file in Session("uploafile") for btnSubmit_Click and shows its
    ''' bytes in Thumbnail at 120 by 100. Nothing is written to disk here.
    ''' </summary>
    Private Sub AsyncUpload1_FileUploaded(sender As Object, e As FileUploadedEventArgs) Handles AsyncUpload1.FileUploaded
        If Array.IndexOf(ImageExtensions, e.File.GetExtension().ToLower()) < 0 Then Exit Sub
        Dim stream As Stream = e.File.InputStream
        Session("uploafile") = e.File

        With stream
            ' An upper bound of Length - 1 gives an array of exactly Length bytes.
            Dim bytes(stream.Length - 1) As Byte
            stream.Read(bytes, 0, stream.Length)

            Thumbnail.DataValue = bytes
            stream.Close()
        End With


        Thumbnail.Width = "120"
        Thumbnail.Height = "100"
    End Sub
    ''' <summary>
    ''' Opens the search utility with this screen's form id.
    ''' </summary>
    Private Sub advancesearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles advancesearch.Click
        Response.Redirect("Search_Utility.aspx?FormID=" & ScreenId.Student)
    End Sub
    ''' <summary>
    ''' Builds two HTML mails to the typed address, one for enrollment and one for completion. Rows
    ''' from fngetEmailDetails are compared, by STUDENT_COURSE_ID, with the course rows Page_Load
    ''' kept in Session on first load. No match, or a different course or schedule, puts the row in
    ''' the enrollment mail. The same course, schedule and venue with status N before and Y now puts
    ''' it in the completion mail. With no kept rows, as for a new student, every row counts as
    ''' enrolled. Each mail is sent only if its flag was set.
    ''' </summary>
    Private Sub fnemail(ByVal Stu_mst_id As Integer, ByVal course As Collection)
        ''This method is used to send the email to student when he enroll for new course

        Dim credUserName As String = System.Configuration.ConfigurationManager.AppSettings("credUserName")
        Dim credPassword As String = System.Configuration.ConfigurationManager.AppSettings("CredPassword")
        Dim mail As New System.Net.Mail.MailMessage
        Dim message1 As New System.Net.Mail.MailMessage
        Dim strbody As String
        Dim strbody1 As String
        strbody = ""
        Dim smtpMail As System.Net.Mail.SmtpClient
        strbody = "Dear " + cboPrefix.SelectedItem.Text + " " + txtfName.Text + " " + txtlName.Text + ","
        strbody = strbody + "<br/>"
        strbody = strbody + "<table>"
        strbody = strbody + "<tr> <td colspan=""3"">This is to inform you that you have successfully enrolled for the following course(s) </td></tr>"
        strbody = strbody + "<tr> <td colspan=""3"">&nbsp;</td></tr>"
        strbody = strbody + "<tr style=""border: medium solid #000000; font-weight: bold;""><td>Course Name</td><td>Course Start Date </td><td>Course venue</td></tr>"
        strbody1 = ""
        strbody1 = "Dear " + cboPrefix.SelectedItem.Text + " " + txtfName.Text + " " + txtlName.Text + ","
        strbody1 = strbody1 + "<br/>"
        strbody1 = strbody1 + "<table>"
        strbody1 = strbody1 + "<tr> <td colspan=""3"">This is to inform you that you have successfully completed the following course(s) </td></tr>"
        strbody1 = strbody1 + "<tr> <td colspan=""3"">&nbsp;</td></tr>"
        strbody1 = strbody1 + "<tr style=""border: medium solid #000000; font-weight: bold;"" ><td>Course Name</td><td>Course Start Date </td><td>Course venue</td></tr>"
        Dim dt_student As DataTable
        Dim dt_student_course As DataTable
        Dim dt_student_course1 As DataTable
        dt_student = New DataTable
        dt_student = clsStudent.fngetEmailDetails(CInt(Session("LocationId")), Stu_mst_id)
        dt_student_course = New DataTable
        dt_student_course1 = New DataTable
        ' Session keys ignore case, so this reads the table that Page_Load stored as "dt_Course".
        dt_student_course1 = Session("dt_course")
        dt_student_course = dt_student_course1
        If Not dt_student_course1 Is Nothing Then
            If dt_student_course1.Rows.Count > 0 Then
                If Not dt_student Is Nothing Then
                    If dt_student.Rows.Count > 0 Then
                        For j As Int16 = 0 To dt_student.Rows.Count - 1
                            Dim dr As DataRow = dt_student.Rows(j)
                            dt_student_course1 = dt_student_course
                            ' The Select does not use k, and both branches leave through Exit For,
                            ' so the body runs once per student row.
                            For k As Int16 = 0 To dt_student_course1.Rows.Count - 1
                                Dim dt As DataRow()
                                dt = dt_student_course1.Select("STUDENT_COURSE_ID=" + dt_student.Rows(j)("STUDENT_COURSE_ID").ToString())
                                Dim dws As DataRow() = dt
                                If dt.Count > 0 Then

                                    If dt(0)("Course_Mst_Id").ToString() = dr("Course_Mst_Id").ToString() Then
                                        If dt(0)("Course_Schedule_Id").ToString() = dr("Course_Schedule_Id").ToString() Then
                                            If dt(0)("Venue_Name").ToString() = dr("Venue_Name").ToString() Then
                                                ' A row counts as completed only when the course,
                                                ' schedule and venue are unchanged and the status
                                                ' has moved from N to Y.
                                                If dt(0)("Course_Complete").ToString() = "N" And dr("Course_Complete").ToString() = "Y" Then
                                                    FlagCourseComplete = 1
                                                    Dim str As String = "" + strbody1 + "<tr style=""border: medium solid #000000""><td>" + dr("COURSE_NAME").ToString() + "</td><td>" + dr("start").ToString() + "</td><td>" + dr("Venue_Name").ToString() + "</td></tr>"
                                                    'String variable holds the course whose course status is completed
                                                    strbody1 = str
                                                End If

                                            End If
                                        Else
                                            FlagEnrolled = 1
                                            Dim str1 As String = "" + strbody + "<tr style=""border: medium solid #000000""><td>" + dr("COURSE_NAME").ToString() + "</td><td>" + dr("start").ToString() + "</td><td>" + dr("VENUE_NAME").ToString() + "</td></tr>"
                                            'String variable holds the newly enrolled course 
                                            strbody = str1
                                        End If
                                    Else
                                        FlagEnrolled = 1
                                        Dim str1 As String = "" + strbody + "<tr style=""border: medium solid #000000""><td>" + dr("COURSE_NAME").ToString() + "</td><td>" + dr("start").ToString() + "</td><td>" + dr("VENUE_NAME").ToString() + "</td></tr>"
                                        'String variable holds the newly enrolled course 
                                        strbody = str1
                                    End If
                                    Exit For
                                Else
                                    FlagEnrolled = 1
                                    Dim str1 As String = "" + strbody + "<tr style=""border: medium solid #000000""><td>" + dr("COURSE_NAME").ToString() + "</td><td>" + dr("start").ToString() + "</td><td>" + dr("VENUE_NAME").ToString() + "</td></tr>"
                                    'String variable holds the newly enrolled course 
                                    strbody = str1
                                    Exit For
                                End If

                            Next
                        Next
                    End If
                End If

            End If

        Else
            If Not dt_student Is Nothing Then
                If dt_student.Rows.Count > 0 Then
                    For j As Int16 = 0 To dt_student.Rows.Count - 1
                        Dim dr As DataRow = dt_student.Rows(j)
                        FlagEnrolled = 1
                        Dim str1 As String = "" + strbody + "<tr style=""border: medium solid #000000""><td>" + dr("COURSE_NAME").ToString() + "</td><td>" + dr("start").ToString() + "</td><td>" + dr("VENUE_NAME").ToString() + "</td></tr>"
                        'String variable holds the newly enrolled course 
                        strbody = str1
                    Next

                End If

            End If
        End If
        ' The login block gives the STUDENT_ID as the username and the birth value with its
        ' slashes removed as the password, so "dd/mm/yyyy" becomes "ddmmyyyy".
        strbody = strbody + "<tr style=""border: medium solid #000000""> <td colspan=""3""><B>Login Credentials </B></td></tr>"
        strbody = strbody + "<tr><td>Username</td><td>" + dt_student.Rows(0)("STUDENT_ID").ToString()
        strbody = strbody + "<tr style=""border: medium solid #000000""><td>Password</td><td>" + dt_student.Rows(0)("birth").ToString().Replace("/", "")
        strbody = strbody + "</table>"
        strbody1 = strbody1 + "</table>"
        mail.From = New System.Net.Mail.MailAddress(System.Configuration.ConfigurationManager.AppSettings("EMailFrom"))
        message1.From = New System.Net.Mail.MailAddress(System.Configuration.ConfigurationManager.AppSettings("EMailFrom"))
        message1.[To].Add(Trim(txtEmail.Text))
        mail.[To].Add(Trim(txtEmail.Text))
        message1.Subject = "Student Course completion Details"
        mail.Subject = "Student Enrollment Details"
        message1.IsBodyHtml = True
        mail.IsBodyHtml = True
        message1.Body = strbody1
        mail.Body = strbody
        ' The SMTP host comes from the smtp setting. Mail goes out on port 587 without SSL, using
        ' the credUserName and CredPassword settings.
        smtpMail = New System.Net.Mail.SmtpClient(ConfigurationManager.AppSettings("smtp"))
        smtpMail.EnableSsl = False
        smtpMail.Port = 587
        smtpMail.UseDefaultCredentials = False
        smtpMail.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
        smtpMail.Credentials = New System.Net.NetworkCredential(credUserName, credPassword)
        If FlagCourseComplete = 1 Then
            smtpMail.Send(message1)
        End If
        If FlagEnrolled = 1 Then smtpMail.Send(mail)
        message1.Dispose()
        mail.Dispose()
    End Sub
    ''' <summary>
    ''' Works like cboCountry_SelectedIndexChanged but for the correspondence phones and fax, and
    ''' leaves the misc numbers untouched.
    ''' </summary>
    Private Sub ddlC_country_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlC_country.SelectedIndexChanged
        Dim code As String = ""
        If Not (ddlC_country.SelectedValue = "---Select---") Then
            Dim reader As SqlClient.SqlDataReader = objmaster.getCountry_Code(CInt(ddlC_country.SelectedValue))
            If reader.HasRows Then
                reader.Read()
                If Not IsDBNull(reader("Phone_Code")) Then
                    txtC_cntryCode1.Text = reader("Phone_Code")
                    txtC_cntryCode2.Text = reader("Phone_Code")
                    txtC_FaxCntryCode.Text = reader("Phone_Code")
                Else
                    txtC_cntryCode1.Text = ""
                    txtC_cntryCode2.Text = ""
                    txtC_FaxCntryCode.Text = ""
                End If
                reader.Close()
            End If
        Else
            txtC_cntryCode1.Text = ""
            txtC_cntryCode2.Text = ""
            txtC_FaxCntryCode.Text = ""
        End If
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "addEventToControls(); ", True)
        txtC_Ar_code1.Focus()
    End Sub
    ''' <summary>
    ''' Runs when a date (schedule) is chosen in a course row. It reads that schedule's price and
    ''' fills the row. With chkNoVAT ticked, the amount is Course_Amt and VAT is 0; otherwise it is
    ''' Total_amt with the schedule's Vat. The currency is selected and mirrored into Hid_Curr, and
    ''' the course amount goes into Hid_CourseAmt and txtCAmt. btnAdd_Click and btn_del_level_Click
    ''' read these back when rebuilding rows.
    ''' </summary>
    Protected Sub Load_Amt(ByVal sender As Object, ByVal e As EventArgs)
        Dim drpSender As DropDownList = CType(sender, DropDownList)
        Dim gvRow As GridViewRow = CType(CType(sender, Control).NamingContainer, GridViewRow)
        Dim txtamt As TextBox = CType(gvRow.FindControl("txtAmt"), TextBox)
        Dim drpCurr As DropDownList = CType(gvRow.FindControl("ddlCurr"), DropDownList)
        Dim hid_Cur As HiddenField = CType(gvRow.FindControl("Hid_Curr"), HiddenField)

        Dim hid_amt As HiddenField = CType(gvRow.FindControl("Hid_CourseAmt"), HiddenField)
        Dim hid_vat As HiddenField = CType(gvRow.FindControl("Hid_Vat"), HiddenField)
        Dim txtcourseamt As TextBox = CType(gvRow.FindControl("txtCAmt"), TextBox)

        If Not drpSender.SelectedIndex = 0 Then

            ' The sender's value is a Course_Schedule_Id, passed as the first argument; the course
            ' argument is 0.
            Dim dt As DataTable = clsCommon.getCourseSchedule(CInt(drpSender.SelectedValue), 0, CInt(Session("LocationId")), "", 0)
            If dt.Rows.Count > 0 Then
                If CType(gvRow.FindControl("chkNoVAT"), CheckBox).Checked = True Then
                    txtamt.Text = dt.Rows(0)("Course_Amt").ToString
                    hid_vat.Value = "0"
                Else
                    txtamt.Text = dt.Rows(0)("Total_amt").ToString
                    hid_vat.Value = dt.Rows(0)("Vat").ToString
                End If

                drpCurr.SelectedValue = CInt(dt.Rows(0)("Currency_id").ToString)
                hid_Cur.Value = dt.Rows(0)("Currency_id").ToString
                hid_amt.Value = dt.Rows(0)("Course_Amt").ToString
                txtcourseamt.Text = dt.Rows(0)("Course_Amt").ToString
            End If

            txtamt.Focus()
        Else
            ' The placeholder text goes into the amount box. Since it is not numeric,
            ' getStudentCourse later sends it as 0.
            txtamt.Text = "---Select Date---"
            hid_Cur.Value = 0
        End If


        If Not Session("imagename").ToString = "" Then
            Dim img As New Image
            img.ImageUrl = "STU_" + Session("MACHINE_NAME").ToString() + Session("imagename").ToString()
            img.Width = Unit.Pixel(120)
            img.Height = Unit.Pixel(100)
            Panel1.Controls.Add(img)
        End If

        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "addEventToControls(); ", True)
    End Sub
    ''' <summary>
    ''' Performs the same lookup as Load_Amt, but reads the schedule from the row's cboCourseDate
    ''' instead of from the sender. A control other than the date list, such as the VAT box, can
    ''' therefore refresh the price.
    ''' </summary>
    Protected Sub Load_Amt_Checkbox(ByVal sender As Object, ByVal e As EventArgs)

        Dim gvRow As GridViewRow = CType(CType(sender, Control).NamingContainer, GridViewRow)
        Dim txtamt As TextBox = CType(gvRow.FindControl("txtAmt"), TextBox)
        Dim drpCurr As DropDownList = CType(gvRow.FindControl("ddlCurr"), DropDownList)
        Dim drpCour_Date As DropDownList = CType(gvRow.FindControl("cboCourseDate"), DropDownList)
        Dim hid_Cur As HiddenField = CType(gvRow.FindControl("Hid_Curr"), HiddenField)
        Dim hid_amt As HiddenField = CType(gvRow.FindControl("Hid_CourseAmt"), HiddenField)
        Dim hid_vat As HiddenField = CType(gvRow.FindControl("Hid_Vat"), HiddenField)
        Dim txtcourseamt As TextBox = CType(gvRow.FindControl("txtCAmt"), TextBox)
        Dim dt As DataTable = clsCommon.getCourseSchedule(CInt(drpCour_Date.SelectedValue), 0, CInt(Session("LocationId")), "", 0)
        If dt.Rows.Count > 0 Then
            If CType(gvRow.FindControl("chkNoVAT"), CheckBox).Checked = True Then
                txtamt.Text = dt.Rows(0)("Course_Amt").ToString
                hid_vat.Value = "0"
            Else
                txtamt.Text = dt.Rows(0)("Total_amt").ToString
                hid_vat.Value = dt.Rows(0)("Vat").ToString
            End If
            drpCurr.SelectedValue = CInt(dt.Rows(0)("Currency_id").ToString)
            hid_Cur.Value = dt.Rows(0)("Currency_id").ToString
            hid_amt.Value = dt.Rows(0)("Course_Amt").ToString
            txtcourseamt.Text = dt.Rows(0)("Course_Amt").ToString
        End If

        txtamt.Focus()

        If Not Session("imagename").ToString = "" Then
            Dim img As New Image
            img.ImageUrl = "STU_" + Session("MACHINE_NAME").ToString() + Session("imagename").ToString()
            img.Width = Unit.Pixel(120)
            img.Height = Unit.Pixel(100)
            Panel1.Controls.Add(img)
        End If

        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "addEventToControls(); ", True)
    End Sub
    ''' <summary>
    ''' Fills a row's price from the course itself, for courses whose schedule_flag is N. It always
    ''' uses Total_amt and ignores chkNoVAT. A Currency_id of "0" leaves the currency selection and
    ''' Hid_Curr as they were.
    ''' </summary>
    Protected Sub Load_Amt_1(ByVal sender As Object, ByVal e As EventArgs)
        Dim drpSender As DropDownList = CType(sender, DropDownList)
        Dim gvRow As GridViewRow = CType(CType(sender, Control).NamingContainer, GridViewRow)
        Dim txtamt As TextBox = CType(gvRow.FindControl("txtAmt"), TextBox)
        Dim drpCurr As DropDownList = CType(gvRow.FindControl("ddlCurr"), DropDownList)
        Dim hid_amt As HiddenField = CType(gvRow.FindControl("Hid_CourseAmt"), HiddenField)
        Dim hid_vat As HiddenField = CType(gvRow.FindControl("Hid_Vat"), HiddenField)
        Dim txtcourseamt As TextBox = CType(gvRow.FindControl("txtCAmt"), TextBox)

        Dim hid_Cur As HiddenField = CType(gvRow.FindControl("Hid_Curr"), HiddenField)
        If Not drpSender.SelectedIndex = 0 Then
            ' The table returned for 0 is filtered in memory to the sender's course and to courses
            ' without schedules.
            Dim dt As DataTable = clsStudent.Get_Std_Course_Details(0)
            Dim dw1 As DataView = New DataView(dt)
            dw1.RowFilter = ("COURSE_MST_ID=" & CInt(drpSender.SelectedValue).ToString() + "and schedule_flag='N'")
            If dw1.Count > 0 Then
                Dim dt1 As DataTable = dw1.ToTable()
                txtamt.Text = dt1.Rows(0)("Total_amt").ToString
                If Not dt1.Rows(0)("Currency_id").ToString = "0" Then
                    drpCurr.SelectedValue = CInt(dt1.Rows(0)("Currency_id").ToString)
                    hid_Cur.Value = dt1.Rows(0)("Currency_id").ToString
                End If

                txtcourseamt.Text = dt1.Rows(0)("Course_Amt").ToString
                hid_amt.Value = dt1.Rows(0)("Course_Amt").ToString
                hid_vat.Value = dt1.Rows(0)("Vat").ToString
            End If

            txtamt.Focus()
        Else
            txtamt.Text = "---Select Date---"
            hid_Cur.Value = 0
        End If


        If Not Session("imagename").ToString = "" Then
            Dim img As New Image
            img.ImageUrl = "STU_" + Session("MACHINE_NAME").ToString() + Session("imagename").ToString()
            img.Width = Unit.Pixel(120)
            img.Height = Unit.Pixel(100)
            Panel1.Controls.Add(img)
        End If

        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "addEventToControls(); ", True)
    End Sub
End Class
