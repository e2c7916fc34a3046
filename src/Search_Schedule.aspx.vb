Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient

''' <summary>
''' Code-behind for the course schedule search page. It fills the school and course drop-downs, runs
''' the schedule search and caches the results in Session("CourseSearch") as a DataView. It keeps a
''' "sql~page~sortExpression~order" string in Session("RESULT_QUERY") so a later request carrying a
''' query parameter can rebuild the same results page. It also deletes checked schedules, subject to
''' the user's action rights.
''' </summary>
Public Class Search_Schedule
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the current result view. It is reassigned on each search and read back from
    ''' Session("CourseSearch") when paging or sorting.
    ''' </summary>
    Dim dataview As DataView
    Dim objCourse As clsCourse
    Dim objCommon As clsCommon
    Dim clsSchool As Cls_SYTANIX_School
#Region " Page Load"
    ''' <summary>
    ''' FormInitialization runs on every request, including postbacks, so the helper objects exist
    ''' before any event handler uses them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        FormInitialization()
        If Not IsPostBack Then
            ' Both sort keys start as empty strings, so later ViewState(...).ToString() calls in
            ' sortOrder, paging and sorting never meet a missing key.
            ViewState("sortOrder") = ""
            ViewState("Sort_expre") = ""
            subLoadCombos()
            ' A non-empty query parameter means the page is being restored to a previous search,
            ' using the string saved in Session("RESULT_QUERY").
            If (Request("query") <> "") Then

                If (Session("RESULT_QUERY") <> "") Then
                    If (Session("RESULT_QUERY") <> "") Then
                        ' Restores only when the stored string starts from the fixed SELECT that
                        ' get_query builds; any other content is ignored.
                        If Session("RESULT_QUERY").ToString().Contains("SELECT Course_schedule_Id,Course_Name,H_F_Day, sch.SCHOOL_NAME,CONVERT(VARCHAR,CONVERT(DATETIME,Start_Date,103),103) AS START_DATE ,CONVERT(VARCHAR,CONVERT(DATETIME,End_Date,103),103) AS END_DATE ,case when charindex('-',B.Hours)>0 then substring(B.Hours,0,CHARINDEX('-',B.Hours))else B.Hours end hour1 , case when charindex('-',B.Hours)>0 then substring(B.Hours,CHARINDEX('-',B.Hours)+1,LEN(B.Hours)-1)else B.Hours end hour2  ,B.Record_Modified_Count,Duration,sch.SCHOOL_LOC FROM COM_COURSE_MST_T A   inner join COM_COURSE_SCHEDULE_MST_T B  ON       B.Course_Mst_Id = A.Course_Mst_Id   AND B.Location_Mst_Id = A.Location_Mst_Id  left join COM_SYTANIX_SCHOOL_MST_T sch  ON   B.Sch_ID = sch.SCH_MST_ID   WHERE 1=1") Then
                            Dim dt As DataTable = New DataTable
                            Dim result_q As String = Session("RESULT_QUERY").ToString()
                            ' The saved string has four '~'-separated parts. For example "SELECT
                            ' ...~2~sortExpression~asc" gives q(0) as the SQL, q(1) = "2" as the
                            ' page, q(2) as the placeholder for "no sort column" and q(3) = "asc".
                            Dim q() As String = result_q.Split("~"c)
                            dt = Execute_qyery(q(0))
                            Session("RESULT_QUERY") = result_q
                            If (dt.Rows.Count > 0) Then
                                dataview = New DataView
                                dataview = dt.DefaultView
                                Session("CourseSearch") = dataview
                                Dim dr_pagenum As Integer = 0
                                Dim sort_exp As String = ""
                                Dim sort_order As String = ""
                                ' The literal placeholder names mean "not set". For the example
                                ' above, dr_pagenum becomes 2 and sort_exp stays "".
                                If (q(1).ToString() <> "pagenumber") Then
                                    dr_pagenum = CInt(q(1))
                                End If
                                If (q(2).ToString() <> "sortExpression") Then
                                    sort_exp = q(2)
                                End If
                                If (q(3) <> "SortOrder") Then
                                    sort_order = q(3)
                                End If
                                ViewState("Sort_expre") = sort_exp
                                ViewState("sortOrder") = sort_order
                                ' Search binds the grid from the view just stored in Session,
                                ' applying the restored sort when sort_exp is non-empty.
                                Search(sort_exp, sort_order)
                                ' The paging handler is called directly with the restored page
                                ' index. It also rewrites Session("RESULT_QUERY") with the current
                                ' ViewState sort values before rebinding.
                                Dim objgvCourse As New System.Web.UI.WebControls.GridViewPageEventArgs(dr_pagenum)
                                Call gvCourse_PageIndexChanging(gvCourse, objgvCourse)
                                gvCourse.PageIndex = dr_pagenum
                            Else
                                gvCourse.DataSource = Nothing
                                gvCourse.DataBind()
                            End If
                        End If
                    End If
                End If


            End If
            ' SetActions runs only on the first load here. Postback handlers that rebind the grid
            ' call it themselves.
            Me.Page.Form.DefaultFocus = ddlCourse.ClientID
            SetActions()
        End If
    End Sub
#End Region

#Region " Form Initialization"
    ''' <summary>
    ''' Creates the data-access helpers used by the search, delete and drop-down code on this page.
    ''' </summary>
    Private Sub FormInitialization()
        objCourse = New clsCourse
        objCommon = New clsCommon
        clsSchool = New Cls_SYTANIX_School
    End Sub
#End Region

#Region " Load School"
    ''' <summary>
    ''' Fills the school drop-down with only the schools listed in Session("SCHOOL"), then loads the
    ''' course list for the chosen school.
    ''' </summary>
    Private Sub subLoadCombos()
        Dim dt_school As DataTable
        Dim dtSchool As DataTable
        dt_school = clsSchool.Search_School("", 0)
        If dt_school.Rows.Count > 0 Then
            Dim dv1 As New DataView(dt_school)
            ' Session("SCHOOL") is an underscore-separated id list. For example "3_7" becomes
            ' "3,7", so the filter reads "SCH_MST_ID in(3,7)".
            Dim str_school = Session("SCHOOL").ToString().Replace("_", ",")
            dv1.RowFilter = "SCH_MST_ID in(" & str_school & ")"
            dtSchool = dv1.ToTable
            fncFillDropDownListWithDt(ddlschool, dtSchool, "SCHOOL_LOC", "SCH_MST_ID", "")

            ' Index 0 is treated as "no selection" everywhere on this page, so the first real
            ' school is preselected when one exists.
            If ddlschool.Items.Count > 1 Then
                ddlschool.SelectedValue = ddlschool.Items(1).Value
            End If
            ' Calls the change handler directly so the course drop-down is filled for the
            ' preselected school on first load.
            ddlschool_SelectedIndexChanged(Nothing, Nothing)
        End If
    End Sub
#End Region

#Region " Search"
    ''' <summary>
    ''' Runs a new search from the filter controls, stores the restorable query and resets the grid
    ''' to page 0.
    ''' </summary>
    Private Sub btnCouSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCouSearch.Click
        ' Binds the grid straight from a fresh search. The rest of the handler runs the same
        ' search again, caches it in Session and rebinds through Search.
        Call SearchSchedules("", "")
        Dim intCourseMstId As Integer
        Dim dtblSearchResults As DataTable = New DataTable
        Dim strlogs As String = ""
        intCourseMstId = 0
        Dim intcityID As Integer = 0
        If (ddlCourse.SelectedIndex > 0) Then
            intCourseMstId = CInt(ddlCourse.SelectedValue)
        End If
        If ddlschool.SelectedIndex > 0 Then
            intcityID = CInt(ddlschool.SelectedValue)
        End If
        ' Index 0 of either drop-down passes 0, which the filters below treat as "no filter" for
        ' that field.
        dtblSearchResults = objCourse.getCourseSchSearch(txtFrDate.Text, txtToDate.Text, txtCity.Text, strlogs, intCourseMstId, intcityID)
        ' Saved with placeholder page and sort parts. Paging and sorting later replace those parts
        ' in place.
        Session("RESULT_QUERY") = get_query()
        If dtblSearchResults.Rows.Count > 0 Then
            dataview = New DataView
            dataview = dtblSearchResults.DefaultView
            Session("CourseSearch") = dataview
            Search("", "")
            gvCourse.PageIndex = 0
        Else
            gvCourse.DataSource = Nothing
            gvCourse.DataBind()

        End If
        SetActions()
    End Sub
#Region "Code to Sort Gridview Columns"

    ''' <summary>
    ''' The getter flips the stored direction on every read. A stored "desc" returns "asc", and
    ''' anything else, including "", returns "desc". Each read therefore changes ViewState.
    ''' </summary>
    Public Property sortOrder() As String
        Get
            If ViewState("sortOrder").ToString() = "desc" Then
                ViewState("sortOrder") = "asc"
            Else
                ViewState("sortOrder") = "desc"
            End If
            Return ViewState("sortOrder").ToString()
        End Get
        Set(ByVal value As String)
            ViewState("sortOrder") = value
        End Set
    End Property
#End Region

#End Region

#Region " Grid Selected Index Changed"
    Protected Sub gvCourse_SelectedIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSelectEventArgs) Handles gvCourse.SelectedIndexChanging
    End Sub

#Region "Event For Sorting gridview"
    ''' <summary>
    ''' Records the clicked column, flips the direction through the sortOrder getter and updates the
    ''' page and sort parts of the saved query.
    ''' </summary>
    Protected Sub gvCourse_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles gvCourse.Sorting
        ViewState("Sort_expre") = e.SortExpression.ToString()
        ' Read exactly once, because each read of sortOrder toggles the stored value. After this
        ' line ViewState("sortOrder") equals newSortOrder.
        Dim newSortOrder As String = sortOrder
        '-------------------------code for sorting in grid
        If Session("RESULT_QUERY") IsNot Nothing AndAlso Session("RESULT_QUERY").ToString() <> "" Then
            Dim CityCourseQuery As String = Session("RESULT_QUERY").ToString()
            Dim arr() As String = CityCourseQuery.Split("~"c)

            ' Only strings already in the four-part format are rewritten, and the saved page part
            ' arr(1) is kept as it was.
            If arr.Length > 1 Then
                If ViewState("Sort_expre").ToString() = "" Then
                    If ViewState("sortOrder").ToString() = "desc" Then
                        CityCourseQuery = arr(0) & "~" & arr(1) & "~" & "sortExpression" & "~" & "desc"
                    Else
                        CityCourseQuery = arr(0) & "~" & arr(1) & "~" & "sortExpression" & "~" & "asc"
                    End If

                Else
                    If ViewState("sortOrder").ToString() = "desc" Then
                        CityCourseQuery = arr(0) & "~" & arr(1) & "~" & ViewState("Sort_expre").ToString() & "~" & "desc"
                    Else
                        CityCourseQuery = arr(0) & "~" & arr(1) & "~" & ViewState("Sort_expre").ToString() & "~" & "asc"
                    End If
                End If

                ' The rewritten string keeps the SQL and page and holds the new column and
                ' direction. For example "SELECT ...~1~Course_Name~desc".
                Session("RESULT_QUERY") = CityCourseQuery

            End If
        End If
        ' Re-queries the database rather than sorting the cached Session view, and applies the new
        ' column and direction to the bound view.
        Call SearchSchedules(e.SortExpression, newSortOrder)
    End Sub
#End Region

#End Region

#Region " SET Actions"
    ''' <summary>
    ''' Hides the insert, reset and delete buttons, then shows them again only for actions granted
    ''' to the user's role on the course schedule screen.
    ''' </summary>
    Private Sub SetActions()
        btnNew.Visible = False
        btn_delete.Visible = False

        btnReset.Visible = False

        Dim sdrActionRights As SqlDataReader = Nothing

        sdrActionRights = objCommon.GetUserActionRights(ModComm.ScreenId.CourseSchedule, CStr(Session("UserRoleId")))

        ' A role with no rights on this screen is redirected to the home page. The reader is
        ' closed first.
        If Not sdrActionRights.HasRows Then
            sdrActionRights.Close()
            Response.Redirect("HomePG.aspx")
        Else
            While sdrActionRights.Read
                If sdrActionRights.Item("Action_Id") = CALRIVEX.ModComm.Action.ActionInsert Then
                    btnReset.Visible = True
                    btnNew.Visible = True

                End If
                If (sdrActionRights.Item("Action_Id") = CALRIVEX.ModComm.Action.ActionDelete) Then

                    ' The delete button also needs rows in the grid, so this must run after the
                    ' grid has been bound.
                    If gvCourse.Rows.Count > 0 Then
                        btn_delete.Visible = True
                    End If

                End If

            End While
            sdrActionRights.Close()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Queries the schedules from the current filter controls and binds the grid directly, without
    ''' updating Session("CourseSearch").
    ''' </summary>
    Public Sub SearchSchedules(ByVal sortExp As String, ByVal sortDir As String)
        Dim CouschView As DataView
        Dim intCourseMstId As Integer = 0
        Dim intLocId As Integer = 0
        If (ddlCourse.SelectedIndex > 0) Then
            intCourseMstId = CInt(ddlCourse.SelectedValue)
        End If
        Dim intSchId As Integer = 0
        If ddlschool.SelectedIndex > 0 Then
            intSchId = CInt(ddlschool.SelectedValue)
        End If
        Dim logs As String = ""
        ' The same filter values and zero-for-none rule as btnCouSearch_Click.
        Dim CouSchdt As DataTable = objCourse.getCourseSchSearch(txtFrDate.Text, txtToDate.Text, txtCity.Text, logs, intCourseMstId, intSchId)


        If CouSchdt.Rows.Count > 0 Then
            btn_delete.Visible = True
        Else
            btn_delete.Visible = False
        End If
        CouschView = New DataView
        CouschView = CouSchdt.DefaultView
        ' An empty sort expression leaves the view in the row order the query returned.
        If sortExp <> String.Empty Then
            CouschView.Sort = String.Format("{0} {1}", sortExp, sortDir)
        End If
        gvCourse.DataSource = CouschView
        gvCourse.DataBind()

        ' SetActions first hides btn_delete, so the visibility set above is replaced by the
        ' rights-and-rows check.
        SetActions()

    End Sub

#Region "  Button Events"
    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Response.Redirect("Course_schedule.aspx", False)
    End Sub
    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click
        Response.Redirect("Search_schedule.aspx", False)
    End Sub
#End Region


    ''' <summary>
    ''' Builds the schedule SELECT from the filter controls and appends the
    ''' "~pagenumber~sortExpression~SortOrder" placeholders that paging and sorting later replace.
    ''' </summary>
    Public Function get_query() As String

        Dim query As String = "SELECT Course_schedule_Id,Course_Name,H_F_Day, sch.SCHOOL_NAME,CONVERT(VARCHAR,CONVERT(DATETIME,Start_Date,103),103) AS START_DATE ,CONVERT(VARCHAR,CONVERT(DATETIME,End_Date,103),103) AS END_DATE ,case when charindex('-',B.Hours)>0 then substring(B.Hours,0,CHARINDEX('-',B.Hours))else B.Hours end hour1 , case when charindex('-',B.Hours)>0 then substring(B.Hours,CHARINDEX('-',B.Hours)+1,LEN(B.Hours)-1)else B.Hours end hour2  ,B.Record_Modified_Count,Duration,sch.SCHOOL_LOC FROM COM_COURSE_MST_T A   inner join COM_COURSE_SCHEDULE_MST_T B  ON       B.Course_Mst_Id = A.Course_Mst_Id   AND B.Location_Mst_Id = A.Location_Mst_Id  left join COM_SYTANIX_SCHOOL_MST_T sch  ON   B.Sch_ID = sch.SCH_MST_ID   WHERE 1=1  "

        If (ddlschool.SelectedIndex > 0) Then
            ' The "WHERE 1=1" base lets each optional filter be appended uniformly with " AND
            ' ...".
            query = query & " AND B.Sch_ID =" & ddlschool.SelectedValue
        End If
        If ddlCourse.SelectedIndex > 0 Then
            query = query & " AND B.Course_Mst_ID= " & ddlCourse.SelectedValue.ToString()
        End If

        If (txtFrDate.Text <> "") Then
            ' The dates are compared as DATETIME using SQL Server style 103, the day/month/year
            ' format. Single quotes in the text are doubled.
            query = query & " AND CONVERT(DATETIME,B.START_DATE,103) = CONVERT(DATETIME,'" & txtFrDate.Text.Replace("'", "''") & "',103) "
        End If

        If (txtToDate.Text <> "") Then
            query = query & " AND CONVERT(DATETIME,B.END_DATE,103) = CONVERT(DATETIME,'" & txtToDate.Text.Replace("'", "''") & "',103) "
        End If

        If Not txtCity.Text = "" Then
            query = query & " AND Venue_City ='" & txtCity.Text.Replace("'", "''") & "'"

        End If

        ' The default order used when no grid sort is applied.
        query = query & " order by A.Course_Name, B.Start_Date"

        ' The base query must stay free of '~', because the string is later split on that
        ' character.
        query = query & "~pagenumber~sortExpression~SortOrder"

        Return query
    End Function
    ''' <summary>
    ''' Rebinds the grid from the cached Session view, optionally sorted. With no cached view the
    ''' grid is bound to nothing.
    ''' </summary>
    Protected Sub Search(ByVal sortExp As String, ByVal sortDir As String)

        If Not IsNothing(Session("CourseSearch")) Then

            dataview = New DataView
            ' The DataView in Session is used directly, so the Sort set below also stays on the
            ' cached view for later requests.
            dataview = CType(Session("CourseSearch"), DataView)

            If sortExp <> String.Empty Then
                dataview.Sort = String.Format("{0} {1}", sortExp, sortDir)
            End If

            gvCourse.DataSource = dataview
            gvCourse.DataBind()
        Else
            gvCourse.DataSource = Nothing
            gvCourse.DataBind()
        End If
    End Sub
    ''' <summary>
    ''' Changes the page, records the new index in the saved query together with the current
    ''' ViewState sort, and rebinds from the cached view.
    ''' </summary>
    Private Sub gvCourse_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gvCourse.PageIndexChanging
        gvCourse.PageIndex = e.NewPageIndex
        If Session("RESULT_QUERY") IsNot Nothing AndAlso Session("RESULT_QUERY").ToString() <> "" Then
            Dim existingQuery As String = Session("RESULT_QUERY").ToString()
            Dim arr() As String = existingQuery.Split("~"c)

            If arr.Length > 1 Then

                ' An empty sort column is saved as the "sortExpression" placeholder, so a later
                ' restore reads it as "no sort".
                If ViewState("Sort_expre").ToString() = "" Then

                    existingQuery = arr(0) & "~" & e.NewPageIndex.ToString() & "~sortExpression~" & ViewState("sortOrder").ToString()

                Else

                    existingQuery = arr(0) & "~" & e.NewPageIndex.ToString() & "~" & ViewState("Sort_expre").ToString() & "~" & ViewState("sortOrder").ToString()

                End If
                Session("RESULT_QUERY") = existingQuery
            End If
        End If
        ' Uses the stored direction without toggling it, because ViewState is read directly and
        ' not through the sortOrder getter.
        Call Search(ViewState("Sort_expre").ToString(), ViewState("sortOrder").ToString())
    End Sub

    Private Sub advancesearch_Click(sender As Object, e As EventArgs) Handles advancesearch.Click

    End Sub

    ''' <summary>
    ''' Checks the delete right again, then deletes each checked row's schedule. The reported
    ''' message depends on the outcome of the last matching row.
    ''' </summary>
    Private Sub btnHidDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHidDelete.Click
        Dim result As Integer = 0
        Dim canDelete As Boolean = False
        ' The rights are read from the database again instead of relying on btn_delete being
        ' visible.
        Dim sdrDeleteRights As SqlDataReader = objCommon.GetUserActionRights(ModComm.ScreenId.CourseSchedule, CStr(Session("UserRoleId")))
        While sdrDeleteRights.Read
            If sdrDeleteRights.Item("Action_Id") = CALRIVEX.ModComm.Action.ActionDelete Then
                canDelete = True
            End If
        End While
        sdrDeleteRights.Close()
        If Not canDelete Then
            Exit Sub
        End If
        ' The loop walks only the rows on the current grid page, so checked rows on other pages
        ' are not seen.
        For g As Integer = 0 To gvCourse.Rows.Count - 1
            Dim chk As CheckBox = DirectCast(gvCourse.Rows(g).FindControl("cust_grid_check"), CheckBox)
            If chk.Checked = True Then
                ' DataKeys(g) gives the schedule id key of row g.
                Dim scheduleid As Integer = CInt(gvCourse.DataKeys(g).Value)
                Dim output As Integer = objCourse.DeleteSchedule(scheduleid, CInt(Session("LocationId")))
                If output > 0 Then
                    result = 1
                End If
                ' A later row can overwrite an earlier result. For example, outputs 1 and then -2
                ' end with result = -2.
                If output = -2 Then
                    result = -2

                End If

            End If
        Next
        ' The refresh uses the sortOrder getter, so the stored direction flips before the grid is
        ' rebound.
        Call SearchSchedules(ViewState("Sort_expre").ToString(), sortOrder)
        ' result stays 0 when no row was checked or when no delete returned a positive value or
        ' -2.
        If result = 0 Then
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl=pref_id + 'txtCity';ShowMsgBox('Select Course Schedule');", True)
        Else
            If result = -2 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('can not be deleted ,this schedule is in used.','Search_Schedule.aspx');", True)
            Else
                If result = 1 Then
                    ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Deleted Successfully','Search_Schedule.aspx');", True)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reloads the course drop-down for the chosen school. When index 0 is chosen, the course list
    ''' is left unchanged.
    ''' </summary>
    Private Sub ddlschool_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlschool.SelectedIndexChanged
        If ddlschool.SelectedIndex > 0 Then
            Dim dt As DataTable = objCourse.get_all_dt(0, 0, CInt(ddlschool.SelectedValue))
            If Not IsNothing(dt) Then
                Dim dv As New DataView(dt)
                ' Only courses with Schedule_flag 'Y' are offered.
                dv.RowFilter = "Schedule_flag ='Y'"
                Dim dttable As DataTable = dv.ToTable()

                fncFillDropDownListWithDt(ddlCourse, dttable, "Course_Name", "Course_Mst_Id", "")
            End If
        End If
    End Sub


End Class
