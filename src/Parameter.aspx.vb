Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports CALRIVEX.clsParameters


Partial Public Class Parameter
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rebuilt on every request by form_initialization. It supplies the lookup queries and the
    ''' per-row save calls used below.
    ''' </summary>
    Dim parameter_class As clsParameters
    ''' <summary>
    ''' These are per-request flags. edit_status 1 makes every grid row read-only, and code_status,
    ''' uk_status or short_name_status 1 locks one column each. Page fields start at 0 on every
    ''' postback, so handlers copy them into ViewState. They must be set before any DataBind,
    ''' because grid_parameter_RowDataBound reads these fields, not ViewState.
    ''' </summary>
    Dim edit_status As Integer
    Dim code_status As Integer
    Dim uk_status As Integer
    Dim short_name_status As Integer
    ''' <summary>
    ''' Set to 1 only when a global entry is selected outside srvr "Y". While it is 1, RowDataBound
    ''' renders every row read-only whatever edit_status holds.
    ''' </summary>
    Dim globale_status As Integer
    Dim code_length As Integer = 0
    Dim uk_name_length As Integer = 0
    Dim short_name_length As Integer = 0
    Dim name_length As Integer = 0
    ''' <summary>
    ''' Used only by SetActions, to read the current role's action rights.
    ''' </summary>
    Dim objCommon As clsCommon
    Dim checkall As String

    ''' <summary>
    ''' Creates the helper objects on every request. On the first request only, it builds the tree
    ''' and the dropdown and, when pid is given, selects and loads that entry. The srvr query value
    ''' chooses one of two modes and must be present, since ToString is called on it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        form_initialization()

        If Not Page.IsPostBack Then
            ' Seeding these keys with empty strings lets later handlers call ToString on them
            ' without meeting Nothing, for example the length check on delete_row in
            ' btn_reldelete_Click.
            ViewState("delete_row") = ""
            ViewState("grid_table") = ""
            lb_group.Visible = False
            ddl_groupe.Visible = False
            btn_load1.Visible = False
            btn_submit.Enabled = False
            btn_reset.Enabled = False
            btn_index.Enabled = False
            ViewState("edit_status") = ""
            ' srvr "Y" mode lists the names from get_lookup_global_name and sets hid_global to
            ' "True". From then on, that makes fill_grid always load values with the global flag.
            If Request("srvr").ToString = "Y" Then

                hid_global.Value = "True"
                Dim parr As DataTable = parameter_class.get_lookup_global_name()

                ' The dropdown and the tree are filled from the same table and the same valuefield
                ' column. That is what lets Par_tree_NodeClick match a node to a dropdown item by
                ' exact value.
                fncFillDropDownListWithDt(ddl_parameter_type, parr, "Lookup_Name", "valuefield", "")

                Dim nodea As RadTreeNode
                nodea = New RadTreeNode
                ' The root node carries value "0". btn_load_Click and Par_tree_NodeClick skip
                ' their work when it is the selection.
                nodea.Value = "0"
                nodea.Text = "Parameter"
                Par_tree.Nodes.Add(nodea)

                For Each parr_row As DataRow In parr.Rows
                    Dim node As RadTreeNode
                    node = New RadTreeNode
                    node.Value = parr_row("valuefield").ToString()
                    node.Text = parr_row("Lookup_Name").ToString()
                    Par_tree.Nodes(0).Nodes.Add(node)
                Next

                Par_tree.ExpandAllNodes()

                ' Each child value is a "~"-joined string whose first part is the lookup id. The
                ' first child whose id equals pid is selected. btn_load_Click is then called
                ' directly, with Nothing as its event args, so the page opens already loaded as if
                ' the load button had been pressed.
                If Request("pid") <> "" Then

                    For i As Integer = 0 To Par_tree.Nodes(0).Nodes.Count - 1

                        Dim tree_node() As String = Par_tree.Nodes(0).Nodes(i).Value.Split("~"c)
                        If tree_node(0) = Request("pid").ToString Then
                            Par_tree.Nodes(0).Nodes(i).Selected = True
                            Exit For
                        End If
                    Next

                    btn_load_Click(btn_load, Nothing)
                    btn_index.Enabled = True
                    btn_reset.Enabled = True
                    btn_submit.Enabled = True
                Else

                    ' With nothing to load, the editing panel is hidden through inline CSS until a
                    ' load or an add shows it again.
                    Panel1.Style.Add("display", "none")
                End If
                btn_add.Visible = True
                btn_add.Focus()
                btn_delete.Visible = True
            Else

                btn_add.Visible = False
                ' Any other srvr value gives per-location mode. The column-lock, edit and length
                ' keys start empty, and fill_grid and the selection handlers fill them in later.
                ViewState("code_status") = ""
                ViewState("uk_status") = ""
                ViewState("short_name_status") = ""
                ViewState("edit_status") = ""

                ViewState("code_length") = ""
                ViewState("uk_name_length") = ""
                ViewState("short_name_length") = ""
                ViewState("Lookup_Value_Length") = ""
                ViewState("Global_status") = ""
                ViewState("edit_status") = ""

                ' Names are fetched for the session's LocationId. Besides the id, each valuefield
                ' here holds the flags that the selection handlers read at positions 1 to 5.
                Dim par_namea As DataTable = parameter_class.get_lookup_namea(Session("LocationId"))

                fncFillDropDownListWithDt(ddl_parameter_type, par_namea, "Lookup_Name", "valuefield", "")

                Dim nodea As RadTreeNode
                nodea = New RadTreeNode
                nodea.Value = "0"
                nodea.Text = "Parameter"
                Par_tree.Nodes.Add(nodea)

                For Each par_namea_row As DataRow In par_namea.Rows
                    Dim node As RadTreeNode
                    node = New RadTreeNode
                    node.Value = par_namea_row("valuefield").ToString()
                    node.Text = par_namea_row("Lookup_Name").ToString()
                    ' Colours mark the kind of entry: red for a global one, dark red and bold for
                    ' a non-editable one. The second check runs after the first, so an entry that
                    ' is both ends up dark red and bold.
                    If par_namea_row("Lookup_Global_Status") = "Y" Then
                        node.ForeColor = System.Drawing.Color.Red
                    End If
                    If par_namea_row("Lookup_Editable_Status") = "N" Then
                        node.ForeColor = System.Drawing.Color.DarkRed
                        node.Font.Bold = True
                    End If
                    Par_tree.Nodes(0).Nodes.Add(node)
                Next

                Par_tree.ExpandAllNodes()
                btn_add.Visible = False

                If Request("pid") <> "" Then

                    For i As Integer = 0 To Par_tree.Nodes(0).Nodes.Count - 1

                        Dim tree_node() As String = Par_tree.Nodes(0).Nodes(i).Value.Split("~"c)
                        If tree_node(0) = Request("pid").ToString Then
                            Par_tree.Nodes(0).Nodes(i).Selected = True
                            Exit For
                        End If
                    Next
                    btn_load_Click(btn_load, Nothing)
                Else

                    Panel1.Style.Add("display", "none")
                End If
                ' Runs last so the role rights decide which action buttons are visible. In srvr
                ' "Y" mode with a pid, btn_load_Click already calls it.
                SetActions()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Must run before anything else in a request, since every handler uses parameter_class and
    ''' SetActions uses objCommon.
    ''' </summary>
    Protected Sub form_initialization()

        parameter_class = New clsParameters()
        objCommon = New clsCommon()

    End Sub

    ''' <summary>
    ''' Loads one lookup's settings and values and records its field limits in ViewState for
    ''' RowDataBound. It then binds grid_parameter and returns how many grid rows were rendered,
    ''' which is 0 when there are no values.
    ''' </summary>
    Protected Function fill_grid(ByVal id As Integer, Optional ByVal global_flag As Boolean = False) As Integer

        Dim grid_count As Integer = 0

        ' Only the first row of the settings table is read. A null limit becomes a default: 99 for
        ' the code and UK lengths, 9 for the short-name and value lengths. If no row comes back,
        ' all four become 99. For example, a null Lookup_Short_Name_Length with a
        ' Lookup_Code_Length of 5 gives short-name boxes with MaxLength 9 and code boxes with
        ' MaxLength 5.
        Dim dt As DataTable = parameter_class.get_lookup_id(id, False)

        '''' -------------  Code Length ----------------------------

        If dt.Rows.Count > 0 Then

            If DBNull.Value.Equals(dt.Rows(0)("Lookup_Code_Length")) Then
                ViewState("code_length") = 99
            Else
                ViewState("code_length") = CType(dt.Rows(0)("Lookup_Code_Length"), Integer)
            End If


            If DBNull.Value.Equals(dt.Rows(0)("Lookup_UK_Length")) Then
                ViewState("uk_name_length") = 99
            Else
                ViewState("uk_name_length") = CType(dt.Rows(0)("Lookup_UK_Length"), Integer)
            End If


            If DBNull.Value.Equals(dt.Rows(0)("Lookup_Short_Name_Length")) Then
                ViewState("short_name_length") = 9
            Else
                ViewState("short_name_length") = CType(dt.Rows(0)("Lookup_Short_Name_Length"), Integer)
            End If


            If DBNull.Value.Equals(dt.Rows(0)("Lookup_Value_Length")) Then
                ViewState("Lookup_Value_Length") = 9
            Else
                ViewState("Lookup_Value_Length") = CType(dt.Rows(0)("Lookup_Value_Length"), Integer)
            End If

        Else
            ViewState("code_length") = 99
            ViewState("uk_name_length") = 99
            ViewState("short_name_length") = 99
            ViewState("Lookup_Value_Length") = 99
        End If


        ' hid_global holds "True" only after a srvr "Y" first load, and it keeps that value across
        ' postbacks. So in that mode every call loads global values, even when the caller passes
        ' False, as Par_tree_NodeClick does. The "Y" written to hid_global for a global parameter
        ' does not match this test.
        If hid_global.Value = "True" Then
            global_flag = True
        End If


        Dim dtr As DataTable
        If Not global_flag Then
            dtr = parameter_class.get_values(id, False)
        Else
            dtr = parameter_class.get_values(id, True)
        End If

        ' The bound table is kept in ViewState because RowDataBound reads row statuses from it and
        ' btn_reldelete_Click removes rows from it. An empty result stores "" and binds Nothing
        ' instead.
        If dtr.Rows.Count > 0 Then
            ViewState("grid_table") = dtr
            grid_parameter.DataSource = dtr
            grid_parameter.DataBind()

        Else

            ViewState("grid_table") = ""
            grid_parameter.DataSource = Nothing
            grid_parameter.DataBind()

        End If

        fill_grid = grid_parameter.Rows.Count

    End Function

    ''' <summary>
    ''' Works like Par_tree_NodeClick but for the dropdown. Index 0 is skipped; any other item sets
    ''' lookup_id and reloads the grid.
    ''' </summary>
    Protected Sub ddl_parameter_type_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddl_parameter_type.SelectedIndexChanged

        If Not ddl_parameter_type.SelectedIndex = 0 Then

            If Request("srvr").ToString = "Y" Then
                ' In srvr "Y" mode only the id part of the value is used, and no column locks
                ' apply.
                Dim arrStr() As String = ddl_parameter_type.SelectedValue.Split("~"c)
                ViewState("lookup_id") = arrStr(0)
                fill_grid(CType(arrStr(0), Integer), False)
                btn_add.Visible = True
            Else
                ' The value parts are read by position: 0 is the id, 1 is "N" for non-editable, 2
                ' to 4 are "Y" to lock the code, UK and short-name columns, and 5 is "Y" for a
                ' global entry. For example, "7~Y~Y~N~N~N" gives an editable lookup 7 whose code
                ' column alone is locked.
                Dim arr_tree_vals() As String = ddl_parameter_type.SelectedValue.Split("~"c)
                ViewState("lookup_id") = arr_tree_vals(0)

                ' There are three outcomes. A global entry (part 5 "Y") or a non-editable one
                ' (part 1 "N") makes the grid read-only with saving off; otherwise the column
                ' locks are set. Each branch sets the flags before fill_grid, because the
                ' RowDataBound that fill_grid triggers reads them.
                If Not arr_tree_vals(5) = "Y" Then

                    If Not arr_tree_vals(1) = "N" Then

                        If arr_tree_vals(2) = "Y" Then
                            code_status = 1
                        Else
                            code_status = 0
                        End If

                        If arr_tree_vals(3) = "Y" Then
                            uk_status = 1
                        Else
                            uk_status = 0
                        End If

                        If arr_tree_vals(4) = "Y" Then
                            short_name_status = 1
                        Else
                            short_name_status = 0
                        End If

                        ' The locks are saved in ViewState so btn_add_Click can restore them on a
                        ' later postback. edit_status is cleared to "" because btn_add_Click
                        ' treats an empty value as editable.
                        ViewState("code_status") = code_status
                        ViewState("uk_status") = uk_status
                        ViewState("short_name_status") = short_name_status
                        ViewState("edit_status") = ""
                        fill_grid(CType(arr_tree_vals(0), Integer), False)

                        btn_submit.Enabled = True
                        btn_add.Visible = True
                        btn_index.Visible = False
                        lb_message.Text = "&nbsp;"
                    Else
                        ' edit_status 1 is saved in ViewState so that btn_add_Click keeps the rows
                        ' read-only. The column locks are cleared, since every column is locked
                        ' anyway.
                        edit_status = 1
                        ViewState("code_status") = ""
                        ViewState("uk_status") = ""
                        ViewState("short_name_status") = ""
                        ViewState("edit_status") = edit_status
                        lb_message.Text = "Non Editable"
                        hid_edit.Value = "Y" 'use for non editable
                        btn_submit.Enabled = False
                        btn_add.Visible = False
                        btn_index.Enabled = False
                        fill_grid(CType(arr_tree_vals(0), Integer), False)
                    End If
                Else
                    ' globale_status lasts only for this request and makes RowDataBound lock every
                    ' row during the fill_grid below. Global_status in ViewState and hid_global
                    ' "Y" carry the global state into later requests.
                    globale_status = 1
                    edit_status = 1
                    lb_message.Text = "Global Parameter"
                    ViewState("code_status") = ""
                    ViewState("uk_status") = ""
                    ViewState("short_name_status") = ""
                    ViewState("edit_status") = edit_status
                    ViewState("Global_status") = "1"
                    hid_global.Value = "Y"
                    fill_grid(CType(arr_tree_vals(0), Integer), False)
                    btn_submit.Enabled = False
                    btn_add.Visible = False
                    btn_index.Enabled = False
                End If

            End If

            ' Keeps the chosen item's text in a hidden field and registers the hid_div script, so
            ' the client side can update its display after the postback.
            hid_ddl_select.Value = ddl_parameter_type.Items(ddl_parameter_type.SelectedIndex).Text

            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "sho_hid = true; hid_div();", True)

        End If

    End Sub
    ''' <summary>
    ''' Shows action buttons according to the current role's rights on this screen. Submit and index
    ''' are hidden first and come back only if a matching right row is read. An insert right also
    ''' shows the add button; an update right does not.
    ''' </summary>
    Private Sub SetActions()
        btn_submit.Visible = False
        btn_index.Visible = False
        Dim dr As SqlDataReader
        ' The screen id differs by mode, so the global screen and the per-location screen have
        ' separate rights.
        If Request("srvr").ToString() = "Y" Then
            dr = objCommon.GetUserActionRights(ModComm.ScreenId.parameter_global, Session("UserRoleId"))
        Else
            dr = objCommon.GetUserActionRights(ModComm.ScreenId.Parameter, Session("UserRoleId"))
        End If

        While dr.Read
            If dr("Action_Id") = Action.ActionInsert Then
                btn_submit.Visible = True
                btn_add.Visible = True
                btn_index.Visible = True
                ' Outside srvr "Y", any label text other than "&nbsp;", such as "Non Editable" or
                ' "Global Parameter", keeps submit and index disabled when srvr is "N". In srvr
                ' "Y" both are enabled. For any other srvr value, only visibility changes. Both
                ' sides of the non-short-circuit And are always evaluated.
                If Not lb_message.Text = "&nbsp;" And Request("srvr").ToString() = "N" Then
                    btn_submit.Enabled = False
                    btn_index.Enabled = False
                ElseIf Request("srvr").ToString() = "Y" Then

                    btn_submit.Enabled = True
                    btn_index.Enabled = True
                End If

            End If
            If dr("Action_Id") = Action.ActionUpdate Then
                btn_submit.Visible = True
                btn_index.Visible = True
                If Not lb_message.Text = "&nbsp;" And Request("srvr").ToString() = "N" Then
                    btn_submit.Enabled = False
                    btn_index.Enabled = False
                ElseIf Request("srvr").ToString() = "Y" Then

                    btn_submit.Enabled = True
                    btn_index.Enabled = True
                End If
            End If
        End While
        dr.Close()
    End Sub
    ''' <summary>
    ''' Saves every grid row through update_para. Only a result above 0 shows the success box, whose
    ''' second argument is the page address to return to; a result of -2 or 0 shows nothing.
    ''' </summary>
    Protected Sub btn_submit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_submit.Click

        Dim update_Status As Integer = 0

        update_Status = update_para()

        If update_Status > 0 Then
            ' srvr is encoded with JavaScriptStringEncode because it is placed inside a
            ' single-quoted string in the script.
            Dim stb As String = "ShowMsgBoxOnSuccess('Data Saved Successfully','Parameter.aspx?srvr=" + HttpUtility.JavaScriptStringEncode(Request("srvr").ToString()) + "');"
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", stb, True)
        End If

    End Sub

    ''' <summary>
    ''' Runs for each grid row during DataBind. It decides which boxes may be edited, sets the
    ''' status checkbox and sets each box's maximum length. It reads the page fields, so callers
    ''' must set them first.
    ''' </summary>
    Protected Sub grid_parameter_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_parameter.RowDataBound
        Dim dt As New DataTable
        ' Statuses come from the table kept in ViewState, indexed by the grid row index. This
        ' relies on the grid having been bound from that same table, as every DataBind in this
        ' page does.
        dt = ViewState("grid_table")
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then


                Dim row As Integer
                If e.Row.RowType = DataControlRowType.DataRow Then
                    row = e.Row.RowIndex
                    ' The checks run in order. A global entry locks every column and the checkbox.
                    ' Otherwise edit_status 1 does the same and also writes the flag into the
                    ' row's hid_edit_status. Otherwise only the columns flagged in code_status,
                    ' uk_status and short_name_status are locked, and the checkbox stays usable.
                    If Not globale_status = 1 Then
                        ' Condition Manage Edit/Non Edit Rows
                        If edit_status = 1 Then
                            CType(e.Row.FindControl("txt_grid_code"), TextBox).Enabled = False
                            CType(e.Row.FindControl("txt_grid_name"), TextBox).Enabled = False
                            CType(e.Row.FindControl("txt_grid_uk_name"), TextBox).Enabled = False
                            CType(e.Row.FindControl("txt_grid_short_name"), TextBox).Enabled = False
                            CType(e.Row.FindControl("hid_edit_status"), HiddenField).Value = edit_status
                            ' Status "N" shows as a checked box. btn_add_Click and update_para map
                            ' a checked box back to "N" and an unchecked one to "Y".
                            If dt.Rows(row)("Status") = "N" Then
                                CType(e.Row.FindControl("chkStatus"), CheckBox).Checked = True
                            End If
                            CType(e.Row.FindControl("chkStatus"), CheckBox).Enabled = False
                        Else
                            If code_status = 1 Then
                                CType(e.Row.FindControl("txt_grid_code"), TextBox).Enabled = False
                            End If
                            If uk_status = 1 Then
                                CType(e.Row.FindControl("txt_grid_uk_name"), TextBox).Enabled = False
                            End If
                            If short_name_status = 1 Then
                                CType(e.Row.FindControl("txt_grid_short_name"), TextBox).Enabled = False
                            End If
                            If dt.Rows(row)("Status") = "N" Then
                                CType(e.Row.FindControl("chkStatus"), CheckBox).Checked = True
                            End If

                        End If
                    Else
                        CType(e.Row.FindControl("txt_grid_code"), TextBox).Enabled = False
                        CType(e.Row.FindControl("txt_grid_name"), TextBox).Enabled = False
                        CType(e.Row.FindControl("txt_grid_uk_name"), TextBox).Enabled = False
                        CType(e.Row.FindControl("txt_grid_short_name"), TextBox).Enabled = False
                        If dt.Rows(row)("Status") = "N" Then
                            CType(e.Row.FindControl("chkStatus"), CheckBox).Checked = True
                        End If
                        CType(e.Row.FindControl("chkStatus"), CheckBox).Enabled = False
                    End If

                    '''' ----------------- Length Validation ------------------------------------

                    CType(e.Row.FindControl("txt_grid_name"), TextBox).MaxLength = CType(ViewState("Lookup_Value_Length"), Integer)

                    ' Limits come from the ViewState values stored by fill_grid. Rows bound by
                    ' btn_add_Click or btn_reldelete_Click therefore keep the limits of the last
                    ' loaded lookup.
                    CType(e.Row.FindControl("txt_grid_code"), TextBox).MaxLength = CType(ViewState("code_length"), Integer)
                    CType(e.Row.FindControl("txt_grid_uk_name"), TextBox).MaxLength = CType(ViewState("uk_name_length"), Integer)
                    CType(e.Row.FindControl("txt_grid_short_name"), TextBox).MaxLength = CType(ViewState("short_name_length"), Integer)

                End If

            End If


        End If
    End Sub

    ''' <summary>
    ''' Appends an empty row for a new value while keeping what the user has typed. The grid is read
    ''' back into a fresh table, a blank row is added, and the table is rebound.
    ''' </summary>
    Protected Sub btn_add_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_add.Click

        Dim dt As New DataTable
        Dim row_index As Integer = 0
        dt.Columns.Add("Lookup_Value_Id")
        dt.Columns.Add("Record_Modified_Count")
        dt.Columns.Add("Location_Mst_Id")
        dt.Columns.Add("Lookup_Name_Code")
        dt.Columns.Add("Lookup_Value_Name")
        dt.Columns.Add("Lookup_UK_Spelling")
        dt.Columns.Add("Lookup_Short_Name")
        dt.Columns.Add("Status")

        ' Page fields start at 0 on this postback, so the lock flags are restored from ViewState
        ' before DataBind runs RowDataBound. edit_status is restored when it is set; otherwise the
        ' three column locks are.
        If Not ViewState("edit_status").ToString() = "" Then
            edit_status = CType(ViewState("edit_status"), Integer)
        Else
            code_status = CType(ViewState("code_status"), Integer)
            uk_status = CType(ViewState("uk_status"), Integer)
            short_name_status = CType(ViewState("short_name_status"), Integer)
        End If

        ' Each row is copied from its posted controls rather than from the stored table, so
        ' unsaved edits survive the rebind. The data key gives the value id, and the hidden fields
        ' give the modified count and the location.
        For Each row As GridViewRow In grid_parameter.Rows

            Dim dtrw As DataRow
            dtrw = dt.NewRow()

            dtrw("Lookup_Value_Id") = grid_parameter.DataKeys(row.RowIndex).Value
            dtrw("Record_Modified_Count") = CType(row.FindControl("hid_record_count"), HiddenField).Value
            dtrw("Location_Mst_Id") = CType(row.FindControl("hid_loc_id"), HiddenField).Value
            dtrw("Lookup_Name_Code") = CType(row.FindControl("txt_grid_code"), TextBox).Text
            dtrw("Lookup_Value_Name") = CType(row.FindControl("txt_grid_name"), TextBox).Text
            dtrw("Lookup_UK_Spelling") = CType(row.FindControl("txt_grid_uk_name"), TextBox).Text
            dtrw("Lookup_Short_Name") = CType(row.FindControl("txt_grid_short_name"), TextBox).Text

            If CType(row.FindControl("chkStatus"), CheckBox).Checked Then
                dtrw("Status") = "N"
            Else
                dtrw("Status") = "Y"
            End If


            dt.Rows.Add(dtrw)

        Next


        ' A new row is added only when the last row has both a code and a name, so repeated clicks
        ' do not stack blank rows. For example, a last row with a code but an empty name adds
        ' nothing and just rebinds. An empty grid always gets one row.
        If grid_parameter.Rows.Count > 0 Then

            If Not CType(grid_parameter.Rows(grid_parameter.Rows.Count - 1).FindControl("txt_grid_code"), TextBox).Text = "" And Not CType(grid_parameter.Rows(grid_parameter.Rows.Count - 1).FindControl("txt_grid_name"), TextBox).Text = "" Then
                Dim dtrw1 As DataRow
                dtrw1 = dt.NewRow()

                ' Id 0 marks the row as new. update_para sends such a row as an "Insert", and
                ' btn_reldelete_Click removes it by position without recording it.
                dtrw1("Lookup_Value_Id") = 0
                dtrw1("Record_Modified_Count") = 1
                dtrw1("Location_Mst_Id") = Session("LocationId").ToString
                dtrw1("Lookup_Name_Code") = ""
                dtrw1("Lookup_Value_Name") = ""
                dtrw1("Lookup_UK_Spelling") = ""
                dtrw1("Lookup_Short_Name") = ""
                dtrw1("Status") = "Y"

                dt.Rows.Add(dtrw1)
            End If
        Else
            Dim dtrw2 As DataRow
            dtrw2 = dt.NewRow()


            dtrw2("Lookup_Value_Id") = 0
            dtrw2("Record_Modified_Count") = 1

            dtrw2("Location_Mst_Id") = Session("LocationId").ToString
            dtrw2("Lookup_Name_Code") = ""
            dtrw2("Lookup_Value_Name") = ""
            dtrw2("Lookup_UK_Spelling") = ""
            dtrw2("Lookup_Short_Name") = ""
            dtrw2("Status") = "Y"
            dt.Rows.Add(dtrw2)
        End If

            ViewState("grid_table") = dt
            grid_parameter.DataSource = dt
            grid_parameter.DataBind()
            ' The last row's code box is enabled and focused even when the code column is locked,
            ' so a new code can be typed.
            CType(grid_parameter.Rows(grid_parameter.Rows.Count - 1).FindControl("txt_grid_code"), TextBox).Enabled = True
            CType(grid_parameter.Rows(grid_parameter.Rows.Count - 1).FindControl("txt_grid_code"), TextBox).Focus()


            Panel1.Style.Add("display", "block")

    End Sub

    ''' <summary>
    ''' Opens the index page for the selected tree node. It passes the node's id, passes srvr as
    ''' pageid, and adds isGlobal=True when hid_global is "True".
    ''' </summary>
    Protected Sub btn_index_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_index.Click

        Dim arr_tree_vals() As String = Par_tree.SelectedValue.Split("~"c)
        If hid_global.Value = "True" Then

            Response.Redirect("parameter_index.aspx?page=1&pid=" + arr_tree_vals(0) + "&pageid=" + Request("srvr").ToString + "&isGlobal=True")
        Else

            Response.Redirect("parameter_index.aspx?page=1&pid=" + arr_tree_vals(0) + "&pageid=" + Request("srvr").ToString)
        End If

    End Sub

    ''' <summary>
    ''' Loads the selected tree node. If the lookup has a group, its members go into ddl_groupe and
    ''' the grid is hidden until one is chosen with btn_load1; otherwise the values are loaded into
    ''' the grid. The root node loads nothing and only shows the panel and runs SetActions.
    ''' </summary>
    Protected Sub btn_load_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_load.Click

        Dim record_count As Integer = 0
        ' Cleared first so the group list only ever holds members of the node now being loaded.
        ddl_groupe.Items.Clear()

        If Not Par_tree.SelectedValue = "0" Then

            If Request("srvr").ToString = "Y" Then
                Dim arrStr() As String = Par_tree.SelectedValue.Split("~"c)
                ViewState("lookup_id") = arrStr(0)
                ' Get_Group_id returns 0 when there is no group. Any other number is passed to
                ' get_lookup_id to list the members, with Lookup_Id as each item's value.
                Dim group_count As Integer = parameter_class.Get_Group_id(CType(arrStr(0), Integer), True)

                If Not group_count = 0 Then
                    Dim grp_dt As DataTable = parameter_class.get_lookup_id(group_count, True)
                    If grp_dt.Rows.Count > 0 Then fncFillDropDownListWithDt(ddl_groupe, grp_dt, "Lookup_Name", "Lookup_Id", "")

                    If ddl_groupe.Items.Count > 0 Then
                        ' SetActions runs before the lines below so that these disables and hides
                        ' win over whatever the rights would show. The handler then exits,
                        ' skipping the SetActions call at the end.
                        SetActions()
                        ddl_groupe.Visible = True
                        btn_load1.Visible = True
                        grid_parameter.DataSource = Nothing
                        grid_parameter.DataBind()
                        grid_parameter.Visible = False
                        btn_reset.Enabled = False
                        lb_message.Visible = False
                        btn_submit.Enabled = False
                        btn_add.Visible = False
                        btn_delete.Visible = False
                        btn_index.Enabled = False
                        Panel1.Style.Add("display", "none")
                        lb_group.Visible = True
                        Exit Sub

                    Else
                        ddl_groupe.Visible = False
                        lb_group.Visible = False
                    End If
                End If
                ' Passing True loads global values. fill_grid would force the flag anyway, because
                ' hid_global is "True" in this mode.
                record_count = fill_grid(CType(arrStr(0), Integer), True)

                btn_add.Visible = True
                btn_delete.Visible = True
                grid_parameter.Visible = True
                btn_reset.Enabled = True
                lb_message.Visible = True
                btn_submit.Enabled = True
                btn_index.Enabled = True

                If ddl_groupe.Items.Count > 0 Then
                    ddl_groupe.Visible = True
                    lb_group.Visible = True
                    btn_load1.Visible = True
                Else
                    ddl_groupe.Visible = False
                    lb_group.Visible = False
                    btn_load1.Visible = False
                End If
            Else
                ' Uses the same value layout and the same three outcomes as
                ' ddl_parameter_type_SelectedIndexChanged, with a group check added before the
                ' grid is filled.
                Dim arr_tree_vals() As String = Par_tree.SelectedValue.Split("~"c)
                ViewState("lookup_id") = arr_tree_vals(0)
                If Not arr_tree_vals(5) = "Y" Then

                    If Not arr_tree_vals(1) = "N" Then
                        If arr_tree_vals(2) = "Y" Then
                            code_status = 1
                        Else
                            code_status = 0
                        End If

                        If arr_tree_vals(3) = "Y" Then
                            uk_status = 1
                        Else
                            uk_status = 0
                        End If

                        If arr_tree_vals(4) = "Y" Then
                            short_name_status = 1
                        Else
                            short_name_status = 0
                        End If

                        ViewState("code_status") = code_status
                        ViewState("uk_status") = uk_status
                        ViewState("short_name_status") = short_name_status
                        ViewState("edit_status") = ""
                        Dim group_count As Integer = parameter_class.Get_Group_id(CType(arr_tree_vals(0), Integer), False)

                        If Not group_count = 0 Then
                            Dim grp_dt As DataTable = parameter_class.get_lookup_id(CType(group_count, Integer), False)
                            If grp_dt.Rows.Count > 0 Then fncFillDropDownListWithDt(ddl_groupe, grp_dt, "Lookup_Name", "Lookup_Id", "")

                            If ddl_groupe.Items.Count > 0 Then

                                ddl_groupe.Visible = True
                                btn_load1.Visible = True
                                grid_parameter.DataSource = Nothing
                                grid_parameter.DataBind()
                                grid_parameter.Visible = False
                                btn_reset.Visible = False
                                lb_message.Visible = False
                                lb_group.Visible = True

                                Panel1.Style.Add("display", "none")
                                ' Called before Exit Sub, since the SetActions call at the end of
                                ' the handler is skipped on this path.
                                SetActions()
                                Exit Sub

                            End If

                        End If

                        record_count = fill_grid(CType(arr_tree_vals(0), Integer), False)
                        grid_parameter.Visible = True
                        ddl_groupe.Visible = False
                        btn_load1.Visible = False
                        lb_group.Visible = False
                        btn_reset.Enabled = True
                        btn_submit.Enabled = True
                        btn_add.Visible = True
                        btn_delete.Visible = True
                        btn_index.Visible = True
                        btn_index.Enabled = True
                        lb_message.Text = "&nbsp;"

                        If ddl_groupe.Items.Count > 0 Then
                            ddl_groupe.Visible = True
                            lb_group.Visible = True
                        End If
                    Else
                        ' For a non-editable entry the grid is still filled so the values can be
                        ' seen, but adding, deleting, index and saving are hidden or turned off.
                        ' When srvr is "N", the SetActions call at the end keeps submit disabled,
                        ' because the label is no longer "&nbsp;".
                        edit_status = 1
                        btn_add.Visible = False
                        btn_delete.Visible = False
                        ViewState("code_status") = ""
                        ViewState("uk_status") = ""
                        ViewState("short_name_status") = ""
                        ViewState("edit_status") = edit_status
                        lb_message.Text = "Non Editable"
                        hid_edit.Value = "Y" 'use for non editable
                        btn_submit.Enabled = False
                        btn_add.Visible = False
                        btn_delete.Visible = False
                        btn_index.Visible = False
                        record_count = fill_grid(CType(arr_tree_vals(0), Integer), False)
                        grid_parameter.Visible = True
                        btn_reset.Visible = True
                        lb_message.Visible = True
                        ddl_groupe.Visible = False
                        btn_load1.Visible = False
                        lb_group.Visible = False
                    End If
                Else

                    ' For a global entry the flags are set before fill_grid so that RowDataBound
                    ' locks every row. Saving, adding and deleting are turned off.
                    globale_status = 1
                    edit_status = 1
                    lb_message.Text = "Global Parameter"
                    ViewState("code_status") = ""
                    ViewState("uk_status") = ""
                    ViewState("short_name_status") = ""
                    ViewState("edit_status") = edit_status
                    ViewState("Global_status") = "1"
                    hid_global.Value = "Y"

                    Dim group_count As Integer = parameter_class.Get_Group_id(CType(arr_tree_vals(0), Integer), False)
                    If Not group_count = 0 Then
                        If ddl_groupe.Items.Count > 0 Then
                            ddl_groupe.Visible = True
                            btn_load1.Visible = True
                            grid_parameter.DataSource = Nothing
                            grid_parameter.DataBind()
                            grid_parameter.Visible = False
                            btn_reset.Visible = False
                            lb_message.Visible = False
                            lb_group.Visible = True
                            btn_delete.Visible = False
                            Panel1.Style.Add("display", "none")
                            SetActions()
                            Exit Sub
                        End If
                    End If

                    record_count = fill_grid(CType(arr_tree_vals(0), Integer), False)
                    grid_parameter.Visible = True
                    btn_reset.Enabled = True
                    lb_message.Visible = True
                    btn_submit.Enabled = False
                    btn_add.Visible = False
                    btn_delete.Visible = False
                    btn_index.Visible = False

                    If ddl_groupe.Items.Count > 0 Then
                        ddl_groupe.Visible = True
                        lb_group.Visible = True
                    End If
                    Panel1.Style.Add("display", "block")
                End If
            End If

        End If
        ' Reached by every path that did not exit early, including the root node. The panel is
        ' shown and the rights are applied last.
        Panel1.Style.Add("display", "block")
        SetActions()
    End Sub

    ''' <summary>
    ''' Loads the group member chosen in ddl_groupe; index 0 is skipped. If that member is itself a
    ''' group, ddl_groupe is replaced by its members and the handler stops, so nested groups are
    ''' walked one level per click.
    ''' </summary>
    Protected Sub btn_load1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_load1.Click

        Dim record_count As Integer = 0
        If Not ddl_groupe.SelectedIndex = 0 Then

            If Request("srvr").ToString = "Y" Then
                Dim arrStr() As String = ddl_groupe.SelectedValue.Split("~"c)
                ' The whole selected value is the id here, since ddl_groupe is filled with
                ' Lookup_Id as its values.
                ViewState("lookup_id") = ddl_groupe.SelectedValue
                Dim group_count As Integer = parameter_class.Get_Group_id(CType(ddl_groupe.SelectedValue, Integer), False)
                If Not group_count = 0 Then
                    Dim grp_dta As DataTable = parameter_class.get_lookup_id(group_count, True)
                    If grp_dta.Rows.Count > 0 Then
                        fncFillDropDownListWithDt(ddl_groupe, grp_dta, "Lookup_Name", "Lookup_Id", "")

                    End If
                    If ddl_groupe.Items.Count > 0 Then
                        Panel1.Style.Add("display", "block")
                        SetActions()
                        Exit Sub

                    End If
                End If
                record_count = fill_grid(CType(ddl_groupe.SelectedValue, Integer), True)
                grid_parameter.Visible = True
                btn_submit.Enabled = True
                btn_add.Visible = True
                btn_index.Enabled = True
                lb_message.Text = "&nbsp;"
                btn_delete.Visible = True

                Panel1.Style.Add("display", "block")
            Else
                Dim arr_tree_vals() As String = ddl_groupe.SelectedValue.Split("~"c)
                ViewState("lookup_id") = ddl_groupe.SelectedValue
                ' Nothing in this request has set these page fields, so the column locks saved
                ' here are 0 and the member's rows load without column locks.
                ViewState("code_status") = code_status
                ViewState("uk_status") = uk_status
                ViewState("short_name_status") = short_name_status
                ViewState("edit_status") = ""

                Dim group_count As Integer = parameter_class.Get_Group_id(CType(ddl_groupe.SelectedValue, Integer), False)
                If Not group_count = 0 Then
                    Dim grp_dta As DataTable = parameter_class.get_lookup_id(group_count, False)
                    If grp_dta.Rows.Count > 0 Then
                        fncFillDropDownListWithDt(ddl_groupe, grp_dta, "Lookup_Name", "Lookup_Id", "")

                    End If
                    If ddl_groupe.Items.Count > 0 Then
                        Panel1.Style.Add("display", "none")
                        grid_parameter.DataSource = Nothing
                        grid_parameter.DataBind()
                        SetActions()
                        Exit Sub

                    End If
                End If


                ' Loads the member's values without the global flag. lookup_id now points at the
                ' member, so update_para saves against it.
                record_count = fill_grid(CType(ddl_groupe.SelectedValue, Integer), False)
                grid_parameter.Visible = True
                btn_delete.Visible = True
                btn_submit.Enabled = True
                btn_add.Visible = True
                btn_index.Enabled = True
                lb_message.Text = "&nbsp;"
                Panel1.Style.Add("display", "block")

            End If

        End If
    End Sub

    ''' <summary>
    ''' Saves each grid row with its own call. It returns -2 if any row returned -2; otherwise it
    ''' returns the result of the last row's call, or 0 when the grid has no rows.
    ''' </summary>
    Public Function update_para() As Integer

        Dim update_Status As Integer = 0
        Dim err_count As Integer = 0
        Dim err_code As String = ""
        For i As Integer = 0 To grid_parameter.Rows.Count - 1
            Dim rec_mod_count As Integer = 0
            Dim objpara As New parameter_value_class
            ' The data key is the value id. An id of 0 means a row added by btn_add_Click and is
            ' sent with row_status "Insert"; any other id is sent as "Update".
            objpara.lookup_Value_Id = grid_parameter.DataKeys(i).Value

            objpara.lookup_Name_Code = FormatCharData(CType(grid_parameter.Rows(i).FindControl("txt_grid_code"), TextBox).Text).ToString()
            objpara.lookup_Value_Name = FormatCharData(CType(grid_parameter.Rows(i).FindControl("txt_grid_name"), TextBox).Text).ToString()
            objpara.lookup_UK_Spelling = FormatCharData(CType(grid_parameter.Rows(i).FindControl("txt_grid_uk_name"), TextBox).Text).ToString()
            objpara.lookup_Short_Name = FormatCharData(CType(grid_parameter.Rows(i).FindControl("txt_grid_short_name"), TextBox).Text).ToString()

            ' The modified count sent is the row's hidden count plus one, so "3" becomes 4. An
            ' empty hidden value becomes 1.
            If CType(grid_parameter.Rows(i).FindControl("hid_record_count"), HiddenField).Value = "" Then
                rec_mod_count = 1
            Else
                rec_mod_count = CType(CType(grid_parameter.Rows(i).FindControl("hid_record_count"), HiddenField).Value, Integer) + 1

            End If
            objpara.rec_mod_count = rec_mod_count
            ' Location, user and machine come from the session, and lookup_id comes from ViewState
            ' as set by the last load or selection. The save therefore targets the lookup the grid
            ' was loaded for.
            objpara.location_Mst_Id = CType(Session("LocationId"), Integer)
            objpara.modified_by = Session("User_Name")
            objpara.Machine_Name = Session("MACHINE_NAME").ToString
            objpara.entered_by = Session("User_Name")

            objpara.lookup_Id = CType(ViewState("lookup_id"), Integer)
            If objpara.lookup_Value_Id = 0 Then
                objpara.row_status = "Insert"
            Else
                objpara.row_status = "Update"
            End If

            If Request("srvr").ToString = "Y" Then
                objpara.gloabl_status = "Y"
            Else
                objpara.gloabl_status = "N"
            End If

            ' A checked status box is saved as "N" and an unchecked one as "Y", matching how
            ' RowDataBound displays them.
            If CType(grid_parameter.Rows(i).FindControl("chkStatus"), CheckBox).Checked Then
                objpara.status = "N"
            Else
                objpara.status = "Y"
            End If

            '''---------- call class and pass values -------------------
            If Request("srvr").ToString = "Y" Then
                ' srvr "Y" saves through update_parameter_global with gloabl_status "Y"; other
                ' modes use update_parameter with "N".
                update_Status = parameter_class.update_parameter_global(objpara)
            Else

            update_Status = parameter_class.update_parameter(objpara)
            End If
            ' A -2 from a row is counted, and the row's code is added to a comma list, giving for
            ' example "A1,B2" after two such rows. The loop carries on saving the remaining rows.
            If update_Status = -2 Then
                If err_code = "" Then

                    err_code = CType(grid_parameter.Rows(i).FindControl("txt_grid_code"), TextBox).Text
                Else
                    err_code = err_code + "," + CType(grid_parameter.Rows(i).FindControl("txt_grid_code"), TextBox).Text
                End If
                    err_count += 1

            End If

        Next
        If err_count > 0 Then Return -2
        Return update_Status

    End Function

    ''' <summary>
    ''' Removes the checked rows from the grid. Saved rows (id not 0) are appended to ViewState
    ''' delete_row as "id~count" entries joined by commas, such as "12~3,15~1", and are taken out of
    ''' the stored table by id. Unsaved rows are taken out by position.
    ''' </summary>
    Protected Sub btn_reldelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_reldelete.Click

        ' Works on the table last stored in ViewState, not on the posted boxes. Typed but unsaved
        ' text in the rows that remain is therefore replaced by the stored values on rebind.
        Dim dt As DataTable = ViewState("grid_table")
        Dim removed_rows As Integer = 0
        For j As Integer = 0 To grid_parameter.Rows.Count - 1

            If CType(grid_parameter.Rows(j).FindControl("chk_par_item"), CheckBox).Checked And Not CType(grid_parameter.DataKeys(j).Value, Integer) = 0 Then
                ' The first entry is written without a leading comma; later ones are appended
                ' after one.
                If ViewState("delete_row").ToString.Length = 0 Then
                    ViewState("delete_row") = grid_parameter.DataKeys(j).Value.ToString + "~" + CType(grid_parameter.Rows(j).FindControl("hid_record_count"), HiddenField).Value

                    For i As Integer = 0 To dt.Rows.Count - 1
                        If dt.Rows(i)("Lookup_Value_Id").ToString = grid_parameter.DataKeys(j).Value.ToString Then
                            dt.Rows.RemoveAt(i)
                            removed_rows += 1
                            Exit For
                        End If
                    Next
                Else
                    ViewState("delete_row") = ViewState("delete_row").ToString + "," + grid_parameter.DataKeys(j).Value.ToString + "~" + CType(grid_parameter.Rows(j).FindControl("hid_record_count"), HiddenField).Value
                    For i As Integer = 0 To dt.Rows.Count - 1
                        If dt.Rows(i)("Lookup_Value_Id").ToString = grid_parameter.DataKeys(j).Value.ToString Then
                            dt.Rows.RemoveAt(i)
                            removed_rows += 1
                            Exit For
                        End If
                    Next
                End If
            Else
                ' Unsaved rows all share id 0, so they are removed by index. Each earlier removal
                ' shifts later rows up by one, hence j minus removed_rows. For example, with row 0
                ' saved and checked and row 1 new and checked, row 0 is removed first and row 1 is
                ' then at index 1 - 1 = 0.
                If CType(grid_parameter.DataKeys(j).Value.ToString, Double) = 0 And CType(grid_parameter.Rows(j).FindControl("chk_par_item"), CheckBox).Checked Then
                    dt.Rows.RemoveAt(j - removed_rows)
                    removed_rows += 1
                End If
            End If

        Next

        ' When every row has been removed, one blank new row is added so the grid still renders a
        ' row to type into.
        If dt.Rows.Count = 0 Then
            Dim dtrw2 As DataRow
            dtrw2 = dt.NewRow()


            dtrw2("Lookup_Value_Id") = 0
            dtrw2("Record_Modified_Count") = 1
            dtrw2("Location_Mst_Id") = Session("LocationId").ToString
            dtrw2("Lookup_Name_Code") = ""
            dtrw2("Lookup_Value_Name") = ""
            dtrw2("Lookup_UK_Spelling") = ""
            dtrw2("Lookup_Short_Name") = ""
            dtrw2("Status") = "Y"
            dt.Rows.Add(dtrw2)
        End If
        ViewState("grid_table") = dt
        grid_parameter.DataSource = dt
        grid_parameter.DataBind()

        Panel1.Style.Add("display", "block")

        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "closeMessage();", True)

    End Sub

    ''' <summary>
    ''' Reloads the page with only srvr in the address, dropping pid and all ViewState.
    ''' </summary>
    Protected Sub btn_reset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_reset.Click

        Response.Redirect("Parameter.aspx?srvr=" + Request.QueryString("srvr").ToString())

    End Sub

    ''' <summary>
    ''' Handles a click on any tree node other than the root. It selects the matching dropdown item,
    ''' then loads the grid by the same rules as ddl_parameter_type_SelectedIndexChanged.
    ''' </summary>
    Protected Sub Par_tree_NodeClick(sender As Object, e As Telerik.Web.UI.RadTreeNodeEventArgs) Handles Par_tree.NodeClick

        If Not e.Node.Value = "0" Then


            ' Items and nodes share values, so an exact value match finds the item. If none
            ' matches, the dropdown keeps its current selection.
            For j As Integer = 0 To ddl_parameter_type.Items.Count - 1

                If ddl_parameter_type.Items(j).Value = e.Node.Value Then
                    ddl_parameter_type.SelectedIndex = j
                    Exit For
                End If
            Next

            If Request("srvr").ToString = "Y" Then
                Dim arrStr() As String = e.Node.Value.Split("~"c)
                ViewState("lookup_id") = arrStr(0)
                ' False is passed, but hid_global "True" in this mode makes fill_grid load global
                ' values anyway.
                fill_grid(CType(arrStr(0), Integer), False)
                btn_add.Visible = True
                btn_add.Focus()
                btn_submit.Enabled = True
                btn_reset.Enabled = True
                btn_index.Enabled = True

            Else
                Dim arr_tree_vals() As String = e.Node.Value.Split("~"c)
                ViewState("lookup_id") = arr_tree_vals(0)

                ' Comparing against "0" skips an entry whose id part is 0.
                If ViewState("lookup_id") <> "0" Then
                    If Not arr_tree_vals(5) = "Y" Then

                        If Not arr_tree_vals(1) = "N" Then

                            If arr_tree_vals(2) = "Y" Then
                                code_status = 1
                            Else
                                code_status = 0
                            End If

                            If arr_tree_vals(3) = "Y" Then
                                uk_status = 1
                            Else
                                uk_status = 0
                            End If

                            If arr_tree_vals(4) = "Y" Then
                                short_name_status = 1
                            Else
                                short_name_status = 0
                            End If

                            ViewState("code_status") = code_status
                            ViewState("uk_status") = uk_status
                            ViewState("short_name_status") = short_name_status
                            ViewState("edit_status") = ""
                            fill_grid(CType(arr_tree_vals(0), Integer), False)
                            btn_submit.Enabled = True
                            btn_add.Visible = True
                            btn_add.Focus()
                            btn_reset.Enabled = True
                            btn_submit.Enabled = True
                            lb_message.Text = "&nbsp;"
                            btn_delete.Visible = True
                            btn_index.Enabled = True
                        Else
                            edit_status = 1
                            ViewState("code_status") = ""
                            ViewState("uk_status") = ""
                            ViewState("short_name_status") = ""
                            ViewState("edit_status") = edit_status
                            lb_message.Text = "Non Editable"
                            hid_edit.Value = "Y" 'use for non editable
                            btn_submit.Enabled = False
                            btn_add.Visible = False
                            btn_delete.Visible = False
                            btn_index.Enabled = False
                            btn_reset.Enabled = False
                            fill_grid(CType(arr_tree_vals(0), Integer), False)
                        End If
                    Else
                        globale_status = 1
                        edit_status = 1
                        lb_message.Text = "Global Parameter"
                        ViewState("code_status") = ""
                        ViewState("uk_status") = ""
                        ViewState("short_name_status") = ""
                        ViewState("edit_status") = edit_status
                        ViewState("Global_status") = "1"
                        hid_global.Value = "Y"
                        fill_grid(CType(arr_tree_vals(0), Integer), False)
                        btn_submit.Enabled = False
                        btn_add.Visible = False
                        btn_delete.Visible = False
                        btn_reset.Enabled = False
                        btn_index.Enabled = False
                    End If
                End If
            End If

            hid_ddl_select.Value = ddl_parameter_type.Items(ddl_parameter_type.SelectedIndex).Text

            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "sho_hid = true; hid_div();", True)
        End If


    End Sub

End Class
