Imports System.Data
Imports System.Data.SqlClient

Partial Class Course_schedule
    Inherits System.Web.UI.Page
    'Variables
    Dim objCourse As clsCourse
    ''' <summary>
    ''' Created fresh in FormInitialization on each request. subLoadCombos uses it to fetch every
    ''' school, then filters that list in memory to the schools listed in the user's session.
    ''' </summary>
    Dim clsSchool As Cls_SYTANIX_School

    ''' <summary>
    ''' Assigned in FormInitialization, then replaced with a new instance inside SetActions before
    ''' SetActions reads rights from it.
    ''' </summary>
    Dim objCommon As clsCommon
    ''' <summary>
    ''' Starts at 0 on every request because ASP.NET builds a new page object each time. SetActions
    ''' sets it to 1 when an insert-rights row is read, and that decides whether the New button can
    ''' appear.
    ''' </summary>
    Dim access As Integer = 0
    
    ''''''' PAGE LOAD EVENT''''''''

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on every request, postbacks included. Control event handlers fire after Load, so
        ' the helper objects already exist when those handlers run.
        FormInitialization()

        ' First visit only: set defaults, fill the drop-downs and, when the query string carries
        ' SchId, load that schedule into the form.
        If Not IsPostBack Then

            rdoVatY.Checked = True
            ' The string "0" marks a new schedule. SetActions and btnReset_Click compare against
            ' this exact text, and btnHidDelete_Click skips deleting when it converts to 0.
            ViewState("Sch_Id") = "0"
            ' Holds comma-joined ids of saved grid lines removed with btn_del_level.
            ' getStudentCourse turns each id into a DELETE entry on submit, and starting empty
            ' means the split yields no ids.
            ViewState("Delete_level") = ""
            ' The lists must be filled before LoadData, because LoadData selects values that must
            ' already be items in these drop-downs.
            subLoadCombos()
            ' Request looks up the key across query string, form, cookies and server variables. A
            ' missing key gives Nothing, which VB compares equal to an empty string, so such a
            ' visit stays a new schedule.
            If Request("SchId") <> "" Then
                ViewState("Sch_Id") = Request("SchId")
                LoadData()
            Else
            End If

            ' Only affects the first render. Postbacks keep whatever focus the browser has.
            Page.Form.DefaultFocus = ddlCourse.ClientID
            ' These lines run after LoadData, so on the first request both grid buttons end hidden
            ' even when a course was selected. Later course changes in
            ' ddlCourse_SelectedIndexChanged show them.
            btnAdd.Visible = False
            btn_del_level.Visible = False

        End If
        ' Button visibility is recomputed from role rights on every request. It runs after
        ' ViewState("Sch_Id") is set because update rights only count for a saved schedule.
        SetActions()
        ' Registered on every request, including partial postbacks, so client handlers are
        ' attached again after re-rendering. The drop-down handlers reuse the same key "tab".
        ScriptManager.RegisterStartupScript(Page, Page.GetType(), "tab", "addEventToControls();", True)
    End Sub


    ''' <summary>
    ''' Fresh helper instances per request; nothing in them is carried between postbacks.
    ''' </summary>
    Private Sub FormInitialization()
        objCourse = New clsCourse
        clsSchool = New Cls_SYTANIX_School
        objCommon = New clsCommon

    End Sub

    ''' <summary>
    ''' Starts with Submit, New and Reset hidden and turns them on from the rights rows for this
    ''' screen and role. Insert rights show Submit and Reset; update rights on a saved schedule also
    ''' show them. New needs both rights, and the insert row must be read first.
    ''' </summary>
    Private Sub SetActions()
        btnSubmit.Visible = False
        btnNew.Visible = False
        btnReset.Visible = False
        objCommon = New clsCommon
        Dim dtr As SqlDataReader
        ' Session("UserRoleId") chooses the role, and the reader gives rows carrying Action_Id
        ' values for this screen.
        dtr = objCommon.GetUserActionRights(ModComm.ScreenId.CourseSchedule, Session("UserRoleId"))
        While dtr.Read
            If dtr.Item("Action_Id") = Action.ActionInsert Then
                btnSubmit.Visible = True
                btnReset.Visible = True
                access = 1
            End If
            ' Update rights are honoured only when Sch_Id is not "0", so a brand-new form never
            ' gets them.
            If dtr.Item("Action_Id") = Action.ActionUpdate And ViewState("Sch_Id").ToString <> "0" Then
                btnSubmit.Visible = True
                btnReset.Visible = True
                ' access can only be 1 here if an insert row came earlier in this same loop.
                ' Example: rows read as insert then update show New; read as update then insert,
                ' New stays hidden.
                If access = 1 Then
                    btnNew.Visible = True
                End If

            End If
        End While
        dtr.Close()
    End Sub

   ''''''' LOADING ALL COMBOS''''''''

    Private Sub subLoadCombos()
        Dim dtr_Empty_Combo As SqlClient.SqlDataReader
        dtr_Empty_Combo = objCourse.get_all(0, 0, 0)
        dtr_Empty_Combo.Close()

        Dim dtr As SqlClient.SqlDataReader
        dtr = clsCompany.getCountry

        If dtr.HasRows Then
            ModComm.fncFillDropDownList(ddlCountry, dtr, "Country_Name", "Country_Id")
            dtr.Close()
        End If
        Dim dta As DataTable
        ' An empty name and 0 are passed, and the result is then narrowed below to the schools
        ' this user may see.
        dta = clsSchool.Search_School("", 0)
        If dta.Rows.Count > 0 Then
            Dim dv As DataView = New DataView(dta)
            Dim str = Session("SCHOOL").ToString
            ' Session("SCHOOL") holds ids joined by underscores. For example "3_7_12" becomes
            ' "3,7,12" for the IN list of the filter below.
            str = str.Replace("_", ",")

            ' This is DataView RowFilter syntax, not SQL. The ids must be numeric literals for the
            ' IN list to parse, and an empty session value leaves "in()" in the filter.
            dv.RowFilter = "SCH_MST_ID in(" & str & ")"
            Dim dt As DataTable
            dt = dv.ToTable()

            ModComm.fncFillDropDownListWithDt(ddl_sch, dt, "SCHOOL_LOC", "SCH_MST_ID", "")

            ' With more than one item, index 1 (the first entry after index 0) is preselected. The
            ' school handler treats index 0 as no selection.
            If ddl_sch.Items.Count > 1 Then
                ddl_sch.SelectedValue = ddl_sch.Items(1).Value
            End If
            ' Called directly to fill the course list and venue fields for the preselected school.
            ' The handler never reads sender or e, so Nothing is acceptable.
            ddl_sch_SelectedIndexChanged(Nothing, Nothing)
        End If
        Dim dt_cur As New DataTable()
        dt_cur = objCourse.getCurrency
        ModComm.fncFillDropDownListWithDt(ddlCurr, dt_cur, "CURRENCY_SYMBOL", "CURRENCY_ID", "")

    End Sub
    ''''''''' LOADING DATA AND SELECTING DROP DOWN ON MODIFY''''''''

    Private Sub LoadData()

        ' Kept in a hidden field so the id survives postbacks, where GetScheduleCol reads it back.
        hidScheduleId.Value = Request("SchId")

        Dim dtr As SqlClient.SqlDataReader
        ' Looks the schedule up by id within the session's location.
        dtr = objCourse.get_Schedule(hidScheduleId.Value, Session("LocationId"), 0, "", "", "")

        Try
        While dtr.Read
            ' The school is selected first, and its handler run, so ddlCourse holds that school's
            ' courses before Course_Mst_ID is chosen. Reversing the order would select from the
            ' wrong list or fail.
            If Not IsDBNull(dtr.Item("SCH_ID")) Then ddl_sch.SelectedValue = dtr.Item("SCH_ID")
            ' The handler also fills city, contact, address, state and country from the school's
            ' first course. The following lines then overwrite them with this schedule's own
            ' values where those are not null.
            ddl_sch_SelectedIndexChanged(Nothing, Nothing)
            If Not IsDBNull(dtr.Item("Course_Name")) Then ddlCourse.SelectedValue = dtr.Item("Course_Mst_ID")
            If Not IsDBNull(dtr.Item("Start_Date")) Then txtFrDate.Text = dtr.Item("Start_Date")
            If Not IsDBNull(dtr.Item("End_Date")) Then txtToDate.Text = dtr.Item("End_Date")
            If Not IsDBNull(dtr.Item("Duration")) Then txtDuration.Text = dtr.Item("Duration")
            If Not IsDBNull(dtr.Item("Venue_Name")) Then txtVenue.Text = dtr.Item("Venue_Name")
            If Not IsDBNull(dtr.Item("Venue_Address")) Then txtAddress.Text = dtr.Item("Venue_Address")
            If Not IsDBNull(dtr.Item("HOURS")) Then txtHours.Text = dtr.Item("HOURS")
            If Not IsDBNull(dtr.Item("Venue_City_Name")) Then txtCity.Text = dtr.Item("Venue_City_Name")
            If Not IsDBNull(dtr.Item("Venue_State")) Then txtState.Text = dtr.Item("Venue_State")
            If Not IsDBNull(dtr.Item("Venue_Country")) Then ddlCountry.SelectedValue = dtr.Item("Venue_Country")
            If Not IsDBNull(dtr.Item("contact_person")) Then txtContact.Text = dtr.Item("contact_person")
            If Not IsDBNull(dtr.Item("VAT_VALUE")) Then txtVat.Text = dtr.Item("VAT_VALUE")
            If Not IsDBNull(dtr.Item("AMOUNT")) Then txtAmt.Text = dtr.Item("AMOUNT")
            If Not IsDBNull(dtr.Item("Currency_id")) Then ddlCurr.SelectedValue = dtr.Item("Currency_id")

            ' Any VAT_FLAG other than "Y" selects the No option.
            If dtr.Item("VAT_FLAG") = "Y" Then
                rdoVatY.Checked = True
            Else
                rdoVatN.Checked = True
            End If
            ' The stored modification count is kept for GetScheduleCol, which passes it back as
            ' rec_mod_count.
            hidRMC.Value = dtr.Item("Record_Modified_Count")
        End While
        Finally
        ' Inside Finally, so the reader is closed even if one of the SelectedValue assignments
        ' above throws.
        dtr.Close()
        End Try
        ' Runs once after the header is loaded, filling the schedule-lines grid for the chosen
        ' course and school.
        ddlCourse_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Copies the header controls and session values into one schedule object. VAT Yes/No becomes
    ''' "Y" or "N", and school, country and currency come from the drop-downs.
    ''' </summary>
    Private Function GetScheduleCol() As clsCourse.Course_Sch_class
        Dim objTC As New clsCourse.Course_Sch_class
        ' Val gives 0 for empty or non-numeric text, so a new schedule leaves schedule_id at its
        ' default.
        If Val(hidScheduleId.Value) <> 0 Then objTC.schedule_id = hidScheduleId.Value
        objTC.course_id = ddlCourse.SelectedValue.ToString
        objTC.loc_id = Session("LocationId")
        objTC.start_date = txtFrDate.Text
        objTC.end_date = txtToDate.Text
        objTC.venue_name = txtVenue.Text
        objTC.venue_address = txtAddress.Text
        objTC.duration = txtDuration.Text
        objTC.venue_city = txtCity.Text
        objTC.venue_state = txtState.Text
        objTC.Hours = txtHours.Text
        objTC.venue_country = ddlCountry.SelectedValue.ToString
        objTC.contact_person = txtContact.Text
        ' ToString on a missing session value throws, so User_Name must be set before submitting.
        objTC.enter_by = Session("User_Name").ToString
        objTC.modify_by = Session("User_Name").ToString
        objTC.rec_mod_count = hidRMC.Value
        objTC.machine_name = getMachineName()
        ' CDbl throws for empty or non-numeric amount and VAT text, so both boxes must hold
        ' numbers.
        objTC.amt = CDbl(txtAmt.Text)
        objTC.vat_value = CDbl(txtVat.Text)
        objTC.Currency = ddlCurr.SelectedValue
        If rdoVatY.Checked = True Then
            objTC.vat_flag = "Y"
        Else
            objTC.vat_flag = "N"
        End If
        ' The school id must be numeric text. CInt throws on an empty selection value.
        objTC.sch_id = CInt(ddl_sch.SelectedValue)
        Return objTC
    End Function
    ''' <summary>
    ''' Returns the machine name stored in the session; Nothing if the key is absent.
    ''' </summary>
    Public Function getMachineName() As String
        Return Session("MACHINE_NAME")
    End Function
    '''''''' SAVING DATA IN DATABASE'''''''' 
    '        ''''''''' While Selecting MODIFY''''''''


    Protected Sub btnSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSubmit.Click


        Dim ret As Integer = 0
        ' Sends the grid lines built by getStudentCourse. A result above 0 means success and -2
        ' has its own message; any other value shows the failure text. Every message then returns
        ' to a fresh Course_Schedule.aspx.
        ret = objCourse.InsertSchedule(getStudentCourse())
        If ret > 0 Then
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Saved Successfully','Course_Schedule.aspx');", True)
        ElseIf ret = -2 Then
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('can not be deleted ,this schedule is in used.','Course_Schedule.aspx');", True)
        Else
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Save Failed','Course_Schedule.aspx');", True)

        End If

    End Sub

    ''' <summary>
    ''' Empties the header text boxes and moves the course and country lists back to their first
    ''' item.
    ''' </summary>
    Private Sub ClearForm()
        ddlCourse.SelectedIndex = 0
        txtFrDate.Text = ""
        txtToDate.Text = ""
        txtDuration.Text = ""
        txtVenue.Text = ""
        txtAddress.Text = ""
        txtContact.Text = ""
        txtCity.Text = ""
        txtState.Text = ""
        txtHours.Text = ""
        ddlCountry.SelectedIndex = 0
        txtContact.Text = ""
    End Sub

    Protected Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' Reloads the page from scratch, by id when editing. This discards unsaved grid edits and
        ' the pending Delete_level ids held in ViewState.
        If ViewState("Sch_Id").ToString <> "0" Then
            Response.Redirect("Course_Schedule.aspx?SchId=" + ViewState("Sch_Id").ToString)
        Else
            Response.Redirect("Course_Schedule.aspx")
        End If

    End Sub
    ''''''COMING BACK FROM SEARCHRESULT''''''''''
    Protected Sub searchResult_Click(sender As Object, e As EventArgs) Handles searchResult.Click
        If Session("RESULT_QUERY") <> "" Then
            ' Only a stored query containing this exact text leads to Search_Schedule.aspx. Any
            ' other stored text is treated like no result.
            If Session("RESULT_QUERY").ToString.Contains("SELECT Course_schedule_Id,Course_Name,H_F_Day, sch.SCHOOL_NAME,CONVERT(VARCHAR,CONVERT(DATETIME,Start_Date,103),103) AS START_DATE ,CONVERT(VARCHAR,CONVERT(DATETIME,End_Date,103),103) AS END_DATE ,case when charindex('-',B.Hours)>0 then substring(B.Hours,0,CHARINDEX('-',B.Hours))else B.Hours end hour1 , case when charindex('-',B.Hours)>0 then substring(B.Hours,CHARINDEX('-',B.Hours)+1,LEN(B.Hours)-1)else B.Hours end hour2  ,B.Record_Modified_Count,Duration,sch.SCHOOL_LOC FROM COM_COURSE_MST_T A   inner join COM_COURSE_SCHEDULE_MST_T B  ON       B.Course_Mst_Id = A.Course_Mst_Id   AND B.Location_Mst_Id = A.Location_Mst_Id  left join COM_SYTANIX_SCHOOL_MST_T sch  ON   B.Sch_ID = sch.SCH_MST_ID   WHERE 1=1") Then
                Response.Redirect("Search_Schedule.aspx?query=y")
            Else
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('No record found','Course_schedule.aspx');", True)
            End If
        Else
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('No record found','Course_schedule.aspx');", True)
        End If

    End Sub

    '''''''COMING BACK FROM DELETION''''''''''

    Private Sub btnHidDelete_Click(sender As Object, e As EventArgs) Handles btnHidDelete.Click
        ' Only acts on a loaded schedule; for a new one CInt("0") gives 0 and nothing happens.
        If CInt(ViewState("Sch_Id")) <> 0 Then
            Dim ret As Integer = 0
            ' Deletes by schedule id within the session location. Results of 0 or other negative
            ' values show no message.
            ret = objCourse.DeleteSchedule(ViewState("Sch_Id"), Session("LocationId"))
            If ret > 0 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Deleted Successfully','Course_Schedule.aspx');", True)
            ElseIf ret = -1 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Deletion Failed','Course_Schedule.aspx');", True)
            ElseIf ret = -2 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('can not be deleted ,this schedule is in used.','Course_Schedule.aspx');", True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Dropping the SchId query string makes the page start over as a new schedule.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        Response.Redirect("Course_Schedule.aspx")
    End Sub

    ''' <summary>
    ''' Index 0 means no school, so nothing loads. Otherwise the school's courses are filtered to
    ''' Schedule_flag 'Y', and the first remaining course supplies default venue fields.
    ''' </summary>
    Private Sub ddl_sch_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddl_sch.SelectedIndexChanged
        ' '' Loading Course according to Location
        If ddl_sch.SelectedIndex > 0 Then
            Dim dt As DataTable = objCourse.get_all_dt(0, 0, ddl_sch.SelectedValue)
            If Not IsNothing(dt) Then
                Dim dv As DataView = New DataView(dt)
                ' Only courses flagged 'Y' for scheduling end up in ddlCourse.
                dv.RowFilter = "Schedule_flag ='Y'"
                Dim dt_1 As DataTable
                dt_1 = dv.ToTable()

                ModComm.fncFillDropDownListWithDt(ddlCourse, dt_1, "Course_Name", "Course_Mst_Id", "")

                '' For Venue detail taking to change Primary key(As Not to made it in Master table) and to avoid Alteration.
                If dt_1.Rows.Count > 0 Then
                    ' Venue defaults come from the first flagged course. When editing, LoadData
                    ' replaces them right after with the schedule's own values.
                    txtCity.Text = dt_1.Rows(0)("CITY").ToString
                    txtContact.Text = dt_1.Rows(0)("Contact").ToString
                    txtAddress.Text = dt_1.Rows(0)("venue").ToString
                    txtState.Text = dt_1.Rows(0)("STATE").ToString
                    ' The course row's COUNTRY_ID must be one of the countries loaded into
                    ' ddlCountry by subLoadCombos.
                    ddlCountry.SelectedValue = dt_1.Rows(0)("COUNTRY_ID").ToString
                End If
            End If
        End If
        ' Registered again because this handler can run in its own postback.
        ScriptManager.RegisterStartupScript(Page, Page.GetType(), "tab", "addEventToControls();", True)
    End Sub
    ''''''WHILE SELECTING COURSE NAME

    Private Sub ddlCourse_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlCourse.SelectedIndexChanged
        ' Index 0 leaves the grid and its buttons as they were.
        If ddlCourse.SelectedIndex > 0 Then

            ' The first four filters are left empty, so the result depends only on the chosen
            ' course and school.
            Dim dt As DataTable = objCourse.getCourseSchSearch1("", "", "", "", ddlCourse.SelectedValue, ddl_sch.SelectedValue)


            ' no_of_row 1 guarantees at least one line. An empty result gives a single blank row
            ' ready for typing.
            fill_course_grid(dt, 1)
            btnAdd.Visible = True
            btn_del_level.Visible = True
        End If

        ScriptManager.RegisterStartupScript(Page, Page.GetType(), "tab", "addEventToControls();", True)

    End Sub


    ''''''SAVING FOR MULTIPLE COURSE '''''''''


    Public Function getStudentCourse() As Collection
        ' Turns grid rows into schedule objects tagged INSERT, UPDATE or DELETE. It then appends a
        ' bare DELETE for every saved id collected by btn_del_level, and the whole collection goes
        ' to InsertSchedule.
        Dim dt_Course As New Collection
        For i = 0 To grvStudentCourse.Rows.Count - 1
            ''' INSERTING DATA INTO OBJECT FOR MULTIPLE COURSE''''''

            If CType(grvStudentCourse.Rows(i).FindControl("txtFrDate"), TextBox).Text <> "" And CType(grvStudentCourse.Rows(i).FindControl("txtToDate"), TextBox).Text <> "" Then

                Dim dt As New clsCourse.Course_Sch_class

                ' DataKeys carries Course_Schedule_Id, where 0 marks a line never saved.
                dt.schedule_id = grvStudentCourse.DataKeys(i).Value

                dt.course_id = ddlCourse.SelectedValue.ToString
                dt.loc_id = Session("LocationId")
                dt.sch_id = ddl_sch.SelectedValue.ToString
                dt.start_date = CType(grvStudentCourse.Rows(i).FindControl("txtFrDate"), TextBox).Text
                dt.end_date = CType(grvStudentCourse.Rows(i).FindControl("txtToDate"), TextBox).Text
                Dim strdur As String = ""
                Dim HF As String = ""
                ' Full day ("F") is used whenever the half-day radio is not checked.
                If CType(grvStudentCourse.Rows(i).FindControl("rdHalf"), RadioButton).Checked = True Then
                    HF = "H"
                Else
                    HF = "F"
                End If

                ' With no unit radio checked, strdur stays empty and the duration is only the
                ' number plus a trailing space.
                If CType(grvStudentCourse.Rows(i).FindControl("rdDay"), RadioButton).Checked = True Then
                    strdur = "Day/s"
                ElseIf CType(grvStudentCourse.Rows(i).FindControl("rdWeek"), RadioButton).Checked = True Then
                    strdur = "Week/s"
                ElseIf CType(grvStudentCourse.Rows(i).FindControl("rdMonth"), RadioButton).Checked = True Then
                    strdur = "Month/s"
                End If

                ' Example: " 3 " trims to "3" and, with weeks chosen, becomes "3 Week/s".
                ' RowDataBound later cuts this back at "Week/s".
                dt.duration = CType(grvStudentCourse.Rows(i).FindControl("txtDuration"), TextBox).Text.Trim & " " & strdur
                ' Start and end hours are joined with a hyphen, so "9" and "17" give "9-17".
                dt.Hours = CType(grvStudentCourse.Rows(i).FindControl("txtHours"), TextBox).Text & "-" & CType(grvStudentCourse.Rows(i).FindControl("txtHourEnd"), TextBox).Text
                dt.H_F = HF
                ' Id 0 gives INSERT; a saved row left unchecked gives UPDATE; a saved row checked
                ' for delete gives DELETE.
                If dt.schedule_id = 0 Then
                    dt.row_status = "INSERT"
                ElseIf dt.schedule_id <> 0 And Not CType(grvStudentCourse.Rows(i).FindControl("chkDelete"), CheckBox).Checked Then
                    dt.row_status = "UPDATE"
                Else
                    dt.row_status = "DELETE"
                End If

                ' New rows start at 1; saved rows send the stored count plus one, so 4 becomes 5.
                If dt.schedule_id = 0 Then
                    dt.rec_mod_count = 1
                Else
                    ' CInt throws if the hidden count is empty or not a number.
                    dt.rec_mod_count = CInt(CType(grvStudentCourse.Rows(i).FindControl("hid_rec_count"), HiddenField).Value) + 1
                End If

                dt.enter_by = Session("User_Name").ToString
                dt.modify_by = Session("User_Name").ToString
                dt.machine_name = Session("MACHINE_NAME").ToString
                ' A never-saved row that is also checked for delete is dropped, since nothing in
                ' storage needs removing.
                If Not (dt.schedule_id = 0 And CType(grvStudentCourse.Rows(i).FindControl("chkDelete"), CheckBox).Checked) Then dt_Course.Add(dt)
            End If
        Next
        ''' SAVED LINES TAKEN OFF WITH THE DELETE BUTTON
        For Each id As String In ViewState("Delete_level").ToString.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            ' Each id from Delete_level becomes a DELETE carrying only id and location.
            ' RemoveEmptyEntries drops the empty piece before the leading comma in a value such as
            ' ",5,9".
            Dim dt As New clsCourse.Course_Sch_class
            ' CInt throws if any piece of Delete_level is not numeric.
            dt.schedule_id = CInt(id)
            dt.loc_id = Session("LocationId")
            dt.row_status = "DELETE"
            dt_Course.Add(dt)
        Next



        Return dt_Course

    End Function

    ''''''RETRIVING DATA IN GRID IN FRONT TO USER
    Protected Sub fill_course_grid(ByVal dt As DataTable, no_of_row As Integer)

        ' Binds the grid from dt, padding with blank new lines (id 0, full day) up to no_of_row.
        ' Example: two saved rows with no_of_row 1 give two rows, while Nothing or zero rows give
        ' one blank row.
        Dim dt_New As DataTable = New DataTable()
        If IsNothing(dt) Then
            dt_New.Columns.Add("Course_Schedule_Id")
            dt_New.Columns.Add("Course_Name")
            dt_New.Columns.Add("START_DATE")
            dt_New.Columns.Add("END_DATE")
            dt_New.Columns.Add("hour1")
            dt_New.Columns.Add("hour2")
            dt_New.Columns.Add("Record_Modified_Count")
            dt_New.Columns.Add("Duration")
            dt_New.Columns.Add("H_F_DAY")
            dt_New.Columns.Add()
            For i = 1 To no_of_row
                Dim dr As DataRow = dt_New.NewRow()
                dr.Item("Course_Schedule_Id") = 0
                dr.Item("Course_Name") = ""
                dr.Item("START_DATE") = ""
                dr.Item("END_DATE") = ""
                dr.Item("hour1") = ""
                dr.Item("hour2") = ""
                dr.Item("Record_Modified_Count") = 0
                dr.Item("Duration") = ""
                dr.Item("H_F_DAY") = "F"

                dt_New.Rows.Add(dr)

            Next
            ' Binding here raises RowDataBound for each row, which sets the radios from H_F_DAY
            ' and Duration.
            grvStudentCourse.DataSource = dt_New
            grvStudentCourse.DataBind()
        Else
            If dt.Rows.Count <= 0 Then
                dt_New.Columns.Add("Course_Schedule_Id")
                dt_New.Columns.Add("Course_Name")
                dt_New.Columns.Add("START_DATE")
                dt_New.Columns.Add("END_DATE")
                dt_New.Columns.Add("hour1")
                dt_New.Columns.Add("hour2")
                dt_New.Columns.Add("Record_Modified_Count")
                dt_New.Columns.Add("Duration")
                dt_New.Columns.Add("H_F_DAY")
                dt_New.Columns.Add()
                For i = 1 To no_of_row
                    Dim dr As DataRow = dt_New.NewRow()
                    dr.Item("Course_Schedule_Id") = 0
                    dr.Item("Course_Name") = ""
                    dr.Item("START_DATE") = ""
                    dr.Item("END_DATE") = ""
                    dr.Item("hour1") = ""
                    dr.Item("hour2") = ""
                    dr.Item("Record_Modified_Count") = 0
                    dr.Item("Duration") = ""
                    dr.Item("H_F_DAY") = "F"

                    dt_New.Rows.Add(dr)

                Next
                grvStudentCourse.DataSource = dt_New
                grvStudentCourse.DataBind()
            Else
                dt_New.Columns.Add("Course_Schedule_Id")
                dt_New.Columns.Add("Course_Name")
                dt_New.Columns.Add("START_DATE")
                dt_New.Columns.Add("END_DATE")
                dt_New.Columns.Add("hour1")
                dt_New.Columns.Add("hour2")
                dt_New.Columns.Add("Record_Modified_Count")
                dt_New.Columns.Add("Duration")
                dt_New.Columns.Add("H_F_DAY")
                If dt.Rows.Count > 0 Then
                    For i = 0 To dt.Rows.Count - 1
                        Dim dr As DataRow = dt_New.NewRow()
                        ' Columns added by name alone are String typed, so every value is copied
                        ' as text.
                        dr.Item("Course_Schedule_Id") = dt.Rows(i)("Course_schedule_Id").ToString
                        dr.Item("Course_Name") = dt.Rows(i)("Course_Name").ToString
                        dr.Item("START_DATE") = dt.Rows(i)("START_DATE").ToString
                        dr.Item("END_DATE") = dt.Rows(i)("END_DATE").ToString
                        dr.Item("hour1") = dt.Rows(i)("hour1").ToString
                        dr.Item("hour2") = dt.Rows(i)("hour2").ToString
                        dr.Item("Record_Modified_Count") = dt.Rows(i)("Record_Modified_Count").ToString
                        dr.Item("Duration") = dt.Rows(i)("Duration").ToString
                        dr.Item("H_F_DAY") = dt.Rows(i)("H_F_DAY").ToString

                        dt_New.Rows.Add(dr)
                    Next

                    ' Pads saved rows with blank lines. Example: one saved row and no_of_row 3
                    ' adds two blank rows.
                    If (dt_New.Rows.Count < no_of_row) Then
                        For i = 1 To no_of_row - dt_New.Rows.Count
                            Dim dr As DataRow = dt_New.NewRow()
                            dr.Item("Course_Schedule_Id") = 0
                            dr.Item("Course_Name") = ""
                            dr.Item("START_DATE") = ""
                            dr.Item("END_DATE") = ""
                            dr.Item("hour1") = ""
                            dr.Item("hour2") = ""
                            dr.Item("Record_Modified_Count") = 0
                            dr.Item("Duration") = ""
                            dr.Item("H_F_DAY") = "F"
                            dt_New.Rows.Add(dr)

                        Next
                    End If
                    grvStudentCourse.DataSource = dt_New
                    grvStudentCourse.DataBind()
                End If
            End If
        End If

    End Sub


    ''''''CHECKING RADIO ALSO DUE TO POSTBACK IN MULTIPLE LINE

    Private Sub grvStudentCourse_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles grvStudentCourse.RowDataBound
        ' Radio state and the number in txtDuration are set here on every bind, because grid
        ' rebuilds replace the row controls.
        If e.Row.RowType = DataControlRowType.DataRow Then

            If DataBinder.Eval(e.Row.DataItem, "H_F_DAY").ToString = "H" Then
                CType(e.Row.FindControl("rdHalf"), RadioButton).Checked = True
            Else
                CType(e.Row.FindControl("rdFull"), RadioButton).Checked = True
            End If
            Dim str As String = ""
            ' An empty Duration leaves the unit radios and txtDuration as the row template sets
            ' them.
            If Not IsDBNull(DataBinder.Eval(e.Row.DataItem, "Duration").ToString) And DataBinder.Eval(e.Row.DataItem, "Duration").ToString <> "" Then


                ' The unit is found case-insensitively, but the cut uses the exact text "Day/s".
                ' "3 Day/s" leaves "3 " in txtDuration; text with "day" but no "Day/s" makes
                ' IndexOf return -1 and Substring throw.
                If DataBinder.Eval(e.Row.DataItem, "Duration").ToString.ToLower.Contains("day") Then
                    CType(e.Row.FindControl("rdDay"), RadioButton).Checked = True
                    str = DataBinder.Eval(e.Row.DataItem, "Duration").ToString
                    str = str.Substring(0, str.IndexOf("Day/s"))
                ElseIf DataBinder.Eval(e.Row.DataItem, "Duration").ToString.ToLower.Contains("month") Then
                    CType(e.Row.FindControl("rdMonth"), RadioButton).Checked = True
                    str = DataBinder.Eval(e.Row.DataItem, "Duration").ToString
                    str = str.Substring(0, str.IndexOf("Month/s"))
                ElseIf DataBinder.Eval(e.Row.DataItem, "Duration").ToString.ToLower.Contains("week") Then
                    CType(e.Row.FindControl("rdWeek"), RadioButton).Checked = True
                    str = DataBinder.Eval(e.Row.DataItem, "Duration").ToString
                    str = str.Substring(0, str.IndexOf("Week/s"))
                End If
                CType(e.Row.FindControl("txtDuration"), TextBox).Text = str
            End If
        End If
    End Sub

    ''''''CODE FOR ADD BUTTON ON STUDENT COURSE GRID
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click

        ' Copies every row's typed values into a new table and appends one blank line. Rebinding
        ' from this table keeps unsaved input that a plain rebind would lose.
        Try
            Dim dt As New DataTable()


            dt.Columns.Add("Course_Schedule_Id")
            dt.Columns.Add("START_DATE")
            dt.Columns.Add("END_DATE")
            dt.Columns.Add("hour1")
            dt.Columns.Add("hour2")
            dt.Columns.Add("Record_Modified_Count")
            dt.Columns.Add("Duration")
            dt.Columns.Add("H_F_DAY")
            For Each row As GridViewRow In grvStudentCourse.Rows
                Dim dr As DataRow = dt.NewRow()
                ' Saved ids are carried through so later submits still produce UPDATE or DELETE
                ' for these rows.
                dr.Item("Course_Schedule_Id") = grvStudentCourse.DataKeys(row.RowIndex).Value
                dr.Item("START_DATE") = CType(row.FindControl("txtFrDate"), TextBox).Text
                dr.Item("END_DATE") = CType(row.FindControl("txtToDate"), TextBox).Text
                dr.Item("hour1") = CType(row.FindControl("txtHours"), TextBox).Text
                dr.Item("hour2") = CType(row.FindControl("txtHourEnd"), TextBox).Text
                dr.Item("Record_Modified_Count") = CType(row.FindControl("hid_rec_count"), HiddenField).Value
                If CType(row.FindControl("rdDay"), RadioButton).Checked = True Then
                    ' No space is inserted here, so "3" becomes "3Day/s". RowDataBound still cuts
                    ' at "Day/s" and shows "3".
                    dr.Item("Duration") = CType(row.FindControl("txtDuration"), TextBox).Text + "Day/s"
                ElseIf CType(row.FindControl("rdWeek"), RadioButton).Checked = True Then
                    dr.Item("Duration") = CType(row.FindControl("txtDuration"), TextBox).Text + "Week/s"
                ElseIf CType(row.FindControl("rdMonth"), RadioButton).Checked = True Then
                    dr.Item("Duration") = CType(row.FindControl("txtDuration"), TextBox).Text + "Month/s"
                End If
                If CType(row.FindControl("rdHalf"), RadioButton).Checked = True Then
                    dr.Item("H_F_DAY") = "H"
                Else
                    dr.Item("H_F_DAY") = "F"
                End If
                dt.Rows.Add(dr)
            Next
            ' The new line is unsaved (id 0, count 0) and full day by default.
            Dim dr1 As DataRow = dt.NewRow()
            dr1.Item("Course_Schedule_Id") = 0
            dr1.Item("START_DATE") = ""
            dr1.Item("END_DATE") = ""
            dr1.Item("hour1") = ""
            dr1.Item("hour2") = ""
            dr1.Item("Record_Modified_Count") = 0
            dr1.Item("Duration") = ""
            dr1.Item("H_F_DAY") = "F"

            dt.Rows.Add(dr1)
            grvStudentCourse.DataSource = dt
            grvStudentCourse.DataBind()
        Catch ex As Exception
            ' On any exception the grid is not rebound and a message is shown instead.
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBox('Unable to add a new line.');", True)
        End Try

    End Sub

    ''''''CODE FOR DELETE BUTTON ON STUDENT COURSE GRID

    Private Sub btn_del_level_Click(sender As Object, e As EventArgs) Handles btn_del_level.Click
        '''''' STORING  GRID DATA IF NOT CHECK ON USER LINE DELETION CHECKBOX
        Try
            ' Rebuilds the grid from unchecked rows only. Checked saved rows are remembered for
            ' deletion on submit, and checked unsaved rows are simply dropped.
            Dim dt As New DataTable()

            dt.Columns.Add("Course_Schedule_Id")
            dt.Columns.Add("START_DATE")
            dt.Columns.Add("END_DATE")
            dt.Columns.Add("hour1")
            dt.Columns.Add("hour2")
            dt.Columns.Add("Record_Modified_Count")
            dt.Columns.Add("Duration")
            dt.Columns.Add("H_F_DAY")

            For Each row As GridViewRow In grvStudentCourse.Rows
                If CType(row.FindControl("chkDelete"), CheckBox).Checked = False Then
                    Dim dr As DataRow = dt.NewRow()
                    dr.Item("Course_Schedule_Id") = grvStudentCourse.DataKeys(row.RowIndex).Value
                    dr.Item("START_DATE") = CType(row.FindControl("txtFrDate"), TextBox).Text
                    dr.Item("END_DATE") = CType(row.FindControl("txtToDate"), TextBox).Text
                    dr.Item("hour1") = CType(row.FindControl("txtHours"), TextBox).Text
                    dr.Item("hour2") = CType(row.FindControl("txtHourEnd"), TextBox).Text
                    dr.Item("Record_Modified_Count") = CType(row.FindControl("hid_rec_count"), HiddenField).Value

                    If CType(row.FindControl("rdDay"), RadioButton).Checked = True Then
                        dr.Item("Duration") = CType(row.FindControl("txtDuration"), TextBox).Text + "Day/s"
                    ElseIf CType(row.FindControl("rdWeek"), RadioButton).Checked = True Then
                        dr.Item("Duration") = CType(row.FindControl("txtDuration"), TextBox).Text + "Week/s"
                    ElseIf CType(row.FindControl("rdMonth"), RadioButton).Checked = True Then
                        dr.Item("Duration") = CType(row.FindControl("txtDuration"), TextBox).Text + "Month/s"
                    End If
                    If CType(row.FindControl("rdHalf"), RadioButton).Checked = True Then
                        dr.Item("H_F_DAY") = "H"
                    Else
                        dr.Item("H_F_DAY") = "F"
                    End If
                    dt.Rows.Add(dr)
                ElseIf grvStudentCourse.DataKeys(row.RowIndex).Value <> "0" Then
                    ViewState("Delete_level") = ViewState("Delete_level") + "," + grvStudentCourse.DataKeys(row.RowIndex).Value.ToString
                End If
            Next
            ' If every row was removed, the grid is rebuilt with one blank line so it never shows
            ' empty.
            If dt.Rows.Count > 0 Then
                grvStudentCourse.DataSource = dt
                grvStudentCourse.DataBind()
            Else
                fill_course_grid(dt, 1)
            End If

        Catch ex As Exception
            ' If the copy fails, ids already appended to Delete_level in this loop stay recorded.
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBox('Unable to remove the selected lines.');", True)
        End Try

        ''''''SHOWING USER LINE WHILE DELETION OF LINE.
        ''''' SCENARIO LIKE USER HAS SELECTED DELETE BUTTON 2 TIMES AND HAVE 1 LINE IN GRID THEN IN THAT CASE WE DISPLAY 1 LINE ONLY TO USER
    End Sub

End Class
