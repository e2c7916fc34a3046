Imports System.Data
Partial Public Class parameter_index
    Inherits System.Web.UI.Page


    Dim parameter_class As clsParameters
    Dim dept As clsdepartment
    ''' <summary>
    ''' Runs forminitalize on every request, so parameter_class exists for the click handlers as
    ''' well. The "page" query value picks the mode: "1" lists the parameters of pid, and "2" lists
    ''' departments. isGlobal is copied into ViewState on the first load only, so postbacks reuse
    ''' that flag.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        forminitalize()
        If Not Page.IsPostBack Then
            ViewState("isGlobal") = Request.Item("isGlobal")
            If Request.Item("page").ToString = "1" Then
                fill_listbox(1, Request.Item("pid"))
                Page.Title = "Parameter Index"

            ElseIf Request.Item("page").ToString = "2" Then
                fill_listbox(2, 0)
                Page.Title = "Department Index"
            End If

        End If
    End Sub
    Protected Sub forminitalize()
        parameter_class = New clsParameters
    End Sub
    ''' <summary>
    ''' Fills list_old and sets lblVal for the mode given by page. The id argument is used only when
    ''' page is 1.
    ''' </summary>
    Private Sub fill_listbox(ByVal page As Integer, ByVal id As Integer)
        If page = 1 Then
            Dim dt_index As DataTable
            ' ViewState holds the raw query-string text, so the global lookup runs only when that
            ' text is "True".
            If ViewState("isGlobal") = "True" Then
                dt_index = parameter_class.get_index_values(id, True)
            Else
                dt_index = parameter_class.get_index_values(id, False)
            End If
            list_old.DataTextField = "Lookup_Value_Name"
            list_old.DataValueField = "Lookup_Value_Id_NEW"
            list_old.DataSource = dt_index
            list_old.DataBind()

            If list_old.Items.Count > 0 Then
                list_old.Items(0).Selected = True
            End If
            lblVal.Text = "Parameter Name"
            ' Builds a comma list of the row values in table order, for example "5~2,9~0", and
            ' stores it in HiddenField1. btn_submit_Click reads this field back, and the order of
            ' items in it becomes the saved order.
            Dim id_Str As String = ""
            For i As Integer = 0 To dt_index.Rows.Count - 1
                If id_Str = "" Then
                    id_Str = dt_index.Rows(i)("Lookup_Value_Id_NEW").ToString()

                Else
                    id_Str = id_Str + "," + dt_index.Rows(i)("Lookup_Value_Id_NEW").ToString()
                End If
            Next
            HiddenField1.Value = id_Str

        ElseIf page = 2 Then
            dept = New clsdepartment
            ' Department mode depends on the query string kept in Session("RESULT_QUERY"). When
            ' that string is empty, the list is left unbound.
            If Not Session("RESULT_QUERY").ToString = "" Then
                Dim str As String = Session("RESULT_QUERY").ToString
                ' Only the text before the first "~" is used as SQL. Every "WHERE" in it gains a
                ' Default_Flag='Y' filter. The DM.Mobile column is replaced by an "id~modified
                ' count" column named Dept_Mst_Id_NEW, which is the column DataValueField binds
                ' to.
                Dim breakup() As String = str.Split("~")
                Dim res_breakup() As String = breakup(0).Split("O")
                breakup(0) = breakup(0).Replace("WHERE", "WHERE Default_Flag='Y' and")
                breakup(0) = breakup(0).Replace("DM.Mobile", "(CAST(Dept_Mst_Id AS VARCHAR(50)) + '~'+ CAST(DM.Record_Modified_Count AS VARCHAR(50))) AS Dept_Mst_Id_NEW")

                Dim dt As DataTable = dept.Get_order_department(breakup(0))


                list_old.DataTextField = "Dept_Name"
                list_old.DataValueField = "Dept_Mst_Id_NEW"
                list_old.DataSource = dt
                list_old.DataBind()
                If list_old.Items.Count > 0 Then
                    list_old.Items(0).Selected = True
                End If
                lblVal.Text = "Department Name"

            End If

        End If
    End Sub
    ''' <summary>
    ''' Splits the hidden list on commas and drops empty entries. Each item's position countx is
    ''' sent as its new index, starting at 0.
    ''' </summary>
    Protected Sub btn_submit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_submit.Click
        Dim k As Integer = 0
        Dim ids = HiddenField1.Value
        Dim qs() As String
        Dim m_id As String
        qs = ids.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        If Request.Item("page").ToString = "1" Then
            Page.Title = "Parameter Index"
            For countx As Integer = 0 To qs.Length - 1
                Dim par_id As Integer
                Dim par_record_count As Integer
                Dim mids() As String


                m_id = qs(countx)
                ' Each item is "id~count", converted implicitly to Integer. The count is raised by
                ' one before saving, so "12~3" at position 0 saves id 12 with index 0 and count 4.
                ' An item with no "~" has no mids(1).
                mids = m_id.Trim().Split("~")
                par_id = mids(0)
                par_record_count = mids(1)
                par_record_count += 1

                ' The isGlobal flag from the first load chooses the global update or the plain
                ' update.
                If ViewState("isGlobal") = "True" Then

                    k = parameter_class.update_parameter_global_index_real(par_id, countx, par_record_count, Session.Item("MACHINE_NAME").ToString(), Session.Item("UserId").ToString())
                Else
                    k = parameter_class.update_parameter_index_real(par_id, countx, par_record_count, Session.Item("MACHINE_NAME").ToString(), Session.Item("UserId").ToString())
                End If

            Next
            ' Returns to Parameter.aspx, passing pageid as srvr along with pid.
            Response.Redirect("Parameter.aspx?srvr=" + Request.Item("pageid").ToString() + "&pid=" + Request.Item("pid").ToString())

        ElseIf Request.Item("page").ToString = "2" Then
            Page.Title = "Department Index"
            For countx As Integer = 0 To qs.Length - 1
                Dim dept_id As Integer
                Dim dept_rec_count As Integer
                Dim mids() As String
                Dim dept_obj As clsdepartment
                m_id = qs(countx)
                mids = m_id.Trim().Split("~")
                dept_id = mids(0)
                dept_rec_count = mids(1)
                dept_rec_count += 1

                dept_obj = New clsdepartment
                ' Department rows are saved through parameter_class.update_parameter_index, using
                ' the same position and count rules as parameters.
                k = parameter_class.update_parameter_index(dept_id, countx, dept_rec_count, Session.Item("MACHINE_NAME").ToString(), Session.Item("UserId").ToString())

            Next
            ' Rebuilds the department query from the session in the same way as fill_listbox, then
            ' rebinds list_old before redirecting.
            Dim str As String = Session("RESULT_QUERY").ToString


            Dim breakup() As String = str.Split("~")
            Dim res_breakup() As String = breakup(0).Split("O")

            breakup(0) = breakup(0).Replace("WHERE", "where Default_Flag='Y' and")
            breakup(0) = breakup(0).Replace("DM.Mobile", "(CAST(Dept_Mst_Id AS VARCHAR(50)) + '~'+ CAST(DM.Record_Modified_Count AS VARCHAR(50))) AS Dept_Mst_Id_NEW")

            dept = New clsdepartment

            Dim dt As DataTable = dept.Get_order_department(breakup(0))


            list_old.DataTextField = "Dept_Name"
            list_old.DataValueField = "Dept_Mst_Id_NEW"
            list_old.DataSource = dt
            list_old.DataBind()

            ' Response.Redirect sends the user back to the department page in query mode.
            Response.Redirect("department.aspx?query=y")

        End If
    End Sub

    ''' <summary>
    ''' Leaves without saving and returns to the page that matches the mode.
    ''' </summary>
    Protected Sub btn_cancle_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_cancle.Click
        If Request.Item("page").ToString = "1" Then
            Response.Redirect("Parameter.aspx?srvr=" + Request.Item("pageid").ToString() + "&pid=" + Request.Item("pid").ToString())
        ElseIf Request.Item("page").ToString = "2" Then
            Response.Redirect("department.aspx?query=y")
        End If
    End Sub

    ''' <summary>
    ''' Compares the "page" value with numbers through implicit conversion. For parameters it
    ''' returns with srvr only, without pid.
    ''' </summary>
    Protected Sub btn_back_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_back.Click
        If Request.Item("page") = 1 Then
            Response.Redirect("Parameter.aspx?srvr=" + Request.Item("pageid").ToString())
        ElseIf Request.Item("page") = 2 Then
            Response.Redirect("department.aspx?query=y")
        End If
    End Sub
End Class
