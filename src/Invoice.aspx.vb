Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Configuration


Imports System.Text
Imports ModComm
Imports System.Net
Imports System.Net.Mail
Imports System.IO

Imports telerik.Web.UI

Imports Ajax
Imports System.Web.UI.HtmlControls
Imports DataDynamics.Reports
Imports DataDynamics.Reports.Rendering.Pdf

''' <summary>
''' Code-behind page for creating, editing, deleting, printing and emailing an invoice. Its working
''' data lives across postbacks in ViewState tables: "Invoice" holds the line items behind
''' gvInvoice, and "InvoiceDetails" holds the bill rows behind gvInvoice_Details. Hidden fields
''' carry the ids and counters: hidInvoiceId, hfCustId, hfPartyId, hid_stu_course, hidPaidAmt and
''' hidrmc.
''' </summary>
Public Class Invoice
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' The helper objects are rebuilt by fnInitialize on every request, because page fields do not
    ''' survive a postback.
    ''' </summary>
    Private objInvoice As clsInvoice
    Private objmaster As clsMaster
    Private objCommon As clsCommon


    ''' <summary>
    ''' Shared scratch row that fnInsertBlankRow_Tab1 and btnAddRow_Click each reuse to build the
    ''' row they append.
    ''' </summary>
    Dim dr As DataRow

    ''' <summary>
    ''' Running sum of line amounts, built up by gvInvoice_RowDataBound during one grid bind and
    ''' written out at the footer. A new page instance serves each request, so the sum starts at 0
    ''' for each request.
    ''' </summary>
    Dim Total As Double = 0.0
    Dim Tax As Double = 0.0

    Dim checkall As String
    ''' <summary>
    ''' Set to 1 by SetActions once an insert right has been read, so that a later update right can
    ''' also reveal btnNew.
    ''' </summary>
    Dim access As Integer = 0

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' Registering the page type lets client script call the methods marked AjaxMethod,
        ' GetTaxAmount and GetHistory.
        Utility.RegisterTypeForAjax(GetType(CALRIVEX.Invoice))

        fnInitialize()

        ' The location id is copied out of session on every request, including postbacks, so
        ' client script can send it to the Ajax methods.
        hidLocId.Value = CStr(Session("LocationId"))

        If Not IsPostBack Then 'If check for not postback

            Dim strInvoiceDate As String = ""
            Dim strInvoiceMonth As String = ""
            fnFillDropDown()

            ' Day and month are zero-padded to two digits so the default date reads dd/MM/yyyy.
            ' For example, day 5 of month 3 becomes "05/03/" followed by the four-digit year.
            strInvoiceDate = DateTime.Today.Day.ToString()
            strInvoiceMonth = DateTime.Today.Month.ToString()

            If Convert.ToInt16(strInvoiceDate) < 10 Then
                strInvoiceDate = "0" & strInvoiceDate
            End If

            If Convert.ToInt16(strInvoiceMonth) < 10 Then
                strInvoiceMonth = "0" & strInvoiceMonth
            End If
            txtInvoiceDate.Text = strInvoiceDate & "/" & strInvoiceMonth & "/" & DateTime.Today.Year.ToString()
            If rdoInvoice.Checked Then
                chkInvoice.Checked = True
            End If

            ' An INVOICE_MST_ID in the query string opens an existing invoice in edit mode. The
            ' header controls are locked so that only the lines, due date and tax can change.
            If Request("INVOICE_MST_ID") <> "" Then

                ' All the reads for edit mode run inside one SQLHelper transaction, which is
                ' committed after the grids are bound.
                SQLHelper.BeginTransaction()
                btnLoad.Enabled = False
                btnDelete.Enabled = True
                btnPrint.Enabled = True
                btnEmailPopup.Enabled = True
                txtPartyName.Enabled = False
                txtCustomerName.Enabled = False
                rdoCustomer.Enabled = False
                rdoStudent.Enabled = False
                txtInvoiceDate.Enabled = False
                ddlCurrency.Enabled = False
                ddlCompany.Enabled = False

                hidInvoiceId.Value = Request("INVOICE_MST_ID")
                Dim dt As New DataTable
                dt = objInvoice.getInvoice_Mst(CInt(hidInvoiceId.Value))

                ' Only the first row of the master table is read. An id that returns no rows would
                ' fail on the Rows(0) index.
                txtCustomerName.Text = dt.Rows(0).Item("STUDENT_NAME").ToString()
                hfCustId.Value = CInt(dt.Rows(0).Item("STUDENT_ID"))
                hidPaidAmt.Value = CDbl(dt.Rows(0).Item("PAID_AMT"))

                ' Type 52 is the same value btnSubmit_Click writes when rdoInvoice is checked, so
                ' it restores the invoice radio and checkbox. The two lookup values below select
                ' the proforma and credit-note style settings in the same way.
                If dt.Rows(0).Item("INVOICE_TYPE") = 52 Then
                    rdoInvoice.Checked = True
                    rdoInvoice.Enabled = False
                    rdoProforma.Enabled = False

                    chkInvoice.Checked = True
                    chkProforma.Checked = False
                    chkInvoice.Enabled = True
                    chkProforma.Enabled = False
                    rdoCNote.Enabled = False


                ElseIf dt.Rows(0).Item("INVOICE_TYPE") = ModComm.LookupMst.CybeVex Then
                    rdoInvoice.Checked = False
                    rdoCNote.Checked = False
                    rdoProforma.Checked = True

                    rdoInvoice.Enabled = False
                    rdoProforma.Enabled = False

                    chkProforma.Checked = True
                    chkInvoice.Checked = False
                    chkProforma.Enabled = True
                    chkInvoice.Enabled = False
                    rdoCNote.Enabled = False


                ElseIf dt.Rows(0).Item("INVOICE_TYPE") = ModComm.LookupMst.SoltaVik Then

                    rdoProforma.Enabled = False
                    rdoInvoice.Enabled = False
                    rdoProforma.Enabled = False

                    chkProforma.Checked = True
                    chkInvoice.Checked = False
                    chkProforma.Enabled = True
                    chkInvoice.Enabled = False

                    rdoCNote.Checked = True
                    rdoCNote.Enabled = False
                End If

                txtInvoiceNo.Text = dt.Rows(0).Item("INVOICE_REF_NO").ToString()
                txtInvoiceDate.Text = dt.Rows(0).Item("INVOICE_DATE").ToString()

                ' "11/11/1900" is the placeholder btnSubmit_Click stores when no due date is
                ' entered, so that value leaves the due-date box blank.
                If dt.Rows(0).Item("INVOICE_DUE_DATE") <> "11/11/1900" Then
                    txtDueDate.Text = dt.Rows(0).Item("INVOICE_DUE_DATE").ToString()
                End If

                If Not IsDBNull(dt.Rows(0).Item("SERVICE_TAX")) Then
                    txtTax.Text = dt.Rows(0).Item("SERVICE_TAX").ToString()
                End If

                ddlCurrency.SelectedValue = dt.Rows(0).Item("CURRENCY_ID")

                ddl_Sch.SelectedValue = dt.Rows(0).Item("COURSE_SCH")
                ddl_Sch.Enabled = False

                ' The course list is refilled for the stored student and school (course id 0)
                ' before the stored course can be selected in it.
                Dim dtCourse As DataTable = objInvoice.get_Course_Inv(CInt(dt.Rows(0).Item("STUDENT_ID")), CInt(dt.Rows(0).Item("COURSE_SCH")), 0)
                If Not dtCourse Is Nothing Then
                    If dtCourse.Rows.Count > 0 Then
                        ModComm.fncFillDropDownListWithDt(ddl_course, dtCourse, "COURSE_NAME1", "STUDENT_COURSE_ID", "")
                    End If
                End If
                ddl_course.SelectedValue = dt.Rows(0).Item("STUDENT_COURSE_ID")
                ddl_course.Enabled = False

                ' The modified count loaded here is the base that btnSubmit_Click increments on
                ' update.
                hidrmc.Value = dt.Rows(0).Item("RECORD_MODIFIED_COUNT")
                ' A blank line table is set up first; the stored lines then replace it in
                ' ViewState and in the grid.
                fnInsertBlankRow_Tab1()

                Dim dt1 As New DataTable
                ' The "0" and "11/11/1900" arguments act as empty filters, so only the invoice id
                ' narrows the line query.
                dt1 = objInvoice.getInvoice(Session("SCHOOL").ToString(), "0", "11/11/1900", "11/11/1900", 0, 0, CInt(hidInvoiceId.Value))

                ' The lines are stored in ViewState before binding, because gvInvoice_RowDataBound
                ' only totals rows when that table is present and non-empty.
                Me.ViewState("Invoice") = dt1
                gvInvoice.DataSource = dt1
                gvInvoice.DataBind()

                Dim dtAllBill As New DataTable
                dtAllBill = objInvoice.getAllBillDetails(CInt(hfPartyId.Value), Nothing, CInt(hidInvoiceId.Value))
                If Not dtAllBill Is Nothing Then
                    If dtAllBill.Rows.Count > 0 Then
                        ' The bill rows must be in ViewState before binding, because
                        ' gvInvoice_Details_RowDataBound reads each row's PER_TEXT, RATE, QUANTITY
                        ' and VALUE from this table by row index.
                        Me.ViewState("InvoiceDetails") = dtAllBill
                        gvInvoice_Details.DataSource = dtAllBill
                        gvInvoice_Details.DataBind()
                    Else
                        gvInvoice_Details.DataSource = Nothing
                        gvInvoice_Details.DataBind()
                    End If
                Else
                    gvInvoice_Details.DataSource = Nothing
                    gvInvoice_Details.DataBind()
                End If

                Dim dtCust As New DataTable
                dtCust = objInvoice.getCustDetails(0, Nothing, "", CInt(hidInvoiceId.Value))

                If Not dtCust Is Nothing Then
                    If dtCust.Rows.Count > 0 Then
                        gvBill_Details.DataSource = dtCust
                        gvBill_Details.DataBind()
                    End If
                End If
                btnNew.Focus()
                SQLHelper.CommitTransaction()

            Else

                ' The new-invoice path runs InvoiceLoad in both cases. The customer id is taken
                ' from CID only when BID and CID are both supplied.
                If Request("BID") <> "" And Request("CID") <> "" Then

                    InvoiceLoad()
                    hfCustId.Value = CInt(Request("CID"))

                Else
                    InvoiceLoad()
                End If

            End If

            ' The totals and invoice number are computed or assigned by the code, so their boxes
            ' stay read-only on every first load.
            txtTotal.Enabled = False
            txtTotalAmount.Enabled = False
            txtInvoiceNo.Enabled = False

            Page.Form.DefaultFocus = txtCustomerName.ClientID

        End If

        ' Button visibility is worked out again on each request, after the first-load branch has
        ' set hidInvoiceId.
        SetActions()
        ' Re-attaches the client-side handlers after each request, including partial postbacks.
        ScriptManager.RegisterStartupScript(Page, Page.GetType, "tab", "addEventToControls();", True)

    End Sub

    ''' <summary>
    ''' Hides every action button, then shows each one the user's role grants for the invoice
    ''' screen, reading one rights row at a time.
    ''' </summary>
    Private Sub SetActions()

        btnSubmit.Visible = False
        btnNew.Visible = False
        btnDelete.Visible = False
        btnReset.Visible = False
        objCommon = New clsCommon
        Dim dtrActions As System.Data.SqlClient.SqlDataReader = objCommon.GetUserActionRights(ModComm.ScreenId.Invoice, CStr(Session("UserRoleId")))

        While dtrActions.Read

            ' The insert right shows Save and Reset and records access = 1 for the update check
            ' below.
            If dtrActions("Action_Id") = ModComm.Action.ActionInsert Then
                btnSubmit.Visible = True
                btnReset.Visible = True
                access = 1
            End If

            ' The update right counts only when hidInvoiceId is not "0". It shows New only if an
            ' insert row was already read, so the order in which the reader returns rows matters
            ' here.
            If dtrActions("Action_Id") = ModComm.Action.ActionUpdate And hidInvoiceId.Value.ToString() <> "0" Then
                btnSubmit.Visible = True
                btnReset.Visible = True
                If access = 1 Then
                    btnNew.Visible = True
                End If
            End If

            If dtrActions("Action_Id") = ModComm.Action.ActionDelete Then
                btnDelete.Visible = True
            End If

        End While
        ' The reader is closed once all rows are read, to release its connection.
        dtrActions.Close()

    End Sub

    Private Sub fnInitialize()
        objInvoice = New clsInvoice
        objmaster = New clsMaster
        objCommon = New clsCommon
    End Sub

    ''' <summary>
    ''' Fills the currency and school dropdowns on the first load only; later postbacks keep their
    ''' items through view state.
    ''' </summary>
    Private Sub fnFillDropDown()
        Dim dt, dt_Sch As DataTable
        Dim cItem As ListItem
        cItem = New ListItem
        cItem.Text = "--Select--"
        cItem.Value = "-1"

        Dim objItem As ListItem
        objItem = New ListItem
        objItem.Text = "-Sel-"
        objItem.Value = "-1"

        dt = New DataTable
        dt = objInvoice.getCurrency()

        ddlCurrency.Items.Clear()
        ddlCurrency.DataSource = dt
        ddlCurrency.DataTextField = "CURRENCY_SYMBOL"
        ddlCurrency.DataValueField = "CURRENCY_ID"
        ddlCurrency.DataBind()
        ' The "-Sel-" entry is inserted after binding, so it sits at index 0 with value -1.
        ddlCurrency.Items.Insert(0, objItem)

        dt_Sch = objInvoice.Search_School(0)

        If dt_Sch.Rows.Count > 0 Then
            Dim dv As DataView = New DataView(dt_Sch)
            ' Session SCHOOL holds school ids joined by "_". These become a comma list for an IN
            ' filter, so "3_7" gives "SCH_MST_ID in(3,7)" and the user only sees their own
            ' schools.
            Dim strSchool As String = Session("SCHOOL").ToString().Replace("_", ",")

            dv.RowFilter = "SCH_MST_ID in(" & strSchool & ")"
            Dim dt1 As DataTable = dv.ToTable
            fncFillDropDownListWithDt(ddl_Sch, dt1, "SCHOOL_LOC", "SCH_MST_ID", "")
            ' The entry at index 1, the first one after index 0, is preselected whenever the list
            ' has more than one item.
            If ddl_Sch.Items.Count > 1 Then
                ddl_Sch.SelectedValue = ddl_Sch.Items(1).Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces the "Invoice" ViewState table with a one-row table of INVOICE_DTL_ID (Int32),
    ''' DESCRIPTION and VALUE (Decimal), then rebinds the grid. Any lines held before are discarded.
    ''' </summary>
    Private Sub fnInsertBlankRow_Tab1()

        Dim dt As New DataTable

        Dim Invoice_dtl_id As New DataColumn("INVOICE_DTL_ID")
        Invoice_dtl_id.DataType = System.Type.GetType("System.Int32")

        Dim value As New DataColumn("VALUE")
        value.DataType = System.Type.GetType("System.Decimal")

        dt.Columns.Add(Invoice_dtl_id)
        dt.Columns.Add("DESCRIPTION")
        dt.Columns.Add(value)

        'Add a new Row object to the collection.
        dr = dt.NewRow()

        'Insert the values in each Column for this Row.
        dr("INVOICE_DTL_ID") = 0
        ' A detail id of 0 marks the line as not yet stored.
        dr("DESCRIPTION") = ""
        dr("VALUE") = 0

        ' The table is saved in ViewState because the grid's text boxes alone do not survive as a
        ' DataTable. btnAddRow_Click and LoadData extend this saved copy.
        dt.Rows.Add(dr)
        Me.ViewState("Invoice") = dt
        gvInvoice.DataSource = dt
        gvInvoice.DataBind()
    End Sub

    ''' <summary>
    ''' Builds an invoice header from the form and either inserts it with its lines and bill ids, or
    ''' updates it with its lines, choosing by whether hidInvoiceId holds a value.
    ''' </summary>
    Private Sub btnSubmit_Click(sender As Object, e As EventArgs) Handles btnSubmit.Click

        Dim Invoice As New clsInvoice.strInvoice
        Dim intInvoiceId As Integer = 0
        Dim dblAmt As Double = 0.0

        Dim dt As New DataTable
        dt = Me.ViewState("Invoice")

        ' A non-empty hidInvoiceId means the invoice was loaded for editing. The stored modified
        ' count goes up by one, so a count of 3 is sent as 4.
        If hidInvoiceId.Value <> "" Then
            Invoice.INVOICE_MST_ID = hidInvoiceId.Value
            Invoice.ROW_STATUS = "UPDATE"
            Invoice.RECORD_MODIFIED_COUNT = CInt(hidrmc.Value) + 1
        Else
            Invoice.ROW_STATUS = "INSERT"
            Invoice.PAID_FLAG = "N"
            Invoice.RECORD_MODIFIED_COUNT = 1
        End If

        Invoice.SCHOOL_MST_ID = ddl_Sch.SelectedValue
        Invoice.INVOICE_REF_NO = ""

        ' Empty dates are sent as the "11/11/1900" placeholder, which Page_Load turns back into a
        ' blank due date.
        If txtInvoiceDate.Text <> "" Then
            Invoice.INVOICE_DATE = Getdate1(txtInvoiceDate.Text)
        Else
            Invoice.INVOICE_DATE = "11/11/1900"
        End If
        If txtDueDate.Text <> "" Then

            Invoice.INVOICE_DUE_DATE = Getdate1(txtDueDate.Text)
        Else
            Invoice.INVOICE_DUE_DATE = "11/11/1900"
        End If

        Invoice.CURRENCY_ID = CInt(ddlCurrency.SelectedValue)

        If txtTotal.Text <> "" Then
            Invoice.AMOUNT = CDbl(txtTotal.Text)
        End If

        If txtTax.Text <> "" Then
            Invoice.TAX = CDbl(txtTax.Text)
        End If

        ' The balance is the new total less what has already been paid. For example, a total of
        ' 945 with 300 paid gives a balance of 645.
        If txtTotalAmount.Text <> "" Then
            Invoice.TOTAL_AMOUNT = CDbl(txtTotalAmount.Text)
            Invoice.BALANCE_AMOUNT = CDbl(txtTotalAmount.Text) - CDbl(hidPaidAmt.Value)
        End If

        ' The checked radio decides the type code: 52 for invoice, 51 for proforma, otherwise 179.
        If rdoInvoice.Checked Then
            Invoice.INVOICE_TYPE = 52
        ElseIf rdoProforma.Checked Then
            Invoice.INVOICE_TYPE = 51
        Else
            Invoice.INVOICE_TYPE = 179
        End If

        Invoice.STUDENT_ID = CInt(hfCustId.Value)
        ' hid_stu_course is set when a course is picked in ddl_course_SelectedIndexChanged.
        Invoice.STU_COURSE_ID = CInt(hid_stu_course.Value)
        Invoice.ENTERED_BY = Session("User_Name")
        Invoice.MODIFIED_BY = Session("User_Name")
        Invoice.MACHINE_NAME = Session("Machine_Name")

        If Invoice.ROW_STATUS = "INSERT" Then
            ' On insert the bill ids held in ViewState are saved as well; the update call below
            ' sends only the lines.
            intInvoiceId = objInvoice.InsertInvoice(Invoice, getInvoiceDetails(), getBillIds())

            ' A positive result is the new invoice id. It is kept so Print works right away, and
            ' Save is disabled so the same data is not inserted twice.
            If intInvoiceId > 0 Then
                hidInvoiceId.Value = intInvoiceId
                btnPrint.Enabled = True
                btnSubmit.Enabled = False
                ScriptManager.RegisterStartupScript(Page, Page.GetType(), "Msg", "open_print_window();", True)
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBox('Data Saved Successfully');", True)
            ElseIf intInvoiceId = -2 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnSuccess('Invoice already exists','Invoice.aspx')", True)
            Else
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnSuccess('Data Saved Failed','Invoice.aspx')", True)
            End If

        End If

        If Invoice.ROW_STATUS = "UPDATE" Then
            intInvoiceId = objInvoice.UpdateInvoice(Invoice, getInvoiceDetails())

            If intInvoiceId > 0 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBox('Data Updated Successfully')", True)
                hidInvoiceId.Value = intInvoiceId
            Else
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnSuccess('Data Updation Failed','Invoice.aspx')", True)
            End If
        End If
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click

        Dim Invoice As New clsInvoice.strInvoice
        Dim intInvoiceDelId As Integer = 0

        ' Sends the invoice id together with the detail ids of every line currently in the grid.
        Invoice.INVOICE_MST_ID = CInt(hidInvoiceId.Value)
        intInvoiceDelId = objInvoice.Delete(Invoice, getInvoiceDetail_Ids())

        If intInvoiceDelId > 0 Then
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnSuccess('Data Deleted Successfully','Invoice.aspx')", True)
        Else
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnSuccess('Data Deletion Failed','Invoice.aspx')", True)
        End If

    End Sub

    ''' <summary>
    ''' Collects one entry per grid row, holding the session location and that row's INVOICE_DTL_ID
    ''' read from the grid's DataKeys.
    ''' </summary>
    Public Function getInvoiceDetail_Ids() As Collection
        Dim InvoiceDetails_Del_Id As New Collection
        Dim InvoiceDetailDel_Id As New clsInvoice.strInvoiceDtl
        Dim Del_Id As Integer

        For Del_Id = 0 To gvInvoice.Rows.Count - 1

            InvoiceDetailDel_Id.LOCATION_MST_ID = Session("LocationId")
            InvoiceDetailDel_Id.INVOICE_DTL_ID = CInt(gvInvoice.DataKeys(Del_Id).Values("INVOICE_DTL_ID"))
            InvoiceDetails_Del_Id.Add(InvoiceDetailDel_Id)

        Next

        Return InvoiceDetails_Del_Id
    End Function

    ''' <summary>
    ''' Returns one entry per row of ViewState BILL_IDS with its BILLING_MST_ID and the session
    ''' location. The collection is empty when that table is absent or has no rows.
    ''' </summary>
    Public Function getBillIds() As Collection
        Dim BillsCln As New Collection
        Dim dtBillId As New DataTable
        Dim BDtlId As New clsInvoice.strInvoiceDtl

        dtBillId = Me.ViewState("BILL_IDS")

        If Not dtBillId Is Nothing Then
            If dtBillId.Rows.Count > 0 Then
                Dim i As Integer
                For i = 0 To dtBillId.Rows.Count - 1

                    BDtlId.LOCATION_MST_ID = CInt(Session("LocationId"))
                    BDtlId.BILLING_MST_ID = CInt(dtBillId.Rows(i)("BILLING_MST_ID"))
                    BillsCln.Add(BDtlId)
                Next
            End If
        End If
        Return BillsCln
    End Function

    ''' <summary>
    ''' Reads every grid row's description and amount text boxes into detail entries. A blank amount
    ''' becomes 0, so a row with only a description is still sent.
    ''' </summary>
    Public Function getInvoiceDetails() As Collection
        Dim InvoiceDetails As New Collection
        Dim InvoiceDetail As New clsInvoice.strInvoiceDtl
        Dim IntOut As Integer

        For IntOut = 0 To gvInvoice.Rows.Count - 1

            ' Detail ids are read from DataKeys only when an invoice id is present, which is the
            ' editing case.
            If hidInvoiceId.Value <> "" Then
                InvoiceDetail.INVOICE_DTL_ID = CInt(gvInvoice.DataKeys(IntOut).Values("INVOICE_DTL_ID"))
            End If
            InvoiceDetail.DESCRIPTION = (DirectCast(gvInvoice.Rows(IntOut).FindControl("txtDesc"), TextBox)).Text
            If (DirectCast(gvInvoice.Rows(IntOut).FindControl("txtAmt"), TextBox)).Text <> "" Then
                InvoiceDetail.VALUE = CDbl((DirectCast(gvInvoice.Rows(IntOut).FindControl("txtAmt"), TextBox)).Text)
            Else
                InvoiceDetail.VALUE = 0
            End If
            InvoiceDetail.ENTERED_BY = Session("User_Name")
            InvoiceDetails.Add(InvoiceDetail)
        Next
        Return InvoiceDetails
    End Function


    Private Sub btnLoad_Click(sender As Object, e As EventArgs) Handles btnLoad.Click
        LoadData()
    End Sub

    ''' <summary>
    ''' Sums the amount text box of each data row into Total. At the footer it writes that sum and,
    ''' when the sum is not 0, the sum plus tax. For example, amounts "100" and "25.5" give 125.5;
    ''' with an empty tax box the tax becomes 0 and the total amount is 125.5.
    ''' </summary>
    Private Sub gvInvoice_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles gvInvoice.RowDataBound

        Dim dt As New DataTable
        dt = Me.ViewState("Invoice")
        Dim txt As String = ""
        Dim selt As String = ""

        ' Totals are only worked out when the ViewState line table exists and has rows.
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                If e.Row.RowType = DataControlRowType.DataRow Then

                    Dim i As Integer = e.Row.RowIndex

                    If (DirectCast(e.Row.FindControl("txtAmt"), TextBox)).Text <> "" Then
                        Total += FormatNumber((DirectCast(e.Row.FindControl("txtAmt"), TextBox)).Text, 2)

                    End If
                ElseIf e.Row.RowType = DataControlRowType.Footer Then

                    txtTotal.Text = Total.ToString

                    ' With a zero sum, the tax and total-amount boxes keep whatever they already
                    ' held.
                    If CDbl(txtTotal.Text) <> 0 Then
                        If txtTax.Text = "" Then
                            txtTax.Text = 0
                        End If
                        Tax = CDbl(txtTax.Text)
                        txtTotalAmount.Text = (Total + Tax).ToString

                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Formats each bill-detail row from the matching row in ViewState InvoiceDetails; the grid row
    ''' index is used as the table row index.
    ''' </summary>
    Private Sub gvInvoice_Details_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles gvInvoice_Details.RowDataBound

        Dim dt As New DataTable
        dt = Me.ViewState("InvoiceDetails")
        Dim txt As String = ""
        Dim selt As String = ""

        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                If e.Row.RowType = DataControlRowType.DataRow Then

                    Dim i As Integer = e.Row.RowIndex
                    ' PER_TEXT is split on "/". A single part is kept only if it contains "st",
                    ' "ct", "ct+", "Fxd" or "NA"; otherwise the second part is used. So "10/ct"
                    ' shows "ct", "Fxd" shows "Fxd" and "abc" shows nothing.
                    Dim spr As String() = dt.Rows(i)("PER_TEXT").ToString().Split("/")

                    If dt.Rows(i)("PER_TEXT").ToString().Split("/").Length = 1 Then
                        If spr(0).ToString().Contains("st") Or spr(0).ToString().Contains("ct") Or spr(0).ToString().Contains("ct+") Or spr(0).ToString().Contains("Fxd") Or spr(0).ToString().Contains("NA") Then
                            selt = spr(0).ToString()

                        Else
                            selt = ""
                        End If
                    Else
                        selt = spr(1).ToString()
                    End If

                    ' RATE may hold several values separated by commas, and only the first is
                    ' shown. For example, "12.50,13.00" shows "12.50", and a null rate shows
                    ' nothing.
                    If Not IsDBNull(dt.Rows(i)("RATE")) Then
                        Dim arrRate() As String
                        arrRate = dt.Rows(i)("RATE").ToString().Split(",")
                        txt = arrRate(0).ToString()

                    Else
                        txt = ""
                    End If


                    ' When the quantity is 0 and the rate is empty or "0.00", the quantity and
                    ' rate boxes are blanked. If the value is also 0, the amount box is blanked as
                    ' well. Any other row shows the rate.
                    If ((dt.Rows(i)("QUANTITY") = 0.0) And (txt = "") And (dt.Rows(i)("VALUE") <> 0.0)) Then
                        CType(e.Row.Cells(1).FindControl("txtQty1"), TextBox).Text = ""

                        CType(e.Row.Cells(2).FindControl("txtRate1"), TextBox).Text = ""


                    ElseIf ((dt.Rows(i)("QUANTITY") = 0.0) And (txt = "0.00") And (dt.Rows(i)("VALUE") <> 0.0)) Then
                        CType(e.Row.Cells(1).FindControl("txtQty1"), TextBox).Text = ""

                        CType(e.Row.Cells(2).FindControl("txtRate1"), TextBox).Text = ""


                    ElseIf ((dt.Rows(i)("QUANTITY") = 0.0) And (txt = "") And (dt.Rows(i)("VALUE") = 0.0)) Then
                        CType(e.Row.Cells(1).FindControl("txtQty1"), TextBox).Text = ""

                        CType(e.Row.Cells(2).FindControl("txtRate1"), TextBox).Text = ""

                        CType(e.Row.Cells(4).FindControl("txtAmt1"), TextBox).Text = ""

                    ElseIf ((dt.Rows(i)("QUANTITY") = 0.0) And (txt = "0.00") And (dt.Rows(i)("VALUE") = 0.0)) Then
                        CType(e.Row.Cells(1).FindControl("txtQty1"), TextBox).Text = ""

                        CType(e.Row.Cells(2).FindControl("txtRate1"), TextBox).Text = ""

                        CType(e.Row.Cells(4).FindControl("txtAmt1"), TextBox).Text = ""
                    Else
                        CType(e.Row.Cells(3).FindControl("txtRate1"), TextBox).Text = txt.ToString

                    End If
                    CType(e.Row.Cells(4).FindControl("txtPer1"), TextBox).Text = selt.ToString


                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reloads the page without a query string, giving a fresh new invoice.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        Response.Redirect("Invoice.aspx")
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click


        ' Reset reloads the open invoice from the database when there is one; otherwise it reloads
        ' a blank page.
        If hidInvoiceId.Value <> "" Then
            Response.Redirect("Invoice.aspx?INVOICE_MST_ID=" & hidInvoiceId.Value)
        Else
            Response.Redirect("Invoice.aspx")
        End If

    End Sub

    ''' <summary>
    ''' Appends a blank line, but only when the last line has a description or an amount, so empty
    ''' lines do not pile up.
    ''' </summary>
    Private Sub btnAddRow_Click(sender As Object, e As EventArgs) Handles btnAddRow.Click

        Dim dt As New DataTable
        dt = Me.ViewState("Invoice")

        If (DirectCast(gvInvoice.Rows(gvInvoice.Rows.Count - 1).FindControl("txtDesc"), TextBox)).Text <> "" Or (DirectCast(gvInvoice.Rows(gvInvoice.Rows.Count - 1).FindControl("txtAmt"), TextBox)).Text <> "" Then
            Dim intOut As Integer
            ' The typed-in values are copied back into the ViewState table first. Rebinding from
            ' the table would otherwise lose edits that exist only in the text boxes.
            For intOut = 0 To gvInvoice.Rows.Count - 1

                dt.Rows(intOut)("INVOICE_DTL_ID") = gvInvoice.DataKeys(intOut).Values("INVOICE_DTL_ID")

                dt.Rows(intOut)("DESCRIPTION") = (DirectCast(gvInvoice.Rows(intOut).FindControl("txtDesc"), TextBox)).Text

                If (DirectCast(gvInvoice.Rows(intOut).FindControl("txtAmt"), TextBox)).Text <> "" Then
                    dt.Rows(intOut)("VALUE") = CDbl((DirectCast(gvInvoice.Rows(intOut).FindControl("txtAmt"), TextBox)).Text)

                Else
                    dt.Rows(intOut)("VALUE") = 0

                End If

            Next

            'Add a new Row object to the collection.
            dr = dt.NewRow()

            'Insert the values in each Column for this Row.
            dr("INVOICE_DTL_ID") = 0
            ' As in fnInsertBlankRow_Tab1, the new row starts with detail id 0, an empty
            ' description and value 0.
            dr("DESCRIPTION") = ""
            dr("VALUE") = 0

            dt.Rows.Add(dr)


            Me.ViewState("Invoice") = dt
            gvInvoice.DataSource = dt
            gvInvoice.DataBind()

            ' Focus moves to the new row's description box so typing can go on straight away.
            Dim txtbx As TextBox = gvInvoice.Rows(gvInvoice.Rows.Count - 1).FindControl("txtDesc")
            txtbx.Focus()

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the line table from the grid, leaving out every row whose "chk" box is checked. It
    ''' acts only when the grid has more than one row.
    ''' </summary>
    Private Sub btnDeleteRow_Click(sender As Object, e As EventArgs) Handles btnDeleteRow.Click

        Dim dt As New DataTable
        dt = Me.ViewState("Invoice")

        If gvInvoice.Rows.Count > 1 Then


            Dim dtnew As New DataTable
            Dim record As Integer

            Dim Invoice_dtl_id As New DataColumn("INVOICE_DTL_ID")
            Invoice_dtl_id.DataType = System.Type.GetType("System.Int32")

            Dim quantity As New DataColumn("QUANTITY")
            quantity.DataType = System.Type.GetType("System.Decimal")

            Dim value As New DataColumn("VALUE")
            value.DataType = System.Type.GetType("System.Decimal")


            'Create the DescriptionD and Amount Columns.
            dtnew.Columns.Add(Invoice_dtl_id)
            dtnew.Columns.Add("DESCRIPTION")
            dtnew.Columns.Add(value)

            For record = 0 To gvInvoice.Rows.Count - 1

                If CType(gvInvoice.Rows(record).FindControl("chk"), CheckBox).Checked = True Then

                Else
                    'Add a new Row object to the collection.
                    Dim dRow As DataRow = dtnew.NewRow()

                    'Insert the values in each Column for this Row.
                    dRow("INVOICE_DTL_ID") = gvInvoice.DataKeys(record).Values("INVOICE_DTL_ID")

                    ' A row whose description is blank keeps DESCRIPTION as DBNull in the rebuilt
                    ' table.
                    If (DirectCast(gvInvoice.Rows(record).FindControl("txtDesc"), TextBox)).Text <> "" Then
                        dRow("DESCRIPTION") = (DirectCast(gvInvoice.Rows(record).FindControl("txtDesc"), TextBox)).Text

                    End If


                    If (DirectCast(gvInvoice.Rows(record).FindControl("txtAmt"), TextBox)).Text <> "" Then
                        dRow("VALUE") = CDbl((DirectCast(gvInvoice.Rows(record).FindControl("txtAmt"), TextBox)).Text)

                    Else
                        dRow("VALUE") = 0

                    End If

                    dtnew.Rows.Add(dRow)
                End If
            Next


            ' If every row was checked, one blank row is put back so the grid and ViewState table
            ' are never left empty.
            If dtnew.Rows.Count = 0 Then
                Dim dRow As DataRow = dtnew.NewRow()

                'Insert the values in each Column for this Row.
                dRow("INVOICE_DTL_ID") = 0
                dRow("DESCRIPTION") = ""
                dRow("VALUE") = 0

                dtnew.Rows.Add(dRow)

            End If
            Me.ViewState("Invoice") = dtnew
            gvInvoice.DataSource = dtnew
            gvInvoice.DataBind()

            ' Focus goes to the first row's checkbox when it is enabled, otherwise back to the
            ' delete-row button.
            If (DirectCast(gvInvoice.Rows(0).FindControl("chk"), CheckBox).Enabled) Then
                Dim chkbx As CheckBox = gvInvoice.Rows(0).FindControl("chk")
                chkbx.Focus()
            Else
                btnDeleteRow.Focus()
            End If

        End If
    End Sub


    Private Sub searchResult_Click(sender As Object, e As System.EventArgs) Handles searchResult.Click
        ' Opens the search page only when the query saved in session begins with this invoice
        ' select; any other saved query, or none, shows "No record found".
        If Session("RESULT_QUERY") <> "" Then
            If (Session("RESULT_QUERY").ToString().Contains("SELECT INV.INVOICE_MST_ID,INV.INVOICE_REF_NO,INV.STUDENT_ID,SM.FIRST_NAME+' '+LAST_NAME AS STUDENT_NAME,INV.AMOUNT,INV.TOTAL_AMOUNT,INV.BALANCE_AMOUNT,CONVERT(VARCHAR,INV.INVOICE_DATE,103) AS INVOICE_DATE,case when CONVERT(VARCHAR,INV.INVOICE_DUE_DATE,103)<>'11/11/1900' then CONVERT(VARCHAR,INV.INVOICE_DUE_DATE,103)end AS INVOICE_DUE_DATE,INV.PAID_FLAG,INV.ENTERED_ON FROM SYTANIX_INVOICE_MST_T INV LEFT OUTER JOIN COM_STUDENT_MST_T SM ON INV.STUDENT_ID = SM.STUDENT_MST_ID ")) Then
                Response.Redirect("Search_Invoice.aspx?query=y")
            Else
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnSuccess('No record found','Invoice.aspx');", True)
            End If
        Else
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnSuccess('No record found','Invoice.aspx');", True)
        End If
    End Sub

    ''' <summary>
    ''' Loads the chosen customer's details and bills into the form inside one SQLHelper
    ''' transaction, then commits. The customer id comes from hfCustId, and the two condition
    ''' builders are passed in empty.
    ''' </summary>
    Private Sub LoadData()

        Dim dtFilter As New DataTable
        Dim strCondition As New StringBuilder
        Dim strCustCondition As New StringBuilder
        Dim dtBillIds As New DataTable
        dtBillIds.Columns.Add("BILLING_MST_ID")
        SQLHelper.BeginTransaction()
        dtFilter = objInvoice.getCustDetails(CInt(hfCustId.Value), strCustCondition, "", 0)

        If Not dtFilter Is Nothing Then
            If dtFilter.Rows.Count > 0 Then
                ' The customer's name and bill currency fill the header, and the customer, party
                ' and currency controls are then locked.
                txtPartyName.Text = dtFilter.Rows(0)("CUSTOMER_NAME").ToString()
                hfPartyId.Value = dtFilter.Rows(0)("CUSTOMER_MST_ID")
                ddlCurrency.SelectedValue = CStr(dtFilter.Rows(0)("BILL_CURRENCY_ID"))
                txtCustomerName.Text = dtFilter.Rows(0)("CUSTOMER_NAME").ToString()


                txtCustomerName.Enabled = False
                ddlCurrency.Enabled = False
                txtPartyName.Enabled = False

                gvBill_Details.DataSource = dtFilter
                gvBill_Details.DataBind()
            End If

        End If

        Dim dtBill As DataTable
        dtBill = New DataTable
        Dim dt As New DataTable
        dt = Me.ViewState("Invoice")
        dtBill = objInvoice.getBillDetails(CInt(hfCustId.Value), strCondition)


        ' Bill rows are merged into the lines already in ViewState. When that table has no rows, a
        ' single blank row is set up instead.
        If dt.Rows.Count > 0 Then

            If Not dtBill Is Nothing Then
                If dtBill.Rows.Count > 0 Then

                    dt.Merge(dtBill)

                    Me.ViewState("Invoice") = dt
                    gvInvoice.DataSource = dt
                    gvInvoice.DataBind()
                End If

            End If
        Else
            gvInvoice.DataSource = Nothing
            fnInsertBlankRow_Tab1()
            gvInvoice.DataBind()
        End If

        Dim dtAllBill As DataTable

        dtAllBill = New DataTable
        ' Invoice id 0 asks for the customer's bill details not tied to any invoice. They are kept
        ' in ViewState for gvInvoice_Details_RowDataBound.
        dtAllBill = objInvoice.getAllBillDetails(CInt(hfCustId.Value), strCondition, 0)
        If Not dtAllBill Is Nothing Then
            If dtAllBill.Rows.Count > 0 Then
                Me.ViewState("InvoiceDetails") = dtAllBill
                gvInvoice_Details.DataSource = dtAllBill
                gvInvoice_Details.DataBind()
            Else
                gvInvoice_Details.DataSource = Nothing
                gvInvoice_Details.DataBind()
            End If
        Else
            gvInvoice_Details.DataSource = Nothing
            gvInvoice_Details.DataBind()
        End If
        SQLHelper.CommitTransaction()
    End Sub

    Private Sub advancesearch_Click(sender As Object, e As System.EventArgs) Handles advancesearch.Click
        Response.Redirect("Search_Utility.aspx?FormID=" & CStr(3930))
    End Sub

    ''' <summary>
    ''' Emails the PDF that btnEMailSend_Click has just rendered. Sender, SMTP host and credentials
    ''' come from app settings, and the recipients and text come from the popup fields.
    ''' </summary>
    Private Sub sendMail()

        Try
            ' The path is the PDF_EXCEL setting plus "Invoice#", the invoice id and ".pdf". This
            ' matches the file name btnEMailSend_Click renders to.
            Dim strpath As String = ConfigurationManager.AppSettings("PDF_EXCEL").ToString & "Invoice#" & CInt(Request("INVOICE_MST_ID")).ToString & ".pdf"

            Dim userName As String
            Dim password As String

            userName = ConfigurationManager.AppSettings("credUserName")
            password = ConfigurationManager.AppSettings("CredPassword")

            Dim oMsg As New MailMessage
            oMsg.From = New MailAddress(ConfigurationManager.AppSettings("EMailFrom"))

            ' Blank To, Cc and Bcc boxes are skipped, so only filled-in addresses are added.
            If Trim(txtEMailTo.Text) <> "" Then
                oMsg.To.Add(txtEMailTo.Text)
            End If
            If Trim(txtEMailCc.Text) <> "" Then
                oMsg.CC.Add(txtEMailCc.Text)
            End If
            If Trim(txtEMailBcc.Text) <> "" Then
                oMsg.Bcc.Add(txtEMailBcc.Text)
            End If
            If Trim(txtSubject.Text) <> "" Then
                oMsg.Subject = txtSubject.Text
            End If

            Dim BodyStrip As String = ""
            ' The body is sent as HTML, so line breaks are turned into "</br>" tags and the footer
            ' is appended straight after the body.
            BodyStrip = txtBody.Text.Replace(vbCrLf, "</br>")

            Dim FooterStrip As String = ""
            FooterStrip = txtfooter.Text.Replace(vbCrLf, "</br>")

            oMsg.IsBodyHtml = True
            oMsg.Body = BodyStrip & FooterStrip

            oMsg.Subject = txtSubject.Text
            oMsg.Attachments.Add(New Attachment(Server.MapPath(strpath)))
            Dim oSmtp As New SmtpClient(ConfigurationManager.AppSettings("smtp"))
            oSmtp.EnableSsl = False
            oSmtp.Port = 25
            oSmtp.UseDefaultCredentials = False
            oSmtp.DeliveryMethod = SmtpDeliveryMethod.Network
            oSmtp.Credentials = New NetworkCredential(userName, password)
            ' Any exception from building or sending the message is caught here and shown as
            ' "EMail Sending Failed", so it does not reach the caller.
            oSmtp.Send(oMsg)
            oMsg.Dispose()

            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBoxOnSuccess('EMail Sent successfully','Invoice.aspx');", True)

        Catch ex As Exception
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBox('EMail Sending Failed');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Ajax-callable: returns the tax table that clsInvoice.Get_Tax gives for the amount and
    ''' location.
    ''' </summary>
    <Ajax.AjaxMethod()>
    Public Function GetTaxAmount(ByVal Amount As Double, ByVal Location As Integer) As DataTable
        Dim dt As New DataTable
        Dim clsInvoice As New clsInvoice

        dt = clsInvoice.Get_Tax(Amount, Location)
        Return dt

    End Function

    ''' <summary>
    ''' Fills the email popup from the customer's email rows and default texts, then shows the popup
    ''' div. If several rows come back, the last one's EMAIL is used.
    ''' </summary>
    Private Sub btnEmailPopup_Click(sender As Object, e As EventArgs) Handles btnEmailPopup.Click
        Dim lngCustId As Long = 0
        Dim dtrEmail As SqlDataReader


        lngCustId = CLng(hfCustId.Value)

        dtrEmail = objInvoice.getCustEMail(lngCustId)

        While dtrEmail.Read()
            txtEMailTo.Text = dtrEmail("EMAIL")
            txtSubject.Text = "SYTANIX INVOICE FOR " & txtCustomerName.Text
            ' The lines are separated with vbCrLf, which sendMail later turns into HTML breaks.
            txtBody.Text = "Dear Customer," & vbCrLf & vbCrLf & "Plese find attached Invoice." & vbCrLf & vbCrLf
            txtfooter.Text = "Regards," & vbCrLf & "Accounting Department"
        End While
        dtrEmail.Close()

        ScriptManager.RegisterStartupScript(Page, Page.GetType, "Div", "document.getElementById('divEMail').style.display = '';", True)
    End Sub

    ''' <summary>
    ''' Ajax-callable: returns the invoice history rows and writes the total row count into the
    ''' first row's "cnt" column so the client can read it.
    ''' </summary>
    <Ajax.AjaxMethod()>
    Public Function GetHistory(ByVal locationId As Integer, ByVal invoice_mst_id As Integer) As DataTable

        Dim dt As DataTable = New DataTable

        dt = clsInvoice.GetInvoiceHistory(locationId, invoice_mst_id)

        If dt IsNot Nothing Then
            If dt.Rows.Count > 0 Then
                dt.Rows(0)("cnt") = dt.Rows.Count
            End If
        End If

        Return dt
    End Function

    ''' <summary>
    ''' Puts the page into new-invoice mode: delete, print and email are disabled, the customer
    ''' radio is checked and the line table is reset to one blank row.
    ''' </summary>
    Private Sub InvoiceLoad()
        btnDelete.Enabled = False
        btnPrint.Enabled = False
        btnEmailPopup.Enabled = False
        rdoCustomer.Checked = True
        fnInsertBlankRow_Tab1()
        Dim dt As New DataTable
        dt = Me.ViewState("Invoice")

        Dim dtComment As New DataTable
        dtComment = objInvoice.getDefault_InvoiceComment(CInt(Session("LocationId")))

    End Sub

    ''' <summary>
    ''' Renders the invoice report to a PDF in the PDF_EXCEL folder, emails it, then deletes every
    ''' "Invoice#&lt;id&gt;.*" file there. The delete runs both on success and on failure.
    ''' </summary>
    Private Sub btnEMailSend_Click(sender As Object, e As System.EventArgs) Handles btnEMailSend.Click
        Dim exportpath As String = Server.MapPath(ConfigurationManager.AppSettings("PDF_EXCEL").ToString)
        Dim fileName As String = exportpath & "Invoice#" & CInt(Request("INVOICE_MST_ID")).ToString & ".pdf"
        Dim destinationInfo As New FileInfo(fileName)

        Try
            Dim r As DataDynamics.Reports.ReportRuntime = PrintReport(CInt(Request("INVOICE_MST_ID")), "rptInvoice.rdlx")
            Dim p As System.Collections.Specialized.NameValueCollection = New System.Collections.Specialized.NameValueCollection
            p.Add("hideToolbar", "True")
            p.Add("hideMenubar", "True")
            p.Add("hideWindowUI", "True")
            Dim extension As New PdfRenderingExtension
            ' The provider gets the target folder and the base name without extension; the PDF
            ' renderer adds the extension when it writes the file.
            Dim outputProvider As DataDynamics.Reports.Rendering.IO.FileStreamProvider = New DataDynamics.Reports.Rendering.IO.FileStreamProvider(destinationInfo.Directory, Path.GetFileNameWithoutExtension(destinationInfo.Name))
            r.Render(extension, outputProvider, p)
            ' sendMail handles its own exceptions, so this catch block is reached by failures in
            ' rendering or in deleting the files.
            sendMail()
            Dim files As String() = Directory.GetFiles(exportpath, "Invoice#" & CInt(Request("INVOICE_MST_ID")).ToString & ".*")
            For Each strFile As String In files
                File.Delete(strFile)
            Next
        Catch ex As Exception
            Dim files As String() = Directory.GetFiles(exportpath, "Invoice#" & CInt(Request("INVOICE_MST_ID")).ToString & ".*")
            For Each strFile As String In files
                File.Delete(strFile)
            Next
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType, "Msg", "ShowMsgBox('EMail Sending Failed');", True)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the named report definition from the Reports folder. It points the first data source
    ''' at the sytanixCN connection string and passes the invoice id as the first query parameter.
    ''' </summary>
    Private Function PrintReport(ByVal invoice_id As Integer, ByVal reportName As String) As DataDynamics.Reports.ReportRuntime

        Dim strpath As String = ConfigurationManager.AppSettings("Reports").ToString
        Dim FullPathAndFileName As String = ""

        Dim strconnCN As String = ConfigurationManager.AppSettings("sytanixCN").ToString
        FullPathAndFileName = Server.MapPath(strpath & reportName)
        Dim fileInfo As New Global.System.IO.FileInfo(FullPathAndFileName)
        Dim rptdef As New Global.DataDynamics.Reports.ReportDefinition(fileInfo)
        rptdef.Report.DataSources(0).ConnectionProperties.ConnectString = ConfigurationManager.AppSettings("sytanixCN").ToString
        rptdef.Report.DataSets(0).Query.QueryParameters(0).Value = CStr(invoice_id)
        ' A landscape definition is kept as landscape; any other orientation is set to portrait.
        If rptdef.Report.PaperOrientation = Global.DataDynamics.Reports.ReportObjectModel.PaperOrientation.Landscape Then
            rptdef.Report.PaperOrientation = Global.DataDynamics.Reports.ReportObjectModel.PaperOrientation.Landscape
        Else
            rptdef.Report.PaperOrientation = Global.DataDynamics.Reports.ReportObjectModel.PaperOrientation.Portrait
        End If
        Dim rptrun As New Global.DataDynamics.Reports.ReportRuntime(rptdef)
        Return rptrun
    End Function

    ''' <summary>
    ''' Joins every bill row's REPORT_NUMBER into a quoted, comma-separated list, for example
    ''' "'R1','R2'". It stores the list in session and opens the return page; nothing happens when
    ''' there are no rows.
    ''' </summary>
    Private Sub btnOut_Click(sender As Object, e As EventArgs) Handles btnOut.Click

        Dim strRepNo As New StringBuilder

        If gvInvoice_Details.Rows.Count > 0 Then
            Dim intOut As Integer
            For intOut = 0 To gvInvoice_Details.Rows.Count - 1

                If strRepNo.ToString() = "" Then
                    strRepNo.Append("'" + gvInvoice_Details.DataKeys(intOut).Values("REPORT_NUMBER") + "'")
                Else
                    strRepNo.Append(",")
                    strRepNo.Append("'" + gvInvoice_Details.DataKeys(intOut).Values("REPORT_NUMBER") + "'")
                End If

            Next

            Session("ReturnNos") = ""
            Session("ReturnNos") = strRepNo.ToString()
            Response.Redirect("Return.aspx?RET=Y")

        End If
    End Sub
    ''' <summary>
    ''' Refills the course list for the chosen student and school. The list stays empty unless a
    ''' customer is set and an entry after index 0 of the school list is chosen.
    ''' </summary>
    Private Sub btnCourse_Click(sender As Object, e As System.EventArgs) Handles btnCourse.Click

        Dim dtCrs As New DataTable
        Dim strpath As String = ""
        ddl_course.Items.Clear()

        If hfCustId.Value <> "0" And ddl_Sch.SelectedIndex > 0 Then
            'fill the course details based on the standard fee schedule
            dtCrs = objInvoice.get_Course_Inv(CInt(hfCustId.Value), CInt(ddl_Sch.SelectedValue), 0)
            If Not dtCrs Is Nothing Then
                If dtCrs.Rows.Count > 0 Then
                    ModComm.fncFillDropDownListWithDt(ddl_course, dtCrs, "COURSE_NAME1", "STUDENT_COURSE_ID", "")
                End If
            End If
        End If
        ddl_course.Focus()
    End Sub

    ''' <summary>
    ''' Fills fixed grid rows from the chosen course: row 0 gets the course name and amount, row 1
    ''' the diploma, row 2 the course date, and the discount goes in row 2 or row 3. Missing rows
    ''' are added through btnAddRow_Click, which only appends after a non-empty last row. The
    ''' handler then recomputes the totals.
    ''' </summary>
    Private Sub ddl_course_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddl_course.SelectedIndexChanged
        Dim dt As New DataTable

        If ddl_Sch.SelectedIndex > 0 And ddl_course.SelectedIndex > 0 Then
            dt = objInvoice.get_Course_Inv(CInt(hfCustId.Value), CInt(ddl_Sch.SelectedValue), CInt(ddl_course.SelectedValue))
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    If Not IsDBNull(dt.Rows(0).Item("CURRENCY_S")) Then
                        ddlCurrency.SelectedValue = dt.Rows(0).Item("CURRENCY_S").ToString()
                    End If

                    If Not IsDBNull(dt.Rows(0).Item("COURSE_NAME")) Then
                        CType(gvInvoice.Rows(0).FindControl("txtDesc"), TextBox).Text = "Course Name - " & dt.Rows(0).Item("COURSE_NAME").ToString()
                    End If

                    If Not IsDBNull(dt.Rows(0).Item("Diploma")) Then
                        If gvInvoice.Rows.Count < 2 Then
                            btnAddRow_Click(Nothing, Nothing)
                        End If
                        CType(gvInvoice.Rows(1).FindControl("txtDesc"), TextBox).Text = "Diploma/Certificate - " & dt.Rows(0).Item("Diploma").ToString()
                    End If

                    If Not IsDBNull(dt.Rows(0).Item("START_DATE")) Then
                        If gvInvoice.Rows.Count < 3 Then
                            btnAddRow_Click(Nothing, Nothing)
                        End If
                        CType(gvInvoice.Rows(2).FindControl("txtDesc"), TextBox).Text = "Course Date " & dt.Rows(0).Item("START_DATE").ToString()
                    End If

                    ' With a discount, a grid of fewer than 3 rows gets a new row and the discount
                    ' goes into row 2. A grid of exactly 3 rows gets a new row and the discount
                    ' goes into row 3. A grid of 4 or more rows is left unchanged.
                    If Not IsDBNull(dt.Rows(0).Item("DISCOUNT")) Then
                        If gvInvoice.Rows.Count < 3 Then
                            btnAddRow_Click(Nothing, Nothing)
                            CType(gvInvoice.Rows(2).FindControl("txtDesc"), TextBox).Text = dt.Rows(0).Item("DISCOUNT").ToString()
                            CType(gvInvoice.Rows(2).FindControl("txtAmt"), TextBox).Text = dt.Rows(0).Item("DISCOUNT_VALUE").ToString()
                        Else
                            If gvInvoice.Rows.Count < 4 Then
                                btnAddRow_Click(Nothing, Nothing)
                                CType(gvInvoice.Rows(3).FindControl("txtDesc"), TextBox).Text = dt.Rows(0).Item("DISCOUNT").ToString()
                                CType(gvInvoice.Rows(3).FindControl("txtAmt"), TextBox).Text = dt.Rows(0).Item("DISCOUNT_VALUE").ToString()
                            End If
                        End If
                    Else
                        ' Without a discount, row 3's description and amount are cleared, then
                        ' btnDeleteRow_Click rebuilds the grid from the text boxes and drops any
                        ' checked rows.
                        If gvInvoice.Rows.Count >= 4 Then
                            CType(gvInvoice.Rows(3).FindControl("txtDesc"), TextBox).Text = ""
                            CType(gvInvoice.Rows(3).FindControl("txtAmt"), TextBox).Text = ""
                            btnDeleteRow_Click(Nothing, Nothing)
                        Else
                            If gvInvoice.Rows.Count >= 4 Then
                                CType(gvInvoice.Rows(3).FindControl("txtDesc"), TextBox).Text = ""
                                CType(gvInvoice.Rows(3).FindControl("txtAmt"), TextBox).Text = ""
                                btnDeleteRow_Click(Nothing, Nothing)
                            End If
                        End If
                    End If
                    If Not IsDBNull(dt.Rows(0).Item("AMOUNT")) Then
                        CType(gvInvoice.Rows(0).FindControl("txtAmt"), TextBox).Text = dt.Rows(0).Item("AMOUNT").ToString()
                    End If
                    If Not IsDBNull(dt.Rows(0).Item("VAT_value")) Then
                        txtTax.Text = dt.Rows(0).Item("VAT_value").ToString()
                    End If

                    ' The line total is the sum of every non-blank amount box, and the total
                    ' amount adds VAT_value. For example, amounts 1000 and -100 give 900, and VAT
                    ' 45 gives 945.
                    Dim dblValues As Double = 0
                    Dim loopnew As Integer
                    For loopnew = 0 To gvInvoice.Rows.Count - 1
                        If (DirectCast(gvInvoice.Rows(loopnew).FindControl("txtAmt"), TextBox)).Text <> "" Then
                            dblValues = dblValues + CDbl((DirectCast(gvInvoice.Rows(loopnew).FindControl("txtAmt"), TextBox)).Text)
                        End If
                    Next
                    txtTotal.Text = dblValues
                    txtTotalAmount.Text = dblValues + CDbl(dt.Rows(0).Item("VAT_value"))
                    If Not IsDBNull(dt.Rows(0).Item("STUDENT_COURSE_ID")) Then
                        hid_stu_course.Value = dt.Rows(0).Item("STUDENT_COURSE_ID").ToString()
                    End If
                    ' The paid amount kept here is what btnSubmit_Click subtracts to get the
                    ' balance.
                    If Not IsDBNull(dt.Rows(0).Item("Paid_Amt")) Then
                        hidPaidAmt.Value = dt.Rows(0).Item("Paid_Amt").ToString()
                    End If
                End If
            End If

        End If
        txtInvoiceDate.Focus()
        ' The client-side handlers are attached again after this postback.
        ScriptManager.RegisterStartupScript(Page, Page.GetType, "tab", "addEventToControls();", True)
    End Sub

End Class
