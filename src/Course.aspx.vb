Imports CALRIVEX.clsCourse
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
''' <summary>
''' Code-behind for the course maintenance screen: one form adds or edits a course, and a grid lists
''' the courses of the selected school with sorting and multi-row delete.
''' </summary>
Public Class Course : Inherits System.Web.UI.Page

    ''' <summary>
    ''' Created anew on every request by FORM_INITIALIZATION; it serves all course reads, inserts,
    ''' updates and deletes.
    ''' </summary>
    Dim objCourse As clsCourse
    ''' <summary>
    ''' Assigned only inside SetActions, where it supplies the user's action rights.
    ''' </summary>
    Dim objCommon As clsCommon
    Dim clsSchool As Cls_SYTANIX_School
    ''' <summary>
    ''' Set to 1 by SetActions when the insert right is found in new-course mode.
    ''' grid_code_link_Click calls SetActions a second time in the same request, so a value set by
    ''' Page_Load's call can still be 1 when the later call checks it for Btn_New.
    ''' </summary>
    Dim access As Integer = 0
    ''' <summary>
    ''' FORM_INITIALIZATION must run before anything else because the helper objects live in fields
    ''' of a page instance that is rebuilt on every request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here
        FORM_INITIALIZATION()
        If Not Page.IsPostBack Then
            Fill_Combo()
            Page.Form.DefaultFocus = txt_name.ClientID
            ' The modification count starts at "0" for a new course; add_parameter sends this
            ' value plus one.
            hid_rec_mo_count.Value = "0"
            ' A courseid of "0" means new-course mode; btn_submit_Click and SetActions both branch
            ' on it.
            Me.ViewState("courseid") = "0"
            Me.ViewState("sortOrder") = ""
            Call Get_courses("", "")
            ' A CID in the query string opens that course for editing. bind_course takes an
            ' Integer, so CID must be numeric text. The name box is locked in edit mode.
            If Not Request.QueryString("CID") = "" Then

                Me.ViewState("courseid") = Request.QueryString("CID")
                hidId.Value = Request.QueryString("CID")
                bind_course(hidId.Value)
                txt_name.Enabled = False
                txt_diploma.Focus()
            Else

                txt_name.Enabled = True
                txt_name.Focus()
            End If


        End If

        ' Runs on postbacks as well, so button visibility always follows the current courseid.
        SetActions()
       
    End Sub
   
    ''' <summary>
    ''' Fills the school list with only the schools in the session's SCHOOL value, preselects the
    ''' first real entry, then fills the currency list.
    ''' </summary>
    Protected Sub Fill_Combo()

        Dim dtSchool As DataTable
        dtSchool = clsSchool.Search_School("", 0)
        If dtSchool.Rows.Count > 0 Then

            Dim dv_Sch As New DataView(dtSchool)
            Dim strSch As String
            ' Turns the session list into an IN list, e.g. "3_7" becomes "3,7", giving the filter
            ' "SCH_MST_ID in(3,7)".
            strSch = Session("SCHOOL").ToString.Replace("_", ",")
            dv_Sch.RowFilter = "SCH_MST_ID in(" & strSch & ")"
            Dim dt_sch As DataTable = dv_Sch.ToTable

            fncFillDropDownListWithDt(ddl_Sch, dt_sch, "SCHOOL_LOC", "SCH_MST_ID", "")
            ' Index 0 is treated by Get_courses as "no school", so the entry at index 1 is chosen
            ' when there is one.
            If ddl_Sch.Items.Count > 1 Then
                ddl_Sch.SelectedValue = ddl_Sch.Items(1).Value
            End If
            ' Rebinds the grid now that a school is selected.
            Call Get_courses("", "")
        End If
        ' The currency list is filled even when no schools come back.
        Dim dtcurrency As DataTable = New DataTable()
        dtcurrency = objCourse.getCurrency()
        fncFillDropDownListWithDt(ddlCurr, dtcurrency, "CURRENCY_SYMBOL", "CURRENCY_ID", "")

    End Sub

    ''' <summary>
    ''' Inserts when courseid is "0" and updates otherwise. Both calls return a code: above 0 means
    ''' success, -2 a duplicate name, and anything else a failure. On success the client script
    ''' reloads Course.aspx.
    ''' </summary>
    Protected Sub btn_submit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_submit.Click
        If Me.ViewState("courseid").ToString = "0" Then
            Dim chk_ins As Integer = insert_course()
            If chk_ins > 0 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Saved Successfully','Course.aspx');", True)

            ElseIf chk_ins = -2 Then

                ' The error scripts set cntrl and call addEventToControls again so the form stays
                ' usable after the message.
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl=pref_id + 'btn_submit';ShowMsgBox('Duplicate Name Found');addEventToControls();", True)
            Else
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl=pref_id + 'btn_submit';ShowMsgBox('Data Save Failed');addEventToControls();", True)
            End If

        Else

            Dim chk_update As Integer = update_course()
            If chk_update > 0 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Saved Successfully','Course.aspx');", True)
            ElseIf chk_update = -2 Then

                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl=pref_id + 'btn_submit';ShowMsgBox('Duplicate Name Found');addEventToControls();", True)
            Else
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl=pref_id + 'btn_submit';ShowMsgBox('Data Save Failed');addEventToControls();", True)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Binds the grid to the courses of the selected school. The reader is loaded into a DataTable
    ''' so its DataView can be sorted in memory.
    ''' </summary>
    Protected Sub Get_courses(ByVal sortExp As String, ByVal sortDir As String)

        ' Stays 0 when no school beyond index 0 is selected.
        Dim schVal As Integer = 0
        If ddl_Sch.SelectedIndex > 0 Then
            schVal = ddl_Sch.SelectedValue
        End If
        Dim dtr As SqlDataReader
        dtr = objCourse.get_all(Session("LocationId"), 0, schVal)

        Dim dt_course As New DataTable
        dt_course.Load(dtr)
        Dim view As New DataView
        view = dt_course.DefaultView
        If Not sortExp = String.Empty Then
            ' For example, "Course_Name" with "asc" gives the sort "Course_Name asc". An empty
            ' expression keeps the order returned by get_all.
            view.Sort = String.Format("{0} {1}", sortExp, sortDir)
        End If
        grid_course.DataSource = view
        grid_course.DataBind()
    End Sub

    ''' <summary>
    ''' Fills the form from the first row returned for the course id. Finally closes the reader even
    ''' when a column lookup throws.
    ''' </summary>
    Protected Sub bind_course(ByVal id As Integer)
        Dim dtr_course As SqlDataReader
        dtr_course = objCourse.get_details(Session("LocationId"), id)
        Try
        If dtr_course.HasRows Then

            dtr_course.Read()
            ' Enables the school list first, then locks it again unless the session role text
            ' contains the Superuser value, so only those users can move a course to another
            ' school.
            ddl_Sch.Enabled = True
            If Not IsDBNull(dtr_course("sch_id")) Then
                ddl_Sch.SelectedValue = dtr_course("sch_id")
            End If
            If Not Session("UserRoleId").ToString.Contains(ModComm.UserRole.Superuser) Then
                ddl_Sch.Enabled = False
            End If
            ' A null or "0" currency leaves the currency list at its default. And evaluates both
            ' sides, and ToString on DBNull yields an empty string, so neither side throws.
            If Not IsDBNull(dtr_course("Currency")) And Not dtr_course("Currency").ToString().Equals("0") Then
                ddlCurr.SelectedValue = dtr_course("Currency")
            End If
            txt_name.Text = dtr_course("Course_Name").ToString
            txt_diploma.Text = dtr_course("Diploma").ToString
            ' Kept in a hidden field so that the update sends the stored count plus one.
            hid_rec_mo_count.Value = dtr_course("Record_Modified_Count").ToString
            txtAmt.Text = dtr_course("Amount").ToString
            txtVat.Text = dtr_course("VAT").ToString
            ' Any value other than "Y", including null, shows VAT as No.
            If dtr_course("Vat_flag").ToString = "Y" Then
                rdoVatN.Checked = False
                rdoVatY.Checked = True

            Else
                rdoVatY.Checked = False
                rdoVatN.Checked = True

            End If

            ' A null Diploma_Cert leaves both radio buttons as they were. Any value other than "D"
            ' selects certificate.
            If Not IsDBNull(dtr_course("Diploma_Cert")) Then
                If dtr_course("Diploma_Cert").ToString = "D" Then
                    rdDip.Checked = True
                    rdCer.Checked = False
                Else
                    rdDip.Checked = False
                    rdCer.Checked = True
                End If
            End If
            ' A null schedule flag is treated like "N".
            If Not IsDBNull(dtr_course("Schedule_flag")) Then
                If dtr_course("Schedule_flag").ToString = "Y" Then
                    rdScN.Checked = False
                    rdScY.Checked = True
                Else
                    rdScY.Checked = False
                    rdScN.Checked = True
                End If

            Else
                rdScY.Checked = False
                rdScN.Checked = True
            End If


        End If
        Finally
            dtr_course.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Discards unsaved input by reloading the page, and keeps the course open when one is being
    ''' edited.
    ''' </summary>
    Protected Sub btn_reset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_reset.Click
        If Not hidId.Value = "0" Then
            Response.Redirect("Course.aspx?CID=" & hidId.Value)
        Else
            Response.Redirect("Course.aspx")
        End If


    End Sub

    Protected Sub FORM_INITIALIZATION()
        objCourse = New clsCourse()
        clsSchool = New Cls_SYTANIX_School()
    End Sub

    ''' <summary>
    ''' Builds the record sent to both insert and update from the form and session. Empty amount and
    ''' VAT become 0, currency index 0 becomes 0 (which bind_course reads as unset), and the radio
    ''' buttons map to Y/N and D/C.
    ''' </summary>
    Protected Function add_parameter() As Couse_class
        Dim objCourse_Class As Couse_class
        objCourse_Class = New Couse_class
        objCourse_Class.course_id = Me.ViewState("courseid")
        objCourse_Class.name = txt_name.Text
        objCourse_Class.diploma = txt_diploma.Text
        ' For example, a stored count of "4" is sent as 5.
        objCourse_Class.record_modify_count = CInt(hid_rec_mo_count.Value) + 1
        objCourse_Class.enter_by = Session("User_Name").ToString
        objCourse_Class.modify_by = Session("User_Name").ToString
        objCourse_Class.loc_id = Session("LocationId")

        objCourse_Class.machine_Name = Session("MACHINE_NAME").ToString
        ' Requires a selected school item whose value is numeric text.
        objCourse_Class.sch_mst_id = CInt(ddl_Sch.SelectedItem.Value)
        If txtAmt.Text <> "" Then
            objCourse_Class.amt = txtAmt.Text
        Else
            objCourse_Class.amt = 0
        End If
        If ddlCurr.SelectedIndex > 0 Then
            objCourse_Class.Currency = CInt(ddlCurr.SelectedValue)
        Else
            objCourse_Class.Currency = 0
        End If
        If txtVat.Text <> "" Then
            objCourse_Class.vat_value = txtVat.Text
        Else
            objCourse_Class.vat_value = "0"
        End If
        If rdoVatY.Checked = True Then
            objCourse_Class.vat_flag = "Y"
        Else
            objCourse_Class.vat_flag = "N"
        End If
        If rdScY.Checked = True Then
            objCourse_Class.Schd_flag = "Y"
        Else
            objCourse_Class.Schd_flag = "N"
        End If
        If rdDip.Checked = True Then
            objCourse_Class.Dip_cer = "D"
        Else
            objCourse_Class.Dip_cer = "C"
        End If

        Return objCourse_Class
    End Function

    ''' <summary>
    ''' insert_course and update_course pass the insert and update codes straight back to
    ''' btn_submit_Click.
    ''' </summary>
    Protected Function insert_course() As Integer
        Dim ins_result As Integer = objCourse.insert(add_parameter())
        Return ins_result
    End Function

    Protected Function update_course() As Integer
        Dim upd_result As Integer = objCourse.update(add_parameter())
        Return upd_result
    End Function

    Protected Sub Clear_Values()
        txt_name.Text = ""
        txt_diploma.Text = ""
        txt_name.Enabled = True
    End Sub

    ''' <summary>
    ''' The link sits in a cell, so its Parent.Parent is the grid row. The row's data key gives the
    ''' course id, which switches the page to edit mode.
    ''' </summary>
    Protected Sub grid_code_link_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim row As GridViewRow = DirectCast(DirectCast(sender, Control).Parent.Parent, GridViewRow)
        Dim id As Integer = grid_course.DataKeys(row.RowIndex).Value
        hidId.Value = id
        Me.ViewState("courseid") = id

        bind_course(id)
        txt_name.Enabled = False
        txt_diploma.Focus()
        ' Called again because courseid changed after Page_Load's call.
        SetActions()
        ' Shown here regardless of what SetActions just decided.
        Btn_New.Visible = True
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "OnClick", "addEventToControls();", True)

    End Sub

    ''' <summary>
    ''' Deletes every checked row. A result of -1 marks a course that is in use; its name from
    ''' HiddenField1 is collected, e.g. two such rows give "A,B is being used, Deletion Failed".
    ''' Other results add no message.
    ''' </summary>
    Protected Sub btn_delete_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim del As Integer = 0
        Dim del_result As Integer
        Dim loc_id As Integer
        Dim str_err As String = ""
        Dim wrannop As String = ""
        Dim Count As Integer
        For Count = 0 To grid_course.Rows.Count - 1
            Dim chk_row As Boolean = CType(grid_course.Rows(Count).FindControl("chk_row"), CheckBox).Checked
            If chk_row = True Then
                loc_id = CType(grid_course.Rows(Count).FindControl("hid_loc_id"), HiddenField).Value
                del_result = objCourse.del_course(grid_course.DataKeys(Count).Value, loc_id)
                If del_result > 0 Then
                    del = 1
                ElseIf del_result = -1 Then
                    If str_err = "" Then
                        str_err = CType(grid_course.Rows(Count).FindControl("HiddenField1"), HiddenField).Value
                    Else
                        str_err = str_err & "," & CType(grid_course.Rows(Count).FindControl("HiddenField1"), HiddenField).Value

                    End If
                End If


            End If

        Next
        If Not str_err = "" Then

            ' JavaScriptStringEncode escapes the names so that quotes cannot end the script
            ' string.
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('" & HttpUtility.JavaScriptStringEncode(str_err) & " is being used, Deletion Failed','Course.aspx');", True)
        Else
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Deleted Successfully','Course.aspx');", True)
        End If

    End Sub

    ''' <summary>
    ''' Every read of the getter flips the stored direction: "" or "asc" becomes "desc", and "desc"
    ''' becomes "asc". The first sort is therefore descending, and each read counts as a toggle.
    ''' </summary>
    Public Property sortOrder() As String
        Get

            If Me.ViewState("sortOrder").ToString() = "desc" Then
                Me.ViewState("sortOrder") = "asc"
            Else
                Me.ViewState("sortOrder") = "desc"
            End If
            Return Me.ViewState("sortOrder").ToString

        End Get
        Set(ByVal value As String)
            Me.ViewState("sortOrder") = value
        End Set
    End Property

    ''' <summary>
    ''' The direction toggles on every sort, whether or not the same column is clicked again.
    ''' </summary>
    Protected Sub grid_course_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs)

        Me.ViewState("Sort_expre") = e.SortExpression.ToString

        Call Get_courses(Me.ViewState("Sort_expre").ToString, sortOrder)
    End Sub

    Protected Sub Btn_New_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Btn_New.Click
        Response.Redirect("Course.aspx")
    End Sub

    ''' <summary>
    ''' Hides all four buttons, then shows them from the role's rights on the Course screen. The
    ''' insert right counts only in new mode, the update right only in edit mode, and the delete
    ''' right in both.
    ''' </summary>
    Private Sub SetActions()
        btn_submit.Visible = False
        Btn_New.Visible = False
        btn_delete.Visible = False
        btn_reset.Visible = False

        objCommon = New clsCommon()
        Dim dtAction As SqlDataReader
        dtAction = objCommon.GetUserActionRights(ModComm.ScreenId.Course, Session("UserRoleId"))

        While dtAction.Read()

            If dtAction("Action_Id") = ModComm.Action.ActionInsert And Me.ViewState("courseid").ToString = "0" Then
                btn_submit.Visible = True
                btn_reset.Visible = True
                access = 1
            End If
            If dtAction("Action_Id") = ModComm.Action.ActionUpdate And Not Me.ViewState("courseid").ToString = "0" Then
                btn_submit.Visible = True
                btn_reset.Visible = True
                If access = 1 Then
                    Btn_New.Visible = True


                End If

            End If
            If dtAction("Action_Id") = ModComm.Action.ActionDelete Then
                btn_delete.Visible = True
            End If

        End While
        dtAction.Close()
    End Sub

    ''' <summary>
    ''' Choosing index 0 empties the grid instead of listing all courses.
    ''' </summary>
    Private Sub ddl_Sch_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddl_Sch.SelectedIndexChanged
        If ddl_Sch.SelectedIndex > 0 Then
            Call Get_courses("", "")
        Else
            grid_course.DataSource = Nothing
            grid_course.DataBind()
        End If

    End Sub
End Class
