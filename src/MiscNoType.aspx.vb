' Maintains misc number types for the session's location and, for each type, which screens show
' it, require it and track its expiry date. Page_Load builds a grid of every screen, plus a tree
' and a dropdown of types. Picking a type by tree click, dropdown, query string or Load runs
' Fill_grid_Values, which ticks the grid rows already linked to that type and stores hidden
' per-row state. Submit runs update_status inside one SQLHelper transaction. If hid_micy_type_id
' is empty, a new type is inserted first; otherwise its issue authority is updated. Then up_status
' inserts, updates or deletes one screen link per grid row, so that hidden field decides between
' new and existing mode for both submit and delete.
Imports ModDb
Imports CALRIVEX.ModComm
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.Common
Imports Telerik.Web.UI
Imports System.Xml.XPath
Imports System.Xml.Serialization

Partial Public Class MiscNoType
    Inherits System.Web.UI.Page
    Private objmaster As clsMaster
    Private machine_name As String = "Machine Name"


    ''' <summary>
    ''' Runs its work only on the first request, because postbacks keep the grid, tree and checkbox
    ''' state in view state. A non-empty Misc_ID in the query string opens that type for editing; an
    ''' absent or empty one leaves the page in new-type mode.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            fill_Mics_Type_Drop()
            ViewState("Mics_type_id") = ""
            Dim all_screens As DataTable = get_all_scrrens()
            ' These columns are not returned by the screen procedure but are read by
            ' mics_grid_RowDataBound. Their "N" and "0" defaults make every freshly bound row
            ' start with all boxes unticked.
            all_screens.Columns.Add("Screen_Misc_No_Type_Status")
            all_screens.Columns.Add("Screen_Mics_Exp_status")
            all_screens.Columns("Screen_Mics_Exp_status").DefaultValue = "N"
            all_screens.Columns("Screen_Misc_No_Type_Status").DefaultValue = "N"
            ViewState("Mics_type_id") = "0"
            all_screens.Columns.Add("Record_Modified_Count")
            all_screens.Columns("Record_Modified_Count").DefaultValue = "0"
            all_screens.Columns.Add("Misc_Number_Type_Id")
            all_screens.Columns("Misc_Number_Type_Id").DefaultValue = "0"
            objmaster = New clsMaster
            Dim dt_mics_type As DataTable = clsMaster.getMics_type("", 3)
            Dim i As Integer
            ' Root node with value 0 acts only as a heading; mics_type_tree_NodeClick ignores a
            ' click on it because of that 0.
            Dim parent As New Telerik.Web.UI.RadTreeNode
            parent.Value = 0
            parent.Text = "Misc. No. Type"
            mics_type_tree.Nodes.Add(parent)
            ' Each type row becomes a child of the root, with COL1 as its node value (the id later
            ' put in hid_micy_type_id) and COL2 as its label.
            For i = 0 To dt_mics_type.Rows.Count - 1
                Dim childnode As New Telerik.Web.UI.RadTreeNode
                childnode.Value = dt_mics_type.Rows(i)("COL1").ToString()
                childnode.Text = dt_mics_type.Rows(i)("COL2").ToString()
                mics_type_tree.Nodes(0).Nodes.Add(childnode)
            Next
            mics_type_tree.ExpandAllNodes()
            ' The grid must be bound before Fill_grid_Values runs below, because that method walks
            ' mics_grid.Rows and DataKeys.
            mics_grid.DataSource = all_screens
            mics_grid.DataBind()

            If Not Request.QueryString("Misc_ID") = "" Then

                ' hid_micy_type_id is the id that submit, delete and Load act on. hidmiscid is
                ' kept only so btn_reset can reload the same type.
                hid_micy_type_id.Value = Request.QueryString("Misc_ID")
                hidmiscid.Value = Request.QueryString("Misc_ID")
                chkPrefix.Checked = False
                If Not hid_micy_type_id.Value = "" Then
                    Fill_grid_Values(hid_micy_type_id.Value)
                    ViewState("Mics_type_id") = ddl_Mics_type.SelectedValue
                    mics_type_tree.FindNodeByValue(hid_micy_type_id.Value).Selected = True

                    ' Rows(0) of the prefix lookup decides the Prefix checkbox: "Y" ticks it, any
                    ' other value clears it, and a DBNull or no row at all leaves it cleared as
                    ' set above.
                    Dim dt As DataTable = getMics_type_prefix(hid_micy_type_id.Value, Session("LocationId"))
                    If dt.Rows.Count > 0 Then
                        If Not IsDBNull(dt.Rows(0)("Prefix")) Then
                            If dt.Rows(0)("Prefix") = "Y" Then
                                chkPrefix.Checked = True
                            Else
                                chkPrefix.Checked = False
                            End If
                        End If
                    End If

                Else

                    ViewState("Mics_type_id") = ""
                    For i = 0 To mics_grid.Rows.Count - 1
                        CType(mics_grid.Rows(i).FindControl("grid_display_check"), CheckBox).Checked = False
                        CType(mics_grid.Rows(i).FindControl("grid_required_check"), CheckBox).Checked = False
                    Next
                    chkPrefix.Checked = False
                End If


                btn_submit.Enabled = True
                ' New and Delete are enabled unless the id, the type name and the issue authority
                ' are all empty.
                If Not (hid_micy_type_id.Value = "" And TextBox1.Text = "" And txt_issu_auth.Text = "") Then
                    btn_new.Enabled = True
                    btn_delete.Enabled = True
                End If
                txt_issu_auth.Focus()
                ' An existing type's name cannot be edited here, because the update path
                ' (update_issue_authority) sends only the issue authority and the prefix flag.
                TextBox1.Enabled = False
            Else
                ' New-type mode: with no id in hid_micy_type_id, a submit inserts a new type, so
                ' New and Delete have nothing to act on yet.
                btn_submit.Enabled = True
                btnLoad.Enabled = True
                btn_new.Enabled = False
                btn_delete.Enabled = False
                Page.Form.DefaultFocus = Me.TextBox1.ClientID
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the type dropdown with Misc_Number_Type as text and Misc_Number_Type_Id as value. When
    ''' the procedure returns no rows, the dropdown is left unchanged.
    ''' </summary>
    Protected Sub fill_Mics_Type_Drop()
        Dim dt As DataTable
        Dim ob(0) As IDbDataParameter
        ob(0) = New SqlClient.SqlParameter("@loc_id ", CInt(Session("loc_id")))
        dt = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_MICS_TYPE_MST_GET_ALL_SP", ob)
        If dt.Rows.Count > 0 Then
            Call fncFillDropDownListWithDt(ddl_Mics_type, dt, "Misc_Number_Type", "Misc_Number_Type_Id", "")
            dt.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Index 0 is treated as "no type chosen": every display and required box is cleared instead of
    ''' loading links. Any other index loads the chosen type's links into the grid.
    ''' </summary>
    Protected Sub ddl_Mics_type_SelectedIndexChanged(sender As Object, e As EventArgs)
        If ddl_Mics_type.SelectedIndex <> 0 Then
            Fill_grid_Values(ddl_Mics_type.SelectedValue)
            ViewState("Mics_type_id") = ddl_Mics_type.SelectedValue
        Else
            Dim i As Integer
            ViewState("Mics_type_id") = ""
            For i = 0 To mics_grid.Rows.Count - 1
                CType(mics_grid.Rows(i).FindControl("grid_display_check"), CheckBox).Checked = False
                CType(mics_grid.Rows(i).FindControl("grid_required_check"), CheckBox).Checked = False
            Next

        End If
    End Sub

    ''' <summary>
    ''' Puts the stored screen links of type id into the grid. Every row is first reset (boxes
    ''' unticked, modify count 0, insert status empty) so that nothing from a previously shown type
    ''' survives. Each detail row is then matched to a grid row by SCREEN_ID against the grid's data
    ''' key. Example: a detail row with SCREEN_ID 7, Screen_Misc_No_Type_Status "Y",
    ''' Screen_Mics_Exp_status "N" and count 3 makes grid row key 7 display-ticked, required-ticked,
    ''' expiry-unticked, with count 3 and insert status "Update".
    ''' </summary>
    Protected Sub Fill_grid_Values(ByVal id As Integer)
        Dim dt_mics_screens_details As DataSet
        Dim ob(0) As IDbDataParameter
        ob(0) = New SqlClient.SqlParameter("@Misc_Number_Type_Id ", id)
        ViewState("Mics_type_id") = id
        Dim k As Integer = 0
        dt_mics_screens_details = SQLHelper.ExecuteDataSet(CommandType.StoredProcedure, "COM_MICS_TYPE_GET_SCREEN_SP", ob)

        Dim i, scr_id As Integer
        Dim j, kk As Integer
        ' Rows without a stored link keep an empty Hid_insert_status, so a later submit inserts
        ' rather than updates them.
        For i = 0 To mics_grid.Rows.Count - 1
            scr_id = mics_grid.DataKeys(i).Value
            CType(mics_grid.Rows(i).FindControl("grid_display_check"), CheckBox).Checked = False
            CType(mics_grid.Rows(i).FindControl("grid_required_check"), CheckBox).Checked = False
            CType(mics_grid.Rows(i).FindControl("chk_exp_date"), CheckBox).Checked = False
            CType(mics_grid.Rows(i).FindControl("hid_modify_count"), HiddenField).Value = 0
            CType(mics_grid.Rows(i).FindControl("Hid_insert_status"), HiddenField).Value = ""
        Next
        ' The name and issue authority are taken from the first detail row only. When the type has
        ' no detail rows, both text boxes keep whatever they held before.
        If dt_mics_screens_details.Tables(0).Rows.Count > 0 Then

            TextBox1.Text = dt_mics_screens_details.Tables(0).Rows(0)("Misc_Number_Type").ToString()
            txt_issu_auth.Text = dt_mics_screens_details.Tables(0).Rows(0)("Issue_Authority").ToString

            For j = 0 To dt_mics_screens_details.Tables(0).Rows.Count - 1
                For k = 0 To mics_grid.Rows.Count - 1
                    kk = mics_grid.DataKeys(k).Value
                    If Not IsDBNull(dt_mics_screens_details.Tables(0).Rows(j)("SCREEN_ID")) Then
                        If dt_mics_screens_details.Tables(0).Rows(j)("SCREEN_ID").ToString = kk Then
                            ' Both hidden values feed update_status: "Update" selects the update
                            ' procedure, and the modify count is sent back as
                            ' @M_Record_Modified_Count.
                            CType(mics_grid.Rows(k).FindControl("hid_modify_count"), HiddenField).Value = dt_mics_screens_details.Tables(0).Rows(j)("Record_Modified_Count").ToString()
                            CType(mics_grid.Rows(k).FindControl("Hid_insert_status"), HiddenField).Value = "Update"
                            If dt_mics_screens_details.Tables(0).Rows(j)("Screen_Misc_No_Type_Status").ToString = "Y" Then
                                CType(mics_grid.Rows(k).FindControl("grid_required_check"), CheckBox).Checked = True
                            End If
                            If dt_mics_screens_details.Tables(0).Rows(j)("Screen_Mics_Exp_status").ToString = "Y" Then
                                CType(mics_grid.Rows(k).FindControl("chk_exp_date"), CheckBox).Checked = True
                            End If
                            ' Any screen present in the details counts as displayed, whatever its
                            ' status flags say.
                            CType(mics_grid.Rows(k).FindControl("grid_display_check"), CheckBox).Checked = True

                        End If
                    End If
                Next
            Next
        End If
        dt_mics_screens_details.Dispose()
        dt_mics_screens_details = Nothing

    End Sub

    ''' <summary>
    ''' Sets checkbox state from the bound row's status columns. A "Y" in Screen_Misc_No_Type_Status
    ''' ticks both the display and required boxes; a "Y" in Screen_Mics_Exp_status ticks the expiry
    ''' box. With the "N" defaults added in Page_Load and btn_new_Click, nothing is ticked at bind
    ''' time.
    ''' </summary>
    Protected Sub mics_grid_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles mics_grid.RowDataBound
        Dim lstrvalue As String
        If e.Row.RowType = DataControlRowType.DataRow Then
            lstrvalue = DataBinder.Eval(e.Row.DataItem, "Screen_Mics_Exp_status").ToString

            If lstrvalue = "Y" Then
                CType(e.Row.FindControl("chk_exp_date"), CheckBox).Checked = True

            End If
            lstrvalue = DataBinder.Eval(e.Row.DataItem, "Screen_Misc_No_Type_Status").ToString()


            If lstrvalue = "Y" Then
                Dim chk_box As CheckBox = CType(e.Row.FindControl("grid_display_check"), CheckBox)
                chk_box.Checked = True
                chk_box = CType(e.Row.FindControl("grid_required_check"), CheckBox)
                chk_box.Checked = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Results of update_status: any positive value reloads the grid for the saved type and shows
    ''' success, -2 shows the duplicate message, and anything else (0 or -1) shows a save failure.
    ''' </summary>
    Protected Sub btn_submit_Click(sender As Object, e As EventArgs) Handles btn_submit.Click
        Dim res As Integer = update_status()
        If res > 0 Then
            ' On an insert, update_status has already copied the new id into hid_micy_type_id, so
            ' the reload shows the newly created type.
            Fill_grid_Values(CInt(hid_micy_type_id.Value))
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Saved Successfully','MiscNoType.aspx');", True)
        ElseIf res = -2 Then
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnError('Duplicate record cannot be saved.');", True)
        Else
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnError('Data Save Failed');", True)
        End If
    End Sub

    ''' <summary>
    ''' Saves the header and all screen links as one transaction opened here. Commands built in
    ''' insert_mics_type, update_issue_authority and up_status attach to SQLHelper.Transaction and
    ''' SQLHelper.igisqlconnection, so they must run between this BeginTransaction and the commit or
    ''' rollback. Any exception, such as a missing session value, rolls back everything and returns
    ''' -1.
    ''' </summary>
    Protected Function update_status() As Integer
        Dim up_value As Integer
        Try
            Dim item As mics_type_screeen
            Dim insert_return As Integer
            Dim i As Integer
            SQLHelper.BeginTransaction()
            If hid_micy_type_id.Value = "" Then

                ' A new type is inserted first because its returned id is the Mics_Number_type_id
                ' of every link row. A result of zero or less (for example -2) is rolled back and
                ' passed straight to the caller.
                insert_return = insert_mics_type()


                If insert_return > 0 Then
                    For i = 0 To mics_grid.Rows.Count - 1
                        item = New mics_type_screeen
                        item.Mics_Number_type_id = insert_return
                        item.Screen_id = CInt(mics_grid.DataKeys(i).Value)
                        If CType(mics_grid.Rows(i).FindControl("grid_display_check"), CheckBox).Checked Then
                            item.Screen_display_status = "Y"
                        End If
                        If CType(mics_grid.Rows(i).FindControl("grid_required_check"), CheckBox).Checked Then
                            item.Screen_required_status = "Y"
                        End If
                        If CType(mics_grid.Rows(i).FindControl("chk_exp_date"), CheckBox).Checked Then
                            item.Expirey_status = "Y"
                        End If
                        ' "INSERT" is not equal to "Update" in up_status's case-sensitive test, so
                        ' every ticked row here goes to the insert procedure.
                        item.Status = "INSERT"
                        up_value = up_status(item)
                        ' A -1 from any row rolls back the whole save, including the newly
                        ' inserted type, and stops the loop.
                        If up_value = -1 Then
                            SQLHelper.RollbackTransaction()
                            Exit For
                        End If
                    Next

                    If Not up_value = -1 Then
                        SQLHelper.CommitTransaction()
                        ' The new id is stored only after the commit, so a failed insert leaves
                        ' the page in new-type mode.
                        hid_micy_type_id.Value = insert_return.ToString()
                        Return up_value
                    End If
                    Return up_value
                Else
                    SQLHelper.RollbackTransaction()
                    Return insert_return
                End If



            Else
                ' The output of update_issue_authority is not examined; only the link results
                ' decide between commit and rollback.
                update_issue_authority(CInt(hid_micy_type_id.Value), txt_issu_auth.Text)
                For i = 0 To mics_grid.Rows.Count - 1
                    item = New mics_type_screeen()
                    ' Only rows that Fill_grid_Values marked as already linked are updated. Every
                    ' other row keeps the default "Insert" status, and up_status inserts it if it
                    ' is ticked for display.
                    If CType(mics_grid.Rows(i).FindControl("Hid_insert_status"), HiddenField).Value = "Update" Then
                        item.Status = "Update"
                    End If
                    item.Mics_Number_type_id = CInt(hid_micy_type_id.Value)
                    item.Screen_id = CInt(mics_grid.DataKeys(i).Value)
                    If CType(mics_grid.Rows(i).FindControl("grid_display_check"), CheckBox).Checked Then
                        item.Screen_display_status = "Y"
                    End If
                    If CType(mics_grid.Rows(i).FindControl("grid_required_check"), CheckBox).Checked Then
                        item.Screen_required_status = "Y"
                    End If
                    If CType(mics_grid.Rows(i).FindControl("chk_exp_date"), CheckBox).Checked Then
                        item.Expirey_status = "Y"
                    End If

                    item.Record_modify_count = CInt(CType(mics_grid.Rows(i).FindControl("hid_modify_count"), HiddenField).Value)
                    up_value = up_status(item)
                    If up_value = -1 Then
                        SQLHelper.RollbackTransaction()
                        Exit For
                    End If
                Next
                ' When a row returned -1, the rollback has already run and control reaches the end
                ' of the function, which returns the Integer default 0.
                If Not up_value = -1 Then
                    SQLHelper.CommitTransaction()
                    Return up_value
                End If
            End If
        Catch ex As Exception
            SQLHelper.RollbackTransaction()
            Return -1
        End Try
    End Function

    Public Function up_status(ByVal k As mics_type_screeen) As Integer

        Dim up_comm As New SqlClient.SqlCommand()
        Dim val As Integer
        up_comm.CommandType = CommandType.StoredProcedure
        up_comm.CommandText = "COM_MICS_TYPE_UPDATE"
        up_comm.Transaction = SQLHelper.Transaction
        up_comm.Connection = SQLHelper.igisqlconnection
        If k.Screen_display_status = "Y" Then
            ' The exact, case-sensitive value "Update" picks the update procedure; any other
            ' status, such as "Insert" or "INSERT", picks the insert procedure.
            If k.Status = "Update" Then
                up_comm.CommandText = "CTL_MISC_NO_TYPE_TO_SCR_MST_UP_SP"
            Else
                up_comm.CommandText = "CTL_MISC_NO_TYPE_TO_SCR_MST_INS_SP"
            End If
            With up_comm.Parameters
                .Add(New SqlParameter("@M_Misc_Number_Type_Id", SqlDbType.Int)).Value = k.Mics_Number_type_id
                .Add(New SqlParameter("@Location_Mst_id", SqlDbType.Int)).Value = CInt(Session("LocationId"))
                .Add(New SqlParameter("@Screen_id", SqlDbType.Int)).Value = k.Screen_id
                .Add(New SqlParameter("@M_Screen_Misc_No_Type_Status", SqlDbType.Char)).Value = k.Screen_required_status
                .Add(New SqlParameter("@Screen_Mics_Exp_status", SqlDbType.VarChar)).Value = k.Expirey_status

                .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = k.Record_modify_count
                .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = Session("User_Name").ToString()
                .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = Session("User_Name").ToString()
                .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = Session("MACHINE_NAME").ToString()
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
            End With
            With up_comm
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With
            up_comm.ExecuteNonQuery()
            val = up_comm.Parameters("@MESSAGE").Value

        ElseIf k.Screen_display_status = "N" Then
            With up_comm.Parameters
                .Add(New SqlParameter("@M_Misc_Number_Type_Id", SqlDbType.Int)).Value = k.Mics_Number_type_id
                .Add(New SqlParameter("@Screen_Id", SqlDbType.Int)).Value = k.Screen_id

            End With
            ' Deleting runs for every unticked row, whether or not a link exists. The row count
            ' from ExecuteNonQuery is the result.
            up_comm.CommandText = "CTL_MISC_NO_TYPE_TO_SCR_MST_DEL_SP"
            val = up_comm.ExecuteNonQuery()
            ' A delete that removed no rows (the screen was never linked) is turned into 1, so
            ' unticked rows count as success. Example: an unticked, unlinked screen gives 0 rows,
            ' which becomes 1.
            If val = 0 Then
                val = 1

            End If

        End If
        up_comm.Dispose()
        up_comm = Nothing

        Return val
    End Function

    ''' <summary>
    ''' Returns every screen. The grid's data keys from this table are used throughout as the
    ''' Screen_id of each link.
    ''' </summary>
    Public Function get_all_scrrens() As DataTable

        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_SCRREN_MST_GET_SP")
    End Function

    Public Function update_issue_authority(ByVal id As Integer, ByVal issue_auth As String) As Integer
        Dim up_comm As New SqlClient.SqlCommand()
        Dim val As Integer
        up_comm.CommandType = CommandType.StoredProcedure
        up_comm.CommandText = "COM_MICS_NUMBER_T_UPDATE_ISSUE"
        up_comm.Transaction = SQLHelper.Transaction
        up_comm.Connection = SQLHelper.igisqlconnection

        With up_comm.Parameters
            .Add(New SqlParameter("@Misc_Number_Type_Id", SqlDbType.Int)).Value = id
            .Add(New SqlParameter("@issue_authority", SqlDbType.VarChar)).Value = issue_auth
            If chkPrefix.Checked = True Then
                .Add(New SqlParameter("@M_Prefix", SqlDbType.VarChar)).Value = "Y"
            Else
                .Add(New SqlParameter("@M_Prefix", SqlDbType.VarChar)).Value = "N"

            End If

            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With

        With up_comm
            .Parameters("@MESSAGE").Direction = ParameterDirection.Output
        End With
        up_comm.ExecuteNonQuery()
        val = up_comm.Parameters("@MESSAGE").Value
        up_comm.Dispose()
        up_comm = Nothing

        Return val
    End Function

    Public Function insert_mics_type() As Integer
        Dim comm As New SqlClient.SqlCommand()
        Dim result As Integer
        comm.CommandType = CommandType.StoredProcedure
        comm.CommandText = "COM_MICS_NUMBER_T_UP_SP"
        comm.Transaction = SQLHelper.Transaction
        comm.Connection = SQLHelper.igisqlconnection
        With comm.Parameters
            .Add(New SqlParameter("@M_Location_Mst_Id ", SqlDbType.Int)).Value = CInt(Session("LocationId"))
            .Add(New SqlParameter("@M_Misc_Number_Type", SqlDbType.VarChar)).Value = FormatCharData(TextBox1.Text).ToString()
            .Add(New SqlParameter("@M_Issue_Authority", SqlDbType.VarChar)).Value = FormatCharData(txt_issu_auth.Text).ToString()
            If chkPrefix.Checked = True Then
                .Add(New SqlParameter("@M_Prefix", SqlDbType.VarChar)).Value = "Y"
            Else
                .Add(New SqlParameter("@M_Prefix", SqlDbType.VarChar)).Value = "N"
            End If

            .Add(New SqlParameter("@M_Status", SqlDbType.VarChar)).Value = "Y"
            .Add(New SqlParameter("@M_Editable_Status", SqlDbType.VarChar)).Value = "Y"
            .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = 0
            .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = Session("User_Name").ToString()
            .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = Session("MACHINE_NAME").ToString()
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        With comm
            .Parameters("@MESSAGE").Direction = ParameterDirection.Output
        End With
        comm.ExecuteNonQuery()
        result = comm.Parameters("@MESSAGE").Value
        comm.Dispose()
        comm = Nothing

        Return result
    End Function

    ''' <summary>
    ''' Switches the page to new-type mode. Clearing hid_micy_type_id makes the next submit take the
    ''' insert path, and rebinding the grid with "N" defaults clears every screen box.
    ''' </summary>
    Protected Sub btn_new_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_new.Click
        hid_micy_type_id.Value = ""
        TextBox1.Text = ""
        Dim all_screens As DataTable = get_all_scrrens()
        all_screens.Columns.Add("Screen_Misc_No_Type_Status")
        all_screens.Columns.Add("Screen_Mics_Exp_status")
        all_screens.Columns("Screen_Mics_Exp_status").DefaultValue = "N"
        all_screens.Columns("Screen_Misc_No_Type_Status").DefaultValue = "N"
        ViewState("Mics_type_id") = "0"
        all_screens.Columns.Add("Record_Modified_Count")
        all_screens.Columns("Record_Modified_Count").DefaultValue = "0"
        all_screens.Columns.Add("Misc_Number_Type_Id")
        all_screens.Columns("Misc_Number_Type_Id").DefaultValue = "0"
        mics_grid.DataSource = all_screens
        mics_grid.DataBind()
        ViewState("New_Status") = True
        btn_submit.Enabled = True
        btnLoad.Enabled = False
        txt_issu_auth.Text = ""
        chkPrefix.Checked = False
        TextBox1.Focus()
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "closeMessage();", True)
    End Sub

    ''' <summary>
    ''' Looks up the Prefix flag of one type at a location. Any exception is swallowed and Nothing
    ''' is returned, so callers get either a table or Nothing.
    ''' </summary>
    Public Shared Function getMics_type_prefix(Optional ByVal id As String = "", Optional ByVal loc_id As Integer = 0) As DataTable
        Try
            Dim sqlParam(1) As IDbDataParameter
            sqlParam(0) = New SqlParameter("@Misc_Type_Id", id)
            sqlParam(1) = New SqlParameter("@location_id", loc_id)

            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_MISC_TYPE_GET_PREFIX_SP", sqlParam)
        Catch ex As Exception

            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reloads the type held in hid_micy_type_id together with its prefix flag. Unlike a tree
    ''' click, it disables New while enabling Delete when any of the id, name or authority is
    ''' filled.
    ''' </summary>
    Private Sub btnLoad_Click(sender As Object, e As EventArgs) Handles btnLoad.Click

        chkPrefix.Checked = False

        ' With no id selected, the display and required boxes are cleared instead; the expiry
        ' boxes and hidden row state are left as they are.
        If Not hid_micy_type_id.Value = "" Then
            Fill_grid_Values(CInt(hid_micy_type_id.Value))
            ViewState("Mics_type_id") = ddl_Mics_type.SelectedValue
            Dim dt As DataTable = getMics_type_prefix(hid_micy_type_id.Value, Session("LocationId"))
            If dt.Rows.Count > 0 Then
                If Not IsDBNull(dt.Rows(0)("Prefix")) Then
                    If dt.Rows(0)("Prefix") = "Y" Then
                        chkPrefix.Checked = True
                    Else
                        chkPrefix.Checked = False
                    End If
                End If
            End If

        Else
            Dim i As Integer
            ViewState("Mics_type_id") = ""
            For i = 0 To mics_grid.Rows.Count - 1
                CType(mics_grid.Rows(i).FindControl("grid_display_check"), CheckBox).Checked = False
                CType(mics_grid.Rows(i).FindControl("grid_required_check"), CheckBox).Checked = False
            Next
            chkPrefix.Checked = False
        End If

        btn_submit.Enabled = True
        If Not (hid_micy_type_id.Value = "" And TextBox1.Text = "" And txt_issu_auth.Text = "") Then
            btn_new.Enabled = False
            btn_delete.Enabled = True
        End If

        TextBox1.Focus()

    End Sub
    Protected Sub btn_delete_Click(sender As Object, e As EventArgs) Handles btn_delete.Click
        If Not hid_micy_type_id.Value = "" Then
            Try
                Dim comm As New SqlClient.SqlCommand
                Dim val As Integer
                SQLHelper.BeginTransaction()
                comm.CommandType = CommandType.StoredProcedure
                comm.CommandText = "COM_MISC_NUMBER_TYPE_MST_DEL_SP"
                comm.Transaction = SQLHelper.Transaction
                comm.Connection = SQLHelper.igisqlconnection
                With comm.Parameters
                    .Add(New SqlParameter("@M_Misc_Number_Type_Id", SqlDbType.Int)).Value = CInt(hid_micy_type_id.Value)
                    .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = CInt(Session("LocationId"))
                    .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
                End With
                With comm
                    .Parameters("@MESSAGE").Direction = ParameterDirection.Output
                End With
                comm.ExecuteNonQuery()
                val = comm.Parameters("@MESSAGE").Value
                SQLHelper.CommitTransaction()
                comm.Dispose()
                comm = Nothing
                If Not val = 1 Then
                    ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnError('Data is being used, Deletion Failed');", True)
                Else
                    ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Deleted Successfully','MiscNoType.aspx');", True)
                End If
            Catch ex As Exception
                SQLHelper.RollbackTransaction()
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnError('Data Deletion failed');", True)
            End Try
        Else
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnError('Select Mics Type'); ", True)
        End If

    End Sub

    Protected Sub mics_type_tree_NodeClick(sender As Object, e As RadTreeNodeEventArgs) Handles mics_type_tree.NodeClick
        ' The root node carries value 0 and is ignored; only child type nodes load a type.
        If Not CInt(e.Node.Value) = 0 Then
            hid_micy_type_id.Value = e.Node.Value
            hidmiscid.Value = hid_micy_type_id.Value
            chkPrefix.Checked = False
            If Not hid_micy_type_id.Value = "" Then
                Fill_grid_Values(hid_micy_type_id.Value)
                ViewState("Mics_type_id") = ddl_Mics_type.SelectedValue
                Dim dt As DataTable = getMics_type_prefix(hid_micy_type_id.Value, Session("LocationId"))
                If dt.Rows.Count > 0 Then
                    If Not IsDBNull(dt.Rows(0)("Prefix")) Then
                        If dt.Rows(0)("Prefix") = "Y" Then
                            chkPrefix.Checked = True
                        Else
                            chkPrefix.Checked = False
                        End If
                    End If
                End If

            Else
                Dim i As Integer
                ViewState("Mics_type_id") = ""
                For i = 0 To mics_grid.Rows.Count - 1
                    CType(mics_grid.Rows(i).FindControl("grid_display_check"), CheckBox).Checked = False
                    CType(mics_grid.Rows(i).FindControl("grid_required_check"), CheckBox).Checked = False
                Next
                chkPrefix.Checked = False
            End If

            btn_submit.Enabled = True
            If Not (hid_micy_type_id.Value = "" And TextBox1.Text = "" And txt_issu_auth.Text = "") Then
                btn_new.Enabled = True
                btn_delete.Enabled = True
            End If
            txt_issu_auth.Focus()
            ' The name box is locked once an existing type is chosen, matching the update path
            ' that never sends the name.
            TextBox1.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Reloads the page. A hidmiscid other than "0" reopens that type through the query string. An
    ''' empty hidmiscid produces "Misc_ID=" with no value, which Page_Load treats as no selection
    ''' and so opens new-type mode.
    ''' </summary>
    Protected Sub btn_reset_Click(sender As Object, e As EventArgs) Handles btn_reset.Click
        If Not hidmiscid.Value = "0" Then
            Response.Redirect("MiscNoType.aspx?Misc_ID=" & hidmiscid.Value)
        Else
            Response.Redirect("MiscNoType.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Carries one grid row's link state from update_status to up_status. The three Char flags
    ''' default to "N" and become "Y" only when the matching box is ticked, and Status defaults to
    ''' "Insert" unless the row was marked "Update".
    ''' </summary>
    Public Class mics_type_screeen
        Public Mics_Number_type_id As Integer = 0
        Public Screen_id As Integer
        Public Screen_display_status As Char = "N"
        Public Screen_required_status As Char = "N"
        Public Expirey_status As Char = "N"
        Public Record_modify_count As Integer = 0
        Public Status As String = "Insert"
    End Class
    Public Class Mics_Number_Type
        Public Mics_Number_type As String
        Public issue_authority As String
        Public edit_status As Char = "Y"
        Public status As Char = "Y"
        Public record_modify_count As Integer = 0
    End Class
End Class
