' Lets a user filter students' course records by location, course and date range, then mark or
' unmark each course as complete. Page_Load creates the clsStudent helper on every request and
' fills the dropdowns only on the first request. Choosing a location reloads the course list for
' that location. Search binds the filtered records to the grid, and RowDataBound ticks each row's
' checkbox from its stored flag. Submit passes only the rows whose checkbox differs from that flag
' to the update, inside one SQLHelper transaction.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class CourseCOmpletion
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Form_initialization recreates this helper on every request, so every handler depends on
    ''' Page_Load having run first.
    ''' </summary>
    Dim clsStudent As clsStudent


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Call Form_initialization()
        If IsPostBack = False Then
            ' The dropdowns are filled only on the first request, so postbacks keep the user's
            ' choices instead of reloading the lists.
            Call LoadDrop()
        End If
    End Sub

    Public Sub LoadDrop()
        Dim dt As New DataTable
        Dim dtcourse As New DataTable
        dt = clsStudent.Get_Location
        ModComm.fncFillDropDownListWithDt(Ddl_loc, dt, "LOCATION_NAME", "LOCATION_MST_ID", "")
        ' The argument 0 here matches the "no location" value that btnSearch sends when no
        ' location is chosen.
        dtcourse = clsStudent.Get_Course_Details(0)
        ModComm.fncFillDropDownListWithDt(cousr_drop, dtcourse, "Course_Name", "Course_Mst_Id", "")
    End Sub

    Protected Sub Form_initialization()
        clsStudent = New clsStudent
    End Sub
    
    Private Sub Ddl_loc_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Ddl_loc.SelectedIndexChanged
        ' Index 0 is treated as the placeholder entry; choosing it leaves the current course list
        ' as it is rather than reloading all courses.
        If Ddl_loc.SelectedIndex = 0 Then
            Exit Sub
        End If
        Dim dtcourse As DataTable = clsStudent.Get_Course_Details(CInt(Ddl_loc.SelectedValue))
        ModComm.fncFillDropDownListWithDt(cousr_drop, dtcourse, "Course_Name", "Course_Mst_Id", "")
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        Dim dtResult As DataTable
        Dim locId As Integer
        Dim courId As Integer
        Dim strStartDate As String
        Dim strEndDate As String
        ' An unset filter becomes 0 or an empty string. For example, with no location chosen and a
        ' start date of " " (a single space), the call gets locId 0 and strStartDate "", because
        ' the space passes the <> "" test and Trim then empties it.
        If Ddl_loc.SelectedIndex > 0 Then
            locId = CInt(Ddl_loc.SelectedValue)
        Else
            locId = 0
        End If
        If cousr_drop.SelectedIndex > 0 Then
            courId = CInt(cousr_drop.SelectedValue)
        Else
            courId = 0
        End If
        If txtStartDate.Text <> "" Then
            strStartDate = Trim(txtStartDate.Text)
        Else
            strStartDate = ""
        End If
        If txtEndDate.Text <> "" Then
            strEndDate = Trim(txtEndDate.Text)
        Else
            strEndDate = ""
        End If

        dtResult = clsStudent.Get_Std_Course_Complete(locId, courId, strStartDate, strEndDate)
        GvCourse.DataSource = dtResult
        GvCourse.DataBind()
    End Sub


    Private Sub GvCourse_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles GvCourse.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' hidchk holds the stored completion flag, and the checkbox starts out matching it so
            ' getGridValue can detect later edits.
            If CType(e.Row.FindControl("hidchk"), HiddenField).Value = "Y" Then
                CType(e.Row.FindControl("chk_row"), CheckBox).Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collects only the changed rows: a checked row whose flag is "N" is sent as "Y", and an
    ''' unchecked row whose flag is "Y" is sent as "N". Rows left unchanged are skipped.
    ''' </summary>
    Public Function getGridValue() As Collection

        Dim oResult As New Collection
        Dim student_Course As New clsStudent.Student_Course
        For i As Integer = 0 To GvCourse.Rows.Count - 1
            If CType(GvCourse.Rows(i).FindControl("chk_row"), CheckBox).Checked = True Then
                If CType(GvCourse.Rows(i).FindControl("hidChk"), HiddenField).Value = "N" Then
                    student_Course.Student_Course_Id = CInt(CType(GvCourse.Rows(i).FindControl("hidCourseID"), HiddenField).Value)
                    student_Course.Course_Complete = "Y"
                    oResult.Add(student_Course)
                End If
            ElseIf CType(GvCourse.Rows(i).FindControl("chk_row"), CheckBox).Checked = False Then
                If CType(GvCourse.Rows(i).FindControl("hidChk"), HiddenField).Value = "Y" Then
                    student_Course.Student_Course_Id = CInt(CType(GvCourse.Rows(i).FindControl("hidCourseID"), HiddenField).Value)
                    student_Course.Course_Complete = "N"
                    oResult.Add(student_Course)
                End If
            End If
        Next
        Return oResult
    End Function

    Private Sub btnSubmit_Click(sender As Object, e As EventArgs) Handles btnSubmit.Click
        Dim oResult As Collection = getGridValue()
        Dim result As Long
        ' An empty collection means nothing changed, so no transaction is opened and no message is
        ' shown.
        If oResult.Count > 0 Then
            SQLHelper.BeginTransaction()
            result = clsStudent.UpdateCourseComplete(oResult)
            ' A negative result rolls back the whole batch. In both cases the message script
            ' receives CourseCompletion.aspx as its target.
            If result < 0 Then
                SQLHelper.RollbackTransaction()
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Save Failed','CourseCompletion.aspx');", True)
            Else
                SQLHelper.CommitTransaction()
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Saved Successfully','CourseCompletion.aspx');", True)
            End If
        Else
            Exit Sub
        End If
        
    End Sub
End Class
