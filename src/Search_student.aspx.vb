Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web
Public Class Search_student
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Created fresh on every request by Form_initialization, so each click, sort and paging
    ''' handler depends on Page_Load having run first.
    ''' </summary>
    Dim clsStudent As clsStudent
    ''' <summary>
    ''' Holds the view built from the replayed saved query on first load, and the same view is also
    ''' put into Session("CompSearch").
    ''' </summary>
    Private dataview As DataView
    'to hide and disp btndelete
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs before the IsPostBack check so that clsStudent exists on postbacks as well.
        Form_initialization()
        'Query string initialization
        If Not Page.IsPostBack Then
            Dim dtStud As DataTable
            ' These keys start as empty strings so later code can call ToString on them without a
            ' null check; selected_item is later replaced by a Hashtable during paging.
            ViewState("Sort_expre") = ""
            ViewState("selected_item") = ""
            ViewState("sortOrder") = ""
            btndelete.Visible = False
            Page.Form.DefaultFocus = txt_student_id.ClientID
            ' A non-empty "query" request value means the last search should be replayed from the
            ' session instead of showing an empty grid.
            If Not Request("query") = "" Then
                If Session("RESULT_QUERY") <> "" Then
                    ' Only a saved query with this page's SELECT prefix, as built by get_query, is
                    ' replayed; any other saved query is ignored.
                    If Session("RESULT_QUERY").ToString.Contains("SELECT (First_Name + ' ' + Last_Name) as Name, Student_Mst_Id,First_Name,Last_Name, Maiden_Name, Company_Name, Student_Id, Profession,Diploma_Name_1,convert(varchar,Birth_Date,103)Birth_Date FROM COM_STUDENT_MST_T") Then
                        dtStud = New DataTable()
                        Dim search_res As String = Session("RESULT_QUERY").ToString()
                        Dim tokns As String()
                        ' The saved value has four tilde-separated parts: SQL text, page number,
                        ' sort expression and sort order, where the placeholder words stand for
                        ' "not set", e.g. "SELECT ...~0~sortExpression~SortOrder".
                        tokns = search_res.Split("~")
                        dtStud = ModComm.Execute_qyery(tokns(0))
                        If dtStud.Rows.Count > 0 Then
                            dataview = New DataView()
                            dataview = dtStud.DefaultView
                            Session("CompSearch") = dataview
                            Dim tokn As Integer = 0
                            Dim sortExpression As String = ""
                            Dim sortOrder As String = ""
                            ' Placeholder words are mapped back to defaults, page 0 and empty sort
                            ' strings.
                            If Not tokns(1).ToString() = "pagenumber" Then
                                tokn = CType(tokns(1), Integer)
                            Else
                                tokn = 0
                            End If
                            If Not tokns(2).ToString() = "sortExpression" Then
                                sortExpression = tokns(2)
                            End If
                            If Not tokns(3) = "SortOrder" Then
                                sortOrder = tokns(3)
                            End If
                            student_grid.DataSource = dataview
                            Me.student_grid.DataBind()

                            ' The delete button appears only when the bound grid has rows;
                            ' SetActions below can hide it again based on the user's rights.
                            If Me.student_grid.Rows.Count > 0 Then
                                btndelete.Visible = True
                            End If
                        Else
                            student_grid.DataSource = Nothing
                            student_grid.DataBind()
                        End If
                    End If
                End If
            End If
        End If
        ' Called on every request, including postbacks, so button visibility finishes by
        ' reflecting the role's rights.
        SetActions()
    End Sub

    'form_initialization
    Protected Sub Form_initialization()
        clsStudent = New clsStudent
    End Sub
    'Search Based On Given Crieteria Btn Clicked Student Name Or Id
    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        ' A new search starts with no sort expression, no direction and page 0.
        subSearchStudent("", "", 0)
        SetActions()
    End Sub

    'Delete selected data from mainform 
    Protected Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btndelete.Click
        ' j counts failures and is also the key into arErr, so the keys run from 1 upward.
        Dim i, j As Integer
        j = 0
        Dim errstr As String = ""
        Dim arErr As New Collections.Hashtable
        ' selected_item is still an empty string until a page change stores a Hashtable in it,
        ' which is why the string test comes before the cast.
        If Not ViewState("selected_item").ToString = "" Then
            Dim hst As Collections.Hashtable = CType(ViewState("selected_item"), Collections.Hashtable)
            If hst.Count > 0 Then
                Dim std_arr() As String
                ' Keys are 1..Count as assigned in student_grid_PageIndexChanging, and each value
                ' is "id~name"; here only a negative Delete_std result counts as a failure, and
                ' the name part is recorded.
                For i = 1 To hst.Count

                    std_arr = hst(i).ToString.Split("~")

                    If clsStudent.Delete_std(std_arr(0)) < 0 Then
                        j = j + 1
                        arErr.Add(j, std_arr(1))
                    End If
                Next

            End If
        End If
        ' Rows ticked on the current page are deleted next, and here any result that is not
        ' positive counts as a failure.
        For i = 0 To student_grid.Rows.Count - 1
            If CType(student_grid.Rows.Item(i).FindControl("chk_row"), CheckBox).Checked = True Then
                Dim var_id As Integer
                var_id = CType(student_grid.DataKeys(i).Value, Integer)
                If clsStudent.Delete_std(var_id) > 0 Then
                Else
                    j = j + 1
                    arErr.Add(j, (CType(Me.student_grid.Rows(i).FindControl("std_name"), HiddenField).Value).ToString())
                End If
            End If
        Next
        ' Failed names are joined with commas, each JavaScript-encoded because it goes inside a
        ' single-quoted script string, e.g. two failures give "...student. Ann,Bob , Deletion
        ' Failed".
        If arErr.Count > 0 Then
            errstr = "cntrl=pref_id + 'txt_code';ShowMsgBox('Invoice has been generated for the student. "
            For i = 1 To arErr.Count
                If i = 1 Then
                    errstr &= HttpUtility.JavaScriptStringEncode(arErr(i).ToString())
                Else
                    errstr &= "," & HttpUtility.JavaScriptStringEncode(arErr(i).ToString())
                End If
            Next
            errstr &= " , Deletion Failed');"
            System.Web.UI.ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", (errstr), True)
        Else
            ' On success the client message also takes the browser to Search_Student.aspx, so the
            ' page loads again from the start.
            System.Web.UI.ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnSuccess('Data Deleted Sucessfully','Search_Student.aspx');", True)
        End If
    End Sub

    'Search Student
    Public Sub subSearchStudent(ByVal sortExp As String, ByVal sortDir As String, ByVal page_index As Integer)
        Dim stud_dt As DataTable

        ' Single quotes in the name are doubled before the search call; the other boxes are passed
        ' as typed.
        stud_dt = clsStudent.Search_Student(Replace(txtname.Text, "'", "''"), txt_student_id.Text, txtprofession.Text, txtCompany.Text, CInt(Session("LocationId")))

        Dim dv As DataView
        dv = New DataView()
        ' An empty result unbinds the grid so rows from an earlier search are not left showing.
        If stud_dt Is Nothing Or stud_dt.Rows.Count = 0 Then

            student_grid.DataSource = Nothing
            student_grid.DataBind()
            If Not page_index = 0 Then
                student_grid.PageIndex = page_index
            End If
        Else
            dv = stud_dt.DefaultView
            If Not sortExp = String.Empty Then
                ' The sort string is "column direction", e.g. sortExp "Student_Id" with sortDir
                ' "desc" gives "Student_Id desc".
                dv.Sort = String.Format("{0} {1}", sortExp, sortDir)
            End If
            ' The same filters are built as SQL text and saved in the session so Page_Load can
            ' replay the search when the page is opened with a query value.
            Dim query_res As String = get_query()
            Dim tokns As String()
            tokns = query_res.Split("~")
            If sortExp = "" Then
                tokns(2) = "sortExpression"
            End If
            If sortDir = "" Then
                tokns(3) = "SortOrder"
            End If
            ' The page part is saved as "0", so a replayed search starts on the first page.
            Session("RESULT_QUERY") = tokns(0) + "~" + "0" + "~" + tokns(2) + "~" + tokns(3)
            student_grid.DataSource = dv
            student_grid.DataBind()
            If Me.student_grid.Rows.Count > 0 Then
                btndelete.Visible = True
            End If

            ' A page_index of 0 leaves the grid's current PageIndex as it was, without resetting
            ' it.
            If Not page_index = 0 Then
                student_grid.PageIndex = page_index
            End If

        End If
    End Sub

    ''' <summary>
    ''' Reading this property flips the stored direction before returning it, so successive reads
    ''' alternate; starting from "" the first read gives "desc", the next "asc".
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

    Protected Sub student_grid_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles student_grid.Sorting
        If e.SortExpression = "name" Then
            ViewState("Sort_expre") = "name"
        Else
            ViewState("Sort_expre") = e.SortExpression.ToString()
        End If

        ' The saved query's fourth part is rewritten with the stored direction as read before the
        ' flip below, while its sort expression part keeps the placeholder word.
        If (Not Session("RESULT_QUERY").ToString() = "") Then
            Dim query As String
            Dim tokns As String()
            query = Session("RESULT_QUERY").ToString()
            tokns = query.Split("~")
            If tokns.Length > 1 Then
                If ViewState("Sort_expre").ToString() = "" Then
                    If ViewState("sortOrder").ToString() = "desc" Then
                        query = tokns(0) + "~" + tokns(1) + "~" + "sortExpression" + "~" + "desc"
                    Else
                        query = tokns(0) + "~" + tokns(1) + "~" + "sortExpression" + "~" + "asc"
                    End If
                Else
                    If ViewState("sortOrder").ToString() = "desc" Then
                        query = tokns(0) + "~" + tokns(1) + "~" + "sortExpression" + "~" + "desc"
                    Else
                        query = tokns(0) + "~" + tokns(1) + "~" + "sortExpression" + "~" + "asc"
                    End If
                End If
                Session("RESULT_QUERY") = query
            End If
        End If
        ' Reading sortOrder here flips ViewState("sortOrder"), so clicking a header repeatedly
        ' alternates between descending and ascending.
        subSearchStudent(e.SortExpression, sortOrder, student_grid.PageIndex)

    End Sub

    Protected Sub student_grid_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles student_grid.PageIndexChanging
        student_grid.PageIndex = e.NewPageIndex
        ' On the first page change ViewState("selected_item") is still a string, so a new
        ' Hashtable is used instead.
        Dim selected_items As Collections.Hashtable = If(TypeOf ViewState("selected_item") Is Collections.Hashtable, ViewState("selected_item"), New Collections.Hashtable)
        ' New entries take keys Count+1 onward, keeping keys 1..Count, which the loop in
        ' btnDelete_Click depends on.
        Dim i As Integer = selected_items.Count
        For Each dgdRow As GridViewRow In student_grid.Rows
            ' Entries use the "id~name" form that btnDelete_Click splits; the ContainsValue test
            ' stops a row ticked on a revisited page from being added twice.
            Dim item As String = (student_grid.DataKeys(dgdRow.RowIndex).Value.ToString()) + "~" + CType(dgdRow.FindControl("std_name"), HiddenField).Value.ToString()
            If CType(dgdRow.FindControl("chk_row"), CheckBox).Checked = True And Not selected_items.ContainsValue(item) Then
                i = i + 1
                selected_items.Add(i, item)
            End If
        Next
        ViewState("selected_item") = selected_items
        ' The stored sort and direction are read straight from ViewState, so the direction is not
        ' flipped when paging.
        subSearchStudent(ViewState("Sort_expre").ToString(), ViewState("sortOrder").ToString(), 0)
    End Sub

    Public Function get_query() As String
        ' "WHERE 1=1" lets every optional filter below begin with AND; the location filter is
        ' always applied.
        Dim strQuery As String = "SELECT (First_Name + ' ' + Last_Name) as Name, Student_Mst_Id,First_Name,Last_Name, Maiden_Name, Company_Name, Student_Id, Profession,Diploma_Name_1,convert(varchar,Birth_Date,103)Birth_Date FROM COM_STUDENT_MST_T  WHERE 1=1 AND Location_Mst_Id=" + Session("LocationId").ToString
        If Not txtname.Text = "" Then
            Dim nameText As String = Replace(txtname.Text, "'", "''")
            ' The name text matches inside first, last or maiden name, or the joined full name, so
            ' "Ann Lee" can match First_Name "Ann" with Last_Name "Lee".
            strQuery += " AND (First_Name LIKE '%" & nameText & "%' OR Last_Name LIKE '%" & nameText & "%' OR Maiden_Name LIKE '%" & nameText & "%' OR (First_Name + ' ' + Last_Name) LIKE '%" & nameText & "%')"
        End If
        If Not txtCompany.Text = "" Then
            strQuery += " AND Company_Name LIKE '%" & Replace(txtCompany.Text, "'", "''") & "%'"
        End If
        If Not txt_student_id.Text = "" Then
            strQuery += " AND Student_Id LIKE '%" & Replace(txt_student_id.Text, "'", "''") & "%'"
        End If
        If Not txtprofession.Text = "" Then
            strQuery += " AND Profession LIKE '%" & Replace(txtprofession.Text, "'", "''") & "%'"
        End If
        strQuery += " ORDER BY Entered_on desc"
        ' Placeholder words fill the page, sort expression and sort order parts, which Page_Load
        ' turns back into defaults.
        strQuery += "~pagenumber~sortExpression~SortOrder"
        Return strQuery
    End Function

    ''' <summary>
    ''' Buttons are hidden first, then shown only for the actions the role holds on the student
    ''' screen.
    ''' </summary>
    Private Sub SetActions()
        btnNew.Visible = False
        btndelete.Visible = False
        btnReset.Visible = False
        'Get User Rights
        Dim dr As SqlClient.SqlDataReader
        Dim clsCommon As New clsCommon
        dr = clsCommon.GetUserActionRights(ModComm.ScreenId.Student, Session("UserRoleId"))

        ' A role with no rights on this screen is sent to HomePG.aspx.
        If dr.HasRows = False Then
            dr.Close()
            Response.Redirect("HomePG.aspx")
        Else
            While (dr.Read)
                Select Case dr.Item("Action_Id")
                    Case ModComm.Action.ActionInsert
                        btnNew.Visible = True
                        btnReset.Visible = True
                    ' The update right changes nothing on this page.
                    Case ModComm.Action.ActionUpdate
                    Case ModComm.Action.ActionDelete
                        ' Delete needs both the right and at least one grid row at the moment this
                        ' runs.
                        If student_grid.Rows.Count > 0 Then
                            btndelete.Visible = True
                        End If
                End Select
            End While
            dr.Close()
        End If
    End Sub

    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' A fresh request clears the boxes, ViewState and the saved page selections.
        Response.Redirect("search_student.aspx")
    End Sub

    Private Sub advancesearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles advancesearch.Click
        Response.Redirect("Search_Utility.aspx?FormID=" & 2100)
    End Sub

End Class
