Imports System
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic

''' <summary>
''' Data access for user accounts, their role links and department links, and login and lookup
''' queries. Each method calls a stored procedure or a SQL statement through SQLHelper. Most methods
''' turn an exception into a sentinel return value instead of throwing it: Nothing for readers and
''' tables, -1 for status codes, 0 for counts, and True in CheckUnique.
''' </summary>
Public Class clsUser

    ''' <summary>
    ''' One user's master record. Callers wrap it as item 1 of a Collection for InsertMaster,
    ''' UpdateMaster, UpdateMaster_S, Update and CheckUnique. The password-change Update overload
    ''' takes it directly. Each procedure call sends only a subset of these fields.
    ''' </summary>
    Public Structure UserDetail
        Dim UserId As Long
        Dim UserLoginName As String
        Dim UserLoginPassword As String
        Dim UserFirstName As String
        Dim UserLastName As String
        Dim UserStatusId As Integer
        Dim UserEmp_id As Integer
        Dim UserIntermediateStatus As String
        Dim UserDeptCount As Long
        Dim UserUserRoleCount As Long
        Dim EnteredBy As String
        Dim EnteredOn As Date
        Dim ModifiedBy As String
        Dim ModifiedOn As Date
        Dim MachineName As String
        Dim Rmc As Integer
        Dim LocationId As Integer
        Dim DefaultScreen As Integer
        Dim DefaultTab As Integer
        Dim School As String
    End Structure

    ''' <summary>
    ''' Field holder for a link between an assortment and a user role. Unlike UserDetail, its audit
    ''' dates are strings, not Date values.
    ''' </summary>
    Public Structure AssortmentToUserRole
        Dim UserRoleId As Long
        Dim AssortmentId As Long
        Dim AssortmentUserRoleStatus As String
        Dim EnteredBy As String
        Dim EnteredOn As String
        Dim ModifiedBy As String
        Dim ModifiedOn As String
        Dim MachineName As String
    End Structure

    ''' <summary>
    ''' Field holder for a user role record. Here locationId is a String, while the link structures
    ''' below use Integer for the same name.
    ''' </summary>
    Public Structure UserRole
        Dim UserRoleId As Long
        Dim UserRoleName As String
        Dim UserRoleDescription As String
        Dim UserRoleUserCount As Long
        Dim UserRoleSystemStatus As String
        Dim EnteredBy As String
        Dim EnteredOn As Date
        Dim ModifiedBy As String
        Dim ModifiedOn As Date
        Dim MachineName As String
        Dim locationId As String
    End Structure

    ''' <summary>
    ''' Field holder for one permitted action, keyed by role, screen and action id.
    ''' </summary>
    Public Structure UserRoleAction
        Dim UserRoleId As Long
        Dim ScreenId As Long
        Dim ActionId As Long
        Dim EnteredBy As String
        Dim EnteredOn As Date
        Dim ModifiedBy As String
        Dim ModifiedOn As Date
        Dim MachineName As String
    End Structure

    ''' <summary>
    ''' One user-to-department link. These are the items InsertUserToDept and CheckCompDepartment
    ''' read from their collections. InsertUserToDept replaces UserId with intMasterUserId whenever
    ''' that argument is positive.
    ''' </summary>
    Public Structure UserToDepartment
        Dim UserId As Long
        Dim DepartmentId As Long
        Dim UserDepartmentStatus As String
        Dim EnteredBy As String
        Dim EnteredOn As String
        Dim ModifiedBy As String
        Dim ModifiedOn As String
        Dim MachineName As String
        Dim locationId As Integer
        Dim rmc As Integer
    End Structure

    ''' <summary>
    ''' One user-to-role link, as read by InsertUserRole and UpdateUserRole. InsertUserRole can
    ''' replace both UserRoleId and UserId with its master arguments.
    ''' </summary>
    Public Structure UserToUserRole
        Dim UserRoleId As Long
        Dim UserId As Long
        Dim UserUserRoleStatus As String
        Dim EnteredBy As String
        Dim EnteredOn As String
        Dim ModifiedBy As String
        Dim ModifiedOn As String
        Dim MachineName As String
        Dim locationId As Integer
    End Structure

    ' Declare command variable
    Private mCommand As SqlCommand
    Private objConn As SqlConnection
    Private mTranction As SqlTransaction
    Private mErrNo As Long
    ''' <summary>
    ''' Holds the last status in Insert, Update, Update_S and Delete. The single-step methods below
    ''' declare a local of the same name, so their results reach this field only through the
    ''' assignments made in those orchestrating methods.
    ''' </summary>
    Private mlngErrNum As Long


#Region "Login Related Fucntions"
    ''' <summary>
    ''' Returns an open reader for the caller to read and close. If the call throws, the result is
    ''' Nothing, so callers must test for Nothing before calling Read.
    ''' </summary>
    Public Function getDepartment() As SqlDataReader
        Try
            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_DEPARTMENT_MST_GET_ALL"))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function
    ''' <summary>
    ''' Looks up a login by user name and password. Both values pass through ModComm.FormatCharData
    ''' before binding. The result is an open reader, or Nothing if anything throws.
    ''' </summary>
    Public Function getLoginDetails(ByVal strUserName As String, ByVal strPwd As String) As SqlDataReader

        ' A VB array bound of 1 gives two slots, indexes 0 and 1, one for each parameter.
        Dim arrUser(1) As System.Data.IDbDataParameter

        Try
            arrUser(0) = New SqlParameter("@USER_NAME", ModComm.FormatCharData(strUserName).ToString())
            arrUser(1) = New SqlParameter("@USER_PWD", ModComm.FormatCharData(strPwd).ToString())
            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "GET_LOGINUSER_DETAILS", arrUser))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function


    ''' <summary>
    ''' Login lookup that matches on first name, last name and password instead of a login name. All
    ''' three values are formatted with ModComm.FormatCharData first.
    ''' </summary>
    Public Function getLoginDetailsClientWithName(ByVal strUserFName As String, ByVal strUserLName As String, ByVal strPwd As String) As SqlDataReader

        ' A bound of 2 gives the three slots needed for first name, last name and password.
        Dim arrUser(2) As System.Data.IDbDataParameter

        Try
            arrUser(0) = New SqlParameter("@USER_FNAME", ModComm.FormatCharData(strUserFName).ToString())
            arrUser(1) = New SqlParameter("@USER_LNAME", ModComm.FormatCharData(strUserLName).ToString())
            arrUser(2) = New SqlParameter("@USER_PWD", ModComm.FormatCharData(strPwd).ToString())
            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "[GET_LOGINUSER_DETAILS_CLIENT_WITH_NAME]", arrUser))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as getLoginDetails but calls a different procedure. Callers choose which login
    ''' path applies.
    ''' </summary>
    Public Function getLoginDetailsClient(ByVal strUserName As String, ByVal strPwd As String) As SqlDataReader

        Dim arrUser(1) As System.Data.IDbDataParameter

        Try
            arrUser(0) = New SqlParameter("@USER_NAME", ModComm.FormatCharData(strUserName).ToString())
            arrUser(1) = New SqlParameter("@USER_PWD", ModComm.FormatCharData(strPwd).ToString())
            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "GET_LOGINUSER_DETAILS_CLIENT", arrUser))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function

    Public Function getUserRoles(ByVal UserRoleId As Long) As String

        Dim arrUser(0) As System.Data.IDbDataParameter
        Dim dt As DataTable
        Dim i As Integer
        Dim strUserRole As New System.Text.StringBuilder
        Try
            strUserRole.Append("")

            arrUser(0) = New SqlParameter("@USER_ID", UserRoleId)
            dt = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SEC_USER_ROLE_FOR_USER_GET_SP", arrUser)
            ' Walks rows 0 through Count-1. When the table is empty, Count-1 is -1 and the body
            ' never runs.
            For i = 0 To dt.Rows.Count - 1
                strUserRole.Append(dt.Rows(i).Item(0))
                ' A comma is added only between values. For three rows, i = 0 and 1 add a comma
                ' and i = 2, the last row, does not, so there is no trailing separator.
                If i <> dt.Rows.Count - 1 Then
                    strUserRole.Append(",")
                End If
            Next i
            Return (strUserRole.ToString)
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function

    ''' <summary>
    ''' The role value is bound as a string, which matches the comma-joined text getUserRoles
    ''' returns. The result is an open reader, or Nothing on error.
    ''' </summary>
    Public Function getUserScreen(ByVal UserRoleId As String) As SqlDataReader

        Dim arrUser(0) As System.Data.IDbDataParameter

        Try
            arrUser(0) = New SqlParameter("@USER_ROLE", UserRoleId)

            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "GET_LOGINUSER_SCREENS", arrUser))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function
#End Region

#Region "User Related Function"

    ''' <summary>
    ''' Creates a user and its role links as one transaction. InsertMaster runs first. Its status,
    ''' when not negative, is taken as the new user id and handed to InsertUserRole. The method
    ''' returns that id on success, or the first negative status after rolling back.
    ''' </summary>
    Public Function Insert(ByVal colUser As Collection, ByVal colUserRole As Collection, ByVal ColSelDept As Collection, ByRef lngRowInt As Integer, ByVal strGrpIds As String) As Long

        Dim dr As SqlDataReader
        Dim lngCount As Integer = 1
        Try
            'STARTS HERE TRANSACTION
            SQLHelper.BeginTransaction()

            ' A negative @MESSAGE marks failure. Any other value is used as the new user's id. For
            ' example, a message of 42 makes every role link point at user 42, and 42 is returned.
            mlngErrNum = InsertMaster(colUser, "A", "A", strGrpIds)
            ' Rolling back here discards the master row, so no user is left without the role links
            ' that were meant to go with it.
            If mlngErrNum < 0 Then
                SQLHelper.RollbackTransaction()
                Return mlngErrNum
            End If
            ' CInt narrows the Long status. A value beyond the Integer range raises an
            ' OverflowException, which the Catch below turns into -1.
            lngCount = CInt(mlngErrNum)

            ' Passing 0 as the role override keeps each item's own UserRoleId. Passing the new id
            ' as the user override makes every link point at the user just created. If that id is
            ' 0 it is not positive, so each item's own UserId is used instead.
            mlngErrNum = InsertUserRole(colUserRole, "A", "A", 0, lngCount)
            If mlngErrNum < 0 Then
                SQLHelper.RollbackTransaction()
                Return mlngErrNum
            End If

            ' The commit is reached only when both steps returned a non-negative status.
            SQLHelper.CommitTransaction()
            Return lngCount


        Catch ex As Exception
            ' Any exception in the steps above is reported as -1.
            Return (-1)
        End Try
    End Function

    ''' <summary>
    ''' Updates a user and replaces its role links in one transaction: update the master row, delete
    ''' all of the user's role links, then insert the links in ColUserRole. A negative status from
    ''' any step rolls back and is returned.
    ''' </summary>
    Public Function Update(ByVal ColUser As Collection, ByVal ColUserRole As Collection, ByVal ColSelDept As Collection, ByRef lngRowInt As Integer, Optional ByVal userId As Long = 0, Optional ByVal strGrpIds As String = "") As Long

        Dim dr As SqlDataReader
        Dim mUserDetail As UserDetail
        Dim ColUserSel As Integer
        Try
            'STARTS HERE TRANSACTION
            SQLHelper.BeginTransaction()

            ' UpdateMaster sends the login password along with the other master fields.
            mlngErrNum = UpdateMaster(ColUser, "A", "A", strGrpIds)
            If mlngErrNum < 0 Then
                SQLHelper.RollbackTransaction()
                Return mlngErrNum
            End If

            ' Item 1 must be a UserDetail. Its UserId decides whose role links are removed. A
            ' different item type fails the cast, and the Catch rolls back and returns -1.
            mUserDetail = ColUser(1)

            ' Deleting before inserting makes the final role set exactly the collection's
            ' contents. In the reverse order, the delete would also remove the links just added.
            mlngErrNum = DeleteUserRole(ColUserRole, 0, mUserDetail.UserId, "A")
            If mlngErrNum < 0 Then
                SQLHelper.RollbackTransaction()
                Return mlngErrNum
            End If

            ' ColUserSel is 0 here and the user override is omitted, so each item's own UserRoleId
            ' and UserId are used. The items must therefore already carry this user's id.
            mlngErrNum = InsertUserRole(ColUserRole, "A", "A", ColUserSel)
            If mlngErrNum < 0 Then
                SQLHelper.RollbackTransaction()
                Return mlngErrNum
            End If

            'Ends Here
            SQLHelper.CommitTransaction()
            ' On success this returns ColUserSel, whose value here is 0. Callers should tell
            ' success from failure by the sign of the result, not read it as an id.
            Return ColUserSel


        Catch ex As Exception
            ' An exception at any point undoes every step done so far in this transaction.
            SQLHelper.RollbackTransaction()
            Return (-1)
        End Try
    End Function

    ''' <summary>
    ''' Same delete-then-insert flow as Update, but the master step is UpdateMaster_S, which sends
    ''' no login password.
    ''' </summary>
    Public Function Update_S(ByVal ColUser As Collection, ByVal ColUserRole As Collection, ByVal ColSelDept As Collection, ByRef lngRowInt As Integer, Optional ByVal userId As Long = 0, Optional ByVal strGrpIds As String = "") As Long

        Dim dr As SqlDataReader
        Dim mUserDetail As UserDetail
        Dim ColUserSel As Integer
        Try
            'STARTS HERE TRANSACTION
            SQLHelper.BeginTransaction()

            ' A negative status from UpdateMaster_S stops the flow before any role link is
            ' touched.
            mlngErrNum = UpdateMaster_S(ColUser, "A", "A", strGrpIds)
            If mlngErrNum < 0 Then
                SQLHelper.RollbackTransaction()
                Return mlngErrNum
            End If

            mUserDetail = ColUser(1)

            ' UserId is taken from item 1 of ColUser, so that item must be a UserDetail.
            mlngErrNum = DeleteUserRole(ColUserRole, 0, mUserDetail.UserId, "A")
            If mlngErrNum < 0 Then
                SQLHelper.RollbackTransaction()
                Return mlngErrNum
            End If

            ' Each item supplies its own role id and user id, because no override values are
            ' passed.
            mlngErrNum = InsertUserRole(ColUserRole, "A", "A", ColUserSel)
            If mlngErrNum < 0 Then
                SQLHelper.RollbackTransaction()
                Return mlngErrNum
            End If

            'Ends Here
            SQLHelper.CommitTransaction()
            Return ColUserSel


        Catch ex As Exception
            SQLHelper.RollbackTransaction()
            Return (-1)
        End Try
    End Function
    ''' <summary>
    ''' Removes a user's role links and then the user's master row inside one transaction. If either
    ''' step gives a negative status, both are undone. On success the method returns DeleteMaster's
    ''' status.
    ''' </summary>
    Public Function Delete(ByVal ColUser As Collection, ByVal ColUserRole As Collection, ByVal ColSelDept As Collection, ByVal userId As String) As Long

        Dim dr As SqlDataReader
        Dim CountDept As Integer
        Try

            'STARTS HERE TRANSACTION
            SQLHelper.BeginTransaction()

            ' userId is already a string and is passed through unchanged to DeleteUserRole's
            ' string parameter.
            mlngErrNum = DeleteUserRole(ColUserRole, 0, userId, "A")
            If mlngErrNum < 0 Then
                SQLHelper.RollbackTransaction()
                Return mlngErrNum
            End If

            ' Runs only after the role links were removed without a negative status.
            mlngErrNum = DeleteMaster(ColUser, userId)
            If mlngErrNum < 0 Then
                SQLHelper.RollbackTransaction()
                Return mlngErrNum
            End If

            SQLHelper.CommitTransaction()

            ' By this point the status is known to be non-negative.
            Return mlngErrNum

        Catch ex As Exception
            SQLHelper.RollbackTransaction()
            Return (-1)
        End Try

    End Function
#End Region

#Region "User Master Functions"

    Public Function InsertMaster(ByVal colUser As Collection, Optional ByVal strUserName As String = "A", Optional ByVal strMachineName As String = "A", Optional ByVal strGrpIds As String = "") As Long
        Dim mUserDetail As UserDetail
        ' This local hides the class field of the same name, so the field changes only when a
        ' caller assigns this method's result to it.
        Dim mlngErrNum As Long
        Try
            mUserDetail = colUser(1)
            mCommand = New SqlCommand
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.CommandText = "SEC_USER_MST_INS_SP"
            ' ADO.NET requires a command's Transaction to belong to its Connection. Both are
            ' therefore taken from SQLHelper, so the insert joins the caller's open transaction.
            mCommand.Transaction = SQLHelper.Transaction
            mCommand.Connection = SQLHelper.igisqlconnection
            With mCommand.Parameters
                .Add(New SqlParameter("@LOGIN_NAME", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserDetail.UserLoginName)
                .Add(New SqlParameter("@LOGIN_PASSWORD", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserDetail.UserLoginPassword)
                .Add(New SqlParameter("@USER_STATUS_ID", SqlDbType.Int)).Value = mUserDetail.UserStatusId
                ' strGrpIds is sent as one varchar value. How it is split, if at all, is left to
                ' the procedure.
                .Add(New SqlParameter("@GRP_ID", SqlDbType.VarChar)).Value = ModComm.FormatCharData(strGrpIds)
                .Add(New SqlParameter("@ENTERED_BY", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserDetail.EnteredBy)
                .Add(New SqlParameter("@MODIFIED_BY", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserDetail.ModifiedBy)
                .Add(New SqlParameter("@MACHINE_NAME", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserDetail.MachineName)
                .Add(New SqlParameter("@RMC", SqlDbType.Int)).Value = mUserDetail.Rmc
                .Add(New SqlParameter("@LOCATION_ID", SqlDbType.Int)).Value = mUserDetail.LocationId
                .Add(New SqlParameter("@DEFAULT_SCREEN", SqlDbType.Int)).Value = mUserDetail.DefaultScreen
                .Add(New SqlParameter("@SCH_MST_ID", SqlDbType.VarChar)).Value = mUserDetail.School
                ' This starting value is replaced by the procedure, because the parameter is
                ' switched to Output before execution.
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
            End With
            ' The direction must be set before ExecuteNonQuery, or the procedure's value would not
            ' be copied back into this parameter.
            mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output

            mCommand.ExecuteNonQuery()

            ' The Object value is converted to Long implicitly. If the procedure leaves @MESSAGE
            ' as NULL, the conversion of DBNull throws, and the Catch returns -1.
            mlngErrNum = mCommand.Parameters("@MESSAGE").Value
            ' The command is disposed and the shared field cleared, so the next method starts from
            ' a fresh command.
            mCommand.Dispose()
            mCommand = Nothing
            Return (mlngErrNum)
        Catch ex As Exception
            Return -1
        End Try
    End Function 'InsertMaster

    Public Function UpdateMaster(ByVal colUser As Collection, ByVal strUserName As String, ByVal strMachineName As String, ByVal strGrpIds As String) As Long

        Dim mUserDetail As UserDetail
        Dim mlngErrNum As Long
        Try

            mUserDetail = colUser(1)
            mCommand = New SqlCommand
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.CommandText = "SEC_USER_MST_UP_SP"
            mCommand.Transaction = SQLHelper.Transaction
            mCommand.Connection = SQLHelper.igisqlconnection
            With mCommand.Parameters
                .Add(New SqlParameter("@USER_ID", SqlDbType.Int)).Value = mUserDetail.UserId
                .Add(New SqlParameter("@LOGIN_NAME", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserDetail.UserLoginName)
                .Add(New SqlParameter("@LOGIN_PASSWORD", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserDetail.UserLoginPassword)
                ' UserStatusId is bound with a VarChar parameter type, so it is sent as its text
                ' form.
                .Add(New SqlParameter("@USER_STATUS_ID", SqlDbType.VarChar)).Value = mUserDetail.UserStatusId
                .Add(New SqlParameter("@MODIFIED_BY", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserDetail.ModifiedBy)
                .Add(New SqlParameter("@RMC", SqlDbType.Int)).Value = mUserDetail.Rmc
                .Add(New SqlParameter("@LOCATION_ID", SqlDbType.Int)).Value = mUserDetail.LocationId
                .Add(New SqlParameter("@DEFAULT_SCREEN", SqlDbType.Int)).Value = mUserDetail.DefaultScreen
                .Add(New SqlParameter("@SCH_MST_ID", SqlDbType.VarChar)).Value = mUserDetail.School
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
            End With
            mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output

            mCommand.ExecuteNonQuery()

            mlngErrNum = mCommand.Parameters("@MESSAGE").Value
            mCommand.Dispose()
            mCommand = Nothing
            Return (mlngErrNum)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Function UpdateMaster_S(ByVal colUser As Collection, ByVal strUserName As String, ByVal strMachineName As String, ByVal strGrpIds As String) As Long

        Dim mUserDetail As UserDetail
        Dim mlngErrNum As Long
        Try

            mUserDetail = colUser(1)
            mCommand = New SqlCommand
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.CommandText = "SEC_USER_MST_UP_S_SP"
            mCommand.Transaction = SQLHelper.Transaction
            mCommand.Connection = SQLHelper.igisqlconnection
            With mCommand.Parameters
                .Add(New SqlParameter("@USER_ID", SqlDbType.Int)).Value = mUserDetail.UserId
                .Add(New SqlParameter("@LOGIN_NAME", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserDetail.UserLoginName)
                .Add(New SqlParameter("@USER_STATUS_ID", SqlDbType.VarChar)).Value = mUserDetail.UserStatusId
                .Add(New SqlParameter("@MODIFIED_BY", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserDetail.ModifiedBy)
                .Add(New SqlParameter("@RMC", SqlDbType.Int)).Value = mUserDetail.Rmc
                .Add(New SqlParameter("@LOCATION_ID", SqlDbType.Int)).Value = mUserDetail.LocationId
                .Add(New SqlParameter("@DEFAULT_SCREEN", SqlDbType.Int)).Value = mUserDetail.DefaultScreen
                .Add(New SqlParameter("@SCH_MST_ID", SqlDbType.VarChar)).Value = mUserDetail.School
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
            End With
            mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output

            mCommand.ExecuteNonQuery()

            mlngErrNum = mCommand.Parameters("@MESSAGE").Value
            mCommand.Dispose()
            mCommand = Nothing
            Return (mlngErrNum)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar the procedure gives for the two ids. CLng turns a Nothing scalar, which
    ''' means no rows, into 0. A DBNull scalar throws and is also caught as 0, so 0 covers "none",
    ''' "no result" and failure alike.
    ''' </summary>
    Public Function GetSecUserLoginCount(Optional ByVal lngLoginUserID As Long = 0, Optional ByVal lngUserId As Long = 0, Optional ByVal strUserName As String = "") As Long
        Dim sqlparam(1) As IDbDataParameter
        Try
            sqlparam(0) = New SqlParameter("@LoginUserID", lngLoginUserID)
            sqlparam(1) = New SqlParameter("@UserId", lngUserId)
            Return CLng(SQLHelper.ExecuteScalar(CommandType.StoredProcedure, "SEC_USER_LOGIN_COUNT_GET_SP", sqlparam))
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function DeleteMaster(ByVal colUser As Collection, Optional ByVal lngUserId As String = "", Optional ByVal strMachineName As String = "") As Long

        Dim mlngErrNum As Long
        Try

            mCommand = New SqlCommand
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.CommandText = "SEC_USER_MST_DEL_SP"
            mCommand.Transaction = SQLHelper.Transaction
            mCommand.Connection = SQLHelper.igisqlconnection
            With mCommand.Parameters
                .Add(New SqlParameter("@USER_ID", SqlDbType.VarChar)).Value = lngUserId
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
            End With
            mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output
            mCommand.ExecuteNonQuery()

            ' A negative value is the failure signal that Delete checks in order to roll back.
            mlngErrNum = mCommand.Parameters("@MESSAGE").Value

            If mlngErrNum < 0 Then
                Return (mlngErrNum)
            End If
            Return (mlngErrNum)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns True when some other user already has the same login name, ignoring case, and False
    ''' otherwise. Any exception also returns True, so a failed check reads as a duplicate. The rows
    ''' come from GetUserDr. The connection opened here is closed in Finally.
    ''' </summary>
    Public Function CheckUnique(ByVal coluser As Collection) As Boolean
        Dim dr As SqlDataReader
        Dim UserDetail As UserDetail
        Dim DeptStores As Long
        ' The connection string is read from AppSettings by key. Open runs before the Try, so a
        ' connection failure reaches the caller as an exception instead of True.
        Dim cn As New SqlConnection(ConfigurationManager.AppSettings("Sql_Connection_String"))
        cn.Open()
        Try
            UserDetail = coluser(1)
            Dim UserName As String = UserDetail.UserLoginName
            ' A UserId of 0 marks a user not yet saved. Any other value is the id of the record
            ' being edited.
            DeptStores = UserDetail.UserId
            ' Called with all defaults: an empty name, id 0 and status 0. Which rows come back is
            ' up to the procedure.
            dr = GetUserDr()
            CheckUnique = False
            While dr.Read
                ' For a new user, every existing login counts. For example, "Admin" typed against
                ' a stored "ADMIN" matches, because UCase makes both "ADMIN".
                If DeptStores = 0 Then
                    If UCase(CStr(dr("USER_LOGIN_NAME"))) = UCase(UserName) Then
                        CheckUnique = True
                        Exit While
                    End If
                Else
                    ' For an existing user, that user's own row is skipped, so keeping the current
                    ' name is allowed. With UserId 5 and name "jo", the row 5 "JO" is ignored but
                    ' a row 8 "jo" returns True.
                    If CInt(dr("USER_ID")) <> DeptStores Then
                        If UCase(CStr(dr("USER_LOGIN_NAME"))) = UCase(UserName) Then
                            CheckUnique = True
                            Exit While
                        End If
                    End If
                End If
            End While
            dr.Close()
            Return CheckUnique
        Catch ex As Exception
            ' The reader is closed only if it exists. If GetUserDr returned Nothing, the exception
            ' from dr.Read lands here and the result is True.
            If Not dr Is Nothing Then
                dr.Close()
            End If
            Return True
        Finally
            ' Runs on both the success path and the error path, so the connection opened above is
            ' always closed.
            cn.Close()
        End Try
    End Function
    'Checking Comp-Dept Combination.

    Public Function CheckCompDepartment(ByVal colComp As Collection, ByVal colDept As Collection) As Boolean
        Dim dr As SqlDataReader
        Dim mDept As UserToDepartment
        Dim count As Integer
        Dim a As String = ""
        Dim DepartmentList As String = ""
        Dim i As Integer
        Try
            ' Builds a comma-separated list of the collection's department ids. For example, ids 4
            ' and 9 give "4,9," before the trim below.
            For i = 1 To colDept.Count
                mDept = colDept(i)
                DepartmentList = DepartmentList & mDept.DepartmentId & ","
                count = count + 1
            Next

            ' The trim runs only for a non-empty list. For an empty string, Len minus one is -1,
            ' and Left throws on a negative length.
            If DepartmentList <> "" Then
                ' Drops the trailing comma, so "4,9," becomes "4,9".
                DepartmentList = Left(DepartmentList, Len(DepartmentList) - 1)
            End If

            dr.Close()
            Return CheckCompDepartment
        Catch ex As Exception
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Function

#End Region

#Region "User Role Related Function"

    Public Function InsertUserRole(ByVal colUserToUserRole As Collection, Optional ByVal strUserName As String = "A", Optional ByVal strMachineName As String = "A", Optional ByVal intMasterUserRoleId As Integer = 0, Optional ByVal intMasterUserId As Integer = 0) As Long
        Dim mUserToUserRole As UserToUserRole    'it holding structure value
        Dim mlngErrNum As Long      'holds the return value of the stored procedure
        Dim lngCount As Integer

        Try
            'Copying each item of the passed collection into res area
            For lngCount = 1 To colUserToUserRole.Count
                'Getting structure from collection
                mUserToUserRole = colUserToUserRole.Item(lngCount)

                'Creating an instance of command object
                mCommand = New SqlCommand

                'Managing all common links of creating an command object
                mCommand.CommandType = CommandType.StoredProcedure
                mCommand.CommandText = "SEC_USER_TO_USER_ROLE_MST_INS_SP"
                mCommand.Transaction = SQLHelper.Transaction
                mCommand.Connection = SQLHelper.igisqlconnection

                'Creating the parameters and passing values into them
                With mCommand.Parameters
                    ' A positive override applies one role to every item. With intMasterUserRoleId
                    ' = 3, every link gets role 3. With 0 or less, each item's own UserRoleId is
                    ' used.
                    If intMasterUserRoleId > 0 Then
                        .Add(New SqlParameter("@USER_ROLE_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(intMasterUserRoleId)
                    Else
                        .Add(New SqlParameter("@USER_ROLE_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(mUserToUserRole.UserRoleId)
                    End If
                    ' Insert uses this override to point every link at the user id it has just
                    ' created.
                    If intMasterUserId > 0 Then
                        .Add(New SqlParameter("@USER_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(intMasterUserId)
                    Else
                        .Add(New SqlParameter("@USER_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(mUserToUserRole.UserId)
                    End If
                    .Add(New SqlParameter("@User_User_Role_Status", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserToUserRole.UserUserRoleStatus)
                    .Add(New SqlParameter("@ENTERED_BY", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserToUserRole.EnteredBy)
                    .Add(New SqlParameter("@MODIFIED_BY", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserToUserRole.ModifiedBy)
                    .Add(New SqlParameter("@LOCATION_ID", SqlDbType.Int)).Value = mUserToUserRole.locationId
                    .Add(New SqlParameter("@MACHINE_NAME", SqlDbType.VarChar)).Value = mUserToUserRole.MachineName
                    .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
                End With

                'Declaring the Output Parameter
                mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output

                'Calling the Stored Procedure to insert the record in the database
                mCommand.ExecuteNonQuery()

                'Saving the return values of the stored procedure
                mlngErrNum = mCommand.Parameters("@MESSAGE").Value

                'Disposing the command object
                mCommand.Dispose()

                'Destroying the command object
                mCommand = Nothing
            Next 'Moving to next item of the collection

            'Returning the value returned by the stored procedure
            Return (mlngErrNum)
        Catch ex As Exception
            Return (-1)
        End Try
    End Function

    Public Function UpdateUserRole(ByVal colUserToUserRole As Collection, ByVal strUserName As String, ByVal strMachineName As String) As Long
        Dim mUserToUserRole As UserToUserRole    'it holding structure value
        Dim mlngErrNum As Long      'holds the return value of the stored procedure
        Dim lngCount As Integer
        Try
            'Copying each item of the passed collection into res area
            For lngCount = 1 To colUserToUserRole.Count
                'Getting structure from collection
                mUserToUserRole = colUserToUserRole.Item(lngCount)

                'Creating an instance of command object
                mCommand = New SqlCommand

                'Managing all common links of creating an command object
                mCommand.CommandType = CommandType.StoredProcedure
                mCommand.CommandText = "SEC_USER_TO_USER_ROLE_MST_STATUS_UP_SP"
                mCommand.Transaction = SQLHelper.Transaction
                mCommand.Connection = SQLHelper.igisqlconnection

                'Creating the parameters and passing values into them
                With mCommand.Parameters
                    .Add(New SqlParameter("@USER_ROLE_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(mUserToUserRole.UserRoleId)
                    .Add(New SqlParameter("@USER_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(mUserToUserRole.UserId)
                    .Add(New SqlParameter("@USER_ROLE_STATUS", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserToUserRole.UserUserRoleStatus)
                    .Add(New SqlParameter("@MODIFIED_BY", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserToUserRole.ModifiedBy)

                    .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
                End With
                'Declaring the Output Parameter
                mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output
                'Calling the Stored Procedure to update the record in the database
                mCommand.ExecuteNonQuery()

                'Saving the return values of the stored procedure
                mlngErrNum = mCommand.Parameters("@MESSAGE").Value

                'Disposing the command object
                mCommand.Dispose()

                'Destroying the command object
                mCommand = Nothing
            Next 'Moving to next item of the collection

            'Returning the value returned by the stored procedure
            Return (mlngErrNum)
        Catch ex As Exception
            Return (-1)
        End Try
    End Function

    Public Function DeleteUserRole(ByVal colUserToRole As Collection, Optional ByVal intUserRoleId As Integer = 0, Optional ByVal lngUserId As String = "", Optional ByVal strMachineName As String = "") As Long
        Dim mlngErrNum As Long
        Try
            mCommand = New SqlCommand
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.CommandText = "SEC_USER_TO_USER_ROLE_MST_DEL1_SP"
            mCommand.Transaction = SQLHelper.Transaction
            mCommand.Connection = SQLHelper.igisqlconnection
            With mCommand.Parameters
                .Add(New SqlParameter("@USER_ID", SqlDbType.VarChar)).Value = lngUserId
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
            End With
            mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output
            mCommand.ExecuteNonQuery()
            mlngErrNum = mCommand.Parameters("@MESSAGE").Value
            mCommand.Dispose()
            mCommand = Nothing
            Return (mlngErrNum)
        Catch ex As Exception
            Return (-1)
        End Try
    End Function
#End Region

#Region "Forget Password"

    Public Function GetUserDetails(ByVal strUsername As String, ByVal strPassword As String, ByVal lngComId As Long, ByVal lngDeptId As Long) As SqlDataReader
        Dim arrUser(2) As System.Data.IDbDataParameter
        Try

            arrUser(0) = New SqlParameter("@Username", strUsername)
            arrUser(1) = New SqlParameter("@Password", strPassword)
            arrUser(2) = New SqlParameter("@DeptId", lngDeptId)
            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "SEC_USER_MST_GET_SP", arrUser))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function

    Public Function UpdateLogin(ByVal MemberId As Long) As Long
        Dim mlngErrNum As Long
        Try
            mCommand = New SqlCommand
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.CommandText = "SEC_MEMBER_MST_LAST_LOGIN_UP_SP"
            mCommand.Transaction = SQLHelper.Transaction
            mCommand.Connection = SQLHelper.igisqlconnection
            With mCommand.Parameters
                .Add(New SqlParameter("@MemberId", SqlDbType.Int)).Value = MemberId
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
            End With
            mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output
            mCommand.ExecuteNonQuery()
            mlngErrNum = mCommand.Parameters("@MESSAGE").Value
            mCommand.Dispose()
            mCommand = Nothing
            Return (mlngErrNum)
        Catch ex As Exception
            Return (-1)
        End Try
    End Function

    ''' <summary>
    ''' Same calling pattern as UpdateLogin, but with the activation procedure. Commit or rollback
    ''' is left to whoever owns SQLHelper's transaction.
    ''' </summary>
    Public Function Activate(ByVal MemberId As Long) As Long
        Dim mlngErrNum As Long
        Try
            mCommand = New SqlCommand
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.CommandText = "SEC_ACTIVATE_USER_SP"
            mCommand.Transaction = SQLHelper.Transaction
            mCommand.Connection = SQLHelper.igisqlconnection
            With mCommand.Parameters
                .Add(New SqlParameter("@MemberId", SqlDbType.Int)).Value = MemberId
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
            End With
            mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output
            mCommand.ExecuteNonQuery()
            mlngErrNum = mCommand.Parameters("@MESSAGE").Value
            mCommand.Dispose()
            mCommand = Nothing
            Return (mlngErrNum)
        Catch ex As Exception
            Return (-1)
        End Try
    End Function

    ''' <summary>
    ''' Calls the procedure with no parameters and returns its reader, or Nothing on error.
    ''' </summary>
    Public Function GetActivateStatus(ByVal Userid As Long) As SqlDataReader

        Try
            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "SEC_AVTIVATE_STATUS_GET_SP"))
        Catch ex As Exception
            Return (Nothing)
        End Try

    End Function

#End Region

#Region "GetDepartment1"
    ''' <summary>
    ''' Returns the department list from a call with no parameters, or Nothing on error.
    ''' </summary>
    Public Function GetDepartment1(Optional ByVal lngUserId As Long = 0, Optional ByVal lngCompanyId As Long = 0, Optional ByVal strUserName As String = "") As SqlDataReader
        Try

            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "SEC_DEPARTMENT_MST_GET_SP"))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function
#End Region

#Region "User Lookup"
    ''' <summary>
    ''' Sends only the role id. The default of 0 is passed through as-is, and the procedure decides
    ''' what 0 selects.
    ''' </summary>
    Public Function GetUserRole(Optional ByVal lngUserRoleId As Long = 0, Optional ByVal strUserName As String = "") As SqlDataReader
        Dim arrParam(0) As IDbDataParameter
        Try
            arrParam(0) = New SqlParameter("@UserRoleId", lngUserRoleId)
            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "SEC_USER_ROLE_MST_ID_GET_SP", arrParam))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Passes all three filters every time. CheckUnique calls this with the defaults: an empty name
    ''' and zeros. The result is an open reader, or Nothing on error.
    ''' </summary>
    Public Function GetUserDr(Optional ByVal strLoginName As String = "", Optional ByVal lngUserID As Long = 0, Optional ByVal status As Integer = 0) As SqlDataReader
        Dim arrParam(2) As IDbDataParameter
        Try
            arrParam(0) = New SqlParameter("@Username", strLoginName)
            arrParam(1) = New SqlParameter("@USER_ID", lngUserID)
            arrParam(2) = New SqlParameter("@STATUS", status)
            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "SEC_USER_MST_GET_SP", arrParam))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Same filters as GetUserDr, but the result is a DataTable, so there is no open reader for the
    ''' caller to close. Returns Nothing on error.
    ''' </summary>
    Public Function GetUserSearch(Optional ByVal strLoginName As String = "", Optional ByVal lngUserID As Long = 0, Optional ByVal status As Integer = 0) As DataTable
        Dim arrParam(2) As IDbDataParameter
        Try
            arrParam(0) = New SqlParameter("@Username", strLoginName)
            arrParam(1) = New SqlParameter("@USER_ID", lngUserID)
            arrParam(2) = New SqlParameter("@STATUS", status)
            Return (SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SEC_USER_MST_SEARCH_SP", arrParam))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Calls the same procedure as GetUserDr without parameters and returns its reader, or Nothing
    ''' on error.
    ''' </summary>
    Public Function GetUserUK() As SqlDataReader
        Try
            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "SEC_USER_MST_GET_SP"))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function
#End Region

#Region "User Role Code"
    'Functions For Company-Department-UserRole and Such
    Public Function getComDSAllModules() As SqlDataReader
        ' Returns the module list reader, or Nothing on error.
        Try
            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "SEC_MODULE_MST_GET_ALL_SP"))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function
    ''' <summary>
    ''' Builds a count query over the user-to-role link table and returns it as a reader with one
    ''' TotalCount column. A zero id adds no filter. Role 4 with user 0 gives "where User_Role_Id =
    ''' 4". Both 4 and 9 give "where User_Role_Id = 4 and User_Id = 9". Both 0 counts every row.
    ''' </summary>
    Public Function GetUserRoleCount(Optional ByVal lngUserRoleId As Long = 0, Optional ByVal lngUserId As Long = 0, Optional ByVal strUserName As String = "") As SqlDataReader

        Dim sb As New System.Text.StringBuilder
        Dim sbResrDetail As System.Text.StringBuilder
        Try
            sbResrDetail = New System.Text.StringBuilder
            sb.Length = 0

            'Query to fetch the out put fileds  from the tables
            sb.Append(" SELECT   ")
            sb.Append("  count(*) as TotalCount from SEC_USER_TO_USER_ROLE_MST_T ")

            'Checking whether user role id is passed or not
            If lngUserRoleId <> 0 Then
                'Creating the where  clause for the query
                sb.Append(" where ")
                ' The Long id is concatenated as its digit text into the WHERE clause.
                sb.Append("User_Role_Id = " & lngUserRoleId & "")
            End If
            'Checking whether user id is passed or not
            If lngUserId <> 0 Then
                'Creating the where clause for the query
                If lngUserRoleId <> 0 Then
                    sb.Append(" and ")
                Else
                    sb.Append(" where ")
                End If
                sb.Append("User_Id = " & lngUserId & "")
            End If
            'Executing Queries
            Return (SQLHelper.ExecuteDataReader(CommandType.Text, sb.ToString))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Sends only the user id, so lngUserRoleId does not affect the result. Returns a reader, or
    ''' Nothing on error.
    ''' </summary>
    Public Function GetUserToUserRole(Optional ByVal lngUserRoleId As Long = 0, Optional ByVal lngUserId As Long = 0, Optional ByVal strUserName As String = "") As SqlDataReader
        Dim arrParam(0) As IDbDataParameter
        Try
            arrParam(0) = New SqlParameter("@USER_ID", lngUserId)
            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "USER_TO_USER_ROLE_FOR_USER_MST_GET_SP", arrParam))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Sends only the role id to a different procedure from GetUserToUserRole. Returns a reader, or
    ''' Nothing on error.
    ''' </summary>
    Public Function GetUserToUserRoleForRole(Optional ByVal lngUserRoleId As Long = 0, Optional ByVal lngUserId As Long = 0, Optional ByVal strUserName As String = "") As SqlDataReader
        Dim arrParam(0) As IDbDataParameter
        Try
            arrParam(0) = New SqlParameter("@USER_ROLE_ID", lngUserRoleId)
            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "USER_TO_USER_ROLE_MST_GET_SP", arrParam))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function

    Public Function InsertUserToDept(ByVal colUserToDept As Collection, ByVal strUserName As String, ByVal strMachineName As String, Optional ByVal intMasterUserId As Integer = 0) As Long
        Dim mUserToDept As UserToDepartment    'it holding structure value
        Dim mlngErrNum As Long      'holds the return value of the command
        Dim lngCount As Integer

        Try
            'Copying each item of the passed collection into res area
            For lngCount = 1 To colUserToDept.Count
                'Getting structure from collection
                mUserToDept = colUserToDept.Item(lngCount)

                'Creating an instance of command object
                mCommand = New SqlCommand

                'Managing all common links of creating an command object
                mCommand.CommandType = CommandType.StoredProcedure
                mCommand.CommandText = "SEC_USER_TO_DEPARTMENT_MST_INS_SP"
                mCommand.Transaction = SQLHelper.Transaction
                mCommand.Connection = SQLHelper.igisqlconnection

                'Creating the parameters and passing values into them
                With mCommand.Parameters
                    ' A positive intMasterUserId puts every link on that user. Otherwise each
                    ' item's own UserId is sent unchanged.
                    If intMasterUserId > 0 Then
                        .Add(New SqlParameter("@USER_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(intMasterUserId)
                    Else
                        .Add(New SqlParameter("@USER_ID", SqlDbType.Int)).Value = mUserToDept.UserId
                    End If
                    .Add(New SqlParameter("@DEPARTMENT_ID", SqlDbType.Int)).Value = mUserToDept.DepartmentId
                    .Add(New SqlParameter("@location_id", SqlDbType.Int)).Value = mUserToDept.locationId
                    .Add(New SqlParameter("@ENTERED_BY", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserToDept.EnteredBy)
                    .Add(New SqlParameter("@MODIFIED_BY", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserToDept.ModifiedBy)
                    .Add(New SqlParameter("@machine_name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(mUserToDept.MachineName)
                    .Add(New SqlParameter("@rmc", SqlDbType.Int)).Value = mUserToDept.rmc
                    .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
                End With

                'Declaring the Output Parameter
                mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output

                'Calling the Stored Procedure to insert the record in the database
                mlngErrNum = mCommand.ExecuteNonQuery()

                'Disposing the command object
                mCommand.Dispose()

                'Destroying the command object
                mCommand = Nothing
            Next 'Moving to next item of the collection

            'Returning the value returned by the command
            Return (mlngErrNum)
        Catch ex As Exception
            Return (-1)
        End Try
    End Function

    Public Function DeleteUserToDept(ByVal colUserToUserRole As Collection, Optional ByVal lngUserId As String = "", Optional ByVal strMachineName As String = "") As Long
        Dim mlngErrNum As Long
        Dim mlngUserDepartmentId As Integer
        Dim mUserToDept As UserToDepartment
        Try
            mCommand = New SqlCommand
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.CommandText = "SEC_USER_TO_DEPARTMENT_MST_DEL_SP"
            mCommand.Transaction = SQLHelper.Transaction
            mCommand.Connection = SQLHelper.igisqlconnection
            With mCommand.Parameters
                .Add(New SqlParameter("@USER_ID", SqlDbType.VarChar)).Value = lngUserId
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
            End With
            mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output
            mlngErrNum = mCommand.ExecuteNonQuery()
            mCommand.Dispose()
            mCommand = Nothing
            Return (mlngErrNum)
        Catch ex As Exception
            Return (-1)
        End Try
    End Function

    ''' <summary>
    ''' Sends both ids. A default of 0 is passed as-is, and the procedure decides how 0 filters.
    ''' </summary>
    Public Function GetUserToDepartment(Optional ByVal lngUserId As Long = 0, Optional ByVal lngDepartmentId As Long = 0, Optional ByVal strUserName As String = "") As SqlDataReader
        Dim arrParam(1) As IDbDataParameter
        Try
            arrParam(0) = New SqlParameter("@USER_ID", lngUserId)
            arrParam(1) = New SqlParameter("@DepartmentId", lngDepartmentId)
            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "SEC_USER_TO_DEPARTMENT_MST_GET_SP", arrParam))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function
#End Region


#Region "Functions For Company-Department-UserRole and Such"

    ''' <summary>
    ''' Returns the screen list reader, or Nothing on error.
    ''' </summary>
    Public Function GetScreen() As SqlDataReader
        Try
            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "SP_SEC_SCREEN_MST_GET_SP"))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Returns the screen-tab list reader, or Nothing on error.
    ''' </summary>
    Public Function GetScreen_Tab() As SqlDataReader
        Try
            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "SP_SEC_SCREEN_TAB_MST_GET_SP"))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function
#End Region

#Region " Change Password"
    ''' <summary>
    ''' Password-change overload that owns its own transaction. It commits only when update_password
    ''' returns a positive status. A status of 0 or below is rolled back and returned. If
    ''' update_password throws, the assignment to i never happens, so after the rollback the method
    ''' returns the initial -1.
    ''' </summary>
    Public Function Update(ByVal pass_class As UserDetail) As Integer
        Dim i As Integer = -1
        Try
            SQLHelper.BeginTransaction()
            i = update_password(pass_class)

            ' Only a positive status is treated as success. A status of 0 from the procedure still
            ' rolls back.
            If i > 0 Then
                SQLHelper.CommitTransaction()
            Else
                SQLHelper.RollbackTransaction()
            End If
        Catch ex As Exception
            SQLHelper.RollbackTransaction()
        End Try
        Return i
    End Function

    Function update_password(ByVal pass_class As UserDetail) As Integer
        mCommand = New SqlCommand
        mCommand.Connection = SQLHelper.igisqlconnection
        mCommand.Transaction = SQLHelper.Transaction
        mCommand.CommandType = System.Data.CommandType.StoredProcedure
        mCommand.CommandText = "SEC_USER_PWD_UP_SP"
        With mCommand.Parameters
            .Add(New SqlClient.SqlParameter("@M_USER_ID", SqlDbType.Int)).Value = pass_class.UserId
            .Add(New SqlClient.SqlParameter("@M_LOGIN_PASSWORD", SqlDbType.VarChar)).Value = ModComm.FormatCharData(pass_class.UserLoginPassword).ToString
            .Add(New SqlClient.SqlParameter("@M_RMC", SqlDbType.Int)).Value = pass_class.Rmc
            .Add(New SqlClient.SqlParameter("@M_MODIFIED_BY", SqlDbType.VarChar)).Value = ModComm.FormatCharData(pass_class.ModifiedBy).ToString
            .Add(New SqlClient.SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = pass_class.LocationId
            .Add(New SqlClient.SqlParameter("@M_MACHINE_NAME", SqlDbType.VarChar)).Value = ModComm.FormatCharData(pass_class.MachineName).ToString
            ' No value is given here, because the procedure fills this output parameter.
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        mCommand.Parameters("@Message").Direction = ParameterDirection.Output
        mCommand.ExecuteNonQuery()
        ' Assigning to the function name sets the return value. The Object is converted to Integer
        ' implicitly at this point.
        update_password = mCommand.Parameters("@MESSAGE").Value
    End Function

    ''' <summary>
    ''' Passes the employee id, location id and login name unformatted. Returns the check
    ''' procedure's reader, or Nothing on error.
    ''' </summary>
    Public Function fnCheckEmpId(ByVal empid As String, ByVal LocationId As Integer, ByVal USER_LOGIN_NAME As String) As SqlDataReader
        Try
            Dim arr(2) As IDbDataParameter
            arr(0) = New SqlParameter("@EmpId", empid)
            arr(1) = New SqlClient.SqlParameter("@LOCATION_MST_ID", LocationId)
            arr(2) = New SqlClient.SqlParameter("@LOGIN_NAME", USER_LOGIN_NAME)
            Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "SEC_USER_EMP_CHECK_SP", arr))
        Catch ex As Exception
            Return (Nothing)
        End Try
    End Function
#End Region

End Class
