Imports System.Data.SqlClient
Imports System.Web
Imports System.Exception

''' <summary>
''' Wraps stored-procedure and plain-text calls made through SQLHelper: it reads search fields,
''' reports, lookup values and key fields for a screen, and it saves and checks named reports. The
''' read methods catch every exception and return Nothing, so callers must test for Nothing instead
''' of catching errors. Saving takes two steps. fnSaveReport begins a transaction on SQLHelper, then
''' fnSave_Report builds a command bound to that transaction and connection, and the outer method
''' commits or rolls back according to the returned code. The mCommand field holds that command only
''' while the insert runs.
''' </summary>
Public Class clsSearch

    'Fields
    Private mCommand As SqlCommand

    'Method
    Public Function getSearchFields(ByVal strScreenId As Integer, Optional ByVal strPurpose As String = "S") As DataTable
        ' para(1) has an upper bound of 1, which gives two slots, one for each parameter below.
        Dim para(1) As IDbDataParameter
        Try
            para(0) = New SqlParameter("@SCREEN_ID", strScreenId)
            ' When the caller omits the purpose, "S" is sent.
            para(1) = New SqlParameter("@PURPOSE", strPurpose)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "UDF_FIND_SCREEN_GET_SP", para)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function getReports(ByVal strScreenId As Integer) As DataTable
        Dim Para(0) As IDbDataParameter
        Try
            Para(0) = New SqlParameter("@SCREEN_ID", strScreenId)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_REPORT_MST_GET_SP", Para)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Friend Function getCondValues(ByVal LookUpId As Integer) As DataTable
        Dim para(0) As IDbDataParameter
        Try
            para(0) = New SqlParameter("@LOOKUP_FIELD_ID", LookUpId)
            ' This calls the same procedure as getSearchFields but sends only @LOOKUP_FIELD_ID,
            ' with no @SCREEN_ID or @PURPOSE.
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "UDF_FIND_SCREEN_GET_SP", para)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function getQueryFData(ByVal strQuery As String) As DataTable
        Try
            ' The query text runs exactly as given, with no parameters, and any failure gives
            ' Nothing, as in the other reads.
            Return SQLHelper.ExecuteDataTable(CommandType.Text, strQuery)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Friend Function GetKeyFields(ByVal ScreenId As Integer) As SqlDataReader
        Dim para(0) As IDbDataParameter
        Try
            para(0) = New SqlParameter("@SCREEN_ID", ScreenId)
            ' The reader is returned unread, so the caller must consume and close it.
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "UDF_FIND_SCREEN_FETCH_SP", para)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Friend Function fnSaveReport(ByVal ScreenId As Integer, ByVal strReportName As String, ByRef strQuery As String, ByRef strCon As String, ByVal user_id As Integer, ByRef Machine_name As String) As Integer
        Dim intResult As Integer = 0
        Dim intUpdateReport As Integer
        Dim intUpdateRSer As Integer
        intUpdateReport = 0
        intUpdateRSer = 0

        Try

            SQLHelper.BeginTransaction()

            intResult = fnSave_Report(ScreenId, strReportName, strQuery, strCon, user_id, Machine_name)

            ' A result of zero or below means the procedure reported no save. The transaction is
            ' rolled back, but the value is still returned so the caller can see it.
            If intResult <= 0 Then
                'Report Not Saved
                SQLHelper.RollbackTransaction()
                Return intResult
            Else
                SQLHelper.CommitTransaction()
                Return intResult
            End If

        Catch ex As Exception
            ' Any exception from the insert rolls back the transaction before being rethrown, so
            ' no open transaction is left behind.
            SQLHelper.RollbackTransaction()
            Throw ex
        End Try
    End Function

    Private Function fnSave_Report(ByVal ScreenId As Integer, ByVal strReportName As String, ByVal strQuery As String, ByVal strCon As String, ByVal User_id As Integer, ByRef machine_name As String) As Integer
        Dim varRecSaved As Integer
        Try
            mCommand = New SqlCommand
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.CommandText = "SYTANIX_REPORT_MST_INS_SP"
            ' Using SQLHelper's current transaction and connection makes this insert part of the
            ' transaction begun in fnSaveReport, so fnSaveReport must have called BeginTransaction
            ' first.
            mCommand.Transaction = SQLHelper.Transaction
            mCommand.Connection = SQLHelper.igisqlconnection
            With mCommand.Parameters
                .Add(New SqlParameter("@REPORT_NAME", SqlDbType.VarChar)).Value = strReportName
                .Add(New SqlParameter("@SCREEN_ID", SqlDbType.Int)).Value = ScreenId
                .Add(New SqlParameter("@QUARY_I", SqlDbType.VarChar)).Value = strQuery
                .Add(New SqlParameter("@QUARY_II", SqlDbType.VarChar)).Value = strCon
                .Add(New SqlParameter("@ENTERED_BY", SqlDbType.VarChar)).Value = User_id
                .Add(New SqlParameter("@MACHINE_NAME", SqlDbType.VarChar)).Value = machine_name
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
            End With

            With mCommand
                ' @MESSAGE is marked as Output before execution so that the procedure's result
                ' code can be read afterwards.
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With
            mCommand.ExecuteNonQuery()

            ' This integer becomes the return value. For example, a returned 1 leads fnSaveReport
            ' to commit, while 0 leads it to roll back.
            varRecSaved = CInt(mCommand.Parameters("@MESSAGE").Value)
            ' The command is disposed and the field cleared only after the output value has been
            ' read.
            mCommand.Dispose()
            mCommand = Nothing
        Catch ex As Exception
            Throw
        End Try
        Return varRecSaved
    End Function

    Public Function fnCheckReport(ByRef strReportName As String, ByVal FormID As Integer) As SqlDataReader
        Dim para(1) As IDbDataParameter
        Try
            para(0) = New SqlParameter("@REPORT_NAME", strReportName)
            para(1) = New SqlParameter("@SCREEN_ID", FormID)
            ' The rows the procedure gives for this report name and screen come back as an unread
            ' reader, and any error gives Nothing.
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "SYTANIX_REPORT_NAME_CHECK_SP", para)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
