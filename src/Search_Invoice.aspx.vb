Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class Search_Invoice
    Inherits System.Web.UI.Page
    Dim objInvoice As clsInvoice
    Dim objMaster As clsMaster
    '''<Summary>
    ''' Handles the Page Load event of the Page.
    '''</Summary>
    '''<Remarks>
    ''' Restores the result of the stored search query when the page is opened with a query parameter.
    ''' Set focus to default field when the user browse the page first time.
    '''</Remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        fnInitialize()
        If Not Page.IsPostBack Then
            ViewState("Sort_expre") = ""
            ViewState("sortOrder") = ""

            If Request("query") <> "" Then
                If (Session("RESULT_QUERY") <> "") Then

                    If Session("RESULT_QUERY").ToString().Contains("SELECT INV.INVOICE_MST_ID,INV.INVOICE_REF_NO,INV.STUDENT_ID,SM.FIRST_NAME+' '+LAST_NAME AS STUDENT_NAME,INV.AMOUNT,INV.TOTAL_AMOUNT,INV.BALANCE_AMOUNT,CONVERT(VARCHAR,INV.INVOICE_DATE,103) AS INVOICE_DATE,case when CONVERT(VARCHAR,INV.INVOICE_DUE_DATE,103)<>'11/11/1900' then CONVERT(VARCHAR,INV.INVOICE_DUE_DATE,103)end AS INVOICE_DUE_DATE,INV.PAID_FLAG,INV.ENTERED_ON FROM SYTANIX_INVOICE_MST_T INV LEFT OUTER JOIN COM_STUDENT_MST_T SM ON INV.STUDENT_ID = SM.STUDENT_MST_ID") Then
                        Dim dt As DataTable = New DataTable()
                        Dim s As String = Session("RESULT_QUERY").ToString()
                        Dim sarray() As String = s.Split("~"c)
                        dt = Execute_qyery(sarray(0))
                        Session("RESULT_QUERY") = s
                        If dt.Rows.Count > 0 Then
                            ViewState("Invoice") = dt
                            gvInvoice.DataSource = dt
                            gvInvoice.DataBind()
                        Else
                            gvInvoice.DataSource = Nothing
                            gvInvoice.DataBind()
                        End If

                    End If

                End If

            End If


            Me.Page.Form.DefaultFocus = txtInvoiceNo.ClientID
        End If
    End Sub

    Private Sub fnInitialize()
        objInvoice = New clsInvoice
        objMaster = New clsMaster

    End Sub
#Region "Searching"
    '''<Summary>
    ''' Handles the Click event of the btnSearch.
    '''</Summary>
    '''<Remarks>
    ''' Variables are initialized and declared.
    ''' Dataset is returned from the getInvoice  function and assigned to the gridview(gvInvoice).
    ''' If gvInvoice is empty gvInvoice is displayed as empty.
    '''</Remarks>
    Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        Dim dsSearch As DataTable = New DataTable
        Dim cFrom As String
        Dim Cto As String
        Dim school As String
        If txtFrom.Text = "" Then
            cFrom = "11/11/1900"
        Else
            cFrom = txtFrom.Text
        End If
        If txtTo.Text = "" Then
            Cto = "11/11/1900"
        Else
            Cto = txtTo.Text
        End If
        If Not Session("UserRoleId").ToString().Contains(CStr(ModComm.UserRole.Superuser)) Then
            school = Replace(CStr(Session("SCHOOL")), "_", ",")
        Else
            school = "0"
        End If

        dsSearch = objInvoice.getInvoice(school, txtInvoiceNo.Text, Getdate(cFrom), Getdate(Cto), CInt(hfCustId.Value), CInt(hfStud_Id.Value), 0)

        Session("RESULT_QUERY") = get_query()
        ViewState("Invoice") = dsSearch
        If dsSearch Is Nothing Then
            gvInvoice.DataSource = Nothing
            gvInvoice.DataBind()
        Else
            If dsSearch.Rows.Count > 0 Then

                gvInvoice.DataSource = dsSearch
                gvInvoice.DataBind()

            Else
                gvInvoice.DataSource = Nothing
                gvInvoice.DataBind()

            End If
        End If
    End Sub
    Public Function get_query() As String
        Dim str_query As String = "SELECT INV.INVOICE_MST_ID,INV.INVOICE_REF_NO,INV.STUDENT_ID,SM.FIRST_NAME+' '+LAST_NAME AS STUDENT_NAME,INV.AMOUNT,INV.TOTAL_AMOUNT,INV.BALANCE_AMOUNT,CONVERT(VARCHAR,INV.INVOICE_DATE,103) AS INVOICE_DATE,case when CONVERT(VARCHAR,INV.INVOICE_DUE_DATE,103)<>'11/11/1900' then CONVERT(VARCHAR,INV.INVOICE_DUE_DATE,103)end AS INVOICE_DUE_DATE,INV.PAID_FLAG,INV.ENTERED_ON FROM SYTANIX_INVOICE_MST_T INV LEFT OUTER JOIN COM_STUDENT_MST_T SM ON INV.STUDENT_ID = SM.STUDENT_MST_ID where 1=1 "
        Dim school As String
        If Not Session("UserRoleId").ToString().Contains(CStr(ModComm.UserRole.Superuser)) Then
            school = Replace(CStr(Session("SCHOOL")), "_", ",")
            str_query += " AND INV.SCHOOL_MST_ID in ( " + school.ToString() + ")"
        Else
        End If
        If txtInvoiceNo.Text <> "" Then
            str_query += " AND INV.INVOICE_REF_NO=+ CONVERT(varchar,'" + Replace(txtInvoiceNo.Text, "'", "''") + "')"
        End If
        If txtFrom.Text <> "" Then
            str_query += " AND convert(DATE,Inv.INVOICE_DATE,103) >= + CONVERT(DATE,'" + Replace(txtFrom.Text, "'", "''") + "',103)"
        End If
        If txtTo.Text <> "" Then
            str_query += " AND convert(DATE,Inv.INVOICE_DATE,103) <= + CONVERT(DATE,'" + Replace(txtTo.Text, "'", "''") + "',103)"
        End If
        If hfCustId.Value <> "0" Then
            str_query += " AND INV.STUDENT_ID ='" & Replace(hfCustId.Value.ToString(), "'", "''") & "'"
        End If

        str_query += " ORDER BY INV.ENTERED_ON Desc"
        Return str_query

    End Function
#End Region
#Region "New Button"
    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Response.Redirect("Invoice.aspx")
    End Sub
#End Region
#Region "Undo button"
    '''<Summary>
    ''' Handles the Click event of the btnUndo.
    '''</Summary>
    '''<Remarks>
    ''' The user page is redirected to the Search_Invoice.aspx page.
    '''</Remarks>
    Private Sub btnUndo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUndo.Click
        Response.Redirect("Search_Invoice.aspx")
    End Sub
#End Region
#Region "Advance Search"
    '''<Summary>
    ''' Handles the Click event of the advancesearch.
    '''</Summary>
    '''<Remarks>
    ''' The user page is redirected to the advanced search page.
    '''</Remarks>
    Private Sub advancesearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles advancesearch.Click
        Response.Redirect("Search_Utility.aspx?FormID=" & 3930)
    End Sub
#End Region
#Region "Gridview Invoice Page Index Changing"
    '''<Summary>
    ''' Handles the PageIndexChanging event of the gvInvoice control.
    '''</Summary>
    '''<Remarks>
    ''' gvInvoice's PageIndex is set of the new page to navigate to.
    ''' Access the dtInv datatable from ViewState and bind gvInvoice with dtInv datatable.
    ''' PageIndex of gvInvoice is binded with e.NewPageIndex value.
    '''</Remarks>
    Private Sub gvInvoice_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gvInvoice.PageIndexChanging
        gvInvoice.PageIndex = e.NewPageIndex

        Dim dtInv As DataTable = New DataTable
        dtInv = ViewState("Invoice")
        If Not dtInv Is Nothing AndAlso CStr(ViewState("Sort_expre")) <> "" Then
            dtInv.DefaultView.Sort = String.Format("{0} {1}", CStr(ViewState("Sort_expre")), CStr(ViewState("sortOrder")))
        End If
        gvInvoice.DataSource = dtInv
        gvInvoice.DataBind()
        gvInvoice.PageIndex = e.NewPageIndex

    End Sub
#End Region
#Region "Gridview Invoice Row Data Bound"
    '''<Summary>
    ''' Handles the RowDataBound event of the gvInvoice control.
    '''</Summary>
    '''<Remarks>
    ''' Access the dtInv datatable from ViewState and checks whether it is nothing.
    ''' dtInv datatable row count is obtained.
    ''' If the row type is "datarow" and the bound row's "PAID_FLAG" value is "Y", checked property of the find control chkPaid is assigned "True" value.
    ''' Else checked property of the find control chkPaid is assigned "False" value. 
    '''</Remarks>
    Private Sub gvInvoice_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvInvoice.RowDataBound
        Dim dtInv As DataTable = New DataTable

        dtInv = ViewState("Invoice")

        If Not dtInv Is Nothing Then
            If dtInv.Rows.Count > 0 Then
                If e.Row.RowType = DataControlRowType.DataRow Then
                    If CType(e.Row.DataItem, DataRowView)("PAID_FLAG") = "Y" Then
                        CType(e.Row.FindControl("chkPaid"), CheckBox).Checked = True
                    Else
                        CType(e.Row.FindControl("chkPaid"), CheckBox).Checked = False
                    End If
                End If
            End If
        End If
    End Sub
#End Region

    Dim dvInvoice As DataView
#Region "Sorting"

#Region "sortOrder"
    'Read and Write property to store the sortOrder in the ViewState
    Public Property sortOrder() As String
        Get
            If CStr(ViewState("sortOrder").ToString()) = "desc" Then
                ViewState("sortOrder") = "asc"
            Else
                ViewState("sortOrder") = "desc"
            End If

            Return CStr(ViewState("sortOrder").ToString())
        End Get
        Set(ByVal Value As String)
            ViewState("sortOrder") = Value
        End Set

    End Property
#End Region
    Public Sub LoadSearch(ByVal sortExp As String, ByVal sortDir As String)
        If Not IsNothing(ViewState("Invoice")) Then
            dvInvoice = New DataView(DirectCast(ViewState("Invoice"), DataTable))
            If sortExp <> String.Empty Then
                dvInvoice.Sort = String.Format("{0} {1}", sortExp, sortDir)
            End If
            gvInvoice.DataSource = dvInvoice
            gvInvoice.DataBind()
            Session("pageInd") = 0
        Else
            gvInvoice.DataSource = Nothing
            gvInvoice.DataBind()
        End If
    End Sub
    Private Sub gvInvoice_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles gvInvoice.Sorting
        ViewState("Sort_expre") = e.SortExpression.ToString()
        LoadSearch(e.SortExpression, sortOrder)
        Session("sortExp") = ViewState("Sort_expre")
        Session("sortOrd") = ViewState("sortOrder")
    End Sub
#End Region

End Class
