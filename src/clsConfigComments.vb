' Reads, deletes, inserts and updates configuration comment rows through stored procedures. Reads
' and deletes use the shared SQLHelper connection and transaction. DeleteDetails opens the
' transaction, DeleteConfigComment runs the delete on it through the m_rate_command field, and
' that method's result decides commit or rollback. Insert and Update each open their own data
' context and local transaction per call, so they never touch SQLHelper's transaction state. Every
' write commits a positive status, Update also commits -2, and an exception becomes -1.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text

Public Class clsConfigComments

    ''***********************************************************************************
    ''** Structure holding all the Member variables..                                   **
    ''** To simplify the Testing process,                                               **
    ''** When a call is given to these functions, Pass the values as a structure.       **
    ''***********************************************************************************
    Public Structure Comments
        ''' <summary>
        ''' Only Update sends CONFIG_COMMENT_ID and only Insert sends ENTERED_BY. None of the
        ''' methods in this class read Row_Status.
        ''' </summary>
        Public CONFIG_COMMENT_ID As Integer
        Public LOCATION_MST_ID As Integer
        Public COMMENT_NAME As String
        Public COMMENTS_DESC As String
        Public ENTERED_BY As String
        Public MODIFIED_BY As String
        Public MACHINE_NAME As String
        Public COMMENT_TYPE As Integer
        Public FLAG As String
        Public GLOBAL_FLAG As String
        Public Row_Status As String
    End Structure

    ''***********************************************************************************
    ''** Get all the details for the Grid display in the form.                         **
    ''***********************************************************************************
    Public Function getGridData(ByVal confg_Id As Integer) As DataTable
        Dim sqlparams(0) As IDbDataParameter
        Try
            ' The caller's id is sent as @ConfgComm_Id to the grid procedure.
            sqlparams(0) = New SqlParameter("@ConfgComm_Id", confg_Id)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "CTL_CONFIG_COMMENT_GET_SP", sqlparams)
        Catch ex As Exception
            ' Any failure, including a connection error, yields Nothing instead of an exception,
            ' so callers must test the result before binding it.
            Return Nothing
        End Try
    End Function

    ''***********************************************************************************
    ''** Call the delete command depending on the ids being passed as a parameter.      **
    ''***********************************************************************************
    Public Function DeleteDetails(ByVal ids As StringBuilder) As Integer
        Dim mResult As Integer
        Try
            ' The transaction has to exist before DeleteConfigComment runs, because that method
            ' attaches SQLHelper.Transaction to its command.
            SQLHelper.BeginTransaction()

            mResult = DeleteConfigComment(ids)

            ' A zero or negative status is rolled back and returned unchanged (a 0 from the
            ' procedure comes back as 0). Only a positive status reaches the commit.
            If mResult <= 0 Then
                SQLHelper.RollbackTransaction()
                Return mResult
            End If

            SQLHelper.CommitTransaction()

            Return mResult

        Catch ex As Exception

            ' DeleteConfigComment has no handler of its own, so if ExecuteNonQuery throws, the
            ' command is still held in the shared field. It is released here before the rollback.
            If Not m_rate_command Is Nothing Then
                m_rate_command.Dispose()
                m_rate_command = Nothing
            End If

            SQLHelper.RollbackTransaction()
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' This field is shared by both delete methods, and each call to DeleteConfigComment replaces
    ''' whatever it held.
    ''' </summary>
    Private m_rate_command As System.Data.SqlClient.SqlCommand

    ''***********************************************************************************
    ''** Deletes the records from the table depending on the ids being passed          **
    ''***********************************************************************************
    Public Function DeleteConfigComment(ByVal Ids As StringBuilder) As Integer

        m_rate_command = New System.Data.SqlClient.SqlCommand
        m_rate_command.CommandType = CommandType.StoredProcedure
        m_rate_command.CommandText = "CTL_CONFIG_COMMENT_DEL_SP"
        ' The command joins whatever transaction SQLHelper holds at call time, which is why
        ' DeleteDetails begins one first.
        m_rate_command.Transaction = SQLHelper.Transaction
        m_rate_command.Connection = SQLHelper.igisqlconnection

        With m_rate_command.Parameters

            ' The builder's whole text goes to the procedure as one varchar value, with no
            ' formatting applied. How it is split into ids is left to the procedure.
            .Add(New SqlParameter("@IDS", SqlDbType.VarChar)).Value = Ids.ToString()
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

        End With

        With m_rate_command
            .Parameters("@MESSAGE").Direction = ParameterDirection.Output
        End With

        m_rate_command.ExecuteNonQuery()
        Dim mMessage As Integer
        ' The output parameter is only filled after ExecuteNonQuery, and its value is implicitly
        ' converted to Integer here.
        mMessage = m_rate_command.Parameters("@MESSAGE").Value
        m_rate_command.Dispose()
        m_rate_command = Nothing
        Return mMessage
    End Function

    Public Function Insert(ByVal mstStruc As Comments) As Integer

        Dim db As New DataClasses1DataContext
        Dim res As Integer
        Dim tran As System.Data.Common.DbTransaction = Nothing
        Try
            ' The connection is opened explicitly so a transaction can be started on it. The
            ' Finally block closes it again.
            If db.Connection.State = ConnectionState.Closed Then
                db.Connection.Open()
            End If
            tran = db.Connection.BeginTransaction()
            db.Transaction = tran
            res = db.CTL_CONFIG_COMMENT_INS_SP(mstStruc.LOCATION_MST_ID,
                                                  mstStruc.COMMENT_TYPE,
                                                  mstStruc.COMMENT_NAME,
                                                  mstStruc.COMMENTS_DESC,
                                                  mstStruc.FLAG,
                                                  mstStruc.ENTERED_BY,
                                                  mstStruc.MODIFIED_BY,
                                                  mstStruc.MACHINE_NAME,
                                                  mstStruc.GLOBAL_FLAG,
                                                  0)


            ' Whatever the data-context call returns is both the commit decision and the
            ' function's result.
            If res > 0 Then
                tran.Commit()
                Return res
            Else
                tran.Rollback()
                Return res
            End If


        Catch ex As Exception
            res = -1
            If tran IsNot Nothing Then
                tran.Rollback()
            End If
            Return res
        Finally
            ' Finally runs after each Return above, so the transaction, connection and context are
            ' released on every path, including success.
            If tran IsNot Nothing Then
                tran.Dispose()
            End If
            db.Connection.Close()
            db.Dispose()
        End Try

    End Function


    Public Function Update(ByVal mstStruc As Comments) As Integer

        Dim db As New DataClasses1DataContext
        Dim res As Integer
        Dim tran As System.Data.Common.DbTransaction = Nothing
        Try
            If db.Connection.State = ConnectionState.Closed Then
                db.Connection.Open()
            End If
            tran = db.Connection.BeginTransaction()
            db.Transaction = tran
            ' Unlike Insert, the row id is passed first and MODIFIED_BY is the only user field
            ' sent.
            res = db.CTL_CONFIG_COMMENT_UP_SP(mstStruc.CONFIG_COMMENT_ID,
                                                   mstStruc.LOCATION_MST_ID,
                                                  mstStruc.COMMENT_TYPE,
                                                  mstStruc.COMMENT_NAME,
                                                  mstStruc.COMMENTS_DESC,
                                                  mstStruc.FLAG,
                                                  mstStruc.MODIFIED_BY,
                                                  mstStruc.MACHINE_NAME,
                                                  mstStruc.GLOBAL_FLAG,
                                                  0)

            If res > 0 Then
                tran.Commit()
                Return res
            ElseIf res = -2 Then
                tran.Commit()
                Return res
            Else
                tran.Rollback()
                Return res
            End If


        Catch ex As Exception
            ' An exception always maps to -1, after rolling back if the transaction had already
            ' been started.
            res = -1
            If tran IsNot Nothing Then
                tran.Rollback()
            End If
            Return res
        Finally
            If tran IsNot Nothing Then
                tran.Dispose()
            End If
            db.Connection.Close()
            db.Dispose()
        End Try

    End Function
End Class
