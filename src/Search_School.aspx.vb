Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
''' <summary>
''' Lets the user search school records by country and a text box, show them in a sortable grid, and
''' delete the checked rows. Each successful search saves a SQL string in Session("RESULT_QUERY"),
''' with page number, sort expression and sort order appended after "~" separators. When the page is
''' requested with a non-empty "query" parameter, Page_Load splits that string with SplitQuery, runs
''' the SQL again and restores paging and sorting. SetActions runs at the end of Page_Load and after
''' the search button, and resets button visibility from the role's rights.
''' </summary>
Public Class Search_School
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page_Load calls Form_initialization first, which creates these helpers fresh on every
    ''' request, so every event handler can use them.
    ''' </summary>
    Dim clsSchool As Cls_SYTANIX_School
    Dim clsCommon As clsCommon
    ''' <summary>
    ''' Set only when a saved search is restored; subSearchStudent declares a local of the same
    ''' name, so it never touches this field.
    ''' </summary>
    Dim dataview As DataView

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        Call Form_initialization()

        If Not Page.IsPostBack Then

            Call Fill_country()

            ' These ViewState keys start as empty strings so later ToString reads, in the
            ' sortOrder getter and the delete handlers, find a value on the first postback.
            ViewState("Sort_expre") = ""
            ViewState("selected_item") = ""
            ViewState("sortOrder") = ""
            btn_delete.Visible = False
            Page.Form.DefaultFocus() = cboCountry.ClientID

            ' Restore path: the saved search is run again only on a first load that carries a
            ' non-empty "query" request value.
            If Request("query") <> "" Then
                If Session("RESULT_QUERY") <> "" Then
                    ' The stored text must contain this page's select list before it is executed,
                    ' so text stored under the same session key that lacks it is ignored.
                    If Session("RESULT_QUERY").ToString().Contains("select SCH_MST_ID,SCHOOL_NAME") Then
                        Dim dt As New DataTable()
                        Dim get_query As String = Session("RESULT_QUERY").ToString()
                        ' dtstr holds the SQL, page number, sort expression and sort order; for
                        ' example "select ...~2~SCHOOL_NAME~asc" restores page 2 sorted by
                        ' SCHOOL_NAME ascending.
                        Dim dtstr() As String = SplitQuery(get_query)
                        dt = ModComm.Execute_qyery(dtstr(0))
                        If dt.Rows.Count > 0 Then
                            dataview = New DataView()
                            dataview = dt.DefaultView
                            Session("CompSearch") = dataview

                            Dim pgnumber As Int32 = 0
                            Dim str_Srot_expr As String = ""
                            Dim str_Sort_dir As String = ""

                            ' These literal tokens are the placeholders get_query appends; finding
                            ' one means the value was never filled in, so a default is used.
                            If dtstr(1).ToString() <> "pagenumber" Then
                                pgnumber = CInt(dtstr(1))
                            Else
                                pgnumber = 0
                            End If

                            If dtstr(2).ToString() <> "sortExpression" Then
                                str_Srot_expr = dtstr(2)
                            End If

                            If dtstr(3) <> "SortOrder" Then
                                str_Sort_dir = dtstr(3)
                            End If
                            If str_Srot_expr <> "" Then
                                dataview.Sort = String.Format("{0} {1}", str_Srot_expr, str_Sort_dir)
                            End If
                            gvCourse.PageIndex = pgnumber
                            gvCourse.DataSource = dataview
                            gvCourse.DataBind()
                            If gvCourse.Rows.Count > 0 Then
                                btn_delete.Visible = True
                            End If
                        Else
                            gvCourse.DataSource = Nothing
                            gvCourse.DataBind()
                        End If
                    End If
                End If

            End If
        End If

        ' Runs on every request after any restore binding, so Delete visibility is worked out
        ' again from rights and the current row count.
        SetActions()
    End Sub

    Protected Sub Form_initialization()

        clsSchool = New Cls_SYTANIX_School()
        clsCommon = New clsCommon


    End Sub

    Protected Sub Fill_country()

        Dim dt As DataTable
        dt = clsCommon.getCountry

        ' The search code treats dropdown index 0 as no country filter.
        If dt.Rows.Count > 0 Then
            Call ModComm.fncFillDropDownListWithDt(cboCountry, dt, _
                                                "Country_Name", "Country_id", "")
        End If


    End Sub



    ''' <summary>
    ''' Hides New, Delete and Reset, then reads the action rights for the school screen and the
    ''' session role. Each returned row shows the buttons that match its action.
    ''' </summary>
    Private Sub SetActions()
        btnNew.Visible = False
        btn_delete.Visible = False
        btnReset.Visible = False
        Dim Obj_clsCommon As New clsCommon
        Dim reader As SqlDataReader
        reader = Obj_clsCommon.GetUserActionRights(ModComm.ScreenId.school, Session("UserRoleId"))
        Try
        'If the role of looged in user is not defined, redirect to homepage
        If reader.HasRows = False Then
            Response.Redirect("HomePG.aspx")
        Else

            While reader.Read()
                If reader("Action_Id") = ModComm.Action.ActionInsert Then
                    ' The insert right shows both New and Reset.
                    btnNew.Visible = True
                    btnReset.Visible = True
                End If
                If reader("Action_Id") = ModComm.Action.ActionUpdate Then
                End If
                If reader("Action_Id") = ModComm.Action.ActionDelete Then
                    ' Delete needs the delete right and grid rows, so it stays hidden after an
                    ' empty search.
                    If gvCourse.Rows.Count > 0 Then
                        btn_delete.Visible = True
                    End If
                End If

            End While
            reader.Close()
        End If
        Finally
            ' The Finally block closes the reader even when Response.Redirect ends the request by
            ' throwing.
            reader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Treats the last three "~" parts as page, sort expression and sort order, and rejoins
    ''' everything before them as the SQL. With fewer than three parts the index goes negative and
    ''' the call throws.
    ''' </summary>
    Private Function SplitQuery(ByVal value As String) As String()
        Dim parts() As String = value.Split("~"c)
        Dim result(3) As String
        ' Rejoining with "~" keeps any tilde inside the SQL text intact.
        result(0) = String.Join("~", parts, 0, parts.Length - 3)
        result(1) = parts(parts.Length - 3)
        result(2) = parts(parts.Length - 2)
        result(3) = parts(parts.Length - 1)
        Return result
    End Function

    Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearch.Click

        ' A new search starts unsorted on the first page.
        Call subSearchStudent("", "", 0)

        SetActions()

    End Sub

    ''' <summary>
    ''' Binds the grid from clsSchool.Search_School and records the matching SQL, page index and
    ''' sort in the session so the search can be restored later.
    ''' </summary>
    Public Sub subSearchStudent(ByVal sortExp As String, ByVal sortDir As String, ByVal page_index As Integer)

        Dim dtSearchResult As DataTable
        ' Index 0 means no country filter, which is passed on as country 0.
        If cboCountry.SelectedIndex > 0 Then
            dtSearchResult = clsSchool.Search_School(txtName.Text, CType(cboCountry.SelectedItem.Value, Integer))
        Else
            dtSearchResult = clsSchool.Search_School(txtName.Text, 0)

        End If
        Dim dataview As New DataView

        If dtSearchResult Is Nothing = True OrElse dtSearchResult.Rows.Count = 0 Then
            gvCourse.DataSource = Nothing
            gvCourse.DataBind()
            If page_index <> 0 Then
                gvCourse.PageIndex = page_index
            End If
        Else
            dataview = dtSearchResult.DefaultView

            If sortExp <> String.Empty Then
                dataview.Sort = String.Format("{0} {1}", sortExp, sortDir)
            End If

            ' get_query builds the same filters as SQL text only for the saved session string; the
            ' grid itself is bound from Search_School's table.
            Dim query As String = get_query()
            Dim dtstr() As String = SplitQuery(query)
            If sortExp = "" Then
                dtstr(2) = "sortExpression"
            Else
                dtstr(2) = sortExp
            End If

            If sortDir = "" Then
                dtstr(3) = "SortOrder"
            Else
                dtstr(3) = sortDir
            End If

            ' The page placeholder is always replaced by a number here. For example, page 0 with
            ' no sort saves "select ...~0~sortExpression~SortOrder".
            Session("RESULT_QUERY") = dtstr(0) + "~" + page_index.ToString() + "~" + dtstr(2) + "~" + dtstr(3)

            gvCourse.DataSource = dataview
            gvCourse.DataBind()

            If gvCourse.Rows.Count > 0 Then
                btn_delete.Visible = True
            End If
            If page_index <> 0 Then
                gvCourse.PageIndex = page_index
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the school list SQL from the current filter controls and ends it with three "~"
    ''' placeholders that subSearchStudent and Page_Load fill in or check.
    ''' </summary>
    Public Function get_query() As String

        Dim query As String = "select SCH_MST_ID,SCHOOL_NAME,TELEPHONE1,"
        ' contact_Person joins up to three contact names with <Br/>. The second or third name is
        ' added only when its first or last name is non-empty.
        query &= "case when ISNULL(CONTACT_FIRST_NAME2,'')<>'' or ISNULL(CONTACT_LAST_NAME2,'')<>'' then CONTACT_FIRST_NAME1+' '+isnull(CONTACT_LAST_NAME1,'') + '<Br/>'+isnull(CONTACT_FIRST_NAME2,'')+' ' +ISNULL(CONTACT_LAST_NAME2,'')   else CONTACT_FIRST_NAME1+' '+isnull(CONTACT_LAST_NAME1,'')  "
        query &= " End   +case when ISNULL(CONTACT_FIRST_NAME3,'')<>'' or ISNULL(CONTACT_LAST_NAME3,'')<>''  then '<Br/>'+isnull(CONTACT_FIRST_NAME3,'')+' ' +ISNULL(CONTACT_LAST_NAME3,'')   "
        ' WHERE 1=1 lets each optional filter be appended with AND.
        query &= " else'' End contact_Person, EMAIL  ,SCHOOL_LOC  from COM_SYTANIX_SCHOOL_MST_T   WHERE 1=1 "


        If cboCountry.SelectedIndex > 0 Then
            query &= " AND COUNTRY_ID =" & CType(cboCountry.SelectedItem.Value, Integer).ToString
        End If

        If txtName.Text <> "" Then
            ' The text box filters on the SCHOOL_LOC column, with single quotes doubled inside the
            ' literal.
            query &= " AND SCHOOL_LOC LIKE '%" & txtName.Text.Replace("'", "''") & "%'"
        End If


        query &= " ORDER BY Entered_on desc"
        query += "~pagenumber~sortExpression~SortOrder"
        Return query
    End Function


    ''' <summary>
    ''' Deletes from two sources: a Hashtable kept in ViewState, then the grid rows that are
    ''' checked. Names whose delete failed are collected under keys 1..n. One script reports all
    ''' failures, or shows success and reloads the page.
    ''' </summary>
    Private Sub btn_delete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_delete.Click

        Dim count As Integer = 0
        Dim hashDeleteCus As New Hashtable()
        ' The key starts as ""; only when a Hashtable is stored does ToString give a non-empty
        ' type name and this branch run.
        If Me.ViewState("selected_item").ToString() <> "" Then

            Dim selected_item As Hashtable = DirectCast(Me.ViewState("selected_item"), Hashtable)
            If selected_item.Count > 0 Then

                Dim i As Integer
                Dim strList() As String

                ' The Hashtable keys run from 1 to Count; each value is "id~name".
                For i = 1 To selected_item.Count
                    strList = selected_item(i).ToString().Split("~"c)
                    ' Here only a negative return counts as a failure.
                    If clsSchool.Delete_sch(CInt(strList(0))) < 0 Then
                        count = count + 1
                        hashDeleteCus.Add(count, strList(1))
                    End If
                Next
            End If

        End If

        Dim ij As Integer
        For ij = 0 To gvCourse.Rows.Count - 1

            If CType(gvCourse.Rows(ij).FindControl("cust_grid_check"), CheckBox).Checked Then
                Dim intCustID As Integer
                intCustID = CInt(gvCourse.DataKeys(ij).Value)
                ' In the grid loop, any return that is not positive, including zero, counts as a
                ' failure and takes the name from the row's hidden field.
                If clsSchool.Delete_sch(intCustID) > 0 Then
                Else
                    count = count + 1
                    hashDeleteCus.Add(count, CType(gvCourse.Rows(ij).FindControl("SCHOOL_NAME"), HiddenField).Value.ToString())
                End If
            End If

        Next

        If hashDeleteCus.Count > 0 Then
            Dim strMessage As String
            ' The failed names are JavaScript-encoded and joined with commas inside the ShowMsgBox
            ' string literal.
            strMessage = "cntrl=pref_id + 'txt_code';ShowMsgBox('School "
            Dim ii As Integer
            For ii = 1 To hashDeleteCus.Count
                If ii = 1 Then
                    strMessage &= HttpUtility.JavaScriptStringEncode(hashDeleteCus(ii).ToString())
                Else
                    strMessage &= "," + HttpUtility.JavaScriptStringEncode(hashDeleteCus(ii).ToString())
                End If

            Next
            strMessage &= " is being used, Deletion Failed');"
            ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", strMessage, True)
        Else
            ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Deleted Sucessfully','Search_School.aspx');", True)
        End If
    End Sub

    ''' <summary>
    ''' Performs the same delete and messaging steps as btn_delete_Click, for the hidden button.
    ''' </summary>
    Private Sub btnHidDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnHidDelete.Click
        Dim count As Integer = 0
        Dim hashDeleteCus As New Hashtable()
        If Me.ViewState("selected_item").ToString() <> "" Then

            Dim selected_item As Hashtable = DirectCast(Me.ViewState("selected_item"), Hashtable)
            If selected_item.Count > 0 Then

                Dim i As Integer
                Dim strList() As String

                For i = 1 To selected_item.Count
                    strList = selected_item(i).ToString().Split("~"c)
                    If clsSchool.Delete_sch(CInt(strList(0))) < 0 Then
                        count = count + 1
                        hashDeleteCus.Add(count, strList(1))
                    End If
                Next
            End If

        End If

        Dim ij As Integer
        For ij = 0 To gvCourse.Rows.Count - 1

            If CType(gvCourse.Rows(ij).FindControl("cust_grid_check"), CheckBox).Checked Then
                Dim intCustID As Integer
                intCustID = CInt(gvCourse.DataKeys(ij).Value)
                If clsSchool.Delete_sch(intCustID) > 0 Then
                Else
                    count = count + 1
                    hashDeleteCus.Add(count, CType(gvCourse.Rows(ij).FindControl("SCHOOL_NAME"), HiddenField).Value.ToString())
                End If
            End If

        Next

        If hashDeleteCus.Count > 0 Then
            Dim strMessage As String
            strMessage = "cntrl=pref_id + 'txt_code';ShowMsgBox('School "
            Dim ii As Integer
            For ii = 1 To hashDeleteCus.Count
                If ii = 1 Then
                    strMessage &= HttpUtility.JavaScriptStringEncode(hashDeleteCus(ii).ToString())
                Else
                    strMessage &= "," + HttpUtility.JavaScriptStringEncode(hashDeleteCus(ii).ToString())
                End If

            Next
            strMessage &= " is being used, Deletion Failed');"
            ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", strMessage, True)
        Else
            ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Deleted Sucessfully','Search_School.aspx');", True)
        End If
    End Sub

    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReset.Click

        ' Passing False keeps the request running. The fresh GET runs first-load setup again,
        ' which clears the filters, sort state and grid.
        Response.Redirect("Search_School.aspx", False)

    End Sub
    ''' <summary>
    ''' Every Get flips the stored value: "desc" becomes "asc", and anything else, including the
    ''' initial "", becomes "desc". So "" reads as desc, then asc, then desc.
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

    Private Sub gvCourse_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles gvCourse.Sorting

        ViewState("Sort_expre") = e.SortExpression.ToString()
        ' sortOrder is read once per click, so each header click reverses the direction; sorting
        ' always goes back to page 0.
        Call subSearchStudent(e.SortExpression, sortOrder, 0)

        ' Copies the current sort column and direction into the session.
        Session("sortExp") = ViewState("Sort_expre")
        Session("sortOrd") = ViewState("sortOrder")
    End Sub

End Class
