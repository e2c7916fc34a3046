Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' Data access for the country master list. Every write runs through the shared SQLHelper
''' connection and transaction, which Insert, Update and DeleteDetails begin and end.
''' </summary>
Public Class clsCountry

    ''' <summary>
    ''' One command field is reused by every write method, so an instance should serve one
    ''' operation at a time.
    ''' </summary>
    Private m_command As SqlClient.SqlCommand

    ''***********************************************************************************
    ''** Structure holding all the Member variables..                                   **
    ''** To simplify the Testing process,                                               **
    ''** When a call is given to these functions, Pass the values as a structure.       **
    ''***********************************************************************************
    Public Structure Country
        Public Country_Id As Integer
        Public Country_Name As String
        Public European_Union As Char
        Public Phone_Code As String
        Public Vat_Prefix As String
        Public Row_status As String
    End Structure


    ''***********************************************************************************
    ''** Get all the details for the Grid display in the form.                         **
    ''***********************************************************************************
    Public Function getCountryData() As DataTable
        Try
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_COUNTRY_MST_GET_ALL_SP")
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''***********************************************************************************
    ''** Used to get single values corresponding to the user selection and populate the form fields with these values
    ''***********************************************************************************
    Public Function get_details(ByVal country_id As Integer) As SqlDataReader
        Dim sqlparams(0) As IDbDataParameter
        sqlparams(0) = New SqlParameter("@COUNTRYID", country_id)
        Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_COUNTRY_MST_GET1_SP", sqlparams)
    End Function

    ''***********************************************************************************
    ''** Get details from the method and fillin the GridView with these details

    Public Function getCountryFilter(Optional ByVal country As String = "") As DataTable
        Dim sqlparams(0) As IDbDataParameter
        Try
            sqlparams(0) = New SqlParameter("@COUNTRY_NAME", country)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_COUNTRY_MST_GET_SP", sqlparams)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''***********************************************************************************
    ''** Call the delete command depending on the ids being passed as a parameter.      **
    ''***********************************************************************************
    Public Function DeleteDetails(ByVal ids As StringBuilder) As Integer
        Dim mResult As Integer
        Try
            SQLHelper.BeginTransaction()

            ' DeleteCountry catches its own errors and returns -3, so a failed delete reaches
            ' the rollback branch below instead of the Catch.
            mResult = DeleteCountry(ids)

            If mResult <= 0 Then
                SQLHelper.RollbackTransaction()
                Return mResult
            End If

            SQLHelper.CommitTransaction()

            Return mResult

        Catch ex As Exception

            ' This path rolls back the open transaction and passes the exception on to the
            ' caller, so it cannot be mistaken for a zero result from the procedure.
            If Not m_command Is Nothing Then
                m_command.Dispose()
                m_command = Nothing
            End If
            SQLHelper.RollbackTransaction()
            Throw

        End Try

    End Function

    ''***********************************************************************************
    ''** Deletes the records from the table depending on the ids being passed          **
    ''***********************************************************************************
    Public Function DeleteCountry(ByVal Ids As StringBuilder) As Integer
        Try
            ' The constructor binds the shared connection and transaction, so the delete is
            ' covered by the commit or rollback in DeleteDetails.
            m_command = New SqlClient.SqlCommand("COM_COUNTRY_MST_DEL_SP", SQLHelper.igisqlconnection, SQLHelper.Transaction)
            m_command.CommandType = CommandType.StoredProcedure

            With m_command.Parameters
                ' Unlike the comments delete, the id list is passed through FormatCharData
                ' before it is sent.
                .Add(New SqlParameter("@M_Country_Id", SqlDbType.VarChar)).Value = ModComm.FormatCharData(Ids.ToString())
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
            End With

            With m_command
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With
            m_command.ExecuteNonQuery()
            ' The Object output value is converted to Integer on return, and it is only
            ' available after ExecuteNonQuery.
            Return m_command.Parameters("@MESSAGE").Value
        Catch ex As Exception
            ' -3 marks a failure while running the delete command.
            Return -3
        End Try
    End Function

    ''***********************************************************************************
    ''** This function is called from Page and depending on the value being returned,
    ''** Message will be displayed in the form.
    ''***********************************************************************************
    Public Function Insert(ByVal con1_class As Country) As Integer

        ' Stays -1 if an exception occurs before the procedure returns a value.
        Dim mResult As Integer = -1

        Try
            SQLHelper.BeginTransaction()
            mResult = Insert_values_country(con1_class)

            ' Only a positive result from the procedure commits. Zero and negative values are
            ' rolled back and still returned for the page message.
            If (mResult > 0) Then
                SQLHelper.CommitTransaction()
            Else
                SQLHelper.RollbackTransaction()
            End If

        Catch ex As Exception
            SQLHelper.RollbackTransaction()
        End Try

        Return mResult
    End Function

    ''***********************************************************************************
    ''** This function is called from Page and depending on the value being returned,
    ''** Message will be displayed in the form.
    ''***********************************************************************************
    Public Function Update(ByVal con1_class As Country) As Integer

        Dim mResult As Integer = -1

        Try
            SQLHelper.BeginTransaction()
            ' Update goes through Insert_Update_country, which calls the update procedure.
            mResult = Insert_Update_country(con1_class)

            If (mResult > 0) Then
                SQLHelper.CommitTransaction()
            Else
                SQLHelper.RollbackTransaction()
            End If

        Catch ex As Exception
            SQLHelper.RollbackTransaction()
        End Try

        Return mResult
    End Function

    ''***********************************************************************************
    ''** Insert values into the table and returns the message depending on the the compilation of the procedure
    ''** In the database table
    ''***********************************************************************************
    Public Function Insert_values_country(ByVal con1_class As Country) As Object


        m_command = New SqlClient.SqlCommand
        m_command.Connection = SQLHelper.igisqlconnection
        m_command.Transaction = SQLHelper.Transaction
        m_command.CommandType = CommandType.StoredProcedure
        m_command.CommandText = "COM_COUNTRY_MST_INS_SP"

        With m_command.Parameters
            .Add(New SqlParameter("@M_Country_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(con1_class.Country_Name)
            .Add(New SqlParameter("@M_Phone_Code", SqlDbType.VarChar)).Value = ModComm.FormatCharData(con1_class.Phone_Code)
            .Add(New SqlParameter("@M_Vat_Prefix", SqlDbType.VarChar)).Value = ModComm.FormatCharData(con1_class.Vat_Prefix)
            ' The single Char is sent as a one-character VarChar.
            .Add(New SqlParameter("@M_European_Union", SqlDbType.VarChar)).Value = con1_class.European_Union
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With

        With m_command
            ' The lookup finds @MESSAGE because parameter names are matched without regard to
            ' case.
            .Parameters("@Message").Direction = ParameterDirection.Output
        End With
        m_command.ExecuteNonQuery()


        Return CInt(m_command.Parameters("@MESSAGE").Value)

    End Function

    ''***********************************************************************************
    ''** Updats values into the table and returns the message depending on the the compilation of the procedure
    ''** In the database table
    ''***********************************************************************************

    Public Function Insert_Update_country(ByVal con1_class As Country) As Object

        m_command = New SqlClient.SqlCommand
        m_command.Connection = SQLHelper.igisqlconnection
        m_command.Transaction = SQLHelper.Transaction
        m_command.CommandType = CommandType.StoredProcedure
        m_command.CommandText = "COM_COUNTRY_MST_UP_SP"

        With m_command.Parameters
            ' The row is chosen by id, and Country_Name is not sent, so a name cannot be
            ' changed through this path.
            .Add(New SqlParameter("@M_Country_Id", SqlDbType.Int)).Value = con1_class.Country_Id
            .Add(New SqlParameter("@M_Phone_Code", SqlDbType.VarChar)).Value = ModComm.FormatCharData(con1_class.Phone_Code)
            .Add(New SqlParameter("@M_Vat_Prefix", SqlDbType.VarChar)).Value = ModComm.FormatCharData(con1_class.Vat_Prefix)
            .Add(New SqlParameter("@M_European_Union", SqlDbType.VarChar)).Value = con1_class.European_Union
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With

        With m_command
            .Parameters("@Message").Direction = ParameterDirection.Output
        End With
        m_command.ExecuteNonQuery()


        Return CInt(m_command.Parameters("@MESSAGE").Value)


    End Function

End Class
