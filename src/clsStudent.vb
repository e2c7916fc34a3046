' Wraps the student stored procedures. Read methods pass a parameter array to SQLHelper and return
' a DataTable or SqlDataReader. Write methods build SqlCommand objects on the shared
' igisqlconnection and Transaction. Insert_Student is the main write path: inside one transaction
' it saves the master row through Insert_Std and Update_Student, writes company history, then
' walks the course and misc-number collections. Each row goes to an insert, update or delete
' procedure according to its row_status. Write steps report their outcome as the integer in an
' @MESSAGE output parameter, with -2 when parameter building fails and -3 when an exception is
' swallowed. Every write method keeps its command in the one m_std_command field, so calls on one
' instance must not overlap.
Imports Ajax.Json.Serialization
Imports System.Web
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Data
Imports System.Data.DataTable
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Data.OleDb
Imports System.Configuration
Imports System.Web.HttpServerUtility
Imports System.Text

''' <summary>
''' Holds no state apart from the two fields below. Everything else, such as the connection,
''' transaction and helpers, comes from SQLHelper and module-level members.
''' </summary>
Public Class clsStudent

#Region "Structures"
    'Student Mst structure
    Public Structure Student_Mst

        ''' <summary>
        ''' For a new student this can be 0. Insert_Student overwrites it with the id returned by
        ''' Insert_Std before the company-history step reads it.
        ''' </summary>
        Public Student_Mst_Id As Integer
        Public Location_Mst_Id As Integer
        Public Prefix_Name As String
        Public First_Name As String
        Public Last_Name As String
        Public Maiden_Name As String
        Public Sex As String
        ''' <summary>
        ''' Kept as text. Update_Student sends an empty string, or Nothing, as SQL null; any other
        ''' value goes through ModComm.Getdate1.
        ''' </summary>
        Public Birth_Date As String
        Public Company_Name As String
        Public company_VAT As String
        Public Profession As String
        Public Profession_title As String
        Public student_id As String
        Public Student_Image As String
        Public Language As String
        Public General_Comments As String
        Public Address1 As String
        Public Address2 As String
        Public Address3 As String
        Public Zipcode As String
        Public City As String
        Public State As String
        ''' <summary>
        ''' Sent as an Int parameter. A country is therefore stored as a numeric key, not a name.
        ''' </summary>
        Public Country As Integer
        Public Telephone1 As String
        Public Telephone2 As String
        Public Fax As String
        Public Mobile As String
        Public Email As String
        Public C_Address1 As String
        Public C_Address2 As String
        Public C_Address3 As String
        Public C_Zipcode As String
        Public C_City As String
        Public C_State As String
        Public C_Country As Integer
        Public C_Telephone1 As String
        Public C_Telephone2 As String
        Public C_Fax As String
        Public C_Mobile As String
        Public C_Email As String
        ''' <summary>
        ''' Passed through to the procedures as received. Nothing in this class increments it.
        ''' </summary>
        Public Record_Modified_Count As Integer
        Public Entered_by As String
        Public Modified_by As String
        Public Machine_Name As String
        ''' <summary>
        ''' Only "INSERT" and "UPDATE" pick a procedure in Insert_Std, and the comparison is
        ''' case-sensitive. Any other value leaves CommandText unset, so execution fails and
        ''' Insert_Std returns -3. Update_Student sends every other field but not this one.
        ''' </summary>
        Public row_status As String
        Public DiplomaName1 As String
        Public DiplomaName2 As String
    End Structure

    'student Course structure
    Public Structure Student_Course

        ''' <summary>
        ''' Identifies an existing enrolment row for the update and delete procedures and for
        ''' UpdateCourseComplete.
        ''' </summary>
        Public Student_Course_Id As Integer
        Public Student_Mst_Id As Integer
        Public Course_Mst_Id As Integer
        Public Course_Schedule_Id As Integer
        Public Location_Mst_Id As Integer
        ''' <summary>
        ''' Insert and update send this through ModComm.FormatDataForNull. UpdateCourseComplete
        ''' sends it unchanged.
        ''' </summary>
        Public Course_Complete As String
        Public Record_Modified_Count As Integer
        Public Entered_by As String
        Public Modified_by As String
        Public Machine_Name As String
        ''' <summary>
        ''' "INSERT", "UPDATE" or "DELETE" decide what Insert_Student_Course does with the row. A
        ''' DELETE row never reaches the insert or update procedures.
        ''' </summary>
        Public row_status As String
        ''' <summary>
        ''' Enrolment date as text. It is sent as VarChar after ModComm.FormatCharData and is not
        ''' converted to a date here.
        ''' </summary>
        Public enrDt As String
        ''' <summary>
        ''' Amt, Paid_Amt and Disc are Double and are sent as SQL Float.
        ''' </summary>
        Public Amt As Double
        Public Paid_Amt As Double
        Public Curr_ID As Integer
        Public Pay_Type As Integer
        Public Disc As Double
        Public Disc_Type As Integer
        ''' <summary>
        ''' Sent as NVarChar after ModComm.FormatCharData.
        ''' </summary>
        Public Venue_Name As String
    End Structure

    'Student miscellaneous type structure
    Public Structure Student_Misc_type

        ''' <summary>
        ''' Key used by the update and delete procedures. A DELETE row passes it to
        ''' fcn_delete_mics_type.
        ''' </summary>
        Public Student_MiscNo_Id As Integer
        Public Student_Mst_Id As Integer
        Public Location_Mst_Id As Integer
        Public MiscNo_Type_Id As Integer
        Public Misc_Number As String
        Public Comments As String
        ''' <summary>
        ''' Issue_Date and Expiry_Date are text. Empty or Nothing becomes SQL null; anything else
        ''' goes through ModComm.Getdate1 into a DateTime parameter.
        ''' </summary>
        Public Issue_Date As String
        Public Expiry_Date As String
        Public Record_Modified_Count As Integer
        Public Entered_by As String
        Public Modified_by As String
        Public Machine_Name As String
        ''' <summary>
        ''' Same routing values as Student_Course.row_status, checked case-sensitively in
        ''' Insert_Student_Misc_type.
        ''' </summary>
        Public row_status As String

    End Structure
#End Region

#Region "Declared Variables"
    ''' <summary>
    ''' Shared by every write method and by getStudentID. Each call replaces it with a new command,
    ''' and several set it back to Nothing after reading the output value.
    ''' </summary>
    Dim m_std_command As SqlCommand
    ''' <summary>
    ''' Assigned only in getStudentID. The reader returned there owns this connection through
    ''' CommandBehavior.CloseConnection.
    ''' </summary>
    Private objConn As SqlConnection


#End Region

#Region "Get function"
    ''' <summary>
    ''' Sends all four text filters and the location exactly as given. How an empty filter matches
    ''' is up to COM_STUDENT_MST_SEARCH.
    ''' </summary>
    Public Function Search_Student(ByVal name As String, ByVal student_id As String,
                                     ByVal profession As String, ByVal company As String, ByVal loc_id As Integer) As DataTable


        Try
            ' A VB array bound of 4 gives five slots, indexes 0 to 4, one per parameter.
            Dim spParam(4) As IDbDataParameter
            spParam(0) = New SqlParameter("@loc_id", loc_id)
            spParam(1) = New SqlParameter("@name", name)
            spParam(2) = New SqlParameter("@student_id", student_id)
            spParam(3) = New SqlParameter("@profession", profession)
            spParam(4) = New SqlParameter("@company", company)

            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_STUDENT_MST_SEARCH", spParam)
        Catch ex As Exception
            ' Rethrows the exception to the caller. With Throw ex, the stack trace restarts at
            ' this line.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the misc-number rows stored for one student at one location.
    ''' </summary>
    Public Function Get_Student_Mics_Type(ByVal studentId As Integer, ByVal loc_id As Integer) As DataTable

        Try
            Dim spParam(1) As IDbDataParameter
            spParam(0) = New SqlParameter("@studentId", studentId)
            spParam(1) = New SqlParameter("@LocationId", loc_id)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_STU_MISC_NO_DETL_MST_T_GET_SP", spParam)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Only studentId is sent; loc_id is accepted but never used. The caller receives an open
    ''' reader and must close it.
    ''' </summary>
    Public Function Get_Student_details(ByVal studentId As Integer, ByVal loc_id As Integer) As SqlDataReader

        Try
            Dim spParam(0) As IDbDataParameter
            spParam(0) = New SqlParameter("@studentId", studentId)
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_STUDENT_MST_GET_SP ", spParam)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Takes no parameters and returns every row the procedure yields.
    ''' </summary>
    Public Function Get_Location() As DataTable
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_LOCATION_GET_SP")
    End Function

    ''' <summary>
    ''' When sch_id is omitted, the default 0 is sent as a real value, not left out.
    ''' </summary>
    Public Function Get_Std_Course_Details(Optional ByVal sch_id As Integer = 0) As DataTable
        Dim spParam(0) As IDbDataParameter
        spParam(0) = New SqlParameter("@sch_id", sch_id)
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_STU_COUSE_SCHEDULE_COUSRS_GET_SP", spParam)
    End Function
    ''' <summary>
    ''' Lists scheduled courses for the given location.
    ''' </summary>
    Public Function Get_Course_Details(ByVal loc_id As Integer) As DataTable
        Dim spParam(0) As IDbDataParameter
        spParam(0) = New SqlParameter("@LOC_ID", loc_id)
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_STU_SCHEDULE_COUSRS_LOC_GET_SP", spParam)

    End Function

    ''' <summary>
    ''' Omitted arguments are sent as 0 or as empty strings, never as SQL null. The procedure
    ''' decides whether those act as "no filter". Dates stay as text.
    ''' </summary>
    Public Function Get_Std_Course_Complete(Optional ByVal loc_id As Integer = 0, Optional ByVal Course_id As Integer = 0, Optional ByVal startdate As String = "", Optional ByVal enddate As String = "") As DataTable

        Dim spParam(3) As IDbDataParameter
        spParam(0) = New SqlParameter("@M_COURSE_MST_ID", Course_id)
        spParam(1) = New SqlParameter("@M_Location_Mst_Id", loc_id)
        spParam(2) = New SqlParameter("@STARTDATE", startdate)
        spParam(3) = New SqlParameter("@ENDDATE", enddate)
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_STU_COURSE_COMPLETE_GET_SP", spParam)
    End Function

    'Student Mics type
    Public Function Get_Mics_type(ByVal id As Integer) As DataTable
        ' Bound 1 gives two slots: the location and a fixed screen id.
        Dim spParam(1) As IDbDataParameter
        spParam(0) = New SqlParameter("@loc_id ", id)
        ' Screen id 2100 is a constant, so every call requests the same screen's misc types.
        spParam(1) = New SqlParameter("@SCREEN_ID", 2100)
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_MICS_TYPE_MST_GET_SCREEN_SP", spParam)
    End Function

    'Student Course 

    Public Function Get_Std_course(ByVal std_id As Integer, ByVal loc_id As Integer) As DataTable

        ' Returns the enrolment rows of one student at one location. These are the rows that
        ' Insert_Student_Course later writes back.
        Dim spParam(1) As IDbDataParameter
        spParam(0) = New SqlParameter("@M_Student_Mst_Id", std_id)
        spParam(1) = New SqlParameter("@M_Location_Mst_Id", loc_id)
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_STU_COURSE_MST_GET_SP", spParam)



    End Function

#Region "Get Report Function"

    ''' <summary>
    ''' gets the value of student_Master from Com_Student_Mst_T Table for Report
    ''' </summary>
    ''' <remarks></remarks>
    Public Function getStudent_Report(ByVal student_Id As Integer) As DataTable
        ' Report query keyed only by the student's master id.
        Try
            Dim spParam(0) As IDbDataParameter
            spParam(0) = New SqlParameter("@Stud_Id", student_Id)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_STUDENT_MST_V_SP", spParam)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' gets the value of studentCourseDetails from Com_Stu_Course_Schedule_Courses_t Table for Report
    ''' </summary>
    ''' <remarks></remarks>
    Public Function getStudentCourseDetails(ByVal student_Id As Integer) As DataTable
        ' Same parameter name as Get_Std_course, but without the location filter.
        Try
            Dim spParam(0) As IDbDataParameter
            spParam(0) = New SqlParameter("@M_Student_Mst_Id", student_Id)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_STU_COURSE_DETAILS_GET_SP", spParam)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' gets the value of studentCourseDetails from Com_Stu_Course_Schedule_Courses_t Table for Course Details in Student Report
    ''' </summary>
    ''' <remarks></remarks>
    Public Function getStudCourse_Report(ByVal student_Id As Integer) As DataTable
        ' Feeds the course section of the student report.
        Try
            Dim spParam(0) As IDbDataParameter
            spParam(0) = New SqlParameter("@Stud_Id", student_Id)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_STUDENT_COURSE_MST_V_SP", spParam)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Feeds the misc-number section of the student report. Errors are rethrown as in the other
    ''' report methods.
    ''' </summary>
    Public Function getStudMiscNoType_Report(ByVal student_Id As Integer) As DataTable
        Try
            Dim spParam(0) As IDbDataParameter
            spParam(0) = New SqlParameter("@Stud_Id", student_Id)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_STUD_MISC_NO_TYPE_V_SP", spParam)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#End Region


#Region "Insert,Update,delete function"
    'Get Student Code
    Public Function getStudCode() As Integer
        ' Stays 0 unless the procedure sets the output parameter.
        Dim ID As Integer
        Try
            m_std_command = New SqlCommand()
            ' Opens the shared connection only when it is closed. An already open connection is
            ' reused as is.
            If igisqlconnection.State = ConnectionState.Closed Then igisqlconnection.Open()
            m_std_command.Connection = igisqlconnection
            ' Joins whatever Transaction currently holds, so the call works inside or outside
            ' Insert_Student's transaction.
            m_std_command.Transaction = Transaction
            m_std_command.CommandType = CommandType.StoredProcedure
            m_std_command.CommandText = "COM_STUDENT_ID_GET_SP"
            With m_std_command.Parameters
                .Add(New SqlParameter("@I", SqlDbType.Int))
            End With
            With m_std_command
                .Parameters("@I").Direction = ParameterDirection.Output
            End With
            m_std_command.ExecuteNonQuery()
            ' The output value is implicitly converted to Integer. A DBNull would throw here and
            ' end in the Catch.
            ID = m_std_command.Parameters("@I").Value
        Catch ex As Exception
            ' Every failure returns 0, so a caller cannot tell an error from a returned id of 0.
            ID = 0
        End Try
        Return ID
    End Function

    '' Delete Student
    Public Function Delete_std(ByVal Std_id As Integer) As Integer
        ' Holds the procedure's @MESSAGE code, which is both the commit decision and the return
        ' value.
        Dim result As Integer
        Try
            ' Starts the transaction that the command below joins through Transaction.
            BeginTransaction()

            m_std_command = New SqlCommand("COM_STUDENT_MST_DEL_SP", igisqlconnection, Transaction)
            m_std_command.CommandType = CommandType.StoredProcedure

            With m_std_command.Parameters

                .Add(New SqlParameter("@M_Student_Mst_Id", SqlDbType.Int)).Value = Std_id
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
            End With
            With m_std_command
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With
            m_std_command.ExecuteNonQuery()
            ' A negative code rolls back; zero or positive commits. For example, -1 undoes the
            ' delete and is returned, while 1 is committed and returned.
            result = m_std_command.Parameters("@MESSAGE").Value


            If result < 0 Then
                RollbackTransaction()
                Return result
            End If
            ' Commit goes through SQLHelper, while begin and rollback use unqualified calls.
            SQLHelper.CommitTransaction()

            Return result

        Catch ex As Exception
            ' Database exceptions undo the delete before being rethrown.
            RollbackTransaction()
            Throw ex
        End Try
    End Function


    ''Insert student
    Public Function Insert_Student(ByVal colStd As Student_Mst, ByVal colStudentCourse As Collection, ByVal colStudentMisc As Collection) As Integer
        ' Holds the code from each later step. The method returns std_id, not Result, on success.
        Dim Result As Integer
        Dim std_id As Integer

        Try
            BeginTransaction()
            ' The steps run in a fixed order inside one transaction: master row, then company
            ' history, then courses, then misc numbers. Any negative code from a step rolls back
            ' all earlier steps, so nothing is committed when a step reports failure.
            std_id = Insert_Std(colStd)

            ' The test is <= 0, so -2, -3 and a zero id from Insert_Std all abort before any child
            ' rows are written.
            If std_id <= 0 Then
                RollbackTransaction()
                Return std_id
            End If
            ' colStd is a ByVal copy, so this id reaches fncomapany_history_ins but not the
            ' caller's structure.
            colStd.Student_Mst_Id = std_id
            Result = fncomapany_history_ins(colStd)
            If Result < 0 Then
                RollbackTransaction()
                Return Result
            End If

            ' Course and misc rows receive std_id directly. Their own Student_Mst_Id fields are
            ' not used for the link.
            Result = Insert_Student_Course(colStudentCourse, std_id)
            If Result < 0 Then
                RollbackTransaction()
                Return Result
            End If
            ' Only the code of the last misc row is checked here, because Insert_Student_Misc_type
            ' returns its last Result.
            Result = Insert_Student_Misc_type(colStudentMisc, std_id)
            If Result < 0 Then
                RollbackTransaction()
                Return Result
            End If


            ' Commit happens only after all four steps return a code that is not negative. A zero
            ' from the course step, as with an empty course collection, counts as success.
            SQLHelper.CommitTransaction()

            ' On success the caller gets the new master id.
            Return std_id

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Only Location_Mst_Id and student_id are read from the structure.
    ''' </summary>
    Public Function update_student_number(ByVal cou_class As Student_Mst) As Integer
        Dim result As Integer
        Try

            ' Never opens the connection, so igisqlconnection must already be open when this runs.
            m_std_command = New SqlCommand()
            m_std_command.Connection = igisqlconnection
            m_std_command.Transaction = Transaction
            m_std_command.CommandType = CommandType.StoredProcedure
            m_std_command.CommandText = "COM_STUDENT_NUMBER_UP_SP"

            With m_std_command.Parameters

                .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = cou_class.Location_Mst_Id
                .Add(New SqlParameter("@M_Student_Number", SqlDbType.VarChar)).Value = cou_class.student_id
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
            End With
            With m_std_command
                ' SqlParameterCollection looks up names case-insensitively, so "@Message" finds
                ' the "@MESSAGE" added above.
                .Parameters("@Message").Direction = ParameterDirection.Output
            End With
            m_std_command.ExecuteNonQuery()
            result = m_std_command.Parameters("@MESSAGE").Value
        Catch ex As Exception
            ' Any failure, including a closed connection, is reported as -3 instead of thrown.
            result = -3

        End Try
        Return result
    End Function

    Public Function Insert_Std(ByVal std_class As Student_Mst) As Integer

        Dim result As Integer
        Dim row As Integer
        Try

            m_std_command = New SqlCommand()
            m_std_command.Connection = igisqlconnection
            m_std_command.Transaction = Transaction
            m_std_command.CommandType = CommandType.StoredProcedure
            ' Insert and update share one parameter set. Only the procedure name differs.
            If std_class.row_status = "INSERT" Then
                m_std_command.CommandText = "COM_STUDENT_MST_INS_SP"
            ElseIf std_class.row_status = "UPDATE" Then
                m_std_command.CommandText = "COM_STUDENT_MST_UP_SP"

            End If
            ' Update_Student adds parameters to this same command by reference and returns 1 only
            ' when every Add succeeded.
            If Update_Student(std_class, m_std_command) = 1 Then
                ' The affected-row count is kept in row but not used. The result comes from
                ' @MESSAGE.
                row = m_std_command.ExecuteNonQuery()

                result = m_std_command.Parameters("@MESSAGE").Value
                m_std_command.Dispose()
                m_std_command = Nothing
            Else
                ' Parameter building failed, so the command never runs.
                Return -2
            End If

        Catch ex As Exception
            ' Exceptions from execution or from reading @MESSAGE become -3.
            result = -3
        End Try
        Return result

    End Function


#Region "Update Student"


    Public Function Update_Student(ByVal std_class As Student_Mst, ByRef m_std_command As SqlCommand) As Integer
        Try
            With m_std_command.Parameters
                .Add(New SqlParameter("@M_Student_Mst_Id", SqlDbType.Int)).Value = std_class.Student_Mst_Id
                .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = std_class.Location_Mst_Id
                .Add(New SqlParameter("@M_Prefix_Name", SqlDbType.NVarChar)).Value = std_class.Prefix_Name
                ' Names, company fields and most address lines go through ModComm.FormatCharData.
                ' Prefix, Sex, City, phones and emails are sent as stored.
                .Add(New SqlParameter("@M_First_Name", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(std_class.First_Name)
                .Add(New SqlParameter("@M_Last_Name", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(std_class.Last_Name)
                .Add(New SqlParameter("@M_Maiden_Name", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(std_class.Maiden_Name)
                .Add(New SqlParameter("@M_Sex", SqlDbType.NVarChar)).Value = std_class.Sex

                ' In VB, Nothing = "" is True, so a Nothing date also becomes SQL null.
                If std_class.Birth_Date = "" Then
                    .Add(New SqlParameter("@M_Birth_Date", SqlDbType.NVarChar)).Value = SqlDateTime.Null
                Else
                    ' The converted date goes into an NVarChar parameter, so the procedure
                    ' receives text.
                    .Add(New SqlParameter("@M_Birth_Date", SqlDbType.NVarChar)).Value = ModComm.Getdate1(std_class.Birth_Date)
                End If

                .Add(New SqlParameter("@M_Company_Name", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(std_class.Company_Name)
                .Add(New SqlParameter("@M_COMPANY_VAT", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(std_class.company_VAT)
                .Add(New SqlParameter("@M_PROFESSION_TITLE", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(std_class.Profession_title)
                .Add(New SqlParameter("@M_Profession", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(std_class.Profession)
                .Add(New SqlParameter("@M_Student_Image", SqlDbType.NVarChar)).Value = std_class.Student_Image
                .Add(New SqlParameter("@M_Language", SqlDbType.NVarChar)).Value = std_class.Language
                .Add(New SqlParameter("@M_General_Comments", SqlDbType.NVarChar)).Value = std_class.General_Comments
                .Add(New SqlParameter("@M_Address1", SqlDbType.NVarChar)).Value = std_class.Address1
                .Add(New SqlParameter("@M_Address2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(std_class.Address2)
                .Add(New SqlParameter("@M_Address3", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(std_class.Address3)
                .Add(New SqlParameter("@M_Zipcode", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(std_class.Zipcode)
                .Add(New SqlParameter("@M_City", SqlDbType.NVarChar)).Value = std_class.City
                .Add(New SqlParameter("@M_State", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(std_class.State)
                .Add(New SqlParameter("@M_Country", SqlDbType.Int)).Value = std_class.Country
                .Add(New SqlParameter("@M_Telephone1", SqlDbType.NVarChar)).Value = std_class.Telephone1
                .Add(New SqlParameter("@M_Telephone2", SqlDbType.NVarChar)).Value = std_class.Telephone2
                .Add(New SqlParameter("@M_Fax", SqlDbType.NVarChar)).Value = std_class.Fax
                .Add(New SqlParameter("@M_Mobile", SqlDbType.NVarChar)).Value = std_class.Mobile
                .Add(New SqlParameter("@M_Email", SqlDbType.NVarChar)).Value = std_class.Email
                .Add(New SqlParameter("@M_C_Address1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(std_class.C_Address1)
                .Add(New SqlParameter("@M_C_Address2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(std_class.C_Address2)
                .Add(New SqlParameter("@M_C_Address3", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(std_class.C_Address3)
                .Add(New SqlParameter("@M_C_Zipcode", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(std_class.C_Zipcode)
                .Add(New SqlParameter("@M_C_City", SqlDbType.NVarChar)).Value = std_class.C_City
                .Add(New SqlParameter("@M_C_State", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(std_class.C_State)
                .Add(New SqlParameter("@M_C_Country", SqlDbType.Int)).Value = std_class.C_Country
                .Add(New SqlParameter("@M_C_Telephone1", SqlDbType.NVarChar)).Value = std_class.C_Telephone1
                .Add(New SqlParameter("@M_C_Telephone2", SqlDbType.NVarChar)).Value = std_class.C_Telephone2
                .Add(New SqlParameter("@M_C_Fax", SqlDbType.NVarChar)).Value = std_class.C_Fax
                .Add(New SqlParameter("@M_C_Mobile", SqlDbType.NVarChar)).Value = std_class.C_Mobile
                .Add(New SqlParameter("@M_C_Email", SqlDbType.NVarChar)).Value = std_class.C_Email
                .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = std_class.Record_Modified_Count
                .Add(New SqlParameter("@M_Entered_by", SqlDbType.NVarChar)).Value = std_class.Entered_by
                .Add(New SqlParameter("@M_Modified_by", SqlDbType.NVarChar)).Value = std_class.Modified_by
                .Add(New SqlParameter("@M_Machine_Name", SqlDbType.NVarChar)).Value = std_class.Machine_Name
                .Add(New SqlParameter("@M_Student_Id", SqlDbType.NVarChar)).Value = std_class.student_id
                .Add(New SqlParameter("@M_DIPLOMA_NAME_1", SqlDbType.NVarChar)).Value = std_class.DiplomaName1
                .Add(New SqlParameter("@M_DIPLOMA_NAME_2", SqlDbType.NVarChar)).Value = std_class.DiplomaName2
                ' Added with no value; the procedure fills it and Insert_Std reads it back.
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
            End With
            With m_std_command
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With

            Return 1

        Catch ex As Exception

            ' A failure while adding parameters returns 0, which Insert_Std turns into -2.
            Return 0
        End Try
    End Function

#End Region
#Region "Insert,Update,delete student course"


    ''' <summary>
    ''' Returns the code of the last processed row. With an empty collection the loop does not run
    ''' and 0 is returned, which Insert_Student treats as success.
    ''' </summary>
    Public Function Insert_Student_Misc_type(ByVal colStdMics As Collection, ByVal Std_id As Integer) As Integer
        Dim i As Integer
        Dim Result As Integer
        Dim std_mics_type As Student_Misc_type
        std_mics_type = New Student_Misc_type

        Try

            ' VB Collection indexes start at 1, hence 1 To Count.
            For i = 1 To colStdMics.Count
                m_std_command = New SqlCommand()
                m_std_command.Connection = igisqlconnection
                m_std_command.Transaction = Transaction
                ' Reset per row, so each row's code replaces the one before.
                Result = 0
                m_std_command.CommandType = CommandType.StoredProcedure
                ' Unboxes the item. An item of any other type throws, and the method returns -3.
                std_mics_type = CType(colStdMics(i), Student_Misc_type)

                If std_mics_type.row_status = "INSERT" Then
                    m_std_command.CommandText = "COM_STU_MISC_NO_DETL_MST_INS_SP"
                ElseIf std_mics_type.row_status = "UPDATE" Then

                    m_std_command.CommandText = "COM_STU_MISC_NO_DETL_MST_UP_SP"

                ElseIf std_mics_type.row_status = "DELETE" Then

                    ' fcn_delete_mics_type builds its own command in m_std_command, replacing the
                    ' one made for this row. Its code becomes this row's Result.
                    Result = fcn_delete_mics_type(std_mics_type.Student_MiscNo_Id, std_mics_type.Location_Mst_Id)
                End If
                If std_mics_type.row_status <> "DELETE" Then

                    ' The builder below either returns 1 or throws, so in practice the -2 branch
                    ' is reached only if that changes.
                    If Update_Student_Mics_type_pararmeter(std_mics_type, Std_id, m_std_command) = 1 Then
                        m_std_command.ExecuteNonQuery()
                        ' A negative code from one row does not stop the loop. A later row's code
                        ' can replace it.
                        Result = m_std_command.Parameters("@MESSAGE").Value
                        m_std_command.Dispose()
                        m_std_command = Nothing
                    Else
                        Return -2
                    End If
                Else
                    Result = Result
                End If

            Next

            Return Result

        Catch ex As Exception
            Result = -3

        End Try
        Return Result
    End Function

    ''' <summary>
    ''' The std_id argument is what links the row to the student. The structure's own Student_Mst_Id
    ''' is ignored.
    ''' </summary>
    Public Function Update_Student_Mics_type_pararmeter(ByVal std_mics As Student_Misc_type, ByVal std_id As Integer, ByRef m_std_mics_command As SqlCommand) As Integer

        Try

            With m_std_mics_command.Parameters
                .Add(New SqlParameter("@M_Student_MiscNo_Id", SqlDbType.Int)).Value = std_mics.Student_MiscNo_Id
                .Add(New SqlParameter("@M_student_Mst_Id", SqlDbType.Int)).Value = std_id
                .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = std_mics.Location_Mst_Id
                .Add(New SqlParameter("@M_MiscNo_Type_Id", SqlDbType.Int)).Value = std_mics.MiscNo_Type_Id
                .Add(New SqlParameter("@M_Misc_Number", SqlDbType.VarChar)).Value = std_mics.Misc_Number
                .Add(New SqlParameter("@M_Comments", SqlDbType.VarChar)).Value = std_mics.Comments

                ' An empty or Nothing date is sent as SQL null, and any other value goes through
                ' ModComm.Getdate1 into a DateTime parameter. The same rule applies to Expiry_Date
                ' below.
                If std_mics.Issue_Date <> "" Then
                    .Add(New SqlParameter("@M_Issue_Date", SqlDbType.DateTime)).Value = ModComm.Getdate1(std_mics.Issue_Date)
                Else
                    .Add(New SqlParameter("@M_Issue_Date", SqlDbType.DateTime)).Value = SqlDateTime.Null
                End If
                If std_mics.Expiry_Date <> "" Then
                    .Add(New SqlParameter("@M_Expiry_Date", SqlDbType.DateTime)).Value = ModComm.Getdate1(std_mics.Expiry_Date)
                Else
                    .Add(New SqlParameter("@M_Expiry_Date", SqlDbType.DateTime)).Value = SqlDateTime.Null
                End If

                .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = std_mics.Record_Modified_Count
                .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = std_mics.Entered_by
                .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = std_mics.Modified_by
                .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = std_mics.Machine_Name
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With
            ' Sets direction through the m_std_command field. Insert_Student_Misc_type passes that
            ' same field ByRef, so both names refer to one command.
            With m_std_command
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With
            Return 1
        Catch ex As Exception
            ' Unlike the other builders, this rolls back and rethrows instead of returning 0. The
            ' caller's Catch then reports -3.
            SQLHelper.RollbackTransaction()
            Throw ex
        End Try
    End Function

    'Insert Student course
    Public Function Insert_Student_Course(ByVal colStdCourse As Collection, ByVal StdId As Integer) As Integer
        ' Returns the code of the last non-deleted row. If the collection is empty, or holds only
        ' DELETE rows, Result stays 0.
        Dim i As Integer
        Dim Result As Integer
        Dim std_Course As Student_Course
        std_Course = New Student_Course


        Try

            For i = 1 To colStdCourse.Count
                ' Unboxes the item. An item of another type throws, and the method returns -3.
                std_Course = CType(colStdCourse(i), Student_Course)
                m_std_command = New SqlCommand()
                m_std_command.Connection = igisqlconnection
                m_std_command.Transaction = Transaction

                If std_Course.row_status = "INSERT" Then
                    m_std_command.CommandText = "COM_STU_COURSE_MST_INS_SP"
                ElseIf std_Course.row_status = "UPDATE" Then
                    m_std_command.CommandText = "COM_STU_COURSE_MST_UP_SP"
                ElseIf std_Course.row_status = "DELETE" Then
                    ' The location id is sent as text in @IDS. The delete's return code is not
                    ' read, so a DELETE row leaves Result unchanged.
                    fcn_delete_couse_type(std_Course.Student_Course_Id, CStr(std_Course.Location_Mst_Id))
                End If
                ' Set after the branch, so it also applies to the unused command built for DELETE
                ' rows.
                m_std_command.CommandType = CommandType.StoredProcedure

                If std_Course.row_status <> "DELETE" Then

                    If Update_Stu_Course_parameter(std_Course, StdId, m_std_command) = 1 Then
                        m_std_command.ExecuteNonQuery()
                        ' A -4 code ends the loop at once. Later rows are not written and
                        ' Insert_Student rolls back.
                        If CInt(m_std_command.Parameters("@MESSAGE").Value) = -4 Then
                            Return -4
                        Else
                            ' Other codes, including other negative ones, are kept and the loop
                            ' goes on to the next row.
                            Result = m_std_command.Parameters("@MESSAGE").Value
                            m_std_command.Dispose()
                            m_std_command = Nothing
                        End If
                    Else
                        Return -2
                    End If
                Else
                End If

            Next

        Catch ex As Exception
            ' Any exception ends the loop and reports -3.
            Result = -3

        End Try
        Return Result

    End Function


    Public Function Update_Stu_Course_parameter(ByVal stdCourse As Student_Course, ByVal StdId As Integer, ByRef m_std_command As SqlCommand) As Integer

        Try

            With m_std_command.Parameters
                .Add(New SqlParameter("@M_Student_Course_Id", SqlDbType.Int)).Value = stdCourse.Student_Course_Id
                .Add(New SqlParameter("@M_Student_Mst_Id", SqlDbType.Int)).Value = StdId
                .Add(New SqlParameter("@M_Course_Mst_Id", SqlDbType.Int)).Value = stdCourse.Course_Mst_Id
                .Add(New SqlParameter("@M_Course_Schedule_Id", SqlDbType.Int)).Value = stdCourse.Course_Schedule_Id
                .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = stdCourse.Location_Mst_Id
                ' ModComm.FormatDataForNull prepares the completion flag before it is sent as
                ' VarChar.
                .Add(New SqlParameter("@M_Course_Complete", SqlDbType.VarChar)).Value = ModComm.FormatDataForNull(stdCourse.Course_Complete)
                .Add(New SqlParameter("@M_AMOUNT", SqlDbType.Float)).Value = stdCourse.Amt
                .Add(New SqlParameter("@M_PAID_AMT", SqlDbType.Float)).Value = stdCourse.Paid_Amt
                .Add(New SqlParameter("@M_PAY_TYPE", SqlDbType.Int)).Value = stdCourse.Pay_Type
                .Add(New SqlParameter("@M_Currency_Id", SqlDbType.Int)).Value = stdCourse.Curr_ID
                ' The enrolment date is sent as VarChar text, not as a DateTime.
                .Add(New SqlParameter("@M_ENROLLED_DATE", SqlDbType.VarChar)).Value = ModComm.FormatCharData(stdCourse.enrDt)
                .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = stdCourse.Record_Modified_Count
                .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = stdCourse.Entered_by
                .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = stdCourse.Modified_by
                .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = stdCourse.Machine_Name
                .Add(New SqlParameter("@M_DISC", SqlDbType.Float)).Value = stdCourse.Disc
                .Add(New SqlParameter("@M_DISC_TYPE", SqlDbType.Int)).Value = stdCourse.Disc_Type
                .Add(New SqlParameter("@M_VENUE", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(stdCourse.Venue_Name)
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With
            With m_std_command
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With
            Return 1
        Catch ex As Exception
            ' Returning 0 makes Insert_Student_Course return -2.
            Return 0

        End Try
    End Function


#End Region

#Region "Delete Function"
    'delete student_misc type
    Public Function fcn_delete_mics_type(ByVal student_mics_type_id As Integer, ByVal loc_id As Integer) As Integer
        ' There is no Try. Errors reach the caller, and inside Insert_Student_Misc_type they
        ' become -3.
        m_std_command = New SqlCommand()
        m_std_command.CommandType = CommandType.StoredProcedure
        ' Uses SQLHelper.Transaction, so the delete joins the transaction that Insert_Student
        ' opened.
        m_std_command.Transaction = SQLHelper.Transaction
        m_std_command.Connection = igisqlconnection
        m_std_command.CommandText = "COM_STU_MISC_NO_DETL_MST_T_DEL_SP"
        With m_std_command.Parameters
            .Add(New SqlParameter("@M_Student_MiscNo_Id", SqlDbType.Int)).Value = student_mics_type_id
            .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = loc_id
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        With m_std_command
            ' Name lookup is case-insensitive, so "@Message" resolves to the parameter added as
            ' "@MESSAGE".
            .Parameters("@Message").Direction = ParameterDirection.Output
        End With
        ' Opens the shared connection only when it is closed, right before execution.
        If igisqlconnection.State = ConnectionState.Closed Then igisqlconnection.Open()
        m_std_command.ExecuteNonQuery()

        Dim res As Integer = m_std_command.Parameters("@MESSAGE").Value
        Return res

    End Function

    ''' <summary>
    ''' When ids is omitted, an empty string is sent, not SQL null.
    ''' </summary>
    Public Function fcn_delete_couse_type(ByVal student_course_id As Integer, Optional ByVal ids As String = "") As Integer
        m_std_command = New SqlCommand()
        m_std_command.CommandType = CommandType.StoredProcedure
        m_std_command.Transaction = SQLHelper.Transaction
        m_std_command.Connection = igisqlconnection
        m_std_command.CommandText = "COM_STU_COURSE_MST_DEL_SP"
        With m_std_command.Parameters
            .Add(New SqlParameter("@M_Student_Course_Id", SqlDbType.Int)).Value = student_course_id
            ' Insert_Student_Course passes the row's location id here as text.
            .Add(New SqlParameter("@IDS", SqlDbType.VarChar)).Value = ids
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        With m_std_command
            .Parameters("@Message").Direction = ParameterDirection.Output
        End With
        If igisqlconnection.State = ConnectionState.Closed Then igisqlconnection.Open()
        m_std_command.ExecuteNonQuery()

        ' Returned to the caller, though Insert_Student_Course does not read it.
        Dim res As Integer = m_std_command.Parameters("@MESSAGE").Value
        Return res

    End Function

    ''' <summary>
    ''' Delete Multiple Student
    ''' </summary>
    ''' <param name="ids"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Fcn_delete_studnet(ByVal ids As String) As Integer
        ' Sends the whole ids string in one call. How it is split into student ids is decided by
        ' COM_STUDENT_MST_DEL_MUL_SP.
        m_std_command = New SqlCommand()
        m_std_command.CommandType = CommandType.StoredProcedure
        ' Does not begin a transaction itself. It joins whatever SQLHelper.Transaction holds when
        ' called.
        m_std_command.Transaction = SQLHelper.Transaction
        m_std_command.Connection = igisqlconnection
        m_std_command.CommandText = "COM_STUDENT_MST_DEL_MUL_SP"
        With m_std_command.Parameters
            .Add(New SqlParameter("@IDS", SqlDbType.VarChar)).Value = ids
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        With m_std_command
            .Parameters("@Message").Direction = ParameterDirection.Output
        End With
        If igisqlconnection.State = ConnectionState.Closed Then igisqlconnection.Open()
        ' There is no Try, so execution errors propagate to the caller.
        m_std_command.ExecuteNonQuery()

        Dim res As Integer = m_std_command.Parameters("@MESSAGE").Value
        Return res

    End Function

#End Region

#Region "Insert In course complete"

    ''' <summary>
    ''' Sets the completion flag of each listed enrolment and returns the code of the last one. An
    ''' empty collection returns 0.
    ''' </summary>
    Public Function UpdateCourseComplete(ByVal col As Collection) As Long
        Dim course_complete As Student_Course
        Dim res As Long
        Dim i As Integer
        Try
            For i = 1 To col.Count
                course_complete = CType(col(i), Student_Course)
                m_std_command = New SqlCommand()
                m_std_command.CommandType = CommandType.StoredProcedure
                ' One command per row, each joining SQLHelper.Transaction. Rows already written
                ' stay pending in that transaction until the caller commits.
                m_std_command.CommandText = "COM_STU_COURSE_COMPLETE_UP_SP"
                m_std_command.Transaction = SQLHelper.Transaction
                m_std_command.Connection = igisqlconnection
                With m_std_command.Parameters
                    .Add(New SqlParameter("@STUDENT_COURSE_ID", SqlDbType.Int)).Value = course_complete.Student_Course_Id
                    .Add(New SqlParameter("@COURSE_COMPLETE", SqlDbType.VarChar)).Value = course_complete.Course_Complete
                    ' The output parameter is named @MESSEGE, and the procedure's declared name
                    ' must match it. The 0 set here is replaced by the output value.
                    .Add(New SqlParameter("@MESSEGE", SqlDbType.Int)).Value = 0

                End With
                With m_std_command
                    .Parameters("@STUDENT_COURSE_ID").Direction = ParameterDirection.Input
                    .Parameters("@COURSE_COMPLETE").Direction = ParameterDirection.Input
                    .Parameters("@MESSEGE").Direction = ParameterDirection.Output
                End With
                m_std_command.ExecuteNonQuery()
                ' Overwritten per row, so a negative code from an earlier row is lost unless it is
                ' the last one.
                res = m_std_command.Parameters("@MESSEGE").Value
                m_std_command.Dispose()
                m_std_command = Nothing
            Next
            Return res
        Catch ex As Exception
            ' Any exception rolls back the transaction and returns -1.
            RollbackTransaction()
            Return -1
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Looks up one student's email-related view row for a location.
    ''' </summary>
    Public Function fngetEmailDetails(ByVal loc As Integer, ByVal Stud_mst_id As Integer) As DataTable
        Try
            Dim spParam(1) As IDbDataParameter
            spParam(0) = New SqlParameter("@LOC", loc)
            spParam(1) = New SqlParameter("@STUDENT_MST_ID", Stud_mst_id)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_STUDENT_V_GET_SP", spParam)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#Region "Insert Student"
    ''' <summary>
    ''' Writes one company-history row from the master structure. Company name, profession and VAT
    ''' are sent as stored here, not passed through ModComm.FormatCharData as in Update_Student.
    ''' </summary>
    Public Function fncomapany_history_ins(ByVal comp_his As Student_Mst) As Integer
        Dim result As Integer
        Try
            m_std_command = New SqlCommand()
            m_std_command.Connection = igisqlconnection
            m_std_command.Transaction = Transaction
            m_std_command.CommandType = CommandType.StoredProcedure
            m_std_command.CommandText = "COM_STU_COMAPNY_HISTORY_MST_INS_SP"
            With m_std_command.Parameters
                ' Must be the saved student's id. Insert_Student sets it from Insert_Std's result
                ' before calling.
                .Add(New SqlParameter("@M_STUDENT_MST_ID", SqlDbType.Int)).Value = comp_his.Student_Mst_Id
                .Add(New SqlParameter("@M_COMPANY_NAME", SqlDbType.NVarChar)).Value = comp_his.Company_Name
                .Add(New SqlParameter("@M_PROFESSION", SqlDbType.NVarChar)).Value = comp_his.Profession
                .Add(New SqlParameter("@M_VAT", SqlDbType.NVarChar)).Value = comp_his.company_VAT
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
            End With
            With m_std_command
                .Parameters("@Message").Direction = ParameterDirection.Output
            End With
            m_std_command.ExecuteNonQuery()
            result = m_std_command.Parameters("@MESSAGE").Value
        Catch ex As Exception
            ' Failures are reported as -3, which makes Insert_Student roll back.
            result = -3
        End Try

        Return result
    End Function
#End Region

#Region "Get student company History"

    ''' <summary>
    ''' Returns the company-history rows for one student.
    ''' </summary>
    Public Function Get_Stud_Comp_History(ByVal studentId As Integer) As DataTable
        Try
            Dim spParam(0) As IDbDataParameter
            spParam(0) = New SqlParameter("@studentId", studentId)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_STU_COMPANY_HISTORY_GET_SP ", spParam)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

    Public Function getStudentID(ByVal studentId As Integer) As SqlDataReader
        Dim Sdr As SqlDataReader
        Dim objcmd As StringBuilder
        objcmd = New StringBuilder

        ' This opens its own connection from the "sytanixCN" app setting, outside any shared
        ' transaction. The open happens outside the Try, so a connection failure reaches the
        ' caller.
        objConn = New SqlConnection(ConfigurationManager.AppSettings("sytanixCN").ToString())
        If objConn.State = ConnectionState.Closed Then objConn.Open()
        Try
            objcmd.Length = 0
            objcmd.Append(" SELECT")
            objcmd.Append(" STUDENT_ID")
            objcmd.Append(" FROM")
            objcmd.Append(" COM_STUDENT_MST_T")
            objcmd.Append(" WHERE")
            ' The id is bound as a parameter, not concatenated into the SQL text.
            objcmd.Append(" STUDENT_MST_ID=@STUDENT_MST_ID")
            m_std_command = New SqlCommand(objcmd.ToString(), objConn)
            m_std_command.Parameters.Add(New SqlParameter("@STUDENT_MST_ID", SqlDbType.Int)).Value = studentId
            ' CloseConnection ties objConn to the reader. The caller closes both by closing the
            ' reader.
            Sdr = m_std_command.ExecuteReader(CommandBehavior.CloseConnection)
            getStudentID = Sdr
            ' Clears only the local variable. The reader already assigned to the function result
            ' stays open.
            Sdr = Nothing
            m_std_command.Dispose()
            m_std_command = Nothing
        Catch ex As Exception
            ' On a query failure the connection is closed here and Nothing is returned, so callers
            ' must check for Nothing.
            objConn.Close()
            Sdr = Nothing
            getStudentID = Sdr
        End Try

    End Function


#End Region

End Class
