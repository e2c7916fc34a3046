' Wraps lookup-value stored procedures behind DataTable reads and integer-coded writes, choosing
' per call between the shared SQLHelper.igisqlconnection and a connection built from the sytanixCN
' setting. Read methods with a global flag take the sytanixCN path, while their non-global path
' hands a one-element parameter array to SQLHelper. Write methods fill the shared m_dept_command
' field, execute it, and turn its @MESSAGE output into the result. Some writes enlist in whatever
' SQLHelper.Transaction holds at the time. Many methods close the shared connection when they
' finish, so callers cannot count on it staying open between calls.
Imports System
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.SqlClient

''' <summary>
''' Reads and writes lookup names and values through stored procedures. The per-location calls go
''' through SQLHelper, and the global calls use connections built from the sytanixCN setting.
''' </summary>
Public Class clsParameters

    ''' <summary>
    ''' Holds the command of the latest write. Each write method replaces it with a new SqlCommand,
    ''' so two calls on one instance at the same time would overwrite each other's command.
    ''' </summary>
    Dim m_dept_command As SqlCommand
    Public Structure parameter_value_class
        Dim lookup_Value_Id As Integer
        Dim location_Mst_Id As Integer
        Dim lookup_Value_Name As String
        Dim lookup_Name_Code As String
        Dim lookup_UK_Spelling As String
        Dim lookup_Short_Name As String
        Dim lookup_Value_Order As Integer
        Dim lookup_Id As Integer
        Dim rec_mod_count As Integer
        Dim entered_by As String
        Dim modified_by As String
        Dim Machine_Name As String
        ''' <summary>
        ''' Compared case-sensitively: exactly "Update" runs the update procedure and exactly
        ''' "DELETE" runs the delete procedure. Any other value, including Nothing or "update", runs
        ''' the insert procedure.
        ''' </summary>
        Dim row_status As String
        Dim gloabl_status As String
        Dim status As String
    End Structure

    Public Structure parameter_class
        Dim lookup_name As String
        Dim lookup_id As Integer
        Dim location_id As Integer
        Dim lookup_edit_status As String
        Dim lookup_global_status As String
        Dim module_id As Integer
        Dim lookup_value_lengh As Integer
        Dim lookup_code_lengh As String
        Dim lookup_code_status As Integer
        Dim lookup_uk_lengh As Integer
        Dim lookup_uk_status As String
        Dim lookup_short_name_Length As Integer
        Dim looku_short_name_status As String
        Dim lookup_Module_Name As String

    End Structure

    Public Function get_lookup_namea(ByVal id As Integer) As DataTable

        Dim sp(0) As IDbDataParameter

        sp(0) = New SqlParameter("@loc_id", id)

        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_LOOKUP_MST_GET_ALL_SP", sp)


    End Function

    ''' <summary>
    ''' Reads the lookup names from COM_LOOKUP_MST_GLOBAL_GET_ALL into a new DataTable. Errors are
    ''' rethrown after the Finally has run.
    ''' </summary>
    Public Function get_lookup_global_name() As DataTable

        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Dim cmd As New SqlCommand
        ' This line sits outside the Try. If sytanixCN is missing from appSettings, the ToString
        ' call throws NullReferenceException before any cleanup code exists.
        Dim sqlcon As SqlConnection = New SqlConnection(ConfigurationManager.AppSettings.Item("sytanixCN").ToString)
        Try
            ' The names are read through a new sytanixCN connection, so the shared connection keeps
            ' its string. Fill opens and closes the new connection by itself.
            With cmd
                .Connection = sqlcon
                .CommandType = CommandType.StoredProcedure
                .CommandText = "COM_LOOKUP_MST_GLOBAL_GET_ALL"

            End With
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the shared helper connection if it is open, although this method never used
            ' it. A caller that left that connection open finds it closed afterwards.
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                SQLHelper.igisqlconnection.Close()
            End If
            ' da stays Nothing when the failure comes before the adapter is built, hence the check
            ' before Dispose.
            If da IsNot Nothing Then da.Dispose()
            cmd.Dispose()
            sqlcon.Dispose()
        End Try
        Return dt



    End Function

    ''' <summary>
    ''' Reads the values of one lookup name. With global_flag False, SQLHelper runs
    ''' COM_LOOKUP_VALUES_GET; with True, the same procedure runs on a new sytanixCN connection.
    ''' </summary>
    Public Function get_values(ByVal id As Integer, Optional ByVal global_flag As Boolean = False) As DataTable

        Dim da As SqlDataAdapter

        If global_flag = False Then
            Dim sp(0) As IDbDataParameter


            sp(0) = New SqlParameter("@Lookup_Name_ID", id)


            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_LOOKUP_VALUES_GET", sp)

        Else
            Dim dt As New DataTable
            Dim cmd As New SqlCommand
            Dim sqlcon As SqlConnection = New SqlConnection(ConfigurationManager.AppSettings.Item("sytanixCN").ToString)
            Try
                ' The values are read through a new sytanixCN connection, so the shared connection
                ' keeps its string. Fill opens and closes the new connection by itself.
                With cmd
                    .Connection = sqlcon
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "COM_LOOKUP_VALUES_GET"

                End With
                Dim pr1 As SqlParameter = New SqlParameter("@Lookup_Name_ID", id)
                cmd.Parameters.Add(pr1)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

            Catch ex As Exception
                Throw ex
            Finally
                ' The shared connection is closed here as well, even though the global path ran on
                ' sqlcon.
                If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                    SQLHelper.igisqlconnection.Close()
                End If
                da.Dispose()
                cmd.Dispose()
                sqlcon.Dispose()
            End Try
            Return dt
        End If
    End Function

    Public Function get_index_values(ByVal id As Integer, Optional ByVal global_flag As Boolean = False) As DataTable

        Dim da As SqlDataAdapter

        If global_flag = False Then
            Dim sp(0) As IDbDataParameter
            sp(0) = New SqlParameter("@Lookup_Name_ID", id)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_LOOKUP_VALUES_INDEX_GET", sp)
        Else
            Dim dt As New DataTable
            Dim cmd As New SqlCommand
            Try
                ' The connection string is switched to sytanixCN only when the shared connection is
                ' open. A closed connection keeps its string, and Fill opens and closes it by
                ' itself.
                If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                    SQLHelper.igisqlconnection.Close()
                    ' After this switch, the shared connection keeps the sytanixCN string once the
                    ' Finally closes it. The earlier string is not restored, so later users of
                    ' SQLHelper.igisqlconnection see the switched one.
                    SQLHelper.igisqlconnection.ConnectionString = ConfigurationManager.AppSettings.Item("sytanixCN").ToString
                    SQLHelper.igisqlconnection.Open()
                End If
                With cmd
                    .Connection = SQLHelper.igisqlconnection
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "COM_LOOKUP_VALUES_INDEX_GET"

                End With
                Dim pr1 As SqlParameter = New SqlParameter("@Lookup_Name_ID", id)
                cmd.Parameters.Add(pr1)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

            Catch ex As Exception
                Throw ex
            Finally
                ' A connection that was open before the call ends up closed after it.
                If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                    SQLHelper.igisqlconnection.Close()
                End If
                da.Dispose()
                cmd.Dispose()
            End Try
            Return dt
        End If
    End Function

    ''' <summary>
    ''' Returns a reader over COM_LOOKUP_VALUES_GET. How long its connection stays open is up to
    ''' SQLHelper.ExecuteDataReader, and the caller owns the returned reader.
    ''' </summary>
    Public Function GetLookUpValues(ByVal id As Integer) As SqlDataReader

        Dim sp(0) As IDbDataParameter

        sp(0) = New SqlParameter("@Lookup_Name_ID", id)

        Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_LOOKUP_VALUES_GET", sp)

    End Function

    ''' <summary>
    ''' Runs the same procedure with the same parameter as GetLookUpValues, but returns a DataTable
    ''' instead of a reader.
    ''' </summary>
    Public Function GetLookUpValuesDt(ByVal id As Integer) As DataTable

        Dim sp(0) As IDbDataParameter

        sp(0) = New SqlParameter("@Lookup_Name_ID", id)


        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_LOOKUP_VALUES_GET", sp)

    End Function

    Public Function update_parameter(ByVal par_values As parameter_value_class) As Integer

        m_dept_command = New SqlCommand
        m_dept_command.CommandType = CommandType.StoredProcedure

        ' If the helper holds a transaction, it must belong to igisqlconnection, because
        ' SqlCommand refuses to execute with a transaction from another connection.
        m_dept_command.Transaction = SQLHelper.Transaction
        m_dept_command.Connection = SQLHelper.igisqlconnection


        If par_values.row_status = "Update" Then
            m_dept_command.CommandText = "COM_LOOKUP_VALUES_MST_UP_SP "
        ElseIf par_values.row_status = "DELETE" Then
            m_dept_command.CommandText = "COM_LOOKUP_VALUES_MST_DEL_SP"
        Else
            m_dept_command.CommandText = "COM_LOOKUP_VALUES_MST_INS_SP"

        End If

        ' Delete sends only the value id, the location id and @MESSAGE. Insert and update send the
        ' full row.
        If par_values.row_status <> "DELETE" Then

            With m_dept_command.Parameters

                .Add(New SqlParameter("@M_Lookup_Value_Id", SqlDbType.Int)).Value = par_values.lookup_Value_Id
                .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = par_values.location_Mst_Id
                .Add(New SqlParameter("@M_Lookup_Name_Code", SqlDbType.VarChar)).Value = par_values.lookup_Name_Code
                .Add(New SqlParameter("@M_Lookup_Id", SqlDbType.Int)).Value = par_values.lookup_Id
                .Add(New SqlParameter("@M_Lookup_Value_Name", SqlDbType.VarChar)).Value = par_values.lookup_Value_Name
                .Add(New SqlParameter("@M_Lookup_UK_Spelling", SqlDbType.VarChar)).Value = par_values.lookup_UK_Spelling
                .Add(New SqlParameter("@M_Lookup_Short_Name", SqlDbType.VarChar)).Value = par_values.lookup_Short_Name
                .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = par_values.rec_mod_count
                .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = par_values.modified_by
                .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = par_values.Machine_Name
                .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = par_values.entered_by
                .Add(New SqlParameter("@Global_Status", SqlDbType.VarChar)).Value = par_values.gloabl_status
                .Add(New SqlParameter("@Status", SqlDbType.VarChar)).Value = par_values.status
                ' Added without a value. The next block marks it as output so the procedure can
                ' write its result code into it.
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With

            With m_dept_command
                ' SqlParameterCollection falls back to a case-insensitive name match, so
                ' "@Message" finds the "@MESSAGE" added above.
                .Parameters("@Message").Direction = ParameterDirection.Output

            End With
            ' Opened only when Closed. An already-open connection is reused as it is, together
            ' with any transaction on it.
            If SQLHelper.igisqlconnection.State = ConnectionState.Closed Then
                SQLHelper.igisqlconnection.Open()
            End If
        Else
            With m_dept_command.Parameters

                .Add(New SqlParameter("@M_Lookup_Value_Id", SqlDbType.Int)).Value = par_values.lookup_Value_Id
                .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = par_values.location_Mst_Id


                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With

            With m_dept_command
                .Parameters("@Message").Direction = ParameterDirection.Output

            End With
            If SQLHelper.igisqlconnection.State = ConnectionState.Closed Then
                SQLHelper.igisqlconnection.Open()
            End If

        End If
        ' Exceptions from the procedure are not caught in this method and reach the caller
        ' directly.
        m_dept_command.ExecuteNonQuery()


        ' Maps @MESSAGE: -1 and positive values are returned as they are, and anything below -1
        ' becomes -2, so -7 gives -2 and 12 gives 12. These branches close the shared connection
        ' first. A message of 0 matches no branch, and the function ends with its default value 0.
        If CInt(m_dept_command.Parameters("@MESSAGE").Value) = -1 Then

            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                SQLHelper.igisqlconnection.Close()
            End If
            Return CInt(m_dept_command.Parameters("@MESSAGE").Value)
        ElseIf CInt(m_dept_command.Parameters("@MESSAGE").Value) = -1 Then
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                SQLHelper.igisqlconnection.Close()
            End If
            Return CInt(m_dept_command.Parameters("@MESSAGE").Value)

        ElseIf CInt(m_dept_command.Parameters("@MESSAGE").Value) < -1 Then
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                SQLHelper.igisqlconnection.Close()
            End If
            Return -2
        ElseIf CInt(m_dept_command.Parameters("@MESSAGE").Value) > 0 Then
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                SQLHelper.igisqlconnection.Close()
            End If
            Return CInt(m_dept_command.Parameters("@MESSAGE").Value)


        Else



        End If

    End Function

    Public Function update_parameter_global(ByVal par_values As parameter_value_class) As Integer

        m_dept_command = New SqlCommand
        m_dept_command.CommandType = CommandType.StoredProcedure

        ' The command runs outside SQLHelper.Transaction, which belongs to the shared connection.
        ' Each call builds a new connection from the sytanixCN setting instead of using
        ' SQLHelper.igisqlconnection.
        Dim sqlcon As SqlConnection = New SqlConnection(ConfigurationManager.AppSettings.Item("sytanixCN").ToString)
        m_dept_command.Connection = sqlcon

        If par_values.row_status = "Update" Then
            m_dept_command.CommandText = "COM_LOOKUP_VALUES_MST_UP_SP "
        ElseIf par_values.row_status = "DELETE" Then
            m_dept_command.CommandText = "COM_LOOKUP_VALUES_MST_DEL_SP"
        Else
            m_dept_command.CommandText = "COM_LOOKUP_VALUES_MST_INS_SP"

        End If

        If par_values.row_status <> "DELETE" Then

            With m_dept_command.Parameters

                .Add(New SqlParameter("@M_Lookup_Value_Id", SqlDbType.Int)).Value = par_values.lookup_Value_Id
                .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = par_values.location_Mst_Id
                .Add(New SqlParameter("@M_Lookup_Name_Code", SqlDbType.VarChar)).Value = par_values.lookup_Name_Code
                .Add(New SqlParameter("@M_Lookup_Id", SqlDbType.Int)).Value = par_values.lookup_Id
                .Add(New SqlParameter("@M_Lookup_Value_Name", SqlDbType.VarChar)).Value = par_values.lookup_Value_Name
                .Add(New SqlParameter("@M_Lookup_UK_Spelling", SqlDbType.VarChar)).Value = par_values.lookup_UK_Spelling
                .Add(New SqlParameter("@M_Lookup_Short_Name", SqlDbType.VarChar)).Value = par_values.lookup_Short_Name
                .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = par_values.rec_mod_count
                .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = par_values.modified_by
                .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = par_values.Machine_Name
                .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = par_values.entered_by
                ' @Status is still sent here, unlike in Update_Global_Parameter.
                .Add(New SqlParameter("@Status", SqlDbType.VarChar)).Value = par_values.status
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With

            With m_dept_command
                .Parameters("@Message").Direction = ParameterDirection.Output

            End With
            ' sqlcon was created closed a few lines above, so this check always opens it.
            If sqlcon.State = ConnectionState.Closed Then
                sqlcon.Open()
            End If
        Else
            With m_dept_command.Parameters

                .Add(New SqlParameter("@M_Lookup_Value_Id", SqlDbType.Int)).Value = par_values.lookup_Value_Id
                .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = par_values.location_Mst_Id


                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With

            With m_dept_command
                .Parameters("@Message").Direction = ParameterDirection.Output

            End With
            If sqlcon.State = ConnectionState.Closed Then
                sqlcon.Open()
            End If

        End If
        m_dept_command.ExecuteNonQuery()


        ' Uses the same mapping as update_parameter. Here the 0 case closes sqlcon and then
        ' reaches the explicit Return 0.
        If CInt(m_dept_command.Parameters("@MESSAGE").Value) = -1 Then
            If sqlcon.State = ConnectionState.Open Then
                sqlcon.Close()
            End If
            Return CInt(m_dept_command.Parameters("@MESSAGE").Value)


        ElseIf CInt(m_dept_command.Parameters("@MESSAGE").Value) = -1 Then

            If sqlcon.State = ConnectionState.Open Then
                sqlcon.Close()
            End If
            Return CInt(m_dept_command.Parameters("@MESSAGE").Value)

        ElseIf CInt(m_dept_command.Parameters("@MESSAGE").Value) < -1 Then
            If sqlcon.State = ConnectionState.Open Then
                sqlcon.Close()
            End If
            Return -2
        ElseIf CInt(m_dept_command.Parameters("@MESSAGE").Value) > 0 Then
            If sqlcon.State = ConnectionState.Open Then
                sqlcon.Close()
            End If
            Return CInt(m_dept_command.Parameters("@MESSAGE").Value)

        Else

            sqlcon.Close()

        End If

        Return 0
    End Function


    Public Function get_lookup_id(ByVal id As Integer, Optional ByVal glo As Boolean = False) As DataTable
        Dim da As SqlDataAdapter
        If glo = False Then
            Dim sp(0) As IDbDataParameter
            sp(0) = New SqlParameter("@Lookup_Id", id)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_LOOKUP_VALUES_MST_GET_COL_SP", sp)
        Else
            Dim dt As New DataTable
            Dim cmd As New SqlCommand
            Try
                ' Same switch as in get_index_values: the string changes only when the connection
                ' is open. A closed connection is filled using whatever string it already has.
                If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                    SQLHelper.igisqlconnection.Close()
                    SQLHelper.igisqlconnection.ConnectionString = ConfigurationManager.AppSettings.Item("sytanixCN").ToString
                    SQLHelper.igisqlconnection.Open()
                End If
                With cmd
                    .Connection = SQLHelper.igisqlconnection
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "COM_LOOKUP_VALUES_MST_GET_COL_SP"

                End With
                Dim pr1 As SqlParameter = New SqlParameter("@Lookup_Id", id)
                cmd.Parameters.Add(pr1)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

            Catch ex As Exception
                Throw ex
            Finally
                ' As in the other global reads, the shared connection ends closed and keeps any
                ' switched string.
                If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                    SQLHelper.igisqlconnection.Close()
                End If
                da.Dispose()
                cmd.Dispose()
            End Try
            Return dt
        End If

    End Function

    Public Function update_parameter_index(ByVal id As Integer, ByVal order As Integer, ByVal rec_mod_count As Integer, ByVal machingname As String, ByVal modify_by As String) As Integer
        Try

            m_dept_command = New SqlCommand
            m_dept_command.CommandType = CommandType.StoredProcedure
            m_dept_command.Transaction = SQLHelper.Transaction
            m_dept_command.Connection = SQLHelper.igisqlconnection
            m_dept_command.CommandText = "COM_DEPARTMENT_ORDER_UP_SP"
            With m_dept_command.Parameters

                .Add(New SqlParameter("@DEPT_MST_ID", SqlDbType.Int)).Value = id
                .Add(New SqlParameter("@Dept_order", SqlDbType.Int)).Value = order
                .Add(New SqlParameter("@Record_Modified_Count", SqlDbType.Int)).Value = rec_mod_count
                .Add(New SqlParameter("@Modified_by", SqlDbType.VarChar)).Value = modify_by
                .Add(New SqlParameter("@Machine_Name", SqlDbType.VarChar)).Value = machingname
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With
            With m_dept_command
                .Parameters("@Message").Direction = ParameterDirection.Output

            End With
            If SQLHelper.igisqlconnection.State = ConnectionState.Closed Then
                SQLHelper.igisqlconnection.Open()
            End If
            m_dept_command.ExecuteNonQuery()

            ' Assigning to the function name sets the return value. The method still goes on to
            ' close the shared connection afterwards.
            update_parameter_index = CInt(m_dept_command.Parameters("@MESSAGE").Value)
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                SQLHelper.igisqlconnection.Close()
            End If



        Catch ex As Exception
            ' The connection is closed first, then the bare Throw rethrows the original exception
            ' with its stack trace intact.
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                SQLHelper.igisqlconnection.Close()
            End If
            Throw

        End Try

    End Function

    Public Function update_parameter_index_real(ByVal id As Integer, ByVal order As Integer, ByVal rec_mod_count As Integer, ByVal machingname As String, ByVal modify_by As String) As Integer
        Try

            m_dept_command = New SqlCommand
            m_dept_command.CommandType = CommandType.StoredProcedure
            m_dept_command.Transaction = SQLHelper.Transaction
            m_dept_command.Connection = SQLHelper.igisqlconnection
            m_dept_command.CommandText = "COM_LOOKUP_VALUES_INDEX_SP"
            With m_dept_command.Parameters

                .Add(New SqlParameter("@Lookup_Value_Id", SqlDbType.Int)).Value = id
                .Add(New SqlParameter("@Lookup_Value_Order", SqlDbType.Int)).Value = order
                .Add(New SqlParameter("@Record_Modified_Count", SqlDbType.Int)).Value = rec_mod_count
                .Add(New SqlParameter("@Modified_by", SqlDbType.VarChar)).Value = modify_by
                .Add(New SqlParameter("@Machine_Name", SqlDbType.VarChar)).Value = machingname
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With
            With m_dept_command
                .Parameters("@Message").Direction = ParameterDirection.Output

            End With
            If SQLHelper.igisqlconnection.State = ConnectionState.Closed Then
                SQLHelper.igisqlconnection.Open()
            End If
            m_dept_command.ExecuteNonQuery()

            update_parameter_index_real = CInt(m_dept_command.Parameters("@MESSAGE").Value)
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                SQLHelper.igisqlconnection.Close()
            End If



        Catch ex As Exception
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                SQLHelper.igisqlconnection.Close()
            End If
            Throw

        End Try

    End Function


    ''' <summary>
    ''' This runs the same procedure as update_parameter_index_real, but on a new sytanixCN connection
    ''' and without SQLHelper.Transaction.
    ''' </summary>
    Public Function update_parameter_global_index_real(ByVal id As Integer, ByVal order As Integer, ByVal rec_mod_count As Integer, ByVal machingname As String, ByVal modify_by As String) As Integer
        ' Declared outside the Try so the Catch can reach it. It stays Nothing if the failure
        ' comes before the connection is built.
        Dim sqlcon As SqlConnection = Nothing
        Try

            m_dept_command = New SqlCommand
            m_dept_command.CommandType = CommandType.StoredProcedure

            ' This builds a new sytanixCN connection and leaves the shared
            ' SQLHelper.igisqlconnection as it is.
            sqlcon = New SqlConnection(ConfigurationManager.AppSettings.Item("sytanixCN").ToString)

            m_dept_command.Connection = sqlcon
            m_dept_command.CommandText = "COM_LOOKUP_VALUES_INDEX_SP"
            With m_dept_command.Parameters

                .Add(New SqlParameter("@Lookup_Value_Id", SqlDbType.Int)).Value = id
                .Add(New SqlParameter("@Lookup_Value_Order", SqlDbType.Int)).Value = order
                .Add(New SqlParameter("@Record_Modified_Count", SqlDbType.Int)).Value = rec_mod_count
                .Add(New SqlParameter("@Modified_by", SqlDbType.VarChar)).Value = modify_by
                .Add(New SqlParameter("@Machine_Name", SqlDbType.VarChar)).Value = machingname
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With
            With m_dept_command
                .Parameters("@Message").Direction = ParameterDirection.Output

            End With
            If sqlcon.State = ConnectionState.Closed Then
                sqlcon.Open()
            End If
            m_dept_command.ExecuteNonQuery()

            ' Returned unchanged, as in update_parameter_index_real.
            update_parameter_global_index_real = CInt(m_dept_command.Parameters("@MESSAGE").Value)
            If sqlcon.State = ConnectionState.Open Then
                sqlcon.Close()
            End If



        Catch ex As Exception
            If sqlcon IsNot Nothing Then
                ' SqlConnection.Close does not throw on a connection that never opened, so no
                ' state check is needed here.
                sqlcon.Close()
            End If
            Throw

        End Try

    End Function

    Public Function Update_Global_Parameter(ByVal par_values As parameter_value_class) As Integer

        m_dept_command = New SqlCommand
        m_dept_command.CommandType = CommandType.StoredProcedure

        ' This builds a new sytanixCN connection and leaves the shared SQLHelper.igisqlconnection
        ' as it is.
        Dim sqlcon As SqlConnection = New SqlConnection(ConfigurationManager.AppSettings.Item("sytanixCN").ToString)

        m_dept_command.Connection = sqlcon


        If par_values.row_status = "Update" Then
            m_dept_command.CommandText = "COM_LOOKUP_VALUES_MST_UP_SP "
        ElseIf par_values.row_status = "DELETE" Then
            m_dept_command.CommandText = "COM_LOOKUP_VALUES_MST_DEL_SP"
        Else
            m_dept_command.CommandText = "COM_LOOKUP_VALUES_MST_INS_SP"

        End If

        If par_values.row_status <> "DELETE" Then

            With m_dept_command.Parameters

                .Add(New SqlParameter("@M_Lookup_Value_Id", SqlDbType.Int)).Value = par_values.lookup_Value_Id
                .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = par_values.location_Mst_Id
                .Add(New SqlParameter("@M_Lookup_Name_Code", SqlDbType.VarChar)).Value = par_values.lookup_Name_Code
                .Add(New SqlParameter("@M_Lookup_Id", SqlDbType.Int)).Value = par_values.lookup_Id
                .Add(New SqlParameter("@M_Lookup_Value_Name", SqlDbType.VarChar)).Value = par_values.lookup_Value_Name
                .Add(New SqlParameter("@M_Lookup_UK_Spelling", SqlDbType.VarChar)).Value = par_values.lookup_UK_Spelling
                .Add(New SqlParameter("@M_Lookup_Short_Name", SqlDbType.VarChar)).Value = par_values.lookup_Short_Name
                .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = par_values.rec_mod_count
                .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = par_values.modified_by
                .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = par_values.Machine_Name
                .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = par_values.entered_by
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With

            With m_dept_command
                .Parameters("@Message").Direction = ParameterDirection.Output

            End With
            If sqlcon.State = ConnectionState.Closed Then
                sqlcon.Open()
            End If
        Else
            With m_dept_command.Parameters

                .Add(New SqlParameter("@M_Lookup_Value_Id", SqlDbType.Int)).Value = par_values.lookup_Value_Id
                .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = par_values.location_Mst_Id


                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With

            With m_dept_command
                .Parameters("@Message").Direction = ParameterDirection.Output

            End With
            If sqlcon.State = ConnectionState.Closed Then
                sqlcon.Open()
            End If

        End If
        m_dept_command.ExecuteNonQuery()


        ' Same @MESSAGE mapping as update_parameter. A message of 0 closes sqlcon and ends with
        ' the default return value 0.
        If CInt(m_dept_command.Parameters("@MESSAGE").Value) = -1 Then

            If sqlcon.State = ConnectionState.Open Then
                sqlcon.Close()
            End If
            Return CInt(m_dept_command.Parameters("@MESSAGE").Value)
        ElseIf CInt(m_dept_command.Parameters("@MESSAGE").Value) = -1 Then
            If sqlcon.State = ConnectionState.Open Then
                sqlcon.Close()
            End If
            Return CInt(m_dept_command.Parameters("@MESSAGE").Value)

        ElseIf CInt(m_dept_command.Parameters("@MESSAGE").Value) < -1 Then
            If sqlcon.State = ConnectionState.Open Then
                sqlcon.Close()
            End If
            Return -2
        ElseIf CInt(m_dept_command.Parameters("@MESSAGE").Value) > 0 Then
            If sqlcon.State = ConnectionState.Open Then
                sqlcon.Close()
            End If
            Return CInt(m_dept_command.Parameters("@MESSAGE").Value)


        Else

            sqlcon.Close()

        End If

    End Function


    ''' <summary>
    ''' Returns the first column of the first row from COM_LOOKUP_MST_GET_GROUP_ID, so a first cell
    ''' of 5 gives 5. Returns 0 when no row comes back.
    ''' </summary>
    Public Function Get_Group_id(ByVal id As Integer, Optional ByVal gloabal As Boolean = False) As Integer
        Dim group_id As Integer = 0
        Dim da As SqlDataAdapter
        If gloabal = False Then
            Dim sp(0) As IDbDataParameter
            sp(0) = New SqlParameter("@M_Lookup_Id", id)
            Dim dt As DataTable
            dt = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_LOOKUP_MST_GET_GROUP_ID", sp)
            If dt.Rows.Count > 0 Then
                group_id = CInt(dt.Rows(0)(0))
            End If
        Else
            Dim dt As New DataTable
            Dim cmd As New SqlCommand
            Try
                ' The connection string is switched to sytanixCN only when the shared connection is
                ' open. A closed connection keeps its current string.
                If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                    SQLHelper.igisqlconnection.Close()
                    SQLHelper.igisqlconnection.ConnectionString = ConfigurationManager.AppSettings.Item("sytanixCN").ToString
                    SQLHelper.igisqlconnection.Open()
                End If

                ' If the shared connection was open, it was already reopened above with the
                ' sytanixCN string before this call runs.
                SQLHelper.OpenConnection()
                With cmd
                    .Connection = SQLHelper.igisqlconnection
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "COM_LOOKUP_MST_GET_GROUP_ID"

                End With
                Dim pr1 As SqlParameter = New SqlParameter("@M_Lookup_Id", id)
                cmd.Parameters.Add(pr1)
                da = New SqlDataAdapter(cmd)
                da.Fill(dt)

            Catch ex As Exception
                Throw ex
            Finally
                If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                    SQLHelper.igisqlconnection.Close()
                End If
                da.Dispose()
                cmd.Dispose()
            End Try
            ' dt is read after the Finally, so its rows are still available even though the
            ' connection is closed.
            If dt.Rows.Count > 0 Then
                group_id = CInt(dt.Rows(0)(0))
            End If

        End If

        Return group_id

    End Function

    Public Function Delete_parar(ByVal s As String, ByVal STATUS As String, Optional global_par As Boolean = False) As Integer
        Dim str As String = s
        Dim values As String() = str.Split(","c)
        Dim val As String()
        Dim ret As Integer
        Dim sqlcon As SqlConnection = Nothing
        Dim sqltran As SqlTransaction = Nothing
        ' The helper transaction begins before the loop, and it and any global transaction are
        ' committed or rolled back once for all entries together.
        SQLHelper.BeginTransaction()
        If values.Length > 0 Then
            Try
                For i = 0 To values.Length - 1
                    val = values(i).Split("~"c)
                    ' The per-location path reuses the helper connection and transaction for every
                    ' entry. The global path builds one sytanixCN connection and transaction on
                    ' the first entry and keeps them for the rest.
                    If global_par = False Then
                        sqlcon = SQLHelper.igisqlconnection
                        sqltran = SQLHelper.Transaction
                    ElseIf sqlcon Is Nothing Then
                        sqlcon = New SqlConnection(ConfigurationManager.AppSettings.Item("sytanixCN").ToString)
                        sqlcon.Open()
                        sqltran = sqlcon.BeginTransaction()
                    End If

                    m_dept_command = New SqlCommand
                    m_dept_command.CommandType = CommandType.StoredProcedure
                    m_dept_command.Connection = sqlcon
                    m_dept_command.Transaction = sqltran
                    m_dept_command.CommandText = "COM_LOOKUP_VALUES_UPDATE_STATUS_SP"
                    With m_dept_command.Parameters

                        ' val(0) is passed as a string, so the id part is not checked as a number
                        ' here.
                        .Add(New SqlParameter("@lOOKUP_VALUES_IDS", SqlDbType.VarChar)).Value = val(0)

                        .Add(New SqlParameter("@STATUS", SqlDbType.VarChar)).Value = STATUS
                        ' The stored count is sent one higher. An entry with no ~ part, or with a
                        ' non-numeric count, throws here and ends in the rollback path.
                        .Add(New SqlParameter("@RECORD_MODIFY_COUNT", SqlDbType.Int)).Value = CInt(val(1)) + 1
                        .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

                    End With
                    With m_dept_command
                        .Parameters("@Message").Direction = ParameterDirection.Output

                    End With
                    If sqlcon.State = ConnectionState.Closed Then
                        sqlcon.Open()
                    End If
                    m_dept_command.ExecuteNonQuery()
                    ' ret is overwritten on each pass, so only the last entry's message reaches
                    ' the caller. A failure code from an earlier entry does not stop the loop.
                    ret = CInt(m_dept_command.Parameters("@MESSAGE").Value)
                Next
                ' The global transaction is committed before the helper one. Both are committed on
                ' the global path, even though no command there used the helper transaction.
                If global_par = True Then
                    sqltran.Commit()
                    sqlcon.Close()
                End If
                SQLHelper.CommitTransaction()
                Return ret

            Catch ex As Exception
                ' Closing the global connection discards its uncommitted transaction, so no
                ' explicit rollback is issued for it. The exception is not rethrown; the caller
                ' only sees -1.
                If global_par = True AndAlso sqlcon IsNot Nothing Then
                    sqlcon.Close()
                End If
                SQLHelper.RollbackTransaction()
                Return -1
            End Try
        Else

        End If


        Return 0

    End Function


End Class
