' Reads and writes role-based screen action rights through stored procedures run by SQLHelper. The
' read methods build parameter arrays and return a reader or a scalar, and give Nothing or -1 when
' an exception occurs. Save replaces a role's actions for one module and screen type. It counts
' the existing rows and deletes them inside a SQLHelper transaction when any exist. It then
' inserts each UserRoleAction from the collection on that same transaction, and commits only when
' every step reports a non-negative result. Insert and delete share the class-level mCommand and
' mErrNo, and both bind their command to SQLHelper's current transaction and connection, so Save
' opens the transaction before calling them.
Imports Microsoft.VisualBasic
Imports System
Imports System.Linq
Imports System.Web
Imports System.Data.SqlClient
Imports System.Text
Public Class clsUserRights

    'Variables
    Public objConn As SqlConnection
    Dim objReader As SqlDataReader
    ''' <summary>
    ''' Shared by InsertUserRoleAction and DeleteUserRoleAction; each creates a fresh command here
    ''' and disposes and clears it after reading the result.
    ''' </summary>
    Dim mCommand As SqlCommand
    Dim mTranction As SqlTransaction
    Dim strSQL As New System.Text.StringBuilder
    ''' <summary>
    ''' Holds the last result code from DeleteUserRoleAction or InsertUserRoleAction inside Save; a
    ''' negative value stops Save.
    ''' </summary>
    Dim mErrNo As Long
    '******************************************************************************************************
    '* PROCEDURE  : getComDSAllModules
    '* Purpose   : Get All the Modules
    '* Called from: frmUser_Role_Assign.aspx.vb
    '*****************************************************************************************************
    Public Function getComDSAllModules() As SqlDataReader
        ' Any exception, from the call or the helper, returns Nothing instead of a reader, so
        ' callers must test for Nothing before reading.
        Try
            Dim objReader As SqlDataReader
            objReader = SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "SEC_MODULE_MST_GET_SP")
            Return objReader
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    '******************************************************************************************************
    '* PROCEDURE  : GetComLookupValues
    '* Purpose   : Get All the values of a lookup
    '* Called from: frmUser_Role_Assign.aspx.vb
    '*****************************************************************************************************
    Public Function GetComLookupValues(ByVal intLookupId As Integer) As SqlDataReader
        ' Upper bound 0 gives a one-slot array, holding the single @LookupId parameter.
        Dim arrParam(0) As IDbDataParameter
        Try
            arrParam(0) = New SqlParameter("@LookupId", intLookupId)
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_LOOKUP_VALUES_GET_SP", arrParam)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    '******************************************************************************************************
    '* PROCEDURE  : GetUserRole
    '* Purpose   : Get the user roles
    '* Called from: clsuserrights.vb
    '*****************************************************************************************************
    Public Function GetUserRole(Optional ByVal lngUserRoleId As Integer = 0) As SqlDataReader
        Dim arrParam(0) As IDbDataParameter
        Try
            ' With the default of 0 the procedure receives @UserRoleId = 0; which rows that
            ' selects is decided by the procedure.
            arrParam(0) = New SqlParameter("@UserRoleId", lngUserRoleId)
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "USER_ROLE_MST_GET_SP", arrParam)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    '******************************************************************************************************
    '* PROCEDURE  : GetAction
    '* Purpose   : Get the actions of the screens of a module
    '* Called from: clsuserrights.vb
    '*****************************************************************************************************
    Public Function GetAction(Optional ByVal lngModuleId As Long = 0, Optional ByVal strScreenType As String = "", Optional ByVal strUserName As String = "") As SqlDataReader
        ' Upper bound 1 gives two slots, for @ModuleId and @ScreenType; the defaults of 0 and an
        ' empty string are sent as they are.
        Dim arrParam(1) As IDbDataParameter
        Try
            arrParam(0) = New SqlParameter("@ModuleId", lngModuleId)
            arrParam(1) = New SqlParameter("@ScreenType", strScreenType)
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "SEC_ACTION_TO_SCREEN_MST_GET_SP", arrParam)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    '******************************************************************************************************
    '* PROCEDURE  : GetUserRoleAction
    '* Purpose   : Get the actions assigned to a user role
    '* Called from: clsuserrights.vb
    '*****************************************************************************************************
    Public Function GetUserRoleAction(Optional ByVal lngUserRoleId As Long = 0, Optional ByVal lngModuleid As Long = 0, Optional ByVal strScreenType As String = "", Optional ByVal strUserName As String = "") As SqlDataReader
        ' The same three values (module, screen type, role) are passed to GetUserRoleActionCount
        ' and DeleteUserRoleAction by Save, so this reader shows the rows those calls count and
        ' replace.
        Dim arrParam(2) As IDbDataParameter
        Try
            arrParam(0) = New SqlParameter("@ModuleId", lngModuleid)
            arrParam(1) = New SqlParameter("@ScreenType", strScreenType)
            arrParam(2) = New SqlParameter("@UserRoleId", lngUserRoleId)
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "SEC_USER_ROLE_TO_ACTION_TO_SCREEN_MST_GET_SP", arrParam)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' One role-to-screen-action assignment; Save and InsertUserRoleAction expect every item of
    ''' their Collection to be one of these.
    ''' </summary>
    Structure UserRoleAction
        Dim UserRoleId As Long
        Dim ScreenId As Long
        Dim ActionId As Long
        Dim EnteredBy As String
        Dim EnteredOn As DateTime
        Dim ModifiedBy As String
        Dim ModifiedOn As DateTime
        Dim MachineName As String
        Dim LocationId As Integer
    End Structure

    '******************************************************************************************************
    '* PROCEDURE  : Save
    '* Purpose   : Save the Values
    '* Called from: clsuserrights.vb
    '*****************************************************************************************************
    Public Function Save(ByVal colUserRoleAction As Collection, ByVal lngRoleId As Long, _
    ByVal lngModuleId As Long, ByVal strScreenType As String, _
    ByVal strUserName As String, ByVal strMachineName As String) As Long
        Try
            Dim lngCount As Long
            ' If the count lookup fails it returns -1, and Save stops before changing any rows.
            lngCount = GetUserRoleActionCount(lngRoleId, lngModuleId, strScreenType)
            If lngCount < 0 Then
                Return -1
            End If
            ' Existing rows: the transaction is opened first so the delete and the later inserts
            ' commit or roll back together. Example: with a count of 4 the transaction opens here
            ' and the lngCount = 0 branch below is skipped, so only one transaction is begun.
            If lngCount > 0 Then
                SQLHelper.BeginTransaction()
                mErrNo = DeleteUserRoleAction(colUserRoleAction, lngRoleId, lngModuleId, strScreenType, strUserName, strMachineName)
                If mErrNo < 0 Then
                    Save = mErrNo
                    SQLHelper.RollbackTransaction()
                End If
            End If
            ' Save is still 0 here unless a failed delete set it, so this branch runs only after a
            ' negative delete result and returns that code without inserting.
            If Save < 0 Then
                SQLHelper.RollbackTransaction()
                Save = mErrNo
                Exit Function
            End If
            ' With no existing rows nothing was deleted, so the transaction for the inserts is
            ' begun only here.
            If lngCount = 0 Then
                SQLHelper.BeginTransaction()
            End If
            ' Inserts run on the same transaction, so a negative result rolls back the delete as
            ' well and the role is not left with its old rows removed and no new ones.
            mErrNo = InsertUserRoleAction(colUserRoleAction, strUserName, strMachineName)
            If mErrNo < 0 Then
                SQLHelper.RollbackTransaction()
                Save = mErrNo
                Exit Function
            End If
            ' Commit happens only after every insert succeeded; Save then returns the last
            ' insert's result, or 0 for an empty collection because the insert loop never runs.
            SQLHelper.CommitTransaction()
            Save = mErrNo
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Items are read 1-based from a VB Collection. Each row gets its own command on SQLHelper's
    ''' current transaction and connection, so the caller must have begun that transaction.
    ''' </summary>
    Public Function InsertUserRoleAction(ByVal colUserRoleAction As Collection, ByVal strUserName As String, ByVal strMachineName As String) As Long
        Try
            Dim i As Integer
            Dim intCount As Integer
            Dim objUserRoleAction As New UserRoleAction
            intCount = colUserRoleAction.Count
            For i = 1 To intCount
                ' Assigning the Object item to the structure copies its fields; an item of another
                ' type throws and is reported as -1 by the Catch.
                objUserRoleAction = colUserRoleAction(i)
                mCommand = New SqlCommand
                mCommand.CommandType = CommandType.StoredProcedure
                mCommand.CommandText = "SEC_USER_ROLE_ACTION_MST_INS"
                mCommand.Transaction = SQLHelper.Transaction
                mCommand.Connection = SQLHelper.igisqlconnection
                With mCommand.Parameters
                    .Add(New SqlParameter("@M_User_Role_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(objUserRoleAction.UserRoleId)
                    .Add(New SqlParameter("@M_Screen_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(objUserRoleAction.ScreenId)
                    .Add(New SqlParameter("@M_Action_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(objUserRoleAction.ActionId)
                    .Add(New SqlParameter("@M_Entered_By", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objUserRoleAction.EnteredBy)
                    .Add(New SqlParameter("@M_Modified_By", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objUserRoleAction.ModifiedBy)
                    .Add(New SqlParameter("@MACHINE_NAME", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objUserRoleAction.MachineName)
                    .Add(New SqlParameter("@Location_Mst_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(objUserRoleAction.LocationId)
                    ' @MESSAGE is switched to an output parameter below; the value the procedure
                    ' sets replaces this 1 and is read after execution.
                    .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
                End With
                With mCommand
                    .Parameters("@MESSAGE").Direction = ParameterDirection.Output
                End With
                mCommand.ExecuteNonQuery()
                ' Each pass overwrites the result; a negative value is returned at once, so after
                ' the loop this holds the value from the last row.
                InsertUserRoleAction = mCommand.Parameters("@MESSAGE").Value
                mCommand.Dispose()
                mCommand = Nothing
                If InsertUserRoleAction < 0 Then
                    Return InsertUserRoleAction
                End If
            Next
            Return InsertUserRoleAction
        Catch ex As Exception
            ' Disposes the command of the row that failed so the shared field does not keep it.
            If mCommand IsNot Nothing Then
                mCommand.Dispose()
                mCommand = Nothing
            End If
            Return -1
        End Try
    End Function
    '******************************************************************************************************
    '* PROCEDURE  : DeleteUserRoleAction
    '* Purpose   : Delete the Values
    '* Called from: clsuserrights.vb
    '*****************************************************************************************************
    Public Function DeleteUserRoleAction(ByVal colUserRoleAction As Collection, ByVal lngRoleId As Long, ByVal lngModuleId As Long, ByVal strScreenType As String, ByVal strUserName As String, ByVal strMachineName As String) As Long
        Try
            ' Removes all of the role's rows for the module and screen type in one call, on
            ' SQLHelper's current transaction and connection.
            mCommand = New SqlCommand
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.CommandText = "SEC_USER_ROLE_ACTION_MST_DEL_SP"
            mCommand.Transaction = SQLHelper.Transaction
            mCommand.Connection = SQLHelper.igisqlconnection
            With mCommand.Parameters
                .Add(New SqlParameter("@RoleId", SqlDbType.Int)).Value = lngRoleId
                .Add(New SqlParameter("@ModuleId", SqlDbType.Int)).Value = lngModuleId
                .Add(New SqlParameter("@ScreenType", SqlDbType.VarChar)).Value = strScreenType
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int)).Value = 1
            End With
            With mCommand
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With
            mCommand.ExecuteNonQuery()
            ' The output @MESSAGE becomes the result; Save treats a negative value as failure and
            ' stops before inserting.
            DeleteUserRoleAction = mCommand.Parameters("@MESSAGE").Value
            mCommand.Dispose()
            mCommand = Nothing
            Return DeleteUserRoleAction
        Catch ex As Exception
            Return -1
        End Try
    End Function
    '******************************************************************************************************
    '* PROCEDURE  : GetUserRoleActionCount
    '* Purpose   : Get the action count
    '* Called from:frmUser_Role_assign.aspx.vb
    '*****************************************************************************************************
    Public Function GetUserRoleActionCount(Optional ByVal lngUserRoleId As Long = 0, Optional ByVal lngModuleId As Long = 0, _
    Optional ByVal strScreenType As String = "", Optional ByVal strUserName As String = "") As Long
        ' The defaults of 0 and an empty string are sent unchanged; Save relies on a result of 0
        ' meaning no rows and a negative result meaning failure.
        Dim arrParam(2) As IDbDataParameter
        Try
            arrParam(0) = New SqlParameter("@ModuleId", lngModuleId)
            arrParam(1) = New SqlParameter("@ScreenType", strScreenType)
            arrParam(2) = New SqlParameter("@UserRoleId", lngUserRoleId)
            ' The scalar result is converted to Long. An exception, including a failed conversion,
            ' is reported as -1.
            Return CType(SQLHelper.ExecuteScalar(CommandType.StoredProcedure, "SEC_USER_ROLE_ACTION_COUNT_SP", arrParam), Long)
        Catch ex As Exception
            Return -1
        End Try
    End Function
    '******************************************************************************************************
    '* PROCEDURE  : getEmpAssortEditRights
    '* Purpose   : check whether assortment edit right of active /inactive user exists
    '* Called from:web_Screens\frmEmployee_Screen\frmEMPMaster_Assortment.aspx.vb
    '*****************************************************************************************************
    Public Function getEmpAssortEditRights(ByVal User_Id As Long) As Long
        Try

            ' Runs the count procedure through ExecuteScalar and converts the result to Long; any
            ' exception, including a failed conversion, returns 0 rather than the -1 that
            ' GetUserRoleActionCount returns.
            Return CType(SQLHelper.ExecuteScalar(CommandType.StoredProcedure, "SEC_USER_ROLE_ACTION_COUNT_SP"), Long)
        Catch ex As Exception
            Return 0
        End Try

    End Function
End Class
