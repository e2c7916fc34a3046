' Lets a user pick a module, screen type and user group, draws a grid of screens against actions
' with checkboxes showing current rights, and saves the ticked rights. The grid is built on the
' server by LoadRightGrid, which calls setFilterParam, setTableHeader, setTableDetail and
' AddControlEmpty in that order, and the load, reset and submit handlers drive it. The finished
' table is kept in Session("Right_Table") so that, on submit, getActionRight can check each
' screen/action pair posted in hidActionPattern against it through isDisplayedAction. Selections
' are mirrored into the hidden fields hid1..hid3 and hidfilter1..hidfilter3. Checkbox onclick
' attributes call selAllRow and selAllCol with client ids built by hand from the
' "ctl00_ContentPlaceHolder1_" prefix.
Imports System.Configuration
Imports System.Web.UI
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Text
Imports System.Drawing

Public Class UserGroup_Rights
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Created in fncInitializeConn and again at the end of Page_Load and at the start of
    ''' setTableHeader.
    ''' </summary>
    Dim objclsRight As clsUserRights
    ''' <summary>
    ''' These four hold the client ids of every View, New, Edit and Delete cell checkbox, each
    ''' followed by " , ". LoadRightGrid resets them before each build.
    ''' </summary>
    Dim strAttrColView As String = ""
    Dim strAttrColNew As String = ""
    Dim strAttrColEdit As String = ""
    Dim strAttrColDelt As String = ""
    Dim filterCriteria As StringBuilder
    ''' <summary>
    ''' ModuleId, groupId and scrType are set only by setFilterParam or SaveRights. They keep their
    ''' defaults (0 or Nothing) when the matching dropdown is left at index 0.
    ''' </summary>
    Dim ModuleId As Int64
    Dim groupId As Int64
    Dim scrType As String

#Region " Page Load Event "
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The rights object must exist before LoadDropDown reads from it.
        fncInitializeConn()
        If Not IsPostBack Then
            Call LoadDropDown() 'Load ddlModule,ddlType,ddlGroup

            ' Preselection and the first grid build happen only when the query string carries MID.
            If Not Request.QueryString("MID") = "" Then
                hid1.Value = Request.QueryString("MID")
                If Not hid1.Value = "" Then
                    ' The CLng/CStr round trip turns the query value into a plain number string,
                    ' e.g. "007" becomes "7", so FindByValue can match. A non-numeric value throws
                    ' here.
                    ddlModule.SelectedIndex = ddlModule.Items.IndexOf(ddlModule.Items.FindByValue(CStr(CLng(hid1.Value))))
                End If
                hid2.Value = Request.QueryString("ST")
                If Not hid2.Value = "" Then
                    ' The screen type is matched by its text, not its value, because scrType is
                    ' stored as text.
                    ddlType.SelectedIndex = ddlType.Items.IndexOf(ddlType.Items.FindByText(hid2.Value))
                End If
                hid3.Value = Request.QueryString("GID")
                If Not hid3.Value = "" Then
                    ddlGroup.SelectedIndex = ddlGroup.Items.IndexOf(ddlGroup.Items.FindByValue(CStr(CLng(hid3.Value))))
                End If

                hidfilter1.Value = Request.QueryString("MIDF")
                hidfilter2.Value = Request.QueryString("STF")
                hidfilter3.Value = Request.QueryString("GIDF")

                ' Dynamic rows exist only after LoadRightGrid runs. On a later postback Page_Load
                ' does not rebuild them; the button handlers do.
                LoadRightGrid()
                btnSubmit.Visible = True
                ddlModule.Focus()
            Else
                ' Without MID no grid is drawn, so submitting is hidden and New is disabled until
                ' a grid is loaded.
                btnSubmit.Visible = False
                btnNew.Enabled = False
                ddlModule.Focus()
            End If
        End If

        objclsRight = New clsUserRights
    End Sub

#End Region

#Region " initialize connection object"
    Private Sub fncInitializeConn()
        objclsRight = New clsUserRights
    End Sub
#End Region

#Region " Get Machine name "

    Public Function getMachineName() As String

        getMachineName = Session("MACHINE_NAME")
    End Function

#End Region

#Region "Load User Group / Action / Module / Screen Type etc to drop down"

    Public Sub LoadDropDown()

        ' Each reader is closed before the variable is reused for the next query.
        Dim dtrDropDown As SqlClient.SqlDataReader
        dtrDropDown = objclsRight.getComDSAllModules()
        fncFillDropDownList(ddlModule, dtrDropDown, "MODULE_NAME", "MODULE_ID")
        dtrDropDown.Close()

        dtrDropDown = objclsRight.GetComLookupValues(2)
        fncFillDropDownList(ddlType, dtrDropDown, "LookupValueName", "LookupValueId")
        dtrDropDown.Close()

        dtrDropDown = objclsRight.GetUserRole(0)
        fncFillDropDownList(ddlGroup, dtrDropDown, "UserRoleName", "UserRoleId")
        dtrDropDown.Close()

    End Sub

#End Region

#Region " Load Right Grid "

    Private Sub LoadRightGrid()
        ' The table is cleared and the attribute lists are emptied so a second load does not stack
        ' rows or carry ids over from the previous build.
        tbUserRight.Controls.Clear()
        tbUserRight.Rows.Clear()
        strAttrColView = ""
        strAttrColNew = ""
        strAttrColEdit = ""
        strAttrColDelt = ""
        tbUserRight.Attributes.Add("Border", "0")
        tbUserRight.Attributes.Add("cellspacing", "1")
        tbUserRight.CssClass = "grid"
        tbUserRight.Visible = True

        ' Must run first, because the header and detail queries use the ModuleId, scrType and
        ' groupId it sets.
        Call setFilterParam()

        Call setTableHeader()
        Call setTableDetail()
        Me.btnNew.Enabled = True

    End Sub

#End Region


#Region " set filter"

    Private Sub setFilterParam()

        filterCriteria = New StringBuilder
        ' Index 0 counts as nothing chosen. For example, with ddlModule at index 0, ModuleId stays
        ' 0 and hid1 is left untouched.
        If Not ddlModule.SelectedIndex = "0" Then
            filterCriteria.Append(ddlModule.SelectedItem.Text)
            ' The item value is converted implicitly to Int64, so a non-numeric value throws.
            ModuleId = ddlModule.SelectedItem.Value
            hid1.Value = ModuleId
            hidfilter1.Value = ddlModule.SelectedItem.Text
        End If

        If Not ddlType.SelectedIndex = "0" Then
            filterCriteria.Append(ddlType.SelectedItem.Text)
            scrType = ddlType.SelectedItem.Text
            hid2.Value = scrType
            hidfilter2.Value = ddlType.SelectedItem.Text
        End If

        If Not ddlGroup.SelectedIndex = "0" Then
            filterCriteria.Append(ddlGroup.SelectedItem.Text)
            groupId = ddlGroup.SelectedItem.Value
            hid3.Value = groupId
            hidfilter3.Value = ddlGroup.SelectedItem.Text
        End If

    End Sub

#End Region

#Region " Set Header Row "

    Private Sub setTableHeader()

        ' Numbers the column checkboxes chkCol_1, chkCol_2 and so on, in the order GetAction
        ' returns actions. setTableDetail wires chkCol_1 to chkCol_4.
        Dim i As Integer = 1
        objclsRight = New clsUserRights

        Dim dtrHeader As SqlClient.SqlDataReader

        ' Two rows are built. The header row has the screen type, a spacer, then one cell per
        ' action name. The extra row has two spacers, then one select-all checkbox per action. In
        ' both, action columns start at cell index 2, lining up with detail rows (cell 0 is the
        ' screen name, cell 1 the row checkbox).
        Dim RowHeader As New TableRow()
        Dim RowExtra As New TableRow()

        Dim checkBoxCol As CheckBox

        Dim cellScrn As TableCell
        RowHeader.CssClass = "gridHeader"
        cellScrn = New TableCell()
        cellScrn.ID = "tdHeader"
        cellScrn.Text = scrType
        RowHeader.Cells.Add(cellScrn)
        cellScrn = Nothing

        cellScrn = New TableCell()
        cellScrn.Text = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;"
        RowHeader.Cells.Add(cellScrn)
        cellScrn = Nothing


        cellScrn = New TableCell()
        cellScrn.Text = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;"
        RowExtra.Cells.Add(cellScrn)
        cellScrn = Nothing

        cellScrn = New TableCell()
        cellScrn.Text = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;"
        RowExtra.Cells.Add(cellScrn)
        cellScrn = Nothing

        dtrHeader = objclsRight.GetAction(ModuleId, scrType, "")
        While dtrHeader.Read
            cellScrn = New TableCell()
            cellScrn.Text = dtrHeader("ActionName")
            RowHeader.Cells.Add(cellScrn)
            cellScrn = Nothing

            'Creating checkbox for Column Select
            checkBoxCol = New CheckBox
            checkBoxCol.ID = "chkCol_" & i

            cellScrn = New TableCell()
            cellScrn.Controls.Add(checkBoxCol)
            cellScrn.Attributes.Add("HorizontalAlign", "Center")
            RowExtra.Cells.Add(cellScrn)
            checkBoxCol = Nothing
            cellScrn = Nothing

            i = i + 1
        End While

        ' These IDs let AddControlEmpty skip the two top rows.
        RowHeader.ID = "headerRow"
        tbUserRight.Rows.Add(RowHeader)
        RowHeader = Nothing
        RowExtra.ID = "extraRow"
        tbUserRight.Rows.Add(RowExtra)
        RowExtra = Nothing
        dtrHeader.Close()
        dtrHeader = Nothing
    End Sub

#End Region

#Region " set table data in grid"


    ''' <summary>
    ''' Starts a new table row whenever Screen_ID changes, so the reader's rows must arrive grouped
    ''' by screen. For example, Screen_IDs 5,5,5,8 give row 1 with three action checkboxes and row 2
    ''' with one.
    ''' </summary>
    Private Sub setTableDetail()

        Dim row As TableRow
        Dim ctrlCount As Int64 = 0
        Dim actCount As Int64 = 0
        Dim ScrCount As Int64 = 0

        Dim chkBox As CheckBox
        Dim strscript As String = ""
        Dim actId As Int64 = 0
        Dim cellData As TableCell

        Dim dtrAction As SqlClient.SqlDataReader = Nothing

        Try
            'to get the one customized at module's /group/screen  levels
            dtrAction = objclsRight.GetUserRoleAction(groupId, ModuleId, scrType, "")

            ' With no rows, the header rows just added are cleared and only "NOT APPLICABLE" is
            ' shown. The Finally block still runs after Exit Sub.
            If Not dtrAction.HasRows Then

                tbUserRight.Controls.Clear()
                row = New TableRow()

                cellData = New TableCell()
                Dim lblName As New Label

                lblName.Text = "NOT APPLICABLE"
                cellData.Controls.Add(lblName)
                row.Cells.Add(cellData)
                tbUserRight.Rows.Add(row)

                Exit Sub
            End If

            While dtrAction.Read

                If ScrCount = 0 Or ScrCount <> CLng(dtrAction("Screen_ID")) Then

                    ctrlCount = ctrlCount + 1
                    actCount = 0

                    row = Nothing
                    row = New TableRow()
                    ' Row IDs run 1, 2, 3 and so on. Because the header and extra rows sit at
                    ' indexes 0 and 1, the row with ID n is at Rows(n + 1).
                    row.ID = ctrlCount
                    ' ctrlCount is already at least 1 here, so odd rows get gridRow1 and even rows
                    ' get gridRow2.
                    If ctrlCount = 0 Then
                        row.CssClass = "gridRow1"
                    ElseIf (ctrlCount Mod 2 = 0) Then
                        row.CssClass = "gridRow2"
                    Else
                        row.CssClass = "gridRow1"
                    End If 'add row color

                    ' hidScreen<n> carries the Screen_ID that isDisplayedAction later matches.
                    Dim hidID As HtmlInputHidden
                    hidID = New HtmlInputHidden()
                    hidID.ID = "hidScreen" & ctrlCount
                    hidID.Value = dtrAction("Screen_ID")

                    'add screen name column
                    Dim lblName As Label
                    lblName = New Label
                    lblName.ID = dtrAction("Screen_ID")
                    lblName.Text = dtrAction("Screen_Name")

                    cellData = New TableCell()
                    cellData.Controls.Add(lblName)
                    cellData.Controls.Add(hidID)

                    row.Cells.Add(cellData)
                    cellData = Nothing
                    lblName = Nothing
                    hidID = Nothing
                    'Creating checkbox for Row Select
                    chkBox = New CheckBox()
                    chkBox.ID = "chkRow_" & ctrlCount

                    ' Finishes the previous screen's selAllRow call. When screen 2 starts,
                    ' ctrlCount is 2 and Rows(2) is screen 1's row.
                    If Not strscript = "" Then
                        CType(tbUserRight.Rows(ctrlCount).Cells(1).Controls(0), CheckBox).Attributes.Add("OnClick", strscript & ")")
                    End If

                    chkBox.Attributes.Add("OnClick", "ctl00_ContentPlaceHolder1_chkRow_" & ctrlCount)
                    ' The call opens with the row checkbox id. Each cell checkbox appends ", id",
                    ' and the call is closed with ")" once the screen's actions are done.
                    strscript = "selAllRow(ctl00_ContentPlaceHolder1_" & chkBox.ID & " "

                    cellData = New TableCell()
                    cellData.Attributes.Add("HorizontalAlign", "Center")
                    cellData.Controls.Add(chkBox)
                    row.Cells.Add(cellData)
                    chkBox = Nothing
                    cellData = Nothing


                    ' Creates four empty action cells with IDs CellID_<row>_1 to CellID_<row>_4,
                    ' so only Action_IDs 1 to 4 can be placed.
                    For noofcells As Integer = 1 To 4

                        cellData = New TableCell()
                        cellData.Text = "&nbsp;"
                        cellData.ID = "CellID_" & row.ID & "_" & noofcells
                        cellData.Attributes.Add("HorizontalAlign", "Center")
                        row.Cells.Add(cellData)
                        tbUserRight.Rows.Add(row)
                        cellData = Nothing

                    Next 'add cells for action to row
                End If

                ScrCount = dtrAction("Screen_Id")

                actCount = actCount + 1 'for checkbox's id
                'Creating checkbox for cell
                chkBox = New CheckBox()
                ' The checkbox id encodes the row number and Action_ID, which is the pattern
                ' isDisplayedAction searches for.
                chkBox.ID = "chk_" & ctrlCount & "_" & CStr(dtrAction("Action_ID"))

                strscript = strscript & ", " & "ctl00_ContentPlaceHolder1_" & chkBox.ID

                ' Action_ID 1 to 4 maps to the View, New, Edit and Delete lists. Any other id is
                ' left out of every column list.
                Select Case CInt(dtrAction("Action_ID")) - 1
                    Case 0
                        strAttrColView = strAttrColView & ("ctl00_ContentPlaceHolder1_" & chkBox.ID) & " , "
                    Case 1
                        strAttrColNew = strAttrColNew & ("ctl00_ContentPlaceHolder1_" & chkBox.ID) & " , "
                    Case 2
                        strAttrColEdit = strAttrColEdit & ("ctl00_ContentPlaceHolder1_" & chkBox.ID) & " , "
                    Case 3
                        strAttrColDelt = strAttrColDelt & ("ctl00_ContentPlaceHolder1_" & chkBox.ID) & " , "
                End Select
                ' Shown ticked only when both the action status and the role status are "Y".
                If (CStr(dtrAction("Action_Status")) = "Y" And CStr(dtrAction("Role_Status")) = "Y") Then
                    chkBox.Checked = True

                Else
                    chkBox.Checked = False
                End If

                ' If Action_ID is outside 1 to 4, FindControl finds no cell and the next line
                ' throws. The Catch block then shows the load-failure message.
                cellData = CType(row.FindControl("CellID_" & row.ID & "_" & CStr(dtrAction("Action_ID"))), TableCell)
                cellData.Controls.Add(chkBox)
                chkBox = Nothing
                cellData = Nothing

            End While 'Loop for adding checkbox to rows

            ' Closes the last screen's row script, since no later screen change will do it. That
            ' row sits at Rows(ctrlCount + 1).
            CType(tbUserRight.Rows(ctrlCount + 1).Cells(1).Controls(0), CheckBox).Attributes.Add("onClick", strscript & ")")

            ' Cutting two characters leaves "a , b " from "a , b , ". If a column got no
            ' checkboxes, the length is 0, Substring throws, and the Catch block reports the
            ' failure.
            strAttrColView = strAttrColView.Substring(0, strAttrColView.Length - 2)
            strAttrColNew = strAttrColNew.Substring(0, strAttrColNew.Length - 2)
            strAttrColEdit = strAttrColEdit.Substring(0, strAttrColEdit.Length - 2)
            strAttrColDelt = strAttrColDelt.Substring(0, strAttrColDelt.Length - 2)
            ' Row 1 is the extra row. Its cells 2 to 5 hold the select-all boxes for the four
            ' action columns.
            CType(tbUserRight.Rows(1).Cells(2).Controls(0), CheckBox).Attributes.Add("onclick", "selAllCol(ctl00_ContentPlaceHolder1_chkCol_1 , " & strAttrColView & " )")
            CType(tbUserRight.Rows(1).Cells(3).Controls(0), CheckBox).Attributes.Add("onclick", "selAllCol(ctl00_ContentPlaceHolder1_chkCol_2 , " & strAttrColNew & " )")
            CType(tbUserRight.Rows(1).Cells(4).Controls(0), CheckBox).Attributes.Add("onclick", "selAllCol(ctl00_ContentPlaceHolder1_chkCol_3 , " & strAttrColEdit & " )")
            CType(tbUserRight.Rows(1).Cells(5).Controls(0), CheckBox).Attributes.Add("onclick", "selAllCol(ctl00_ContentPlaceHolder1_chkCol_4 , " & strAttrColDelt & " )")

            dtrAction.Close()
            dtrAction = Nothing
            AddControlEmpty()
            tbUserRight.HorizontalAlign = HorizontalAlign.Center

            CType(tbUserRight.Rows(1).Cells(2).Controls(0), CheckBox).Focus()
            PlaceHolder1.Controls.Add(tbUserRight)
            Dim RowCount As Integer = tbUserRight.Rows.Count
            ' The table instance is kept in session so getActionRight can inspect it on the submit
            ' postback.
            Session("Right_Table") = tbUserRight

            If RowCount > 0 Then
                btnSubmit.Visible = True
            End If
        Catch ex As Exception
            ' Any failure in the build shows one generic message. Finally closes the reader if it
            ' is still open.
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBox_onlyShow('Rights could not be loaded.');", True)
        Finally
            If dtrAction IsNot Nothing AndAlso Not dtrAction.IsClosed Then
                dtrAction.Close()
            End If
        End Try

    End Sub

#End Region

#Region " Add empty hidden cells "

    ''' <summary>
    ''' Puts an empty hidden input, numbered hidEmptyCell_1, hidEmptyCell_2 and so on across the
    ''' table, into every action cell of a detail row that has no control. Cells 0 and 1 are never
    ''' touched.
    ''' </summary>
    Private Sub AddControlEmpty()

        Dim rowAction As New TableRow()
        Dim hidEmpty As HtmlInputHidden
        Dim ctlEmpty As Int64 = 1
        For Each rowAction In tbUserRight.Rows
            If rowAction.ID = "headerRow" Then
                Continue For
            End If

            If rowAction.ID = "extraRow" Then
                Continue For
            End If
            Dim k As Integer = 2
            ' The loop runs Cells.Count - 2 times, with k walking indexes 2 to Count - 1. k
            ' advances whether or not a control is added.
            For i As Integer = 1 To rowAction.Cells.Count - 2
                If (Not (rowAction.Cells(k).HasControls())) Then
                    hidEmpty = New HtmlInputHidden
                    hidEmpty.ID = "hidEmptyCell_" & ctlEmpty
                    hidEmpty.Value = ""
                    rowAction.Cells(k).Controls.Add(hidEmpty)
                    hidEmpty = Nothing
                    ctlEmpty = ctlEmpty + 1
                    k = k + 1
                Else
                    k = k + 1
                End If
            Next
        Next

    End Sub

#End Region

#Region " Save data (submit button) "

    Private Sub btnSubmit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSubmit.Click
        Call SaveRights()
    End Sub


    ''' <summary>
    ''' The page fields do not survive between requests, so the selections are read again from the
    ''' dropdowns.
    ''' </summary>
    Private Sub SaveRights()

        Dim action As New Collection
        Dim RecordId As Int64

        ModuleId = ddlModule.SelectedItem.Value
        scrType = ddlType.SelectedItem.Text
        groupId = ddlGroup.SelectedItem.Value

        action = getActionRight()

        ' When nothing is ticked, nothing is saved and no message is shown.
        If action.Count <= 0 Then Exit Sub


        RecordId = objclsRight.Save(action, groupId, ModuleId, scrType, "", "")

        ' The save's return value is treated as failed when it is negative.
        If RecordId < 0 Then
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBox_onlyShow('Data Save Failed.');", True)
            Exit Sub
        End If
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Saved Successfully.','UserGroup_Rights.aspx');", True)

    End Sub

#End Region

#Region " Select & Return all(chech box values) rights to save method "

    ''' <summary>
    ''' hidActionPattern is split on "@" into per-screen parts. Each part is split on ","; position
    ''' 0 is the screen id and position n holds the flag for Action_ID n. For example,
    ''' "12,1,0,1@15,0,1" selects actions 1 and 3 of screen 12 and action 2 of screen 15, each kept
    ''' only if isDisplayedAction confirms it.
    ''' </summary>
    Private Function getActionRight() As Collection

        Dim row, col, col1 As Int32

        Dim rowAction As New TableRow()
        ' This local shadows the field of the same name and holds the screen id, not the group.
        Dim groupId As Int64
        Dim actID As Int32
        Dim strValues As String
        Dim arrValues() As String

        Dim actions As New Collection
        Dim screenVal As String
        Dim arrScreenVal() As String

        Dim action As New clsUserRights.UserRoleAction

        ' If the session no longer holds the table, isDisplayedAction returns False for every pair
        ' and an empty collection is returned.
        tbUserRight = Session("Right_Table")

        actID = 1

        strValues = hidActionPattern.Value 'split the type of action 

        arrScreenVal = strValues.Split("@")
        For col = 0 To UBound(arrScreenVal)
            screenVal = arrScreenVal(col)
            arrValues = screenVal.Split(",") 'split the Screen wise Actions
            For row = 0 To UBound(arrValues)


                If row = 0 Then
                    groupId = CLng(arrValues(row))

                ElseIf arrValues(row) = 1 AndAlso isDisplayedAction(groupId, row) Then

                    With action
                        .UserRoleId = ddlGroup.SelectedItem.Value
                        .ScreenId = groupId
                        .ActionId = row
                        .EnteredBy = Session("User_Name").ToString
                        .ModifiedBy = Session("User_Name").ToString
                        .MachineName = getMachineName()
                        .LocationId = ConfigurationManager.AppSettings("location")
                    End With

                    actions.Add(action)
                End If

            Next
        Next

        Return actions
    End Function

    ''' <summary>
    ''' Scans every row for a hidScreen&lt;rowID&gt; input whose value equals screenId and a
    ''' checkbox chk_&lt;rowID&gt;_&lt;actionId&gt; in that same row. Pairs that were not drawn in
    ''' the grid are therefore rejected.
    ''' </summary>
    Private Function isDisplayedAction(ByVal screenId As Int64, ByVal actionId As Int32) As Boolean
        If tbUserRight Is Nothing Then Return False
        For Each rowItem As TableRow In tbUserRight.Rows
            Dim hasScreen As Boolean = False
            Dim hasAction As Boolean = False
            For Each cellItem As TableCell In rowItem.Cells
                For Each ctrl As Control In cellItem.Controls
                    If TypeOf ctrl Is HtmlInputHidden AndAlso ctrl.ID = "hidScreen" & rowItem.ID AndAlso CType(ctrl, HtmlInputHidden).Value = CStr(screenId) Then
                        hasScreen = True
                    ElseIf TypeOf ctrl Is CheckBox AndAlso ctrl.ID = "chk_" & rowItem.ID & "_" & CStr(actionId) Then
                        hasAction = True
                    End If
                Next
            Next
            If hasScreen AndAlso hasAction Then Return True
        Next
        Return False
    End Function

#End Region


#Region " Reset data (reset button)"

    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReset.Click
        ' Rebuilds only when none of the three hidden selection fields holds "0".
        If Not hid1.Value = "0" And Not hid2.Value = "0" And Not hid3.Value = "0" Then
            LoadRightGrid()
        End If
    End Sub

#End Region

#Region " Load ScreenGrid"
    Private Sub btnLoadScreen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLoadScreen.Click
        LoadRightGrid()
    End Sub
#End Region

#Region " New Record Click"

    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNew.Click
        ' Redirecting without a query string sends Page_Load down the no-MID branch, so the form
        ' starts empty.
        Response.Redirect("UserGroup_Rights.aspx")
    End Sub

#End Region

End Class
