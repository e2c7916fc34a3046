Imports System.Text.RegularExpressions
Imports Xunit

' Sign-in, master page, Change_Password, User, User_Group, UserGroup_Rights.
Public Class SecurityTests
    ''' <summary>
    ''' Every control inside the master page's content area posts under this naming-container
    ''' prefix, so tests build form field names as P plus the control ID.
    ''' </summary>
    Const P As String = "ctl00$ContentPlaceHolder1$"

    ' A user whose password is the administrator's ("admin"), in the given groups.
    Private Shared Function NewUser(name As String, status As Integer, ParamArray roles() As Integer) As Integer
        ' The insert-select copies the stored password value from user_id 1 rather than setting
        ' one, so the test never needs to know how passwords are stored. If that row were missing,
        ' nothing would be inserted. The location is fixed at 1, and returning user_id hands back
        ' the new key.
        Dim id = CInt(Db.Scalar("insert into sec_user_mst_t (user_login_name, user_login_password, username, user_status_type_id, location_mst_id) " &
                                "select @n, user_login_password, @n, @s, 1 from sec_user_mst_t where user_id = 1 returning user_id", "n", name, "s", status))
        ' Each role id becomes one link row. With no roles the user belongs to no group, which
        ' NoRights_GoesToHome and ChangePassword_ThenLoginWithNew rely on.
        For Each r In roles
            Db.Scalar("insert into sec_user_to_user_role_mst_t (user_id, user_role_id) values (@u, @r)", "u", id, "r", r)
        Next
        Return id
    End Function

    Private Shared Function NewGroup(name As String) As Integer
        ' The new group has no rows in sec_user_role_action_mst_t, so it grants nothing until a
        ' test inserts rights or saves them through UserGroup_Rights.
        Return CInt(Db.Scalar("insert into sec_user_role_mst_t (user_role_name, user_role_description) values (@n, 'test') returning user_role_id", "n", name))
    End Function

    ' Clicks the tree node with the given text.
    Private Shared Sub ClickNode(b As Browser, text As String)
        ' The node's postback argument sits in an HTML-escaped script call naming RadTreeView1 and
        ' is made of digits and underscores. The node text follows directly as the link content.
        ' Regex.Escape makes names with regex characters match literally. When no node shows the
        ' text, the group value is empty.
        Dim arg = Regex.Match(b.Html, "RadTreeView1&#39;,&#39;([0-9_]+)&#39;\)"">" & Regex.Escape(text) & "<").Groups(1).Value
        ' Failing here gives a clear assertion rather than a postback with an empty argument that
        ' would select nothing.
        Assert.NotEqual("", arg)
        ' Posts back with the tree as target and the captured argument, the same pair the node
        ' link's script would submit.
        b.Post(P & "RadTreeView1", arg)
    End Sub

    ' Name of the grid check box in the row showing the given text, and whether it is ticked.
    Private Shared Function Box(html As String, text As String) As String
        ' Matches a self-closing input followed immediately by a cell holding exactly the text,
        ' and returns its name attribute, or empty if absent. Posting "on" under that name is how
        ' a browser submits a ticked check box.
        Return Regex.Match(html, "name=""([^""]+)""[^>]*/></td><td>" & Regex.Escape(text) & "</td>").Groups(1).Value
    End Function

    Private Shared Function Ticked(html As String, text As String) As Boolean
        ' Uses the same row pattern as Box but captures the input's attributes. A row that is not
        ' found yields an empty string and so reads as unticked rather than failing.
        Return Regex.Match(html, "<input([^>]*)/></td><td>" & Regex.Escape(text) & "</td>").Groups(1).Value.Contains("checked")
    End Function

    Private Shared Function Shows(html As String, button As String) As Boolean
        ' A button the server did not render has no name attribute in the HTML, so this reports
        ' which actions the page currently offers.
        Return html.Contains("name=""" & P & button & """")
    End Function

    ' ---------- Login and master page ----------
    <Fact> Sub Login_LandsOnHomeWithMenu()
        Dim b As New Browser()
        b.Login()
        ' After sign-in the menu must show the General heading, a link to the rights page and the
        ' name Administrator.
        Assert.EndsWith("/HomePG.aspx", b.Url)
        Assert.Contains(">General<", b.Html)
        Assert.Contains("href=""UserGroup_Rights.aspx""", b.Html)
        Assert.Contains("Administrator", b.Html)
    End Sub

    <Fact> Sub Login_WrongPassword()
        Dim b As New Browser()
        ' A wrong password keeps the browser on Login.aspx with the generic message.
        b.Login("admin", "wrong")
        Assert.EndsWith("/Login.aspx", b.Url)
        Assert.Contains("Invalid user name or password.", b.Html)
    End Sub

    <Fact> Sub Login_InactiveUser()
        Dim name = "ina" & NewId()
        ' Status 2 with group 39. The password is copied from user 1, so signing in with "admin"
        ' is correct and only the status can cause refusal.
        NewUser(name, 2, 39)
        Dim b As New Browser()
        b.Login(name, "admin")
        Assert.Contains("This user is inactive.", b.Html)
        ' Ensures the inactive message is not replaced by the invalid-credentials one.
        Assert.DoesNotContain("Invalid user name", b.Html)
    End Sub

    <Fact> Sub Master_RedirectsWithoutSession()
        Dim b As New Browser()
        b.Get("User.aspx")
        ' Lowercasing the URL accepts the redirect target whatever its case, since other tests see
        ' Login.aspx capitalised.
        Assert.EndsWith("/login.aspx", b.Url.ToLower())
    End Sub

    <Fact> Sub Master_SignOut()
        Dim b = Open("HomePG.aspx")
        ' The sign-out link is posted as the event target with no argument.
        b.Post("ctl00$link_signout", "")
        Assert.EndsWith("/login.aspx", b.Url.ToLower())
        ' A second request shows that the session itself ended, not just that one redirect
        ' happened.
        b.Get("HomePG.aspx")
        Assert.EndsWith("/login.aspx", b.Url.ToLower())
    End Sub

    ' ---------- Change_Password ----------
    <Fact> Sub ChangePassword_ThenLoginWithNew()
        Dim name = "cp" & NewId()
        ' The user has no groups, yet must still be able to reach Change_Password.
        Dim id = NewUser(name, 1)
        Dim b = Open("Change_Password.aspx", name)
        b.Post("", "", P & "txtUName", name, P & "txtOld", "admin", P & "txtNew", "n3w", P & "txtConfirm", "n3w", P & "btn_submit", "Submit")
        Assert.Contains("ShowMsgBoxOnSuccess('Data Saved Successfully'", b.Html)
        ' The save also writes machine_name, and the test expects the loopback address.
        Assert.Equal("127.0.0.1", CStr(Db.Scalar("select machine_name::text from sec_user_mst_t where user_id = @i", "i", id)))
        ' A new browser has no session, so the new password is proven by a real sign-in.
        Dim c As New Browser()
        c.Login(name, "n3w")
        Assert.EndsWith("/HomePG.aspx", c.Url)
    End Sub

    <Fact> Sub ChangePassword_WrongOldPassword()
        Dim b = Open("Change_Password.aspx")
        b.Post("", "", P & "txtUName", "admin", P & "txtOld", "wrong", P & "txtNew", "x", P & "txtConfirm", "x", P & "btn_submit", "Submit")
        ' The same message covers a wrong user name or a wrong old password.
        Assert.Contains("ShowMsgBox('Username/Old Password is incorrect')", b.Html)
    End Sub

    ' ---------- User ----------
    <Fact> Sub User_TreeAndSelect()
        Dim name = "sel" & NewId()
        NewUser(name, 1, 39)
        Dim b = Open("User.aspx")
        ClickNode(b, name)
        ' Selecting a tree node fills the form. hidPassword stays empty, so the stored password is
        ' not written back into the page.
        Assert.Equal(name, Value(b.Html, "txtLoginName"))
        Assert.Equal("", Value(b.Html, "hidPassword"))
        ' The user was created in group 39, which this page lists as Super User.
        Assert.True(Ticked(b.Html, "Super User"))
        Assert.Contains("<option selected=""selected"" value=""1"">Active", b.Html)
    End Sub

    <Fact> Sub User_Create_ThenLogsInWithGroupMenu()
        Dim name = "new" & NewId(), grp = "g" & NewId()
        Dim gid = NewGroup(grp)
        ' Grants the new group action 1 on screen 6200, so choosing 6200 as default page falls
        ' inside the user's groups. Compare User_DefaultPageOutsideGroupsRefused, which posts 6100
        ' with no group.
        Db.Scalar("insert into sec_user_role_action_mst_t (user_role_id, screen_id, action_id) values (@g, 6200, 1)", "g", gid)
        Dim b = Open("User.aspx")
        ' hidSchoolIndex is a comma-terminated list of school ids; here one school, 901. Box ticks
        ' the new group's row in the group grid.
        b.Post("", "", P & "txtLoginName", name, P & "txtPassword", "pw1", P & "hidPassword", "pw1", P & "ddlStatus", "1",
               P & "ddlDefaultPage", "6200", P & "hidSchoolIndex", "901,", Box(b.Html, grp), "on", P & "btnSubmit", "Save")
        Assert.Contains("ShowMsgBoxOnSuccess('Data Saved Successfully','User.aspx')", b.Html)
        ' The inner joins give one row per pairing of school link and role link, so a count of one
        ' means exactly one of each.
        Dim row = Db.Table("select u.user_id, u.default_screen, s.sch_mst_id, r.user_role_id from sec_user_mst_t u join sec_user_to_school_mst_t s using (user_id) " &
                           "join sec_user_to_user_role_mst_t r using (user_id) where u.user_login_name = @n", "n", name)
        Assert.Equal(1, row.Rows.Count)
        Assert.Equal(901, row.Rows(0)("sch_mst_id"))
        Assert.Equal(gid, row.Rows(0)("user_role_id"))
        Dim c As New Browser()
        c.Login(name, "pw1")
        ' Sign-in lands on the default screen chosen above, which is User.aspx.
        Assert.EndsWith("/User.aspx", c.Url)
        Assert.Contains("href=""User.aspx""", c.Html)
        ' The menu lists only screens the user's groups grant, so User_Group is absent.
        Assert.DoesNotContain("href=""User_Group.aspx""", c.Html)
    End Sub

    <Fact> Sub User_Update()
        Dim name = "upd" & NewId()
        Dim id = NewUser(name, 1, 39)
        ' The stored password is captured first. The update posts no password fields, and the
        ' later check proves the value was left unchanged.
        Dim password = Db.Scalar("select user_login_password::text from sec_user_mst_t where user_id = @i", "i", id)
        Dim b = Open("User.aspx")
        ClickNode(b, name)
        b.Post("", "", P & "ddlStatus", "2", P & "hidSchoolIndex", "901,", P & "btnSubmit", "Save")
        Assert.Contains("ShowMsgBoxOnSuccess('Data Updated Successfully','User.aspx')", b.Html)
        Assert.Equal(password, Db.Scalar("select user_login_password::text from sec_user_mst_t where user_id = @i", "i", id))
        Assert.Equal(2, Db.Scalar("select user_status_type_id from sec_user_mst_t where user_id = @i", "i", id))
        Assert.Equal(901, Db.Scalar("select sch_mst_id from sec_user_to_school_mst_t where user_id = @i", "i", id))
        ' The group link must survive an update that posted only status and school.
        Assert.Equal(39, Db.Scalar("select user_role_id from sec_user_to_user_role_mst_t where user_id = @i", "i", id))
    End Sub

    <Fact> Sub User_Delete()
        Dim name = "del" & NewId()
        Dim id = NewUser(name, 1, 39)
        Dim b = Open("User.aspx")
        ClickNode(b, name)
        ' The hidden delete button is posted directly. It acts on the user selected through the
        ' tree.
        b.Post("", "", P & "btnHidDelete", "Delete")
        Assert.Contains("ShowMsgBoxOnSuccess('User deleted Sucessfully','User.aspx')", b.Html)
        ' count(*) is bigint in PostgreSQL, so the expected value is a Long to compare equal with
        ' the boxed result.
        Assert.Equal(0L, Db.Scalar("select count(*) from sec_user_mst_t where user_id = @i", "i", id))
        Assert.Equal(0L, Db.Scalar("select count(*) from sec_user_to_user_role_mst_t where user_id = @i", "i", id))
    End Sub

    <Fact> Sub User_AjaxCodeCheck()
        Dim b = Open("User.aspx")
        Assert.Contains("fnCheckCode", b.Html)
        Using http As New Net.Http.HttpClient()
            ' The handler exposes the page's fnCheckCode method over HTTP. This separate
            ' HttpClient carries no session cookie from b.
            Dim url = Browser.BaseUrl & "ajax/CALRIVEX.User,CALRIVEX.ashx?method=fnCheckCode"
            ' The JSON body is the argument array. "ADMIN" matches the existing admin login
            ' despite the case difference, so the result is 1.
            Assert.Contains("""value"":1", http.PostAsync(url, New Net.Http.StringContent("["""",1,""ADMIN""]")).Result.Content.ReadAsStringAsync().Result)
            ' A fresh random login name is unknown, so the result is 0.
            Assert.Contains("""value"":0", http.PostAsync(url, New Net.Http.StringContent("["""",1,""nobody" & NewId() & """]")).Result.Content.ReadAsStringAsync().Result)
        End Using
    End Sub

    <Fact> Sub User_DuplicateLoginRefused()
        Dim b = Open("User.aspx")
        ' An uppercase copy of an existing login is refused, matching the case-blind check above.
        b.Post("", "", P & "txtLoginName", "ADMIN", P & "hidPassword", "x", P & "ddlStatus", "1", P & "hidSchoolIndex", "901,", P & "btnSubmit", "Save")
        Assert.Contains("ShowMsgBox('User Already Exist')", b.Html)
        ' Still exactly one "admin" row, so no duplicate was inserted.
        Assert.Equal(1L, Db.Scalar("select count(*) from sec_user_mst_t where user_login_name = 'admin'"))
    End Sub

    <Fact> Sub User_MissingLoginName()
        Dim b = Open("User.aspx")
        b.Post("", "", P & "txtLoginName", "", P & "hidPassword", "x", P & "ddlStatus", "1", P & "hidSchoolIndex", "901,", P & "btnSubmit", "Save")
        Assert.Contains("ShowMsgBoxOnError('Data Save Failed')", b.Html)
        ' The check is table-wide: no user may exist with a null or empty login name.
        Assert.Equal(0L, Db.Scalar("select count(*) from sec_user_mst_t where coalesce(user_login_name, '') = ''"))
    End Sub

    <Fact> Sub User_DefaultPageOutsideGroupsRefused()
        Dim name = "dp" & NewId()
        Dim b = Open("User.aspx")
        ' Default page 6100 is posted while no group is ticked, so no group grants it.
        b.Post("", "", P & "txtLoginName", name, P & "hidPassword", "x", P & "ddlStatus", "1", P & "ddlDefaultPage", "6100", P & "hidSchoolIndex", "901,", P & "btnSubmit", "Save")
        Assert.Contains("ShowMsgBoxOnError('Default Page wrongly assigned!')", b.Html)
        Assert.Equal(0L, Db.Scalar("select count(*) from sec_user_mst_t where user_login_name = @n", "n", name))
    End Sub

    <Fact> Sub NoRights_GoesToHome()
        Dim name = "nr" & NewId()
        NewUser(name, 1)
        Dim b = Open("User.aspx", name)
        ' A user with no groups opening a secured page is sent to the home page instead.
        Assert.EndsWith("/HomePG.aspx", b.Url)
    End Sub

    ' ---------- User_Group ----------
    <Fact> Sub UserGroup_TreeAndSelect()
        Dim b = Open("User_Group.aspx")
        ClickNode(b, "Super User")
        Assert.Equal("Super User", Value(b.Html, "txtGroupName"))
        ' The Super User group lists admin as a ticked member.
        Assert.True(Ticked(b.Html, "admin"))
    End Sub

    <Fact> Sub UserGroup_CreateWithUsers()
        Dim user = "gu" & NewId(), grp = "g" & NewId()
        Dim uid = NewUser(user, 1)
        Dim b = Open("User_Group.aspx")
        ' Ticking the user's row in the member grid adds that user to the group being created.
        b.Post("", "", P & "txtGroupName", grp, P & "txtDescription", "Desk", Box(b.Html, user), "on", P & "btnSubmit", "Save")
        Assert.Contains("ShowMsgBoxOnSuccess('Data Saved Successfully'", b.Html)
        Assert.Equal(uid, Db.Scalar("select x.user_id from sec_user_role_mst_t r join sec_user_to_user_role_mst_t x using (user_role_id) where r.user_role_name = @n", "n", grp))
    End Sub

    <Fact> Sub UserGroup_Update()
        Dim u1 = "ua" & NewId(), u2 = "ub" & NewId(), grp = "g" & NewId()
        Dim gid = NewGroup(grp)
        ' u1 starts in the group and u2 does not.
        NewUser(u1, 1, gid)
        Dim id2 = NewUser(u2, 1)
        Dim b = Open("User_Group.aspx")
        ClickNode(b, grp)
        Assert.True(Ticked(b.Html, u1))
        ' Posting u1's box as Nothing and u2's as "on" swaps the membership.
        b.Post("", "", P & "txtDescription", "Changed", Box(b.Html, u1), Nothing, Box(b.Html, u2), "on", P & "btnSubmit", "Save")
        Assert.Contains("ShowMsgBoxOnSuccess('Data Saved Successfully'", b.Html)
        Assert.Equal("Changed", CStr(Db.Scalar("select user_role_description::text from sec_user_role_mst_t where user_role_id = @g", "g", gid)))
        ' string_agg joins every member id of the group. A result of exactly id2 proves u1 was
        ' removed and no one else was linked.
        Assert.Equal(id2.ToString(), CStr(Db.Scalar("select string_agg(user_id::text, ',') from sec_user_to_user_role_mst_t where user_role_id = @g", "g", gid)))
    End Sub

    <Fact> Sub UserGroup_Delete()
        Dim grp = "g" & NewId()
        Dim gid = NewGroup(grp)
        Dim b = Open("User_Group.aspx")
        ClickNode(b, grp)
        b.Post("", "", P & "btnHidDelete", "Delete")
        Assert.Contains("ShowMsgBoxOnSuccess('Data Deleted Successfully'", b.Html)
        ' The group row itself is gone after the hidden delete.
        Assert.Equal(0L, Db.Scalar("select count(*) from sec_user_role_mst_t where user_role_id = @g", "g", gid))
    End Sub

    <Fact> Sub UserGroup_DuplicateNameRefused()
        Dim b = Open("User_Group.aspx")
        ' "super USER" differs from the existing Super User group only in case, and is refused.
        b.Post("", "", P & "txtGroupName", "super USER", P & "btnSubmit", "Save")
        Assert.Contains("ShowMsgBoxOnError('Role Name Already Exist.')", b.Html)
        ' The exact-case name still has one row, so nothing was inserted.
        Assert.Equal(1L, Db.Scalar("select count(*) from sec_user_role_mst_t where user_role_name = 'Super User'"))
    End Sub

    <Fact> Sub UserGroup_SuperUserNotDeleted()
        ' The group is selected by query string rather than by a tree click.
        Dim b = Open("User_Group.aspx?UserRoleId=39")
        b.Post("", "", P & "btnHidDelete", "Delete")
        Assert.Contains("ShowMsgBox('Data Deletion Failed')", b.Html)
        ' The refused delete leaves the group's rights rows in place.
        Assert.True(CLng(Db.Scalar("select count(*) from sec_user_role_action_mst_t where user_role_id = 39")) > 0)
    End Sub

    ' ---------- UserGroup_Rights ----------
    <Fact> Sub Rights_HeaderShowsTheActionsOfTheModulesScreens()
        ' Adds action 9 and links it to the lowest screen of module 1000. The header for module
        ' 6000 must not list it, because the header shows only actions of the selected module's
        ' screens.
        Db.Scalar("insert into sec_action_mst_t (action_id, action_name) values (9, 'Approve')")
        Db.Scalar("insert into sec_action_to_screen_mst_t (screen_id, action_id) select min(screen_id), 9 from sec_screen_mst_t where module_id = 1000")
        Try
            Dim b = Open("UserGroup_Rights.aspx")
            b.Post("", "", P & "ddlModule", "6000", P & "ddlType", "3", P & "ddlGroup", "39", P & "btnLoadScreen", "Load")
            Assert.Contains(">Delete<", b.Html)
            Assert.DoesNotContain(">Approve<", b.Html)
        Finally
            ' These rows are global and use a fixed id, so they are removed even on failure.
            ' Otherwise the next run's insert would collide. Link rows go first, then the action.
            Db.Scalar("delete from sec_action_to_screen_mst_t where action_id = 9; delete from sec_action_mst_t where action_id = 9")
        End Try
    End Sub

    <Fact> Sub Rights_SavedRightsGovernUserPage()
        Dim grp = "g" & NewId(), user = "ru" & NewId()
        Dim gid = NewGroup(grp)
        NewUser(user, 1, gid)
        Dim b = Open("UserGroup_Rights.aspx")
        ' Loading module 6000 for the new group lists its screens with a check box per action.
        b.Post("", "", P & "ddlModule", "6000", P & "ddlType", "3", P & "ddlGroup", gid.ToString(), P & "btnLoadScreen", "Load")
        Assert.Contains("value=""6200""", b.Html)
        ' A group without rights rows renders no action box as checked.
        Assert.False(Regex.IsMatch(b.Html, "chk_\d+_\d+""[^>]*checked"))
        ' Records are separated by @; each is a screen id followed by four flags. For 6200,1,0,1,0
        ' the set flags in positions one and three are stored as action ids 1 and 3. The all-zero
        ' 6100 record stores nothing.
        b.Post("", "", P & "hidActionPattern", "6100,0,0,0,0@6200,1,0,1,0", P & "btnSubmit", "Save")
        Assert.Contains("ShowMsgBoxOnSuccess('Data Saved Successfully.'", b.Html)
        Assert.Equal("1,3", CStr(Db.Scalar("select string_agg(action_id::text, ',' order by action_id) from sec_user_role_action_mst_t where user_role_id = @g", "g", gid)))

        Dim c = Open("User.aspx", user)
        Assert.EndsWith("/User.aspx", c.Url)
        ' The group's rights on User.aspx do not show Save before a user is selected.
        Assert.False(Shows(c.Html, "btnSubmit"))
        ClickNode(c, user)
        ' Save appears once a record is selected, while Delete stays hidden.
        Assert.True(Shows(c.Html, "btnSubmit"))
        Assert.False(Shows(c.Html, "btnDelete"))
        c.Get("User_Group.aspx")
        ' No right on User_Group, so the user is sent home.
        Assert.EndsWith("/HomePG.aspx", c.Url)
    End Sub
End Class
