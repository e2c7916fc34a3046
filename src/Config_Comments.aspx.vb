' Runs a web page for keeping per-location comment templates, grouped by a comment type picked
' from a drop-down. Choosing a type loads that type's records into a paged grid and keeps the
' table in ViewState, which paging and row selection later read instead of querying again.
' Selecting a grid row copies the record into the name and four line boxes and stores its id in a
' hidden field. A filled hidden field makes Submit update instead of insert and changes which
' buttons SetActions shows. Delete removes the checked rows, and New and Reset reload the page
' from scratch.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Config_Comments
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Recreated by fnInitialize on every request, so no instance outlives one request.
    ''' </summary>
    Private objConfComm As clsConfigComments
    Private objmaster As clsMaster
    Private objComm As clsCommon
    ''' <summary>
    ''' Set to 1 by SetActions when the role holds the insert right, and starts at 0 on each request
    ''' because the page object is new each time.
    ''' </summary>
    Private access As Integer = 0
    ''' <summary>
    ''' Holds the line pieces of the grid row being bound and is overwritten for each row, so after
    ''' binding it reflects only the last data row.
    ''' </summary>
    Private Property Comm() As String()

#Region "Page Events"
    ''' <summary>
    ''' Page load event.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on every request, including postbacks, so the objects exist before any control
        ' event handler that uses them fires later in the page cycle.
        fnInitialize()
        If Not IsPostBack Then
            fnFillDropDown()
            btnDelete.Enabled = False
            btnNew.Enabled = False
            ' On the first visit both buttons start disabled because no type or record is chosen
            ' yet. The drop-down and grid handlers enable them once data is loaded.
            Page.Form.DefaultFocus = ddlComments.ClientID
        End If
        ' Button visibility is recalculated on every request from the posted hidden id, so it
        ' matches whether a record is currently being edited.
        SetActions()
    End Sub
#End Region

#Region "Functions"
    ''' <summary>
    ''' Function to initialize objects
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fnInitialize()
        objConfComm = New clsConfigComments
        objmaster = New clsMaster
        objComm = New clsCommon
    End Sub
    ''' <summary>
    ''' Function to fill dropdown list
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fnFillDropDown()
        Dim ls As New ListItem
        ls.Text = "--Select--"
        ls.Value = "-1"
        Dim Dt As New DataTable
        ' The session location id must fit Int16, so a value above 32767 makes Convert.ToInt16
        ' throw.
        Dt = objmaster.fnFillTariffGood(36, Convert.ToInt16(Session("LocationId").ToString))
        ddlComments.DataSource = Dt
        ddlComments.DataTextField = "Lookup_Value_Name"
        ddlComments.DataValueField = "Lookup_Value_Id"
        ddlComments.DataBind()
        ' The placeholder is inserted after DataBind because binding replaces the item list and
        ' would drop an item added earlier.
        ddlComments.Items.Insert(0, ls)
    End Sub
    ''' <summary>
    ''' Function to set actions as per rights
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetActions()
        ' All action buttons start hidden, and only the rights rows read below make them visible
        ' again.
        btnSubmit.Visible = False
        btnNew.Visible = False
        btnDelete.Visible = False
        btnReset.Visible = False
        objComm = New clsCommon
        Dim dr As SqlDataReader
        dr = objComm.GetUserActionRights(ModComm.ScreenId.ConfigComments, Session("UserRoleId"))
        If dr.HasRows = False Then
            dr.Close()
            ' A role with no rights rows for this screen is sent to the home page. The reader is
            ' closed first because Redirect ends the request.
            Response.Redirect("HomePG.aspx")
        Else
            While (dr.Read())
                ' The insert right shows the editing buttons only while no record is selected.
                ' With a record selected, Submit and Reset appear only if the update right is
                ' present.
                If dr.Item("Action_Id") = Action.ActionInsert And hidConfgComm_Id.Value = "" Then
                    btnSubmit.Visible = True
                    btnReset.Visible = True
                    btnNew.Visible = True
                    access = 1
                End If
                If dr.Item("Action_Id") = Action.ActionInsert And Not hidConfgComm_Id.Value = "" Then
                    access = 1
                End If
                If dr.Item("Action_Id") = Action.ActionUpdate And Not hidConfgComm_Id.Value = "" Then
                    btnSubmit.Visible = True
                    btnReset.Visible = True
                    btnNew.Visible = True
                    If access = 1 Then
                        btnNew.Visible = True
                    End If
                End If
                ' The delete right shows the Delete button whether or not a record is selected.
                ' Whether it can be clicked depends on the Enabled state set by the drop-down
                ' handler.
                If dr.Item("Action_Id") = Action.ActionDelete Then
                    btnDelete.Visible = True
                End If
            End While
            dr.Close()
        End If
    End Sub
#End Region

#Region "Controls Events"

    ''' <summary>
    ''' Event for submit button click to insupdate record
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
        Dim objentity As New clsConfigComments.Comments
        Dim profId As Integer = 0
        ' An empty hidden id means no grid row was selected, so the record is inserted. Otherwise
        ' that id is updated.
        If hidConfgComm_Id.Value = "" Then
            objentity.Row_Status = "INSERT"
        Else
            objentity.Row_Status = "UPDATE"
            objentity.CONFIG_COMMENT_ID = hidConfgComm_Id.Value
        End If
        objentity.LOCATION_MST_ID = Session("LocationId")
        objentity.COMMENT_NAME = txtName.Text
        ' The four boxes are stored as one text with a line break between each, and the grid and
        ' row-selection handlers split it back into lines.
        objentity.COMMENTS_DESC = Trim(txtCom1.Text) + vbNewLine + Trim(txtCom2.Text) + vbNewLine + Trim(txtCom3.Text) + Trim(vbNewLine + txtCom4.Text)
        objentity.ENTERED_BY = Session("User_Name")
        objentity.MODIFIED_BY = Session("User_Name")
        objentity.MACHINE_NAME = Session("Machine_Name")
        objentity.COMMENT_TYPE = ddlComments.SelectedValue
        If chkDefault.Checked = True Then
            ' The default check box maps to FLAG "Y" or "N", while GLOBAL_FLAG is always sent as
            ' "Y".
            objentity.FLAG = "Y"
        Else
            objentity.FLAG = "N"
        End If
        objentity.GLOBAL_FLAG = "Y"

        If objentity.Row_Status = "INSERT" Then
            ' The insert result is read as: a positive value means saved, -2 means a duplicate,
            ' and anything else means failure. Success and failure messages reload the page, but
            ' the duplicate message keeps the typed values.
            profId = objConfComm.Insert(objentity)
            If profId > 0 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Saved Successfully','Config_Comments.aspx')", True)
            ElseIf profId = -2 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl=pref_id+'btnSubmit';ShowMsgBox('Duplicate Code Found, Save Failed')", True)
            Else
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Saved Failed','Config_Comments.aspx')", True)
            End If
        End If

        If objentity.Row_Status = "UPDATE" Then
            ' For an update, -2 means the record is in use. The message reports that other fields
            ' were saved but the code and default status could not be changed.
            profId = objConfComm.Update(objentity)

            If profId > 0 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Updated Successfully','Config_Comments.aspx')", True)
            ElseIf profId = -2 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Record is Used, Data Updated but neither can update code nor can be made Default','Config_Comments.aspx')", True)
            Else
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Updation Failed','Config_Comments.aspx')", True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Event to respond on selection change of dropdown list
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ddlComments_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlComments.SelectedIndexChanged
        Dim Dt As New DataTable
        ' The "--Select--" entry also reaches this call, with the value "-1".
        Dt = objConfComm.getGridData(ddlComments.SelectedValue)
        txtName.Text = ""
        txtCom1.Text = ""
        txtCom2.Text = ""
        txtCom3.Text = ""
        txtCom4.Text = ""
        ' Every result clears the selected id, so the next submit inserts. A null result and an
        ' empty table also clear the grid.
        If Dt Is Nothing Then
            gvConfgComm.DataSource = Nothing
            gvConfgComm.DataBind()
            gvConfgComm.EmptyDataText = "No Record Found"
            hidConfgComm_Id.Value = ""
        ElseIf Dt.Rows.Count > 0 Then
            ' The table is kept in ViewState so paging and row selection can reuse it without
            ' another database call.
            ViewState("Comments") = Dt
            gvConfgComm.DataSource = Dt
            gvConfgComm.DataBind()
            btnDelete.Enabled = True
            hidConfgComm_Id.Value = ""
        Else
            gvConfgComm.DataSource = Nothing
            gvConfgComm.DataBind()
            gvConfgComm.EmptyDataText = "No Record Found"
            hidConfgComm_Id.Value = ""
            btnDelete.Enabled = False
            btnNew.Enabled = False
        End If
        txtName.Focus()
    End Sub
    ''' <summary>
    ''' Event for page index change of gridview
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gvConfgComm_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gvConfgComm.PageIndexChanging
        gvConfgComm.PageIndex = e.NewPageIndex
        ' Rebinds from the ViewState copy saved by the drop-down handler, so paging shows the rows
        ' loaded when the type was last chosen.
        gvConfgComm.DataSource = ViewState("Comments")
        gvConfgComm.DataBind()
    End Sub
    ''' <summary>
    ''' Event for row data bound of gridview
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gvConfgComm_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvConfgComm.RowDataBound
        Dim s As String = ""
        Dim Msg As String = ""
        ' Each row, including header and footer rows, posts back a "Select$index" command when
        ' clicked. This raises SelectedIndexChanging, so no select button is needed.
        e.Row.Attributes.Add("onclick", Page.ClientScript.GetPostBackEventReference(CType(sender, Control), "Select$" + e.Row.RowIndex.ToString))
        If e.Row.RowType = DataControlRowType.DataRow Then
            If Not CBool(IsDBNull(DataBinder.Eval(e.Row.DataItem, "COMMENT_DESC")).ToString) Then
                Dim strArray() As String = DataBinder.Eval(e.Row.DataItem, "COMMENT_DESC").ToString.Split(vbCrLf)
                For i As Integer = 0 To strArray.Length - 1
                    ' Pieces of one character or fewer are dropped. For example, a text whose last
                    ' two lines are empty keeps two pieces, so only lblComment1 and lblComment2
                    ' get text. If every piece is dropped, Msg stays empty and splits into one
                    ' empty element, so lblComment1 is set to an empty string.
                    If strArray(i).Length() > 1 Then
                        If Msg = "" Then
                            Msg = Trim(strArray(i).ToString)
                        Else
                            Msg = Msg & vbCrLf & Trim(strArray(i).ToString)
                        End If
                    End If
                Next
                Comm = Msg.Split(vbCrLf)
                If Comm.Length() = 4 Then
                    DirectCast(e.Row.FindControl("lblComment1"), Label).Text = Trim(Comm(0).ToString)
                    ' Lines after the first get a two-space prefix so they appear indented under
                    ' the first line in the grid cell.
                    DirectCast(e.Row.FindControl("lblComment2"), Label).Text = "  " + Trim(Comm(1).ToString)
                    DirectCast(e.Row.FindControl("lblComment3"), Label).Text = "  " + Trim(Comm(2).ToString)
                    DirectCast(e.Row.FindControl("lblComment4"), Label).Text = "  " + Trim(Comm(3).ToString)
                ElseIf Comm.Length() = 3 Then
                    DirectCast(e.Row.FindControl("lblComment1"), Label).Text = Trim(Comm(0).ToString)
                    DirectCast(e.Row.FindControl("lblComment2"), Label).Text = "  " + Trim(Comm(1).ToString)
                    DirectCast(e.Row.FindControl("lblComment3"), Label).Text = "  " + Trim(Comm(2).ToString)
                ElseIf Comm.Length() = 2 Then
                    DirectCast(e.Row.FindControl("lblComment1"), Label).Text = Trim(Comm(0).ToString)
                    DirectCast(e.Row.FindControl("lblComment2"), Label).Text = "  " + Trim(Comm(1).ToString)
                ElseIf Comm.Length() = 1 Then
                    DirectCast(e.Row.FindControl("lblComment1"), Label).Text = Trim(Comm(0).ToString)
                ElseIf Comm.Length() > 4 Then
                    DirectCast(e.Row.FindControl("lblComment1"), Label).Text = Trim(Comm(0).ToString)
                    DirectCast(e.Row.FindControl("lblComment2"), Label).Text = "  " + Trim(Comm(1).ToString)
                    DirectCast(e.Row.FindControl("lblComment3"), Label).Text = "  " + Trim(Comm(2).ToString)
                    DirectCast(e.Row.FindControl("lblComment4"), Label).Text = "  " + Trim(Comm(3).ToString)
                    For j As Integer = 4 To Comm.Length() - 1
                        s = s + "  " + Trim(Comm(j).ToString)
                    Next
                    DirectCast(e.Row.FindControl("lblComment4"), Label).Text = s
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Event for selected index change of gridview
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gvConfgComm_SelectedIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSelectEventArgs) Handles gvConfgComm.SelectedIndexChanging
        Dim Dt As New DataTable
        Dim NewSelect As Integer = e.NewSelectedIndex
        Dim str As String = ""
        If NewSelect <> -1 Then
            txtName.Text = ""
            txtCom1.Text = ""
            txtCom2.Text = ""
            txtCom3.Text = ""
            txtCom4.Text = ""
            btnNew.Enabled = True
            Dt = DirectCast(ViewState("Comments"), DataTable)
            ' NewSelectedIndex counts rows on the visible page only. Adding PageIndex × PageSize
            ' turns it into a row of the full ViewState table; with a page size of 10, row 3 on
            ' the second page (index 1) reads table row 13. This assumes the table and the grid
            ' keep the same row order.
            NewSelect += gvConfgComm.PageIndex * gvConfgComm.PageSize
            If Not IsDBNull(Dt.Rows(NewSelect).Item("COMMENT_NAME")) Then
                txtName.Text = CType(Dt.Rows(NewSelect).Item("COMMENT_NAME"), String)
            Else
                txtName.Text = ""
            End If
            If Not IsDBNull(Dt.Rows(NewSelect).Item("COMMENT_DESC")) Then

                Dim strArray() As String = Dt.Rows(NewSelect).Item("COMMENT_DESC").ToString.Split(vbLf)
                If Not IsDBNull(strArray(0)) Then
                    txtCom1.Text = strArray(0).ToString
                Else
                    txtCom1.Text = ""
                End If
                If Not IsDBNull(strArray(1)) Then
                    txtCom2.Text = strArray(1).ToString
                Else
                    txtCom2.Text = ""
                End If
                If Not IsDBNull(strArray(2)) Then
                    txtCom3.Text = strArray(2).ToString
                Else
                    txtCom3.Text = ""
                End If
                ' Every piece after the third that is not blank and not just a carriage return is
                ' joined into the fourth box with no separator. This mirrors how Submit stores the
                ' fourth line.
                If strArray.Count > 3 Then
                    str = ""
                    For i As Integer = 3 To strArray.Count - 1
                        Dim strArray1() As String = strArray(i).ToString.Split(vbLf)
                        For j As Integer = 0 To strArray1.Length - 1
                            If Trim(strArray1(j)) <> "" And Trim(strArray1(j)) <> vbCr Then
                                If str = "" Then
                                    str = strArray1(j)
                                Else
                                    str = str & strArray1(j)
                                End If
                            End If
                        Next
                    Next
                    txtCom4.Text = str
                Else
                    txtCom4.Text = ""
                End If
            Else
                txtCom1.Text = ""
                txtCom2.Text = ""
                txtCom3.Text = ""
                txtCom4.Text = ""
            End If

            If Not IsDBNull(Dt.Rows(NewSelect).Item("CONFIG_COMMENT_ID")) Then
                ' Filling the hidden id turns the next Submit into an update of this record.
                hidConfgComm_Id.Value = CType(Dt.Rows(NewSelect).Item("CONFIG_COMMENT_ID"), Integer)
            Else
                hidConfgComm_Id.Value = ""
            End If
            If Not IsDBNull(Dt.Rows(NewSelect).Item("DEFAULT_FLAG")) Then
                If Dt.Rows(NewSelect).Item("DEFAULT_FLAG") = "Y" Then
                    chkDefault.Checked = True
                    If Not IsDBNull(Dt.Rows(NewSelect).Item("CONFIG_COMMENT_ID")) Then
                        ' hidCheck remembers the id of the default record so that Delete can
                        ' refuse to remove it.
                        hidCheck.Value = CType(Dt.Rows(NewSelect).Item("CONFIG_COMMENT_ID"), Integer)
                    Else
                        hidCheck.Value = 0
                    End If
                Else
                    chkDefault.Checked = False
                End If
            End If
            txtName.Focus()
            ' Runs again because the hidden id has just changed, while Page_Load ran SetActions
            ' with the value posted before this selection.
            SetActions()
        End If
    End Sub

    ''' <summary>
    ''' Event for Delete button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim objentity As New clsConfigComments.Comments
        Dim result As Integer = 0
        Dim sb As New System.Text.StringBuilder
        ' Only rows on the grid page currently shown are scanned, so checked rows on other pages
        ' are not collected.
        For row As Integer = 0 To (gvConfgComm.Rows.Count - 1)
            If (DirectCast(gvConfgComm.Rows(row).FindControl("chk_row"), CheckBox).Checked = True) Then
                ' A checked row whose key equals hidCheck (the selected default record) is skipped
                ' with a message, while the other checked rows are still collected.
                If CInt(hidCheck.Value) = CInt(gvConfgComm.DataKeys(row).Value) Then
                    ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl=pref_id + 'txtCurrency';ShowMsgBoxOnSuccess('Default Comment Cannot Be Deleted','Config_Comments.aspx');", True)
                Else
                    If sb.ToString = "" Then
                        ' Ids are collected as a comma-separated list; for example, checked rows
                        ' with ids 5 and 9 give "5,9".
                        sb.Append(gvConfgComm.DataKeys(row).Values("CONFIG_COMMENT_ID"))
                    Else
                        sb.Append(",")
                        sb.Append(gvConfgComm.DataKeys(row).Values("CONFIG_COMMENT_ID"))
                    End If
                End If
            End If
        Next
        If sb.ToString = "" Then
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl=pref_id + 'btnDelete';ShowMsgBox('Select Data To Delete');", True)
        Else
            ' A return value of 1 is treated as success. Any other value is reported as the record
            ' being in use.
            If objConfComm.DeleteDetails(sb) = 1 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl=pref_id + 'btnDelete';ShowMsgBoxOnSuccess('Data Deleted Successfully','Config_Comments.aspx');", True)
            Else
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl=pref_id + 'btnDelete';ShowMsgBox('Record is being used, Deletion Failed');", True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Event for new button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        ' Redirecting makes the next request a fresh first load, which clears the hidden id, grid,
        ' text boxes and ViewState table, so the next submit inserts.
        Response.Redirect("Config_Comments.aspx")
    End Sub
    ''' <summary>
    ''' Event for reset button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' Same fresh reload as New, which discards every typed value and the current selection.
        Response.Redirect("Config_Comments.aspx")
    End Sub

#End Region
End Class
