' Wraps database access for invoices. Most members call one stored procedure through SQLHelper
' with named SqlParameters and return the resulting DataTable, or Nothing if any exception occurs.
' InsertInvoice, UpdateInvoice and Delete work differently: each creates its own
' DataClasses1DataContext, opens a transaction, and makes one master call plus one call per detail
' line inside it. They commit only when every call returns a positive value; otherwise they roll
' back and return the failing value. Detail lines arrive as a 1-based Collection of strInvoiceDtl
' items, and no state is kept between calls.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System
Imports System.Text

Public Class clsInvoice

    ''' <summary>
    ''' Master values for the three write methods, with dates held as strings and passed through
    ''' unchanged. Insert reads every field except INVOICE_MST_ID, INVOICE_REF_NO, ADVANCE_AMOUNT
    ''' and ROW_STATUS. Update reads only the id, school, due date, AMOUNT, TAX, TOTAL_AMOUNT,
    ''' BALANCE_AMOUNT, MODIFIED_BY, MACHINE_NAME and RECORD_MODIFIED_COUNT. Delete reads only
    ''' INVOICE_MST_ID.
    ''' </summary>
    Public Structure strInvoice
        Dim INVOICE_MST_ID As Integer
        Dim SCHOOL_MST_ID As Integer
        Dim INVOICE_REF_NO As String
        Dim INVOICE_DATE As String
        Dim INVOICE_DUE_DATE As String
        Dim STUDENT_ID As Integer
        Dim STU_COURSE_ID As Integer
        Dim CURRENCY_ID As Integer
        Dim INVOICE_TYPE As Integer
        Dim AMOUNT As Double
        Dim TAX As Double
        Dim TOTAL_AMOUNT As Double
        Dim ADVANCE_AMOUNT As Double
        Dim PAID_FLAG As String
        Dim BALANCE_AMOUNT As Double
        Dim ENTERED_BY As String
        Dim MODIFIED_BY As String
        Dim MACHINE_NAME As String
        Dim RECORD_MODIFIED_COUNT As Integer
        Dim ROW_STATUS As String
    End Structure
    ''' <summary>
    ''' One detail line. The write methods read only INVOICE_DTL_ID, DESCRIPTION, VALUE and
    ''' ENTERED_BY from it.
    ''' </summary>
    Public Structure strInvoiceDtl
        ''' <summary>
        ''' Zero marks a new line: UpdateInvoice inserts such a line instead of updating it, and
        ''' Delete passes the 0 on unchanged.
        ''' </summary>
        Dim INVOICE_DTL_ID As Integer
        Dim LOCATION_MST_ID As Integer
        Dim INVOICE_MST_ID As Integer
        Dim BILLING_MST_ID As Integer
        Dim DESCRIPTION As String
        Dim QUANTITY As Double
        Dim RATE As Double
        Dim PER_TEXT As String
        Dim VALUE As Double
        Dim ENTERED_BY As String
    End Structure

    ''' <summary>
    ''' Like most readers below, swallows any exception and returns Nothing, so callers must test
    ''' for Nothing before binding or indexing the table.
    ''' </summary>
    Public Function getCurrency() As DataTable

        Try

            getCurrency = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "STP_FETCH_CURRENCY")

        Catch ex As Exception
            getCurrency = Nothing
        End Try

    End Function
    Public Function getPurpose() As DataTable

        Try

            getPurpose = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_INVOICE_PURPOSE_SP")

        Catch ex As Exception
            getPurpose = Nothing
        End Try

    End Function
    Public Function getCompany() As DataTable

        Try

            getCompany = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_INVOICE_GET_COMPANY_SP")

        Catch ex As Exception
            getCompany = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Has no Try block, so a failure reaches the caller as an exception, and it returns a data
    ''' reader rather than a table.
    ''' </summary>
    Public Function Get_country() As SqlDataReader
        Get_country = SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_COUNTRY_MST_GET_SP")
    End Function

    Public Function getDefault_InvoiceComment(ByVal loc_id As Integer) As DataTable

        ' VB array bounds are inclusive, so (0) gives one slot; every method here sizes its array
        ' one less than its parameter count.
        Dim arParams(0) As IDbDataParameter
        Try
            arParams(0) = New SqlParameter("@Location_Id", loc_id)


            getDefault_InvoiceComment = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_INVOICE_DEFAULT_COMMENT_SP", arParams)

        Catch ex As Exception
            getDefault_InvoiceComment = Nothing
        End Try

    End Function
    Public Function get_Course_Inv(ByVal stu_id As Integer, ByVal sch_id As Integer, ByVal course_id As Integer) As DataTable

        Dim arParams(2) As IDbDataParameter
        Try
            arParams(0) = New SqlParameter("@SCHOOL_ID", sch_id)
            arParams(1) = New SqlParameter("@STUDENT_ID", stu_id)
            arParams(2) = New SqlParameter("@COURSE_ID", course_id)

            get_Course_Inv = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_INV_COURSE_GET_SP", arParams)

        Catch ex As Exception
            get_Course_Inv = Nothing
        End Try

    End Function
    Public Function get_Cust_Details(ByVal cust_id As Integer, ByVal loc_id As Integer) As DataTable
        Dim arParams(1) As IDbDataParameter
        Try

            arParams(0) = New SqlParameter("@Cust_Id", cust_id)
            arParams(1) = New SqlParameter("@Location_Id", loc_id)


            get_Cust_Details = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_INVOICE_GET_CUST_MST_DTL_SP", arParams)

        Catch ex As Exception
            get_Cust_Details = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the new master id on success. On failure it returns the non-positive value from a
    ''' stored procedure, or -1 on any exception.
    ''' </summary>
    Public Function InsertInvoice(ByVal mstStruc As strInvoice, ByVal colInvoice As Collection, ByVal colBill_Ids As Collection) As Integer

        Dim intReturn As Integer
        Dim intInvoiceDtlId As Integer
        Dim objDTL As New strInvoiceDtl
        Dim objDTLInst As New strInvoiceDtl
        Dim intNo As Integer

        Dim objDB As New DataClasses1DataContext
        Dim oTrans As Data.Common.DbTransaction = Nothing

        Try
            ' Opens the connection only if it is closed, since BeginTransaction needs an open
            ' connection.
            If objDB.Connection.State = Data.ConnectionState.Closed Then
                objDB.Connection.Open()

            End If

            oTrans = objDB.Connection.BeginTransaction
            ' Attaching the transaction to the context makes the stored procedure calls below run
            ' inside it, so a rollback also undoes the master row.
            objDB.Transaction = oTrans

            ' The master insert's return value is used as the new invoice id, and every detail
            ' line is linked to it.
            intReturn = objDB.SYTANIX_INVOICE_MST_INS_SP(mstStruc.SCHOOL_MST_ID, mstStruc.INVOICE_DATE, mstStruc.INVOICE_DUE_DATE, mstStruc.STUDENT_ID, mstStruc.STU_COURSE_ID, mstStruc.CURRENCY_ID, mstStruc.AMOUNT, mstStruc.TAX, mstStruc.TOTAL_AMOUNT, mstStruc.PAID_FLAG, mstStruc.BALANCE_AMOUNT, mstStruc.ENTERED_BY, mstStruc.MODIFIED_BY, mstStruc.MACHINE_NAME, mstStruc.RECORD_MODIFIED_COUNT, mstStruc.INVOICE_TYPE, 0)

            ' Only a positive master result counts as success.
            If intReturn > 0 Then

                ' Collection indexes start at 1. Each item is converted back to strInvoiceDtl on
                ' assignment, and an item of another type throws and lands in the Catch.
                For intNo = 1 To colInvoice.Count Step 1
                    objDTLInst = colInvoice.Item(intNo)
                    intInvoiceDtlId = objDB.SYTANIX_INVOICE_DTL_INS_SP(intReturn, objDTLInst.DESCRIPTION, objDTLInst.VALUE, objDTLInst.ENTERED_BY, 0)
                    ' Stops at the first failed line, so that line's non-positive result decides
                    ' the outcome below.
                    If intInvoiceDtlId <= 0 Then Exit For
                Next

                ' An empty colInvoice leaves intInvoiceDtlId at its default 0, so an invoice with
                ' no lines is rolled back and 0 is returned. Example: three lines returning 5, 6
                ' and 0 stop at the third, everything including the master rolls back, and 0 is
                ' returned.
                If intInvoiceDtlId > 0 Then
                    If intInvoiceDtlId > 0 Then

                        oTrans.Commit()
                        InsertInvoice = intReturn

                    Else

                        oTrans.Commit()
                        InsertInvoice = intInvoiceDtlId

                    End If
                Else
                    oTrans.Rollback()
                    InsertInvoice = intInvoiceDtlId
                End If
            ElseIf intReturn <= 0 Then

                ' The master insert failed, so nothing else was written; the rollback ends the
                ' transaction and the failing value is passed back.
                oTrans.Rollback()
                InsertInvoice = intReturn

            End If

        Catch ex As Exception
            ' Any exception returns -1, including a failed Open before a transaction exists. The
            ' Nothing check avoids rolling back a transaction that was never started.
            intReturn = -1
            InsertInvoice = intReturn
            If oTrans IsNot Nothing Then oTrans.Rollback()
        Finally
            ' Runs on every exit path, after Commit or Rollback, so the context's connection is
            ' closed and the context is disposed.
            objDB.Connection.Close()
            objDB.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Follows the same transaction pattern as InsertInvoice, but on success returns the master
    ''' update's result instead of a new id.
    ''' </summary>
    Public Function UpdateInvoice(ByVal mstStruc As strInvoice, ByVal colInvoice As Collection) As Integer

        Dim intReturn As Integer
        Dim intInvoiceDtlId As Integer
        Dim objDTL As New strInvoiceDtl
        Dim objDTLInst As New strInvoiceDtl
        Dim intNo As Integer

        Dim objDB As New DataClasses1DataContext
        Dim oTrans As Data.Common.DbTransaction = Nothing

        Try
            If objDB.Connection.State = Data.ConnectionState.Closed Then
                objDB.Connection.Open()

            End If

            oTrans = objDB.Connection.BeginTransaction
            objDB.Transaction = oTrans

            ' The master row is identified by INVOICE_MST_ID. RECORD_MODIFIED_COUNT is passed to
            ' the procedure along with the new amounts.
            intReturn = objDB.SYTANIX_INVOICE_MST_UPD_SP(mstStruc.INVOICE_MST_ID, mstStruc.SCHOOL_MST_ID, mstStruc.INVOICE_DUE_DATE, mstStruc.AMOUNT, mstStruc.TAX, mstStruc.TOTAL_AMOUNT, mstStruc.BALANCE_AMOUNT, mstStruc.MODIFIED_BY, mstStruc.MACHINE_NAME, mstStruc.RECORD_MODIFIED_COUNT, 0)
            If intReturn > 0 Then
                For intNo = 1 To colInvoice.Count Step 1

                    ' Same 1-based loop and conversion as in InsertInvoice; a wrong item type ends
                    ' in the Catch with -1.
                    objDTLInst = colInvoice.Item(intNo)

                    ' A line with id 0 is inserted under mstStruc.INVOICE_MST_ID, and any other id
                    ' updates that line. Lines not present in colInvoice are neither updated nor
                    ' deleted here.
                    If objDTLInst.INVOICE_DTL_ID = 0 Then
                        intInvoiceDtlId = objDB.SYTANIX_INVOICE_DTL_INS_SP(mstStruc.INVOICE_MST_ID, objDTLInst.DESCRIPTION, objDTLInst.VALUE, objDTLInst.ENTERED_BY, 0)
                    Else
                        intInvoiceDtlId = objDB.SYTANIX_INVOICE_DTL_UPD_SP(objDTLInst.INVOICE_DTL_ID, objDTLInst.DESCRIPTION, objDTLInst.VALUE, 0)
                    End If
                    If intInvoiceDtlId <= 0 Then Exit For

                Next

                ' As in InsertInvoice, an empty colInvoice leaves 0 here, so the master update is
                ' rolled back too and 0 is returned.
                If intInvoiceDtlId > 0 Then
                    oTrans.Commit()
                    UpdateInvoice = intReturn
                Else
                    oTrans.Rollback()
                    UpdateInvoice = intInvoiceDtlId
                End If

            ElseIf intReturn <= 0 Then

                oTrans.Rollback()
                UpdateInvoice = intReturn

            End If

        Catch ex As Exception
            intReturn = -1
            UpdateInvoice = intReturn
            If oTrans IsNot Nothing Then oTrans.Rollback()
        Finally
            objDB.Connection.Close()
            objDB.Dispose()
        End Try

    End Function

    Public Function getBillDetails(Optional ByVal cust_id As Integer = 0, Optional ByVal bill_id As StringBuilder = Nothing) As DataTable

        Dim arParams(1) As IDbDataParameter

        Try
            arParams(0) = New SqlParameter("@Cust_Id", cust_id)

            If bill_id Is Nothing Then
                arParams(1) = New SqlParameter("@Bill_Id", "")
            Else
                arParams(1) = New SqlParameter("@Bill_Id", bill_id.ToString)

            End If

            getBillDetails = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_INVOICE_BILL_SUMMARY_SP", arParams)

        Catch ex As Exception
            getBillDetails = Nothing
        End Try

    End Function

    Public Function getTotalTaxAmount(Optional ByVal cust_id As Integer = 0, Optional ByVal bill_id As StringBuilder = Nothing) As DataTable

        Dim arParams(1) As IDbDataParameter

        Try
            arParams(0) = New SqlParameter("@Cust_Id", cust_id)

            If bill_id Is Nothing Then
                arParams(1) = New SqlParameter("@Bill_Id", "")

            Else
                arParams(1) = New SqlParameter("@Bill_Id", bill_id.ToString)

            End If

            ' Same two filters as getBillDetails, sent to a different procedure.
            getTotalTaxAmount = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_INVOICE_CALC_TAX_AMOUNT_SP", arParams)

        Catch ex As Exception
            getTotalTaxAmount = Nothing
        End Try

    End Function

    Public Function getAllBillDetails(Optional ByVal cust_id As Integer = 0, Optional ByVal bill_id As StringBuilder = Nothing, Optional Invoice_Id As Integer = 0) As DataTable

        Dim arParams(2) As IDbDataParameter

        Try
            arParams(0) = New SqlParameter("@Cust_Id", cust_id)
            If bill_id Is Nothing Then
                arParams(1) = New SqlParameter("@Bill_Id", "")
            Else
                arParams(1) = New SqlParameter("@Bill_Id", bill_id.ToString)
            End If
            arParams(2) = New SqlParameter("@Invoice_Mst_Id", Invoice_Id)

            getAllBillDetails = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_INVOICE_GET_BILL_DETAILS_SP", arParams)

        Catch ex As Exception
            getAllBillDetails = Nothing
        End Try

    End Function

    Public Function getCustDetails(Optional ByVal cust_id As Integer = 0, Optional ByVal bill_id As StringBuilder = Nothing, Optional ByVal hfBill_Id As String = "", Optional Invoice_Id As Integer = 0) As DataTable

        Dim arParams(3) As IDbDataParameter

        Try
            arParams(0) = New SqlParameter("@Cust_Id", cust_id)

            If bill_id Is Nothing Then
                arParams(1) = New SqlParameter("@Bill_Id", "")

            Else
                arParams(1) = New SqlParameter("@Bill_Id", bill_id.ToString)

            End If

            ' ToString on a String returns the same text. If a caller passes Nothing explicitly,
            ' this line throws and the Catch returns Nothing.
            arParams(2) = New SqlParameter("@hfBill_Id", hfBill_Id.ToString)
            arParams(3) = New SqlParameter("@Invoice_Mst_Id", Invoice_Id)

            getCustDetails = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_INVOICE_CUST_DTL_SP", arParams)

        Catch ex As Exception
            getCustDetails = Nothing
        End Try

    End Function
    Public Function getInvoice_Report(ByVal Invoice_Id As Integer) As DataTable

        Dim arParams(0) As IDbDataParameter
        Try
            arParams(0) = New SqlParameter("@INVOICE_ID", Invoice_Id)
            getInvoice_Report = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_INVOICE_REPORT_GET_SP", arParams)

        Catch ex As Exception
            getInvoice_Report = Nothing
        End Try

    End Function

    Public Function getOutstandingInvoice_Report(ByVal FromDate As String, ByVal ToDate As String, ByVal Paid_Flag As String) As DataTable

        Dim arParams(2) As IDbDataParameter
        Try
            arParams(0) = New SqlParameter("@FromDate", FromDate)
            arParams(1) = New SqlParameter("@ToDate", ToDate)
            arParams(2) = New SqlParameter("@Paid_Flag", Paid_Flag)
            getOutstandingInvoice_Report = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_OUT_INVOICE_REPORT_GET_SP", arParams)

        Catch ex As Exception
            getOutstandingInvoice_Report = Nothing
        End Try

    End Function


    Public Function getInvoice(Optional ByVal School As String = "", Optional ByVal InvRefNo As String = "0", Optional ByVal FromDate As String = "11/11/1900", Optional ByVal ToDate As String = "11/11/1900", Optional ByVal Cust_Id As Integer = 0, Optional ByVal Stud_Id As Integer = 0, Optional ByVal inv_id As Integer = 0) As DataTable

        Dim arParams(5) As IDbDataParameter
        Try
            arParams(0) = New SqlParameter("@InvRefNo", InvRefNo)
            arParams(1) = New SqlParameter("@FromDate", FromDate)
            arParams(2) = New SqlParameter("@ToDate", ToDate)
            arParams(3) = New SqlParameter("@Stud_Id", Cust_Id)
            arParams(4) = New SqlParameter("@INVOICE_MST_ID", inv_id)
            arParams(5) = New SqlParameter("@SCH_ID", School)

            getInvoice = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_INVOICE_SEARCH_SP", arParams)

        Catch ex As Exception
            getInvoice = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Fetches by id only; like the other readers, it returns Nothing on any error.
    ''' </summary>
    Public Function getInvoice_Mst(ByVal Invoice_Id As Integer) As DataTable

        Dim arParams(0) As IDbDataParameter
        Try

            arParams(0) = New SqlParameter("@Invoice_Id", Invoice_Id)
            getInvoice_Mst = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_INVOICE_GET_SP", arParams)

        Catch ex As Exception
            getInvoice_Mst = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Deletes each listed detail line and then the master, all in one transaction. The master call
    ''' is made only after every detail delete returns a positive value. On success it returns the
    ''' last detail result, not the master's.
    ''' </summary>
    Public Function Delete(ByVal mstStruc As strInvoice, ByVal colInv As Collection) As Integer

        Dim objDB As New DataClasses1DataContext
        Dim intReturn As Integer
        Dim intInvoiceDtlReturn As Integer
        Dim objInvDTL As New strInvoiceDtl
        Dim intNo As Integer
        Dim oTrans As Data.Common.DbTransaction = Nothing

        Try
            If objDB.Connection.State = Data.ConnectionState.Closed Then
                objDB.Connection.Open()

            End If
            oTrans = objDB.Connection.BeginTransaction
            objDB.Transaction = oTrans

            ' An empty colInv leaves intInvoiceDtlReturn at 0, so the master is never deleted, the
            ' transaction rolls back and 0 is returned.
            For intNo = 1 To colInv.Count Step 1

                objInvDTL = colInv.Item(intNo)

                ' Only INVOICE_DTL_ID is read from each item; a line whose id is 0 is passed as 0.
                intInvoiceDtlReturn = objDB.SYTANIX_INVOICE_DTL_DEL_SP(objInvDTL.INVOICE_DTL_ID, 0)
                If intInvoiceDtlReturn <= 0 Then Exit For

            Next

            If intInvoiceDtlReturn > 0 Then
                intReturn = objDB.SYTANIX_INVOICE_MST_DEL_SP(mstStruc.INVOICE_MST_ID, 0)
                If intReturn > 0 Then
                    oTrans.Commit()
                    Delete = intInvoiceDtlReturn
                Else
                    ' The master delete failed after the details were removed, and the rollback
                    ' restores those detail lines.
                    oTrans.Rollback()
                    Delete = intReturn
                End If

            ElseIf intInvoiceDtlReturn <= 0 Then
                oTrans.Rollback()
                Delete = intInvoiceDtlReturn
            End If

        Catch ex As Exception
            ' Any exception, including an item that is not a strInvoiceDtl, returns -1 after
            ' rolling back whatever was started.
            intInvoiceDtlReturn = -1
            Delete = intInvoiceDtlReturn
            If oTrans IsNot Nothing Then oTrans.Rollback()
        Finally
            objDB.Connection.Close()
            objDB.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' The array order differs from the signature, with currency last. SqlClient binds stored
    ''' procedure parameters by name, so the order does not matter.
    ''' </summary>
    Public Function getOutInvoice(Optional ByVal FromDate As String = "11/11/1900", Optional ByVal ToDate As String = "11/11/1900", Optional ByVal comp_id As Integer = 0, Optional ByVal party_type As Integer = 0, Optional ByVal country As Integer = 0, Optional ByVal currency As Integer = 0, Optional ByVal purpose As Integer = 0, Optional ByVal Cust_Id As Integer = 0, Optional ByVal Stud_Id As Integer = 0, Optional ByVal paid_flag As String = "") As DataTable

        Dim arParams(9) As IDbDataParameter
        Try
            arParams(0) = New SqlParameter("@FromDate", FromDate)
            arParams(1) = New SqlParameter("@ToDate", ToDate)
            arParams(2) = New SqlParameter("@COMP_ID", comp_id)
            arParams(3) = New SqlParameter("@PARTY_TYPE", party_type)
            arParams(4) = New SqlParameter("@COUNTRY_ID", country)
            arParams(5) = New SqlParameter("@PURPOSE", purpose)
            arParams(6) = New SqlParameter("@CUST_ID", Cust_Id)
            arParams(7) = New SqlParameter("@STUD_ID", Stud_Id)
            arParams(8) = New SqlParameter("@PAID_FLAG", paid_flag)
            arParams(9) = New SqlParameter("@CURRENCY_ID", currency)

            getOutInvoice = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_OUT_INVOICE_FILTER_SP", arParams)

        Catch ex As Exception
            getOutInvoice = Nothing
        End Try

    End Function
    ''' <summary>
    ''' wFt and wTt default to the string "0", and the dates default to empty strings, unlike the
    ''' "11/11/1900" defaults of getInvoice and getOutInvoice.
    ''' </summary>
    Public Function getInvoice_Pending(Optional ByVal BillNo As Integer = 0, Optional ByVal FromDate As String = "", Optional ByVal ToDate As String = "", Optional ByVal loc As Integer = 0, Optional ByVal CustId As Integer = 0, Optional ByVal wFt As String = "0", Optional ByVal wTt As String = "0") As DataTable

        Dim arParams(6) As IDbDataParameter
        Try
            arParams(0) = New SqlParameter("@M_BILL_NO", BillNo)
            arParams(1) = New SqlParameter("@FromDate", FromDate)
            arParams(2) = New SqlParameter("@ToDate", ToDate)
            arParams(3) = New SqlParameter("@M_LOCID", loc)
            arParams(4) = New SqlParameter("@Cust_Mst_ID", CustId)
            arParams(5) = New SqlParameter("@WFt", wFt)
            arParams(6) = New SqlParameter("@WTt", wTt)

            getInvoice_Pending = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_INVOICE_PENDING_SP", arParams)

        Catch ex As Exception
            getInvoice_Pending = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds SQL text instead of calling a procedure. lngDocNo is a Long, so only its digits are
    ''' concatenated into the WHERE clause.
    ''' </summary>
    Public Function getCustEMail(ByVal lngDocNo As Long) As SqlDataReader
        Dim objEut As SqlDataReader
        Dim strSQL As New StringBuilder
        Try
            strSQL.Length = 0

            ' Prefers the program's Email_ID and falls back to the reception EMAIL when Email_ID
            ' is null or empty.
            strSQL.Append(" SELECT case when isnull(c.Email_ID,'')=''then R.EMAIL else C.Email_ID end email,")
            ' The subject falls back from Final_Email_Subject to Imd_Email_Subject, then to the
            ' configuration value with id 11. Footer and EmailBody come from ids 14 and 12.
            strSQL.Append("isnull((isnull(Final_Email_Subject ,Imd_Email_Subject)),(select Config_Value from CTL_CONFIG_MST_T where Config_Mst_Id=11))  EMAIL_SUBJECT ")
            strSQL.Append(" ,(select Config_Value from CTL_CONFIG_MST_T where Config_Mst_Id=14 )Footer")
            strSQL.Append("  , (select Config_Value from CTL_CONFIG_MST_T where Config_Mst_Id=12)EmailBody")
            ' The left join keeps the reception row even with no matching program, pairing rows on
            ' program type and location.
            strSQL.Append(" FROM SYTANIX_RECEPTION_MST_T R LEFT OUTER JOIN COM_CUST_PROGRAM_MST_T C ")
            strSQL.Append(" ON R.PROGRAM_TYPE  = C.Cust_Prog_Mst_Id AND ")
            strSQL.Append(" R.LOCATION_MST_ID = C.Location_Mst_Id")
            strSQL.Append(" WHERE R.CUSTOMER_MST_ID = " & lngDocNo)

            getCustEMail = SQLHelper.ExecuteDataReader(CommandType.Text, strSQL.ToString)
        Catch ex As Exception
            ' On failure it returns Nothing, as the table methods do.
            objEut = Nothing
            getCustEMail = objEut
        End Try
    End Function
    ''' <summary>
    ''' Both arguments default to 0 and are passed unchanged; no arithmetic is done here.
    ''' </summary>
    Public Function Get_Tax(Optional ByVal AMOUNT As Double = 0, Optional ByVal LOCATION As Integer = 0) As DataTable

        Dim arParams(1) As IDbDataParameter
        Try
            arParams(0) = New SqlParameter("@M_AMOUNT", AMOUNT)
            arParams(1) = New SqlParameter("@LOCATION", LOCATION)
            Get_Tax = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_TAX_CALC_SP", arParams)

        Catch ex As Exception
            Get_Tax = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Shared, so callers can use it without creating a clsInvoice.
    ''' </summary>
    Public Shared Function GetInvoiceHistory(ByVal locationId As Integer, ByVal invoice_mst_id As Integer) As DataTable

        Dim arParams(1) As IDbDataParameter

        Try

            arParams(0) = New SqlParameter("@INVOICE_MST_ID", invoice_mst_id)
            arParams(1) = New SqlParameter("@LOCATION_ID", locationId)

            GetInvoiceHistory = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_INVOICE_HISTORY_GET_SP", arParams)

        Catch ex As Exception
            GetInvoiceHistory = Nothing
        End Try

    End Function

    Public Function Search_School(ByVal sch_id As Integer) As DataTable

        Try
            Dim arParams(0) As IDbDataParameter
            arParams(0) = New SqlParameter("@SCH_ID", sch_id)
            Search_School = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM__INV_SCHOOL_SEARCH", arParams)

        Catch ex As Exception
            ' Unlike the other readers, it rethrows instead of returning Nothing, so callers must
            ' handle the exception.
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Takes two date ranges: FromDate and ToDate fill the enrollment parameters, and FromDateI and
    ''' ToDateI the invoice ones. All default to empty strings.
    ''' </summary>
    Public Function getMisInvoice(Optional ByVal School As Integer = 0, Optional ByVal FromDate As String = "", Optional ByVal ToDate As String = "", Optional ByVal FromDateI As String = "", Optional ByVal ToDateI As String = "", Optional ByVal venue As String = "") As DataTable

        Dim arParams(5) As IDbDataParameter
        Try

            arParams(0) = New SqlParameter("@SCHOOL_ID", School)
            arParams(1) = New SqlParameter("@ENR_FR_DATE", FromDate)
            arParams(2) = New SqlParameter("@ENR_TO_DATE", ToDate)
            arParams(3) = New SqlParameter("@INV_FR_DATE", FromDateI)
            arParams(4) = New SqlParameter("@INV_TO_DATE", ToDateI)
            arParams(5) = New SqlParameter("@VENUE", venue)

            getMisInvoice = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_INVOICE_MIS_GET_SP", arParams)

        Catch ex As Exception
            getMisInvoice = Nothing
        End Try

    End Function
End Class
