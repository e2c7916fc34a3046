Imports Telerik.Web.UI
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Public Class User_Group
    Inherits Page
    Dim mclsUserRole As clsUserRole
    Dim objCommon As clsCommon = New clsCommon()
    ''' <summary>
    ''' UserRoleID starts at -11 on every request and is overwritten from the query string, a tree
    ''' click, or lblUserID inside getUserRole; getSelectedUser and getSelectedOverride copy
    ''' whatever it holds at that moment into each link record.
    ''' </summary>
    Dim UserRoleID As Integer = -11
    ''' <summary>
    ''' access is set to 1 only when SetActions reads the insert right, so the New button shows only
    ''' if the insert row comes before the update row in the same reader loop.
    ''' </summary>
    Private access As Integer = 0
    ''' <summary>
    ''' canDelete is recomputed by SetActions on every request, and Page_Load runs before control
    ''' events, so btnHidDelete_Click sees the current delete right.
    ''' </summary>
    Private canDelete As Boolean = False

    ''' <summary>
    ''' On the first request this builds the role tree and the user grid, and opens a role given in
    ''' the query string; on every request, postbacks included, SetActions runs last to set button
    ''' visibility.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        fncInitializeConn()

        If Not Page.IsPostBack Then
            ' A hidUserId of 0 means no role is selected; SaveUserRole and SetActions treat a
            ' nonzero value as editing an existing role.
            hidUserId.Value = 0
            loadUsers()
            btnDelete.Enabled = False
            btnNew.Enabled = False
            ' Each role becomes a child of one root node with value "0", and NodeClick ignores
            ' value 0, so clicking the root loads nothing.
            Dim dt As DataTable = mclsUserRole.GetUserRole1(0, "")
            Dim userRoleRoot As New RadTreeNode
            userRoleRoot.Value = "0"
            userRoleRoot.Text = "User Group"
            RadTreeView1.Nodes.Add(userRoleRoot)
            For i As Integer = 0 To (dt.Rows.Count - 1)
                Dim userRole As New RadTreeNode
                userRole.Value = dt.Rows(i).Item("UserRoleId").ToString
                userRole.Text = dt.Rows(i).Item("UserRoleName").ToString
                RadTreeView1.Nodes(0).Nodes.Add(userRole)

            Next
            RadTreeView1.ExpandAllNodes()
            ' A positive UserRoleId in the query string opens that role for editing; for example
            ' ?UserRoleId=0 or no parameter leaves the blank form.
            If Request("UserRoleId") > 0 Then
                UserRoleID = Request("UserRoleID")
                hidUserId.Value = Request("UserRoleId")
                setUserRole(UserRoleID)
                ' setUsers only ticks rows that already exist, so it must follow loadUsers above.
                setUsers(UserRoleID)
                btnDelete.Enabled = True
                txtGroupName.Enabled = False
                txtDescription.Focus()
                btnNew.Enabled = True
                RadTreeView1.FindNodeByValue(CDbl(Request("UserRoleId"))).Selected = True
            End If
            Me.Page.Form.DefaultFocus = txtGroupName.ClientID
        End If
        SetActions()
    End Sub

#Region "User Defined Function"

    ''' <summary>
    ''' Fresh helper objects are created each request; this has to run before any other method,
    ''' since they all call mclsUserRole or objCommon.
    ''' </summary>
    Private Sub fncInitializeConn()
        mclsUserRole = New clsUserRole
        objCommon = New clsCommon
    End Sub

    ''' <summary>
    ''' Hides all four action buttons, then reads the rights rows for this screen and turns buttons
    ''' back on per action id; if there are no rows at all, the user is redirected to HomePG.aspx.
    ''' </summary>
    Private Sub SetActions()
        btnNew.Visible = False
        btnSubmit.Visible = False
        btnReset.Visible = False
        btnDelete.Visible = False
        canDelete = False
        Dim drActions As SqlClient.SqlDataReader
        ' The rights are keyed by the session's UserRoleId, which is the logged-in user's role and
        ' not the role being edited in hidUserId.
        drActions = objCommon.GetUserActionRights(ModComm.ScreenId.UserGroup, Session("UserRoleId"))
        If Not drActions.HasRows Then
            drActions.Close()
            Response.Redirect("HomePG.aspx")
        Else
            While drActions.Read
                ' Trace: an insert row shows Submit and Reset and sets access to 1; a later update
                ' row with hidUserId nonzero also shows them and adds New; a delete row shows
                ' Delete and sets canDelete.
                If drActions("Action_Id") = ModComm.Action.ActionInsert Then
                    btnSubmit.Visible = True
                    btnReset.Visible = True
                    access = 1
                End If

                If drActions("Action_Id") = ModComm.Action.ActionUpdate And hidUserId.Value <> 0 Then
                    btnReset.Visible = True
                    btnSubmit.Visible = True
                    If access = 1 Then
                        btnNew.Visible = True
                    End If
                End If

                If drActions("Action_Id") = ModComm.Action.ActionDelete Then
                    btnDelete.Visible = True
                    canDelete = True
                End If
            End While
            drActions.Close()
        End If
    End Sub

    ''' <summary>
    ''' Columns 1 and 3 are made visible while binding so their cells receive the id and flag
    ''' values, then hidden again so they are not displayed; the row-bound handler and the selection
    ''' readers take those values from Cells(1) and Cells(3).
    ''' </summary>
    Private Sub loadOverrideGroup()
        Dim dr As SqlClient.SqlDataReader
        dr = mclsUserRole.GetOverrideToUserRoleForRole(hidUserId.Value, 0)
        If dr.HasRows Then
            gdOverride.Columns(1).Visible = True
            gdOverride.Columns(3).Visible = True
            gdOverride.DataSource = dr
            gdOverride.DataBind()
            gdOverride.Columns(1).Visible = False
            gdOverride.Columns(3).Visible = False
            dr.Close()
            hidgdCountAss.Value = gdOverride.Rows.Count
        Else
            dr.Close()
            gdOverride.DataSource = Nothing
            gdOverride.DataBind()
            ' With no rows the grid is bound to Nothing, which empties it, and the stored count
            ' becomes 0.
            hidgdCountAss.Value = 0
        End If
    End Sub

    Private Sub loadUsers()
        Dim dr As SqlClient.SqlDataReader

        ' Role 0 is passed to get the full user list; rows whose column 3 is "1" are pre-ticked by
        ' gdUsers_RowDataBound.
        dr = mclsUserRole.GetUserToUserRoleForRole(0)
        If dr.HasRows Then
            gdUsers.Columns(1).Visible = True
            gdUsers.Columns(3).Visible = True
            gdUsers.DataSource = dr
            gdUsers.DataBind()
            gdUsers.Columns(1).Visible = False
            gdUsers.Columns(3).Visible = False
            dr.Close()
            hidgdCountUs.Value = gdUsers.Rows.Count
        Else
            dr.Close()
            gdUsers.DataSource = Nothing
            gdUsers.DataBind()
            hidgdCountUs.Value = 0
        End If
    End Sub

    ''' <summary>
    ''' Copies the role's name, description, id and Rmc value into the form; if several rows come
    ''' back the last one wins, and with none the controls keep their previous values.
    ''' </summary>
    Private Sub setUserRole(ByVal userRoleId As Integer)
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try
            dr = mclsUserRole.GetUserRole(userRoleId, "")
            While dr.Read()
                txtGroupName.Text = dr.Item("UserRoleName")
                txtDescription.Text = dr.Item("UserRoleDescription").ToString
                lblUserID.Text = userRoleId
                ' hfRmc carries the stored Rmc value through the postback so getUserRole can send
                ' it back incremented.
                hfRmc.Value = dr.Item("Rmc")
            End While
            dr.Close()
        Catch ex As Exception
            Throw
        Finally
            ' The reader is closed inside Try on success; this guard closes it only when an
            ' exception skipped that step.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then
                dr.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Compares every returned UserId with the Cells(1) text of every grid row and ticks matches;
    ''' ticks are only added, never cleared, so callers reload the grid first.
    ''' </summary>
    Private Sub setUsers(ByVal userRoleId As Integer)
        Dim dr As SqlClient.SqlDataReader
        dr = mclsUserRole.GetUserToUserRoleForRole(userRoleId)
        While dr.Read()
            For Each row As GridViewRow In gdUsers.Rows
                If gdUsers.Rows(row.RowIndex).Cells(1).Text = dr.Item("UserId").ToString Then
                    CType(gdUsers.Rows(row.RowIndex).FindControl("chkUserSelected"), CheckBox).Checked = True
                End If
            Next
        End While
        dr.Close()
    End Sub

    Private Sub setOverrideGroup(ByVal userRoleId As Integer)
        Dim dr As SqlClient.SqlDataReader
        dr = mclsUserRole.GetOverrideToUserRoleForRole(userRoleId, 0)
        While dr.Read()
            For Each row As GridViewRow In gdOverride.Rows
                If gdOverride.Rows(row.RowIndex).Cells(1).Text = dr.Item("OverrideId").ToString Then
                    CType(gdOverride.Rows(row.RowIndex).FindControl("chkOverrideSelected"), CheckBox).Checked = True
                End If
            Next
        End While
        dr.Close()
    End Sub

    Private Sub gdUsers_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles gdUsers.RowDataBound
        ' Cells(3) is read here during binding, which only works because loadUsers shows column 3
        ' while DataBind runs.
        If e.Row.RowType = DataControlRowType.DataRow Then
            If e.Row.Cells(3).Text = "1" Then
                CType(e.Row.FindControl("chkUserSelected"), CheckBox).Checked = True
            End If
        End If
    End Sub

    Private Sub gdOverride_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles gdOverride.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            If e.Row.Cells(3).Text = "1" Then
                CType(e.Row.FindControl("chkOverrideSelected"), CheckBox).Checked = True
            End If
        End If
    End Sub

    Private Sub btnSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
        SaveUserRole()
    End Sub

    ''' <summary>
    ''' Returns True when another role already uses the trimmed name, ignoring case; for example,
    ''' editing role 5 whose own name is "admin" gives False, but if role 7 is "ADMIN" it gives
    ''' True.
    ''' </summary>
    Private Function CheckUnique() As Boolean
        Dim groupName As String
        Dim userRoleId As Integer
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try
            groupName = Trim(txtGroupName.Text)
            ' Val turns an empty or non-numeric label into 0, which is treated as a new role, so
            ' every existing name counts as a clash.
            userRoleId = CInt(Val(lblUserID.Text))
            dr = mclsUserRole.GetUserRole(0, "")
            CheckUnique = False
            While dr.Read()
                If userRoleId = 0 Then
                    If UCase(CStr(dr.Item("UserRoleName"))) = UCase(groupName) Then
                        CheckUnique = True
                        Exit While
                    End If
                Else
                    If CInt(dr.Item("UserRoleId")) <> userRoleId Then
                        If UCase(CStr(dr.Item("UserRoleName"))) = UCase(groupName) Then
                            CheckUnique = True
                            Exit While
                        End If
                    End If
                End If
            End While
            dr.Close()
            Return CheckUnique
        Catch ex As Exception
            Throw
        Finally
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then
                dr.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' A duplicate name shows an error and saves nothing; otherwise a nonzero hidUserId means
    ''' update and zero means insert.
    ''' </summary>
    Private Sub SaveUserRole()
        If CheckUnique() Then
            ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "ShowMsgBoxOnError('Role Name Already Exist.'); ", True)
        Else
            If Val(hidUserId.Value) <> 0 Then
                UpdateRoles()
            Else
                InsertRoles()
            End If
        End If
    End Sub

    Private Sub UpdateRoles()
        Dim selectedUser As New Collection
        Dim selectedOverride As New Collection
        Dim selectedGroup As New Collection

        Dim success As Long
        Dim userRole As clsUserRole.UserRole
        ' getUserRole must run before the two selection readers because it sets UserRoleID from
        ' lblUserID, and they copy that field into each link record.
        userRole = getUserRole()
        selectedUser = getSelectedUser()
        selectedOverride = getSelectedOverride()
        ' selectedGroup is passed empty here, whereas InsertRoles passes Nothing; a negative
        ' return is reported as a failure.
        success = mclsUserRole.Update(userRole, selectedUser, selectedOverride, selectedGroup, "A", "A")
        If success < 0 Then
            ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "ShowMsgBoxOnError('Unable To Update User Role.'); ", True)
        Else
            ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Saved Successfully','User_Group.aspx');", True)
        End If
    End Sub

    Private Sub InsertRoles()
        Dim selectedUser As New Collection
        Dim selectedOverride As New Collection
        Dim selectedGroup As New Collection

        Dim success As Long
        Dim userRole As clsUserRole.UserRole
        userRole = getUserRole()
        selectedUser = getSelectedUser()
        selectedOverride = getSelectedOverride()
        success = mclsUserRole.Insert(userRole, selectedUser, selectedOverride, Nothing, "A", "A")
        If success < 0 Then
            ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "ShowMsgBoxOnError('Data Save Failed.'); ", True)
        Else
            ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Saved Successfully','User_group.aspx');", True)
        End If
    End Sub

    Protected Function getUserRole() As clsUserRole.UserRole
        Dim userRole As New clsUserRole.UserRole
        userRole.UserRoleName = txtGroupName.Text
        userRole.UserRoleDescription = txtDescription.Text
        ' When lblUserID is empty, UserRoleId is not assigned and the UserRoleID field keeps its
        ' value from the start of the request.
        If Not lblUserID.Text = "" Then
            UserRoleID = lblUserID.Text
            userRole.UserRoleId = UserRoleID
        End If
        userRole.UserRoleSystemStatus = "N"
        userRole.EnteredBy = Session("User_Name")
        userRole.ModifiedBy = Session("User_Name")
        userRole.LocationId = Session("LocationId")
        userRole.MachineName = Session("MACHINE_NAME")

        ' Rmc is one more than the loaded value, for example hfRmc 4 gives 5; a value of 0 gives
        ' 1.
        If hfRmc.Value = 0 Then
            userRole.Rmc = 1
        Else
            userRole.Rmc = CInt(hfRmc.Value) + 1
        End If
        Return userRole
    End Function

    ''' <summary>
    ''' Builds one record per ticked row, taking UserId from the Cells(1) text filled during
    ''' binding.
    ''' </summary>
    Protected Function getSelectedUser() As Collection
        Dim selectedUser As New Collection
        Dim userToUserRole As clsUserRole.UserToUserRole
        For Each row As GridViewRow In gdUsers.Rows
            If CType(row.FindControl("chkUserSelected"), CheckBox).Checked Then
                userToUserRole.UserUserRoleStatus = "N"
                userToUserRole.UserRoleId = UserRoleID
                userToUserRole.UserId = row.Cells(1).Text
                userToUserRole.EnteredBy = Session("User_Name")
                userToUserRole.ModifiedBy = Session("User_Name")
                userToUserRole.LocationId = Session("LocationId")
                userToUserRole.MachineName = Session("MACHINE_NAME")
                selectedUser.Add(userToUserRole)
            End If
        Next
        Return selectedUser
    End Function

    Protected Function getSelectedOverride() As Collection
        Dim selectedOverride As New Collection
        Dim overrideToUserRole As New clsUserRole.OverrideToUserRole
        For Each row As GridViewRow In gdOverride.Rows
            ' OverrideId comes from Cells(1), which loadOverrideGroup fills by showing column 1
            ' during binding.
            If CType(row.FindControl("chkOverrideSelected"), CheckBox).Checked Then
                overrideToUserRole.OverrideId = row.Cells(1).Text
                overrideToUserRole.UserRoleId = UserRoleID
                overrideToUserRole.EnteredBy = Session("User_Name")
                overrideToUserRole.ModifiedBy = Session("User_Name")
                overrideToUserRole.LocationId = Session("LocationId")
                overrideToUserRole.MachineName = Session("MACHINE_NAME")
                selectedOverride.Add(overrideToUserRole)
            End If
        Next
        Return selectedOverride
    End Function

    ''' <summary>
    ''' Deletes the role in hidUserId; on a non-negative result it blanks the form and reloads both
    ''' grids so no ticks remain.
    ''' </summary>
    Private Sub DeleteUserRole()

        Dim success As Long
        success = mclsUserRole.Delete(hidUserId.Value)
        If success < 0 Then
            ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "ShowMsgBoxOnError('Data Deletion Failed'); ", True)
        Else
            ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Deleted Successfully','User_group.aspx');", True)
            UserRoleID = 0
            hidUserId.Value = ""
            txtGroupName.Text = ""
            txtDescription.Text = ""
            loadUsers()
            loadOverrideGroup()
        End If
    End Sub

#End Region

    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReset.Click
        ' After a first load hidUserId is "0", not empty, so this redirects with UserRoleId=0,
        ' which Page_Load treats as no role and shows the blank form.
        If hidUserId.Value <> "" Then
            Response.Redirect("User_Group.aspx?UserRoleId=" & hidUserId.Value)
        Else
            Response.Redirect("User_Group.aspx")
        End If
    End Sub

    Private Sub btnHidDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnHidDelete.Click
        ' Returns silently when the user's rights lack delete, as set by SetActions earlier in
        ' this request.
        If Not canDelete Then
            Exit Sub
        End If
        Dim ID As New StringBuilder
        ID.Append(hidUserId.Value)
        Dim Success As Long = 0
        Success = mclsUserRole.Delete(ID.ToString)
        ' Here a result of 0 also counts as a failure, while DeleteUserRole only treats negative
        ' results as failures.
        If Success <= 0 Then
            ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "cntrl=pref_id + 'txtGroupName';ShowMsgBox('Data Deletion Failed');", True)
        Else
            ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Deleted Successfully','User_group.aspx');", True)
        End If
    End Sub

    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNew.Click
        Response.Redirect("user_group.aspx")
    End Sub

    ''' <summary>
    ''' The root (value 0) is skipped; otherwise hidUserId is reset and the grid reloaded to clear
    ''' old ticks before the clicked role and its members are loaded and the name is locked.
    ''' </summary>
    Private Sub RadTreeView1_NodeClick(ByVal sender As Object, ByVal e As RadTreeNodeEventArgs) Handles RadTreeView1.NodeClick
        If CInt(e.Node.Value) <> 0 Then
            hidUserId.Value = 0
            loadUsers()
            hid_list_id.Value = CInt(e.Node.Value)
            UserRoleID = hid_list_id.Value
            hidUserId.Value = hid_list_id.Value
            setUserRole(UserRoleID)
            setUsers(UserRoleID)
            btnNew.Enabled = True
            btnDelete.Enabled = True
            txtGroupName.Enabled = False
            txtDescription.Focus()
        End If
        ' SetActions runs again because the call in Page_Load used the old hidUserId, and showing
        ' the update buttons depends on it being nonzero.
        SetActions()
        ' Registers a call to the client function addEventToControls in the response to each node
        ' click.
        ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "usergroup_link", "addEventToControls();", True)
    End Sub

End Class
