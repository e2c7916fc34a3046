' Reads employee lookup lists and employee records through SQLHelper stored procedures, and saves
' one employee with its addresses, misc numbers and level history as a single SQLHelper
' transaction. A save goes through Insert_update_Employee or Add_Employee. These call
' insert_update_emp_mst first, because the id it returns keys every child row, and then the
' address, misc-number and level loops in that order. Each write step builds its command in the
' shared m_emp_command field, fills it through a matching Update_*_parameter method, runs it and
' reads the integer @MESSAGE output. A negative result stops the save and rolls the transaction
' back; -2 means the parameters could not be built and -4 means an exception was caught.
Imports CALRIVEX.clsAuditTrail
Public Class clsEmployee
    Private m_emp_command As SqlClient.SqlCommand
    ''' <summary>
    ''' Returns a reader over lookup values for the location, chosen by the fixed lookup id 9. The
    ''' caller owns the open reader and must close it. The Catch only rethrows.
    ''' </summary>
    Public Function Get_All_Designation(ByVal id As Integer) As SqlClient.SqlDataReader
        Try
            Dim arrParam(1) As IDbDataParameter
            arrParam(0) = New SqlClient.SqlParameter("@locationid", id)
            arrParam(1) = New SqlClient.SqlParameter("@lookupId", 9)
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_LOOKUP__VALUES_MST_GET_SP", arrParam)
        Catch ex As Exception
            Throw ex

        End Try
    End Function
    ''' <summary>
    ''' Loads every department row for the given location into a DataTable, so the result needs no
    ''' open connection after the call.
    ''' </summary>
    Public Function Get_All_Department(ByVal id As Integer) As DataTable
        Try
            Dim arrParam(0) As IDbDataParameter
            arrParam(0) = New SqlClient.SqlParameter("@loc_id", id)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_DEPARTMENT_MST_GET_ALL", arrParam)
        Catch ex As Exception
            Throw ex

        End Try
    End Function
    ''' <summary>
    ''' Filters employees by location, first name, last name and department. The procedure receives
    ''' all four values exactly as given, and how it treats blank or zero filters is decided there.
    ''' </summary>
    Public Function Search_Empoyee(ByVal loc_id As Integer, ByVal fname As String, ByVal lname As String, ByVal dept_id As Integer) As DataTable
        Try
            Dim arrParam(3) As IDbDataParameter
            arrParam(0) = New SqlClient.SqlParameter("@loc_id", loc_id)
            arrParam(1) = New SqlClient.SqlParameter("@fname", fname)
            arrParam(2) = New SqlClient.SqlParameter("@lname", lname)
            arrParam(3) = New SqlClient.SqlParameter("@dept_id ", dept_id)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_EMP_MST_SEARCH", arrParam)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same lookup procedure as Get_All_Designation but with lookup id 27. It returns an open
    ''' reader that the caller must close.
    ''' </summary>
    Public Function GET_GRADER_CODE(ByVal loc_id As Integer) As SqlClient.SqlDataReader
        Try
            Dim arrParam(1) As IDbDataParameter
            arrParam(0) = New SqlClient.SqlParameter("@locationid", loc_id)
            arrParam(1) = New SqlClient.SqlParameter("@lookupId", 27)
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_LOOKUP__VALUES_MST_GET_SP", arrParam)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Passes lookup id 28 and the location. It adds the two parameters in the opposite order to
    ''' the other lookup calls, which only matters if the procedure matches parameters by position
    ''' rather than by name.
    ''' </summary>
    Public Function GET_QUALIFICATION(ByVal loc_id As Integer) As SqlClient.SqlDataReader
        Try
            Dim arrParam(1) As IDbDataParameter
            arrParam(0) = New SqlClient.SqlParameter("@lookupId", 28)
            arrParam(1) = New SqlClient.SqlParameter("@locationid", loc_id)
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_LOOKUP_VALUES_MST_GET_SP", arrParam)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function GET_CIVIAL_STATUS(ByVal loc_id As Integer) As SqlClient.SqlDataReader
        Try
            Dim arrParam(0) As IDbDataParameter
            arrParam(0) = New SqlClient.SqlParameter("@loc_id", loc_id)
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_GET_LIVING_STATUS", arrParam)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes no parameters and has no Try block, so any failure from SQLHelper reaches the caller
    ''' unchanged.
    ''' </summary>
    Public Function Get_country() As SqlClient.SqlDataReader
        Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_COUNTRY_MST_GET_SP")
    End Function
    ''' <summary>
    ''' Runs the same procedure as Get_country but returns a DataTable, for callers that need the
    ''' rows after the connection is released.
    ''' </summary>
    Public Function Get_country_dt() As DataTable
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_COUNTRY_MST_GET_SP")
    End Function
    Public Function Get_city() As SqlClient.SqlDataReader
        Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "STP_FETCH_CITY")
    End Function
    ''' <summary>
    ''' Passes an empty string as the only city-name argument.
    ''' </summary>
    Public Function Get_city_dt() As DataTable
        Dim arrParam(0) As IDbDataParameter
        arrParam(0) = New SqlClient.SqlParameter("@CITY_NAME ", "")
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_CITY_MST_GET_SP", arrParam)
    End Function
    ''' <summary>
    ''' Reads prefixes from a dedicated procedure with no location filter. GET_PREFIX_dt instead
    ''' reads them through the lookup procedure with lookup id 3 and a location.
    ''' </summary>
    Public Function GET_PREFIX() As SqlClient.SqlDataReader
        Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_GET_PREFIX")
    End Function
    Public Function GET_PREFIX_dt(ByVal loc_id As Integer) As DataTable
        Dim arrParam(1) As IDbDataParameter
        arrParam(0) = New SqlClient.SqlParameter("@locationid", loc_id)
        arrParam(1) = New SqlClient.SqlParameter("@lookupId", 3)
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_LOOKUP_VALUES_MST_GET_SP", arrParam)
    End Function
    ''' <summary>
    ''' Lists misc-number types for the location, filtered by the employee screen id, so only types
    ''' tied to that screen come back.
    ''' </summary>
    Public Function Get_Mics_type(ByVal id As Integer) As DataTable
        Dim arrParam(1) As IDbDataParameter
        arrParam(0) = New SqlClient.SqlParameter("@loc_id", id)
        arrParam(1) = New SqlClient.SqlParameter("@SCREEN_ID", ScreenId.Employee)
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_MICS_TYPE_MST_GET_SCREEN_SP", arrParam)
    End Function


    ''' <summary>
    ''' Carries the employee master row into Update_Emp_class_parameter. row_status must be "INSERT"
    ''' or "UPDATE" to pick a procedure. Dates are strings, and an empty one is sent as SQL NULL.
    ''' </summary>
    Public Structure Employee_class

        Dim Emp_id As Integer
        Dim loc_id As Integer
        Dim Prefix As String
        Dim fname As String
        Dim lname As String
        Dim mname As String
        Dim dep_id As Integer
        Dim grader_id As Integer
        Dim Design_id As Integer
        Dim join_date As String
        Dim lev_date As String
        Dim qualificatin As Integer
        Dim gender_status As Char
        Dim previous_occu As String
        Dim civil_status As Integer
        Dim emp_photo As String
        Dim birth_date As String
        Dim birth_place As String
        Dim person_into As String
        Dim person_other As String
        Dim Partner_Prefix_Name As String
        Dim partner_fname As String
        Dim partner_lname As String
        Dim Partner_birth_date As String
        Dim Partner_birth_place As String
        Dim Partner_Occupation As String
        Dim Is_Partner_Workig As Char
        Dim Employee_Email As String
        ''' <summary>
        ''' Sent unchanged on the master row; only the level rows add one to this count before
        ''' sending it.
        ''' </summary>
        Dim Record_Modified_Count As Integer
        Dim Entered_by As String
        Dim Modified_by As String
        Dim Machine_Name As String
        Dim row_status As String
    End Structure
    ''' <summary>
    ''' One address row per collection item passed to insert_update_emp_add_mst. Its Employee_Mst_Id
    ''' is not sent: the id returned by the master insert is used instead, so new rows link to the
    ''' employee just saved.
    ''' </summary>
    Public Structure Employee_address
        Dim Emp_Add_Id As Integer
        Dim Employee_Mst_Id As Integer
        Dim Location_Mst_Id As Integer
        Dim Employee_Address_No As Integer
        Dim Address1 As String
        Dim Address2 As String
        Dim Address3 As String
        Dim City As String
        Dim State As String
        Dim Country As Integer
        Dim Zip_code As String
        Dim Tel1 As String
        Dim Tel2 As String
        Dim Fax As String
        Dim Mobile As String
        Dim Record_Modified_Count As Integer
        Dim Entered_by As String
        Dim Modified_by As String
        Dim Machine_Name As String
        Dim row_status As String
        Dim Employee_email As String
    End Structure
    ''' <summary>
    ''' One level-history row. row_status may also be "DELETE", which removes the row by
    ''' Emp_Level_Mst_Id instead of saving it.
    ''' </summary>
    Public Structure Employee_level
        Dim Emp_Level_Mst_Id As Integer
        Dim Employee_Mst_Id As Integer
        Dim Location_Mst_Id As Integer
        Dim Emp_Level_Id As Integer
        Dim From_Date As String
        Dim To_Date As String
        Dim Record_Modified_Count As Integer
        Dim Entered_by As String
        Dim Modified_by As String
        Dim Machine_Name As String
        Dim row_status As String
    End Structure
    ''' <summary>
    ''' One misc-number row. Empty Issue_Date or Expiry_Date strings are sent as SQL NULL.
    ''' </summary>
    Public Structure Employee_Misc_type
        Dim Employee_MiscNo_Id As Integer
        Dim Employee_Mst_Id As Integer
        Dim Location_Mst_Id As Integer
        Dim MiscNo_Type_Id As Integer
        Dim Misc_Number As String
        Dim Comments As String
        Dim Issue_Date As String
        Dim Expiry_Date As String
        Dim Record_Modified_Count As Integer
        Dim Entered_by As String
        Dim Modified_by As String
        Dim Machine_Name As String
        Dim row_status As String
    End Structure
    ''' <summary>
    ''' Mirrors an e-mail record for an employee; no method shown here reads or fills it.
    ''' </summary>
    Public Structure Employee_Email
        Dim Employee_Email_Id As Integer
        Dim Employee_Mst_Id As Integer
        Dim Location_Mst_Id As Integer
        Dim Email_Name As String
        Dim Emai_Address As String
        Dim Record_Modified_Count As Integer
        Dim Entered_by As String
        Dim Modified_by As String
        Dim Machine_Name As String
        Dim row_status As String
    End Structure

    ''' <summary>
    ''' Lists the level definitions for a location, unlike Get_Emp_level_Mst, which returns one
    ''' employee's level history.
    ''' </summary>
    Public Function Get_Emp_level_All(ByVal id As Integer) As DataTable
        Dim arrParam(0) As IDbDataParameter
        arrParam(0) = New SqlClient.SqlParameter("@loc_id ", id)
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_EMPLOYEE_LEVEL_GETALL_SP", arrParam)
    End Function
    ''' <summary>
    ''' Returns an open reader over a single employee's master data. The procedure name is passed
    ''' with a trailing space, exactly as written.
    ''' </summary>
    Public Function Get_Emp_details(ByVal empId As Integer) As SqlClient.SqlDataReader
        Try
            Dim arrParam(0) As IDbDataParameter
            arrParam(0) = New SqlClient.SqlParameter("@Emp_id", empId)
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_EMPLOYEE_MST_GET_SP ", arrParam)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function Get_Emp_Mics_Type(ByVal empid As Integer) As DataTable
        Try
            Dim arrParam(0) As IDbDataParameter
            arrParam(0) = New SqlClient.SqlParameter("@Emp_id", empid)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_EMP_MISC_NO_GET_SP", arrParam)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function Get_Emp_level_Mst(ByVal Emp_id As Integer) As DataTable
        Try
            Dim arrParam(0) As IDbDataParameter
            arrParam(0) = New SqlClient.SqlParameter("@Emp_id", Emp_id)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_EMP_LEVEL_MST_GET_SP", arrParam)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function Get_Emp_address(ByVal Emp_id As Integer) As DataTable
        Try
            Dim arrParam(0) As IDbDataParameter
            arrParam(0) = New SqlClient.SqlParameter("@Emp_mst_id", Emp_id)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_EMPLOYEE_ADDRESS_GET_SP", arrParam)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Takes no filter and returns every row the procedure gives for filling drop-down lists.
    ''' </summary>
    Public Function Get_emp_Mst() As DataTable
        Try
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_EMPLOYEE_MST_GET_DROP_SP")
        Catch ex As Exception
            Throw ex

        End Try
    End Function
    ''' <summary>
    ''' Returns the report rows for one employee as a DataTable.
    ''' </summary>
    Public Function getEmployee_Report(ByVal emp_Id As Integer) As DataTable
        Try
            Dim arrParam(0) As IDbDataParameter
            arrParam(0) = New SqlClient.SqlParameter("@Emp_Id", emp_Id)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_EMPLOYEE_GET_V_SP", arrParam)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Returns the misc-number report rows for one employee; it follows the same pattern as
    ''' getEmployee_Report with a different procedure.
    ''' </summary>
    Public Function getEmployee_MiscNoType_Report(ByVal emp_Id As Integer) As DataTable
        Try
            Dim arrParam(0) As IDbDataParameter
            arrParam(0) = New SqlClient.SqlParameter("@Emp_Id", emp_Id)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_EMPLOYEE_MISC_NO_TYPE_GET_V_SP", arrParam)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Saves the whole employee in one transaction and returns the employee id on success, or the
    ''' first failing code. The address, misc and level collections are 1-based VB Collections of
    ''' the matching structures. An exception that reaches the Catch is rethrown.
    ''' </summary>
    Public Function Insert_update_Employee(ByVal emp_class As Employee_class, ByVal Emp_add_col As Collection, ByVal Emp_mics As Collection, ByVal Emp_level As Collection) As Integer
        Try
            Dim record_count, Emp_id As Integer
            SQLHelper.BeginTransaction() 'starting the sql transaction
            Emp_id = insert_update_emp_mst(emp_class) 'INSERTION OF EMPLOYEE
            ' A master result of 0 counts as failure, while the child steps only fail below 0. An
            ' empty address collection therefore returns 0 and the save goes on.
            If Emp_id <= 0 Then 'IF ERROR OCCUR THEN ROLL BACK 
                SQLHelper.RollbackTransaction()
                Return Emp_id
            End If
            record_count = insert_update_emp_add_mst(Emp_add_col, Emp_id)
            If record_count < 0 Then
                SQLHelper.RollbackTransaction()
                Return record_count
            End If

            ' The misc step is skipped for an empty collection. An empty level collection still
            ' calls its loop, which returns 0 and passes.
            If Emp_mics.Count > 0 Then
                record_count = insert_update_emp_mics_type(Emp_mics, Emp_id)
                If record_count < 0 Then
                    SQLHelper.RollbackTransaction()
                    Return record_count
                End If
            End If

            record_count = insert_update_emp_level_mst(Emp_level, Emp_id)
            If record_count < 0 Then
                SQLHelper.RollbackTransaction()
                Return record_count
            End If
            ' The commit is reached only after all child steps return 0 or more, so the master row
            ' is never kept without its children.
            SQLHelper.CommitTransaction()
            Return Emp_id

        Catch ex As Exception
            Throw ex
        End Try


    End Function
    ''' <summary>
    ''' Follows the same steps as Insert_update_Employee.
    ''' </summary>
    Public Function Add_Employee(ByVal emp_class As Employee_class, ByVal Emp_add_col As Collection, ByVal Emp_mics As Collection, ByVal Emp_level As Collection) As Integer
        Try
            Dim record_count, Emp_id As Integer
            SQLHelper.BeginTransaction() 'starting the sql transaction
            Emp_id = insert_update_emp_mst(emp_class) 'INSERTION OF EMPLOYEE
            ' Here the return value is record_count, which has not been assigned yet and so is 0.
            ' Callers see 0 where Insert_update_Employee would return the master's code, such as
            ' -2 or -4.
            If Emp_id <= 0 Then 'IF ERROR OCCUR THEN ROLL BACK 
                SQLHelper.RollbackTransaction()
                Return record_count
            End If
            record_count = insert_update_emp_add_mst(Emp_add_col, Emp_id)
            If record_count < 0 Then
                SQLHelper.RollbackTransaction()
                Return record_count
            End If

            If Emp_mics.Count > 0 Then
                record_count = insert_update_emp_mics_type(Emp_mics, Emp_id)
                If record_count < 0 Then
                    SQLHelper.RollbackTransaction()
                    Return record_count
                End If
            End If

            record_count = insert_update_emp_level_mst(Emp_level, Emp_id)
            If record_count < 0 Then
                SQLHelper.RollbackTransaction()
                Return record_count
            End If
            SQLHelper.CommitTransaction()
            Return Emp_id

        Catch ex As Exception
            Throw ex


        End Try


    End Function
    Public Function insert_update_emp_mst(ByVal emp_class As Employee_class) As Integer
        Try
            m_emp_command = New SqlClient.SqlCommand
            ' The command joins SQLHelper's open transaction and connection. It never opens the
            ' connection itself, so BeginTransaction must come first.
            m_emp_command.Transaction = SQLHelper.Transaction
            m_emp_command.Connection = SQLHelper.igisqlconnection
            m_emp_command.CommandType = CommandType.StoredProcedure
            ' Any row_status other than "INSERT" or "UPDATE" leaves CommandText empty.
            ' ExecuteNonQuery then throws, and the Catch returns -4.
            If emp_class.row_status = "INSERT" Then
                m_emp_command.CommandText = "COM_EMPLOYEE_MST_INS_SP"
            ElseIf emp_class.row_status = "UPDATE" Then
                m_emp_command.CommandText = "COM_EMPLOYEE_MST_UP_SP"

            End If
            ' Update_Emp_class_parameter returns 0 when building a parameter throws, for example
            ' on an unparsable date, and that is turned into -2 here.
            If (Update_Emp_class_parameter(emp_class, m_emp_command) = 1) Then

                m_emp_command.ExecuteNonQuery()
                ' If the procedure leaves @MESSAGE unset, Value is DBNull and CType throws, so the
                ' result becomes -4.
                insert_update_emp_mst = CType(m_emp_command.Parameters("@MESSAGE").Value, Integer)
                m_emp_command.Dispose()
                m_emp_command = Nothing
            Else
                Return -2
            End If
        Catch ex As Exception
            insert_update_emp_mst = -4
        End Try
        Return insert_update_emp_mst
    End Function
    Public Function insert_update_emp_add_mst(ByVal Emp_add_col As Collection, ByVal Emp_id As Integer) As Integer
        Try
            Dim i, cnt As Integer
            Dim empadd As New Employee_address
            cnt = 0

            For i = 1 To Emp_add_col.Count
                ' Unboxes the item into the structure. An item of any other type throws and ends
                ' in -4.
                empadd = Emp_add_col(i)
                m_emp_command = New SqlClient.SqlCommand
                m_emp_command.Connection = SQLHelper.igisqlconnection
                m_emp_command.Transaction = SQLHelper.Transaction

                ' Each row chooses its own procedure, so one call can mix inserts of new addresses
                ' with updates of existing ones.
                If empadd.row_status = "INSERT" Then
                    m_emp_command.CommandText = "COM_EMPLOYEE_ADDRESS_MST_INS_SP"
                ElseIf empadd.row_status = "UPDATE" Then
                    m_emp_command.CommandText = "COM_EMPLOYEE_ADDRESS_MST_UP_SP"
                End If
                m_emp_command.CommandType = CommandType.StoredProcedure
                ' Update_Emp_add_parameter has no Try and always returns 1, so an error while
                ' building address parameters reaches the Catch below as -4, not -2.
                If (Update_Emp_add_parameter(empadd, Emp_id, m_emp_command) = 1) Then

                    m_emp_command.ExecuteNonQuery()
                    ' The loop stops on a negative @MESSAGE and returns it. Otherwise the value
                    ' returned is the last row's message, or -2 or -4 if a row ended the loop early.
                    insert_update_emp_add_mst = CType(m_emp_command.Parameters("@MESSAGE").Value, Integer)
                    If insert_update_emp_add_mst < 0 Then Return insert_update_emp_add_mst
                    m_emp_command.Dispose()
                    m_emp_command = Nothing
                Else
                    Return -2
                End If
            Next
        Catch ex As Exception
            insert_update_emp_add_mst = -4
        End Try
        Return insert_update_emp_add_mst
    End Function
    Public Function insert_update_emp_mics_type(ByVal Employee_mics As Collection, ByVal Emp_id As Integer) As Integer
        Try
            Dim i, cnt As Integer
            Dim empmics As New Employee_Misc_type
            cnt = 0

            For i = 1 To Employee_mics.Count
                empmics = Employee_mics(i)
                m_emp_command = New SqlClient.SqlCommand
                m_emp_command.Connection = SQLHelper.igisqlconnection
                m_emp_command.Transaction = SQLHelper.Transaction
                If empmics.row_status = "INSERT" Then
                    m_emp_command.CommandText = "COM_EMP_MISC_NO_DETL_MST_INS_SP"
                ElseIf empmics.row_status = "UPDATE" Then
                    m_emp_command.CommandText = "COM_EMP_MISC_NO_DETL_MST_UP_SP"
                End If
                m_emp_command.CommandType = CommandType.StoredProcedure
                ' If building fails, the helper rolls the transaction back and rethrows, and the
                ' Catch here turns that into -4.
                If (Update_Emp_Mics_type_pararmeter(empmics, Emp_id, m_emp_command) = 1) Then

                    m_emp_command.ExecuteNonQuery()
                    insert_update_emp_mics_type = CType(m_emp_command.Parameters("@MESSAGE").Value, Integer)
                    m_emp_command.Dispose()
                    m_emp_command = Nothing
                Else
                    Return -2
                End If
            Next
        Catch ex As Exception
            insert_update_emp_mics_type = -4
        End Try
        Return insert_update_emp_mics_type
    End Function

    Public Function insert_update_emp_level_mst(ByVal Emp_level As Collection, ByVal Emp_id As Integer) As Integer
        Try
            Dim i, cnt As Integer
            Dim emplevel As New Employee_level
            cnt = 0
            For i = 1 To Emp_level.Count
                emplevel = Emp_level(i)
                m_emp_command = New SqlClient.SqlCommand
                m_emp_command.Connection = SQLHelper.igisqlconnection
                m_emp_command.Transaction = SQLHelper.Transaction

                If emplevel.row_status = "INSERT" Then
                    m_emp_command.CommandText = "COM_EMPLOYEE_LEVEL_MST_INS_SP"
                ElseIf emplevel.row_status = "UPDATE" Then
                    m_emp_command.CommandText = "COM_EMPLOYEE_LEVEL_MST_UP_SP"
                ElseIf emplevel.row_status = "DELETE" Then
                    ' The delete helper replaces m_emp_command with its own command, so the
                    ' command created for this row at the top of the loop is never used.
                    insert_update_emp_level_mst = fcn_Delete_emp_level(emplevel.Emp_Level_Mst_Id)
                End If
                ' Delete rows skip parameter building, so a delete does not need valid dates.
                If emplevel.row_status <> "DELETE" Then
                    m_emp_command.CommandType = CommandType.StoredProcedure
                    If (Update_Emp_level_parameter(emplevel, Emp_id, m_emp_command) = 1) Then

                        m_emp_command.ExecuteNonQuery()
                        ' Each row overwrites the result, so for rows [-1, 5] the loop returns 5
                        ' and the caller commits.
                        insert_update_emp_level_mst = CType(m_emp_command.Parameters("@MESSAGE").Value, Integer)
                        m_emp_command.Dispose()
                        m_emp_command = Nothing
                    Else
                        Return -2
                    End If
                End If
            Next
        Catch ex As Exception
            insert_update_emp_level_mst = -4
        End Try
        Return insert_update_emp_level_mst
    End Function
    Public Function Update_Emp_class_parameter(ByVal emp_class As Employee_class, ByRef m_emp_command As SqlClient.SqlCommand) As Integer
        Try
            With m_emp_command.Parameters
                .Add(New SqlClient.SqlParameter("@M_Employee_Mst_Id", SqlDbType.Int)).Value = emp_class.Emp_id
                .Add(New SqlClient.SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = emp_class.loc_id
                .Add(New SqlClient.SqlParameter("@M_Dept_Mst_Id", SqlDbType.Int)).Value = emp_class.dep_id
                .Add(New SqlClient.SqlParameter("@M_Prefix_Name", SqlDbType.VarChar)).Value = emp_class.Prefix
                .Add(New SqlClient.SqlParameter("@M_First_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(emp_class.fname)
                .Add(New SqlClient.SqlParameter("@M_Last_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(emp_class.lname)
                .Add(New SqlClient.SqlParameter("@M_Maiden_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(emp_class.mname)
                .Add(New SqlClient.SqlParameter("@M_Sex", SqlDbType.VarChar)).Value = emp_class.gender_status

                ' In VB a Nothing string equals "", so an unset date also goes to SQL as NULL
                ' rather than failing.
                If emp_class.birth_date = "" Then
                    .Add(New SqlClient.SqlParameter("@M_Birth_Date", SqlDbType.DateTime)).Value = System.Data.SqlTypes.SqlDateTime.Null
                Else
                    .Add(New SqlClient.SqlParameter("@M_Birth_Date", SqlDbType.DateTime)).Value = Getdate1(emp_class.birth_date)
                End If

                .Add(New SqlClient.SqlParameter("@M_Qualification_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(emp_class.qualificatin)
                .Add(New SqlClient.SqlParameter("@M_Prev_Occupation", SqlDbType.VarChar)).Value = ModComm.FormatCharData(emp_class.previous_occu)

                If emp_class.join_date = "" Then
                    .Add(New SqlClient.SqlParameter("@M_Join_Date", SqlDbType.DateTime)).Value = System.Data.SqlTypes.SqlDateTime.Null
                Else
                    .Add(New SqlClient.SqlParameter("@M_Join_Date", SqlDbType.DateTime)).Value = Getdate1(emp_class.join_date)
                End If
                If emp_class.lev_date = "" Then
                    .Add(New SqlClient.SqlParameter("@M_Leave_Date", SqlDbType.DateTime)).Value = System.Data.SqlTypes.SqlDateTime.Null
                Else
                    .Add(New SqlClient.SqlParameter("@M_Leave_Date", SqlDbType.DateTime)).Value = Getdate1(emp_class.lev_date)
                End If
                .Add(New SqlClient.SqlParameter("@M_Designation_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(emp_class.Design_id)
                .Add(New SqlClient.SqlParameter("@M_Birth_Place", SqlDbType.VarChar)).Value = emp_class.birth_place
                .Add(New SqlClient.SqlParameter("@M_Civil_Status", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(emp_class.civil_status)
                .Add(New SqlClient.SqlParameter("@M_Person_Into_Care", SqlDbType.VarChar)).Value = emp_class.person_into
                ' ToString is called on the field, so a Nothing value throws here. The method then
                ' returns 0, which becomes -2 in insert_update_emp_mst.
                .Add(New SqlClient.SqlParameter("@M_Others", SqlDbType.VarChar)).Value = emp_class.person_other.ToString()
                .Add(New SqlClient.SqlParameter("@M_Partner_Prefix_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(emp_class.Partner_Prefix_Name)
                .Add(New SqlClient.SqlParameter("@M_Partner_First_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(emp_class.partner_fname)
                .Add(New SqlClient.SqlParameter("@M_Partner_Last_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(emp_class.partner_lname)

                If emp_class.Partner_birth_date = "" Then
                    .Add(New SqlClient.SqlParameter("@M_Partner_Birth_Datee", SqlDbType.DateTime)).Value = System.Data.SqlTypes.SqlDateTime.Null
                Else
                    ' This date uses CDate, which parses with the current culture, while the other
                    ' dates go through Getdate1. The same text can therefore be read differently
                    ' here.
                    .Add(New SqlClient.SqlParameter("@M_Partner_Birth_Datee", SqlDbType.DateTime)).Value = CDate(emp_class.Partner_birth_date)
                End If

                .Add(New SqlClient.SqlParameter("@M_Partner_Birt_Place", SqlDbType.VarChar)).Value = ModComm.FormatCharData(emp_class.Partner_birth_place)
                .Add(New SqlClient.SqlParameter("@M_Partner_Occupation", SqlDbType.VarChar)).Value = emp_class.Partner_Occupation
                .Add(New SqlClient.SqlParameter("@M_Is_Partner_Workig", SqlDbType.VarChar)).Value = emp_class.Is_Partner_Workig
                .Add(New SqlClient.SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = emp_class.Record_Modified_Count
                .Add(New SqlClient.SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = emp_class.Entered_by
                .Add(New SqlClient.SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = emp_class.Modified_by
                .Add(New SqlClient.SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = emp_class.Machine_Name
                .Add(New SqlClient.SqlParameter("@M_Employee_Email", SqlDbType.VarChar)).Value = emp_class.Employee_Email
                .Add(New SqlClient.SqlParameter("@M_Emp_Image", SqlDbType.VarChar)).Value = emp_class.emp_photo
                .Add(New SqlClient.SqlParameter("@M_Grader_code", SqlDbType.Int)).Value = emp_class.grader_id
                ' @MESSAGE is added without a value. The direction is set just below, which is
                ' what lets the procedure write the status back.
                .Add(New SqlClient.SqlParameter("@MESSAGE", SqlDbType.Int))
            End With
            With m_emp_command
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Function Update_Emp_add_parameter(ByVal Emp_addrss As Employee_address, ByVal Emp_id As Integer, ByRef Emp_add_command As SqlClient.SqlCommand) As Integer
        With Emp_add_command.Parameters
            .Add(New SqlClient.SqlParameter("@M_Emp_Add_Id", SqlDbType.Int)).Value = Emp_addrss.Emp_Add_Id
            .Add(New SqlClient.SqlParameter("@M_Employee_Mst_Id", SqlDbType.Int)).Value = Emp_id
            .Add(New SqlClient.SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = Emp_addrss.Location_Mst_Id
            .Add(New SqlClient.SqlParameter("@M_Employee_Address_No", SqlDbType.Int)).Value = Emp_addrss.Employee_Address_No
            .Add(New SqlClient.SqlParameter("@M_Address1", SqlDbType.VarChar)).Value = Emp_addrss.Address1
            .Add(New SqlClient.SqlParameter("@M_Address2", SqlDbType.VarChar)).Value = Emp_addrss.Address2
            .Add(New SqlClient.SqlParameter("@M_Address3", SqlDbType.VarChar)).Value = Emp_addrss.Address3
            .Add(New SqlClient.SqlParameter("@M_City", SqlDbType.NVarChar)).Value = Emp_addrss.City
            .Add(New SqlClient.SqlParameter("@M_State", SqlDbType.VarChar)).Value = Emp_addrss.State
            .Add(New SqlClient.SqlParameter("@M_Country", SqlDbType.Int)).Value = Emp_addrss.Country
            .Add(New SqlClient.SqlParameter("@M_Zipcode", SqlDbType.VarChar)).Value = Emp_addrss.Zip_code
            .Add(New SqlClient.SqlParameter("@M_Telephone1", SqlDbType.VarChar)).Value = Emp_addrss.Tel1
            .Add(New SqlClient.SqlParameter("@M_Telephone2", SqlDbType.VarChar)).Value = Emp_addrss.Tel2
            .Add(New SqlClient.SqlParameter("@M_Fax", SqlDbType.VarChar)).Value = Emp_addrss.Fax
            .Add(New SqlClient.SqlParameter("@M_Mobile", SqlDbType.VarChar)).Value = Emp_addrss.Mobile
            .Add(New SqlClient.SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = Emp_addrss.Record_Modified_Count
            .Add(New SqlClient.SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = Emp_addrss.Entered_by
            .Add(New SqlClient.SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = Emp_addrss.Modified_by
            .Add(New SqlClient.SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = Emp_addrss.Machine_Name
            ' The address row sends its own Employee_email value, separate from the master row's
            ' Employee_Email.
            .Add(New SqlClient.SqlParameter("@M_Employee_email", SqlDbType.VarChar)).Value = Emp_addrss.Employee_email
            .Add(New SqlClient.SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        With m_emp_command
            .Parameters("@MESSAGE").Direction = ParameterDirection.Output
        End With
        Return 1
    End Function

    ''' <summary>
    ''' Fills a misc-number command. On failure it rolls back the whole SQLHelper transaction before
    ''' rethrowing, so the master and earlier child rows are undone before the caller sees -4.
    ''' </summary>
    Public Function Update_Emp_Mics_type_pararmeter(ByVal Emp_mics As Employee_Misc_type, ByVal Emp_id As Integer, ByRef m_emp_mics_command As SqlClient.SqlCommand) As Integer
        Try
            With m_emp_mics_command.Parameters
                .Add(New SqlClient.SqlParameter("@M_Employee_MiscNo_Id", SqlDbType.Int)).Value = Emp_mics.Employee_MiscNo_Id
                .Add(New SqlClient.SqlParameter("@M_Employee_Mst_Id", SqlDbType.Int)).Value = Emp_id
                .Add(New SqlClient.SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = Emp_mics.Location_Mst_Id
                .Add(New SqlClient.SqlParameter("@M_MiscNo_Type_Id", SqlDbType.Int)).Value = Emp_mics.MiscNo_Type_Id
                .Add(New SqlClient.SqlParameter("@M_Misc_Number", SqlDbType.VarChar)).Value = Emp_mics.Misc_Number
                .Add(New SqlClient.SqlParameter("@M_Comments", SqlDbType.VarChar)).Value = Emp_mics.Comments
                If Emp_mics.Issue_Date <> "" Then
                    .Add(New SqlClient.SqlParameter("@M_Issue_Date", SqlDbType.DateTime)).Value = Getdate1(Emp_mics.Issue_Date)
                Else
                    .Add(New SqlClient.SqlParameter("@M_Issue_Date", SqlDbType.DateTime)).Value = System.Data.SqlTypes.SqlDateTime.Null
                End If
                If Emp_mics.Expiry_Date <> "" Then
                    .Add(New SqlClient.SqlParameter("@M_Expiry_Date", SqlDbType.DateTime)).Value = Getdate1(Emp_mics.Expiry_Date)
                Else
                    .Add(New SqlClient.SqlParameter("@M_Expiry_Date", SqlDbType.DateTime)).Value = System.Data.SqlTypes.SqlDateTime.Null
                End If
                .Add(New SqlClient.SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = Emp_mics.Record_Modified_Count
                .Add(New SqlClient.SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = Emp_mics.Entered_by
                .Add(New SqlClient.SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = Emp_mics.Modified_by
                .Add(New SqlClient.SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = Emp_mics.Machine_Name


                .Add(New SqlClient.SqlParameter("@MESSAGE", SqlDbType.Int))
            End With
            ' The direction is set through the field m_emp_command, not through
            ' m_emp_mics_command, so the caller must pass the field itself.
            With m_emp_command
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output

            End With
            Return 1
        Catch ex As Exception
            SQLHelper.RollbackTransaction()
            Throw ex

        End Try
    End Function
    ''' <summary>
    ''' Fills a level command and returns 1, or 0 if anything throws, which the caller turns into
    ''' -2. Here the ByRef parameter hides the field of the same name, so the direction is set on
    ''' the command that was passed in.
    ''' </summary>
    Public Function Update_Emp_level_parameter(ByVal Emp_level As Employee_level, ByVal Emp_id As Integer, ByRef m_emp_command As SqlClient.SqlCommand) As Integer
        Try

            With m_emp_command.Parameters
                .Add(New SqlClient.SqlParameter("@M_Emp_Level_Mst_Id", SqlDbType.Int)).Value = Emp_level.Emp_Level_Mst_Id
                .Add(New SqlClient.SqlParameter("@M_Employee_Mst_Id", SqlDbType.Int)).Value = Emp_id
                .Add(New SqlClient.SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = Emp_level.Location_Mst_Id
                .Add(New SqlClient.SqlParameter("@M_Emp_Level_Id", SqlDbType.Int)).Value = Emp_level.Emp_Level_Id
                ' From_Date has no empty check and always goes through Getdate1, so a level row
                ' must carry a from date Getdate1 accepts.
                .Add(New SqlClient.SqlParameter("@M_From_Date", SqlDbType.DateTime)).Value = Getdate1(Emp_level.From_Date)
                ' Reading Length on a Nothing To_Date throws, which ends in 0 and then -2, whereas
                ' an empty string becomes SQL NULL.
                If Emp_level.To_Date.Length > 0 Then
                    .Add(New SqlClient.SqlParameter("@M_To_Date", SqlDbType.DateTime)).Value = Getdate1(Emp_level.To_Date)
                Else
                    .Add(New SqlClient.SqlParameter("@M_To_Date", SqlDbType.DateTime)).Value = System.Data.SqlTypes.SqlDateTime.Null
                End If
                ' The count is sent one higher than the row holds, so a row read with count 3 is
                ' saved with 4. No other row type does this.
                .Add(New SqlClient.SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = Emp_level.Record_Modified_Count + 1
                .Add(New SqlClient.SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = Emp_level.Entered_by
                .Add(New SqlClient.SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = Emp_level.Modified_by
                .Add(New SqlClient.SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = Emp_level.Machine_Name
                .Add(New SqlClient.SqlParameter("@MESSAGE", SqlDbType.Int))
            End With
            With m_emp_command
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With
            Return 1
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Runs outside any Try, so errors go to the caller. It opens the shared connection only when
    ''' it is closed, and closes it afterwards only when it opened it here.
    ''' </summary>
    Public Function fcn_Delete_emp_level(ByVal emp_level_id As Integer) As Integer
        ' Reuses the shared field, so any command it held is replaced. The command joins
        ' SQLHelper's current transaction when there is one.
        m_emp_command = New SqlClient.SqlCommand
        m_emp_command.CommandType = CommandType.StoredProcedure
        m_emp_command.Transaction = SQLHelper.Transaction
        m_emp_command.Connection = SQLHelper.igisqlconnection
        m_emp_command.CommandText = "COM_EMPLOYEE_LEVEL_MST_DEL_SP"
        With m_emp_command.Parameters
            .Add(New SqlClient.SqlParameter("@M_Emp_Level_Mst_Id", SqlDbType.Int)).Value = emp_level_id
            .Add(New SqlClient.SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        With m_emp_command
            .Parameters("@Message").Direction = ParameterDirection.Output
        End With
        Dim opened As Boolean = False
        If SQLHelper.igisqlconnection.State = ConnectionState.Closed Then
            SQLHelper.igisqlconnection.Open()
            opened = True
        End If
        ' Runs the delete and returns @MESSAGE as an integer; any exception goes to the caller.
        m_emp_command.ExecuteNonQuery()
        fcn_Delete_emp_level = CType(m_emp_command.Parameters("@MESSAGE").Value, Integer)
        If opened Then SQLHelper.igisqlconnection.Close()
        Return fcn_Delete_emp_level
    End Function
    Public Function Delete_emp(ByVal Emp_id As Integer) As Integer

        m_emp_command = New SqlClient.SqlCommand
        m_emp_command.CommandType = CommandType.StoredProcedure
        m_emp_command.Transaction = SQLHelper.Transaction
        m_emp_command.Connection = SQLHelper.igisqlconnection
        m_emp_command.CommandText = "COM_EMPLOYEE_MST_DEL_SP"
        With m_emp_command.Parameters
            .Add(New SqlClient.SqlParameter("@M_Employee_Mst_Id", SqlDbType.Int)).Value = Emp_id
            .Add(New SqlClient.SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        With m_emp_command
            .Parameters("@Message").Direction = ParameterDirection.Output
        End With
        If SQLHelper.igisqlconnection.State = ConnectionState.Closed Then SQLHelper.igisqlconnection.Open()
        m_emp_command.ExecuteNonQuery()
        Delete_emp = CType(m_emp_command.Parameters("@MESSAGE").Value, Integer)
        ' Unlike fcn_Delete_emp_level, this closes the connection whenever it is open, even if it
        ' was already open before the call.
        If SQLHelper.igisqlconnection.State = ConnectionState.Open Then SQLHelper.igisqlconnection.Close()
        Return Delete_emp
    End Function
    ''' <summary>
    ''' Returns the stored image value for one employee as a string, or "" when no row matches. The
    ''' query is parameterised, so the id is never spliced into the SQL text.
    ''' </summary>
    Public Function get_emp_image(ByVal emp_id As Integer) As String
        Dim str_img As String = ""
        Dim arrParam(0) As IDbDataParameter
        arrParam(0) = New SqlClient.SqlParameter("@M_Employee_Mst_Id", emp_id)
        Dim dt As DataTable
        dt = SQLHelper.ExecuteDataTable(CommandType.Text, "Select Emp_Image from COM_EMPLOYEE_MST_T where Employee_Mst_Id=@M_Employee_Mst_Id", arrParam)
        If dt.Rows.Count > 0 Then
            ' Only the first row's first column is read, and a DBNull image gives "" through
            ' ToString.
            str_img = dt.Rows(0).Item(0).ToString
        End If
        Return str_img
    End Function
End Class
