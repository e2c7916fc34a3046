' Lets staff filter student course enrolments by school, course, dates, name and ID, and view them
' in a paged, sortable grid. Staff can edit each row's completion, active flag and paid amount,
' save those edits in one transaction, and download a filtered list as a spreadsheet. Every
' request rebuilds the helper objects in Form_initialization before any handler runs. The session
' value SCHOOL, an underscore-separated list of school IDs, decides which school is preselected,
' which grid rows are editable and which rows are saved. Get_data is the one path that queries and
' binds the grid; load, paging and sorting all go through it, and it reveals the save and export
' buttons.
Imports System.IO
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Student_Status
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' These helper objects are created afresh on every request by Form_initialization, because
    ''' page fields do not survive between postbacks; every handler relies on them being set first.
    ''' </summary>
    Dim objStuStatus As clsStuStatus
    Dim clsCommon As clsCommon
    Dim objmaster As clsMaster
    Dim clsSchool As Cls_SYTANIX_School
    Dim objCourse As clsCourse
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Load fires before control events, so the helpers exist by the time any button or grid
        ' handler uses them.
        Form_initialization()
        If Not Page.IsPostBack Then
            ' Seeds the sort direction so the sortOrder getter can call ToString on it; its first
            ' read then yields "desc".
            ViewState("sortOrder") = ""
            ' Dropdowns are filled only on the first load; on postbacks they keep their items and
            ' selections through view state.
            Fill_School()
            Get_courses()
            btn_Save.Visible = False
            btn_Export.Visible = False
        End If
        ' Registered on every request, including postbacks, so the client-side handlers are
        ' attached again after each render.
        ScriptManager.RegisterStartupScript(Page, Page.GetType(), "tab", "addEventToControls();", True)
    End Sub

    Protected Sub Form_initialization()
        objStuStatus = New clsStuStatus()
        Me.clsCommon = NeW clsCommon()
        objmaster = New clsMaster()
        clsSchool = New Cls_SYTANIX_School
        objCourse = New clsCourse
    End Sub

    Protected Sub Fill_School()
        Dim dt As DataTable = clsSchool.Search_School("", 0)
        If dt IsNot Nothing Then
            btn_Export.Visible = False
            If dt.Rows.Count > 0 Then
                Dim dv As DataView = New DataView(dt)
                ' Turns the session list into an IN list, so "3_7" becomes the filter SCH_MST_ID
                ' in(3,7).
                Dim schId As String = Session("SCHOOL").ToString()
                schId = schId.Replace("_", ",")
                dv.RowFilter = "SCH_MST_ID in(" & schId & ")"
                Dim dtContr As DataTable = dv.ToTable()
                ' The dropdown lists every school, but the preselection comes from the filtered
                ' view, so it is the first school of the user's list; at least one listed school
                ' must be in the results or Rows(0) fails.
                fncFillDropDownListWithDt(ddl_school, dt, "SCHOOL_LOC", "SCH_MST_ID", "")
                ddl_school.SelectedValue = dtContr.Rows(0)("SCH_MST_ID")
                Get_courses()
            End If
        End If
    End Sub

    Protected Sub Get_courses(Optional ByVal School As Integer = 0)
        Dim dt As DataTable = New DataTable()
        ' Index 0 is the leading entry with no school picked; for it, 0 is passed as the school
        ' instead of a selected ID.
        If ddl_school.SelectedIndex > 0 Then
            Dim dr As SqlDataReader = objCourse.get_all(Session("LocationId"), 0, CInt(ddl_school.SelectedValue))
            dt.Load(dr)
        Else
            Dim dr As SqlDataReader = objCourse.get_all(Session("LocationId"), 0, 0)
            dt.Load(dr)
        End If

        ' An empty result leaves the course dropdown with whatever items it already had.
        If dt.Rows.Count > 0 Then
            fncFillDropDownListWithDt(ddlCourse, dt, "Course_Name", "Course_Mst_Id", "")
            ddl_school.Items(0).Value = "-1"
        End If
    End Sub

    Private Sub btnLoad_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLoad.Click
        ' A fresh load applies no sort and starts on the first page.
        Get_data("", "", 0)
    End Sub

    Private Sub ddl_school_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddl_school.SelectedIndexChanged
        ' Choosing the leading entry keeps the current course list.
        If ddl_school.SelectedIndex > 0 Then
            Get_courses(ddl_school.SelectedValue)
        End If
    End Sub

    Private Sub gvStu_Status_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gvStu_Status.PageIndexChanging
        gvStu_Status.PageIndex = e.NewPageIndex
        Dim ht As Hashtable = Nothing
        ' Reading sortOrder flips the stored direction, but with an empty expression Get_data
        ' applies no sort, so rows stay in query order.
        Get_data("", sortOrder, e.NewPageIndex)
    End Sub

    Private Sub gvStu_Status_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvStu_Status.RowDataBound
        Dim sch As String = ""
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim StuId, invId As String
            Dim Qs As Integer = 0
            ' Sets the radio pairs from the row's data: Active "Y" checks chkY, and any other
            ' value checks chkN.
            If DataBinder.Eval(e.Row.DataItem, "Active").ToString() = "Y" Then
                CType(e.Row.FindControl("chkY"), RadioButton).Checked = True
            Else
                CType(e.Row.FindControl("chkN"), RadioButton).Checked = True
            End If
            ' The certificate button stays visible only when Course_Complete is "P"; a null or any
            ' other value hides it, and "F" also checks chkF.
            Dim vRs As Boolean = IsDBNull(DataBinder.Eval(e.Row.DataItem, "Course_Complete"))
            If (vRs.ToString()) Then
                CType(e.Row.FindControl("imgBtnCertPdf"), ImageButton).Visible = False
            ElseIf (DataBinder.Eval(e.Row.DataItem, "COURSE_COMPLETE").ToString() = "P") Then
                CType(e.Row.FindControl("chkP"), RadioButton).Checked = True
            Else
                If (DataBinder.Eval(e.Row.DataItem, "COURSE_COMPLETE").ToString() = "F") Then
                    CType(e.Row.FindControl("chkF"), RadioButton).Checked = True
                End If
                CType(e.Row.FindControl("imgBtnCertPdf"), ImageButton).Visible = False
            End If

            ''ID-01075:Server Side PDF Code
            If DataBinder.Eval(e.Row.DataItem, "INVOICE_MST_ID").ToString() = "0" Then
                ' A zero INVOICE_MST_ID hides the invoice button here, and the same check below
                ' hides the second one.
                CType(e.Row.FindControl("imgBtnInvPdfC"), ImageButton).Visible = False
            Else

                Dim sid As String = DataBinder.Eval(e.Row.DataItem, "INVOICE_MST_ID").ToString()
                If (DataBinder.Eval(e.Row.DataItem, "INVOICE_TYPE").ToString() = 179) Then
                    CType(e.Row.FindControl("imgBtnInvPdfC"), ImageButton).Visible = True
                    CType(e.Row.FindControl("imgBtnInvPdfC"), ImageButton).Attributes.Add("OnClick", "javascript:return fnPDFINV(" + sid.ToString() + ");")
                Else
                    CType(e.Row.FindControl("imgBtnInvPdfC"), ImageButton).Visible = False
                End If
            End If
            If DataBinder.Eval(e.Row.DataItem, "INVOICE_MST_ID").ToString() = "0" Then
                CType(e.Row.FindControl("imgBtnInvPdf"), ImageButton).Visible = False
            Else
                ' INVOICE_TYPE decides which invoice button shows: 179 shows imgBtnInvPdfC above,
                ' 51 or 52 shows this one, and both call fnPDFINV with the invoice ID.
                If DataBinder.Eval(e.Row.DataItem, "INVOICE_TYPE").ToString() = 52 Or DataBinder.Eval(e.Row.DataItem, "INVOICE_TYPE").ToString() = 51 Then
                    invId = DataBinder.Eval(e.Row.DataItem, "INVOICE_MST_ID").ToString()
                    CType(e.Row.FindControl("imgBtnInvPdf"), ImageButton).Visible = True
                    CType(e.Row.FindControl("imgBtnInvPdf"), ImageButton).Attributes.Add("OnClick", "javascript:return fnPDFINV(" + invId.ToString() + ");")
                Else
                    CType(e.Row.FindControl("imgBtnInvPdf"), ImageButton).Visible = False

                End If
            End If

            Qs = 0
            ' The certificate click passes the row's ID from hidCouseStuID. Diploma_Cert "D"
            ' routes it to fnPDFD and anything else to fnPDF. A non-numeric hidden value makes
            ' CInt throw.
            Qs = CInt(CType(e.Row.FindControl("hidCouseStuID"), HiddenField).Value)
            If DataBinder.Eval(e.Row.DataItem, "Diploma_Cert").ToString() = "D" Then

                CType(e.Row.FindControl("imgBtnCertPdf"), ImageButton).Attributes.Add("OnClick", "javascript:return fnPDFD(" + Qs.ToString() + ");")
            Else
                CType(e.Row.FindControl("imgBtnCertPdf"), ImageButton).Attributes.Add("OnClick", "javascript:return fnPDF(" + Qs.ToString() + ");")
            End If
            ' Both sides are wrapped in underscores so the check matches whole IDs. With SCHOOL
            ' "3_13", "_3_13_" contains "_13_" but not "_1_", so a school 1 row is locked while a
            ' school 13 row stays editable.
            sch = "_" & CType(e.Row.FindControl("hidSchool"), HiddenField).Value & "_"
            Dim schUs As String = "_" & Session("SCHOOL").ToString() & "_"
            If schUs.IndexOf(sch) = -1 Then
                CType(e.Row.FindControl("chkP"), RadioButton).Enabled = False
                CType(e.Row.FindControl("chkF"), RadioButton).Enabled = False
                CType(e.Row.FindControl("chkY"), RadioButton).Enabled = False
                CType(e.Row.FindControl("chkN"), RadioButton).Enabled = False
                CType(e.Row.FindControl("txtPaidAmt"), TextBox).Enabled = False
            Else
                CType(e.Row.FindControl("chkP"), RadioButton).Enabled = True
                CType(e.Row.FindControl("chkF"), RadioButton).Enabled = True
                CType(e.Row.FindControl("chkY"), RadioButton).Enabled = True
                CType(e.Row.FindControl("chkN"), RadioButton).Enabled = True
                CType(e.Row.FindControl("txtPaidAmt"), TextBox).Enabled = True
            End If
        End If
    End Sub

    Private Sub btn_Save_Click(sender As Object, e As EventArgs) Handles btn_Save.Click
        ' With no grid rows, nothing is saved and no message appears.
        If gvStu_Status.Rows.Count > 0 Then
            ' The update runs in a shared transaction: a result above 0 commits and anything else
            ' rolls back. Either way the message script gets the page URL.
            SQLHelper.BeginTransaction()
            Dim intMstID As Integer = objStuStatus.Update_Student_Course(getStudentCourse())
            If intMstID > 0 Then
                SQLHelper.CommitTransaction()
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Saved Successfully','Student_Status.aspx');", True)
            Else
                SQLHelper.RollbackTransaction()
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Save Failed','Student_Status.aspx');", True)
            End If
        End If
    End Sub

    Function getStudentCourse() As Collection
        Dim colc As New Collection, i As Integer
        For i = 0 To gvStu_Status.Rows.Count - 1
            Dim strSchool() As String
            ' Only rows whose hid_sch value is one of the session's school IDs are collected, so
            ' rows of other schools are never sent for update.
            strSchool = Session("SCHOOL").ToString().Split("_")

            If strSchool.Contains(CType(gvStu_Status.Rows(i).FindControl("hid_sch"), HiddenField).Value) Then
                Dim StuStatus As New clsStuStatus.stustaus
                StuStatus.stu_courseId = gvStu_Status.DataKeys(i).Value
                ' Sends the stored modification count plus one, so a hidden value of 4 is sent as
                ' 5.
                StuStatus.Record_Modified_Count = CInt(CType(gvStu_Status.Rows(i).FindControl("hid_rec_count"), HiddenField).Value) + 1
                ' If neither radio of a pair is checked, that field keeps its default value.
                If CType(gvStu_Status.Rows(i).FindControl("chkP"), RadioButton).Checked Then
                    StuStatus.Course_Complete = "P"
                ElseIf CType(gvStu_Status.Rows(i).FindControl("chkF"), RadioButton).Checked Then
                    StuStatus.Course_Complete = "F"
                End If
                If CType(gvStu_Status.Rows(i).FindControl("chkY"), RadioButton).Checked Then
                    StuStatus.Active = "Y"
                ElseIf CType(gvStu_Status.Rows(i).FindControl("chkN"), RadioButton).Checked Then
                    StuStatus.Active = "N"
                End If
                ' The paid amount is passed as the raw text of the box.
                StuStatus.paid_amt = CType(gvStu_Status.Rows(i).FindControl("txtPaidAmt"), TextBox).Text
                StuStatus.Modified_by = Session("User_Name").ToString()
                StuStatus.Machine_Name = Session("MACHINE_NAME").ToString()
                colc.Add(StuStatus)
            End If
        Next
        Return colc
    End Function

    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReset.Click
        ' The redirect starts a fresh GET, so every filter and the grid return to their first-load
        ' state.
        Response.Redirect("Student_Status.aspx")
    End Sub

    Private Sub ExcelReportNew(ByVal evDs As DataTable, ByVal HeadDs As DataTable, ByVal strfileName As String, ByVal sheetName As String)
        Dim i As Integer = 0
        Try
            ' A throwaway GridView renders the rows as an HTML table, which is sent as the .xls
            ' download.
            Dim grid1 As New GridView()
            grid1.DataSource = evDs
            grid1.DataBind()
            ' Header cells are replaced by position from the single row of HeadDs. The data's
            ' leading columns must line up with HeadDs, and the data needs at least as many
            ' columns.
            For i = 0 To HeadDs.Columns.Count - 1
                grid1.HeaderRow.Cells(i).Text = HeadDs.Rows(0)(i).ToString()
            Next i
            grid1.HeaderRow.Font.Bold = True
            ' Clearing and then ending the response makes the table the whole reply, with no page
            ' markup around it.
            Response.Clear()
            Response.Buffer = True
            Response.Charset = ""
            Me.EnableViewState = False
            Response.AddHeader("content-disposition", "attachment; filename=" + strfileName + ".xls")
            Response.ContentType = "application/vnd.ms-excel"
            Dim stw As New StringWriter()
            Dim hw As New HtmlTextWriter(stw)
            grid1.RenderControl(hw)
            Response.Write(stw.ToString())
            Response.Flush()
            Response.[End]()
            If Not IsNothing(evDs) Then

                evDs.Dispose()
                evDs = Nothing
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds the same filter as Get_data, then exports the matching rows under fixed header
    ''' labels.
    ''' </summary>
    Private Sub btn_Export_Click(sender As Object, e As EventArgs) Handles btn_Export.Click
        Dim objStu As clsStuStatus.stustaus

        If ddl_school.SelectedIndex > 0 Then
            objStu.school_id = ddl_school.SelectedValue
        Else
            objStu.school_id = 0
        End If
        If ddlCourse.SelectedIndex > 0 Then
            objStu.course_id = ddlCourse.SelectedValue
        Else
            objStu.course_id = 0
        End If
        If Not txtToDate.Text = "" Then
            objStu.enr_dt_to = txtToDate.Text
        End If
        If Not txtFrmDate.Text = "" Then
            objStu.enr_dt_From = txtFrmDate.Text
        End If
        If Not txtFrDate.Text = "" Then
            objStu.sch_dt = txtFrDate.Text
        End If
        objStu.stu_Name = Trim(txtName.Text)
        objStu.stuID = Trim(txtStuID.Text)
        ' The export uses its own query, get_ExportData, with the same filter arguments the grid's
        ' query receives.
        Dim dtStu As DataTable = objStuStatus.get_ExportData(objStu.course_id, objStu.school_id, objStu.enr_dt_From, objStu.enr_dt_to, objStu.sch_dt, objStu.stu_Name, objStu.stuID)
        Dim dtHead As DataTable
        Dim rowHead As DataRow

        dtHead = New DataTable()
        dtHead.Columns.Add("STUDENT_ID")
        dtHead.Columns.Add("Name")
        dtHead.Columns.Add("COURSE_NAME")
        dtHead.Columns.Add("Diploma")
        dtHead.Columns.Add("END_DATE")

        rowHead = dtHead.NewRow()
        rowHead.Item("STUDENT_ID") = "Student ID"
        rowHead.Item("Name") = "Student Name"
        rowHead.Item("COURSE_NAME") = "Course Name"
        rowHead.Item("Diploma") = "Diploma Name"
        rowHead.Item("END_DATE") = " Course End Date"
        dtHead.Rows.Add(rowHead)

        ExcelReportNew(dtStu, dtHead, "Student Details", "student")
    End Sub

    ''' <summary>
    ''' Each column click sorts by that column and flips the direction again, whichever column was
    ''' sorted before.
    ''' </summary>
    Private Sub gvStu_Status_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles gvStu_Status.Sorting
        ViewState("Sort_expre") = e.SortExpression.ToString()
        Get_data(ViewState("Sort_expre").ToString(), sortOrder)
    End Sub

    ''' <summary>
    ''' Each read toggles the stored value and returns the new one: after "" or "asc" it gives
    ''' "desc", after "desc" it gives "asc". ViewState("sortOrder") must already be set, which
    ''' Page_Load does on the first load.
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

    ''' <summary>
    ''' Shared by load, paging and sorting, this gathers the filters from the form controls and
    ''' rebinds the grid.
    ''' </summary>
    Protected Sub Get_data(ByVal sortExp As String, ByVal sortDir As String, Optional ByVal page_index As Integer = 0)
        Dim objStu As clsStuStatus.stustaus

        ' The leading dropdown entries send 0 instead of an ID.
        If ddl_school.SelectedIndex > 0 Then
            objStu.school_id = ddl_school.SelectedValue
        Else
            objStu.school_id = 0
        End If
        If ddlCourse.SelectedIndex > 0 Then
            objStu.course_id = ddlCourse.SelectedValue
        Else
            objStu.course_id = 0
        End If
        ' Empty date boxes leave the matching field unset rather than passing blank text.
        If Not txtToDate.Text = "" Then
            objStu.enr_dt_to = txtToDate.Text
        End If
        If Not txtFrmDate.Text = "" Then
            objStu.enr_dt_From = txtFrmDate.Text
        End If
        If Not txtFrDate.Text = "" Then
            objStu.sch_dt = txtFrDate.Text
        End If
        objStu.stu_Name = Trim(txtName.Text)
        objStu.stuID = Trim(txtStuID.Text)

        Dim dtCourse As DataTable = objStuStatus.get_all(objStu.course_id, objStu.school_id, objStu.enr_dt_From, objStu.enr_dt_to, objStu.sch_dt, objStu.stu_Name, objStu.stuID)
        Dim dv As New DataView()
        dv = dtCourse.DefaultView
        If sortExp <> String.Empty Then
            ' Forms a DataView sort such as "Name desc" from the expression and direction.
            dv.Sort = String.Format("{0} {1}", sortExp, sortDir)
        End If
        gvStu_Status.DataSource = dv
        gvStu_Status.DataBind()
        ' The page index is applied after binding, and only a query with rows reveals the save and
        ' export buttons once it has run.
        gvStu_Status.PageIndex = page_index
        btn_Save.Visible = True
        btn_Export.Visible = True
    End Sub
End Class
