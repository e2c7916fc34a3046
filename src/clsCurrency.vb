Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient

Public Class clsCurrency

    ''' <summary>
    ''' Fields declared with Dim inside a Structure are Public, so callers fill them directly before
    ''' calling insert or update.
    ''' </summary>
    Public Structure Currency_class
        Dim Currency_Id As Integer
        Dim loc_id As Integer
        Dim Currency_Name As String
        Dim Currency_Unit As String
        Dim Currency_Sub_Unit As String
        Dim Currency_Symbol As String
        ''' <summary>
        ''' Is_Local is never sent by insert or update. Insert also leaves out Currency_Id.
        ''' </summary>
        Dim Is_Local As String

    End Structure

    ''' <summary>
    ''' Every insert, update and delete call replaces this command, so run one call at a time per
    ''' instance.
    ''' </summary>
    Dim m_com As SqlCommand

    ''' <summary>
    ''' Zeros are sent to the procedure as they are. The caller must close the returned reader.
    ''' </summary>
    Public Function get_all(Optional ByVal lngLocMstId As Long = 0, Optional ByVal lngCourseId As Long = 0) As SqlDataReader
        ' VB arrays take the upper bound, so prmarr(1) holds two parameters, indices 0 and 1;
        ' lngCourseId is what goes out as @Currency_Id.
        Dim prmarr(1) As IDbDataParameter
        prmarr(0) = New SqlParameter("@LocationId", lngLocMstId)
        prmarr(1) = New SqlParameter("@Currency_Id", lngCourseId)
        Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_CURRENCY_MST_GET_ALL_SP", prmarr)
    End Function

    Public Function get_details(ByVal loc_id As Integer, ByVal id As Integer) As SqlDataReader
        Dim m_prmarr(1) As IDbDataParameter
        m_prmarr(0) = New SqlParameter("@Currency_Id", id)
        m_prmarr(1) = New SqlParameter("@locationId", loc_id)
        Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_CURRENCY_MST_GET_SP", m_prmarr)
    End Function

    Public Function insert(ByVal cou_class As Currency_class) As Integer
        ' Starts at -1 and ends as either the procedure's @MESSAGE or -1 after an exception.
        Dim pintRecordsAffected As Integer = -1

        Try
            SQLHelper.BeginTransaction()
            ' insert_values_currency picks up SQLHelper.Transaction, so BeginTransaction must run
            ' first for the insert to join this transaction.
            pintRecordsAffected = insert_values_currency(cou_class)

            ' Only a positive @MESSAGE commits; 0 or a negative value rolls back but is still
            ' returned, so a message of 0 gives back 0 with nothing saved.
            If pintRecordsAffected > 0 Then
                SQLHelper.CommitTransaction()
            Else
                SQLHelper.RollbackTransaction()
            End If
        Catch ex As Exception
            ' An exception from the procedure, the CInt or the commit itself replaces any message
            ' with -1.
            pintRecordsAffected = -1
            SQLHelper.RollbackTransaction()
        End Try

        Return pintRecordsAffected
    End Function
    ''' <summary>
    ''' It never opens the connection, so ExecuteNonQuery throws if SQLHelper.igisqlconnection is
    ''' closed; insert turns that into -1.
    ''' </summary>
    Public Function insert_values_currency(ByVal cou_class As Currency_class) As Integer
        m_com = New SqlCommand
        m_com.Connection = SQLHelper.igisqlconnection
        m_com.Transaction = SQLHelper.Transaction
        m_com.CommandType = CommandType.StoredProcedure
        m_com.CommandText = "COM_CURRENCY_MST_INS_SP"
        With m_com.Parameters
            .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = cou_class.loc_id
            ' Name, unit and sub-unit pass through ModComm.FormatCharData, while the symbol is
            ' sent exactly as given.
            .Add(New SqlParameter("@M_CURRENCY_NAME", SqlDbType.VarChar)).Value = ModComm.FormatCharData(cou_class.Currency_Name).ToString
            .Add(New SqlParameter("@M_CURRENCY_UNIT", SqlDbType.VarChar)).Value = ModComm.FormatCharData(cou_class.Currency_Unit).ToString
            .Add(New SqlParameter("@M_CURRENCY_SUB_UNIT", SqlDbType.VarChar)).Value = ModComm.FormatCharData(cou_class.Currency_Sub_Unit).ToString
            .Add(New SqlParameter("@M_CURRENCY_SYMBOL", SqlDbType.VarChar)).Value = cou_class.Currency_Symbol

            ' Added with no value; it is switched to an output parameter just below.
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        With m_com
            ' The lookup finds @MESSAGE because SqlParameterCollection matches names without
            ' regard to case.
            .Parameters("@Message").Direction = ParameterDirection.Output
        End With

        m_com.ExecuteNonQuery()
        ' If the procedure leaves @MESSAGE unset, its value is DBNull and CInt throws, which the
        ' calling insert reports as -1.
        Return CInt(m_com.Parameters("@MESSAGE").Value)

    End Function
    Public Function update(ByVal cou_class As Currency_class) As Integer
        Dim pintRecordsAffected As Integer = -1

        Try
            SQLHelper.BeginTransaction()
            pintRecordsAffected = update_values_currency(cou_class)

            If pintRecordsAffected > 0 Then
                SQLHelper.CommitTransaction()
            Else
                SQLHelper.RollbackTransaction()
            End If
        Catch ex As Exception
            pintRecordsAffected = -1
            SQLHelper.RollbackTransaction()
        End Try

        Return pintRecordsAffected

    End Function
    Public Function update_values_currency(ByVal cou_class As Currency_class) As Integer
        m_com = New SqlCommand
        m_com.Connection = SQLHelper.igisqlconnection
        m_com.Transaction = SQLHelper.Transaction
        m_com.CommandType = CommandType.StoredProcedure
        m_com.CommandText = "COM_CURRENCY_MST_UP_SP"

        With m_com.Parameters
            ' Currency_Id selects the row to change; it is the one field update sends that insert
            ' does not.
            .Add(New SqlParameter("@M_CURRENCY_ID", SqlDbType.Int)).Value = cou_class.Currency_Id
            .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = cou_class.loc_id


            .Add(New SqlParameter("@M_CURRENCY_NAME", SqlDbType.VarChar)).Value = ModComm.FormatCharData(cou_class.Currency_Name).ToString
            .Add(New SqlParameter("@M_CURRENCY_UNIT", SqlDbType.VarChar)).Value = ModComm.FormatCharData(cou_class.Currency_Unit).ToString
            .Add(New SqlParameter("@M_CURRENCY_SUB_UNIT", SqlDbType.VarChar)).Value = ModComm.FormatCharData(cou_class.Currency_Sub_Unit).ToString
            .Add(New SqlParameter("@M_CURRENCY_SYMBOL", SqlDbType.VarChar)).Value = cou_class.Currency_Symbol

            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With
        With m_com
            .Parameters("@Message").Direction = ParameterDirection.Output
        End With
        m_com.ExecuteNonQuery()
        Return CInt(m_com.Parameters("@MESSAGE").Value)

    End Function
    ''' <summary>
    ''' Takes id before loc_id, the reverse of get_details. It runs on SQLHelper's current
    ''' transaction if there is one.
    ''' </summary>
    Public Function del_currency(ByVal id As Integer, ByVal loc_id As Integer) As Integer
        ' No transaction is begun here, so when SQLHelper has none the delete runs on its own.
        m_com = New SqlCommand
        m_com.Connection = SQLHelper.igisqlconnection
        m_com.Transaction = SQLHelper.Transaction
        m_com.CommandType = CommandType.StoredProcedure
        m_com.CommandText = "COM_CURRENCY_MST_DEL_SP"
        With m_com.Parameters
            .Add(New SqlParameter("@M_CURRENCY_ID", SqlDbType.Int)).Value = id
            .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = loc_id
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

        End With
        With m_com
            .Parameters("@Message").Direction = ParameterDirection.Output
        End With
        Dim blnOpened As Boolean = False
        Try
            ' Opens the connection only if it is closed, and closes it after the call if it opened it.
            If (m_com.Connection.State = ConnectionState.Closed) Then
                m_com.Connection.Open()
                blnOpened = True
            End If
            m_com.ExecuteNonQuery()
        Catch ex As Exception
            ' A failed call asks SQLHelper to roll back its transaction and returns -1 before
            ' @MESSAGE is read.
            SQLHelper.RollbackTransaction()
            Return -1
        Finally
            ' Closing only what this method opened leaves a connection the caller already had
            ' open, such as one carrying a transaction, still open.
            If blnOpened AndAlso (m_com.Connection.State = ConnectionState.Open) Then
                m_com.Connection.Close()
            End If
        End Try

        ' Any negative @MESSAGE is returned as -1, so callers can test for -1 alone.
        If CInt(m_com.Parameters("@MESSAGE").Value) < 0 Then
            ' Only the negative path disposes the command and clears m_com; for example @MESSAGE
            ' -3 returns -1, while 2 returns 2 and the command is kept.
            m_com.Dispose()
            m_com = Nothing
            Return -1
        Else
            Return CInt(m_com.Parameters("@MESSAGE").Value)
        End If
    End Function

End Class
