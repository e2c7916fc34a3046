Imports System.Data.SqlClient
Imports System.Text
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
''' <summary>
''' Code-behind for the user maintenance page. On the first load it fills the lookups and builds a
''' tree of users. A positive UserId in the query string or a tree click loads that user with their
''' roles and departments. Submit gathers the form into collections and inserts or updates through
''' clsUser, choosing between the two by hidUserId.
''' </summary>
Public Class User
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' These data helpers are created again by fncInitializeConn on every request, before any other
    ''' method uses them, because page fields do not survive a postback.
    ''' </summary>
    Private clsSchool As Cls_SYTANIX_School
    Private objUser As clsUser
    Private objParam As clsParameters
    Private objclsDepartment As clsdepartment
    Private objCommon As clsCommon
    ''' <summary>
    ''' Holds the result of the last Insert, Update or Delete call. -999 and other negative values
    ''' are shown as failures. Zero or more counts as success, and after an insert or update that
    ''' value is stored as the user id.
    ''' </summary>
    Protected mlngReturn As Long
    ''' <summary>
    ''' fncValidate sets this to the first rule the form breaks, such as "Login Name" or the
    ''' default-department messages.
    ''' </summary>
    Protected strErr As String
    ''' <summary>
    ''' SetActions sets this to 1 when it finds the insert right while hidUserId is still 0. It
    ''' stays 1 for the rest of the request, so a later edit-mode call can show btnNew.
    ''' </summary>
    Dim access As Integer = 0
    ''' <summary>
    ''' btnSubmit_Click fills these collections just before fncInsert or fncUpdate, and UserExist
    ''' reads ColUser. They are rebuilt on each submit.
    ''' </summary>
    Private ColUser As Collection
    Private ColGroup As Collection
    Private ColDefCompany As Collection
    Private ColSelDepartment As Collection
    Private ColDefDepartment As Collection
    ''' <summary>
    ''' Starts at -11 on every request. Page_Load, a tree click or fncGetUser overwrites it from the
    ''' query string, the node value or lblUserID. If none of them runs, -11 is the id that
    ''' GetGroupDetail and getSelDepartmentDetail copy into each row.
    ''' </summary>
    Private lngUserID As Long = -11
    Private strLogin As String
    ''' <summary>
    ''' getSelDepartmentDetail sets this to the id in column 1 of the last department row whose
    ''' default box is checked.
    ''' </summary>
    Private defaultDepartmentId As Integer
    Private blnEdit As Boolean

#Region "Page Body"
    'Page load: checks the parameter for view or edit or add mode
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Registers the page type with the Ajax library so client script can call fnCheckCode,
        ' which is marked as an Ajax method.
        Ajax.Utility.RegisterTypeForAjax(GetType(User))
        ' Runs on every request, postbacks included, because SetActions, the loaders and the event
        ' handlers all use these helpers.
        Call fncInitializeConn()
        If Not IsPostBack Then
            ' On a first load SetActions runs before anything is filled. A role with no rights on
            ' this screen is therefore redirected to HomePG.aspx before any data is read.
            SetActions()
            LoadDropDown()
            LoadGroup()
            btnDelete.Enabled = False
            blnEdit = True
            Dim dt As New DataTable
            ' The rows from a search with empty text and zero filters become the child nodes under
            ' a single "Users" root, with USER_ID as value and the login name as text.
            dt = objUser.GetUserSearch("", 0, 0)
            Dim r As New Telerik.Web.UI.RadTreeNode
            ' The root's value "0" is skipped by RadTreeView1_NodeClick, so clicking it loads
            ' nobody.
            r.Value = "0"
            r.Text = "Users"
            RadTreeView1.Nodes.Add(r)
            For i As Integer = 0 To dt.Rows.Count - 1
                Dim r1 As New Telerik.Web.UI.RadTreeNode
                r1.Value = dt.Rows(i)("USER_ID").ToString
                r1.Text = dt.Rows(i)("USER_LOGIN_NAME").ToString
                RadTreeView1.Nodes(0).Nodes.Add(r1)
            Next
            RadTreeView1.ExpandAllNodes()
            If Not Session("UserRoleId").ToString() = ModComm.UserRole.Superuser Then
                blnEdit = False

            End If
            ' A positive UserId query value opens the page in edit mode for that user. Otherwise
            ' the page stays in add mode with the login name editable.
            If Request.Item("UserId") > 0 Then
                txtLoginName.Enabled = False
                btnDelete.Enabled = True
                drop_emp.Enabled = False
                ' hidUserId later decides update versus insert in btnSubmit_Click and which
                ' buttons SetActions shows. hid_list_id is the id btnReset_Click returns to.
                hidUserId.Value = Request.Item("UserId")
                hid_list_id.Value = Request.Item("UserId")
                lngUserID = CLng(Request.Item("UserId"))
                ' Must run after LoadDropDown, because SetUser selects values in the status,
                ' default page and school lists that LoadDropDown fills.
                SetUser(lngUserID)
                ddlDefaultPage.Focus()
                RadTreeView1.FindNodeByValue(CDbl(Request.Item("UserId"))).Selected = True
                ' Rebinds the grids LoadGroup filled, this time with the user's own flags, so
                ' these calls must stay after LoadGroup.
                SetGroup(Val(hidUserId.Value))
                SetDepartment(Val(hidUserId.Value))
                ' Edit and add mode wire different client validators. Because the handler uses
                ' "return", the postback happens only when the validator returns true.
                btnSubmit.Attributes.Add("onclick", "javascript:return ValidForm_S();")
            Else
                txtLoginName.Focus()
                btnSubmit.Attributes.Add("onclick", "javascript:return ValidForm();")
            End If
        End If
        ' Clears a message still visible from the previous request, so each message is shown once.
        If lblMessage.Visible = True Then
            lblMessage.Visible = False
            lblMessage.Text = ""
        End If
        ' Runs on every request, so the button set follows hidUserId as it stands at this point in
        ' the load.
        SetActions()
        ' Hidden at the end of every load, which undoes a showing by SetUser earlier in Page_Load.
        ' RadTreeView1_NodeClick runs after Page_Load, so the SetUser it calls can still show the
        ' row.
        tr_tab.Visible = False

    End Sub

    ''' <summary>
    ''' A single school search fills both the single-choice ddl_sch and the multi-select
    ''' ddlMultipleSchool with the same text and value columns. Nothing is bound when the search
    ''' returns no rows.
    ''' </summary>
    Protected Sub Fill_Combo()
        Dim dt As DataTable = clsSchool.Search_School("", 0)
        If dt.Rows.Count > 0 Then
            ModComm.fncFillDropDownListWithDt(ddl_sch, dt, "SCHOOL_LOC", "SCH_MST_ID", "")
            ddlMultipleSchool.DataSource = dt
            ddlMultipleSchool.DataTextField = "SCHOOL_LOC"
            ddlMultipleSchool.DataValueField = "SCH_MST_ID"
            ddlMultipleSchool.DataBind()
        End If
    End Sub
#End Region

#Region "Function Area"
    'fnHide : It is used to hide the user details table
    'Parameter : NIL
    'CalledFunctions : NIL
    'Date - 09-Apr-2009
    Private Sub fnHide()
        txtLoginName.ReadOnly = True
        ddlStatus.Enabled = False
        tbluserDtls.Style.Add("display", "none")
    End Sub

    'Page to check the user id already exists
    <Ajax.AjaxMethodAttribute()> _
    Public Function fnCheckCode(ByVal empid As String, ByVal LocationId As Integer, ByVal LoginName As String) As Integer
        ' Client script calls this through the Ajax registration in Page_Load. It returns the
        ' COUNT column of the last row read from fnCheckEmpId, or 0 when the reader yields no
        ' rows.
        Dim RdrStudents As SqlDataReader
        Dim MdlGateKeepers As clsUser
        Dim count As Integer = 0
        MdlGateKeepers = New clsUser()
        RdrStudents = MdlGateKeepers.fnCheckEmpId(empid, LocationId, LoginName)
        While RdrStudents.Read
            count = RdrStudents("COUNT")
        End While
        RdrStudents.Close()
        Return count
    End Function

    'fncIntializeConn : It is used to intialise the variables to the classes
    'Parameter : NIL
    'Calledfrom : Page_Load
    'CalledFunctions : NIL
    'Date - 30-Apr-2009
    Private Sub fncInitializeConn()
        ' Fresh instances are made per request, and Page_Load calls this before anything else.
        objUser = New clsUser()
        objclsDepartment = New clsdepartment()
        objParam = New clsParameters()
        objCommon = New clsCommon()
        clsSchool = New Cls_SYTANIX_School
    End Sub

    Public Function getMachineName() As String
        ' Returns the session's MACHINE_NAME value, which is stamped on the user, role and
        ' department records built for saving.
        getMachineName = Session("MACHINE_NAME")
    End Function

    'LoadDropDown : It is used to call the dropdown function to load values
    'Parameter : NIL
    'Calledfrom : Page_Load
    'CalledFunctions : ModComm.fncFillDropDownList
    'Date - 30-Apr-2009
    Public Sub LoadDropDown()
        Dim drStatusLk As SqlDataReader
        Dim drScreen As SqlDataReader

        ' Status choices come from objParam's lookup values, with lookup_value_id as the value
        ' that SetUser selects from USER_STATUS_TYPE_ID.
        drStatusLk = objParam.GetLookUpValues(1)
        ModComm.fncFillDropDownList(ddlStatus, drStatusLk, "LOOkup_value_name", "lookup_value_id")
        drStatusLk.Close()

        ' The default page list holds screen_id values. SetUser selects one from DEFAULT_SCREEN,
        ' and fncGetUser sends it back as DefaultScreen.
        drScreen = objUser.GetScreen
        ModComm.fncFillDropDownList(ddlDefaultPage, drScreen, "screen_name", "screen_id")
        drScreen.Close()
        drScreen.Close()

        ' The school lists are filled here, so SetUser's check boxes in ddlMultipleSchool only
        ' work after LoadDropDown has run.
        Fill_Combo()

    End Sub

    'LoadGroup : Is used to load the group values
    'Parameter : NIL
    'Calledfrom : Page_Load
    'CalledFunctions : NIL
    'Date - 30-Apr-2009
    Protected Sub LoadGroup()
        Dim dtrGroup As SqlDataReader

        Try
            ' Binds the roles with user id 0, so no user's flags are set. The row count goes into
            ' hidgdCountUgroup for the page to read.
            dtrGroup = objUser.GetUserRole(CLng(0), "")
            gvGroup.DataSource = dtrGroup
            gvGroup.DataBind()
            dtrGroup.Close()
            hidgdCountUgroup.Value = gvGroup.Rows.Count
        Catch ex As Exception
            dtrGroup.Close()
        End Try

    End Sub
    'LoadEmp : Is used to load the employee values
    'Parameter : NIL
    'CalledFunctions : ModComm.fncFillDropDownListWithDt
    'Date - 30-Apr-2009
    Protected Sub LoadEmp()
        Dim dtrEmp As DataTable
        Dim objEmp As New clsEmployee
        dtrEmp = objEmp.Get_emp_Mst()
        drop_emp.DataSource = dtrEmp
        drop_emp.DataBind()
        ModComm.fncFillDropDownListWithDt(drop_emp, dtrEmp, "name", "Employee_Mst_Id", "")
    End Sub

    'SetGroup : This is used to popuulate the groups in gdGroup gridview
    'Parameter : lndID: The Current users id in long
    'Calledfrom : Page_Load
    'CalledFunctions : NIL
    'Date - 30-Apr-2009
    Protected Sub SetGroup(ByVal lndID As Long)
        Dim dtrGroup As SqlDataReader

        Try
            ' Rebinds the role grid with this user's link flags in column 3, which
            ' gvGroup_RowDataBound turns into checked boxes. Any error is swallowed and the grid
            ' keeps its earlier binding.
            dtrGroup = objUser.GetUserToUserRole(CLng(0), lndID, "")
            gvGroup.DataSource = dtrGroup
            gvGroup.DataBind()
            dtrGroup.Close()
            hidgdCountUgroup.Value = gvGroup.Rows.Count
        Catch ex As Exception
        End Try

    End Sub

    'LoadDepartment : Is used to load the department values
    'Parameter : NIL
    'CalledFunctions : NIL
    'Date - 30-Apr-2009
    Protected Sub LoadDepartment()
        Dim dtrGroup As SqlDataReader
        Try
            ' Rebinds the department grid without a user, as after a delete, and stores the row
            ' count in hidgdCountDept.
            dtrGroup = objUser.GetDepartment1(0, 0, "")
            gvDepartment.DataSource = dtrGroup
            gvDepartment.DataBind()
            dtrGroup.Close()
            hidgdCountDept.Value = gvDepartment.Rows.Count
        Catch ex As Exception
        End Try
    End Sub

    'SetDepartment : This is used to popuulate the Departments in gdGroup gridview
    'Parameter : lndID: The Current users id in long
    'Calledfrom : Page_Load
    'CalledFunctions : NI
    'Date - 30-Apr-2009
    Protected Sub SetDepartment(ByVal lndID As Long)
        Dim dtrGroup As SqlDataReader

        Try
            ' The rows carry the user's flags in columns 4 and 5, which gvDepartment_RowDataBound
            ' maps to the Selected and Default boxes.
            dtrGroup = objUser.GetUserToDepartment(lndID, 0, "")
            gvDepartment.DataSource = dtrGroup
            gvDepartment.DataBind()
            dtrGroup.Close()
            hidgdCountDept.Value = gvDepartment.Rows.Count
        Catch ex As Exception
        End Try

    End Sub
    'fncGetUser :
    'Parameter :
    'Calledfrom : btnSubmit_Click
    'CalledFunctions : NIL
    'Date - 30-Apr-2009
    Private Function fncGetUser() As Collection
        ' Builds the one UserDetail that the save calls receive, reading the form and the hidden
        ' fields SetUser filled. It returns a one-item Collection, so UserExist reads it as
        ' ColUser(1).
        Dim objUserDtl As New clsUser.UserDetail
        Dim colUsers As New Collection

        objUserDtl.UserLoginName = Trim(txtLoginName.Text)
        ' An empty hidPassword keeps the encrypted password SetUser cached in Session under
        ' "USER_LOGIN_PASSWORD" plus the user id. Any other value is encrypted with
        ' ModComm.Encrypt.
        Dim encryptedPass As String = If(hidPassword.Value = "", Session("USER_LOGIN_PASSWORD" & lblUserID.Text), ModComm.Encrypt(hidPassword.Value))
        objUserDtl.UserLoginPassword = Trim(encryptedPass)

        ' Only an existing user has lblUserID set, by SetUser. Its id goes into the detail and
        ' into lngUserID, which the role and department builders read next.
        If lblUserID.Text <> "" Then
            lngUserID = CLng(lblUserID.Text)
            objUserDtl.UserLoginPassword = Trim(encryptedPass)
            objUserDtl.UserId = lngUserID
        End If
        objUserDtl.EnteredBy = Session("User_Name").ToString()
        objUserDtl.ModifiedBy = Session("User_Name").ToString()

        ' The "---Select---" placeholder leaves the field unset instead of sending the
        ' placeholder.
        If ddlStatus.Text <> "---Select---" Then objUserDtl.UserStatusId = ddlStatus.SelectedValue

        If ddlDefaultPage.Text <> "---Select---" Then objUserDtl.DefaultScreen = ddlDefaultPage.SelectedValue
        ' A hidden tab row sends 0. SetUser shows the row only for one particular default page.
        If ddlDefaultTab.Visible = True Then
            If ddlDefaultTab.Text <> "---Select---" Then objUserDtl.DefaultTab = ddlDefaultTab.SelectedValue
        Else
            objUserDtl.DefaultTab = 0
        End If

        ' The location comes from the "location" key in appSettings and is stamped on every record
        ' built for the save.
        objUserDtl.LocationId = ConfigurationManager.AppSettings("location")
        ' Sends the value SetUser read plus one, and 0 becomes 1. For example, a stored 4 is saved
        ' as 5.
        If hfRmc.Value = 0 Then
            objUserDtl.Rmc = 1
        Else
            objUserDtl.Rmc = hfRmc.Value + 1
        End If
        objUserDtl.MachineName = getMachineName()
        ' hidSchoolIndex holds ids each followed by a comma. For example, "3,7," becomes "3_7_"
        ' and dropping the last character gives "3_7", the form SetUser splits on "_". The length
        ' is unchanged by Replace, so Remove cuts exactly the trailing separator.
        objUserDtl.School = If(hidSchoolIndex.Value.Length > 0, Replace(hidSchoolIndex.Value, ",", "_").Remove(hidSchoolIndex.Value.Length - 1), "")
        colUsers.Add(objUserDtl)

        Return colUsers
    End Function

    'SetUser : This is used to popuulate the User Details in the User table
    'Parameter : lngId: The Current users id in long
    'Calledfrom : Page_Load
    'CalledFunctions : NIL
    'Date - 30-Apr-2009
    Protected Sub SetUser(ByVal lngId As Long)
        Dim dtrUser As SqlDataReader
        Dim s1 As String
        Dim arr As Array
        Dim chk As CheckBox
        Dim ddlitem As Telerik.Web.UI.RadComboBoxItem

        ' Reads the user by id and fills the form from each row returned. Both the reader close
        ' and the client error message sit in the Try, so a failing row still closes the reader.
        dtrUser = objUser.GetUserDr("", lngId, 0)
        Try
            While dtrUser.Read
                txtLoginName.Text = dtrUser("USER_LOGIN_NAME")
                txtPassword.Text = ModComm.Decrypt(dtrUser("USER_LOGIN_PASSWORD"))
                ' The encrypted password is cached by user id so fncGetUser can resend it
                ' unchanged when no new password is typed.
                Session("USER_LOGIN_PASSWORD" & lngId) = dtrUser("USER_LOGIN_PASSWORD")
                lblUserID.Text = lngId
                ddlStatus.SelectedValue = dtrUser("USER_STATUS_TYPE_ID")
                ' A DEFAULT_SCREEN of "0" leaves the placeholder selected. Any other value is
                ' selected in ddlDefaultPage.
                If CStr(dtrUser("DEFAULT_SCREEN")) <> "0" Then
                    ddlDefaultPage.SelectedValue = dtrUser("DEFAULT_SCREEN")
                    ' Only this screen value shows the default-tab row and restores a nonzero
                    ' DEFAULT_TAB. For other pages fncGetUser sends tab 0.
                    If ddlDefaultPage.SelectedValue = 9100 Then
                        tr_tab.Visible = True
                        If CStr(dtrUser("DEFAULT_TAB")) <> "0" Then
                            ddlDefaultTab.SelectedValue = dtrUser("DEFAULT_TAB")
                        End If
                    End If
                Else
                    ddlDefaultPage.SelectedValue = "---Select---"
                End If
                ' Round-trips the stored value so fncGetUser can send it incremented.
                hfRmc.Value = dtrUser("Rmc")

                ' SCHOOL_MST_ID is a "_"-separated id list. Every school box is cleared first,
                ' then each listed id's box is checked and its text collected.
                If dtrUser("SCHOOL_MST_ID") <> "" Then
                    s1 = String.Empty
                    arr = dtrUser("SCHOOL_MST_ID").ToString.Split("_")
                    For Each ddlitem In ddlMultipleSchool.Items
                        Dim chk1 As CheckBox = ddlitem.FindControl("chk2")
                        chk1.Checked = False
                    Next
                    For iCount As Integer = 0 To arr.Length - 1
                        Dim str As String
                        str = arr(iCount).ToString
                        chk = ddlMultipleSchool.FindItemByValue(str).FindControl("chk2")
                        s1 = s1 & ddlMultipleSchool.FindItemByValue(str).Text & ", "
                        chk.Checked = True
                    Next
                    ' Trims the trailing separator. For example, "North, South, " becomes "North,
                    ' South,", then "North, South".
                    ddlMultipleSchool.Text = Trim(s1.Trim.TrimEnd(","))
                    hfSch.Value = Trim(s1.Trim.TrimEnd(","))
                    ' Stores the ids as "3,7," and the names with a trailing comma, the shapes
                    ' fncGetUser expects when it builds School.
                    hidSchoolIndex.Value = Replace(dtrUser("SCHOOL_MST_ID"), "_", ",") & ","
                    hidSchoolNameIndex.Value = Trim(s1.Trim.TrimEnd(",")) & ","
                End If
            End While
            dtrUser.Close()
        Catch ex As Exception
            dtrUser.Close()
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "LoadErr", "ShowMsgBoxOnError('User Details Load Failed');", True)
        End Try
    End Sub

    'Add Button Click: This is used to insert or update the Data for the Current User
    'CalledFunctions : fncInsert, fncUpdate
    'Date - 30-Apr-2009
    Private Sub btnSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSubmit.Click

        ' fncGetUser must run first because it sets lngUserID, which GetGroupDetail and
        ' getSelDepartmentDetail copy into every row.
        ColUser = fncGetUser()
        ColGroup = GetGroupDetail()
        ColSelDepartment = getSelDepartmentDetail()
        ' Val of an empty or zero hidUserId gives 0, which means a new user.
        If Val(hidUserId.Value) <> 0 Then
            Call fncUpdate()
        Else
            Call fncInsert()
        End If

    End Sub
    'fncInsert : This function is used to insert the data for the User
    'Parameter :
    'Calledfrom : btnsubmit_click
    'CalledFunctions : UserExist
    'Date - 30-Apr-2009
    Protected Function fncInsert() As Boolean
        Try
            Dim intUserId As Integer
            ' Checks the login name against existing users before saving. Exit Try leaves without
            ' a Return, so the function yields its default False.
            If Me.UserExist Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "cntrl=pref_id+'txtLoginName';ShowMsgBox('User Already Exist');", True)
                Exit Try
            End If
            ' hidGrpId carries the comma list of role ids that GetGroupDetail just built.
            mlngReturn = objUser.Insert(ColUser, ColGroup, ColSelDepartment, intUserId, hidGrpId.Value)
            ' -999 is reported as a wrongly assigned default page and any other negative value as
            ' a failed save. Zero or more is kept as the new user id, and the success script is
            ' given "User.aspx" to go to.
            If mlngReturn = -999 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnError('Default Page wrongly assigned!');addEventToControls();;", True)
                Return False
            ElseIf mlngReturn < 0 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnError('Data Save Failed');addEventToControls();;", True)
                Return False
            ElseIf mlngReturn >= 0 Then
                hidUserId.Value = mlngReturn
                lngUserID = mlngReturn
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnSuccess('Data Saved Successfully','User.aspx');", True)

                Return True
            End If
        Catch ex As Exception
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnError('Data Save Failed');addEventToControls();;", True)
            Return False
        End Try
    End Function

    Private Function UserExist() As Boolean
        Dim drdUser As SqlDataReader
        Dim blnExist As Boolean = False
        Dim intUserId As Integer
        Dim userObj As clsUser.UserDetail
        Dim Username As String
        Try
            ' Compares the login name in ColUser, case-insensitively through UCase, with every row
            ' GetUserDr returns. A new user (id 0) clashes with any row. An existing user skips
            ' its own row, so keeping the same name passes. For example, editing id 5 "ann" skips
            ' row 5 "ANN", but row 9 "Ann" gives True. An exception is swallowed and the default
            ' False is returned.
            userObj = ColUser(1)
            Username = userObj.UserLoginName
            intUserId = userObj.UserId
            drdUser = objUser.GetUserDr("", 0, 0)
            While drdUser.Read
                If intUserId = 0 Then
                    If UCase(drdUser("USER_LOGIN_NAME")) = UCase(Username) Then
                        blnExist = True
                        Exit While
                    End If
                ElseIf CInt(drdUser("USER_ID")) <> intUserId Then
                    If UCase(drdUser("USER_LOGIN_NAME")) = UCase(Username) Then
                        blnExist = True
                        Exit While
                    End If
                End If
            End While
            drdUser.Close()
            Return blnExist
        Catch ex As Exception
        End Try
    End Function

    'fncUpdate : This function is used to update the data for the User
    'Parameter :
    'Calledfrom : btnsubmit_click
    'CalledFunctions : UserExist
    'Date - 30-Apr-2009
    Protected Function fncUpdate() As Boolean
        Try
            Dim intUserId As Integer
            ' Runs the same name check as on insert, so renaming to another user's login is
            ' refused.
            If UserExist() Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBox_onlyShow('User Already Exists.');", True)
                Exit Try
            End If
            ' A role id whose text contains "39" goes through Update, and any other role through
            ' Update_S, with identical arguments.
            If Session("UserRoleId").ToString().Contains("39") Then
                mlngReturn = objUser.Update(ColUser, ColGroup, ColSelDepartment, intUserId, lngUserID, hidGrpId.Value)
            Else
                mlngReturn = objUser.Update_S(ColUser, ColGroup, ColSelDepartment, intUserId, lngUserID, hidGrpId.Value)
            End If

            ' After a successful update the form is cleared and rebuilt from the database:
            ' ClearUser, LoadGroup, then SetUser, SetGroup and SetDepartment. The screen then
            ' shows what was stored. Exceptions are swallowed and give False.
            If mlngReturn = -999 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnError('Default Page Wrongly Assigned!!!');addEventToControls();;", True)
                Return False
            ElseIf mlngReturn < 0 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnError('Data Updation Failed');addEventToControls();;", True)
                Return False
            ElseIf mlngReturn >= 0 Then
                hidUserId.Value = mlngReturn
                lngUserID = mlngReturn
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnSuccess('Data Updated Successfully','User.aspx');", True)
                ClearUser()
                LoadGroup()
                If lngUserID > 0 Then
                    SetUser(lngUserID)
                    SetGroup(lngUserID)
                    SetDepartment(lngUserID)
                End If
                Return True
            End If
        Catch ex As Exception
        End Try
    End Function
    'fncDelete : This function is used to delete the data for the User
    'Parameter :
    'Date - 30-Apr-2009
    Protected Function fncDelete() As Boolean
        Try
            ' Any negative result is a failure. Otherwise the id is cleared and both grids are
            ' rebound without a user, so the form returns to add mode.
            mlngReturn = objUser.Delete(ColUser, ColGroup, ColSelDepartment, hidUserId.Value)
            If mlngReturn < 0 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "cntrl=pref_id + 'txtLoginName';ShowMsgBox('Data Deletion Failed');", True)
                Return False
            ElseIf mlngReturn >= 0 Then
                hidUserId.Value = ""
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnSuccess('Data Deleted Successfully','User.aspx');", True)
                ClearUser()
                LoadGroup()
                LoadDepartment()
                Return True
            End If
        Catch ex As Exception
        End Try
    End Function
    'fncValidate : This function is used to validate the User data
    'Parameter :
    'CalledFunctions : countChecked
    'Date - 30-Apr-2009
    Protected Function fncValidate() As Boolean
        Dim intCount As Long
        Dim blnError As Boolean
        ' Checks the rules in order and stops at the first one broken: login name, password,
        ' exactly one default department, then at least one selected department. For example, two
        ' default boxes set strErr to "Only One Default Department Allowed" and the function
        ' returns False.
        If Trim(txtLoginName.Text) = "" Then
            strErr = "Login Name"
            blnError = True
            fncValidate = False
            txtLoginName.Focus()
        ElseIf Trim(txtPassword.Text) = "" Then
            strErr = "Password"
            blnError = True
            fncValidate = False
            txtPassword.Focus()
        Else
            intCount = countChecked(gvDepartment, "chkDeptDefault")
            If intCount <> 1 Then
                If intCount > 1 Then
                    strErr = "Only One Default Department Allowed"
                End If
                If intCount < 1 Then
                    strErr = "Atleast One Default Department Required"
                End If
                blnError = True
                fncValidate = False
            Else
                If countChecked(gvDepartment, "chkDeptSelected") < 1 Then
                    strErr = "Atleast One Selected Department Required"
                    blnError = True
                    fncValidate = False
                Else
                    blnError = False
                    fncValidate = True
                End If
            End If
        End If
    End Function
    'End of function fncValidate
#End Region
    ''' <summary>
    ''' Counts the rows of a grid whose named check box is ticked. It returns 0 for an empty grid.
    ''' </summary>
    Private Function countChecked(ByVal GvItem As GridView, ByVal chkBoxName As String) As Integer
        Dim gvRow As GridViewRow

        Dim intCount As Integer
        For Each gvRow In GvItem.Rows
            If CType(gvRow.FindControl(chkBoxName), CheckBox).Checked = True Then
                intCount = intCount + 1
            End If
        Next
        Return intCount
    End Function

    Private Function GetGroupDetail() As Collection
        Dim selGroup As New Collection
        Dim gvrow As GridViewRow
        Dim Group As New clsUser.UserToUserRole
        Dim colGroup As New Collection

        ' hidGrpId is rebuilt as a comma list of the checked roles' ids from hidden column 1. For
        ' example, checked rows with ids 2 and 5 give "2,5".
        hidGrpId.Value = ""
        For Each gvrow In gvGroup.Rows
            If CType(gvrow.FindControl("chkGroupSelected"), CheckBox).Checked = True Then
                Group.UserUserRoleStatus = "Y"
                Group.UserRoleId = gvrow.Cells(1).Text
                Group.UserId = lngUserID
                Group.EnteredBy = Session("User_Name").ToString()
                Group.ModifiedBy = Session("User_Name").ToString()
                Group.MachineName = getMachineName()
                Group.locationId = ConfigurationManager.AppSettings("location")
                If hidGrpId.Value <> "" Then
                    hidGrpId.Value = hidGrpId.Value & "," & gvrow.Cells(1).Text
                Else
                    hidGrpId.Value = gvrow.Cells(1).Text
                End If
                colGroup.Add(Group)
            End If
        Next
        Return colGroup
    End Function

    Private Function getSelDepartmentDetail() As Collection
        Dim selDepartment As New Collection
        Dim gvrow As GridViewRow
        Dim Department As New clsUser.UserToDepartment
        ' Only rows with Selected checked are added. A row that is also checked as default gets
        ' status "Y" and updates defaultDepartmentId, and other selected rows get "N".
        For Each gvrow In gvDepartment.Rows
            If CType(gvrow.FindControl("chkDeptSelected"), CheckBox).Checked = True Then
                Department.UserDepartmentStatus = "N"
            End If
            If CType(gvrow.FindControl("chkDeptDefault"), CheckBox).Checked = True Then
                Department.UserDepartmentStatus = "Y"
                defaultDepartmentId = gvrow.Cells(1).Text
            End If
            If CType(gvrow.FindControl("chkDeptSelected"), CheckBox).Checked = True Then
                Department.DepartmentId = gvrow.Cells(1).Text
                Department.UserId = lngUserID
                Department.EnteredBy = Session("User_Name").ToString()
                Department.ModifiedBy = Session("User_Name").ToString()
                Department.MachineName = getMachineName()
                Department.locationId = ConfigurationManager.AppSettings("location")
                ' An empty hfRmc in a row is set to "0" before conversion. 0 is sent as 1 and any
                ' other value as itself plus one, so 2 becomes 3.
                If (DirectCast(gvrow.FindControl("hfRmc"), HiddenField).Value) = "" Then
                    DirectCast(gvrow.FindControl("hfRmc"), HiddenField).Value = "0"
                End If
                If CInt(DirectCast(gvrow.FindControl("hfRmc"), HiddenField).Value) = 0 Then
                    Department.rmc = 1
                Else
                    Department.rmc = CType(DirectCast(gvrow.FindControl("hfRmc"), HiddenField).Value, Integer) + 1
                End If


                selDepartment.Add(Department)
            End If

        Next


        Return selDepartment
    End Function

    Private Sub gvGroup_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvGroup.RowCreated
        ' Hides column 1 (the id read by GetGroupDetail) and column 3 (the flag read by
        ' gvGroup_RowDataBound) on every row, the header included.
        e.Row.Cells(1).Visible = False
        e.Row.Cells(3).Visible = False
    End Sub

    Private Sub gvDepartment_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvDepartment.RowCreated

    End Sub

    Private Sub gvGroup_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvGroup.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' A "1" in column 3, which is present when SetGroup binds the grid, pre-checks the
            ' role for the user.
            If e.Row.Cells(3).Text = "1" Then
                CType(e.Row.FindControl("chkGroupSelected"), CheckBox).Checked = True
            End If
        End If
    End Sub

    Private Sub gvDepartment_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvDepartment.RowDataBound
        ' There is no row-type test, so header and footer text is checked the same way. A "1" in
        ' columns 4 and 5 pre-checks Selected and Default, and fncValidate later requires exactly
        ' one Default.
        If (e.Row.Cells(4).Text = "1") Then
            CType(e.Row.FindControl("chkDeptSelected"), CheckBox).Checked = True
        End If
        If (e.Row.Cells(5).Text = "1") Then
            CType(e.Row.FindControl("chkDeptDefault"), CheckBox).Checked = True
        End If


    End Sub

    ''' <summary>
    ''' Resets the text fields and list selections but not the grids. fncUpdate and fncDelete rebind
    ''' the grids right after calling this.
    ''' </summary>
    Protected Sub ClearUser()
        txtLoginName.Text = ""
        hidGrpId.Value = ""

        lblUserID.Text = ""
        drop_emp.SelectedIndex = 0
        ddlStatus.SelectedIndex = 0
        blnEdit = False
    End Sub

    'Reset Button Click: This is used to clear the data in the screen
    'Date - 30-Apr-2009
    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' hid_list_id holds the last user loaded, so Reset reopens that user in edit mode. A value
        ' of "0" goes to add mode.
        If hid_list_id.Value <> "0" Then
            Response.Redirect("User.aspx?UserId=" + hid_list_id.Value + "")
        Else
            Response.Redirect("User.aspx")
        End If
    End Sub
    'SetActions : Is used to set the action rights for the current user in this form
    'Parameter : NIL
    'Calledfrom : Page_Load
    'CalledFunctions : NIL
    'Date - 30-Apr-2009
    Private Sub SetActions()
        ' Hides all four buttons, then shows them per the role's rights on the User screen. A role
        ' with no rights is sent to HomePG.aspx, and Response.Redirect ends the request.
        btnNew.Visible = False
        btnSubmit.Visible = False
        btnReset.Visible = False
        btnDelete.Visible = False

        Dim drdScreenAction As SqlDataReader
        drdScreenAction = objCommon.GetUserActionRights(ModComm.ScreenId.User, Session("UserRoleId"))
        If Not drdScreenAction.HasRows() Then
            drdScreenAction.Close()
            Response.Redirect("HomePG.aspx")
        Else
            While drdScreenAction.Read
                ' The insert right shows Submit and Reset only in add mode, and the update right
                ' only in edit mode. Because access is a page field, an insert right seen in an
                ' earlier call while hidUserId was 0 (as in Page_Load's first call) lets a later
                ' edit-mode call show btnNew.
                If (drdScreenAction("Action_Id") = ModComm.Action.ActionInsert) And (hidUserId.Value = 0) Then
                    btnSubmit.Visible = True
                    btnReset.Visible = True
                    access = 1
                End If
                If (drdScreenAction("Action_Id") = ModComm.Action.ActionUpdate) And (hidUserId.Value <> 0) Then
                    btnReset.Visible = True
                    btnSubmit.Visible = True
                    If access = 1 Then
                        btnNew.Visible = True
                    End If

                End If
                ' The delete right shows btnDelete in either mode.
                If drdScreenAction("Action_Id") = ModComm.Action.ActionDelete Then
                    btnDelete.Visible = True
                End If
            End While
            drdScreenAction.Close()
        End If
    End Sub

    'New Button Click: Is used to redirect to Add mode
    'Date - 30-Apr-2009
    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Response.Redirect("User.aspx")
    End Sub

    Private Sub btnHidDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHidDelete.Click
        Dim i As Long
        Dim deleteString As New System.Text.StringBuilder()
        deleteString.Append(hidUserId.Value)
        i = 0
        ' Deletes by hidUserId alone and passes Nothing for the collections. Here a result of zero
        ' or below is reported as a failure.
        i = objUser.Delete(Nothing, Nothing, Nothing, deleteString.ToString())
        If i <= 0 Then
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "cntrl=pref_id + 'txtLoginName';ShowMsgBox('Data Deletion Failed');", True)
        Else
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnSuccess('User deleted Sucessfully','User.aspx');", True)
        End If
    End Sub

    Private Sub RadTreeView1_NodeClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadTreeNodeEventArgs) Handles RadTreeView1.NodeClick
        ' The root node's value 0 is ignored. Any other node loads that user in edit mode, with
        ' login name and password locked.
        If Not CInt(e.Node.Value) = 0 Then
            hid_list_id.Value = CInt(e.Node.Value)
            txtLoginName.Enabled = False
            txtPassword.Enabled = False
            btnDelete.Enabled = True
            drop_emp.Enabled = False
            hidUserId.Value = hid_list_id.Value
            lngUserID = CLng(hid_list_id.Value)
            SetUser(lngUserID)

            ' lnkReset is shown only when the role text contains Superuser's numeric value as a
            ' string.
            If Session("UserRoleId").ToString().Contains(Val(ModComm.UserRole.Superuser).ToString) Then
                lnkReset.Visible = True
            Else
                lnkReset.Visible = False
            End If

            ddlDefaultPage.Focus()
            SetGroup(Val(hidUserId.Value))
            SetDepartment(Val(hidUserId.Value))
            ' Runs again because hidUserId changed after Page_Load's own call. btnNew is then
            ' shown whatever the rights.
            SetActions()
            btnNew.Visible = True
        End If
        ' Set on every node click, root included, so Submit uses the edit-mode validator in this
        ' response. The page also asks the client to run addEventToControls.
        btnSubmit.Attributes.Add("onclick", "javascript:return ValidForm_S();")
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "user_link", "addEventToControls();", True)
    End Sub
End Class
