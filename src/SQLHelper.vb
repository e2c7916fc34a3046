Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' Every member is Shared, but the connections, the command and the pending transaction are held
''' per thread, so each request works on its own set and no request joins another's transaction.
''' </summary>
Public NotInheritable Class SQLHelper

    <ThreadStatic> Private Shared igisqlcommand As SqlClient.SqlCommand
    <ThreadStatic> Private Shared _igisqlconnection As SqlClient.SqlConnection
    <ThreadStatic> Public Shared igisqlOldconnection As SqlClient.SqlConnection

    ''' <summary>
    ''' A thread that has not opened one yet gets a closed sytanixCN connection.
    ''' </summary>
    Public Shared Property igisqlconnection() As SqlClient.SqlConnection
        Get
            If _igisqlconnection Is Nothing Then _igisqlconnection = New SqlConnection(ConfigurationManager.AppSettings("sytanixCN").ToString())
            Return _igisqlconnection
        End Get
        Set(value As SqlClient.SqlConnection)
            _igisqlconnection = value
        End Set
    End Property

    Private paramstr As Text.StringBuilder
    Private msxadapter As SqlClient.SqlDataAdapter
    Private Rowsaffected As Integer
    Private Commandstr As String
    ''' <summary>
    ''' Set only by BeginTransaction and cleared only by a successful Commit or Rollback, so at most
    ''' one transaction is pending at a time.
    ''' </summary>
    <ThreadStatic> Private Shared _Transaction As SqlClient.SqlTransaction

    Public Shared Property Transaction() As SqlClient.SqlTransaction
        Get
            Return _Transaction
        End Get
        Set(value As SqlClient.SqlTransaction)
            _Transaction = value
        End Set
    End Property

    Public Shared Function BeginTransaction() As SqlClient.SqlTransaction
        Try
            OpenConnection()

            ' OpenConnection swallows its own errors, so a failed open surfaces here, when
            ' BeginTransaction runs on a connection that is not open.
            Transaction = igisqlconnection.BeginTransaction()

            Return Transaction

        Catch ex As Exception

            '//Close the connection if it is open.
            If igisqlconnection.State = ConnectionState.Open Then
                igisqlconnection.Close()
                igisqlconnection.Dispose()
            End If

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Throws when no transaction is pending. On success it clears Transaction so the next
    ''' BeginTransaction starts fresh.
    ''' </summary>
    Public Shared Function CommitTransaction() As Boolean
        Try
            If Transaction Is Nothing Then
                Throw New Exception("Programming error. Cannot commit transaction because the Transaction object is nothing.")
            End If

            ' If Commit throws, Transaction is left set and the caller still has to roll it back.
            Dim conn As SqlClient.SqlConnection = Transaction.Connection
            Transaction.Commit()
            Transaction = Nothing   '//Return the global variable to Nothing.
            conn.Close()
            Return True
        Catch ex As Exception

            Throw ex
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Unlike CommitTransaction this never throws. It returns False when nothing is pending or the
    ''' rollback fails, and Transaction is then left as it was.
    ''' </summary>
    Public Shared Function RollbackTransaction() As Boolean
        Try
            If Transaction Is Nothing Then
                Throw New Exception("Programming error. Cannot commit transaction because the Transaction object is nothing.")
            End If

            Dim conn As SqlClient.SqlConnection = Transaction.Connection
            Transaction.Rollback()
            Transaction = Nothing   '//Return the global variable to Nothing.
            conn.Close()
            Return True
        Catch ex As Exception

            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Each call builds a new connection from the sytanixCN setting and replaces the shared reference.
    ''' The previous connection object is not closed here. Errors are swallowed, so callers only see
    ''' them when they use the connection.
    ''' </summary>
    Public Shared Sub OpenConnection()
        Try
            igisqlconnection = New SqlConnection(ConfigurationManager.AppSettings("sytanixCN").ToString())
            If (igisqlconnection.State = ConnectionState.Closed) Then
                igisqlconnection.Open()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same as OpenConnection but for the sytanixOld setting. Only ExecuteScalar2 uses it, and that
    ''' method closes it after each call.
    ''' </summary>
    Public Shared Sub OpenConnectionOldDB()
        Try
            igisqlOldconnection = New SqlConnection(ConfigurationManager.AppSettings("sytanixOld").ToString())
            If (igisqlOldconnection.State = ConnectionState.Closed) Then
                igisqlOldconnection.Open()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Shared Sub PrepareCmd(ByVal proc As String)
        OpenConnection()
        igisqlcommand = New SqlClient.SqlCommand()
        igisqlcommand.CommandType = CommandType.StoredProcedure
        igisqlcommand.CommandText = proc
        igisqlcommand.Transaction = Transaction
        igisqlcommand.Connection = igisqlconnection
    End Sub

    ''' <summary>
    ''' Failures are raised to the caller, so a failed statement is not taken for 0 rows.
    ''' The connection is never closed here, because it belongs to the transaction and must stay
    ''' open until commit or rollback.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal objIdbTransaction As System.Data.IDbTransaction, ByVal commandType As System.Data.CommandType, ByVal commandText As String, ByVal ParamArray parameterValues() As IDbDataParameter) As Integer
        Dim objIdbCommand As IDbCommand = New SqlClient.SqlCommand()
        Dim no_of_rows_affected As Integer

        Try
            ' The connection comes from the transaction, not the shared field, because later
            ' OpenConnection calls replace igisqlconnection. After Commit or Rollback a
            ' transaction's Connection is Nothing, so reusing a finished transaction also raises
            ' an error.
            PrepareCommand(objIdbTransaction.Connection, objIdbTransaction, objIdbCommand, commandType, commandText, parameterValues)
            If objIdbCommand.Connection.State = ConnectionState.Closed Then
                objIdbCommand.Connection.Open()
            End If
            If objIdbCommand.Connection.State = ConnectionState.Open Then
                no_of_rows_affected = objIdbCommand.ExecuteNonQuery()
            End If
            Return no_of_rows_affected
        Catch ex As Exception
            Throw ex
        Finally
            If Not (objIdbCommand Is Nothing) Then
                objIdbCommand.Dispose()
            End If
        End Try
    End Function

    Private Shared Sub PrepareCommand(ByVal objIdbConnection As IDbConnection, ByVal objIdbTransaction As System.Data.IDbTransaction, ByVal objIdbCommand As IDbCommand, ByVal commandType As System.Data.CommandType, ByVal commandText As String, ByVal ParamArray parameterValues() As IDbDataParameter)
        objIdbCommand.CommandType = commandType
        objIdbCommand.CommandText = commandText
        objIdbCommand.Connection = objIdbConnection
        If (objIdbTransaction IsNot Nothing) Then
            objIdbCommand.Transaction = objIdbTransaction
        End If
        ' Parameters are added as they are, not copied. A SqlParameter can sit in only one
        ' command's collection, so callers must build fresh parameters for each call. With no
        ' parameters the ParamArray is empty and the loop does nothing.
        For i As Integer = 0 To parameterValues.Length - 1
            objIdbCommand.Parameters.Add(parameterValues(i))
        Next
    End Sub

    Public Shared Function ExecuteDataTable(ByVal commandType As System.Data.CommandType, ByVal commandText As String) As DataTable
        Dim dt As DataTable = New DataTable
        Dim cmd As SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand()
        Dim da As SqlClient.SqlDataAdapter
        Try
            ' Runs on a new connection that is not enlisted in Transaction, so it does not see or
            ' join a pending transaction.
            OpenConnection()
            With cmd
                .Connection = igisqlconnection
                .CommandType = commandType
                .CommandText = commandText
            End With
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
        Catch ex As System.Exception
            Throw ex
        Finally
            If igisqlconnection.State = ConnectionState.Open Then
                igisqlconnection.Close()
            End If
            da.Dispose()
            cmd.Dispose()
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' The connection is left open because the reader needs it while rows are read. Closing the
    ''' reader closes it too, since CommandBehavior.CloseConnection is passed.
    ''' </summary>
    Public Shared Function ExecuteDataReader(ByVal commandType As System.Data.CommandType, ByVal commandText As String) As SqlClient.SqlDataReader
        Dim dr As SqlClient.SqlDataReader
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand()
        Try
            OpenConnection()
            With cmd
                .Connection = igisqlconnection
                .CommandType = commandType
                .CommandText = commandText
            End With
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Catch sqlex As System.Data.SqlClient.SqlException
            Throw sqlex
        Catch ex As System.Exception
            Throw ex
        Finally
            cmd.Dispose()
        End Try
        Return dr
    End Function

    ''' <summary>
    ''' Returns the first column of the first row: Nothing when there are no rows, and DBNull.Value
    ''' when that value is NULL. The connection is closed after the call.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal commandType As System.Data.CommandType, ByVal commandText As String) As Object
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand()
        Dim obj As Object
        Try
            OpenConnection()
            With cmd
                .Connection = igisqlconnection
                .CommandType = commandType
                .CommandText = commandText
            End With
            obj = cmd.ExecuteScalar()
        Catch sqlex As System.Data.SqlClient.SqlException
            Throw sqlex
        Catch ex As System.Exception
            Throw ex
        Finally
            If cmd.Connection IsNot Nothing Then
                cmd.Connection.Close()
            End If
            cmd.Dispose()
        End Try
        Return obj
    End Function
    Public Shared Function ExecuteScalar2(ByVal commandType As System.Data.CommandType, ByVal commandText As String) As Object
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand()
        Dim obj As Object
        Try
            OpenConnectionOldDB()
            With cmd
                .Connection = igisqlOldconnection
                .CommandType = commandType
                .CommandText = commandText
            End With
            obj = cmd.ExecuteScalar()
        Catch sqlex As System.Data.SqlClient.SqlException
            Throw sqlex
        Catch ex As System.Exception
            Throw ex
        Finally
            cmd.Dispose()
            igisqlOldconnection.Close()
        End Try
        Return obj

    End Function
    ''' <summary>
    ''' On failure the connection is closed and disposed before rethrowing. On success it is
    ''' closed.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal commandType As System.Data.CommandType, ByVal commandText As String, ByVal ParamArray parameterValues() As IDbDataParameter) As Object
        Dim output As Object
        Dim objIdbCommand As IDbCommand = New SqlClient.SqlCommand()
        Dim dr As SqlClient.SqlDataReader
        Try
            PrepareCommandForSelect(objIdbCommand, commandType, commandText, parameterValues)
            If objIdbCommand.Connection.State = ConnectionState.Closed Then
                objIdbCommand.Connection.Open()
            End If
            If objIdbCommand.Connection.State = ConnectionState.Open Then
                output = objIdbCommand.ExecuteScalar()
                objIdbCommand.Connection.Close()
            End If
        Catch ex As Exception
            If objIdbCommand.Connection.State = ConnectionState.Open Then
                objIdbCommand.Connection.Close()
                objIdbCommand.Connection.Dispose()
            End If
            Throw ex
        Finally
            If Not (objIdbCommand Is Nothing) Then
                objIdbCommand.Dispose()
            End If
        End Try
        Return output
    End Function

    Public Shared Function ExecuteNonQuery(ByVal commandText As String) As Integer
        Dim no_of_rows_affected As Integer
        Dim objIdbCommand As IDbCommand = New SqlClient.SqlCommand()
        Try
            OpenConnection()
            objIdbCommand.Connection = igisqlconnection
            ' If OpenConnection failed to open, the connection is still closed here, and this Open
            ' raises the real error so it is rethrown below.
            If objIdbCommand.Connection.State = ConnectionState.Closed Then
                objIdbCommand.Connection.Open()
            End If
            If objIdbCommand.Connection.State = ConnectionState.Open Then
                objIdbCommand.CommandType = CommandType.Text
                objIdbCommand.CommandText = commandText
                no_of_rows_affected = objIdbCommand.ExecuteNonQuery()
            End If
        Catch ex As Exception
            If objIdbCommand.Connection.State = ConnectionState.Open Then
                objIdbCommand.Connection.Close()
                objIdbCommand.Connection.Dispose()
            End If
            Throw ex
        Finally
            If Not (objIdbCommand Is Nothing) Then
                objIdbCommand.Dispose()
            End If
        End Try
        Return no_of_rows_affected
    End Function

    ''' <summary>
    ''' On success the connection stays open for the returned reader, and closing the reader closes it.
    ''' </summary>
    Public Shared Function ExecuteDataReader(ByVal commandType As System.Data.CommandType, ByVal commandText As String, ByVal ParamArray parameterValues() As IDbDataParameter) As SqlClient.SqlDataReader
        Dim objIdbCommand As IDbCommand = New SqlClient.SqlCommand()
        Dim dr As SqlClient.SqlDataReader
        Try
            PrepareCommandForSelect(objIdbCommand, commandType, commandText, parameterValues)
            If objIdbCommand.Connection.State = ConnectionState.Closed Then
                objIdbCommand.Connection.Open()
            End If
            If objIdbCommand.Connection.State = ConnectionState.Open Then
                dr = objIdbCommand.ExecuteReader(CommandBehavior.CloseConnection)
            End If
        Catch ex As Exception
            If objIdbCommand.Connection.State = ConnectionState.Open Then
                objIdbCommand.Connection.Close()
                objIdbCommand.Connection.Dispose()
            End If
            Throw ex
        Finally
            If Not (objIdbCommand Is Nothing) Then
                objIdbCommand.Dispose()
            End If
        End Try
        Return dr
    End Function

    ''' <summary>
    ''' Always uses a fresh sytanixCN connection and never sets Transaction, so these reads run beside a
    ''' pending transaction and can wait on rows it has changed.
    ''' </summary>
    Private Shared Sub PrepareCommandForSelect(ByVal objIdbCommand As IDbCommand, ByVal commandType As System.Data.CommandType, ByVal commandText As String, ByVal ParamArray parameterValues() As IDbDataParameter)
        OpenConnection()
        objIdbCommand.CommandType = commandType
        objIdbCommand.CommandText = commandText
        objIdbCommand.Connection = igisqlconnection
        For i As Integer = 0 To parameterValues.Length - 1
            objIdbCommand.Parameters.Add(parameterValues(i))

        Next
    End Sub

    ''' <summary>
    ''' Unlike the other overloads, errors are not rethrown: the result is Nothing on failure, and
    ''' also when the connection is not open, so callers must check for Nothing.
    ''' </summary>
    Public Shared Function ExecuteDataTable(ByVal commandType As System.Data.CommandType, ByVal commandText As String, ByVal ParamArray parameterValues() As IDbDataParameter) As DataTable
        Dim objDataTable As DataTable
        Dim objIdbCommand As IDbCommand = New SqlClient.SqlCommand()
        Dim objSqlDataAdapter As SqlClient.SqlDataAdapter


        Try
            '//Prepare the command for execution
            objSqlDataAdapter = New SqlClient.SqlDataAdapter()
            PrepareCommandForSelect(objIdbCommand, commandType, commandText, parameterValues)
            If objIdbCommand.Connection.State = ConnectionState.Closed Then
                objIdbCommand.Connection.Open()
            End If
            If objIdbCommand.Connection.State = ConnectionState.Open Then
                objSqlDataAdapter.SelectCommand = objIdbCommand
                objDataTable = New DataTable()
                ' Fill leaves an already open connection open, so it is closed after a successful
                ' call.
                objSqlDataAdapter.Fill(objDataTable)
                objIdbCommand.Connection.Close()
            End If
        Catch ex As Exception

            If objIdbCommand.Connection.State = ConnectionState.Open Then
                objIdbCommand.Connection.Close()
                objIdbCommand.Connection.Dispose()
            End If
            objDataTable = Nothing
        Finally
            If Not (objIdbCommand Is Nothing) Then
                objIdbCommand.Dispose()
            End If
        End Try
        Return objDataTable

    End Function

    ''' <summary>
    ''' Each result set the command returns becomes one table in the DataSet, named Table, Table1
    ''' and so on.
    ''' </summary>
    Public Shared Function ExecuteDataSet(ByVal commandType As System.Data.CommandType, ByVal commandText As String, ByVal ParamArray parameterValues() As IDbDataParameter) As DataSet
        Dim objDataTable As DataSet
        Dim objIdbCommand As IDbCommand = New SqlClient.SqlCommand()
        Dim objSqlDataAdapter As SqlClient.SqlDataAdapter
        Try
            '//Prepare the command for execution
            objSqlDataAdapter = New SqlClient.SqlDataAdapter()
            PrepareCommandForSelect(objIdbCommand, commandType, commandText, parameterValues)
            If objIdbCommand.Connection.State = ConnectionState.Closed Then
                objIdbCommand.Connection.Open()
            End If
            If objIdbCommand.Connection.State = ConnectionState.Open Then
                objSqlDataAdapter.SelectCommand = objIdbCommand
                objDataTable = New DataSet()
                objSqlDataAdapter.Fill(objDataTable)
                objIdbCommand.Connection.Close()
            End If
        Catch ex As Exception
            If objIdbCommand.Connection.State = ConnectionState.Open Then
                objIdbCommand.Connection.Close()
                objIdbCommand.Connection.Dispose()
            End If
            Throw ex
        Finally
            If Not (objIdbCommand Is Nothing) Then
                objIdbCommand.Dispose()
            End If
        End Try
        Return objDataTable

    End Function

End Class
