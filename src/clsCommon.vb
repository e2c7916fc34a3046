' Wraps a set of stored-procedure lookups (countries, cities, prefixes, misc types, courses,
' schedules, locations, report numbers and screen action rights) behind simple methods. Each
' method builds a fixed-size parameter array where the procedure needs one and hands it to
' SQLHelper. Every method returns a DataTable except GetUserActionRights, which returns a
' SqlDataReader. No call depends on another, so callers can use them in any order.
Imports System.Data
Imports System.Data.SqlClient

Public Class clsCommon
    Dim m_com_course As SqlCommand

    Public Function getCountry() As DataTable
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, _
                                          "COM_COUNTRY_MST_GET_SP")
    End Function

    Public Function getCity() As DataTable
        Dim arpList(0) As IDbDataParameter
        ' The city name is fixed here rather than taken from an argument, so callers of this
        ' method cannot filter cities by name.
        arpList(0) = New SqlParameter("@CITY_NAME ", "")
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, _
                                          "COM_CITY_MST_GET_SP", arpList)
    End Function

    Public Function getPrefix(ByVal intLocId As Integer) As DataTable
        Dim arpList(0) As IDbDataParameter
        arpList(0) = New SqlParameter("@loc_id ", intLocId)
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, _
                                          "COM_PREFIX_MST_GET_SP", arpList)
    End Function
    Public Function Get_Mics_type(ByVal id As Integer, ByVal intScrId As Integer) As DataTable
        ' The array bound of 1 gives two slots, one per parameter filled below; a larger bound
        ' would leave a slot passed as Nothing.
        Dim arpList(1) As IDbDataParameter
        arpList(0) = New SqlParameter("@loc_id ", id)
        arpList(1) = New SqlParameter("@SCREEN_ID", intScrId)
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, _
                                          "COM_MICS_TYPE_MST_GET_SCREEN_SP", arpList)
    End Function
    ''' <summary>
    ''' Omitted arguments arrive as 0 and are sent unchanged, so the stored procedure alone decides
    ''' how 0 for course or location is treated.
    ''' </summary>
    Public Function getCourse(Optional ByVal courseId As Integer = 0, Optional ByVal id As Integer = 0) As DataTable
        Dim arpList(1) As IDbDataParameter
        arpList(0) = New SqlParameter("@CourseId ", courseId)
        arpList(1) = New SqlParameter("@locationId ", id)
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, _
                                          "COM_COURSE_MST_GET_SP", arpList)
    End Function
    Public Function getReportNos(Optional ByVal loc As Integer = 0, Optional ByVal Report_No As String = "") As DataTable
        Dim arpList(1) As IDbDataParameter
        ' Unlike the other methods, this one catches any failure, whether in building parameters
        ' or running the procedure, and returns Nothing, so callers must test for Nothing before
        ' reading the table.
        Try
            arpList(0) = New SqlParameter("@LOCATION", loc)
            arpList(1) = New SqlParameter("@Report_No", Report_No)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "GET_REPORT_NOS_1", arpList)

        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    Public Function getLocation() As DataTable
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, _
                                          "GET_LOCATION_DETAILS")
    End Function
    ''' <summary>
    ''' The name suggests location details, but this sends only the location to GET_REPORT_NOS,
    ''' whereas getReportNos also sends a report number to GET_REPORT_NOS_1.
    ''' </summary>
    Public Function getlocationdetails(Optional ByVal loc As Integer = 0) As DataTable
        Dim arpList(0) As IDbDataParameter
        arpList(0) = New SqlParameter("@LOCATION", loc)
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, _
                                          "GET_REPORT_NOS", arpList)
    End Function
    Public Function getCourseSchedule(Optional ByVal schId As Integer = 0, Optional ByVal courseId As Integer = 0, Optional ByVal id As Integer = 0, Optional ByVal Venue As String = "", Optional ByVal school_id As Integer = 0) As DataTable
        ' Five optional filters map in order to slots 0 to 4; adding a filter means raising this
        ' bound as well as adding its slot.
        Dim arpList(4) As IDbDataParameter
        arpList(0) = New SqlParameter("@Course_Schedule_Id ", schId)
        arpList(1) = New SqlParameter("@CourseId ", courseId)
        arpList(2) = New SqlParameter("@locationId ", id)
        arpList(3) = New SqlParameter("@CourseVenue", Venue)
        arpList(4) = New SqlParameter("@school_id", school_id)

        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, _
                                          "COM_COURSE_SCHEDULE_MST_GET2_SP", arpList)
    End Function
    ''' <summary>
    ''' Uses the same filters as getCourseSchedule minus the venue, but calls a different procedure,
    ''' so results may differ even with equal arguments.
    ''' </summary>
    Public Function getCourseScheduleAll(Optional ByVal schId As Integer = 0, Optional ByVal courseId As Integer = 0, Optional ByVal id As Integer = 0, Optional ByVal schoolId As Integer = 0) As DataTable
        Dim arpList(3) As IDbDataParameter
        arpList(0) = New SqlParameter("@Course_Schedule_Id ", schId)
        arpList(1) = New SqlParameter("@CourseId ", courseId)
        arpList(2) = New SqlParameter("@locationId ", id)
        arpList(3) = New SqlParameter("@school_id", schoolId)


        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, _
                                          "COM_COURSE_SCHEDULE_GET_SP", arpList)
    End Function
    ''' <summary>
    ''' Returns an open reader instead of a filled table, so the caller owns it and must close it
    ''' after reading the rights rows.
    ''' </summary>
    Public Function GetUserActionRights(ByVal FormId As Long, ByVal RoleId As String) As SqlDataReader
        Dim argList(1) As IDbDataParameter
        argList(0) = New SqlParameter("@SCREEN_ID", FormId)
        argList(1) = New SqlParameter("@USER_ROLE_ID", RoleId)
        Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "SEC_USER_ROLE_ACTION_MST_GET", argList)
    End Function

End Class
