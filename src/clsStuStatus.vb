Public Class clsStuStatus
    Dim m_std_command As SqlClient.SqlCommand

    Public Structure stustaus
        Dim school_id As Int32
        Dim course_id As Int32
        Dim enr_dt_to As String
        Dim enr_dt_From As String
        Dim sch_dt As String
        Dim stu_courseId As Int32
        Dim stu_id As Int32
        Dim Course_Complete As Char
        Dim Active As Char
        Dim Record_Modified_Count As Int32
        Dim paid_amt As Double
        Dim stu_Name As String
        Dim stuID As String
        Dim Modified_by As String
        Dim Machine_Name As String
    End Structure

    ''' <summary>
    ''' Defaults of 0 and "" are sent as real values rather than DBNull, so the procedure itself
    ''' must treat them as "no filter".
    ''' </summary>
    Public Function get_all(Optional ByVal lngCourseId As Long = 0, Optional sch_id As Long = 0, Optional En_fr_dt As String = "", Optional En_to_dt As String = "", Optional Schd_dt As String = "", Optional Stu_Name As String = "", Optional stu_id As String = "") As DataTable
        Dim db(6) As IDbDataParameter
        db(0) = New SqlClient.SqlParameter("@COURSE_MST_ID", lngCourseId)
        db(1) = New SqlClient.SqlParameter("@SCHOOL_MST_ID", sch_id)
        db(2) = New SqlClient.SqlParameter("@ENR_DT_TO", En_to_dt)
        db(3) = New SqlClient.SqlParameter("@ENR_DT_FROM", En_fr_dt)
        db(4) = New SqlClient.SqlParameter("@SCEDL_DT_FROM", Schd_dt)
        db(5) = New SqlClient.SqlParameter("@STUDENT_NAME", Stu_Name)
        db(6) = New SqlClient.SqlParameter("@stu_id", stu_id)
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_STUDENT_V_DETAIL_GET_SP", db)
    End Function
    ''' <summary>
    ''' Sends the same seven filter parameters as get_all and differs only in the procedure called.
    ''' </summary>
    Public Function get_ExportData(Optional ByVal lngCourseId As Long = 0, Optional sch_id As Long = 0, Optional En_fr_dt As String = "", Optional En_to_dt As String = "", Optional Schd_dt As String = "", Optional Stu_Name As String = "", Optional stu_id As String = "") As DataTable
        Dim db(6) As IDbDataParameter
        db(0) = New SqlClient.SqlParameter("@COURSE_MST_ID", lngCourseId)
        db(1) = New SqlClient.SqlParameter("@SCHOOL_MST_ID", sch_id)
        db(2) = New SqlClient.SqlParameter("@ENR_DT_TO", En_to_dt)
        db(3) = New SqlClient.SqlParameter("@ENR_DT_FROM", En_fr_dt)
        db(4) = New SqlClient.SqlParameter("@SCEDL_DT_FROM", Schd_dt)
        db(5) = New SqlClient.SqlParameter("@STUDENT_NAME", Stu_Name)
        db(6) = New SqlClient.SqlParameter("@stu_id", stu_id)

        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_STUD_EXPORT_GET_SP", db)
    End Function
    Public Function Update_Student_Course(ByVal colStdCourse As Collection) As Integer
        Dim stuCourse As stustaus
        Try
            ' Collection is 1-based, so the loop runs from 1 to Count.
            For intCount As Integer = 1 To colStdCourse.Count
                ' Every item must be a stustaus; any other type makes CType throw and the method
                ' returns -3.
                stuCourse = CType(colStdCourse.Item(intCount), stustaus)
                ' A fresh command is needed each pass because parameters are added to it, and
                ' reusing one would add the same names again.
                m_std_command = New SqlClient.SqlCommand
                With m_std_command
                    .Connection = SQLHelper.igisqlconnection
                    .Transaction = SQLHelper.Transaction
                    .CommandText = "COM_STU_COURSE_PAID_UP_SP"
                    .CommandType = CommandType.StoredProcedure
                End With
                'Fill all the parameter values into the object
                If Update_Stu_Course_parameter(stuCourse, m_std_command) = 1 Then
                    m_std_command.ExecuteNonQuery()
                    Update_Student_Course = CInt(m_std_command.Parameters.Item("@MESSAGE").Value)
                    m_std_command.Dispose()
                    m_std_command = Nothing
                Else
                    ' Returning here still runs Finally, which disposes the pending command.
                    Return -2
                End If
            Next
        Catch ex As Exception
            Update_Student_Course = -3
        Finally
            If m_std_command IsNot Nothing Then
                m_std_command.Dispose()
                m_std_command = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns 1 once every parameter is added, or 0 if any Add throws. The ByRef argument shadows
    ''' the class field of the same name.
    ''' </summary>
    Public Function Update_Stu_Course_parameter(ByVal stdCourse As stustaus, ByRef m_std_command As SqlClient.SqlCommand) As Integer
        Try
            With m_std_command.Parameters
                .Add(New SqlClient.SqlParameter("@M_Student_Course_Id", SqlDbType.Int)).Value = stdCourse.stu_courseId
                .Add(New SqlClient.SqlParameter("@M_PAID_AMT", SqlDbType.Decimal)).Value = stdCourse.paid_amt
                ' Char values go into VarChar parameters as one-character strings.
                .Add(New SqlClient.SqlParameter("@M_Course_Complete", SqlDbType.VarChar)).Value = stdCourse.Course_Complete
                .Add(New SqlClient.SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = stdCourse.Record_Modified_Count
                .Add(New SqlClient.SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = stdCourse.Modified_by
                .Add(New SqlClient.SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = stdCourse.Machine_Name
                .Add(New SqlClient.SqlParameter("@M_Active", SqlDbType.VarChar)).Value = stdCourse.Active
                .Add(New SqlClient.SqlParameter("@MESSAGE", SqlDbType.Int))
            End With
            With m_std_command
                ' Without Output direction, @MESSAGE would not be read back after ExecuteNonQuery.
                .Parameters.Item("@MESSAGE").Direction = ParameterDirection.Output
            End With
            Update_Stu_Course_parameter = 1
        Catch ex As Exception
            Return 0
        End Try
    End Function
End Class
