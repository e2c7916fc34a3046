Imports Telerik.Web.UI
Imports SYTANIX_Inventory
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports System.Data
Partial Public Class Currency
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs a currency maintenance screen, with a grid listing all currencies and a form for adding
    ''' or editing one. ViewState key Currency_Id holds the mode: "0" means a new record, and any
    ''' other value is the id of the row picked in the grid. SetActions runs on every request, after
    ''' the data objects are created, and shows or hides the buttons from the role's rights for this
    ''' screen and from that mode. Save and delete results come back as integer codes. Each outcome
    ''' is reported through a registered client script that calls a message function.
    ''' </summary>
    Private objCurrency As clsCurrency
    Private objCommon As clsCommon
    Dim objMaster As clsMaster
    ''' <summary>
    ''' Per-request flag set to 1 when the role has the insert right; SetActions reads it to decide
    ''' whether New may appear.
    ''' </summary>
    Dim access As Integer = 0
    Dim page_size As Integer
    Dim dtRecordSize As DataTable

#Region "Page Events"

    ''' <summary>
    ''' Page Load Events
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' Data objects are rebuilt on each request because the page instance is new every time,
        ' and SetActions below needs objCommon.
        Call fncInitializeConn()

        If Not IsPostBack Then
            ' Starts in new-record mode with no sort; sortOrder's getter calls ToString on this
            ' key, so it must be set before any sorting postback.
            Me.ViewState("Currency_Id") = "0"
            Me.ViewState("sortOrder") = ""
            Call Get_Currency("", "")
            Me.Page.Form.DefaultFocus = txtCurrency.ClientID
            ' New is disabled until bind_currency loads an existing record.
            btnNew.Enabled = False
        End If
        Call SetActions()
    End Sub

#End Region

    ''' <summary>
    ''' Function to set actions based on user rights
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetActions()
        ' Every button starts hidden, and only the rights read below make one visible again.
        btnSubmit.Visible = False
        btnReset.Visible = False
        btnDelete.Visible = False
        btnNew.Visible = False
        Dim dtReader As SqlDataReader = objCommon.GetUserActionRights(ModComm.ScreenId.CurrencyMaster, Session("UserRoleId"))
        ' A role with no rights at all on this screen is sent to the home page.
        If dtReader.HasRows = False Then
            dtReader.Close()
            Response.Redirect("HomePG.aspx")
        End If
        While dtReader.Read
            ' Insert right in new-record mode shows Submit and Reset, which makes Submit an
            ' insert.
            If dtReader("Action_Id") = ModComm.Action.ActionInsert And Me.ViewState("Currency_Id") = "0" Then
                btnSubmit.Visible = True
                btnReset.Visible = True
                access = 1
            End If
            ' Insert right while editing only records the right, so that New can be offered in the
            ' update branch.
            If dtReader("Action_Id") = ModComm.Action.ActionInsert And Me.ViewState("Currency_Id") <> "0" Then
                access = 1
            End If
            If dtReader("Action_Id") = ModComm.Action.ActionUpdate And Me.ViewState("Currency_Id") <> "0" Then
                btnSubmit.Visible = True
                btnReset.Visible = True
                ' New shows only if the insert row was read before the update row, so the reader's
                ' row order matters; on a second call in the same request, access may already be 1
                ' from the first call.
                If access = 1 Then
                    btnNew.Visible = True
                End If
            End If
            If dtReader("Action_Id") = ModComm.Action.ActionDelete Then
                btnDelete.Visible = True
            End If
        End While
        dtReader.Close()
    End Sub

#Region "Common Functions"

    ''' <summary>
    ''' Common Function For Database Connection
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fncInitializeConn()
        objCurrency = New clsCurrency
        objCommon = New clsCommon()
        objMaster = New clsMaster()
    End Sub

    ''' <summary>
    '''   SORTINFG GRID BASED ON CONDITION
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property sortOrder() As String
        Get
            ' Reading this property flips the stored direction: "" or "asc" becomes "desc", and
            ' "desc" becomes "asc". The first sort is therefore descending, and each read after
            ' that alternates.
            If Me.ViewState("sortOrder").ToString() = "desc" Then
                Me.ViewState("sortOrder") = "asc"
            Else
                Me.ViewState("sortOrder") = "desc"
            End If
            Return Me.ViewState("sortOrder").ToString()
        End Get
        Set(ByVal value As String)
            Me.ViewState("sortOrder") = value
        End Set
    End Property

#End Region

#Region "Loading Functions"

    ''' <summary>
    ''' Function to get details of the row selected in the grid
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub grid_name_link_Click(sender As Object, e As EventArgs)
        ' The clicked control sits in a cell whose parent is the grid row, so two Parent steps
        ' reach the row and its data key.
        Dim gvRow As GridViewRow = DirectCast(DirectCast(sender, Control).Parent.Parent, GridViewRow)
        Dim id As Integer = gvCurrency.DataKeys(gvRow.RowIndex).Value
        ' Storing the id switches later postbacks into edit mode, so Submit calls update_currency.
        Me.ViewState("Currency_Id") = id
        Call bind_currency(id)
        ' Rights are re-evaluated because the mode has just changed from new to edit.
        Call SetActions()
        ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "OnClick", "addEventToControls();", True)
    End Sub

    ''' <summary>
    ''' Function to load the selected currency into the form
    ''' </summary>
    ''' <param name="id"></param>
    ''' <remarks></remarks>
    Protected Sub bind_currency(ByVal id As Integer)
        Dim dtreader As SqlDataReader
        ' Details are looked up by both the session location and the id. If no row comes back, the
        ' form keeps its current contents.
        dtreader = objCurrency.get_details(Session("LocationId"), id)
        If dtreader.HasRows = True Then
            dtreader.Read()
            txtCurrency.Text = dtreader("CURRENCY_NAME").ToString
            txtUnit.Text = dtreader("CURRENCY_UNIT").ToString
            txtSubUnit.Text = dtreader("CURRENCY_SUB_UNIT").ToString
            txtSymbol.Text = dtreader("CURRENCY_SYMBOL").ToString
            ' The name is locked while editing an existing currency.
            txtCurrency.Enabled = False
            btnNew.Enabled = True
        End If
        dtreader.Close()
    End Sub

    ''' <summary>
    ''' Function to load the grid
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Get_Currency(ByVal sortExp As String, ByVal sortDir As String)
        Dim dt As DataTable
        Dim dv As DataView
        Dim dr As SqlDataReader
        ' The whole list is loaded into a DataTable so a DataView can sort it in memory.
        dr = objCurrency.get_all(0, 0)
        dt = New DataTable()
        dt.Load(dr)
        dv = New DataView()
        dv = dt.DefaultView
        If sortExp <> String.Empty Then
            ' Builds a sort string such as "CURRENCY_NAME desc". With an empty expression, the
            ' reader's own order is kept.
            dv.Sort = String.Format("{0} {1}", sortExp, sortDir)
        End If
        gvCurrency.DataSource = dv
        gvCurrency.DataBind()
    End Sub

    ''' <summary>
    ''' Function for sorting
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub grid_currency_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs)
        ' The direction toggles on every sort click, even when a different column is clicked,
        ' because sortOrder flips on each read.
        Me.ViewState.Item("Sort_expre") = e.SortExpression.ToString()
        Call Get_Currency(Me.ViewState.Item("Sort_expre").ToString(), Me.sortOrder)
    End Sub

#End Region

#Region "Update functions"

    ''' <summary>
    ''' Function to clear the values in the form
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Clear_Values()
        ' Empties every input and unlocks the name field, the state used for entering a new
        ' currency.
        txtCurrency.Text = ""
        txtSubUnit.Text = ""
        txtUnit.Text = ""
        txtSymbol.Text = ""
        txtCurrency.Enabled = True
        txtCurrency.Focus()
    End Sub

    ''' <summary>
    ''' Function to Submit values
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnSubmit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSubmit.Click
        Dim success As Integer
        Dim success1 As Integer
        ' "0" selects insert; any other id selects update of that record.
        If Me.ViewState("Currency_Id").ToString = "0" Then
            success = insert_currency()
            ' Result codes: above zero means saved, -2 means the name already exists, and anything
            ' else means failure.
            If success > 0 Then
                ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Saved Successfully','Currency.aspx');", True)
            ElseIf success = -2 Then
                ' On a duplicate name, the message is tied to the currency textbox and client
                ' events are reattached, instead of reloading the page.
                ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "cntrl=pref_id+'txtCurrency';ShowMsgBox('Duplicate Currency Found');addEventToControls();", True)
            Else
                ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Save Failed','Currency.aspx');", True)
            End If
        Else
            success1 = update_currency()
            If success1 > 0 Then
                ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Saved Successfully','Currency.aspx');", True)
            ElseIf success1 = -2 Then
                ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "cntrl=pref_id+'txtCurrency';ShowMsgBox('Duplicate Currency Found');addEventToControls();", True)
            Else
                ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Save Failed','Currency.aspx');", True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' To Insert the data entered in the form
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function insert_currency() As Integer
        Return (objCurrency.insert(add_parameter()))
    End Function

    ''' <summary>
    ''' To Update the data entered in the form
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function update_currency() As Integer
        Return (objCurrency.update(add_parameter()))
    End Function

    ''' <summary>
    ''' Assigning parameters to the class
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function add_parameter() As clsCurrency.Currency_class
        Dim info As New clsCurrency.Currency_class()
        ' Currency_Id is "0" for a new record, so insert and update share this one builder.
        info.Currency_Id = Me.ViewState("Currency_Id")
        info.Currency_Name = txtCurrency.Text
        info.Currency_Unit = txtUnit.Text
        info.Currency_Sub_Unit = txtSubUnit.Text
        info.Currency_Symbol = txtSymbol.Text
        ' The session location is sent with every save, matching the location-scoped lookup in
        ' bind_currency.
        info.loc_id = Session("LocationId")
        Return info
    End Function

#End Region

#Region "Delete functions"

    ''' <summary>
    ''' Function to Delete the corrosponding row from the grid depending on the id
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
        Dim success As Integer = 0
        Dim failed As Boolean = False
        Dim selected As Boolean = False
        Dim Id As String = ""
        Dim Display_name As String = ""
        Dim loc_Id As Integer
        Dim i As Integer
        Dim chk As CheckBox
        Dim hid_loc_name As HiddenField
        ' Deletes each checked row separately. A failure on one row does not stop later rows, and
        ' rows already deleted stay deleted.
        For i = 0 To gvCurrency.Rows.Count - 1
            chk = DirectCast(gvCurrency.Rows(i).FindControl("chk_row"), CheckBox)
            If chk.Checked Then
                hid_loc_name = DirectCast(gvCurrency.Rows(i).FindControl("hid_loc_id"), HiddenField)
                ' Each row carries its own location id in a hidden field, and that value is passed
                ' to the delete together with the row's data key.
                loc_Id = hid_loc_name.Value
                success = objCurrency.del_currency(gvCurrency.DataKeys(i).Value, loc_Id)
                selected = True
                ' Zero or a negative result marks the batch as failed; the message below says the
                ' currency is in use.
                If success <= 0 Then
                    failed = True
                End If
            End If
        Next
        ' Three outcomes: nothing was checked, every delete succeeded, or at least one failed.
        If Not selected Then
            ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "cntrl=pref_id + 'btnDelete';ShowMsgBox('Select Currency to Delete');", True)
        ElseIf Not failed Then
            ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('" & "Data Deleted Successfully" & "','Currency.aspx');", True)
        Else
            ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "Msg", "cntrl=pref_id + 'btnDelete';ShowMsgBox('Currency is being used cannot Delete');", True)
        End If
    End Sub

#End Region

#Region "Button Functions"

    ''' <summary>
    ''' On Click of reset button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnReset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReset.Click
        ' Reloading the page as a fresh request discards ViewState, which resets the mode to new
        ' and clears the form and sort.
        Response.Redirect("Currency.aspx")
    End Sub

    ''' <summary>
    ''' On Click of new button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNew.Click
        ' Same as Reset: a fresh load returns the form to new-record mode.
        Response.Redirect("Currency.aspx")
    End Sub

#End Region

End Class
