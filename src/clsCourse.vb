Imports System.Data.SqlClient

''' <summary>
''' Every write method builds its command on SQLHelper.igisqlconnection and SQLHelper.Transaction.
''' insert_values_course, update_values_course, InsertScheduleData and UpdateScheduleData therefore
''' depend on the transaction begun by their wrapper methods. del_course and DeleteSchedule open and
''' close the connection themselves. The read methods hand their parameters to SQLHelper and build
''' no command of their own.
''' </summary>
Public Class clsCourse


    ''' <summary>
    ''' Each command-building method replaces this field, so it only ever holds the command of the
    ''' latest call on this instance.
    ''' </summary>
    Private m_com_course As SqlCommand

    ''' <summary>
    ''' amt and vat_value are kept as strings and turned into decimals by
    ''' ModComm.FormatNumberDataForDecimal when sent. The three Char flags go to the procedures as
    ''' single characters.
    ''' </summary>
    Public Structure Couse_class
        Dim course_id As Integer
        Dim loc_id As Integer
        Dim code As String
        Dim name As String
        Dim diploma As String
        Dim record_modify_count As Integer
        Dim enter_by As String
        Dim enter_on As Date
        Dim modify_by As String
        Dim modify_on As Date
        Dim machine_Name As String
        Dim sch_mst_id As Integer
        Dim amt As String
        ''' <summary>
        ''' insert_values_course passes this through ModComm.FormatNumberDataForZero, while
        ''' update_values_course sends the integer as it is.
        ''' </summary>
        Dim Currency As Integer
        Dim sch_id As Integer
        Dim vat_value As String
        Dim vat_flag As Char
        Dim Schd_flag As Char
        Dim Dip_cer As Char

    End Structure

    ''' <summary>
    ''' All three filters default to 0 and are passed through unchanged to the procedure. The reader
    ''' comes back open, so the caller must close it.
    ''' </summary>
    Public Function get_all(Optional ByVal lngLocMstId As Long = 0, Optional ByVal lngCourseId As Long = 0, Optional ByVal sch_id As Long = 0) As SqlDataReader
        ' The Long arguments make each SqlParameter infer BigInt, not Int, as its type.
        Dim params(2) As IDbDataParameter
        params(0) = New SqlParameter("@LocationId", lngLocMstId)
        params(1) = New SqlParameter("@CourseId", lngCourseId)
        params(2) = New SqlParameter("@sch_Id", sch_id)
        Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_COURSE_MST_GET_ALL_SP", params)
    End Function

    ''' <summary>
    ''' Same procedure and parameters as get_all, returned as a DataTable.
    ''' </summary>
    Public Function get_all_dt(Optional ByVal lngLocMstId As Long = 0, Optional ByVal lngCourseId As Long = 0, Optional ByVal sch_id As Long = 0) As DataTable
        Dim params(2) As IDbDataParameter
        params(0) = New SqlParameter("@LocationId", lngLocMstId)
        params(1) = New SqlParameter("@CourseId", lngCourseId)
        params(2) = New SqlParameter("@sch_Id", sch_id)
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_COURSE_MST_GET_ALL_SP", params)
    End Function

    ''' <summary>
    ''' Returns Nothing instead of throwing on failure, so callers must check the result.
    ''' </summary>
    Public Function getCurrency() As DataTable
        Try
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "STP_FETCH_CURRENCY")
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The arguments come in as (loc_id, id) but are bound by name, so their order here does not
    ''' matter to the procedure.
    ''' </summary>
    Public Function get_details(ByVal loc_id As Integer, ByVal id As Integer) As SqlDataReader
        Dim params(1) As IDbDataParameter
        params(0) = New SqlParameter("@CourseId", id)
        params(1) = New SqlParameter("@locationId", loc_id)
        Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_COURSE_MST_GET_SP", params)
    End Function

    Public Function insert(ByVal cou_class As Couse_class) As Integer
        ' Stays -1 when an exception is thrown before insert_values_course returns, so a -1 result
        ' can mean either that or a -1 from the procedure.
        Dim rtrnvalue As Integer = -1

        Try
            ' BeginTransaction sets up the SQLHelper.Transaction that insert_values_course binds
            ' its command to, so it has to come first.
            SQLHelper.BeginTransaction()
            rtrnvalue = insert_values_course(cou_class)
            ' Commits only a positive @MESSAGE. A result of 12 commits and returns 12, while 0 or
            ' any negative value rolls back and is still returned to the caller.
            If rtrnvalue > 0 Then
                SQLHelper.CommitTransaction()
            Else
                SQLHelper.RollbackTransaction()
            End If
        Catch ex As Exception
            ' Any exception in the block lands here and triggers a rollback; nothing is rethrown,
            ' so the caller sees only the return value.
            SQLHelper.RollbackTransaction()
        End Try
        Return rtrnvalue
    End Function

    Public Function insert_values_course(ByVal cou_class As Couse_class) As Integer
        ' A fresh command replaces m_com_course on each call and is bound to SQLHelper's current
        ' connection and transaction, so it has to run between SQLHelper.BeginTransaction and the
        ' commit or rollback, as insert arranges.
        m_com_course = New SqlCommand
        m_com_course.Connection = SQLHelper.igisqlconnection
        m_com_course.Transaction = SQLHelper.Transaction
        m_com_course.CommandType = CommandType.StoredProcedure
        m_com_course.CommandText = "COM_COURSE_MST_INS_SP"
        With m_com_course.Parameters
            .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = cou_class.loc_id
            .Add(New SqlParameter("@M_Sch_Mst_Id", SqlDbType.Int)).Value = cou_class.sch_mst_id
            ' Name and diploma go through ModComm.FormatCharData and are then turned into text
            ' with ToString before reaching the NVarChar parameters.
            .Add(New SqlParameter("@M_Course_Name", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(cou_class.name).ToString
            .Add(New SqlParameter("@M_Diploma", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(cou_class.diploma).ToString
            .Add(New SqlParameter("@M_AMOUNT", SqlDbType.Decimal)).Value = ModComm.FormatNumberDataForDecimal(cou_class.amt)
            .Add(New SqlParameter("@M_CURRENCY_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(cou_class.Currency)
            .Add(New SqlParameter("@M_VAT_VALUE", SqlDbType.Decimal)).Value = ModComm.FormatNumberDataForDecimal(cou_class.vat_value)
            .Add(New SqlParameter("@M_VAT_FLAG", SqlDbType.Char)).Value = cou_class.vat_flag
            .Add(New SqlParameter("@M_SCHD_FLAG", SqlDbType.Char)).Value = cou_class.Schd_flag
            .Add(New SqlParameter("@M_DIP_CER", SqlDbType.Char)).Value = cou_class.Dip_cer

            .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = cou_class.record_modify_count
            .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = cou_class.enter_by
            .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = cou_class.modify_by
            .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = cou_class.machine_Name
            ' Added without a value; once marked as output it carries the procedure's result back.
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        ' The lookup by "@Message" reaches the "@MESSAGE" parameter added above, because
        ' SqlParameterCollection matches names without regard to case.
        m_com_course.Parameters("@Message").Direction = ParameterDirection.Output
        m_com_course.ExecuteNonQuery()
        ' Value is an Object that is converted to Integer on return; a DBNull output would fail
        ' that conversion and throw to insert's Catch, leaving -1.
        Return m_com_course.Parameters("@MESSAGE").Value
    End Function

   

    Public Function update(ByVal cou_class As Couse_class) As Integer
        Dim rtrnvalue As Integer = -1

        Try
            SQLHelper.BeginTransaction()
            ' Same shape as insert: a positive result from update_values_course commits, and
            ' anything else rolls back and is returned.
            rtrnvalue = update_values_course(cou_class)
            If rtrnvalue > 0 Then
                SQLHelper.CommitTransaction()
            Else
                SQLHelper.RollbackTransaction()
            End If
        Catch ex As Exception
            SQLHelper.RollbackTransaction()
        End Try
        Return rtrnvalue
    End Function

    ''' <summary>
    ''' Like insert_values_course, it needs the connection and transaction already opened by
    ''' SQLHelper.BeginTransaction, as update does.
    ''' </summary>
    Public Function update_values_course(ByVal cou_class As Couse_class) As Integer
        m_com_course = New SqlCommand
        m_com_course.Connection = SQLHelper.igisqlconnection
        m_com_course.Transaction = SQLHelper.Transaction
        m_com_course.CommandType = CommandType.StoredProcedure
        m_com_course.CommandText = "COM_COURSE_MST_UP_SP"
        With m_com_course.Parameters
            .Add(New SqlParameter("@M_Course_Mst_Id", SqlDbType.Int)).Value = cou_class.course_id
            .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = cou_class.loc_id
            .Add(New SqlParameter("@M_Sch_Mst_Id", SqlDbType.Int)).Value = cou_class.sch_mst_id
            .Add(New SqlParameter("@M_AMOUNT", SqlDbType.Decimal)).Value = ModComm.FormatNumberDataForDecimal(cou_class.amt)
            ' Currency goes as the raw integer here, where insert_values_course wraps it in
            ' FormatNumberDataForZero.
            .Add(New SqlParameter("@M_CURRENCY_ID", SqlDbType.Int)).Value = cou_class.Currency
            .Add(New SqlParameter("@M_VAT_VALUE", SqlDbType.Decimal)).Value = ModComm.FormatNumberDataForDecimal(cou_class.vat_value)
            .Add(New SqlParameter("@M_VAT_FLAG", SqlDbType.Char)).Value = cou_class.vat_flag
            .Add(New SqlParameter("@M_SCHD_FLAG", SqlDbType.Char)).Value = cou_class.Schd_flag
            .Add(New SqlParameter("@M_DIP_CER", SqlDbType.Char)).Value = cou_class.Dip_cer
            .Add(New SqlParameter("@M_Course_Name", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(cou_class.name).ToString
            .Add(New SqlParameter("@M_Diploma", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(cou_class.diploma).ToString
            .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = cou_class.record_modify_count
            ' Only modify_by is sent on update; the structure's enter_by is not passed.
            .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = cou_class.modify_by
            .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = cou_class.machine_Name
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        m_com_course.Parameters("@Message").Direction = ParameterDirection.Output
        m_com_course.ExecuteNonQuery()
        ' Unlike UpdateScheduleData, a negative result is returned as it is, and update decides on
        ' commit from its sign.
        Return m_com_course.Parameters("@MESSAGE").Value
    End Function

    Public Function del_course(ByVal id As Integer, ByVal loc_id As Integer) As Integer

        m_com_course = New SqlCommand
        m_com_course.Connection = SQLHelper.igisqlconnection
        m_com_course.Transaction = SQLHelper.Transaction
        m_com_course.CommandType = CommandType.StoredProcedure
        m_com_course.CommandText = "COM_COURSE_MST_DEL_SP"
        With m_com_course.Parameters
            .Add(New SqlParameter("@M_Course_Mst_Id", SqlDbType.Int)).Value = id
            .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = loc_id
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        m_com_course.Parameters("@Message").Direction = ParameterDirection.Output
        Try

            ' Opens the connection only when it is closed. After execution it closes the
            ' connection whenever it is open, so on success the connection ends closed even if it
            ' was open on entry.
            If (m_com_course.Connection.State = ConnectionState.Closed) Then
                m_com_course.Connection.Open()
            End If

            m_com_course.ExecuteNonQuery()
            del_course = m_com_course.Parameters("@MESSAGE").Value

            If (m_com_course.Connection.State = ConnectionState.Open) Then
                m_com_course.Connection.Close()
            End If
        Catch ex As Exception
            ' On an exception, a rollback is requested from SQLHelper and -1 is returned at once,
            ' without reaching the sign check below.
            SQLHelper.RollbackTransaction()
            del_course = -1
            Exit Function
        End Try

        ' The output value stays readable after the connection is closed above.
        If m_com_course.Parameters("@MESSAGE").Value < 0 Then
            ' A negative result such as -5 is reported as -1 after the command is disposed, so
            ' callers cannot tell the procedure's negative codes apart.
            m_com_course.Dispose()
            m_com_course = Nothing
            del_course = -1
        Else
            ' Stores the same value that was already assigned right after execution.
            del_course = m_com_course.Parameters("@MESSAGE").Value
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing instead of throwing on failure, so callers must test for Nothing before
    ''' reading.
    ''' </summary>
    Public Shared Function getCountry() As SqlDataReader
        Try
            ' Shared, so it can be called without an instance and never touches m_com_course.
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_COUNTRY_MST_GET_SP")
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    '-------------------------------------------------------------Starts Course Schedule Entry -----------------------------'

    Public Structure Course_Sch_class
        ''' <summary>
        ''' Sent by the DELETE branch of InsertScheduleData, by Update_Stu_Course_parameter for
        ''' INSERT and UPDATE rows, and by UpdateScheduleData.
        ''' </summary>
        Dim schedule_id As Integer
        Dim course_id As Integer
        Dim loc_id As Integer
        ''' <summary>
        ''' Dates stay text all the way: they pass through ModComm.FormatCharData into VarChar
        ''' parameters, and nothing in this class parses them.
        ''' </summary>
        Dim start_date As String
        Dim end_date As String
        Dim duration As String
        Dim venue_name As String
        Dim venue_address As String
        Dim venue_city As String
        Dim venue_state As String
        Dim venue_country As Integer
        Dim contact_person As String
        Dim rec_mod_count As Integer
        Dim enter_by As String
        Dim modify_by As String
        Dim machine_name As String
        ''' <summary>
        ''' Both schedule paths pass Hours through FormatCharData without ToString, so the parameter
        ''' receives whatever object that helper returns.
        ''' </summary>
        Dim Hours As String
        Dim H_F As String
        ''' <summary>
        ''' Amount, currency and VAT values are sent only by UpdateScheduleData;
        ''' Update_Stu_Course_parameter omits them for batch rows.
        ''' </summary>
        Dim amt As String
        Dim Currency As Integer
        Dim sch_id As Integer
        Dim vat_value As String
        Dim vat_flag As Char
        ''' <summary>
        ''' Read only by InsertScheduleData, which acts on exactly "INSERT", "UPDATE" and "DELETE".
        ''' </summary>
        Dim row_status As String

    End Structure

    ''' <summary>
    ''' Every argument is optional. Zeros and empty strings are sent as they are, and the procedure
    ''' decides whether they mean no filter. Dates travel as strings, so their format must match
    ''' what GET_COURSE_SCHEDULE parses.
    ''' </summary>
    Public Function get_Schedule(Optional ByVal ScheduleId As Integer = 0, Optional ByVal LocationId As Long = 0, Optional ByVal CourseId As Integer = 0, Optional ByVal strFrDate As String = "", Optional ByVal strToDate As String = "", Optional ByVal City As String = "") As SqlDataReader
        Dim params(5) As IDbDataParameter
        params(0) = New SqlParameter("@COURSE_SCHEDULE_ID", ScheduleId)
        params(1) = New SqlParameter("@LOCATION_ID", LocationId)
        params(2) = New SqlParameter("@COURSE_MST_ID", CourseId)
        params(3) = New SqlParameter("@START_DATE", strFrDate)
        params(4) = New SqlParameter("@END_DATE", strToDate)
        params(5) = New SqlParameter("@CITY_ID", City)
        Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "GET_COURSE_SCHEDULE", params)
    End Function

    ''' <summary>
    ''' Same parameters and procedure as get_Schedule, but returns a filled DataTable. Unlike the
    ''' search methods below, failures reach the caller.
    ''' </summary>
    Public Function get_ScheduleDt(Optional ByVal ScheduleId As Integer = 0, Optional ByVal LocationId As Long = 0, Optional ByVal CourseId As Integer = 0, Optional ByVal strFrDate As String = "", Optional ByVal strToDate As String = "", Optional ByVal City As String = "") As DataTable
        Try

            Dim params(5) As IDbDataParameter
            params(0) = New SqlParameter("@COURSE_SCHEDULE_ID", ScheduleId)
            params(1) = New SqlParameter("@LOCATION_ID", LocationId)
            params(2) = New SqlParameter("@COURSE_MST_ID", CourseId)
            params(3) = New SqlParameter("@START_DATE", strFrDate)
            params(4) = New SqlParameter("@END_DATE", strToDate)
            params(5) = New SqlParameter("@CITY_ID", City)

            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "GET_COURSE_SCHEDULE", params)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function getCourseSchSearch(ByVal stdate As String, ByVal enddate As String, ByVal city As String, ByRef query As String, Optional ByVal CourseID As Integer = 0, Optional ByVal schoolID As Integer = 0) As DataTable
        Dim params(5) As IDbDataParameter
        Try
            params(0) = New SqlParameter("@STDATE", stdate)
            params(1) = New SqlParameter("@ENDDATE", enddate)
            params(2) = New SqlParameter("@CITY", city)
            params(3) = New SqlParameter("@courseID", CourseID)
            params(4) = New SqlParameter("@school_id", schoolID)
            params(5) = New SqlParameter("@Sqlquery", query)
            ' Output direction with Size -1 lets the value come back at any length, as for a
            ' max-length text type, instead of being cut to the size of the incoming text.
            params(5).Direction = ParameterDirection.Output
            params(5).Size = -1

            Dim dt As DataTable = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_COURSE_SCHEDULE_SEARCH_SP", params)
            ' Copies the output back into the caller's variable; the table is returned only after
            ' this step succeeds.
            query = params(5).Value()
            Return dt
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same as getCourseSchSearch except that it calls COM_COURSE_SCHEDULE_SEARCH_SP1.
    ''' </summary>
    Public Function getCourseSchSearch1(ByVal stdate As String, ByVal enddate As String, ByVal city As String, ByRef query As String, Optional ByVal CourseID As Integer = 0, Optional ByVal schoolID As Integer = 0) As DataTable
        Dim params(5) As IDbDataParameter
        Try
            params(0) = New SqlParameter("@STDATE", stdate)
            params(1) = New SqlParameter("@ENDDATE", enddate)
            params(2) = New SqlParameter("@CITY", city)
            params(3) = New SqlParameter("@courseID", CourseID)
            params(4) = New SqlParameter("@school_id", schoolID)
            params(5) = New SqlParameter("@Sqlquery", query)
            params(5).Direction = ParameterDirection.Output
            params(5).Size = -1

            Dim dt As DataTable = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_COURSE_SCHEDULE_SEARCH_SP1", params)
            query = params(5).Value()
            Return dt
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Commits only when InsertScheduleData returns a positive value. Zero, -2, -3 or an exception
    ''' roll back the whole batch. The result is -1 only when an exception escapes before a value is
    ''' assigned.
    ''' </summary>
    Public Function InsertSchedule(ByVal CouSchedule As Collection) As Integer
        Dim rtrnvalue As Integer = -1

        Try
            SQLHelper.BeginTransaction()
            ' An empty collection runs no loop, so InsertScheduleData returns its default 0.
            ' Nothing is committed and 0 comes back to the caller.
            rtrnvalue = InsertScheduleData(CouSchedule)
            If rtrnvalue > 0 Then
                SQLHelper.CommitTransaction()
            Else
                SQLHelper.RollbackTransaction()
            End If
        Catch ex As Exception
            SQLHelper.RollbackTransaction()
        End Try
        Return rtrnvalue
    End Function

    ''' <summary>
    ''' Commits only when UpdateScheduleData returns a positive value; otherwise, or on an
    ''' exception, rolls back.
    ''' </summary>
    Public Function UpdateSchedule(ByVal CouSchedule As Course_Sch_class) As Integer
        Dim rtrnvalue As Integer = -1

        Try
            SQLHelper.BeginTransaction()
            ' UpdateScheduleData turns every negative result into -1, so after a rollback the
            ' caller sees 0 or -1.
            rtrnvalue = UpdateScheduleData(CouSchedule)
            If rtrnvalue > 0 Then
                SQLHelper.CommitTransaction()
            Else
                SQLHelper.RollbackTransaction()
            End If
        Catch ex As Exception
            SQLHelper.RollbackTransaction()
        End Try
        Return rtrnvalue
    End Function

    ''' <summary>
    ''' Like del_course, it manages the connection itself and has no transaction wrapper, but it
    ''' returns negative procedure results unchanged instead of collapsing them to -1.
    ''' </summary>
    Public Function DeleteSchedule(ByVal id As Integer, ByVal loc_id As Integer) As Integer
        ' Holds the negative result so it can still be returned after m_com_course is disposed and
        ' set to Nothing.
        Dim temp As Integer
        m_com_course = New SqlCommand
        m_com_course.Connection = SQLHelper.igisqlconnection
        m_com_course.Transaction = SQLHelper.Transaction
        m_com_course.CommandType = CommandType.StoredProcedure
        m_com_course.CommandText = "COM_COURSE_SCHEDULE_MST_DEL_SP"
        With m_com_course.Parameters
            .Add(New SqlParameter("@M_Course_Schedule_Id", SqlDbType.Int)).Value = id
            .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = loc_id
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        m_com_course.Parameters("@Message").Direction = ParameterDirection.Output
        Try
            If (m_com_course.Connection.State = ConnectionState.Closed) Then
                m_com_course.Connection.Open()
            End If
            m_com_course.ExecuteNonQuery()
            If (m_com_course.Connection.State = ConnectionState.Open) Then
                m_com_course.Connection.Close()
            End If
        Catch ex As Exception
            ' -1 here means an exception, but a -1 from the procedure would look the same to the
            ' caller.
            SQLHelper.RollbackTransaction()
            Return -1
        End Try

        ' For example, a result of -2 is returned as -2 here, whereas del_course would report -1
        ' for it.
        If m_com_course.Parameters("@MESSAGE").Value < 0 Then
            temp = m_com_course.Parameters("@MESSAGE").Value
            m_com_course.Dispose()
            m_com_course = Nothing
            Return temp
        Else
            Return m_com_course.Parameters("@MESSAGE").Value
        End If
    End Function

    Public Function InsertScheduleData(ByVal CouSchedule As Collection) As Integer
        Try
            Dim stdcomm As SqlCommand
            ' VB Collection indexes start at 1, so the loop runs 1 to Count.
            For i As Integer = 1 To CouSchedule.Count
                ' CType unboxes the stored item; an item that is not a Course_Sch_class throws and
                ' ends as -3.
                Dim CouSchedule1 As Course_Sch_class = CType(CouSchedule(i), Course_Sch_class)
                stdcomm = New SqlCommand
                stdcomm.Connection = SQLHelper.igisqlconnection
                ' Every row gets a new command on the same connection and transaction, so all rows
                ' commit or roll back together.
                stdcomm.Transaction = SQLHelper.Transaction
                ' row_status picks the procedure. A DELETE row runs the schedule delete, and its
                ' negative result (-2: students use the schedule) ends the batch at once. Any status
                ' other than INSERT, UPDATE or DELETE reaches Case Else with no CommandText, so
                ' execution throws and the method returns -3.
                If CouSchedule1.row_status = "INSERT" Then
                    stdcomm.CommandText = "COM_COURSE_SCHEDULE_MST_INS_SP"
                ElseIf CouSchedule1.row_status = "UPDATE" Then
                    stdcomm.CommandText = "COM_COURSE_SCHEDULE_MST_UP_SP"
                ElseIf CouSchedule1.row_status = "DELETE" Then
                    stdcomm.CommandText = "COM_COURSE_SCHEDULE_MST_DEL_SP"
                End If

                stdcomm.CommandType = CommandType.StoredProcedure
                Select Case CouSchedule1.row_status
                    Case "DELETE"
                        With stdcomm.Parameters
                            .Add(New SqlParameter("@M_Course_Schedule_Id", SqlDbType.Int)).Value = CouSchedule1.schedule_id
                            .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = CouSchedule1.loc_id
                            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Direction = ParameterDirection.Output
                        End With
                        stdcomm.ExecuteNonQuery()
                        InsertScheduleData = stdcomm.Parameters("@MESSAGE").Value
                        ' A DELETE row returning 0 does not stop the loop, unlike INSERT and
                        ' UPDATE rows; if it is the last row, that 0 becomes the batch result and
                        ' InsertSchedule rolls back.
                        If InsertScheduleData < 0 Then Return InsertScheduleData
                    Case Else
                        ' INSERT and UPDATE rows share one parameter set, so both procedures
                        ' receive the same names and values.
                        If Update_Stu_Course_parameter(CouSchedule1, stdcomm) = 1 Then
                            stdcomm.ExecuteNonQuery()
                            ' A zero or negative @MESSAGE here stops the loop and reaches the
                            ' caller, so InsertSchedule rolls back the batch.
                            InsertScheduleData = stdcomm.Parameters("@MESSAGE").Value
                            ' The result has already been copied into the return variable, so the
                            ' command can be disposed before the sign check.
                            stdcomm.Dispose()
                            stdcomm = Nothing
                            If InsertScheduleData <= 0 Then
                                Return InsertScheduleData
                            End If
                        Else
                            ' -2 means the parameters could not be built. Rows already executed
                            ' stay in the open transaction, and InsertSchedule rolls them back
                            ' because -2 is not positive.
                            Return -2
                        End If
                End Select
            Next
        Catch ex As Exception
            ' -3 covers any exception in the loop. It is not positive, so InsertSchedule rolls
            ' back every row of the batch.
            InsertScheduleData = -3
        End Try
    End Function

    ''' <summary>
    ''' Needs the transaction begun by UpdateSchedule, like the other command builders. It sends
    ''' amount, currency and VAT values, which the batch path does not, but no H_F or entered-by
    ''' value.
    ''' </summary>
    Public Function UpdateScheduleData(ByVal CouSchedule As Course_Sch_class) As Integer
        m_com_course = New SqlCommand
        m_com_course.Connection = SQLHelper.igisqlconnection
        m_com_course.Transaction = SQLHelper.Transaction
        m_com_course.CommandType = CommandType.StoredProcedure
        m_com_course.CommandText = "COM_COURSE_SCHEDULE_MST_UP_SP"
        With m_com_course.Parameters
            .Add(New SqlParameter("@M_Course_Schedule_Id", SqlDbType.Int)).Value = CouSchedule.schedule_id
            .Add(New SqlParameter("@M_Course_Mst_Id", SqlDbType.Int)).Value = CouSchedule.course_id
            .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = CouSchedule.loc_id
            .Add(New SqlParameter("@M_SCH_ID", SqlDbType.Int)).Value = CouSchedule.sch_id
            .Add(New SqlParameter("@M_AMOUNT", SqlDbType.Decimal)).Value = ModComm.FormatNumberDataForDecimal(CouSchedule.amt)
            .Add(New SqlParameter("@M_CURRENCY_ID", SqlDbType.Int)).Value = CouSchedule.Currency
            .Add(New SqlParameter("@M_VAT_VALUE", SqlDbType.Decimal)).Value = ModComm.FormatNumberDataForDecimal(CouSchedule.vat_value)
            .Add(New SqlParameter("@M_VAT_FLAG", SqlDbType.Char)).Value = CouSchedule.vat_flag
            .Add(New SqlParameter("@M_Start_Date", SqlDbType.VarChar)).Value = ModComm.FormatCharData(CouSchedule.start_date).ToString
            .Add(New SqlParameter("@M_End_Date", SqlDbType.VarChar)).Value = ModComm.FormatCharData(CouSchedule.end_date).ToString
            .Add(New SqlParameter("@M_Hours", SqlDbType.VarChar)).Value = ModComm.FormatCharData(CouSchedule.Hours)
            .Add(New SqlParameter("@M_Duration", SqlDbType.VarChar)).Value = ModComm.FormatCharData(CouSchedule.duration).ToString
            .Add(New SqlParameter("@M_Venue_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(CouSchedule.venue_name).ToString
            .Add(New SqlParameter("@M_Venue_Address", SqlDbType.VarChar)).Value = ModComm.FormatCharData(CouSchedule.venue_address).ToString
            ' venue_city and contact_person are sent raw here, while Update_Stu_Course_parameter
            ' passes both through FormatCharData.
            .Add(New SqlParameter("@M_Venue_City", SqlDbType.NVarChar)).Value = CouSchedule.venue_city
            .Add(New SqlParameter("@M_Venue_State", SqlDbType.VarChar)).Value = ModComm.FormatCharData(CouSchedule.venue_state).ToString
            .Add(New SqlParameter("@M_Venue_Country", SqlDbType.Int)).Value = CouSchedule.venue_country
            .Add(New SqlParameter("@M_Contact_Person", SqlDbType.NVarChar)).Value = CouSchedule.contact_person
            .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = CouSchedule.rec_mod_count
            .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = CouSchedule.modify_by
            .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = CouSchedule.machine_name
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        m_com_course.Parameters("@Message").Direction = ParameterDirection.Output
        m_com_course.ExecuteNonQuery()
        ' Every negative code becomes -1, so -2 and -7 both return -1. Zero or a positive value
        ' passes through for UpdateSchedule to judge.
        If m_com_course.Parameters("@MESSAGE").Value < 0 Then
            m_com_course.Dispose()
            m_com_course = Nothing
            Return -1
        Else
            Return m_com_course.Parameters("@MESSAGE").Value
        End If
    End Function

    Public Function Update_Stu_Course_parameter(ByVal stdCourse As Course_Sch_class, ByRef m_std_command As SqlCommand) As Integer
        Try
            With m_std_command.Parameters
                .Add(New SqlParameter("@M_Course_Schedule_Id", SqlDbType.Int)).Value = stdCourse.schedule_id
                .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = stdCourse.loc_id
                .Add(New SqlParameter("@M_Course_Mst_Id", SqlDbType.Int)).Value = stdCourse.course_id
                .Add(New SqlParameter("@M_SCH_ID", SqlDbType.Int)).Value = stdCourse.sch_id
                .Add(New SqlParameter("@M_Start_Date", SqlDbType.VarChar)).Value = ModComm.FormatCharData(stdCourse.start_date)
                .Add(New SqlParameter("@M_End_Date", SqlDbType.VarChar)).Value = ModComm.FormatCharData(stdCourse.end_date)
                .Add(New SqlParameter("@M_Duration", SqlDbType.VarChar)).Value = ModComm.FormatCharData(stdCourse.duration).ToString
                .Add(New SqlParameter("@M_Hours", SqlDbType.VarChar)).Value = ModComm.FormatCharData(stdCourse.Hours)
                .Add(New SqlParameter("@M_Venue_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(stdCourse.venue_name).ToString
                .Add(New SqlParameter("@M_Venue_Address", SqlDbType.VarChar)).Value = ModComm.FormatCharData(stdCourse.venue_address).ToString
                .Add(New SqlParameter("@M_Venue_City", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(stdCourse.venue_city).ToString
                .Add(New SqlParameter("@M_Venue_State", SqlDbType.VarChar)).Value = ModComm.FormatCharData(stdCourse.venue_state).ToString
                .Add(New SqlParameter("@M_Venue_Country", SqlDbType.Int)).Value = stdCourse.venue_country
                .Add(New SqlParameter("@M_Contact_Person", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(stdCourse.contact_person)
                .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = stdCourse.rec_mod_count
                ' Entered-by is sent for UPDATE rows too, because one list serves both procedures.
                .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = stdCourse.enter_by
                .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = stdCourse.modify_by
                .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = stdCourse.machine_name
                .Add(New SqlParameter("@M_H_F", SqlDbType.VarChar)).Value = stdCourse.H_F
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
            End With
            m_std_command.Parameters("@MESSAGE").Direction = ParameterDirection.Output
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function

    '-----------------------------------ends of Course Schedule Entry -------------------------------------- '

End Class
