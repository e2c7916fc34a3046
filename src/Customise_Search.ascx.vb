Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.OleDb
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports TELVODOR
''' <summary>
''' Lets a user build an ad hoc query over one form's table or view: choose output columns, add
''' filter conditions, choose sort fields or pick a saved report, then run the query. On the first
''' load, the FormID query-string value drives every metadata lookup through clsSearch. Later
''' postbacks work from ViewState tables (dtDisplay, dtCondition, dtReport, dtSelCondition, dtO) and
''' from the state of the list controls. Conditions are added one at a time: btnConRight_Click picks
''' a field, an operator radio button sets how the value is entered, and btnAddCon_Click adds a
''' labelled grid row. btnSearch_Click assembles SELECT, FROM, WHERE and ORDER BY into
''' Session("Query"), can save the result as a report, and then redirects to search_result.aspx.
''' </summary>
Public Class Customise_Search
    Inherits System.Web.UI.UserControl
    ''' <summary>
    ''' Data-access helper. fncInitializeConn creates a new one at the top of every Page_Load, so
    ''' every handler can use it.
    ''' </summary>
    Dim objSearch As clsSearch
    ''' <summary>
    ''' Working copy of the added filter conditions. It survives postbacks only as
    ''' ViewState("dtSelCondition"), and each handler that needs it reloads it from there.
    ''' </summary>
    Dim dtSelCondition As DataTable
    ''' <summary>
    ''' Row that fnFillGrid is filling before it is added to dtSelCondition.
    ''' </summary>
    Dim drSelConditon As DataRow
    ''' <summary>
    ''' Accumulator shared by fnGetFilter and fnGetNumFilter. Each call appends one condition and
    ''' returns all the text so far, including the leading " WHERE " that btnSearch_Click later
    ''' strips. It starts fresh on each request because the control is rebuilt per request. The
    ''' local strCond inside btnSearch_Click hides this field only in that method; the filter
    ''' functions still write here.
    ''' </summary>
    Dim strCond As String = " WHERE "
    ''' <summary>
    ''' Chosen sort fields (DISPLAY_FIELD_NAME, FIELD_NAME), kept in ORDER BY order and mirrored in
    ''' ViewState("dtO"). It is Nothing when no sort field has been chosen yet.
    ''' </summary>
    Dim dtO As DataTable
    ''' <summary>
    ''' Duplicate flag that fnFillGrid sets when the same field and condition already exist. It
    ''' starts False on every request, so the single add done per postback sees a clean flag.
    ''' </summary>
    Dim bool As Boolean = False
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        fncInitializeConn()
        Ajax.Utility.RegisterTypeForAjax(GetType(Customise_Search))
        Dim FORM_ID As Integer
        If Request.QueryString("FormID") IsNot Nothing Then
            ' Convert.ToInt16 throws on a FormID that is not numeric or is out of range. Each Fill
            ' method and GetKeyFields repeat the same conversion.
            FORM_ID = Convert.ToInt16(Request.QueryString("FormID"))
        End If
        ' Metadata is loaded only on the first request. On postbacks the list controls restore
        ' their items from view state and the ViewState tables hold the rest. The Filter tab is
        ' the one shown first.
        If Not IsPostBack Then
            FillDisplay()
            FillSort()
            FillFilter()
            FillReport()
            GetKeyFields()
            Report.Style.Add("display", "none")
            Display.Style.Add("display", "none")
            Filter.Style.Add("display", "")
            Sort.Style.Add("display", "none")
            divCondition.Style.Add("display", "none")
            divBtnAdd.Style.Add("display", "none")
            divModifyQuery.Style.Add("display", "none")
        End If
        ' Re-added on every request because ListItem attributes are not kept in view state, so the
        ' client check fnValid would otherwise be lost after the first postback.
        For i As Integer = 0 To ChklFilter.Items.Count - 1
            ChklFilter.Items(i).Attributes.Add("onclick", "javascript:return fnValid(this.id);")
        Next
    End Sub

    ''' <summary>
    ''' Gives each request its own clsSearch instance before any handler runs.
    ''' </summary>
    Private Sub fncInitializeConn()
        objSearch = New clsSearch
    End Sub
    ''' <summary>
    ''' Stores the form's primary key field and form name in Session and the table or view name in
    ''' ViewState. If the reader yields several rows, the last one wins; with no rows nothing is
    ''' written. btnSearch_Click needs the key field and table name, and btnBack_Click needs the
    ''' form name.
    ''' </summary>
    Private Sub GetKeyFields()
        Dim drResult As SqlDataReader = objSearch.GetKeyFields(Convert.ToInt16(Request.QueryString("FormID")))
        While drResult.Read
            Session("Screen_Primary_Key_Field") = drResult.Item("Screen_Primary_Key_Field").ToString()
            ViewState("Screen_Table_OR_View_Name") = drResult.Item("Screen_Table_OR_View_Name").ToString()
            Session("FORM_NAME") = drResult.Item("FORM_NAME").ToString()
        End While
        drResult.Close()
    End Sub

    ''' <summary>
    ''' Fills the saved-report dropdown for this form and keeps the report table in
    ''' ViewState("dtReport"), so btnSearch_Click can later read a chosen report's stored query
    ''' parts without another database call.
    ''' </summary>
    Private Sub FillReport()
        Dim DtReports As DataTable = objSearch.getReports(Convert.ToInt16(Request.QueryString("FormID")))
        If DtReports.Rows.Count > 0 Then
            drdReport.DataSource = DtReports
            drdReport.DataTextField = "REPORT_NAME"
            drdReport.DataValueField = "REPORT_ID"
            drdReport.DataBind()
        End If
        ' The "--Select--" item with value "-1" is inserted even when no reports exist.
        ' btnSearch_Click reads "-1" as "build the query from the chosen columns" and any other
        ' value as a REPORT_ID.
        Dim fieldItem As ListItem = New ListItem
        fieldItem.Text = "--Select--"
        fieldItem.Value = "-1"
        drdReport.Items.Insert(0, fieldItem)
        ViewState("dtReport") = DtReports
    End Sub

    ''' <summary>
    ''' Fields flagged "Y" in FIELD_DEFAULT_STATUS start in the chosen-column list and fields
    ''' flagged "N" in the available list; other values appear in neither. The whole table goes to
    ''' ViewState("dtDisplay") so btnSearch_Click can map each chosen FIELD_NAME back to its display
    ''' name.
    ''' </summary>
    Private Sub FillDisplay()
        Dim dt As DataTable = objSearch.getSearchFields(Convert.ToInt16(Request.QueryString("FormID")), "S")
        ViewState("dtDisplay") = dt
        If dt.Rows.Count > 0 Then
            For Each dr As DataRow In dt.Rows
                If dr("FIELD_DEFAULT_STATUS").ToString = "Y" Then
                    Dim dList As New ListItem
                    dList.Text = dr("FIELD_DISPLAY_NAME").ToString
                    dList.Value = dr("FIELD_NAME").ToString
                    chklSelDisplay.Items.Add(dList)
                ElseIf dr("FIELD_DEFAULT_STATUS").ToString = "N" Then
                    Dim dList As New ListItem
                    dList.Text = dr("FIELD_DISPLAY_NAME").ToString
                    dList.Value = dr("FIELD_NAME").ToString
                    chklDisplay.Items.Add(dList)
                End If

            Next
        End If


    End Sub

    ''' <summary>
    ''' Lists the fields that can be filtered. dtCondition is saved only when rows exist, and
    ''' btnConRight_Click and fnFieldName depend on it; without it, fnFieldName rejects every field.
    ''' </summary>
    Private Sub FillFilter()
        Dim dt As DataTable = objSearch.getSearchFields(Convert.ToInt16(Request.QueryString("FormID")), "W")
        If (dt.Rows.Count > 0) Then
            ' Item text is the display name and item value is the field name. The value later
            ' becomes hidConId and then the Data_Field that goes into SQL.
            ModComm.fncFillCheckBoxListWithDt(ChklFilter, dt, "Field_Display_Name", "Field_Name", "")
            ViewState("dtCondition") = dt
        End If
    End Sub

    ''' <summary>
    ''' Lists the sortable fields. No table is kept here; after this, the available sort fields live
    ''' only in ChklSort and the chosen ones in dtO.
    ''' </summary>
    Private Sub FillSort()
        Dim dt As DataTable = objSearch.getSearchFields(Convert.ToInt16(Request.QueryString("FormID")), "O")
        If (dt.Rows.Count > 0) Then
            ModComm.fncFillCheckBoxListWithDt(ChklSort, dt, "Field_Display_Name", "Field_Name", "")
        End If

    End Sub

    ''' <summary>
    ''' Moves the checked available columns to the chosen list in two passes. The first pass copies
    ''' checked items into chklSelDisplay. The second pass removes from chklDisplay whatever is now
    ''' also in chklSelDisplay. Removing inside the first For Each would change the collection being
    ''' enumerated.
    ''' </summary>
    Private Sub btnDisRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDisRight.Click
        For Each lstItem As ListItem In chklDisplay.Items
            If lstItem.Selected Then

                lstItem.Selected = False
                chklSelDisplay.Items.Add(lstItem)

                btnDisAllLeft.Enabled = True
                btnDisLeft.Enabled = True

            End If
        Next

        ' Contains compares ListItems by text and value, so it matches the items just copied.
        For Each lstItem As ListItem In chklSelDisplay.Items
            If chklDisplay.Items.Contains(lstItem) Then
                chklDisplay.Items.Remove(lstItem)
            End If
        Next

        ' Once the available list is empty, only the buttons that move columns back remain
        ' enabled.
        If chklDisplay.Items.Count = 0 Then

            btnDisAllRight.Enabled = False
            btnDisRight.Enabled = False
            btnDisAllLeft.Enabled = True
            btnDisLeft.Enabled = True
        End If
        ' Every handler resets the inline display of the three tab panels, so the tab the user was
        ' working on stays visible after the postback.
        Display.Style.Add("display", "")
        Sort.Style.Add("display", "none")
        Filter.Style.Add("display", "none")
        ' Queues a call to the client function fnSelTab. All calls use the same type and key
        ' "Msg", so only one such block is emitted per response even when a helper registers it
        ' again.
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' Mirror of btnDisRight_Click, moving checked chosen columns back to the available list with
    ''' the same two-pass removal.
    ''' </summary>
    Private Sub btnDisLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDisLeft.Click
        For Each lstItem As ListItem In chklSelDisplay.Items
            If lstItem.Selected Then
                lstItem.Selected = False
                chklDisplay.Items.Add(lstItem)
                btnDisAllRight.Enabled = True
                btnDisRight.Enabled = True
            End If
        Next


        ' The second pass removes the moved items from the chosen list; when that list empties,
        ' btnSearch_Click does nothing because it requires at least one chosen column.
        For Each lstItem As ListItem In chklDisplay.Items
            If chklSelDisplay.Items.Contains(lstItem) Then
                chklSelDisplay.Items.Remove(lstItem)
            End If
        Next
        If chklSelDisplay.Items.Count = 0 Then
            btnDisAllRight.Enabled = True
            btnDisRight.Enabled = True
            btnDisAllLeft.Enabled = False
            btnDisLeft.Enabled = False
        End If
        Display.Style.Add("display", "")
        Sort.Style.Add("display", "none")
        Filter.Style.Add("display", "none")
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' Items are appended in list order below any columns already chosen, so their relative order
    ''' becomes their order in the SELECT list.
    ''' </summary>
    Private Sub btnDisAllRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDisAllRight.Click
        For Each lstItem As ListItem In chklDisplay.Items
            lstItem.Selected = False
            chklSelDisplay.Items.Add(lstItem)
        Next
        ' The list is cleared after the loop rather than inside it, so the enumerated collection
        ' is not changed during iteration.
        chklDisplay.Items.Clear()
        btnDisAllRight.Enabled = False
        btnDisRight.Enabled = False
        btnDisAllLeft.Enabled = True
        btnDisLeft.Enabled = True

        Display.Style.Add("display", "")
        Sort.Style.Add("display", "none")
        Filter.Style.Add("display", "none")
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' Returns every chosen column to the end of the available list and disables the buttons that
    ''' would move columns back.
    ''' </summary>
    Private Sub btnDisAllLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDisAllLeft.Click
        For Each lstItem As ListItem In chklSelDisplay.Items
            lstItem.Selected = False
            chklDisplay.Items.Add(lstItem)
        Next
        chklSelDisplay.Items.Clear()
        btnDisAllLeft.Enabled = False
        btnDisLeft.Enabled = False
        btnDisAllRight.Enabled = True
        btnDisRight.Enabled = True
        Display.Style.Add("display", "")
        Sort.Style.Add("display", "none")
        Filter.Style.Add("display", "none")
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' Only the first checked filter field is handled, because SelectedItem returns the
    ''' lowest-index selection; it is unchecked at the end, so the user picks one field per click.
    ''' Its text and name go to lblCondition and hidConId, which fnFillGrid later stores as Field
    ''' and Data_Field.
    ''' </summary>
    Protected Sub btnConRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConRight.Click
        If ChklFilter.SelectedItem IsNot Nothing Then
            lblCondition.Text = ChklFilter.SelectedItem.Text
            hidConId.Value = ChklFilter.SelectedValue
            divText.Visible = False
            divCondition.Style.Add("display", "none")
            divCon.Visible = False
            ' Every operator radio is cleared, so the user must choose an operator afresh for the
            ' new field.
            fnrdoDeselect()
            Dim drFName() As DataRow
            If ViewState("dtCondition") IsNot Nothing Then
                Dim dtCond As DataTable = ViewState("dtCondition")
                ' DataTable.Select with the field name single-quoted in the filter expression.
                drFName = dtCond.Select("Field_NAME = '" + ChklFilter.SelectedValue + "'")
                If drFName IsNot Nothing Then
                    ' A FIELD_DATA_TYPE of "NUMBER" in any case shows the numeric operators; every
                    ' other type gets the string operators.
                    If drFName(0).Item("FIELD_DATA_TYPE").ToString.ToUpper = "NUMBER" Then
                        divNumCond.Visible = True
                        divStrCond.Visible = False
                        divBtnAdd.Style.Add("display", "")
                    ElseIf drFName(0).Item("FIELD_DATA_TYPE").ToString.ToUpper <> "NUMBER" Then
                        divNumCond.Visible = False
                        divStrCond.Visible = True
                        divBtnAdd.Style.Add("display", "")
                    End If
                    ' FIELD_LOOKUP_STATUS decides where candidate values come from, and
                    ' ViewState("Param") records it for fnHideShow and fngetcon on later
                    ' postbacks. "O" fills chkCondition from the list format in FIELD_QUERY, "Y"
                    ' runs FIELD_QUERY as a query, and "N" means the user types the value.
                    If drFName(0).Item("FIELD_LOOKUP_STATUS").ToString.ToUpper = "O" Then
                        chkCondition.Items.Clear()
                        fnFillValues(drFName(0).Item("FIELD_QUERY").ToString)
                        divCondition.Style.Add("display", "none")
                        ViewState("Param") = "O"
                    ElseIf drFName(0).Item("FIELD_LOOKUP_STATUS").ToString.ToUpper = "Y" Then
                        ' The query result is bound with column 0 as value and column 1 as text;
                        ' the list is refilled only when rows come back.
                        Dim dt As DataTable = objSearch.getQueryFData(drFName(0).Item("FIELD_QUERY").ToString)
                        If dt IsNot Nothing And dt.Rows.Count > 0 Then
                            chkCondition.Items.Clear()
                            fillCondCombo(chkCondition, dt)
                            divCondition.Style.Add("display", "none")
                        End If
                        ViewState("Param") = "Y"
                    ElseIf drFName(0).Item("FIELD_LOOKUP_STATUS").ToString.ToUpper = "N" Then
                        divText.Visible = False
                        divCondition.Style.Add("display", "none")
                        divCon.Visible = False
                        ViewState("Param") = "N"
                    End If


                End If

            End If
            ' Unchecking the field prevents it from being picked again by the next click without a
            ' fresh choice.
            ChklFilter.SelectedItem.Selected = False
        End If
        Display.Style.Add("display", "none")
        Sort.Style.Add("display", "none")
        Filter.Style.Add("display", "")
        btnConRight.Focus()
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub


    ''' <summary>
    ''' Resets all string and numeric operator radios. btnAddCon_Click uses the first checked radio,
    ''' so any radio left checked from a previous field would decide the next add.
    ''' </summary>
    Private Sub fnrdoDeselect()
        rdStrContain.Checked = False
        rdStrEnd.Checked = False
        rdStrNotContain.Checked = False
        rdStrNotEnd.Checked = False
        rdStrNotNull.Checked = False
        rdStrNotOneOf.Checked = False
        rdStrNotStart.Checked = False
        rdStrNull.Checked = False
        rdStrOneOf.Checked = False
        rdStrStart.Checked = False
        rdStrEqualTo.Checked = False
        rdStrNotEqualTo.Checked = False
        rdNumBetween.Checked = False
        rdNumEqual.Checked = False
        rdNumGreater.Checked = False
        rdNumLess.Checked = False
        rdNumNotEqual.Checked = False
        rdNumNotNull.Checked = False
        rdNumNull.Checked = False
    End Sub

    ''' <summary>
    ''' Binds any query result to the list, taking column 0 as the item value and column 1 as the
    ''' visible text, so FIELD_QUERY must return at least two columns in that order. Neither ByRef
    ''' parameter is reassigned.
    ''' </summary>
    Private Sub fillCondCombo(ByRef objDDL As CheckBoxList, ByRef Dt As DataTable)
        objDDL.DataSource = Dt
        objDDL.DataTextField = Dt.Columns.Item(1).ToString
        objDDL.DataValueField = Dt.Columns.Item(0).ToString()
        objDDL.DataBind()
    End Sub


    ''' <summary>
    ''' strValues holds pieces separated by "~". A piece of the form "Text|Value" becomes one item
    ''' directly. A piece without "|" is run as a query through getQueryFData, and each result row
    ''' becomes an item with column 1 as text and column 0 as value. For example, "Open|1~Closed|2"
    ''' gives two items. Both kinds of piece may be mixed, and any parts after a second "|" are
    ''' ignored.
    ''' </summary>
    Private Sub fnFillValues(ByVal strValues As String)
        Dim strT() As String = Split(strValues, "~")
        For i As Integer = 0 To strT.Length - 1
            Dim strT1() As String = Split(strT(i), "|")
            If strT1.Length > 1 Then
                If Not strT1 Is Nothing Then
                    Dim objItem As New ListItem
                    objItem.Text = strT1(0)
                    objItem.Value = strT1(1)
                    chkCondition.Items.Add(objItem)
                End If
            Else
                ' Query rows are added in the order the query returns them, after any literal
                ' items from earlier pieces.
                Dim dt As DataTable = objSearch.getQueryFData(strT1(0))
                If dt.Rows.Count > 0 Then
                    For Each dr As DataRow In dt.Rows
                        Dim objItem As New ListItem
                        objItem.Text = dr(1)
                        objItem.Value = dr(0)
                        chkCondition.Items.Add(objItem)
                    Next

                End If
            End If
        Next

    End Sub
    
    ''' <summary>
    ''' Shared pattern of the string operators that take one value. fnHideShow with con "Y" shows
    ''' the single text box for lookup status Y or O, ClearCom wipes earlier input, and the operator
    ''' name is shown in lblCon only when the text box is the active input.
    ''' </summary>
    Private Sub rdStrStart_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdStrStart.CheckedChanged
        fnHideShow(ViewState("Param").ToString, "Y")
        ClearCom()
        If divCon.Visible = True Then lblCon.Text = "Start with"
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    Private Sub rdStrEnd_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdStrEnd.CheckedChanged
        fnHideShow(ViewState("Param").ToString, "Y")
        ClearCom()
        If divCon.Visible = True Then lblCon.Text = "End with"
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' Null tests need no value, so all value inputs are hidden; fngetcon then returns whatever
    ''' txtCon holds, which ClearCom has just emptied.
    ''' </summary>
    Private Sub rdStrNotNull_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdStrNotNull.CheckedChanged
        divCondition.Style.Add("display", "none")
        divText.Visible = False
        divCon.Visible = False
        ClearCom()
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    Private Sub rdStrNull_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdStrNull.CheckedChanged
        divCondition.Style.Add("display", "none")
        divText.Visible = False
        divCon.Visible = False
        ClearCom()
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    Private Sub rdStrContain_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdStrContain.CheckedChanged
        fnHideShow(ViewState("Param").ToString, "Y")
        ClearCom()
        If divCon.Visible = True Then lblCon.Text = "Contain"
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    Private Sub rdStrNotContain_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdStrNotContain.CheckedChanged
        fnHideShow(ViewState("Param").ToString, "Y")
        ClearCom()
        If divCon.Visible = True Then lblCon.Text = "Not Contain"
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' The "one of" operators pass con "N". For lookup status Y or O this shows the checkbox list
    ''' of values instead of the text box. For status N the text box stays, and the user types a
    ''' comma-separated list that fnConvert later splits.
    ''' </summary>
    Private Sub rdStrNotOneOf_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdStrNotOneOf.CheckedChanged
        fnHideShow(ViewState("Param").ToString, "N")
        ClearCom()
        If divCon.Visible = True Then lblCon.Text = "Not one of"
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    Private Sub rdStrOneOf_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdStrOneOf.CheckedChanged
        fnHideShow(ViewState("Param").ToString, "N")
        ClearCom()
        If divCon.Visible = True Then lblCon.Text = "One of"
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' Unchecks every candidate value and empties the text box and its caption, so switching
    ''' operators never carries earlier input into fngetcon.
    ''' </summary>
    Private Sub ClearCom()
        For Each lstItem As ListItem In chkCondition.Items
            If lstItem.Selected Then lstItem.Selected = False
        Next
        lblCon.Text = ""
        txtCon.Text = ""
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' opt is the lookup status kept in ViewState("Param"); con is "Y" for operators that take one
    ''' typed value and "N" for list operators. Status N shows the text box whatever con is. Status
    ''' Y or O with con "Y" shows the text box and hides the value list; with con "N" it shows the
    ''' value list and hides the text box. Any other opt leaves the panels unchanged. fngetcon later
    ''' reads divCon.Visible to decide where the value comes from.
    ''' </summary>
    Private Sub fnHideShow(ByVal opt As String, Optional ByVal con As String = "Y")
        If opt = "N" Then
            divText.Visible = False
            divCon.Visible = True
            divCondition.Style.Add("display", "none")
        ElseIf opt = "Y" And con = "N" Then
            divText.Visible = False
            divCon.Visible = False
            divCondition.Visible = True
            divBtnAdd.Visible = True
            divCondition.Style.Add("display", "")
        ElseIf opt = "Y" And con = "Y" Then
            divText.Visible = False
            divCon.Visible = True
            divCondition.Visible = True
            divBtnAdd.Visible = True
            divCondition.Style.Add("display", "none")
        ElseIf opt = "O" And con = "Y" Then
            divText.Visible = False
            divCon.Visible = True
            divCondition.Style.Add("display", "none")
            divBtnAdd.Visible = True
        ElseIf opt = "O" And con = "N" Then
            divText.Visible = False
            divCon.Visible = False
            divCondition.Style.Add("display", "")
            divBtnAdd.Visible = True
        End If
    End Sub

    Private Sub rdStrNotStart_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdStrNotStart.CheckedChanged
        fnHideShow(ViewState("Param").ToString, "Y")
        ClearCom()
        If divCon.Visible = True Then lblCon.Text = "Not Start with"
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    Private Sub rdStrNotEnd_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdStrNotEnd.CheckedChanged
        fnHideShow(ViewState("Param").ToString, "Y")
        ClearCom()
        If divCon.Visible = True Then lblCon.Text = "Not End with"
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    Private Sub rdStrNotEqualTo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdStrNotEqualTo.CheckedChanged
        fnHideShow(ViewState("Param").ToString, "Y")
        ClearCom()
        If divCon.Visible = True Then lblCon.Text = "Not Equal to"
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    Private Sub rdStrEqualTo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdStrEqualTo.CheckedChanged
        fnHideShow(ViewState("Param").ToString, "Y")
        ClearCom()
        If divCon.Visible = True Then lblCon.Text = "Equal to"
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' Between needs two numbers, so the second box is shown. fngetcon joins both as "From And To",
    ''' the form that fnNumCrit and the BETWEEN clause expect.
    ''' </summary>
    Private Sub rdNumBetween_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdNumBetween.CheckedChanged
        divText.Visible = True
        lblCon_2.Visible = True
        txtCon_2.Visible = True
        lblCon_1.Text = "From"
        lblCon_2.Text = "To"
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' Single-value numeric operators hide the second box. fngetcon adds a second value only when
    ''' txtCon_2 is non-empty, and it clears both boxes after reading them.
    ''' </summary>
    Private Sub rdNumEqual_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdNumEqual.CheckedChanged
        divText.Visible = True
        lblCon_1.Text = "Equal to"
        lblCon_2.Visible = False
        txtCon_2.Visible = False
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' Null tests take no value. With divText hidden, fngetcon reads txtCon instead of the number
    ''' boxes when the lookup status is N.
    ''' </summary>
    Private Sub rdNumNull_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdNumNull.CheckedChanged
        divText.Visible = False
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    Private Sub rdNumGreater_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdNumGreater.CheckedChanged
        divText.Visible = True
        lblCon_1.Text = "Greater than"
        lblCon_2.Visible = False
        txtCon_2.Visible = False
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    Private Sub rdNumLess_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdNumLess.CheckedChanged
        divText.Visible = True
        lblCon_1.Text = "Less than"
        lblCon_2.Visible = False
        txtCon_2.Visible = False
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    Private Sub rdNumNotEqual_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdNumNotEqual.CheckedChanged
        divText.Visible = True
        lblCon_1.Text = "Not Equal to"
        lblCon_2.Visible = False
        txtCon_2.Visible = False
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    Private Sub rdNumNotNull_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdNumNotNull.CheckedChanged
        divText.Visible = False
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub
   
    ''' <summary>
    ''' The string radios are checked in a fixed order and only the first checked one is added. The
    ''' numeric chain then runs on its own with conType "N", because the two groups are separate
    ''' controls.
    ''' </summary>
    Private Sub btnAddCon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddCon.Click
        If rdStrNull.Checked = True Then
            fnFillGrid(rdStrNull)
        ElseIf rdStrNotNull.Checked = True Then
            fnFillGrid(rdStrNotNull)
        ElseIf rdStrContain.Checked = True Then
            fnFillGrid(rdStrContain)
        ElseIf rdStrEnd.Checked = True Then
            fnFillGrid(rdStrEnd)
        ElseIf rdStrNotContain.Checked = True Then
            fnFillGrid(rdStrNotContain)

        ElseIf rdStrNotEnd.Checked = True Then
            fnFillGrid(rdStrNotEnd)
        ElseIf rdStrNotOneOf.Checked = True Then
            fnFillGrid(rdStrNotOneOf)
        ElseIf rdStrNotStart.Checked = True Then
            fnFillGrid(rdStrNotStart)
        ElseIf rdStrOneOf.Checked = True Then
            fnFillGrid(rdStrOneOf)
        ElseIf rdStrStart.Checked = True Then
            fnFillGrid(rdStrStart)
        ElseIf rdStrEqualTo.Checked = True Then
            fnFillGrid(rdStrEqualTo)
        ElseIf rdStrNotEqualTo.Checked = True Then
            fnFillGrid(rdStrNotEqualTo)
        End If

        ' fnNumCrit raises FormatException when a typed number does not parse. It is caught here,
        ' so no row is added and the page returns normally, although fngetcon has already cleared
        ' the inputs.
        Try
        If rdNumBetween.Checked = True Then
            fnFillGrid(rdNumBetween, "N")
        ElseIf rdNumEqual.Checked = True Then
            fnFillGrid(rdNumEqual, "N")
        ElseIf rdNumGreater.Checked = True Then
            fnFillGrid(rdNumGreater, "N")
        ElseIf rdNumLess.Checked = True Then
            fnFillGrid(rdNumLess, "N")
        ElseIf rdNumNotEqual.Checked = True Then
            fnFillGrid(rdNumNotEqual, "N")
        ElseIf rdNumNotNull.Checked = True Then
            fnFillGrid(rdNumNotNull, "N")
        ElseIf rdNumNull.Checked = True Then
            fnFillGrid(rdNumNull, "N")
        End If
        Catch ex As FormatException
        End Try

        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' Adds one condition row for the given operator radio if it is checked. On the first call this
    ''' creates the condition table; later calls reload it from ViewState. fngetcon reads and clears
    ''' the value. A row with the same Field and the same Condition text, ignoring case, is skipped.
    ''' Otherwise the new row stores the operator (Con), value (Crit), field name (Data_Field) and a
    ''' ready SQL fragment (Query).
    ''' </summary>
    Private Sub fnFillGrid(ByRef objRdo As RadioButton, Optional ByVal conType As String = "S")
        If (ViewState("dtSelCondition") Is Nothing) Then
            dtSelCondition = New DataTable
            Dim dtCol As New DataColumn
            ' "No" auto-increments from 1, and getLabel reads it just after NewRow assigns it. The
            ' first row gets 1, labelled "[a]"; the second gets 2, labelled "[b]".
            dtCol.DataType = System.Type.GetType("System.Int32")
            With dtCol
                .AutoIncrement = True
                .AutoIncrementSeed = 1
                .AutoIncrementStep = 1
                .ColumnName = "No"
            End With
            dtSelCondition.Columns.Add(dtCol)
            dtSelCondition.Columns.Add("Label")
            dtSelCondition.Columns.Add("Field")
            dtSelCondition.Columns.Add("Condition")
            dtSelCondition.Columns.Add("LogicalCon")
            dtSelCondition.Columns.Add("ConType")
            dtSelCondition.Columns.Add("Con")
            dtSelCondition.Columns.Add("Crit")
            dtSelCondition.Columns.Add("Data_Field")
            dtSelCondition.Columns.Add("Query")

            If objRdo.Checked = True Then
                Dim strCon As String = ""
                strCon = fngetcon()

                ' Duplicate check: the same Field and the same "operator value" text, ignoring
                ' case. For example, adding Contain "abc" twice on one field keeps a single row.
                For Each Dr As DataRow In dtSelCondition.Rows
                    If Dr("Field").ToString = lblCondition.Text.ToString Then
                        If Dr("Condition").ToString.ToUpper = objRdo.Text.ToString.ToUpper + " " + strCon.ToUpper Then
                            bool = True
                            Exit For
                        End If
                    End If
                Next

                If bool = False Then
                    ' NewRow assigns the next auto-increment number even though the row is not yet
                    ' in the table, which is why the label can be computed before Rows.Add.
                    drSelConditon = dtSelCondition.NewRow()
                    drSelConditon("Label") = getLabel(drSelConditon("No").ToString)
                    drSelConditon("Field") = lblCondition.Text.ToString
                    drSelConditon("Condition") = objRdo.Text.ToString + " " + strCon
                    ' LogicalCon is always "Y" here. The AND/OR choice is read later from each
                    ' grid row's chkCon checkbox.
                    drSelConditon("LogicalCon") = "Y"
                    drSelConditon("ConType") = conType
                    drSelConditon("Con") = objRdo.Text.ToString
                    drSelConditon("Crit") = strCon
                    drSelConditon("Data_Field") = hidConId.Value
                    ' Query is built now, and fnFieldName validates the field name against
                    ' dtCondition in the process. btnSearch_Click substitutes this text for the
                    ' label when the user has typed a custom expression.
                    If conType = "S" Then
                        drSelConditon("Query") = fnGenQuery(objRdo.Text.ToString, strCon, hidConId.Value)
                    ElseIf conType = "N" Then
                        drSelConditon("Query") = fnGenNumQuery(objRdo.Text.ToString, strCon, hidConId.Value)
                    End If
                    dtSelCondition.Rows.Add(drSelConditon)
                End If
            End If
            ViewState("dtSelCondition") = dtSelCondition
        Else
            ' Same steps as the first-call branch, applied to the table restored from ViewState.
            dtSelCondition = ViewState("dtSelCondition")

            If objRdo.Checked = True Then
                Dim strCon As String = ""
                strCon = fngetcon()

                For Each Dr As DataRow In dtSelCondition.Rows
                    If Dr("Field").ToString = lblCondition.Text.ToString Then
                        If Dr("Condition").ToString.ToUpper = objRdo.Text.ToString.ToUpper + " " + strCon.ToUpper Then
                            bool = True
                            Exit For
                        End If
                    End If
                Next

                If bool = False Then
                    drSelConditon = dtSelCondition.NewRow()
                    drSelConditon("Label") = getLabel(drSelConditon("No").ToString)
                    drSelConditon("Field") = lblCondition.Text.ToString
                    drSelConditon("Condition") = objRdo.Text.ToString + " " + strCon
                    drSelConditon("LogicalCon") = "Y"
                    drSelConditon("ConType") = conType
                    drSelConditon("Con") = objRdo.Text.ToString
                    drSelConditon("Crit") = strCon
                    drSelConditon("Data_Field") = hidConId.Value
                    If conType = "S" Then
                        drSelConditon("Query") = fnGenQuery(objRdo.Text.ToString, strCon, hidConId.Value)
                    ElseIf conType = "N" Then
                        drSelConditon("Query") = fnGenNumQuery(objRdo.Text.ToString, strCon, hidConId.Value)
                    End If
                    dtSelCondition.Rows.Add(drSelConditon)
                End If
            End If
        End If

        ' The grid is rebound and the table saved back on every call, so the grid and
        ' ViewState("dtSelCondition") stay in step.
        gvCondition.DataSource = dtSelCondition
        gvCondition.DataBind()
        ViewState("dtSelCondition") = dtSelCondition

        ' The expression editor is offered once two or more conditions exist; a single condition
        ' needs no AND/OR.
        If dtSelCondition.Rows.Count > 1 Then
            divModifyQuery.Style.Add("display", "")
        End If

        ' The edited expression is cleared because it may refer to labels from an earlier state of
        ' the grid.
        txtSelCon.Text = ""

        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' Maps row numbers 1–26 to "[a]"–"[z]"; any other text is wrapped in brackets as it is, so row
    ''' 27 gets "[27]". Users type these labels in txtSelCon, and fnCheckCond and btnSearch_Click
    ''' replace them.
    ''' </summary>
    Private Function getLabel(ByVal strNo As String) As String
        Dim strRes As String
        If strNo = "1" Then
            strRes = "[a]"
        ElseIf strNo = "2" Then
            strRes = "[b]"
        ElseIf strNo = "3" Then
            strRes = "[c]"
        ElseIf strNo = "4" Then
            strRes = "[d]"
        ElseIf strNo = "5" Then
            strRes = "[e]"
        ElseIf strNo = "6" Then
            strRes = "[f]"
        ElseIf strNo = "7" Then
            strRes = "[g]"
        ElseIf strNo = "8" Then
            strRes = "[h]"
        ElseIf strNo = "9" Then
            strRes = "[i]"
        ElseIf strNo = "10" Then
            strRes = "[j]"
        ElseIf strNo = "11" Then
            strRes = "[k]"
        ElseIf strNo = "12" Then
            strRes = "[l]"
        ElseIf strNo = "13" Then
            strRes = "[m]"
        ElseIf strNo = "14" Then
            strRes = "[n]"
        ElseIf strNo = "15" Then
            strRes = "[o]"
        ElseIf strNo = "16" Then
            strRes = "[p]"
        ElseIf strNo = "17" Then
            strRes = "[q]"
        ElseIf strNo = "18" Then
            strRes = "[r]"
        ElseIf strNo = "19" Then
            strRes = "[s]"
        ElseIf strNo = "20" Then
            strRes = "[t]"
        ElseIf strNo = "21" Then
            strRes = "[u]"
        ElseIf strNo = "22" Then
            strRes = "[v]"
        ElseIf strNo = "23" Then
            strRes = "[w]"
        ElseIf strNo = "24" Then
            strRes = "[x]"
        ElseIf strNo = "25" Then
            strRes = "[y]"
        ElseIf strNo = "26" Then
            strRes = "[z]"
        Else
            strRes = "[" + strNo + "]"
        End If
        Return strRes
    End Function
    ''' <summary>
    ''' Reads the value for the operator being added and clears the input it came from, based on
    ''' ViewState("Param") and the panel flags set by fnHideShow. For lookup status Y or O, a hidden
    ''' text box means the texts of all checked values joined by commas, for example "A,B", which
    ''' are then unchecked; otherwise the text box is used. Item texts, not values, become the
    ''' criteria.
    ''' </summary>
    Private Function fngetcon() As String
        Dim strCon As String = ""
        If ViewState("Param").ToString = "Y" Then

            If divCon.Visible = False Then
                For Each objList As ListItem In chkCondition.Items
                    If objList.Selected Then
                        If strCon = "" Then
                            strCon = objList.Text.ToString
                        Else
                            strCon = strCon + "," + objList.Text.ToString
                        End If
                        objList.Selected = False
                    End If
                Next
                Return strCon
            ElseIf divCon.Visible = True Then
                Dim strOne As String = txtCon.Text
                txtCon.Text = ""
                Return strOne
            End If
        ElseIf ViewState("Param").ToString = "N" Then
            If divText.Visible = False Then
                Dim strOne As String = txtCon.Text
                txtCon.Text = ""
                Return strOne
            Else
                Dim strNum As String = txtCon_1.Text
                If txtCon_2.Text <> "" Then
                    strNum = strNum + " And " + txtCon_2.Text
                    txtCon_2.Text = ""
                End If
                txtCon_1.Text = ""
                Return strNum
            End If
        ElseIf ViewState("Param").ToString = "O" Then
            If divCon.Visible = False Then
                For Each objList As ListItem In chkCondition.Items
                    If objList.Selected Then
                        If strCon = "" Then
                            strCon = objList.Text.ToString
                        Else
                            strCon = strCon + "," + objList.Text.ToString
                        End If
                        objList.Selected = False
                    End If
                Next
                Return strCon
            ElseIf divCon.Visible = True Then
                Dim strOne As String = txtCon.Text
                txtCon.Text = ""
                Return strOne
            End If
        End If
        ' Reached for an unknown Param or when no branch returned, so the caller receives Nothing
        ' as the criterion.
        Return Nothing
    End Function

    ''' <summary>
    ''' Each checked row of the sort repeater is matched to its dtO row by FIELD_NAME, appended back
    ''' to ChklSort and removed from dtO. The repeater is then rebound from the updated table.
    ''' </summary>
    Private Sub btnSrtLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSrtLeft.Click
        dtO = ViewState("dtO")
        For Each itemHeader As RepeaterItem In rptSelSort.Items
            If CType(itemHeader.FindControl("chkSort"), CheckBox).Checked = True Then
                dtO = ViewState("dtO")
                Dim drO() As DataRow = Nothing
                drO = dtO.Select("FIELD_NAME = '" + CType(itemHeader.FindControl("hidField"), HiddenField).Value + "'")
                If Not drO Is Nothing Then
                    Dim ItemO As New ListItem
                    ItemO.Text = CType(itemHeader.FindControl("chkSort"), CheckBox).Text
                    ItemO.Value = CType(itemHeader.FindControl("hidField"), HiddenField).Value
                    ChklSort.Items.Add(ItemO)
                    dtO.Rows.Remove(drO(0))
                    dtO.AcceptChanges()
                End If
            End If
        Next

        ViewState("dtO") = dtO
        fnBind()
        Display.Style.Add("display", "none")
        Sort.Style.Add("display", "")
        Filter.Style.Add("display", "none")
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' Rebinds the sort repeater from ViewState("dtO"); with Nothing, the repeater renders no rows.
    ''' </summary>
    Private Sub fnBind()
        rptSelSort.DataSource = CType(ViewState("dtO"), DataTable)
        rptSelSort.DataBind()
    End Sub
    ''' <summary>
    ''' Appends the checked ChklSort items to the end of dtO, creating it with its two columns on
    ''' first use, so the order of clicks sets the ORDER BY order. lstI records the moved items by
    ''' list index. They are removed only after the loop, because removing them inside it would
    ''' shift the indexes the loop walks.
    ''' </summary>
    Private Sub btnSrtRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSrtRight.Click
        Dim drO As DataRow
        Dim lstI(100) As ListItem
        If ViewState("dtO") Is Nothing Then
            dtO = New DataTable
            dtO.Columns.Add("DISPLAY_FIELD_NAME")
            dtO.Columns.Add("FIELD_NAME")
            For i As Integer = 0 To ChklSort.Items.Count - 1
                If ChklSort.Items(i).Selected = True Then
                    drO = dtO.NewRow()
                    drO("DISPLAY_FIELD_NAME") = ChklSort.Items(i).Text
                    drO("FIELD_NAME") = ChklSort.Items(i).Value
                    dtO.Rows.Add(drO)
                    lstI(i) = ChklSort.Items(i)
                End If
            Next
            btnSrtAllLeft.Enabled = True
            btnSrtLeft.Enabled = True
            ViewState("dtO") = dtO
        Else
            dtO = ViewState("dtO")
            For i As Integer = 0 To ChklSort.Items.Count - 1
                If ChklSort.Items(i).Selected = True Then
                    drO = dtO.NewRow()
                    drO("DISPLAY_FIELD_NAME") = ChklSort.Items(i).Text
                    drO("FIELD_NAME") = ChklSort.Items(i).Value
                    dtO.Rows.Add(drO)
                    lstI(i) = ChklSort.Items(i)
                End If
            Next
            btnSrtAllLeft.Enabled = True
            btnSrtLeft.Enabled = True
            ViewState("dtO") = dtO
        End If
        If ChklSort IsNot Nothing Then
            For i As Integer = 0 To lstI.Length - 1
                ChklSort.Items.Remove(lstI(i))
            Next
        End If
        ' The repeater is rebound only when at least one sort field is chosen.
        If Not dtO Is Nothing And dtO.Rows.Count > 0 Then
            rptSelSort.DataSource = dtO
            rptSelSort.DataBind()
        End If
        Display.Style.Add("display", "none")
        Sort.Style.Add("display", "")
        Filter.Style.Add("display", "none")
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' Moves all remaining sort fields, in list order, after those already chosen, then empties
    ''' ChklSort and disables the buttons that move fields right.
    ''' </summary>
    Private Sub btnSrtAllRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSrtAllRight.Click
        Dim drO As DataRow
        If ViewState("dtO") Is Nothing Then
            dtO = New DataTable
            dtO.Columns.Add("DISPLAY_FIELD_NAME")
            dtO.Columns.Add("FIELD_NAME")
            For i As Integer = 0 To ChklSort.Items.Count - 1
                drO = dtO.NewRow()
                drO("DISPLAY_FIELD_NAME") = ChklSort.Items(i).Text
                drO("FIELD_NAME") = ChklSort.Items(i).Value
                dtO.Rows.Add(drO)
            Next
            btnSrtAllLeft.Enabled = True
            btnSrtLeft.Enabled = True
            ViewState("dtO") = dtO
        Else
            dtO = ViewState("dtO")
            For i As Integer = 0 To ChklSort.Items.Count - 1
                drO = dtO.NewRow()
                drO("DISPLAY_FIELD_NAME") = ChklSort.Items(i).Text
                drO("FIELD_NAME") = ChklSort.Items(i).Value
                dtO.Rows.Add(drO)
            Next
            btnSrtAllLeft.Enabled = True
            btnSrtLeft.Enabled = True
            ViewState("dtO") = dtO
        End If

        fnBind()
        ChklSort.Items.Clear()
        btnSrtAllRight.Enabled = False
        btnSrtRight.Enabled = False
        btnSrtAllLeft.Enabled = True
        btnSrtLeft.Enabled = True

        Display.Style.Add("display", "none")
        Sort.Style.Add("display", "")
        Filter.Style.Add("display", "none")
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' Returns every repeater row to ChklSort and drops dtO entirely. With ViewState("dtO") set to
    ''' Nothing, btnSrtRight_Click starts a new table and fnSortField rejects any field.
    ''' </summary>
    Private Sub btnSrtAllLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSrtAllLeft.Click
        For Each itemHeader As RepeaterItem In rptSelSort.Items
            Dim ItemO As New ListItem
            ItemO.Text = CType(itemHeader.FindControl("chkSort"), CheckBox).Text
            ItemO.Value = CType(itemHeader.FindControl("hidField"), HiddenField).Value
            ChklSort.Items.Add(ItemO)
        Next
        ViewState("dtO") = Nothing
        fnBind()
        btnSrtAllLeft.Enabled = False
        btnSrtLeft.Enabled = False
        btnSrtAllRight.Enabled = True
        btnSrtRight.Enabled = True
        Display.Style.Add("display", "none")
        Sort.Style.Add("display", "")
        Filter.Style.Add("display", "none")
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)

    End Sub
    ''' <summary>
    ''' The grid's command name carries the row's label, which selects the row to remove. Remaining
    ''' rows keep their labels and "No" values, so labels can have gaps such as "[a]" and "[c]".
    ''' </summary>
    Private Sub gvCondition_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles gvCondition.RowCommand
        Dim label As String = e.CommandName
        dtSelCondition = ViewState("dtSelCondition")
        Dim drSelcon() As DataRow
        ' Select with the label quoted inside an IN list, matching exactly one row because labels
        ' come from the row numbers.
        drSelcon = dtSelCondition.Select("Label In ('" + label + "')")
        If drSelcon IsNot Nothing Then
            dtSelCondition.Rows.Remove(drSelcon(0))
            dtSelCondition.AcceptChanges()
            gvCondition.DataSource = dtSelCondition
            gvCondition.DataBind()
            ViewState("dtSelCondition") = dtSelCondition
            txtSelCon.Text = ""

            ' Any edited expression is cleared, and the editor is hidden once fewer than two
            ' conditions remain.
            If dtSelCondition.Rows.Count > 1 Then
                divModifyQuery.Style.Add("display", "")
            Else
                divModifyQuery.Style.Add("display", "none")
            End If
        End If

        Display.Style.Add("display", "none")
        Sort.Style.Add("display", "none")
        Filter.Style.Add("display", "")
    End Sub

    ''' <summary>
    ''' Builds a starting expression from the grid rows in order. Each row contributes its first
    ''' cell's text, which btnSearch_Click expects to be the label, followed by " AND " when its
    ''' chkCon is checked or " OR " otherwise; nothing follows the last row. With rows [a], [b], [c]
    ''' and only the first checked, the result is "[a] AND [b] OR [c]". The user can then edit it,
    ''' for example by adding parentheses.
    ''' </summary>
    Private Sub btnModQuery_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnModQuery.Click
        Dim sbQuery As StringBuilder = New StringBuilder
        sbQuery = Nothing
        Dim strQuery As String = ""
        For i As Integer = 0 To gvCondition.Rows.Count - 1
            If strQuery = "" Then
                strQuery = gvCondition.Rows(i).Cells(0).Text
            Else
                strQuery = strQuery + gvCondition.Rows(i).Cells(0).Text
            End If
            If Not i = gvCondition.Rows.Count - 1 Then
                If CType(gvCondition.Rows(i).FindControl("chkCon"), CheckBox).Checked = True Then
                    strQuery = strQuery + " AND "
                Else
                    strQuery = strQuery + " OR "
                End If
            End If

        Next
        txtSelCon.Text = strQuery
        Display.Style.Add("display", "none")
        Sort.Style.Add("display", "none")
        Filter.Style.Add("display", "")
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' Runs only when at least one column is chosen. It builds the SELECT list, then FROM, WHERE
    ''' and ORDER BY in sbQuery, stores the result in Session and redirects.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        If chklSelDisplay.Items.Count > 0 Then
            Dim sbQuery As StringBuilder = New StringBuilder
            Dim strSel As String = ""
            Dim str1 As String = ""
            If Not ViewState("dtDisplay") Is Nothing Then
                Dim strO As String = ""
                Dim dtDisplay As DataTable = ViewState("dtDisplay")
                sbQuery.Length = 0
                If drdReport.SelectedValue = "-1" Then
                    sbQuery.Append("SELECT ")
                    ' The primary key always comes first. The chosen columns follow in
                    ' chklSelDisplay order as "FIELD AS [Display Name]". For example, key ID plus
                    ' NAME shown as "Name" gives "SELECT ID,NAME AS [Name]".
                    strSel = Session("Screen_Primary_Key_Field").ToString()
                    For Each lstItem As ListItem In chklSelDisplay.Items
                        strO = "'" + lstItem.Value + "'"
                        Dim drDisplay() As DataRow = dtDisplay.Select("Field_Name IN (" + strO + ")")
                        If drDisplay.Length > 0 Then
                            For i As Integer = 0 To drDisplay.Length - 1
                                If strSel = "" Then
                                    strSel = drDisplay(i)("Field_Name").ToString + " AS [" + drDisplay(i)("Field_Display_Name").ToString + "]"
                                Else
                                    strSel = strSel + "," + drDisplay(i)("Field_Name").ToString + " AS [" + drDisplay(i)("Field_Display_Name").ToString + "]"
                                End If
                            Next
                        End If
                    Next
                Else
                    Dim DtReports As DataTable = ViewState("dtReport")
                    ' A saved report supplies its whole select part in QUARY_I, used as stored,
                    ' and its ORDER BY part in QUARY_II, which is kept in ViewState for the sort
                    ' step below.
                    Dim drReport() As DataRow = DtReports.Select("REPORT_ID = " + drdReport.SelectedValue)
                    If drReport.Length > 0 Then
                        strSel = drReport(0)("QUARY_I").ToString
                        ViewState("QUERY_II") = drReport(0)("QUARY_II").ToString
                    End If
                End If



                sbQuery.Append(strSel)

                Dim strHQuery As String = ""
                Dim strCond As String = ""
                ' Without a typed expression, grid rows are combined in order using each row's
                ' chkCon choice. fnGetFilter or fnGetNumFilter appends to the field strCond, and
                ' strHQuery ends up with the full text because each call returns all of it. For
                ' example, NAME with Contain "ab" (checked) followed by AGE with Is Greater Than
                ' 30 gives " WHERE NAME LIKE '%ab%'  AND AGE > 30  ".
                If txtSelCon.Text.Trim = "" Then
                    If Not ViewState("dtSelCondition") Is Nothing Then
                        Dim dtCond As DataTable = ViewState("dtSelCondition")
                        If Not dtCond.Rows Is Nothing And dtCond.Rows.Count > 0 Then
                            Dim strCon As String = ""
                            Dim strCrit As String = ""
                            Dim strLogicalCon As String = ""
                            For i As Integer = 0 To gvCondition.Rows.Count - 1
                                Dim row As GridViewRow = gvCondition.Rows(i)
                                If Not i = gvCondition.Rows.Count - 1 Then
                                    If CType(row.FindControl("chkCon"), CheckBox).Checked = True Then
                                        strLogicalCon = " AND "
                                    Else
                                        strLogicalCon = " OR "
                                    End If
                                Else
                                    strLogicalCon = ""
                                End If
                                ' Each grid row carries its stored operator, value, type and field
                                ' in hidden fields, so the conditions are rebuilt from the grid
                                ' rather than from the table.
                                If Not IsDBNull(CType(row.FindControl("hidCrit"), HiddenField).Value) Then
                                    strCrit = CType(row.FindControl("hidCrit"), HiddenField).Value
                                Else
                                    strCrit = ""
                                End If

                                ' The row's ConType picks the quoting rules: "S" quotes values as
                                ' text, "N" writes normalized numbers unquoted.
                                If CType(row.FindControl("hidConType"), HiddenField).Value = "S" Then
                                    strHQuery = fnGetFilter(CType(row.FindControl("hidCon"), HiddenField).Value, strCrit, CType(row.FindControl("hidData_Field"), HiddenField).Value, strLogicalCon)
                                ElseIf CType(row.FindControl("hidConType"), HiddenField).Value = "N" Then
                                    strHQuery = fnGetNumFilter(CType(row.FindControl("hidCon"), HiddenField).Value, strCrit, CType(row.FindControl("hidData_Field"), HiddenField).Value, strLogicalCon)
                                End If
                            Next

                        End If
                    End If
                Else
                    ' With a typed expression, fnCheckCond throws unless only labels, parentheses,
                    ' AND, OR and NOT remain. Each label is then replaced by its row's stored
                    ' Query, so "([a] OR [b]) AND [c]" becomes three SQL fragments joined as
                    ' typed.
                    fnCheckCond(txtSelCon.Text.Trim, CType(ViewState("dtSelCondition"), DataTable))
                    strCond = txtSelCon.Text.Trim
                    If Not ViewState("dtSelCondition") Is Nothing Then
                        Dim dtCond As DataTable = ViewState("dtSelCondition")
                        If Not dtCond.Rows Is Nothing And dtCond.Rows.Count > 0 Then
                            For Each dr As DataRow In dtCond.Rows
                                strCond = strCond.Replace(dr("Label").ToString, dr("Query").ToString)
                            Next
                        End If
                    End If
                End If


                ' FROM is appended only for the column-based query; a report's QUARY_I is used as
                ' stored.
                If drdReport.SelectedValue = "-1" Then
                    sbQuery.Append(" FROM " + ViewState("Screen_Table_OR_View_Name").ToString)
                End If
                ' ViewState("strQuery") captures the query before any WHERE or ORDER BY is added.
                ViewState("strQuery") = sbQuery.ToString

                ' A saved report's query may already hold a WHERE: the new conditions then join it with AND.
                Dim strWhere As String = If(strSel.ToUpper.Contains(" WHERE "), " AND ", " WHERE ")
                If txtSelCon.Text.Trim = "" Then
                    ' The Substring drops the leading " WHERE " of the strCond field, so the
                    ' conditions can be wrapped in parentheses after strWhere.
                    If Not strHQuery = "" Then sbQuery.Append(strWhere + "(" + strHQuery.Substring(" WHERE ".Length) + ")")
                Else
                    sbQuery.Append(strWhere + "(" + strCond + ")")
                    txtSelCon.Text = ""
                End If
                Dim strSort As String = ""
                Dim strRes As String = ""
                Dim strImg As String = ""

                ' Each chosen sort field is checked by fnSortField against dtO before it is added.
                ' The direction comes from the file name at the end of imgSort's URL:
                ' "up_arrow.gif" gives asc, anything else desc. NAME up and AGE down give " order
                ' by NAME asc , AGE desc ".
                If drdReport.SelectedValue = "-1" Then
                    If rptSelSort.Items.Count > 0 Then
                        For Each mrptItem As RepeaterItem In rptSelSort.Items
                            strRes = CType(mrptItem.FindControl("imgSort"), Image).ImageUrl
                            Dim abc() As String = Split(strRes, "/")
                            ' Only the last segment of the URL is compared, so the same image file
                            ' under any path gives the same direction.
                            strImg = abc(abc.Length - 1)
                            fnSortField(CType(mrptItem.FindControl("hidfield"), HiddenField).Value)
                            If strImg = "up_arrow.gif" Then
                                If strSort = "" Then
                                    strSort = " order by " + CType(mrptItem.FindControl("hidfield"), HiddenField).Value + " asc "
                                Else
                                    strSort = strSort + "," + CType(mrptItem.FindControl("hidfield"), HiddenField).Value + " asc "
                                End If
                            Else
                                If strSort = "" Then
                                    strSort = " order by " + CType(mrptItem.FindControl("hidfield"), HiddenField).Value + " desc "
                                Else
                                    strSort = strSort + "," + CType(mrptItem.FindControl("hidfield"), HiddenField).Value + " desc "
                                End If
                            End If
                        Next
                    End If
                Else
                    ' A report's own stored sort part replaces the repeater entirely.
                    strSort = ViewState("QUERY_II").ToString
                End If
                sbQuery.Append(strSort)
                ViewState("strQ") = strSort
                ' Session("Query") is the full query handed to the result page.
                Session("Query") = sbQuery.ToString

                ' With a report name, the query is saved without its ORDER BY tail: ToString(0,
                ' Length - strSort.Length) cuts exactly the sort text appended last. The sort part
                ' is saved separately from ViewState("strQ"). This requires Session("UserId") and
                ' Session("MACHINE_NAME") to be set.
                If Not txtReportName.Text.Trim = "" Then
                    Dim resultRep As Integer = 0
                    resultRep = objSearch.fnSaveReport(Request.QueryString("FormID"), txtReportName.Text.Trim, sbQuery.ToString(0, sbQuery.Length - strSort.Length), ViewState("strQ").ToString, System.Convert.ToInt32(Session("UserId")), Session("MACHINE_NAME").ToString)

                    If resultRep > 0 Then
                        Response.Redirect("search_result.aspx?FormID=" + Request.QueryString("FormID"))
                    End If
                End If
                ' Both paths lead to the same result page. Response.Redirect ends the response, so
                ' nothing after the first redirect that runs takes effect.
                Response.Redirect("search_result.aspx?FormID=" + Request.QueryString("FormID"))
            End If

        End If
    End Sub

    ''' <summary>
    ''' Translates one string condition into SQL, appends it and logicalCon to the field strCond,
    ''' and returns the whole accumulated text. The upper-cased operator is compared with fixed
    ''' phrases, and an operator that matches none adds nothing. The field must pass fnFieldName.
    ''' </summary>
    Private Function fnGetFilter(ByVal con As String, ByVal crit As String, ByVal data_field As String, Optional ByVal logicalCon As String = " AND ") As String
        con = con.ToUpper
        data_field = fnFieldName(data_field).ToUpper
        ' Single quotes in the value are doubled before it is placed inside quotes, so O'Brien
        ' becomes 'O''Brien'.
        If crit IsNot Nothing Then crit = crit.Replace("'", "''")
        If con = "IS NULL" Then
            strCond = strCond + data_field + " IS NULL " + logicalCon
        End If
        If con = "IS NOT NULL" Then
            strCond = strCond + data_field + " IS NOT NULL " + logicalCon
        End If
        If con = "IS EQUAL TO" Then
            strCond += data_field + " = '" + crit + "' " + logicalCon
        End If
        If con = "IS NOT EQUAL TO" Then
            strCond = strCond + data_field + " <> '" + crit + "' " + logicalCon
        End If
        If con = "START WITH" Then
            strCond = strCond + data_field + " LIKE '" + crit + "%' " + logicalCon
        End If
        If con = "NOT START WITH" Then
            strCond = strCond + data_field + " NOT LIKE '" + crit + "%' " + logicalCon
        End If
        If con = "CONTAIN" Then
            strCond = strCond + data_field + " LIKE '%" + crit + "%' " + logicalCon
        End If
        If con = "NOT CONTAIN" Then
            strCond = strCond + data_field + " NOT LIKE '%" + crit + "%' " + logicalCon
        End If
        If con = "END" Then
            strCond = strCond + data_field + " LIKE '%" + crit + "' " + logicalCon
        End If
        If con = "NOT END" Then
            strCond = strCond + data_field + " NOT LIKE '%" + crit + "' " + logicalCon
        End If
        ' fnConvert quotes each comma-separated value, so ONE OF "A,B" on CITY gives "CITY IN
        ' ('A','B') ".
        If con = "ONE OF" Then
            strCond = strCond + data_field + " IN (" + fnConvert(crit) + ") " + logicalCon
        End If
        If con = "NOT ONE OF" Then
            strCond = strCond + data_field + " NOT IN (" + fnConvert(crit) + ") " + logicalCon
        End If
        Return strCond
    End Function


    ''' <summary>
    ''' Numeric counterpart of fnGetFilter. Values are written unquoted, so except for the null
    ''' tests the criterion first goes through fnNumCrit, which throws FormatException for anything
    ''' that is not a number.
    ''' </summary>
    Private Function fnGetNumFilter(ByVal con As String, ByVal crit As String, ByVal data_field As String, Optional ByVal logicalCon As String = " AND ") As String
        con = con.ToUpper
        data_field = fnFieldName(data_field).ToUpper
        ' Null tests carry no value, so they skip parsing; an empty criterion for them does not
        ' throw.
        If con <> "IS NULL" AndAlso con <> "IS NOT NULL" Then crit = fnNumCrit(crit)
        If con = "IS NULL" Then
            strCond = strCond + data_field + " IS NULL " + logicalCon
        End If
        If con = "IS NOT NULL" Then
            strCond = strCond + data_field + " IS NOT NULL " + logicalCon
        End If
        If con = "IS EQUAL TO" Then
            strCond = strCond + data_field + " = " + crit + " " + logicalCon
        End If
        If con = "IS NOT EQUAL TO" Then
            strCond = strCond + data_field + " <> " + crit + " " + logicalCon
        End If
        If con = "IS GREATER THAN" Then
            strCond = strCond + data_field + " > " + crit + " " + logicalCon
        End If
        If con = "IS LESS THAN" Then
            strCond = strCond + data_field + " < " + crit + " " + logicalCon
        End If
        ' The criterion for BETWEEN is already "low And high", so "10 And 20" gives "X BETWEEN 10
        ' And 20 ".
        If con = "IS BETWEEN" Then
            strCond = strCond + data_field + " BETWEEN " + crit + " " + logicalCon
        End If
        Return strCond
    End Function
    ''' <summary>
    ''' Accepts a field only if it equals, ignoring case, a Field_Name in ViewState("dtCondition"),
    ''' and returns the caller's text unchanged. Everything else, including a missing table or
    ''' Nothing, throws ArgumentException. Callers upper-case the result.
    ''' </summary>
    Private Function fnFieldName(ByVal data_field As String) As String
        Dim dtCond As DataTable = CType(ViewState("dtCondition"), DataTable)
        If dtCond IsNot Nothing AndAlso data_field IsNot Nothing Then
            For Each dr As DataRow In dtCond.Rows
                If String.Equals(dr("Field_Name").ToString, data_field, StringComparison.OrdinalIgnoreCase) Then
                    Return data_field
                End If
            Next
        End If
        Throw New ArgumentException("Unknown filter field.")
    End Function

    ''' <summary>
    ''' Same check for sort fields, but exact and case-sensitive against the FIELD_NAME rows of
    ''' ViewState("dtO"). It returns nothing and throws ArgumentException when the field is not
    ''' found.
    ''' </summary>
    Private Sub fnSortField(ByVal field As String)
        Dim dtSort As DataTable = CType(ViewState("dtO"), DataTable)
        If dtSort IsNot Nothing AndAlso field IsNot Nothing Then
            For Each dr As DataRow In dtSort.Rows
                If String.Equals(dr("FIELD_NAME").ToString, field, StringComparison.Ordinal) Then
                    Return
                End If
            Next
        End If
        Throw New ArgumentException("Unknown sort field.")
    End Sub

    ''' <summary>
    ''' Splits on " And " (case-sensitive, with spaces), parses each part as an invariant-culture
    ''' decimal and writes it back in invariant form. "1,000.50 And 7" becomes "1000.50 And 7", and
    ''' a word such as "ten" raises FormatException.
    ''' </summary>
    Private Function fnNumCrit(ByVal crit As String) As String
        Dim parts() As String = Split(crit, " And ")
        For i As Integer = 0 To parts.Length - 1
            parts(i) = Decimal.Parse(parts(i).Trim, NumberStyles.Number, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
        Next
        Return String.Join(" And ", parts)
    End Function

    ''' <summary>
    ''' Replaces every label of the current condition table with a space; what remains may hold only
    ''' whitespace, parentheses and the words AND, OR and NOT in any case. "([a] OR [b]) AND NOT
    ''' [c]" passes, while "[a] AND X=1" leaves "X=1" and throws ArgumentException.
    ''' </summary>
    Private Sub fnCheckCond(ByVal strText As String, ByVal dtCond As DataTable)
        If dtCond IsNot Nothing Then
            For Each dr As DataRow In dtCond.Rows
                If dr("Label").ToString <> "" Then strText = strText.Replace(dr("Label").ToString, " ")
            Next
        End If
        ' The word boundaries keep AND, OR and NOT from matching inside longer words, so "ORDER"
        ' left in the text fails the check.
        If Not Regex.IsMatch(strText, "^(\s|\(|\)|\bAND\b|\bOR\b|\bNOT\b)*$", RegexOptions.IgnoreCase) Then
            Throw New ArgumentException("Invalid filter condition.")
        End If
    End Sub

    ''' <summary>
    ''' Wraps each comma-separated piece in single quotes without trimming, so "A, B" becomes 'A','
    ''' B'. An empty input gives a single pair of empty quotes.
    ''' </summary>
    Private Function fnConvert(ByVal strCrit As String) As String
        Dim strNew As String = ""
        Dim strI() As String = Split(strCrit, ",")
        For i As Integer = 0 To strI.Length - 1
            If strNew = "" Then
                strNew = "'" + strI(i) + "'"
            Else
                strNew = strNew + ",'" + strI(i) + "'"
            End If
        Next
        Return strNew
    End Function
    ''' <summary>
    ''' Moves the first checked item up by one place. With no selection, or when the top item is
    ''' selected, nothing changes. The item keeps its Selected flag, so repeated clicks keep moving
    ''' it.
    ''' </summary>
    Public Sub MoveSelectedItemUp(ByVal chk As CheckBoxList)
        Dim selIndex As Integer
        selIndex = chk.SelectedIndex
        Dim selectedItem As ListItem = chk.SelectedItem
        If selectedItem Is Nothing Then
            Return
        End If
        If (selIndex - 1 > -1) Then
            chk.Items.RemoveAt(selIndex)
            chk.Items.Insert(selIndex - 1, selectedItem)
        End If
    End Sub
    ''' <summary>
    ''' Moves the first checked item down by one place; the last item or no selection leaves the
    ''' list unchanged. This list order is the column order btnSearch_Click writes into the SELECT
    ''' list.
    ''' </summary>
    Public Sub MoveSelectedItemDown(ByVal chk As CheckBoxList)
        Dim selIndex As Integer
        selIndex = chk.SelectedIndex
        Dim selectedItem As ListItem = chk.SelectedItem
        If (selIndex <> -1) And selIndex + 1 < chk.Items.Count Then
            chk.Items.RemoveAt(selIndex)
            chk.Items.Insert(selIndex + 1, selectedItem)
        End If
    End Sub

    Private Sub btnMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click
        MoveSelectedItemUp(chklSelDisplay)

        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    Private Sub btnMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click
        MoveSelectedItemDown(chklSelDisplay)
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "fnSelTab();", True)
    End Sub

    ''' <summary>
    ''' Server-side toggle of a sort row's arrow between the down and up images; btnSearch_Click
    ''' reads the final image to choose asc or desc.
    ''' </summary>
    Private Sub rptSelSort_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles rptSelSort.ItemCommand
        If CType(e.Item.FindControl("imgSort"), Image).ImageUrl = "~/IMAGES/down_arrow.gif" Then
            CType(e.Item.FindControl("imgSort"), Image).ImageUrl = "~/IMAGES/up_arrow.gif"
        Else
            CType(e.Item.FindControl("imgSort"), Image).ImageUrl = "~/IMAGES/down_arrow.gif"
        End If
    End Sub

    ''' <summary>
    ''' When rows are bound, any arrow that is not the down image is set to the up image, so new
    ''' sort rows default to ascending. The onclick wires the client function fnToggle to the image
    ''' and to the server ID of the row's hidImage control.
    ''' </summary>
    Private Sub rptSelSort_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptSelSort.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            If CType(e.Item.FindControl("imgSort"), Image).ImageUrl <> "~/IMAGES/down_arrow.gif" Then
                CType(e.Item.FindControl("imgSort"), Image).ImageUrl = "~/IMAGES/up_arrow.gif"
            End If
            CType(e.Item.FindControl("imgSort"), Image).Attributes.Add("onclick", "javascript:return fnToggle(this.id,'" + CType(e.Item.FindControl("hidImage"), HiddenField).ID + "')")
        End If

    End Sub

    ''' <summary>
    ''' Same translation as fnGetFilter, but it returns only this one condition, with no joining
    ''' operator and no accumulation. The text is stored in the row's Query column for later label
    ''' substitution. An unknown operator gives an empty string.
    ''' </summary>
    Private Function fnGenQuery(ByVal con As String, ByVal crit As String, ByVal data_field As String) As String
        con = con.ToUpper
        data_field = fnFieldName(data_field).ToUpper
        If crit IsNot Nothing Then crit = crit.Replace("'", "''")
        Dim strOut As String = ""
        If con = "IS NULL" Then
            strOut = data_field + " IS NULL "
        End If
        If con = "IS NOT NULL" Then
            strOut = data_field + " IS NOT NULL "
        End If
        If con = "IS EQUAL TO" Then
            strOut = data_field + " = '" + crit + "' "
        End If
        If con = "IS NOT EQUAL TO" Then
            strOut = data_field + " <> '" + crit + "' "
        End If
        If con = "START WITH" Then
            strOut = data_field + " LIKE '" + crit + "%' "
        End If
        If con = "NOT START WITH" Then
            strOut = data_field + " NOT LIKE '" + crit + "%' "
        End If
        If con = "CONTAIN" Then
            strOut = data_field + " LIKE '%" + crit + "%' "
        End If
        If con = "NOT CONTAIN" Then
            strOut = data_field + " NOT LIKE '%" + crit + "%' "
        End If
        If con = "END" Then
            strOut = data_field + " LIKE '%" + crit + "' "
        End If
        If con = "NOT END" Then
            strOut = data_field + " NOT LIKE '%" + crit + "' "
        End If
        If con = "ONE OF" Then
            strOut = data_field + " IN (" + fnConvert(crit) + ") "
        End If
        If con = "NOT ONE OF" Then
            strOut = data_field + " NOT IN (" + fnConvert(crit) + ") "
        End If
        Return strOut
    End Function


    ''' <summary>
    ''' Numeric twin of fnGenQuery. A value that does not parse surfaces as FormatException, which
    ''' btnAddCon_Click catches before the row is added.
    ''' </summary>
    Private Function fnGenNumQuery(ByVal con As String, ByVal crit As String, ByVal data_field As String) As String
        con = con.ToUpper
        data_field = fnFieldName(data_field).ToUpper
        If con <> "IS NULL" AndAlso con <> "IS NOT NULL" Then crit = fnNumCrit(crit)
        Dim strOut As String = ""
        If con = "IS NULL" Then
            strOut = data_field + " IS NULL "
        End If
        If con = "IS NOT NULL" Then
            strOut = data_field + " IS NOT NULL "
        End If
        If con = "IS EQUAL TO" Then
            strOut = data_field + " = " + crit + " "
        End If
        If con = "IS NOT EQUAL TO" Then
            strOut = data_field + " <> " + crit + " "
        End If
        If con = "IS GREATER THAN" Then
            strOut = data_field + " > " + crit + " "
        End If
        If con = "IS LESS THAN" Then
            strOut = data_field + " < " + crit + " "
        End If
        If con = "IS BETWEEN" Then
            strOut = data_field + " BETWEEN " + crit + " "
        End If
        Return strOut
    End Function

    ''' <summary>
    ''' Returns the COUNT column of the last row the reader yields for this report name and form, or
    ''' 0 when there are none. It creates its own clsSearch, so it does not depend on Page_Load
    ''' having run, and it closes the reader after reading.
    ''' </summary>
    Public Function fnCheckReport() As Integer
        Dim drResult As SqlDataReader
        Dim FoundRecord As Integer = 0
        objSearch = New clsSearch
        drResult = objSearch.fnCheckReport(txtReportName.Text, Convert.ToInt32(Request.QueryString("FormID")))
        While drResult.Read
            FoundRecord = drResult.Item("COUNT")
        End While
        drResult.Close()
        Return FoundRecord
    End Function

    ''' <summary>
    ''' Goes back to the page whose name GetKeyFields stored in Session("FORM_NAME").
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Response.Redirect(CStr(Session("FORM_NAME")))

    End Sub

    ''' <summary>
    ''' Redirects to search_utility.aspx with the same FormID. This is a fresh request rather than a
    ''' postback, so this page's view state, conditions and sort choices are not carried over.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click
        Response.Redirect("search_utility.aspx?FormID=" + Request.QueryString("FormID"))
    End Sub


End Class
