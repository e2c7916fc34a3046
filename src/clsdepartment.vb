' Provides data access for departments through SQL Server stored procedures. It saves a department
' together with its email rows and screen links, reads departments, emails, screens and locations,
' checks codes and display order, and deletes departments or emails. insert_update starts a
' SQLHelper transaction and calls insert_update_department first. That call's @MESSAGE output
' becomes the department id passed to Insert_update_email and then to Insert_update_screen, and
' any result of zero or below rolls back all three steps. Every writer shares the m_dept_command
' field and SQLHelper's connection and transaction. delete_email, Delete_department,
' update_department_order and check_status open and close the shared connection themselves.
Imports System.Data.SqlClient

Public Class clsdepartment
    ''' <summary>
    ''' Holds the command of whichever method is running. Every method that uses it assigns a new
    ''' SqlCommand first, so no method reads a command another one left behind. Calls on one
    ''' instance therefore have to run one after another.
    ''' </summary>
    Dim m_dept_command As SqlCommand
    ''' <summary>
    ''' Carries one department row into the save, order and search methods. insert_update_department
    ''' and update_dept_order_status read it, and search_department uses only dept_loc_id.
    ''' check_dept_order_status uses dept_id, dept_order and dept_loc_id.
    ''' </summary>
    Public Structure department_class
        Public dept_id As Integer
        Public dept_loc_id As Integer
        Public dept_code As String
        Public dept_name As String
        Public dept_phone1 As String
        Public dept_phone2 As String
        Public dept_fax As String
        Public dept_mobile As String
        Public dept_default_flag As Char
        Public dept_order As Integer
        Public dept_contact_person As String
        Public record_modify_count As Integer
        Public dept_enter_by As String
        Public dept_enter_on As DateTime
        Public dept_modify_by As String
        Public dept_modify_on As DateTime
        Public dept_machine_name As String
        ''' <summary>
        ''' "INSERT" or "UPDATE" picks the procedure in insert_update_department. insert_update also
        ''' hands this value to Insert_update_screen, where "UPDATE" and "DELETE" clear the existing
        ''' screen links.
        ''' </summary>
        Public row_status As String
    End Structure
    ''' <summary>
    ''' Carries one email row for Insert_update_email. Its dept_id field is not sent; the id
    ''' produced by the department save is sent instead.
    ''' </summary>
    Public Structure department_email_class
        Public dept_email_id As Integer
        Public dept_location_id As Integer
        Public dept_id As Integer
        Public email_name As String
        Public email_address As String
        Public record_count As Integer
        Public enter_by As String
        Public enter_on As DateTime
        Public modify_by As String
        Public modify_on As String
        Public maching_name As String
        ''' <summary>
        ''' "DELETE", "INSERT" or "UPDATE" chooses both the parameter set and the procedure for this
        ''' row.
        ''' </summary>
        Public row_status As String
    End Structure
    ''' <summary>
    ''' Carries one department-to-screen link. Only screen_id, location_id, enter_by and
    ''' maching_name reach the database.
    ''' </summary>
    Public Structure department_screen
        Public dept_id As Integer
        Public screen_id As Integer
        Public location_id As Integer
        Public enter_by As String
        Public enter_on As DateTime
        Public modify_by As String
        Public modify_on As String
        Public maching_name As String
    End Structure

    ''' <summary>
    ''' Saves the department, then its emails, then its screen links, all in one transaction. A
    ''' result of zero or below from any step is returned as it stands, after a rollback. Exceptions
    ''' are rolled back and rethrown. dept_email_class and dept_screen must hold
    ''' department_email_class and department_screen items respectively.
    ''' </summary>
    Public Function insert_update(ByVal dept_class As department_class, ByVal dept_email_class As Collection, ByRef dept_screen As Collection) As Integer
        Dim MESSAGE As Integer = 0
        Dim MESSAGEEMAIL As Integer
        Dim MESSAGESCREEN As Integer
        Dim department_id As Integer = 0
        Try
            ' Must come first, because each helper attaches SQLHelper.Transaction to its command.
            SQLHelper.BeginTransaction()
            'insert/update department
            MESSAGE = insert_update_department(dept_class)
            ' Zero counts as failure here as well as negatives. That covers -2 and -4 from
            ' insert_update_department and any non-positive message from the procedure.
            If MESSAGE <= 0 Then
                SQLHelper.RollbackTransaction()
                Return MESSAGE
            End If
            'insert/update department email

            MESSAGEEMAIL = Insert_update_email(dept_email_class, MESSAGE)
            If MESSAGEEMAIL <= 0 Then
                SQLHelper.RollbackTransaction()
                Return MESSAGEEMAIL
            End If
            ' Screen links get the same id as the emails, plus the parent's row_status and
            ' location id.
            MESSAGESCREEN = Insert_update_screen(dept_screen, MESSAGE, dept_class.row_status, dept_class.dept_loc_id)
            If MESSAGESCREEN <= 0 Then
                SQLHelper.RollbackTransaction()
                Return MESSAGESCREEN
            End If
            SQLHelper.CommitTransaction()
            ' After the commit, the caller receives the email step's value, which is 1 when there
            ' were no email rows. The department message is not returned here.
            Return MESSAGEEMAIL

        Catch ex As Exception
            SQLHelper.RollbackTransaction()
            Throw ex
        End Try
    End Function

    Public Function insert_update_department(ByVal dept_class As department_class) As Integer
        Dim MESSAGE As Integer
        Try
            m_dept_command = New SqlCommand
            m_dept_command.Transaction = SQLHelper.Transaction
            m_dept_command.Connection = SQLHelper.igisqlconnection
            m_dept_command.CommandType = CommandType.StoredProcedure
            ' Any other row_status leaves CommandText empty. ExecuteNonQuery then throws, and the
            ' catch turns that into -4.
            If dept_class.row_status = "INSERT" Then
                m_dept_command.CommandText = "COM_DEPARTMENT_MST_INS_SP"
            ElseIf dept_class.row_status = "UPDATE" Then
                m_dept_command.CommandText = "COM_DEPARTMENT_MST_UP_SP"
            End If
            If update_parameter_department(m_dept_command, dept_class) = 1 Then
                m_dept_command.ExecuteNonQuery()
                ' The output parameter is only filled once the procedure has run, so it must be
                ' read after ExecuteNonQuery.
                MESSAGE = CInt(m_dept_command.Parameters("@MESSAGE").Value)
                m_dept_command.Dispose()
                m_dept_command = Nothing
            Else
                Return -2
            End If
        Catch ex As Exception
            MESSAGE = -4
        End Try
        Return MESSAGE
    End Function

    ''' <summary>
    ''' Adds fourteen input parameters and one output parameter to comm, then returns 1. dept_order
    ''' and the enter_on/modify_on dates are not sent.
    ''' </summary>
    Public Function update_parameter_department(ByRef comm As SqlCommand, ByVal dept_class As department_class) As Integer
        With comm.Parameters
            .Add(New SqlParameter("@M_Dept_Mst_Id", SqlDbType.Int)).Value = dept_class.dept_id
            .Add(New SqlParameter("@M_Dept_Code", SqlDbType.VarChar)).Value = FormatCharData(dept_class.dept_code).ToString
            .Add(New SqlParameter("@M_Dept_Name", SqlDbType.VarChar)).Value = FormatCharData(dept_class.dept_name).ToString
            .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = dept_class.dept_loc_id
            .Add(New SqlParameter("@M_Phone1", SqlDbType.VarChar)).Value = FormatCharData(dept_class.dept_phone1).ToString
            .Add(New SqlParameter("@M_Phone2", SqlDbType.VarChar)).Value = FormatCharData(dept_class.dept_phone2).ToString
            .Add(New SqlParameter("@M_Fax", SqlDbType.VarChar)).Value = FormatCharData(dept_class.dept_fax).ToString
            .Add(New SqlParameter("@M_Mobile", SqlDbType.VarChar)).Value = FormatCharData(dept_class.dept_mobile).ToString
            .Add(New SqlParameter("@M_Default_Flag", SqlDbType.Char)).Value = dept_class.dept_default_flag
            .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = dept_class.record_modify_count
            .Add(New SqlParameter("@M_Contact_Person", SqlDbType.VarChar)).Value = FormatCharData(dept_class.dept_contact_person)
            .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = FormatCharData(dept_class.dept_enter_by)
            .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = FormatCharData(dept_class.dept_modify_by)
            .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = FormatCharData(dept_class.dept_machine_name)
            ' No value is given here; the direction is set to Output just below, so the procedure
            ' fills it.
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        comm.Parameters("@MESSAGE").Direction = ParameterDirection.Output
        Return 1
    End Function
    ''' <summary>
    ''' Writes each email row in turn with its own command, all under the shared transaction.
    ''' dept_id is the id returned by the department save.
    ''' </summary>
    Public Function Insert_update_email(ByVal dept_email_class As Collection, ByVal dept_id As Integer) As Integer
        Dim dept_email_class1 As department_email_class
        Try
            ' An empty collection counts as success (1), as in Insert_update_screen.
            Insert_update_email = 1
            ' Each item is converted to department_email_class. An item of another type raises an
            ' exception and the function ends with -4.
            For Each dept_email_class1 In dept_email_class
                m_dept_command = New SqlCommand
                m_dept_command.Transaction = SQLHelper.Transaction
                m_dept_command.Connection = SQLHelper.igisqlconnection
                m_dept_command.CommandType = CommandType.StoredProcedure
                ' The parameters are added before CommandText is chosen. A row_status outside the
                ' three handled values leaves the text empty, so ExecuteNonQuery throws and the
                ' result is -4.
                If Inert_update_email_parameter(dept_email_class1, dept_id, m_dept_command) = 1 Then
                    If dept_email_class1.row_status = "DELETE" Then
                        m_dept_command.CommandText = "COM_DEPARTMENT_EMAIL_MST_DEL_SP"
                    ElseIf dept_email_class1.row_status = "INSERT" Then
                        m_dept_command.CommandText = "COM_DEPARTMENT_EMAIL_MST_INS_SP"
                    ElseIf dept_email_class1.row_status = "UPDATE" Then
                        m_dept_command.CommandText = "COM_DEPARTMENT_EMAIL_MST_UP_SP"
                    End If
                    m_dept_command.ExecuteNonQuery()
                    ' Each row overwrites the result, so only the last row's message reaches the
                    ' caller. A refused row stops the loop and its message is returned.
                    Insert_update_email = CInt(m_dept_command.Parameters("@MESSAGE").Value)
                    m_dept_command.Dispose()
                    m_dept_command = Nothing
                    If Insert_update_email <= 0 Then
                        Exit Function
                    End If
                Else
                    ' -2 means parameter setup did not report 1. The loop stops before running
                    ' that row.
                    Insert_update_email = -2
                    Exit Function
                End If
            Next
        Catch ex As Exception
            ' Rows written before the failure stay in the transaction. insert_update rolls them
            ' back when it sees -4.
            Insert_update_email = -4
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the department's screen links. For UPDATE or DELETE it first deletes the existing
    ''' links, then inserts one row per item unless the status is DELETE. It returns 1 when
    ''' dept_screen is empty, the last insert's affected-row count otherwise, and -1 on any
    ''' exception.
    ''' </summary>
    Public Function Insert_update_screen(ByRef dept_screen As Collection, ByVal dept_id As Integer, ByVal status As String, ByVal dept_loc_id As Integer) As Integer
        Dim dept_email_class1 As department_screen
        Try
            ' Runs before the inserts so an update ends up with exactly the submitted links. Its
            ' @MESSAGE output is not checked.
            If status = "UPDATE" Or status = "DELETE" Then
                m_dept_command = New SqlCommand
                m_dept_command.Transaction = SQLHelper.Transaction
                m_dept_command.Connection = SQLHelper.igisqlconnection
                m_dept_command.CommandType = CommandType.StoredProcedure
                m_dept_command.CommandText = "CTL_DEPT_TO_SCREEN_DEL_SP"
                With m_dept_command.Parameters
                    .Add(New SqlParameter("@Department_Id", SqlDbType.Int)).Value = dept_id
                    ' The delete is scoped by the parent department's location, whereas the
                    ' inserts below use each item's own location_id.
                    .Add(New SqlParameter("@Location_Mst_Id", SqlDbType.VarChar)).Value = dept_loc_id
                    .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
                End With
                m_dept_command.Parameters("@MESSAGE").Direction = ParameterDirection.Output
                m_dept_command.ExecuteNonQuery()
                m_dept_command.Dispose()
                m_dept_command = Nothing
            End If
            If dept_screen.Count > 0 Then

                ' A DELETE with links in dept_screen inserts nothing and sets no result, so the
                ' Integer default of 0 is returned.
                If Not status = "DELETE" Then
                    For Each dept_email_class1 In dept_screen
                        m_dept_command = New SqlCommand
                        m_dept_command.Transaction = SQLHelper.Transaction
                        m_dept_command.Connection = SQLHelper.igisqlconnection
                        m_dept_command.CommandType = CommandType.StoredProcedure

                        m_dept_command.CommandText = "CTL_DEPT_TO_SCREEN_INS_SP"
                        With m_dept_command.Parameters
                            .Add(New SqlParameter("@Department_Id", SqlDbType.Int)).Value = dept_id
                            .Add(New SqlParameter("@Screen_Id", SqlDbType.VarChar)).Value = dept_email_class1.screen_id
                            .Add(New SqlParameter("@Location_Mst_Id", SqlDbType.VarChar)).Value = dept_email_class1.location_id
                            .Add(New SqlParameter("@Entered_by", SqlDbType.VarChar)).Value = dept_email_class1.enter_by
                            ' @Modified_by is given the item's enter_by, since the structure's
                            ' modify_by is not used here.
                            .Add(New SqlParameter("@Modified_by", SqlDbType.VarChar)).Value = dept_email_class1.enter_by
                            .Add(New SqlParameter("@Machine_Name", SqlDbType.VarChar)).Value = dept_email_class1.maching_name
                            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
                        End With

                        m_dept_command.Parameters("@MESSAGE").Direction = ParameterDirection.Output
                        ' Holds the ExecuteNonQuery return, not the @MESSAGE output. Each pass
                        ' overwrites it, so only the last insert's count comes back.
                        Insert_update_screen = m_dept_command.ExecuteNonQuery()
                        m_dept_command.Dispose()
                        m_dept_command = Nothing

                    Next
                End If

            Else
                Return 1
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function
    Public Function Inert_update_email_parameter(ByVal dept_email_class As department_email_class, ByVal dept_id As Integer, ByRef comm As SqlCommand) As Integer
        With comm.Parameters
            If dept_email_class.row_status = "DELETE" Then
                .Add(New SqlParameter("@M_Dept_Email_Id", SqlDbType.Int)).Value = dept_email_class.dept_email_id
                .Add(New SqlParameter("@IDS", SqlDbType.VarChar)).Value = ""
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
            Else
                .Add(New SqlParameter("@M_Dept_Email_Id", SqlDbType.Int)).Value = dept_email_class.dept_email_id
                .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = dept_email_class.dept_location_id
                .Add(New SqlParameter("@M_Dept_Mst_Id", SqlDbType.Int)).Value = dept_id
                .Add(New SqlParameter("@M_Email_Name", SqlDbType.VarChar)).Value = dept_email_class.email_name
                .Add(New SqlParameter("@M_Email_Address", SqlDbType.VarChar)).Value = dept_email_class.email_address
                .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = dept_email_class.record_count
                .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = dept_email_class.enter_by
                .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = dept_email_class.modify_by
                .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = dept_email_class.maching_name
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
            End If
        End With
        comm.Parameters("@MESSAGE").Direction = ParameterDirection.Output
        Return 1
    End Function
    ''' <summary>
    ''' Lists departments for one location through SQLHelper. Any exception yields Nothing.
    ''' </summary>
    Public Function search_department(ByVal dept_class As department_class) As DataTable
        Dim param(0) As System.Data.IDbDataParameter
        Try

            param(0) = New SqlParameter("@dept_location_id", dept_class.dept_loc_id)
            Return SQLHelper.ExecuteDataTable(System.Data.CommandType.StoredProcedure, "COM_DEPARTMENT_MST_GET_SP", param)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads one department by id as a SqlDataReader. Any exception yields Nothing.
    ''' </summary>
    Public Function Get_department(ByVal dept_id As Integer) As SqlDataReader
        Dim param(0) As System.Data.IDbDataParameter
        Try
            param(0) = New SqlParameter("@dept_mst_id", dept_id)
            Return SQLHelper.ExecuteDataReader(System.Data.CommandType.StoredProcedure, "COM_DEPARTMENT_MST_GET_SINGLE_SP", param)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Has no Try block, so a failure in SQLHelper reaches the caller as an exception.
    ''' </summary>
    Public Function get_email(ByVal dept_id As Integer) As DataTable
        Dim param(0) As System.Data.IDbDataParameter
        param(0) = New SqlParameter("@dept_mst_id", dept_id)
        Return SQLHelper.ExecuteDataTable(System.Data.CommandType.StoredProcedure, "COM_DEPARTMENT_EMAIL_MST_GET_SINGLE_SP", param)
    End Function
    ''' <summary>
    ''' Shared, so it can be called without an instance. Any exception yields Nothing.
    ''' </summary>
    Public Shared Function get_all_location() As SqlDataReader
        Try
            Return SQLHelper.ExecuteDataReader(System.Data.CommandType.StoredProcedure, "COM_GETALL_LOCATION")
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Checks the order and default-flag rule and then applies the status update, both in one
    ''' transaction. It commits and returns True only when the update reports success; otherwise it
    ''' rolls back and returns False. Exceptions are rolled back and rethrown.
    ''' </summary>
    Public Function Check_order(ByVal dept_class As department_class) As Boolean
        Dim id As Integer
        Try
            SQLHelper.BeginTransaction()
            If check_dept_order_status(dept_class, False) Then
                id = update_dept_order_status(dept_class)
            End If
            ' id starts at 0. A failed check therefore skips the update and falls to the rollback.
            If id > 0 Then
                SQLHelper.CommitTransaction()
                Return True
            Else
                SQLHelper.RollbackTransaction()
                Return False
            End If
        Catch ex As Exception
            SQLHelper.RollbackTransaction()
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Asks COM_DEPARTMENT_MST_CHECK_STATUS whether the department and order pass. status True runs
    ''' on the shared connection outside any transaction and closes it afterwards. status False
    ''' joins the current transaction and leaves the connection open.
    ''' </summary>
    Public Function check_dept_order_status(ByVal dept_class As department_class, ByVal status As Boolean) As Boolean
        Try
            m_dept_command = New SqlCommand
            m_dept_command.CommandType = CommandType.StoredProcedure
            If status = True Then SQLHelper.OpenConnection()
            m_dept_command.Connection = SQLHelper.igisqlconnection
            If status = False Then
                m_dept_command.Transaction = SQLHelper.Transaction
            End If
            m_dept_command.CommandText = "COM_DEPARTMENT_MST_CHECK_STATUS"
            With m_dept_command.Parameters
                .Add(New SqlParameter("@Dept_Mst_Id ", dept_class.dept_id))
                .Add(New SqlParameter("@Dept_order ", dept_class.dept_order))
                .Add(New SqlParameter("@location_Mst_id", dept_class.dept_loc_id))
                .Add(New SqlParameter("@Message", SqlDbType.Int))
            End With
            m_dept_command.Parameters("@Message").Direction = ParameterDirection.Output
            If status = True Then
                If m_dept_command.Connection.State = ConnectionState.Closed Then
                    m_dept_command.Connection.Open()
                End If
            End If
            m_dept_command.ExecuteNonQuery()
            If status = True Then
                If m_dept_command.Connection.State = ConnectionState.Open Then
                    m_dept_command.Connection.Close()
                End If
            End If
            ' An output above 1 means the check failed. For example, 2 returns False, while 1 or 0
            ' returns True.
            If CInt(CLng(m_dept_command.Parameters("@MESSAGE").Value)) > 1 Then
                m_dept_command.Dispose()
                m_dept_command = Nothing
                Return False
            End If
            m_dept_command.Dispose()
            m_dept_command = Nothing
            Return True
        Catch ex As Exception
            ' Nothing is returned after this cleanup, so an exception makes the function yield the
            ' Boolean default, False.
            If status = True Then
                If m_dept_command.Connection.State = ConnectionState.Open Then
                    m_dept_command.Connection.Close()
                End If
            End If
            m_dept_command.Dispose()
            m_dept_command = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Applies the status update inside the current transaction. It returns 1 when the procedure
    ''' outputs 1 and -1 for any other output. Exceptions are not caught here; Check_order rolls
    ''' them back.
    ''' </summary>
    Public Function update_dept_order_status(ByVal dept_class As department_class) As Integer
        m_dept_command = New SqlCommand
        m_dept_command.CommandType = CommandType.StoredProcedure
        m_dept_command.CommandText = "COM_DEPARTMENT_MST_UPDATE_STATUS"
        m_dept_command.Connection = SQLHelper.igisqlconnection
        m_dept_command.Transaction = SQLHelper.Transaction
        With m_dept_command.Parameters
            .Add(New SqlParameter("@Dept_Mst_Id ", dept_class.dept_id))
            .Add(New SqlParameter("@default_flg ", dept_class.dept_default_flag))
            .Add(New SqlParameter("@Modifycount  ", dept_class.record_modify_count))
            .Add(New SqlParameter("@Modified_by", SqlDbType.VarChar)).Value = FormatCharData(dept_class.dept_modify_by)
            .Add(New SqlParameter("@Machine_Name", SqlDbType.VarChar)).Value = FormatCharData(dept_class.dept_machine_name)
            .Add(New SqlParameter("@Message", SqlDbType.Int))
        End With
        m_dept_command.Parameters("@Message").Direction = ParameterDirection.Output
        m_dept_command.ExecuteNonQuery()
        If CInt(CLng(m_dept_command.Parameters("@MESSAGE").Value)) = 1 Then
            Return CInt(CLng(m_dept_command.Parameters("@MESSAGE").Value))
        Else
            m_dept_command.Dispose()
            m_dept_command = Nothing
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Checks whether an order is free in a location for a new department. It fills a
    ''' department_class with dept_id 0, the location and the order, then runs
    ''' check_dept_order_status on its own connection.
    ''' </summary>
    Public Function check_status(ByVal dep_roder As Integer, ByVal loc_id As Integer, ByVal defalt_flag As String) As Boolean

        Dim dept_class As department_class
        dept_class.dept_id = 0
        dept_class.dept_loc_id = loc_id
        dept_class.dept_order = dep_roder
        check_status = check_dept_order_status(dept_class, True)
    End Function
    ''' <summary>
    ''' Deletes the email rows named in mul_ids through one procedure call, opening the shared
    ''' connection if it is closed and closing it afterwards. A negative output becomes -1;
    ''' otherwise the output is returned.
    ''' </summary>
    Public Function delete_email(ByVal mul_ids As String) As Integer
        m_dept_command = New SqlCommand
        m_dept_command.CommandType = CommandType.StoredProcedure
        m_dept_command.Transaction = SQLHelper.Transaction
        m_dept_command.Connection = SQLHelper.igisqlconnection
        m_dept_command.CommandText = "COM_DEPARTMENT_EMAIL_MST_DEL_SP"
        With m_dept_command.Parameters
            .Add(New SqlParameter("@IDS", SqlDbType.VarChar)).Value = FormatCharData(mul_ids.ToString)
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        m_dept_command.Parameters("@Message").Direction = ParameterDirection.Output
        If SQLHelper.igisqlconnection.State = ConnectionState.Closed Then
            SQLHelper.igisqlconnection.Open()
        End If
        Try
            m_dept_command.ExecuteNonQuery()
        Catch ex As Exception
            m_dept_command.Dispose()
            m_dept_command = Nothing
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                SQLHelper.igisqlconnection.Close()
            End If
            ' Rethrows the original exception after cleanup, keeping its stack trace.
            Throw
        End Try
        If CInt(m_dept_command.Parameters("@MESSAGE").Value) < 0 Then
            m_dept_command.Dispose()
            m_dept_command = Nothing
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                SQLHelper.igisqlconnection.Close()
            End If
            Return -1
        Else
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                SQLHelper.igisqlconnection.Close()
            End If
            Return CInt(m_dept_command.Parameters("@MESSAGE").Value)
        End If
    End Function
    ''' <summary>
    ''' Deletes one department, opening the shared connection if needed and closing it on every
    ''' path. It returns the procedure output when that is zero or more, -2 when the output is -2,
    ''' and -1 for any other negative. Execution errors are rethrown after cleanup.
    ''' </summary>
    Public Function Delete_department(ByVal dept_id As Integer) As Integer
        m_dept_command = New SqlCommand
        m_dept_command.CommandType = CommandType.StoredProcedure
        m_dept_command.Transaction = SQLHelper.Transaction
        m_dept_command.Connection = SQLHelper.igisqlconnection
        m_dept_command.CommandText = "COM_DEPARTMENT_MST_DEL_SP"
        With m_dept_command.Parameters
            .Add(New SqlParameter("@M_Dept_Mst_Id", SqlDbType.Int)).Value = dept_id
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        m_dept_command.Parameters("@Message").Direction = ParameterDirection.Output
        If SQLHelper.igisqlconnection.State = ConnectionState.Closed Then
            SQLHelper.igisqlconnection.Open()
        End If
        Try
            m_dept_command.ExecuteNonQuery()
        Catch ex As Exception
            m_dept_command.Dispose()
            m_dept_command = Nothing
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                SQLHelper.igisqlconnection.Close()
            End If
            Throw
        End Try
        If CInt(m_dept_command.Parameters("@MESSAGE").Value) < 0 Then
            ' -2 is the only negative code passed through unchanged, so callers can tell it apart
            ' from other refusals.
            If CInt(m_dept_command.Parameters("@MESSAGE").Value) = -2 Then
                m_dept_command.Dispose()
                m_dept_command = Nothing
                If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                    SQLHelper.igisqlconnection.Close()
                End If
                Return -2
            Else
                m_dept_command.Dispose()
                m_dept_command = Nothing
                If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                    SQLHelper.igisqlconnection.Close()
                End If
                Return -1
            End If
        Else
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                SQLHelper.igisqlconnection.Close()
            End If
            Return CInt(m_dept_command.Parameters("@MESSAGE").Value)
        End If
    End Function
    ''' <summary>
    ''' Returns all screens from SQLHelper, or Nothing on any exception.
    ''' </summary>
    Public Function fn_Get_Screen() As DataTable
        Dim dt_Screen As DataTable
        Try
            dt_Screen = New DataTable

            ' Replaces the empty table made above with the one SQLHelper returns.
            dt_Screen = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SEC_SCREEN_ADMIN_GET_SP")
            Return dt_Screen
        Catch ex As Exception
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Returns the screens linked to a department in one location, or Nothing on any exception.
    ''' </summary>
    Public Function fn_Get_Dept_Screen(ByVal dept_id As Integer, ByVal Location_Id As Integer) As DataTable
        Dim Param(1) As IDbDataParameter
        Dim Dt_depscr As DataTable
        Try
            Param(0) = New SqlParameter("@Department_Id", dept_id)
            Param(1) = New SqlParameter("@Location_Mst_Id", Location_Id)
            Dt_depscr = New DataTable
            Dt_depscr = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "CTL_DEPT_TO_SCREEN_GET_SP", Param)
            Return Dt_depscr
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the integer in the first cell that COM_DEPARTMENT_MST_CHECK_CODE_I produces for the
    ''' code and name. A missing table, a table with no rows, or any other exception all end up as
    ''' 0.
    ''' </summary>
    Public Function Check_dept_code(ByVal code As String, ByVal name As String) As Integer
        Dim param(1) As System.Data.IDbDataParameter
        Try
            param(0) = New SqlParameter("@CODE", code)
            param(1) = New SqlParameter("@NAME", name)
            Dim dt_role As New DataTable
            dt_role = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_DEPARTMENT_MST_CHECK_CODE_I", param)
            If Not dt_role Is Nothing Then
                ' Rows(0) throws when the table is empty, which the catch turns into 0.
                Check_dept_code = CInt(dt_role.Rows(0)(0).ToString)
                Exit Function
            End If
            dt_role.Dispose()
        Catch ex As Exception
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' Runs query as plain SQL text through SQLHelper. Both branches pass it on unchanged, so an
    ''' empty query reaches the helper too.
    ''' </summary>
    Public Function Get_order_department(ByVal query As String) As DataTable
        If Not query = "" Then


            Return SQLHelper.ExecuteDataTable(CommandType.Text, query)
        Else

            Return SQLHelper.ExecuteDataTable(CommandType.Text, query)

        End If
    End Function
    Public Function update_department_order(ByVal id As Integer, ByVal order As Integer, ByVal rec_mod_count As Integer, ByVal machingname As String, ByVal modify_by As String)
        Dim result As Integer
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
                .Add(New SqlParameter("@Modified_by ", SqlDbType.VarChar)).Value = modify_by
                .Add(New SqlParameter("@Machine_Name", SqlDbType.VarChar)).Value = machingname
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
            End With
            m_dept_command.Parameters("@Message").Direction = ParameterDirection.Output
            ' Opens the shared connection only when it is closed, so an already open connection is
            ' reused.
            If SQLHelper.igisqlconnection.State = ConnectionState.Closed Then
                SQLHelper.igisqlconnection.Open()
            End If
            m_dept_command.ExecuteNonQuery()
            result = CInt(m_dept_command.Parameters("@MESSAGE").Value)
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                SQLHelper.igisqlconnection.Close()
            End If
        Catch ex As Exception

        End Try
        Return result
    End Function
End Class
