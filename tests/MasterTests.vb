Imports System.Text.RegularExpressions
Imports Xunit

' Masters: Currency, Config_Comments, MiscNoType, Parameter, parameter_index (+ department), Diamond_Picture.
Public Class MasterTests
    ''' <summary>
    ''' Posted field names use this '$' form, while element ids in the page use '_', which Checked
    ''' matches.
    ''' </summary>
    Const P As String = "ctl00$ContentPlaceHolder1$"

    ''' <summary>
    ''' Finds the input whose id ends with the given id, optionally after any prefix ending in '_',
    ''' and reports whether its tag text contains 'checked'; a missing input gives False.
    ''' </summary>
    Private Shared Function Checked(html As String, id As String) As Boolean
        Return Regex.Match(html, "<input[^>]*id=""([^""]*_)?" & id & """[^>]*>").Value.Contains("checked")
    End Function

    ' ---------- Currency ----------
    <Fact> Sub Currency_ListAndSort()
        ' Sorting by symbol twice flips the order: US Dollar comes before Euro after the first
        ' click, Euro first after the second.
        Dim b = Open("Currency.aspx")
        Assert.Contains(">Pound Sterling<", b.Html)
        b.Post(P & "gvCurrency", "Sort$CURRENCY_SYMBOL")
        Assert.True(b.Html.IndexOf(">US Dollar<") < b.Html.IndexOf(">Euro<"))
        b.Post(P & "gvCurrency", "Sort$CURRENCY_SYMBOL")
        Assert.True(b.Html.IndexOf(">Euro<") < b.Html.IndexOf(">US Dollar<"))
    End Sub

    <Fact> Sub Currency_Select()
        Dim b = Open("Currency.aspx")
        ' Selecting a currency fills its fields and disables txtCurrency, so an existing
        ' currency's name cannot be edited.
        b.Post(LinkOf(b.Html, "US Dollar"), "")
        Assert.Equal("Dollar", Value(b.Html, "txtUnit"))
        Assert.Equal("USD", Value(b.Html, "txtSymbol"))
        Assert.Contains("disabled", Regex.Match(b.Html, "<input[^>]*_txtCurrency""[^>]*>").Value)
    End Sub

    <Fact> Sub Currency_Add()
        Dim name = "Cur" & NewId()
        Dim b = Open("Currency.aspx")
        b.Post("", "", P & "txtCurrency", name, P & "txtUnit", "Unit", P & "txtSubUnit", "Sub", P & "txtSymbol", "C$", P & "btnSubmit", "Save")
        Assert.Contains("Data Saved Successfully", b.Html)
        Assert.Equal("C$", CStr(Db.Scalar("select currency_symbol::text from com_currency_mst_t where currency_name = @n", "n", name)))
    End Sub

    <Fact> Sub Currency_Update()
        Dim name = "Cur" & NewId()
        ' Inserted straight into the table with unit Old and no symbol, then selected through its
        ' grid link and saved with the new unit.
        Db.Scalar("insert into com_currency_mst_t (location_mst_id, currency_name, currency_unit) values (1, @n, 'Old')", "n", name)
        Dim b = Open("Currency.aspx")
        b.Post(LinkOf(b.Html, name), "")
        b.Post("", "", P & "txtUnit", "New", P & "txtSymbol", "NW", P & "btnSubmit", "Save")
        Assert.Contains("Data Saved Successfully", b.Html)
        Assert.Equal("New", CStr(Db.Scalar("select currency_unit::text from com_currency_mst_t where currency_name = @n", "n", name)))
    End Sub

    <Fact> Sub Currency_Delete()
        Dim name = "Cur" & NewId()
        Db.Scalar("insert into com_currency_mst_t (location_mst_id, currency_name) values (1, @n)", "n", name)
        Dim b = Open("Currency.aspx")
        ' RowOf gives the grid row's field-name prefix; appending chk_row ticks that row's box.
        b.Post("", "", RowOf(b.Html, "gvCurrency", name) & "chk_row", "on", P & "btnDelete", "Delete")
        Assert.Contains("Data Deleted Successfully", b.Html)
        ' count(*) comes back as a boxed Long, so the expected value must be 0L for Assert.Equal
        ' to match.
        Assert.Equal(0L, Db.Scalar("select count(*) from com_currency_mst_t where currency_name = @n", "n", name))
    End Sub

    <Fact> Sub Currency_DuplicateAndInUseRefused()
        Dim b = Open("Currency.aspx")
        ' Lower-case 'euro' is refused against the seeded Euro, so the duplicate check ignores
        ' case and Euro stays single.
        b.Post("", "", P & "txtCurrency", "euro", P & "btnSubmit", "Save")
        Assert.Contains("Duplicate Currency Found", b.Html)
        Assert.Equal(1L, Db.Scalar("select count(*) from com_currency_mst_t where currency_name = 'Euro'"))
        Dim name = "Cur" & NewId()
        Dim id = Db.Scalar("insert into com_currency_mst_t (location_mst_id, currency_name) values (1, @n) returning currency_id", "n", name)
        ' A course pointing at the new currency puts it in use.
        Db.Scalar("insert into com_course_mst_t (location_mst_id, course_name, currency_id) values (1, @n, @c)", "n", "Course " & name, "c", id)
        b.Get("Currency.aspx")
        b.Post("", "", RowOf(b.Html, "gvCurrency", name) & "chk_row", "on", P & "btnDelete", "Delete")
        Assert.Contains("Currency is being used cannot Delete", b.Html)
        Assert.Equal(1L, Db.Scalar("select count(*) from com_currency_mst_t where currency_name = @n", "n", name))
        Db.Scalar("insert into com_currency_mst_t (location_mst_id, currency_name) values (1, @n)", "n", name & "z")
        b.Get("Currency.aspx")
        ' Ticking an in-use and an unused currency together still shows the refusal, yet the
        ' unused one is deleted.
        b.Post("", "", RowOf(b.Html, "gvCurrency", name) & "chk_row", "on", RowOf(b.Html, "gvCurrency", name & "z") & "chk_row", "on", P & "btnDelete", "Delete")
        Assert.Contains("Currency is being used cannot Delete", b.Html)
        Assert.Equal(0L, Db.Scalar("select count(*) from com_currency_mst_t where currency_name = @n", "n", name & "z"))
    End Sub

    <Fact> Sub Currency_NoRights_GoesHome()
        Dim id = NewId()
        ' A role with no action rows and a user in it; opening the page must send them to
        ' HomePG.aspx without the grid.
        Dim role = Db.Scalar("insert into sec_user_role_mst_t (user_role_name, location_mst_id) values (@n, 1) returning user_role_id", "n", "NoRights" & id)
        Dim user = Db.Scalar("insert into sec_user_mst_t (user_login_name, user_login_password, username, location_mst_id) values (@n, 'W3V4y4YRwOM=', @n, 1) returning user_id", "n", "nr" & id)
        Db.Scalar("insert into sec_user_to_user_role_mst_t (user_id, user_role_id, location_mst_id) values (@u, @r, 1)", "u", user, "r", role)
        Dim b As New Browser()
        b.Login("nr" & id, "admin")
        b.Get("Currency.aspx")
        Assert.EndsWith("HomePG.aspx", b.Url)
        Assert.DoesNotContain("gvCurrency", b.Html)
    End Sub

    ' ---------- Config_Comments ----------
    Private Shared Function CommentType(b As Browser, type As Object) As String
        ' Changes ddlComments to the given type and returns the page listing that type's comments.
        Return b.Post(P & "ddlComments", "", P & "ddlComments", type.ToString())
    End Function

    Private Shared Function NewCommentType() As Object
        ' Each call adds a new value under lookup 36 and returns its id, so the test gets a
        ' comment type that has no comments yet.
        Return Db.Scalar("insert into com_lookup_values_mst_t (lookup_id, location_mst_id, lookup_value_name) values (36, 1, @n) returning lookup_value_id", "n", "Type " & NewId())
    End Function

    <Fact> Sub Comments_ListByType()
        Dim b = Open("Config_Comments.aspx")
        Assert.Contains(">Invoice Comment<", b.Html)
        ' Type 10 lists its own comments, and Certificate is not one of them.
        CommentType(b, 10)
        Assert.Contains(">Standard<", b.Html)
        Assert.Contains("Payment within 30 days.", b.Html)
        Assert.DoesNotContain(">Certificate<", b.Html)
    End Sub

    <Fact> Sub Comments_SelectOnLaterPage()
        Dim type = NewCommentType()
        For i = 1 To 7
            ' Seven comments, each with a description of two lines joined by CRLF plus a trailing
            ' blank line, enough to reach a second grid page.
            Db.Scalar("insert into ctl_config_comment_mst_t (location_mst_id, comment_type, comment_name, comment_desc) values (1, @t, @n, @d)", "t", type, "n", "Note" & i, "d", "Line " & i & vbCrLf & "Two" & vbCrLf & vbCrLf)
        Next
        Dim b = Open("Config_Comments.aspx")
        CommentType(b, type)
        b.Post(P & "gvConfgComm", "Page$2")
        Assert.Contains(">Note7<", b.Html)
        ' Select$n counts rows within the current page, so this picks the second row of page 2,
        ' expected to be Note7; its first description line lands in txtCom1.
        b.Post(P & "gvConfgComm", "Select$1")
        Assert.Equal("Note7", Value(b.Html, "txtName"))
        Assert.StartsWith("Line 7", Value(b.Html, "txtCom1"))
    End Sub

    <Fact> Sub Comments_Add()
        Dim name = "Com" & NewId()
        Dim b = Open("Config_Comments.aspx")
        CommentType(b, 10)
        ' A type 10 row is selected first and then the type is changed to 11; the save must create
        ' a new type 11 comment and leave Reminder alone.
        b.Post(P & "gvConfgComm", "Select$" & RowIndex(b.Html, "Reminder"))
        CommentType(b, 11)
        b.Post("", "", P & "txtName", name, P & "txtCom1", "First line", P & "txtCom2", "Second line", P & "btnSubmit", "Save")
        Assert.Contains("Data Saved Successfully", b.Html)
        Dim row = Db.Table("select comment_type, comment_desc::text d, default_flag::text f from ctl_config_comment_mst_t where comment_name = @n", "n", name).Rows(0)
        Assert.Equal(11, CInt(row("comment_type")))
        ' The text boxes are stored joined by CRLF, each followed by one, and a new comment is not
        ' the default.
        Assert.StartsWith("First line" & vbCrLf & "Second line" & vbCrLf, CStr(row("d")))
        Assert.Equal("N", CStr(row("f")))
    End Sub

    <Fact> Sub Comments_Update()
        Dim name = "Com" & NewId()
        Dim type = NewCommentType()
        Db.Scalar("insert into ctl_config_comment_mst_t (location_mst_id, comment_type, comment_name, comment_desc) values (1, @t, @n, @d)", "t", type, "n", name, "d", "Old" & vbCrLf & "x" & vbCrLf & vbCrLf)
        Dim b = Open("Config_Comments.aspx")
        CommentType(b, type)
        b.Post(P & "gvConfgComm", "Select$" & RowIndex(b.Html, name))
        Assert.Equal(name, Value(b.Html, "txtName"))
        ' txtCom3 and txtCom4 are cleared; the description must start with the two new lines, and
        ' the renamed comment is found under its new name.
        b.Post("", "", P & "txtName", name & "u", P & "txtCom1", "New", P & "txtCom2", "y", P & "txtCom3", "", P & "txtCom4", "", P & "btnSubmit", "Save")
        Assert.Contains("Data Updated Successfully", b.Html)
        Assert.StartsWith("New" & vbCrLf & "y", CStr(Db.Scalar("select comment_desc::text from ctl_config_comment_mst_t where comment_name = @n", "n", name & "u")))
    End Sub

    ' Position of the comment among the grid rows of the current page.
    Private Shared Function RowIndex(html As String, name As String) As Integer
        ' Each grid row follows its Select$n link, and the row's second cell holds the name;
        ' Singleline lets .*? cross line breaks. IndexOf gives -1 when the name is not on this
        ' page, which then posts Select$-1.
        Dim names = Regex.Matches(html, "Select\$\d+&#39;\)"">\s*<td>.*?</td><td>([^<]*)</td>", RegexOptions.Singleline).Select(Function(m) m.Groups(1).Value).ToList()
        Return names.IndexOf(name)
    End Function

    <Fact> Sub Comments_Delete()
        Dim name = "Com" & NewId()
        Dim type = NewCommentType()
        Db.Scalar("insert into ctl_config_comment_mst_t (location_mst_id, comment_type, comment_name, comment_desc) values (1, @t, @n, 'a')", "t", type, "n", name)
        Dim b = Open("Config_Comments.aspx")
        CommentType(b, type)
        ' Delete with nothing ticked gives a prompt and deletes nothing.
        b.Post("", "", P & "btnDelete", "Delete")
        Assert.Contains("Select Data To Delete", b.Html)
        b.Post("", "", RowOf(b.Html, "gvConfgComm", name) & "chk_row", "on", P & "btnDelete", "Delete")
        Assert.Contains("Data Deleted Successfully", b.Html)
        Assert.Equal(0L, Db.Scalar("select count(*) from ctl_config_comment_mst_t where comment_name = @n", "n", name))
    End Sub

    <Fact> Sub Comments_DefaultComment()
        Dim type = NewCommentType()
        ' An existing default for the new type; saving another comment with chkDefault ticked must
        ' leave only the new one flagged Y.
        Db.Scalar("insert into ctl_config_comment_mst_t (location_mst_id, comment_type, comment_name, comment_desc, default_flag) values (1, @t, 'Old default', 'a', 'Y')", "t", type)
        Dim b = Open("Config_Comments.aspx")
        CommentType(b, type)
        b.Post("", "", P & "txtName", "New default", P & "chkDefault", "on", P & "btnSubmit", "Save")
        Assert.Contains("Data Saved Successfully", b.Html)
        Assert.Equal("New default", CStr(Db.Scalar("select string_agg(comment_name::text, ',') from ctl_config_comment_mst_t where comment_type = @t and default_flag = 'Y'", "t", type)))
        b.Get("Config_Comments.aspx")
        CommentType(b, type)
        b.Post(P & "gvConfgComm", "Select$" & RowIndex(b.Html, "New default"))
        Assert.True(Checked(b.Html, "chkDefault"))
        ' A default comment cannot be deleted, so both rows remain.
        b.Post("", "", RowOf(b.Html, "gvConfgComm", "New default") & "chk_row", "on", P & "btnDelete", "Delete")
        Assert.Contains("Default Comment Cannot Be Deleted", b.Html)
        Assert.Equal(2L, Db.Scalar("select count(*) from ctl_config_comment_mst_t where comment_type = @t", "t", type))
    End Sub

    <Fact> Sub Comments_DuplicateRefused()
        Dim b = Open("Config_Comments.aspx")
        CommentType(b, 10)
        ' Name matching ignores case: 'standard' collides with the seeded Standard.
        b.Post("", "", P & "txtName", "standard", P & "btnSubmit", "Save")
        Assert.Contains("Duplicate Code Found, Save Failed", b.Html)
        Assert.Equal(1L, Db.Scalar("select count(*) from ctl_config_comment_mst_t where comment_type = 10 and comment_name = 'Standard'"))
    End Sub

    ' ---------- MiscNoType ----------
    Private Shared Function NodeOf(html As String, tree As String, text As String) As String
        ' Tree node links carry the tree name and a path of digits and underscores in an encoded
        ' script call; the path of the node with this text is returned for posting to the tree, or
        ' an empty string when no node has that text. The text is escaped, the tree name is not.
        Return Regex.Match(html, tree & "&#39;,&#39;([0-9_]+)&#39;\)""[^>]*>" & Regex.Escape(text) & "<").Groups(1).Value
    End Function

    Private Shared Function NewMiscType() As String
        Dim name = "Misc" & NewId()
        ' Created with issue authority Office and no screen links.
        Db.Scalar("insert into com_misc_number_type_mst_t (location_mst_id, misc_number_type, issue_authority) values (1, @n, 'Office')", "n", name)
        Return name
    End Function

    <Fact> Sub MiscType_TreeAndSelect()
        Dim b = Open("MiscNoType.aspx")
        b.Post(P & "mics_type_tree", NodeOf(b.Html, "mics_type_tree", "Passport No"))
        Assert.Equal("Passport No", Value(b.Html, "TextBox1"))
        Assert.Equal("Government", Value(b.Html, "txt_issu_auth"))
        ' Grid field names use '$' and element ids '_', so the prefix is converted before Checked
        ' looks up the Student row's boxes.
        Dim student = RowOf(b.Html, "mics_grid", "Student").Replace("$", "_")
        Assert.True(Checked(b.Html, student & "grid_display_check"))
        Assert.True(Checked(b.Html, student & "grid_required_check"))
        Assert.True(Checked(b.Html, student & "chk_exp_date"))
        Assert.False(Checked(b.Html, RowOf(b.Html, "mics_grid", "School").Replace("$", "_") & "grid_display_check"))
    End Sub

    <Fact> Sub MiscType_Add()
        Dim name = "Misc" & NewId()
        Dim b = Open("MiscNoType.aspx")
        Dim school = RowOf(b.Html, "mics_grid", "School")
        ' Only the School row is ticked, for display and expiry date, so exactly one link row is
        ' saved: screen 2300, expiry Y, required N, and the type's prefix flag Y.
        b.Post("", "", P & "TextBox1", name, P & "txt_issu_auth", "Embassy", P & "chkPrefix", "on", school & "grid_display_check", "on", school & "chk_exp_date", "on", P & "btn_submit", "Save")
        Assert.Contains("Data Saved Successfully", b.Html)
        Dim row = Db.Table("select t.prefix::text p, l.screen_id, l.screen_mics_exp_status::text e, l.screen_misc_no_type_status::text r from com_misc_number_type_mst_t t join ctl_misc_no_type_to_scr_mst_t l using (misc_number_type_id) where t.misc_number_type = @n", "n", name)
        Assert.Single(row.Rows)
        Assert.Equal(2300, CInt(row.Rows(0)("screen_id")))
        Assert.Equal("Y", CStr(row.Rows(0)("e")))
        Assert.Equal("N", CStr(row.Rows(0)("r")))
        Assert.Equal("Y", CStr(row.Rows(0)("p")))
    End Sub

    <Fact> Sub MiscType_UpdateScreens()
        Dim name = NewMiscType()
        Dim b = Open("MiscNoType.aspx")
        b.Post(P & "mics_type_tree", NodeOf(b.Html, "mics_type_tree", name))
        Dim student = RowOf(b.Html, "mics_grid", "Student")
        ' Display and required ticked on the Student row store a link under screen 2100 with
        ' required Y and expiry N.
        b.Post("", "", P & "txt_issu_auth", "Town hall", student & "grid_display_check", "on", student & "grid_required_check", "on", P & "btn_submit", "Save")
        Assert.Contains("Data Saved Successfully", b.Html)
        Assert.Equal("Town hall|2100|Y|N", CStr(Db.Scalar("select t.issue_authority || '|' || l.screen_id || '|' || l.screen_misc_no_type_status || '|' || l.screen_mics_exp_status from com_misc_number_type_mst_t t join ctl_misc_no_type_to_scr_mst_t l using (misc_number_type_id) where t.misc_number_type = @n", "n", name)))
        b.Get("MiscNoType.aspx")
        b.Post(P & "mics_type_tree", NodeOf(b.Html, "mics_type_tree", name))
        ' Posting Student's display box with Nothing, with no other row ticked, must remove every
        ' link row of the type.
        b.Post("", "", RowOf(b.Html, "mics_grid", "Student") & "grid_display_check", Nothing, P & "btn_submit", "Save")
        Assert.Contains("Data Saved Successfully", b.Html)
        Assert.Equal(0L, Db.Scalar("select count(*) from com_misc_number_type_mst_t t join ctl_misc_no_type_to_scr_mst_t l using (misc_number_type_id) where t.misc_number_type = @n", "n", name))
    End Sub

    <Fact> Sub MiscType_Delete()
        Dim name = NewMiscType()
        Dim b = Open("MiscNoType.aspx")
        ' Delete with no tree node selected asks for a type first.
        b.Post("", "", P & "btn_delete", "Delete")
        Assert.Contains("Select Mics Type", b.Html)
        b.Post(P & "mics_type_tree", NodeOf(b.Html, "mics_type_tree", name))
        b.Post("", "", P & "btn_delete", "Delete")
        Assert.Contains("Data Deleted Successfully", b.Html)
        Assert.Equal(0L, Db.Scalar("select count(*) from com_misc_number_type_mst_t where misc_number_type = @n", "n", name))
    End Sub

    <Fact> Sub MiscType_DuplicateRefused()
        Dim b = Open("MiscNoType.aspx")
        ' Lower-case 'passport no' collides with the seeded Passport No.
        b.Post("", "", P & "TextBox1", "passport no", P & "btn_submit", "Save")
        Assert.Contains("Duplicate record cannot be saved.", b.Html)
        Assert.Equal(1L, Db.Scalar("select count(*) from com_misc_number_type_mst_t where misc_number_type = 'Passport No'"))
    End Sub

    ' ---------- Parameter and its ordering page ----------
    Private Shared Function NewLookup(ParamArray values() As String) As Integer
        Dim id = CInt(Db.Scalar("insert into com_lookup_mst_t (lookup_name, location_mst_id) values (@n, 1) returning lookup_id", "n", "Lookup " & NewId()))
        For i = 0 To values.Length - 1
            ' Each value gets its first three letters upper-cased as its code and order 1, 2, 3 in
            ' turn; Substring(0, 3) throws for a value shorter than three characters, and two
            ' values sharing their first three letters get the same code.
            Db.Scalar("insert into com_lookup_values_mst_t (lookup_id, location_mst_id, lookup_name_code, lookup_value_name, lookup_value_order) values (@l, 1, @c, @v, @o)", "l", id, "c", values(i).Substring(0, 3).ToUpper(), "v", values(i), "o", i + 1)
        Next
        Return id
    End Function

    Private Shared Function OpenLookup(srvr As String, lookupId As Integer) As Browser
        ' srvr is passed straight to the page; the lookup is found in Par_tree by its stored name
        ' and its node is posted.
        Dim b = Open("Parameter.aspx?srvr=" & srvr)
        Dim name = CStr(Db.Scalar("select lookup_name::text from com_lookup_mst_t where lookup_id = @i", "i", lookupId))
        b.Post(P & "Par_tree", NodeOf(b.Html, "Par_tree", name))
        Return b
    End Function

    <Fact> Sub Parameter_LocalAndGlobalTrees()
        Dim b = Open("Parameter.aspx?srvr=N")
        Assert.Contains(">Course Level<", b.Html)
        Assert.Contains(">Document Type<", b.Html)
        b.Get("Parameter.aspx?srvr=Y")
        Assert.Contains(">Document Type<", b.Html)
        ' srvr=N shows local and global lookups, srvr=Y only global ones such as Document Type.
        Assert.DoesNotContain(">Course Level<", b.Html)
        b.Post(P & "Par_tree", NodeOf(b.Html, "Par_tree", "Document Type"))
        Assert.Contains("value=""Identity Card""", b.Html)
    End Sub

    <Fact> Sub Parameter_SelectLookup()
        Dim b = Open("Parameter.aspx?srvr=N")
        b.Post(P & "Par_tree", NodeOf(b.Html, "Par_tree", "Course Level"))
        Assert.Contains("value=""Advanced""", b.Html)
        Assert.Contains("sho_hid = true; hid_div();", b.Html)
        b.Get("Parameter.aspx?srvr=N")
        b.Post(P & "Par_tree", NodeOf(b.Html, "Par_tree", "Invoice Type"))
        Assert.Contains("Global Parameter", b.Html)
        ' Invoice Type is global, so on the srvr=N page it is marked Global Parameter and its
        ' values are rendered disabled.
        Assert.Contains("disabled", Regex.Match(b.Html, "<input[^>]*value=""Credit Note""[^>]*>").Value)
    End Sub

    <Fact> Sub Parameter_LoadShowsGroup()
        Dim group = NewLookup("One")
        Dim lookup = NewLookup("Alpha")
        ' The second lookup is put into the first one's group.
        Db.Scalar("update com_lookup_mst_t set lookup_group_id = @g where lookup_id = @l", "g", group, "l", lookup)
        For Each srvr In {"N", "Y"}
            ' On each pass the lookup's global status is set to match srvr, so it appears in that
            ' page's tree; Load must list the group's name in ddl_groupe either way.
            Db.Scalar("update com_lookup_mst_t set lookup_global_status = @s where lookup_id = @l", "s", srvr, "l", lookup)
            Dim b = OpenLookup(srvr, lookup)
            b.Post("", "", P & "btn_load", "Load")
            Dim groups = Regex.Match(b.Html, "<select[^>]*ddl_groupe"".*?</select>", RegexOptions.Singleline).Value
            Assert.Contains(">" & CStr(Db.Scalar("select lookup_name::text from com_lookup_mst_t where lookup_id = @g", "g", group)) & "</option>", groups)
        Next
    End Sub

    <Fact> Sub Parameter_EditAddRemoveSave()
        Dim lookup = NewLookup("Alpha", "Beta")
        Dim b = OpenLookup("N", lookup)
        b.Post("", "", P & "btn_add", "Add Row")
        ' The last txt_grid_code name in the page belongs to the row Add Row appended; its prefix
        ' ending in '$' is kept to address that row's fields.
        Dim added = Regex.Matches(b.Html, "name=""(ctl00\$ContentPlaceHolder1\$grid_parameter\$ctl\d+\$)txt_grid_code""").Last().Groups(1).Value
        Assert.NotEqual("", added)
        Dim beta = RowOf(b.Html, "grid_parameter", "Beta")
        ' Gamma goes into the new row, Beta is renamed and its chkStatus ticked, which must store
        ' status N while the others stay Y; Gamma is ordered last.
        b.Post("", "", added & "txt_grid_code", "GAM", added & "txt_grid_name", "Gamma", beta & "txt_grid_name", "Beta two", beta & "chkStatus", "on", P & "btn_submit", "Save")
        Assert.Contains("Data Saved Successfully", b.Html)
        Assert.Equal("Alpha|Y,Beta two|N,Gamma|Y", CStr(Db.Scalar("select string_agg(lookup_value_name || '|' || status, ',' order by lookup_value_order) from com_lookup_values_mst_t where lookup_id = @l", "l", lookup)))
        b = OpenLookup("N", lookup)
        ' Remove takes Gamma out of the grid; only the page is checked here, with no save.
        b.Post("", "", RowOf(b.Html, "grid_parameter", "Gamma") & "chk_par_item", "on", P & "btn_reldelete", "Remove")
        Assert.DoesNotContain("value=""Gamma""", b.Html)
        Assert.Contains("value=""Alpha""", b.Html)
    End Sub

    <Fact> Sub Parameter_DuplicateCodeRefused()
        Dim lookup = NewLookup("Alpha", "Beta")
        Dim b = OpenLookup("N", lookup)
        ' Giving Beta Alpha's code ALP must be refused, and Beta keeps BET; the reverse, Alpha to
        ' BET, is refused as well.
        b.Post("", "", RowOf(b.Html, "grid_parameter", "Beta") & "txt_grid_code", "ALP", P & "btn_submit", "Save")
        Assert.DoesNotContain("Data Saved Successfully", b.Html)
        Assert.Equal("BET", CStr(Db.Scalar("select lookup_name_code::text from com_lookup_values_mst_t where lookup_id = @l and lookup_value_name = 'Beta'", "l", lookup)))
        b = OpenLookup("N", lookup)
        b.Post("", "", RowOf(b.Html, "grid_parameter", "Alpha") & "txt_grid_code", "BET", P & "btn_submit", "Save")
        Assert.DoesNotContain("Data Saved Successfully", b.Html)
    End Sub

    <Fact> Sub ParameterIndex_ReorderValuesAndReturn()
        Dim lookup = NewLookup("One", "Two", "Three")
        Dim b = OpenLookup("N", lookup)
        ' Order opens the index page for this lookup; HiddenField1 holds the value ids in their
        ' current order, comma-separated.
        b.Post("", "", P & "btn_index", "Order")
        Assert.Contains("parameter_index.aspx?page=1&pid=" & lookup & "&pageid=N", b.Url)
        Dim ids = Value(b.Html, "HiddenField1").Split(","c)
        Assert.Equal(3, ids.Length)
        ' Posting the ids reversed saves that order and returns to the Parameter page for the same
        ' lookup, and the stored order becomes Three, Two, One.
        b.Post("", "", P & "HiddenField1", String.Join(",", ids.Reverse()), P & "btn_submit", "Save")
        Assert.Contains("Parameter.aspx?srvr=N&pid=" & lookup, b.Url)
        Assert.Contains("value=""Three""", b.Html)
        Assert.Equal("Three,Two,One", CStr(Db.Scalar("select string_agg(lookup_value_name::text, ',' order by lookup_value_order) from com_lookup_values_mst_t where lookup_id = @l", "l", lookup)))
        b.Get("parameter_index.aspx?page=1&pid=" & lookup & "&pageid=N")
        Assert.True(b.Html.IndexOf(">Three<") < b.Html.IndexOf(">One<"))
        ' Back returns to the Parameter page without a pid.
        b.Post("", "", P & "btn_back", "Back")
        Assert.EndsWith("Parameter.aspx?srvr=N", b.Url)
        Assert.Contains(">Course Level<", b.Html)
    End Sub

    <Fact> Sub ParameterIndex_ReorderDepartments()
        Dim b = Open("department.aspx")
        Assert.Contains(">Sales<", b.Html)
        b.Get("parameter_index.aspx?page=2")
        ' Option values are two numbers joined by '~', and the first is the department id.
        Dim ids = Regex.Matches(b.Html, "<option[^>]*value=""(\d+~\d+)""").Select(Function(m) m.Groups(1).Value).ToArray()
        Assert.True(ids.Length >= 3)
        Dim order = ids.Reverse().ToArray()
        b.Post("", "", P & "HiddenField1", String.Join(",", order), P & "btn_submit", "Save")
        Assert.EndsWith("department.aspx?query=y", b.Url)
        Dim first = CInt(order(0).Split("~"c)(0))
        ' The first id in the posted list gets dept_order 0.
        Assert.Equal(0, CInt(Db.Scalar("select dept_order from com_department_mst_t where dept_mst_id = @d", "d", first)))
        ' The first and last departments of the posted order are read sorted by dept_order and
        ' must show in the grid in that sequence; the search starts at gvDept so earlier text on
        ' the page cannot match.
        Dim names = Db.Table("select dept_name::text n from com_department_mst_t where dept_mst_id = @a or dept_mst_id = @b order by dept_order", "a", first, "b", CInt(order.Last().Split("~"c)(0)))
        Dim grid = b.Html.Substring(b.Html.IndexOf("gvDept"))
        Assert.True(grid.IndexOf(">" & CStr(names.Rows(0)("n")) & "<") < grid.IndexOf(">" & CStr(names.Rows(1)("n")) & "<"))
    End Sub

    ' ---------- Diamond_Picture ----------
    Private Shared Function LoadShape(code As String) As Browser
        Dim b = Open("Diamond_Picture.aspx")
        ' Enters the shape code, presses Load and returns the browser on the resulting page.
        b.Post("", "", P & "txtShapeCode", code, P & "btnLoad", "Load")
        Return b
    End Function

    <Fact> Sub Diamond_ChooseShape()
        Dim b = LoadShape("RB")
        Assert.Equal("Round Brilliant", Value(b.Html, "txtShape"))
        ' RB resolves to Round Brilliant with hidden id 1001 and its picture path; an unknown code
        ' gives No Record Found.
        Assert.Equal("1001", Value(b.Html, "hidcode"))
        Assert.Contains("Diamond_Pictures/Round Brilliant/RB_top.swf", b.Html)
        Assert.True(Checked(b.Html, "chkAngle"))
        b = LoadShape("ZZ")
        Assert.Contains("No Record Found", b.Html)
    End Sub

    <Fact> Sub Diamond_UploadAndSaveNew()
        ' Existing image and picture rows for shape 1009 are removed first, so the save creates a
        ' new record and the join below finds one row.
        Db.Scalar("delete from ctl_shape_image_t where shape_code_mst_id = 1009")
        Db.Scalar("delete from com_diamond_picture_mst_t where shape_code_mst_id = 1009")
        Dim file = "test_" & NewId()
        Dim b = LoadShape("PR")
        Assert.Equal("1009", Value(b.Html, "hidcode"))
        ' Uploads four bytes as x.swf, with the name to save them under in txtShape1; the preview
        ' path is that name plus .swf.
        b.PostFile(P & "AsyncFileUpload1", "x.swf", New Byte() {70, 87, 83, 9}, P & "txtShape1", file)
        Assert.Contains("Diamond_Pictures/Princess Cut//" & file & ".swf", b.Html)
        b.Post("", "", P & "chkCutGrade", "on", P & "btn_submit", "Save")
        Assert.Contains("Data Saved Successfully", b.Html)
        ' Cut grade Y, image name file.swf, top flag Y and default flag N are expected.
        Assert.Equal("Y|" & file & ".swf|Y|N", CStr(Db.Scalar("select p.cut_grade || '|' || i.image_name || '|' || i.top_flag || '|' || i.default_flag from com_diamond_picture_mst_t p join ctl_shape_image_t i using (diamond_picture_mst_id) where p.shape_code_mst_id = 1009")))
        Dim saved As New Browser()
        ' A new Browser that has not logged in fetches the stored file from the site, and the same
        ' four bytes must come back.
        saved.Get("Diamond_Pictures/Princess%20Cut/" & file & ".swf")
        Assert.Equal(New Byte() {70, 87, 83, 9}, saved.Bytes)
    End Sub

    <Fact> Sub Diamond_ListSelectAndUpdate()
        Dim pic = Db.Scalar("select diamond_picture_mst_id from com_diamond_picture_mst_t where shape_code_mst_id = 1003")
        Dim file = "test_" & NewId() & ".swf"
        ' An extra image is attached to the existing shape 1003 picture, marked top but not
        ' default.
        Db.Scalar("insert into ctl_shape_image_t (diamond_picture_mst_id, shape_code_mst_id, location_mst_id, image_name, shape, top_flag, default_flag) values (@p, 1003, 1, @f, 'Oval', 'Y', 'N')", "p", pic, "f", file)
        Dim b = LoadShape("OV")
        Assert.Contains(">" & file & "<", b.Html)
        ' The fields start with chkAngle and Save; each DataList item's chkDiamond2 is then added,
        ' ticked only for the item whose hidden image name is the new file and sent as Nothing for
        ' the rest.
        Dim fields As New List(Of String) From {P & "chkAngle", "on", P & "btn_submit", "Save"}
        For Each m As Match In Regex.Matches(b.Html, "name=""(ctl00\$ContentPlaceHolder1\$DataList1\$ctl\d+\$)chkDiamond2""")
            Dim own = Regex.Match(b.Html, Regex.Escape(m.Groups(1).Value) & "hid_IMAGE_NAME"" value=""([^""]*)""").Groups(1).Value
            fields.AddRange({m.Groups(1).Value & "chkDiamond2", If(own = file, "on", Nothing)})
        Next
        b.Post("", "", fields.ToArray())
        Assert.Contains("Data Saved Successfully", b.Html)
        ' The ticked image becomes shape_1_name, angle becomes Y, and it is then the only image of
        ' the picture flagged both top and default.
        Assert.Equal(file & "|Y", CStr(Db.Scalar("select shape_1_name || '|' || angle from com_diamond_picture_mst_t where diamond_picture_mst_id = @p", "p", pic)))
        Assert.Equal(file, CStr(Db.Scalar("select string_agg(image_name::text, ',') from ctl_shape_image_t where diamond_picture_mst_id = @p and top_flag = 'Y' and default_flag = 'Y'", "p", pic)))
    End Sub
End Class
