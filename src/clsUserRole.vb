' Reads and writes user roles, the users linked to a role and the override options linked to a
' role in SQL Server, through stored procedures and a few parameterised text queries. Read methods
' hand their parameters to SQLHelper and return a SqlDataReader or DataTable, or Nothing when
' anything throws. Write methods each build a SqlCommand on SQLHelper.Transaction and
' SQLHelper.igisqlconnection and return the integer the procedure puts in its @MESSAGE output.
' Insert, Update and Delete chain those writes inside one SQLHelper transaction and roll back as
' soon as a step returns a negative value. The shared mCommand and mErrNo fields are reused by
' every write, one call at a time.
Imports System
Imports System.Data
Imports System.Data.SqlClient

Public Class clsUserRole

	''' <summary>
	''' Reused by every write method: each creates a new command here, runs it, disposes it and sets
	''' the field back to Nothing before returning.
	''' </summary>
	Private mCommand As SqlCommand
       Private objConn As SqlConnection
       Private mTranction As SqlTransaction
       ''' <summary>
       ''' Holds the result of the latest step in Insert, Update and Delete; a negative value is
       ''' read as failure and stops the chain with a rollback.
       ''' </summary>
       Private mErrNo As Long
	''' <summary>
	''' One role master row. InsertUserRole and UpdateUserRole read the name, description, system
	''' status, user stamps and RMC from it; EnteredOn and ModifiedOn are not sent by either of
	''' them.
	''' </summary>
	Public Structure UserRole
		Dim UserRoleId As Integer
		Dim UserRoleName As String
		Dim UserRoleDescription As String
		Dim UserRoleSystemStatus As String
		Dim EnteredBy As String
		Dim EnteredOn As Date
		Dim ModifiedBy As String
		Dim ModifiedOn As Date
           Dim MachineName As String
           Dim LocationId As Integer
           Dim Rmc As Integer
       End Structure

       ''' <summary>
       ''' One role-to-override link, read item by item from the Collection passed to
       ''' InsertOverrideToUserRole; its date stamps are strings and are not sent to the procedure.
       ''' </summary>
       Public Structure OverrideToUserRole
           Dim UserRoleId As Integer
           Dim OverrideId As Integer
           Dim EnteredBy As String
           Dim EnteredOn As String
           Dim ModifiedBy As String
           Dim ModifiedOn As String
           Dim MachineName As String
           Dim LocationId As Integer

       End Structure

       ''' <summary>
       ''' One role-to-user link, consumed by InsertUserToUserRole; UserRoleId and UserId are only
       ''' used when that method is not given a master id to put in their place.
       ''' </summary>
       Public Structure UserToUserRole
           Dim UserRoleId As Integer
           Dim UserId As Integer
           Dim UserUserRoleStatus As String
           Dim EnteredBy As String
           Dim EnteredOn As String
           Dim ModifiedBy As String
           Dim ModifiedOn As String
           Dim MachineName As String
           Dim LocationId As Integer
       End Structure
       ''' <summary>
       ''' Shape of a role-to-right link; unlike the other link records its ids are Long rather than
       ''' Integer.
       ''' </summary>
       Public Structure RightToUserRole
           Dim UserRoleId As Long
           Dim rightId As Long
           Dim EnteredBy As String
           Dim EnteredOn As String
           Dim ModifiedBy As String
           Dim ModifiedOn As String
           Dim MachineName As String
       End Structure
       '*************************************************************************************************
       '*************************************************************************************************
       'Procedure Name         :   GetUserRole
       'Purpose                :   It selects UserRoles from DB as per parameters passed in
       '*************************************************************************************************
       '*************************************************************************************************
       Public Function GetUserRole(Optional ByVal lngUserRoleId As Long = 0, Optional ByVal strUserName As String = "") As SqlDataReader
           Dim objParam As IDbDataParameter()
           Try
               ' ReDim with upper bound 1 gives two slots, 0 and 1, one for each parameter below.
               ReDim objParam(1)

               objParam(0) = New SqlParameter("@UserRoleId", lngUserRoleId)
               objParam(1) = New SqlParameter("@UserName", strUserName)

               ' The caller owns the returned reader and must close it, as CheckUnique does in its
               ' Finally block.
               Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "USER_ROLE_MST_GET_SP", objParam)
           Catch Ex As Exception
               ' Any exception is swallowed here, so callers must test for Nothing rather than
               ' catch; CheckUnique treats Nothing as the name being taken.
               Return Nothing
           End Try
       End Function

       '*************************************************************************************************
       '*************************************************************************************************
       'Procedure Name         :   GetUserRole1
       'Purpose                :   It selects UserRoles from DB as per parameters passed in
       '*************************************************************************************************
       '*************************************************************************************************
       Public Function GetUserRole1(Optional ByVal lngUserRoleId As Long = 0, Optional ByVal strUserName As String = "") As DataTable
           Dim objParam As IDbDataParameter()
           Try
               ReDim objParam(1)

               objParam(0) = New SqlParameter("@UserRoleId", lngUserRoleId)
               objParam(1) = New SqlParameter("@UserName", strUserName)

               ' Same procedure and parameters as GetUserRole, but the result comes back as a
               ' DataTable instead of a reader the caller has to close.
               Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "USER_ROLE_MST_GET_SP", objParam)
           Catch Ex As Exception
               Return Nothing
           End Try
       End Function

       '********************************************************************************************************
       'Procedure Name         :   GetOverrideToUserRoleForRole
       'Purpose                :   It selects Override options from DB for role as per parameters passed in
       '********************************************************************************************************
       Public Function GetOverrideToUserRoleForRole(Optional ByVal lngUserRoleId As Long = 0, Optional ByVal lngOverrideId As Long = 0) As SqlDataReader
           Dim objParam As IDbDataParameter()
           Try
               ReDim objParam(1)

               objParam(0) = New SqlParameter("@UserRoleId", lngUserRoleId)
               objParam(1) = New SqlParameter("@OverrideId", lngOverrideId)

               ' With the defaults both ids are passed as 0; how the procedure reads a 0 is
               ' decided inside it.
               Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "USER_ROLE_TO_OVERRIDE_MST_GET_SP", objParam)
           Catch Ex As Exception
               Return Nothing
           End Try
       End Function

       '********************************************************************************************************
       'Procedure Name - GetUserToUserRoleForRole
       'Input parameters - UserRoleID
       'Purpose -  Get the users assigned to a role
       '*********************************************************************************************************
       Public Function GetUserToUserRoleForRole(Optional ByVal lngUserRoleId As Long = 0) As SqlDataReader
           Dim objParam As IDbDataParameter()
           Try
               ' A single slot, index 0, because this procedure takes only the role id.
               ReDim objParam(0)

               objParam(0) = New SqlParameter("@USER_ROLE_ID", lngUserRoleId)
               ' The parameter name here is @USER_ROLE_ID, not @UserRoleId as in the other
               ' readers, and must match what this procedure declares.
               Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "USER_TO_USER_ROLE_MST_GET_SP", objParam)
           Catch Ex As Exception
               Return Nothing
           End Try
       End Function


       '*************************************************************************************************
       '*************************************************************************************************
       'Procedure Name         :   Insert
       'Purpose                :   It Inserts UserRole and its users in the DB.
       '*************************************************************************************************
       '*************************************************************************************************
       Public Function Insert(ByVal recUserRole As UserRole, ByVal colUserToRole As Collection, ByVal colAssortment As Collection, Optional ByVal collRight As Collection = Nothing, Optional ByVal strUserName As String = "", Optional ByVal strMachineName As String = "") As Long
           ' Takes the @MESSAGE value returned by InsertUserRole, which this method treats as the
           ' new role's id.
           Dim intMasterUserRoleId As Long
           Try
               ' Opens the transaction that InsertUserRole and InsertUserToUserRole pick up
               ' through SQLHelper.Transaction, so the role row and its user links commit or roll
               ' back together.
               SQLHelper.BeginTransaction()
               ' A negative result means the role row was not written; the rollback below undoes
               ' nothing else because no other step has run yet.
               mErrNo = InsertUserRole(recUserRole)
               If mErrNo < 0 Then
                   SQLHelper.RollbackTransaction()
                   Return mErrNo
               Else
                   ' For example, if the procedure returns 42, every user link below is written
                   ' against role 42, and 42 is what this method returns after commit.
                   intMasterUserRoleId = mErrNo
               End If
               'insert the users in table SEC_USER_TO_USER_ROLE_MST_T
               mErrNo = InsertUserToUserRole(colUserToRole, strUserName, strMachineName, intMasterUserRoleId)
               ' Passing the new id as intMasterUserRoleId makes it replace each record's own
               ' UserRoleId. An empty collection returns 0, which is not negative, so the role is
               ' still committed with no users.
               If mErrNo < 0 Then
                   SQLHelper.RollbackTransaction()
                   Return mErrNo
               End If

               ' Commit happens only after both steps returned a value that is not negative.
               SQLHelper.CommitTransaction()
               ' Returns the new role id, not the result of the user-link step.
               Return intMasterUserRoleId

           Catch ex As Exception
               ' Exceptions, including one from the commit, come back as -1.
               Return -1
           End Try
       End Function
       '*************************************************************************************************
       '*************************************************************************************************
       'Procedure Name         :   InsertOverrideToUserRole
       'Purpose                :   It Inserts Override Options For UserRole in the DB as per Role selected
       '*************************************************************************************************
       '*************************************************************************************************


       Public Function InsertOverrideToUserRole(ByVal colOverrideToUserRole As Collection, ByVal strUserName As String, ByVal strMachineName As String, Optional ByVal intMasterUserRoleId As Integer = 0, Optional ByVal intMasterUserId As Integer = 0) As Long
           Try
               Dim i As Integer, recAssortmentToUserRole As OverrideToUserRole
               ' A VB Collection is 1-based, so the loop runs from 1 to Count. With an empty
               ' collection the loop never runs and the function returns 0, the default of its
               ' Long result.
               For i = 1 To colOverrideToUserRole.Count
                   ' Each item is unboxed into the structure; an item of another type throws and
                   ' the catch returns -1.
                   recAssortmentToUserRole = colOverrideToUserRole.Item(i)
                   mCommand = New SqlCommand
                   With mCommand
                       .CommandType = CommandType.StoredProcedure
                       .CommandText = "SEC_USER_ROLE_OVERRIDE_MST_INS_SP"
                       ' The command joins whatever transaction SQLHelper currently holds, so a
                       ' caller wanting atomic writes must begin one first, as Insert does.
                       .Transaction = SQLHelper.Transaction
                       .Connection = SQLHelper.igisqlconnection
                       With .Parameters
                           ' A positive master id wins over the record's own id; for example, with
                           ' master 7 and a record holding 3, role 7 is sent. With 0 or less, the
                           ' record's id is used.
                           If intMasterUserRoleId > 0 Then
                               .Add(New SqlParameter("@User_Role_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(intMasterUserRoleId)
                           Else
                               .Add(New SqlParameter("@User_Role_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(recAssortmentToUserRole.UserRoleId)
                           End If
                           .Add(New SqlParameter("@Override_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(recAssortmentToUserRole.OverrideId)
                           .Add(New SqlParameter("@Entered_By", SqlDbType.VarChar)).Value = ModComm.FormatCharData(recAssortmentToUserRole.EnteredBy)
                           .Add(New SqlParameter("@Modified_By", SqlDbType.VarChar)).Value = ModComm.FormatCharData(recAssortmentToUserRole.ModifiedBy)
                           .Add(New SqlParameter("@Machine_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(recAssortmentToUserRole.MachineName)
                           ' LocationId is sent as is, without going through
                           ' ModComm.FormatNumberDataForZero like the ids above.
                           .Add(New SqlParameter("@LOCATION_ID", SqlDbType.Int)).Value = recAssortmentToUserRole.LocationId
                           ' The value 1 is only a starting value; the next line turns the
                           ' parameter into an output, and the procedure's result replaces it.
                           .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
                       End With
                       .Parameters("@MESSAGE").Direction = ParameterDirection.Output
                       .ExecuteNonQuery()
                       ' The result is stored in the function name, so after the loop the return
                       ' value is the @MESSAGE of the last record written.
                       InsertOverrideToUserRole = CLng(.Parameters("@MESSAGE").Value)
                       .Dispose()
                       mCommand = Nothing
                   End With
                   ' Stops at the first record whose result is 0 or negative and returns that
                   ' value. For example, with three records where the second returns 0, the third
                   ' is never sent and 0 is returned.
                   If InsertOverrideToUserRole <= 0 Then
                       Exit Function
                   End If
               Next
               ' After a full loop this is the last record's result, so a positive value means
               ' every record returned a positive value.
               Return InsertOverrideToUserRole
           Catch ex As Exception
               InsertOverrideToUserRole = -1
           End Try
       End Function
       '*************************************************************************************************
       '*************************************************************************************************
       'Procedure Name         :   InsertUserToUserRole
       'Purpose                :   It Inserts the users of a UserRole in the DB.
       '*************************************************************************************************
       '*************************************************************************************************
       Public Function InsertUserToUserRole(ByVal colUserToUserRole As Collection, Optional ByVal strUserName As String = "A", Optional ByVal strMachineName As String = "A", Optional ByVal intMasterUserRoleId As Integer = 0, Optional ByVal intMasterUserId As Integer = 0) As Long
           Try
               Dim i As Integer, recAssortmentToUserRole As UserToUserRole
               ' Same 1-based walk as InsertOverrideToUserRole; an empty collection skips the loop
               ' and returns 0.
               For i = 1 To colUserToUserRole.Count
                   recAssortmentToUserRole = colUserToUserRole.Item(i)
                   mCommand = New SqlCommand
                   With mCommand
                       .CommandType = CommandType.StoredProcedure
                       .CommandText = "SEC_USER_TO_USER_ROLE_MST_INS_SP"
                       ' Joins SQLHelper's current transaction; Insert and Update call this only
                       ' after BeginTransaction.
                       .Transaction = SQLHelper.Transaction
                       .Connection = SQLHelper.igisqlconnection
                       With .Parameters
                           ' A positive master role id replaces each record's UserRoleId; Insert
                           ' passes the id it just created, Update passes its local variable.
                           If intMasterUserRoleId > 0 Then
                               .Add(New SqlParameter("@User_Role_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(intMasterUserRoleId)
                           Else
                               .Add(New SqlParameter("@User_Role_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(recAssortmentToUserRole.UserRoleId)
                           End If
                           ' The same override applies to the user id: a positive intMasterUserId
                           ' links every record to that one user, otherwise each record's UserId
                           ' is used.
                           If intMasterUserId > 0 Then
                               .Add(New SqlParameter("@User_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(intMasterUserId)
                           Else
                               .Add(New SqlParameter("@User_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(recAssortmentToUserRole.UserId)
                           End If
                           .Add(New SqlParameter("@LOCATION_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(recAssortmentToUserRole.LocationId)
                           .Add(New SqlParameter("@User_User_Role_Status", SqlDbType.VarChar)).Value = ModComm.FormatCharData(recAssortmentToUserRole.UserUserRoleStatus)
                           .Add(New SqlParameter("@Entered_By", SqlDbType.VarChar)).Value = ModComm.FormatCharData(recAssortmentToUserRole.EnteredBy)
                           .Add(New SqlParameter("@Modified_By", SqlDbType.VarChar)).Value = ModComm.FormatCharData(recAssortmentToUserRole.ModifiedBy)
                           .Add(New SqlParameter("@Machine_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(recAssortmentToUserRole.MachineName)
                           ' Starting value only; the parameter becomes an output on the next
                           ' line, and the procedure's result replaces it.
                           .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
                       End With
                       .Parameters("@MESSAGE").Direction = ParameterDirection.Output
                       .ExecuteNonQuery()
                       InsertUserToUserRole = CLng(.Parameters("@MESSAGE").Value)
                       ' The first result of 0 or below ends the loop early; the command is
                       ' disposed first, so mCommand is left Nothing on this path as on the normal
                       ' one.
                       If InsertUserToUserRole <= 0 Then
                           .Dispose()
                           mCommand = Nothing
                           Return InsertUserToUserRole
                       End If
                       .Dispose()
                       mCommand = Nothing
                   End With
               Next
               ' Reached only when every record returned a positive result, so this is the last
               ' record's result.
               Return InsertUserToUserRole
           Catch ex As Exception
               Return -1
           End Try
       End Function

       '*************************************************************************************************
       '*************************************************************************************************
       'Procedure Name         :   InsertUserRole
       'Purpose                :   It Inserts UserRole in the DB for now.
       '*************************************************************************************************
       '*************************************************************************************************
       Public Function InsertUserRole(ByVal RecUserRole As UserRole) As Long
           Try
               mCommand = New SqlCommand
               With mCommand
                   .CommandType = CommandType.StoredProcedure
                   .CommandText = "SEC_USER_ROLE_MST_INS_SP"
                   ' Uses SQLHelper's current transaction; when called from Insert this is the one
                   ' begun there.
                   .Transaction = SQLHelper.Transaction
                   .Connection = SQLHelper.igisqlconnection
                   With .Parameters
                       .Add(New SqlParameter("@User_Role_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(RecUserRole.UserRoleName)
                       .Add(New SqlParameter("@User_Role_Description", SqlDbType.VarChar)).Value = ModComm.FormatCharData(RecUserRole.UserRoleDescription)
                       .Add(New SqlParameter("@Entered_By", SqlDbType.VarChar)).Value = ModComm.FormatCharData(RecUserRole.EnteredBy)
                       .Add(New SqlParameter("@Modified_By", SqlDbType.VarChar)).Value = ModComm.FormatCharData(RecUserRole.ModifiedBy)
                       .Add(New SqlParameter("@MACHINE_NAME", SqlDbType.VarChar)).Value = ModComm.FormatCharData(RecUserRole.MachineName)
                       .Add(New SqlParameter("@USER_ROLE_SYSTEM", SqlDbType.VarChar)).Value = ModComm.FormatCharData(RecUserRole.UserRoleSystemStatus)
                       ' LocationId and Rmc are sent as raw integers, while the string fields go
                       ' through ModComm.FormatCharData.
                       .Add(New SqlParameter("@LOCATION_ID", SqlDbType.Int)).Value = RecUserRole.LocationId
                       .Add(New SqlParameter("@RMC", SqlDbType.Int)).Value = RecUserRole.Rmc
                       ' Starting value only; the parameter is turned into an output below, and
                       ' the procedure's result replaces it.
                       .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
                   End With
                   .Parameters("@MESSAGE").Direction = ParameterDirection.Output
                   .ExecuteNonQuery()
                   ' Insert treats a value of 0 or more as the new role's id and a negative value
                   ' as failure.
                   InsertUserRole = CLng(.Parameters("@MESSAGE").Value)
                   .Dispose()
                   mCommand = Nothing
               End With
               Return InsertUserRole
           Catch ex As Exception
               Return -1
           End Try
       End Function

       '*************************************************************************************************
       '*************************************************************************************************
       'Procedure Name         :   GetUKUserRole
       'Purpose                :   It selects the users of the UserRoles from DB
       '*************************************************************************************************
       '*************************************************************************************************
       Public Function GetUKUserRole(Optional ByVal strUserName As String = "", Optional ByVal strMachineName As String = "", Optional ByVal lngUserRoleId As Long = 0) As SqlDataReader
           Try

               ' Calls the procedure with no parameters at all; the three arguments of this method
               ' are not passed to it.
               Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "USER_TO_USER_ROLE_MST_GET_SP")
           Catch Ex As Exception
               Return Nothing
           End Try
       End Function


       '*************************************************************************************************
       '*************************************************************************************************
       'Procedure Name         :   CheckUnique
       'Parameters             :   recUserRole structure
       'Purpose                :   it checks whether the name of UserRole is existing in the DB or not.
       'Calls                  :   GetUserRole
       '*************************************************************************************************
       '*************************************************************************************************
       Public Function CheckUnique(ByVal recUserRole As UserRole) As Boolean

           Dim strText As String
           Dim intCode As Integer, sqlDataReader As SqlDataReader

           ' The name being checked and the id of the role being edited; an id of 0 means a new
           ' role, with no row to exclude.
           strText = recUserRole.UserRoleName
           intCode = recUserRole.UserRoleId

           ' Called with its defaults, so the procedure gets role id 0 and an empty user name;
           ' whatever rows it returns for that are scanned below.
           sqlDataReader = Me.GetUserRole()
           CheckUnique = False
           ' When the roles cannot be read, the name is treated as taken.
           If sqlDataReader Is Nothing Then
               ' Returning here also skips the Finally block, which would otherwise call Close on
               ' a reader that is Nothing.
               Return True
           End If
           Try
           Do While sqlDataReader.Read
               ' For a new role, any row with the same name, compared case-insensitively through
               ' UCase, counts as a clash.
               If intCode = 0 Then
                   If UCase(sqlDataReader("UserRoleName")) = UCase(strText) Then
                       CheckUnique = True
                       Exit Do
                   End If
               Else
                   ' When editing, the role's own row is skipped. For example, editing role 5
                   ' named Admin, row 5 "admin" is ignored but row 9 "ADMIN" sets the result to
                   ' True.
                   If CInt(sqlDataReader("UserRoleId")) <> intCode Then
                       If UCase(sqlDataReader("UserRoleName")) = UCase(strText) Then
                           CheckUnique = True
                           Exit Do
                       End If
                   End If
               End If
           Loop
           Finally
           ' Closes the reader on every path out of the loop, including an exception from a column
           ' read.
           sqlDataReader.Close()
           End Try
           Return CheckUnique
       End Function
       '*************************************************************************************************
       '*************************************************************************************************
       'Procedure Name         :   Delete
       'Purpose                :   Deletes UserRole from DB for now
       '*************************************************************************************************
       '*************************************************************************************************
       Public Function Delete(ByVal userRoleId As String) As Long
           Dim UserToRoleColl As Collection
           Try
               ' A new empty Collection, passed only because the delete helpers take one as their
               ' first argument.
               UserToRoleColl = New Collection
               SQLHelper.BeginTransaction()
               ' The rows that carry this role id are deleted first: user links here, role actions
               ' next, and the role row last.
               mErrNo = DeleteUserToUserRole(UserToRoleColl, userRoleId)
               If mErrNo < 0 Then
                   SQLHelper.RollbackTransaction()
                   Return mErrNo
               End If


               ' Runs in the same transaction as the previous delete, so a failure here also
               ' restores the user links.
               mErrNo = DeleteRoleAction(UserToRoleColl, userRoleId)
               If mErrNo < 0 Then
                   SQLHelper.RollbackTransaction()
                   Return mErrNo
               End If

               ' DeleteUserRole has no Try of its own, so an exception there lands in this
               ' method's catch, which rolls back.
               mErrNo = DeleteUserRole(userRoleId)
               If mErrNo < 0 Then
                   SQLHelper.RollbackTransaction()
                   Return mErrNo
               End If
               SQLHelper.CommitTransaction()
               ' On success this returns DeleteUserRole's @MESSAGE value rather than a fixed code.
               Return mErrNo
           Catch ex As Exception
               ' Unlike Insert and Update, this catch rolls the transaction back before returning
               ' -1.
               SQLHelper.RollbackTransaction()
               Return -1
           End Try

       End Function

       ''' <summary>
       ''' Removes only the role master row, inside SQLHelper's current transaction. No exception is
       ''' caught here, so it reaches the caller; the user names are not sent to the procedure.
       ''' </summary>
       Public Function DeleteUserRole(ByVal userRoleId As String, Optional ByVal strUserName As String = "", Optional ByVal strMachineName As String = "") As Long

           mCommand = New SqlCommand
           With mCommand
               .CommandType = CommandType.StoredProcedure
               .CommandText = "SEC_USER_ROLE_MST_DEL_SP"
               .Transaction = SQLHelper.Transaction
               .Connection = SQLHelper.igisqlconnection
               With .Parameters
                   ' The id travels as a VarChar string, as in the other delete methods.
                   .Add(New SqlParameter("@USER_ROLE_ID", SqlDbType.VarChar)).Value = userRoleId
                   ' Added without a value, since it is turned into an output on the next line.
                   .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
               End With
               .Parameters("@MESSAGE").Direction = ParameterDirection.Output
               .ExecuteNonQuery()
               ' CInt converts the output value, and the result widens to this method's Long
               ' return.
               DeleteUserRole = CInt(.Parameters("@MESSAGE").Value)
               .Dispose()
               mCommand = Nothing
           End With

       End Function

       ''' <summary>
       ''' Removes every user link for one role in a single call; Update uses it to clear the links
       ''' before writing the new set.
       ''' </summary>
       Public Function DeleteUserToUserRole(ByVal colUserToRole As Collection, Optional ByVal intUserRoleId As String = "", Optional ByVal strUserName As String = "", Optional ByVal strMachineName As String = "") As Long

           Try

               mCommand = New SqlCommand
               With mCommand
                   .CommandType = CommandType.StoredProcedure
                   .CommandText = "SEC_USER_TO_USER_ROLE_MST_DEL_SP"
                   .Transaction = SQLHelper.Transaction
                   .Connection = SQLHelper.igisqlconnection
                   With .Parameters
                       ' Update passes an Integer role id here, which VB converts to this String
                       ' parameter.
                       .Add(New SqlParameter("@USER_ROLE_ID", SqlDbType.VarChar)).Value = intUserRoleId
                       .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
                   End With
                   .Parameters("@MESSAGE").Direction = ParameterDirection.Output
                   .ExecuteNonQuery()
                   ' Any exception becomes -1 in the catch, which Delete and Update treat as
                   ' failure.
                   DeleteUserToUserRole = CInt(.Parameters("@MESSAGE").Value)
                   .Dispose()
                   mCommand = Nothing
               End With
           Catch ex As Exception
               Return -1
           End Try

       End Function
       ''' <summary>
       ''' Removes the action rows recorded for a role, in SQLHelper's current transaction; Delete
       ''' runs it between the user-link delete and the role delete.
       ''' </summary>
       Public Function DeleteRoleAction(ByVal colUserToRole As Collection, Optional ByVal intUserRoleId As String = "", Optional ByVal strUserName As String = "", Optional ByVal strMachineName As String = "") As Long

           Try

               mCommand = New SqlCommand
               With mCommand
                   .CommandType = CommandType.StoredProcedure
                   .CommandText = "SEC_USER_ROLE_ACTION_DEL_SP"
                   .Transaction = SQLHelper.Transaction
                   .Connection = SQLHelper.igisqlconnection
                   With .Parameters
                       ' Only the role id reaches the procedure; the collection and user names are
                       ' not sent.
                       .Add(New SqlParameter("@USER_ROLE_ID", SqlDbType.VarChar)).Value = intUserRoleId
                       .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
                   End With
                   .Parameters("@MESSAGE").Direction = ParameterDirection.Output
                   .ExecuteNonQuery()
                   DeleteRoleAction = CInt(.Parameters("@MESSAGE").Value)
                   .Dispose()
                   mCommand = Nothing
               End With
           Catch ex As Exception
               Return -1
           End Try

       End Function

       '*************************************************************************************************
       '*************************************************************************************************
       'Procedure Name         :   DeleteOverrideToUserRole
       'Purpose                :   Deletes UserRole Override from DB for now
       '*************************************************************************************************
       '*************************************************************************************************
       Public Function DeleteOverrideToUserRole(Optional ByVal intAssortmentId As Integer = 0, Optional ByVal intUserRoleId As String = "", Optional ByVal strUserName As String = "", Optional ByVal strMachineName As String = "") As Long
           Try

               mCommand = New SqlCommand
               With mCommand
                   .CommandType = CommandType.StoredProcedure
                   .CommandText = "SEC_USER_ROLE_TO_OVERRIDE_MST_DEL_SP"
                   .Transaction = SQLHelper.Transaction
                   .Connection = SQLHelper.igisqlconnection
                   With .Parameters
                       ' Only the role id is sent, so the procedure gets no override id to narrow
                       ' the delete by.
                       .Add(New SqlParameter("@USER_ROLE_ID", SqlDbType.VarChar)).Value = intUserRoleId
                       .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
                   End With
                   .Parameters("@MESSAGE").Direction = ParameterDirection.Output
                   .ExecuteNonQuery()
                   DeleteOverrideToUserRole = CInt(.Parameters("@MESSAGE").Value)
                   .Dispose()
                   mCommand = Nothing
               End With
           Catch ex As Exception
               Return -1
           End Try

       End Function


       '*************************************************************************************************
       '*************************************************************************************************
       'Procedure Name         :   Update
       'Purpose                :   Updates UserRole from DB for now
       '*************************************************************************************************
       '*************************************************************************************************
       Public Function Update(ByVal recUserRole As UserRole, ByVal colUserToRole As Collection, ByVal colAssortment As Collection, ByVal colRight As Collection, ByVal strUserName As String, ByVal strMachineName As String) As Long
           ' This variable is never assigned here, so it stays 0, and InsertUserToUserRole falls
           ' back to each record's own UserRoleId below.
           Dim intMasterUserRoleId As Integer
           Try
               SQLHelper.BeginTransaction()
               'update the Master table
               mErrNo = UpdateUserRole(recUserRole, strUserName, strMachineName)
               ' Updates the master row first; a negative result rolls back before any link is
               ' touched.
               If mErrNo < 0 Then
                   SQLHelper.RollbackTransaction()
                   Return mErrNo
               End If
               'delete users for the role in table SEC_USER_TO_USER_ROLE_MST_T
               mErrNo = DeleteUserToUserRole(colUserToRole, recUserRole.UserRoleId, strUserName, strMachineName)
               ' Clears every existing user link for this role, so the next step rewrites the full
               ' set from colUserToRole.
               If mErrNo < 0 Then
                   SQLHelper.RollbackTransaction()
                   Return mErrNo
               End If

               'insert the users in table SEC_USER_TO_USER_ROLE_MST_T
               mErrNo = InsertUserToUserRole(colUserToRole, strUserName, strMachineName, intMasterUserRoleId)
               ' If the insert fails, the rollback also brings back the links deleted just before.
               If mErrNo < 0 Then
                   SQLHelper.RollbackTransaction()
                   Return mErrNo
               End If


               SQLHelper.CommitTransaction()
               ' Returns the insert step's result, which is 0 when colUserToRole is empty.
               Return mErrNo
           Catch ex As Exception
               ' Exceptions return -1; as in Insert, this catch makes no rollback call of its own.
               Return -1
           End Try
       End Function

       '***************************************************************************************************
       '***************************************************************************************************
       'Procedure Name         :   GetOverrideRoleCount
       'Purpose                :   It selects Override Count from DB as per parameters passed in
       '*************************************************************************************************
       '*************************************************************************************************
       Public Function GetOverrideRoleCount(Optional ByVal lngUserRoleId As Long = 0, Optional ByVal lngAssortmentId As Long = 0, Optional ByVal strUserName As String = "") As SqlDataReader
           Dim strQuery As New System.Text.StringBuilder
           Dim strSearch As New System.Text.StringBuilder
           Dim objParam As New List(Of IDbDataParameter)

           Try
               '** Empty the String
               strQuery.Length = 0

               '** Form the Select Query

               strQuery.Append(" SELECT   ")
               ' The always-true "1=1" lets each filter below be added with a leading " and "
               ' whether or not another filter came before it.
               strQuery.Append("  count(*) as TotalCount from SEC_USER_ROLE_TO_OVERRIDE_MST_T where 1=1")


               ' An id of 0 means no filter. For example, role 4 with override 0 gives "... where
               ' 1=1 and User_Role_Id = @UserRoleId" with one parameter.
               If lngUserRoleId <> 0 Then
                   strQuery.Append(" and ")
                   strQuery.Append("User_Role_Id = @UserRoleId")
                   ' Values go in as SQL parameters, never joined into the query text.
                   objParam.Add(New SqlParameter("@UserRoleId", lngUserRoleId))
               End If

               If lngAssortmentId <> 0 Then
                   strQuery.Append(" and ")
                   strQuery.Append("Override_Id = @OverrideId")
                   objParam.Add(New SqlParameter("@OverrideId", lngAssortmentId))
               End If

               ' mErrNo is set to 0 here, before the query runs.
               mErrNo = 0
               '** Open the RecordSet
               Return SQLHelper.ExecuteDataReader(CommandType.Text, strQuery.ToString(), objParam.ToArray())
           Catch ex As Exception
               Return Nothing
           End Try
       End Function


       '***************************************************************************************************
       '***************************************************************************************************
       'Procedure Name         :   GetUserRoleCount
       'Purpose                :   It selects User Count from DB as per parameters passed in
       '*************************************************************************************************
       '*************************************************************************************************
       Public Function GetUserRoleCount(Optional ByVal lngUserRoleId As Long = 0, Optional ByVal lngUserId As Long = 0, Optional ByVal strUserName As String = "") As SqlDataReader
           Dim strQuery As New System.Text.StringBuilder
           Dim objParam As New List(Of IDbDataParameter)

           Try
               '** Empty the String
               strQuery.Length = 0

               '** Form the Select Query

               strQuery.Append(" SELECT   ")
               ' Same pattern as GetOverrideRoleCount: one row with a TotalCount column, narrowed
               ' by the filters appended below.
               strQuery.Append("  count(*) as TotalCount from SEC_USER_TO_USER_ROLE_MST_T where 1=1")


               If lngUserRoleId <> 0 Then
                   strQuery.Append(" and ")
                   strQuery.Append("User_Role_Id = @UserRoleId")
                   objParam.Add(New SqlParameter("@UserRoleId", lngUserRoleId))
               End If

               ' With both ids 0 the query counts every row in the user-to-role table.
               If lngUserId <> 0 Then
                   strQuery.Append(" and ")
                   strQuery.Append("User_Id = @UserId")
                   objParam.Add(New SqlParameter("@UserId", lngUserId))
               End If
               '** Open the RecordSet
               Return SQLHelper.ExecuteDataReader(CommandType.Text, strQuery.ToString(), objParam.ToArray())
           Catch ex As Exception
               ' The error is swallowed and Nothing is returned, so callers must check for Nothing
               ' before reading.
               GetUserRoleCount = Nothing
               mCommand = Nothing
           End Try
       End Function


       '***************************************************************************************************
       '***************************************************************************************************
       'Procedure Name         :   GetUserRoleCount1
       'Purpose                :   It selects User Count per UserRole from DB
       '*************************************************************************************************
       '*************************************************************************************************
       Public Function GetUserRoleCount1(Optional ByVal lngUserRoleId As Long = 0, Optional ByVal lngUserId As Long = 0, Optional ByVal strUserName As String = "") As DataTable
           ' Returns one row per role id that has at least one link, with columns usercnt and
           ' UserRoleId; roles with no linked users are absent because the grouping runs over the
           ' link table.
           Dim strQuery As New System.Text.StringBuilder

           Try
               '** Empty the String
               strQuery.Length = 0

               '** Form the Select Query
               strQuery.Append("select count(user_id) usercnt, User_Role_Id UserRoleId from SEC_USER_TO_USER_ROLE_MST_T group by User_Role_Id")
               '** Open the RecordSet
               Return SQLHelper.ExecuteDataTable(CommandType.Text, strQuery.ToString())
           Catch ex As Exception
               GetUserRoleCount1 = Nothing
               mCommand = Nothing
           End Try
       End Function

       '*************************************************************************************************
       '*************************************************************************************************
       'Procedure Name         :   UpdateUserRole
       'Purpose                :   It Updates UserRole in the DB master table
       '*************************************************************************************************
       '*************************************************************************************************
       Public Function UpdateUserRole(ByVal RecUserRole As UserRole, ByVal strUserName As String, ByVal strMachineName As String) As Long
           Try
               mCommand = New SqlCommand
               With mCommand
                   .CommandType = CommandType.StoredProcedure
                   .CommandText = "SEC_USER_ROLE_MST_UPD_SP"
                   .Transaction = SQLHelper.Transaction
                   .Connection = SQLHelper.igisqlconnection
                   With .Parameters
                       ' Unlike InsertUserRole, the row is chosen by its id, and no machine name
                       ' or location is sent.
                       .Add(New SqlParameter("@User_Role_Id", SqlDbType.Int)).Value = RecUserRole.UserRoleId
                       .Add(New SqlParameter("@User_Role_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(RecUserRole.UserRoleName)
                       .Add(New SqlParameter("@User_Role_Description", SqlDbType.VarChar)).Value = ModComm.FormatCharData(RecUserRole.UserRoleDescription)
                       .Add(New SqlParameter("@Entered_By", SqlDbType.VarChar)).Value = ModComm.FormatCharData(RecUserRole.EnteredBy)
                       .Add(New SqlParameter("@Modified_By", SqlDbType.VarChar)).Value = ModComm.FormatCharData(RecUserRole.ModifiedBy)
                       ' The system status is written with the same formatting as on insert, so a
                       ' role keeps the same stored shape after an edit.
                       .Add(New SqlParameter("@USER_ROLE_SYSTEM", SqlDbType.VarChar)).Value = ModComm.FormatCharData(RecUserRole.UserRoleSystemStatus)
                       .Add(New SqlParameter("@RMC", SqlDbType.Int)).Value = RecUserRole.Rmc
                       .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
                   End With
                   .Parameters("@MESSAGE").Direction = ParameterDirection.Output
                   .ExecuteNonQuery()
                   ' Update treats a negative value as failure and rolls back; any other value
                   ' lets it go on to the user links.
                   UpdateUserRole = CInt(.Parameters("@MESSAGE").Value)
                   .Dispose()
                   mCommand = Nothing
               End With
               Return UpdateUserRole
           Catch ex As Exception
               Return -1
           End Try
       End Function

   End Class
