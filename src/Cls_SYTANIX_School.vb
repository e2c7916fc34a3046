' Writes and reads school master records and their two bank-account slots through stored
' procedures, using the shared connection and transaction exposed by SQLHelper. Insert_School is
' the write entry point. It opens a transaction and saves the school through Insert_Sch, which
' fills its parameters via Update_School. It then passes the id the procedure reports back to
' InsertBank or UpdateBank for the bank rows, and commits. Each write procedure reports its
' outcome through an integer @MESSAGE output parameter that the callers test before going on.
' Delete_sch opens its own transaction, while the read methods hand back a reader or DataTable
' built by SQLHelper.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.sqlclient
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
''' <summary>
''' Holds no connection of its own: every command built here borrows SQLHelper.igisqlconnection and,
''' for writes, SQLHelper.Transaction, so the shared helper must have an open connection before the
''' write methods run.
''' </summary>
Public Class Cls_SYTANIX_School
    Private m_std_command As SqlClient.SqlCommand
    ''' <summary>
    ''' Flat record for one school. Update_School copies each field other than row_status into one
    ''' stored procedure parameter, and row_status decides in Insert_Sch whether the insert or the
    ''' update procedure runs.
    ''' </summary>
    Public Structure School_Mst
        Dim School_Mst_Id As Integer
        Dim First_Name1 As String
        Dim Last_Name1 As String
        Dim First_Name2 As String
        Dim Last_Name2 As String
        Dim First_Name3 As String
        Dim Last_Name3 As String
        Dim Sch_Name As String
        Dim Sch_Loc As String
        Dim VAT As String
        Dim Address1 As String
        Dim Address2 As String
        Dim Address3 As String
        Dim Zipcode As String
        Dim City As String
        Dim State As String
        Dim Country As Integer
        Dim Telephone1 As String
        Dim Telephone2 As String
        Dim Fax As String
        Dim Mobile As String
        Dim Email As String
        Dim inv_sch As Integer
        Dim instructor As Char
        Dim Disc As Char
        Dim inv_pre As String
        Dim Record_Modified_Count As Integer
        Dim Entered_by As String
        Dim Modified_by As String
        Dim Machine_Name As String
        ''' <summary>
        ''' Only the exact strings "INSERT" and "UPDATE" pick a procedure in Insert_Sch. Any other
        ''' value leaves the command without a procedure name, so execution throws and Insert_Sch
        ''' returns -3.
        ''' </summary>
        Dim row_status As String
    End Structure
    ''' <summary>
    ''' Carries two bank accounts for one school in one record. Fields without a 2 belong to the
    ''' first slot, and the Bank2_ fields, swift2 and IBAN2 belong to the second. The bank helpers
    ''' write each slot with its own procedure, but both slots share Location_Mst_Id.
    ''' </summary>
    Public Structure Company_Bank
        Dim sch_Bank_Id As Integer
        Dim sch_Mst_Id As Integer
        Dim Location_Mst_Id As Integer
        Dim Bank_Name As String
        Dim Bank_Add1 As String
        Dim Bank_Add2 As String
        Dim Bank_Add3 As String
        Dim Bank_ZipCode As String
        Dim Bank_City As String
        Dim Bank_Account1 As String
        Dim Bank_Account2 As String
        Dim sch_Bank2_Id As Integer
        Dim Bank2_Name As String
        Dim Bank2_Add1 As String
        Dim Bank2_Add2 As String
        Dim Bank2_Add3 As String
        Dim Bank2_ZipCode As String
        Dim Bank2_City As String
        Dim Bank2_Account1 As String
        Dim Bank2_Account2 As String
        Dim swift1 As String
        Dim swift2 As String
        Dim IBAN1 As String
        Dim IBAN2 As String
        Dim row_status As String
    End Structure

    ''' <summary>
    ''' Saves a school and its bank slots as one unit of work. If Insert_Sch returns a non-positive
    ''' status, the transaction is rolled back and that status is returned unchanged. Otherwise the
    ''' bank helper's result is returned: 1 when both slots were written, or -1 when a bank
    ''' procedure reported a negative status. Any exception rolls the transaction back and is
    ''' rethrown to the caller.
    ''' </summary>
    Public Function Insert_School(colSch As School_Mst, colBank As Company_Bank) As Integer
        Dim iSchId, iBank As Integer
        Try
            ' Must come before any command is built. Insert_Sch, InsertBank and UpdateBank all
            ' attach their commands to SQLHelper.Transaction and none of them starts one.
            SQLHelper.BeginTransaction()
            iSchId = Insert_Sch(colSch)
            ' Insert_Sch returns the @MESSAGE value, 0 when the parameters could not be prepared,
            ' or -3 when execution failed. A positive value is taken as the school id for the bank
            ' rows. For example, @MESSAGE = 42 carries on with SchId 42, while -3 stops here.
            If iSchId <= 0 Then
                SQLHelper.RollbackTransaction()
                Return iSchId
            End If
            ' Each bank helper decides insert or update per slot from that slot's own id, so this
            ' test only picks which of two identically behaving methods runs. For example,
            ' sch_Bank_Id = 5 with sch_Bank2_Id = 0 goes to InsertBank, which updates bank row 5
            ' and inserts the second slot.
            If colBank.sch_Bank_Id = 0 Or colBank.sch_Bank2_Id = 0 Then
                iBank = InsertBank(colBank, iSchId)
            Else
                iBank = UpdateBank(colBank, iSchId)
            End If
            ' Reached only when no exception escaped the school write or the bank helper. The
            ' school row and the bank rows become permanent together here.
            SQLHelper.CommitTransaction()
            Return iBank
        Catch ex As Exception
            ' Undoes the school row and any bank rows already written in this transaction before
            ' the exception reaches the caller.
            SQLHelper.RollbackTransaction()
            Throw ex
        End Try
    End Function
    Public Function Insert_Sch(ByVal sch_class As School_Mst) As Integer
        Dim m_msg_status_id As Integer
        Dim row_count As Integer
        Try
            m_std_command = New SqlClient.SqlCommand
            m_std_command.Connection = SQLHelper.igisqlconnection
            ' Joining SQLHelper.Transaction lets Insert_School roll this row back if a later bank
            ' write throws.
            m_std_command.Transaction = SQLHelper.Transaction
            m_std_command.CommandType = CommandType.StoredProcedure
            ' The string comparison is exact. A record with any other status leaves CommandText
            ' empty, so ExecuteNonQuery throws and the catch returns -3.
            If sch_class.row_status = "INSERT" Then
                m_std_command.CommandText = "COM_SYTANIX_SCHOOL_MST_INS_SP"
            ElseIf sch_class.row_status = "UPDATE" Then
                m_std_command.CommandText = "COM_SYTANIX_SCHOOL_MST_UP_SP"
            End If
            ' Update_School fills the parameters on this same command. If that fails it returns 0,
            ' execution is skipped, and m_msg_status_id keeps its default 0, which Insert_School
            ' treats as failure.
            If Update_School(sch_class, m_std_command) > 0 Then
                row_count = m_std_command.ExecuteNonQuery()
                ' Read only after ExecuteNonQuery, because an output parameter is filled when the
                ' procedure completes.
                m_msg_status_id = CInt(m_std_command.Parameters("@MESSAGE").Value)
                m_std_command.Dispose()
                m_std_command = Nothing
            End If
        Catch ex As Exception
            ' Every failure in building, executing or reading the command becomes -3, so callers
            ' cannot tell these cases apart by the return value.
            m_msg_status_id = -3
        End Try
        Return m_msg_status_id
    End Function
    Function Update_School(ByVal sch_class As School_Mst, ByRef m_std_command As SqlClient.SqlCommand) As Integer
        Try
            With m_std_command.Parameters
                ' The same parameter list serves both the insert and the update procedure, so both
                ' must accept every name added here, including the id and the modified count.
                .Add(New SqlClient.SqlParameter("@M_SCHOOL_MST_ID", SqlDbType.Int)).Value = sch_class.School_Mst_Id
                .Add(New SqlClient.SqlParameter("@M_SCHOOL_NAME", SqlDbType.NVarChar)).Value = sch_class.Sch_Name
                .Add(New SqlClient.SqlParameter("@M_SCHOOL_LOC", SqlDbType.NVarChar)).Value = sch_class.Sch_Loc
                ' Some text values go through ModComm.FormatCharData, while others, such as school
                ' name, location, city, phone numbers, email and the user names, are assigned as
                ' they stand.
                .Add(New SqlClient.SqlParameter("@M_CONTACT_FIRST_NAME1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(sch_class.First_Name1)
                .Add(New SqlClient.SqlParameter("@M_CONTACT_LAST_NAME1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(sch_class.Last_Name1)
                .Add(New SqlClient.SqlParameter("@M_CONTACT_FIRST_NAME2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(sch_class.First_Name2)
                .Add(New SqlClient.SqlParameter("@M_CONTACT_LAST_NAME2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(sch_class.Last_Name2)
                .Add(New SqlClient.SqlParameter("@M_CONTACT_FIRST_NAME3", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(sch_class.First_Name3)
                .Add(New SqlClient.SqlParameter("@M_CONTACT_LAST_NAME3", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(sch_class.Last_Name3)
                .Add(New SqlClient.SqlParameter("@M_VAT", SqlDbType.NChar)).Value = ModComm.FormatCharData(sch_class.VAT)
                .Add(New SqlClient.SqlParameter("@M_ADDRESS1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(sch_class.Address1)
                .Add(New SqlClient.SqlParameter("@M_ADDRESS2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(sch_class.Address2)
                .Add(New SqlClient.SqlParameter("@M_ADDRESS3", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(sch_class.Address3)
                .Add(New SqlClient.SqlParameter("@M_ZIP_CODE", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(sch_class.Zipcode)
                .Add(New SqlClient.SqlParameter("@M_CITY", SqlDbType.NVarChar)).Value = sch_class.City
                .Add(New SqlClient.SqlParameter("@M_STATE", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(sch_class.State)
                .Add(New SqlClient.SqlParameter("@M_COUNTRY_ID", SqlDbType.Int)).Value = sch_class.Country
                .Add(New SqlClient.SqlParameter("@M_TELEPHONE1", SqlDbType.NVarChar)).Value = sch_class.Telephone1
                .Add(New SqlClient.SqlParameter("@M_TELEPHONE2", SqlDbType.NVarChar)).Value = sch_class.Telephone2
                .Add(New SqlClient.SqlParameter("@M_FAX", SqlDbType.NVarChar)).Value = sch_class.Fax
                .Add(New SqlClient.SqlParameter("@M_MOBILE", SqlDbType.NVarChar)).Value = sch_class.Mobile
                .Add(New SqlClient.SqlParameter("@M_EMAIL", SqlDbType.NVarChar)).Value = sch_class.Email
                .Add(New SqlClient.SqlParameter("@M_INV_SCH", SqlDbType.Int)).Value = sch_class.inv_sch
                .Add(New SqlClient.SqlParameter("@M_INV_PRE", SqlDbType.NVarChar)).Value = sch_class.inv_pre
                .Add(New SqlClient.SqlParameter("@M_INSTR", SqlDbType.Char)).Value = sch_class.instructor
                .Add(New SqlClient.SqlParameter("@M_DISC", SqlDbType.Char)).Value = sch_class.Disc
                .Add(New SqlClient.SqlParameter("@M_RECORD_MODIFIED_COUNT", SqlDbType.Int)).Value = sch_class.Record_Modified_Count
                .Add(New SqlClient.SqlParameter("@M_Entered_by", SqlDbType.NVarChar)).Value = sch_class.Entered_by
                .Add(New SqlClient.SqlParameter("@M_Modified_by", SqlDbType.NVarChar)).Value = sch_class.Modified_by
                .Add(New SqlClient.SqlParameter("@M_Machine_Name", SqlDbType.NVarChar)).Value = sch_class.Machine_Name
                ' Added without a value; its only role is to receive the procedure's status code.
                .Add(New SqlClient.SqlParameter("@MESSAGE", SqlDbType.Int))
            End With
            ' Marked Output so Insert_Sch can read back the value written by the procedure after
            ' execution.
            m_std_command.Parameters("@MESSAGE").Direction = ParameterDirection.Output
            Update_School = 1
        Catch ex As Exception
            Update_School = 0
        End Try
    End Function

    ''' <summary>
    ''' Runs the school lookup procedure with a single id and hands SQLHelper's reader straight
    ''' back, so reading and closing it is up to the caller.
    ''' </summary>
    Function Get_School_details(school_id As Integer) As SqlDataReader
        Dim m_db_param(0) As IDbDataParameter
        Try
            m_db_param(0) = New SqlClient.SqlParameter("@SCHOOL_ID", school_id)
            ' No transaction is involved; the reader comes from whatever command
            ' SQLHelper.ExecuteDataReader builds for this procedure name.
            Get_School_details = SQLHelper.ExecuteDataReader(CommandType.StoredProcedure _
                                               , "COM_SCHOOL_MST_GET_SP ", m_db_param)
        Catch ex As Exception
            Throw ex

        End Try
    End Function
    ''' <summary>
    ''' Returns the rows of the search procedure as a DataTable, filtered by country id and name.
    ''' Each SqlParameter infers its type from the value passed: Int for the id and NVarChar for the
    ''' name string.
    ''' </summary>
    Function Search_School(name As String, Country_id As Integer) As DataTable
        Dim m_db_param(1) As IDbDataParameter
        Try
            m_db_param(0) = New SqlClient.SqlParameter("@country_id", Country_id)
            m_db_param(1) = New SqlClient.SqlParameter("@name", name)

            ' Any failure inside SQLHelper.ExecuteDataTable is rethrown below, so no partial table
            ' is returned.
            Search_School = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_SCHOOL_MST_SEARCH", m_db_param)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    
    Function Delete_sch(Sch_id As Integer) As Integer
        Dim laction_status As Integer
        Try
            ' Begins its own transaction rather than joining one, unlike the bank helpers, which
            ' expect Insert_School to have begun it.
            SQLHelper.BeginTransaction()
            ' The constructor sets the procedure name, the shared connection and the transaction
            ' just begun in one call.
            m_std_command = New SqlClient.SqlCommand("COM_SCHOOL_MST_DEL_SP", SQLHelper.igisqlconnection, SQLHelper.Transaction)
            m_std_command.CommandType = CommandType.StoredProcedure
            With m_std_command.Parameters
                .Add(New SqlClient.SqlParameter("@M_SCH_MST_ID", SqlDbType.Int)).Value = Sch_id
                .Add(New SqlClient.SqlParameter("@MESSAGE", SqlDbType.Int))
            End With
            ' Must be set before execution, or the status the procedure writes would not come
            ' back.
            m_std_command.Parameters("@MESSAGE").Direction = ParameterDirection.Output
            m_std_command.ExecuteNonQuery()
            ' CInt throws on a null @MESSAGE, which sends control to the catch and rolls the
            ' delete back.
            laction_status = CInt(m_std_command.Parameters("@MESSAGE").Value)
            ' Only negative values count as failure here, so a status of 0 is committed like a
            ' positive one.
            If laction_status < 0 Then
                SQLHelper.RollbackTransaction()
                Delete_sch = laction_status
                Exit Function
            End If
            SQLHelper.CommitTransaction()
            Delete_sch = laction_status
        Catch ex As Exception
            ' Rolls back for any failure, including errors raised by the procedure during
            ' execution, before rethrowing.
            SQLHelper.RollbackTransaction()
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Writes both bank slots of one school inside the caller's transaction. Returns 1 when every
    ''' procedure reports a non-negative status, or -1 as soon as one reports a negative status.
    ''' Exceptions are not caught here and reach Insert_School, which rolls back. A failure on the
    ''' first slot returns before the second slot is written.
    ''' </summary>
    Public Function InsertBank(ByVal colBank As Company_Bank, ByVal SchId As Integer) As Integer
        Dim rows_affected As Integer

        ' rows_affected is only the pass counter: 0 selects the first slot and 1 the second, so
        ' exactly two procedure calls run when nothing fails.
        For rows_affected = 0 To 1
            If rows_affected = 0 Then
                ' A zero id means the first slot has no row yet. The insert call sends SchId and
                ' the slot's details but no bank id.
                If colBank.sch_Bank_Id = 0 Then
                    m_std_command = New SqlClient.SqlCommand
                    m_std_command.CommandType = CommandType.StoredProcedure
                    m_std_command.CommandText = "COM_COMPANY_BANK_MST_INS_SP"
                    ' Every command joins SQLHelper.Transaction, so this method assumes the caller
                    ' has already begun one.
                    m_std_command.Transaction = SQLHelper.Transaction
                    m_std_command.Connection = SQLHelper.igisqlconnection
                    With m_std_command.Parameters
                        .Add(New SqlClient.SqlParameter("@M_SCH_MST_ID", SqlDbType.Int)).Value = SchId
                        ' Location_Mst_Id is shared by both slots and passes through
                        ' ModComm.FormatNumberDataForZero in every bank call.
                        .Add(New SqlClient.SqlParameter("@M_LOCATION_MST_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colBank.Location_Mst_Id)
                        .Add(New SqlClient.SqlParameter("@M_BANK_NAME", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Name)
                        .Add(New SqlClient.SqlParameter("@M_BANK_ADDRESS1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Add1)
                        .Add(New SqlClient.SqlParameter("@M_BANK_ADDRESS2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Add2)
                        .Add(New SqlClient.SqlParameter("@M_BANK_ADDRESS3", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Add3)
                        .Add(New SqlClient.SqlParameter("@M_BANK_PINCODE", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_ZipCode)
                        .Add(New SqlClient.SqlParameter("@M_BANK_CITY", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_City)
                        .Add(New SqlClient.SqlParameter("@M_ACCOUNT1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Account1)
                        .Add(New SqlClient.SqlParameter("@M_ACCOUNT2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Account2)
                        .Add(New SqlClient.SqlParameter("@M_SWIFT", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.swift1)
                        .Add(New SqlClient.SqlParameter("@M_IBAN", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.IBAN1)
                        .Add(New SqlClient.SqlParameter("@MESSAGE", SqlDbType.Int))
                    End With
                    m_std_command.Parameters("@MESSAGE").Direction = ParameterDirection.Output

                    m_std_command.ExecuteNonQuery()
                    ' A negative status disposes the command and returns -1 at once. Zero or
                    ' positive lets the loop continue to the next slot.
                    If CInt(m_std_command.Parameters("@MESSAGE").Value) < 0 Then
                        m_std_command.Dispose()
                        m_std_command = Nothing
                        Return -1
                    End If
                    m_std_command.Dispose()
                    m_std_command = Nothing
                Else
                    ' Update path for the first slot: the existing bank id identifies the row, and
                    ' the school id is sent alongside it.
                    m_std_command = New SqlClient.SqlCommand
                    m_std_command.CommandType = CommandType.StoredProcedure
                    m_std_command.CommandText = "COM_COMPANY_BANK_MST_UP_SP"
                    m_std_command.Transaction = SQLHelper.Transaction
                    m_std_command.Connection = SQLHelper.igisqlconnection
                    With m_std_command.Parameters
                        .Add(New SqlClient.SqlParameter("@M_SCH_BANK_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colBank.sch_Bank_Id)
                        .Add(New SqlClient.SqlParameter("@M_Sch_MST_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(SchId)
                        .Add(New SqlClient.SqlParameter("@M_LOCATION_MST_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colBank.Location_Mst_Id)
                        .Add(New SqlClient.SqlParameter("@M_BANK_NAME", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Name)
                        .Add(New SqlClient.SqlParameter("@M_BANK_ADDRESS1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Add1)
                        .Add(New SqlClient.SqlParameter("@M_BANK_ADDRESS2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Add2)
                        .Add(New SqlClient.SqlParameter("@M_BANK_ADDRESS3", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Add3)
                        .Add(New SqlClient.SqlParameter("@M_BANK_PINCODE", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_ZipCode)
                        .Add(New SqlClient.SqlParameter("@M_BANK_CITY", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_City)
                        .Add(New SqlClient.SqlParameter("@M_ACCOUNT1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Account1)
                        .Add(New SqlClient.SqlParameter("@M_ACCOUNT2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Account2)
                        .Add(New SqlClient.SqlParameter("@M_SWIFT", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.swift1)
                        .Add(New SqlClient.SqlParameter("@M_IBAN", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.IBAN1)
                        .Add(New SqlClient.SqlParameter("@MESSAGE", SqlDbType.Int))
                    End With
                    m_std_command.Parameters("@MESSAGE").Direction = ParameterDirection.Output
                    m_std_command.ExecuteNonQuery()
                    If CInt(m_std_command.Parameters("@MESSAGE").Value) < 0 Then
                        m_std_command.Dispose()
                        m_std_command = Nothing
                        Return -1
                    End If

                    m_std_command.Dispose()
                    m_std_command = Nothing
                End If
            Else

                ' Second pass: applies the same insert-or-update rule to sch_Bank2_Id, using the
                ' BANK2 procedures and the Bank2_, swift2 and IBAN2 fields.
                If colBank.sch_Bank2_Id = 0 Then
                    m_std_command = New SqlClient.SqlCommand
                    m_std_command.CommandType = CommandType.StoredProcedure
                    m_std_command.CommandText = "COM_COMPANY_BANK2_MST_INS_SP"
                    m_std_command.Transaction = SQLHelper.Transaction
                    m_std_command.Connection = SQLHelper.igisqlconnection
                    With m_std_command.Parameters
                        ' The insert call for the second slot also sends SchId, linking this bank
                        ' row to the school saved earlier in the same transaction.
                        .Add(New SqlClient.SqlParameter("@M_SCH_MST_ID", SqlDbType.Int)).Value = SchId
                        .Add(New SqlClient.SqlParameter("@M_LOCATION_MST_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colBank.Location_Mst_Id)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_NAME", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Name)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_ADDRESS1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Add1)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_ADDRESS2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Add2)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_ADDRESS3", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Add3)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_PINCODE", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_ZipCode)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_CITY", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_City)
                        .Add(New SqlClient.SqlParameter("@M_2ACCOUNT1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Account1)
                        .Add(New SqlClient.SqlParameter("@M_2ACCOUNT2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Account2)
                        .Add(New SqlClient.SqlParameter("@M_2SWIFT", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.swift2)
                        .Add(New SqlClient.SqlParameter("@M_2IBAN", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.IBAN2)
                        .Add(New SqlClient.SqlParameter("@MESSAGE", SqlDbType.Int))
                    End With
                    m_std_command.Parameters("@MESSAGE").Direction = ParameterDirection.Output
                    m_std_command.ExecuteNonQuery()
                    ' A negative status from the second slot still returns -1, even though the
                    ' first slot's write has already run in the transaction.
                    If CInt(m_std_command.Parameters("@MESSAGE").Value) < 0 Then
                        m_std_command.Dispose()
                        m_std_command = Nothing
                        Return -1
                    End If
                    m_std_command.Dispose()
                    m_std_command = Nothing
                Else
                    m_std_command = New SqlClient.SqlCommand
                    m_std_command.CommandType = CommandType.StoredProcedure
                    m_std_command.CommandText = "COM_COMPANY_BANK2_MST_UP_SP"
                    m_std_command.Transaction = SQLHelper.Transaction
                    m_std_command.Connection = SQLHelper.igisqlconnection
                    With m_std_command.Parameters
                        ' The second slot's id is sent under the same @M_SCH_BANK_ID name that the
                        ' first slot's update uses.
                        .Add(New SqlClient.SqlParameter("@M_SCH_BANK_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colBank.sch_Bank2_Id)
                        .Add(New SqlClient.SqlParameter("@M_SCH_MST_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(SchId)
                        .Add(New SqlClient.SqlParameter("@M_LOCATION_MST_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colBank.Location_Mst_Id)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_NAME", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Name)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_ADDRESS1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Add1)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_ADDRESS2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Add2)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_ADDRESS3", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Add3)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_PINCODE", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_ZipCode)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_CITY", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_City)
                        .Add(New SqlClient.SqlParameter("@M_2ACCOUNT1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Account1)
                        .Add(New SqlClient.SqlParameter("@M_2ACCOUNT2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Account2)
                        .Add(New SqlClient.SqlParameter("@M_2SWIFT", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.swift2)
                        .Add(New SqlClient.SqlParameter("@M_2IBAN", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.IBAN2)
                        .Add(New SqlClient.SqlParameter("@MESSAGE", SqlDbType.Int))
                    End With
                    m_std_command.Parameters("@MESSAGE").Direction = ParameterDirection.Output
                    m_std_command.ExecuteNonQuery()
                    If CInt(m_std_command.Parameters("@MESSAGE").Value) < 0 Then
                        m_std_command.Dispose()
                        m_std_command = Nothing
                        Return -1
                    End If

                    m_std_command.Dispose()
                    m_std_command = Nothing
                End If
            End If

        Next
        ' Reached only when both passes completed without a negative status.
        Return 1
    End Function
    ''' <summary>
    ''' Follows the same two-pass, per-slot insert-or-update logic as InsertBank, with the school id
    ''' named compId. Returns 1 when both slots succeed and -1 on the first negative status. A slot
    ''' whose id is still 0 is therefore inserted even when this method is chosen.
    ''' </summary>
    Public Function UpdateBank(ByVal colBank As Company_Bank, ByVal compId As Integer) As Integer
        Dim rows_affected As Integer
        ' Pass 0 writes the first slot and pass 1 the second; a -1 return during pass 0 skips pass
        ' 1.
        For rows_affected = 0 To 1
            If rows_affected = 0 Then
                ' Even on this path, a zero first-slot id leads to an insert keyed by compId.
                If colBank.sch_Bank_Id = 0 Then
                    m_std_command = New SqlClient.SqlCommand
                    m_std_command.CommandType = CommandType.StoredProcedure
                    m_std_command.CommandText = "COM_COMPANY_BANK_MST_INS_SP"
                    m_std_command.Transaction = SQLHelper.Transaction
                    m_std_command.Connection = SQLHelper.igisqlconnection
                    With m_std_command.Parameters
                        .Add(New SqlClient.SqlParameter("@M_SCH_MST_ID", SqlDbType.Int)).Value = compId
                        .Add(New SqlClient.SqlParameter("@M_LOCATION_MST_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colBank.Location_Mst_Id)
                        .Add(New SqlClient.SqlParameter("@M_BANK_NAME", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Name)
                        .Add(New SqlClient.SqlParameter("@M_BANK_ADDRESS1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Add1)
                        .Add(New SqlClient.SqlParameter("@M_BANK_ADDRESS2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Add2)
                        .Add(New SqlClient.SqlParameter("@M_BANK_ADDRESS3", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Add3)
                        .Add(New SqlClient.SqlParameter("@M_BANK_PINCODE", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_ZipCode)
                        .Add(New SqlClient.SqlParameter("@M_BANK_CITY", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_City)
                        .Add(New SqlClient.SqlParameter("@M_ACCOUNT1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Account1)
                        .Add(New SqlClient.SqlParameter("@M_ACCOUNT2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Account2)
                        .Add(New SqlClient.SqlParameter("@M_SWIFT", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.swift1)
                        .Add(New SqlClient.SqlParameter("@M_IBAN", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.IBAN1)
                        .Add(New SqlClient.SqlParameter("@MESSAGE", SqlDbType.Int))
                    End With
                    m_std_command.Parameters("@MESSAGE").Direction = ParameterDirection.Output
                    m_std_command.ExecuteNonQuery()
                    If CInt(m_std_command.Parameters("@MESSAGE").Value) < 0 Then
                        m_std_command.Dispose()
                        m_std_command = Nothing
                        Return -1
                    End If
                    m_std_command.Dispose()
                    m_std_command = Nothing
                Else
                    ' An existing first-slot row is updated by sch_Bank_Id within the caller's
                    ' transaction.
                    m_std_command = New SqlClient.SqlCommand
                    m_std_command.CommandType = CommandType.StoredProcedure
                    m_std_command.CommandText = "COM_COMPANY_BANK_MST_UP_SP"
                    m_std_command.Transaction = SQLHelper.Transaction
                    m_std_command.Connection = SQLHelper.igisqlconnection
                    With m_std_command.Parameters

                        .Add(New SqlClient.SqlParameter("@M_SCH_BANK_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colBank.sch_Bank_Id)
                        .Add(New SqlClient.SqlParameter("@M_SCH_MST_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(compId)
                        .Add(New SqlClient.SqlParameter("@M_LOCATION_MST_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colBank.Location_Mst_Id)
                        .Add(New SqlClient.SqlParameter("@M_BANK_NAME", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Name)
                        .Add(New SqlClient.SqlParameter("@M_BANK_ADDRESS1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Add1)
                        .Add(New SqlClient.SqlParameter("@M_BANK_ADDRESS2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Add2)
                        .Add(New SqlClient.SqlParameter("@M_BANK_ADDRESS3", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Add3)
                        .Add(New SqlClient.SqlParameter("@M_BANK_PINCODE", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_ZipCode)
                        .Add(New SqlClient.SqlParameter("@M_BANK_CITY", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_City)
                        .Add(New SqlClient.SqlParameter("@M_ACCOUNT1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Account1)
                        .Add(New SqlClient.SqlParameter("@M_ACCOUNT2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank_Account2)
                        .Add(New SqlClient.SqlParameter("@M_SWIFT", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.swift1)
                        .Add(New SqlClient.SqlParameter("@M_IBAN", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.IBAN1)
                        .Add(New SqlClient.SqlParameter("@MESSAGE", SqlDbType.Int))
                    End With
                    m_std_command.Parameters("@MESSAGE").Direction = ParameterDirection.Output
                    m_std_command.ExecuteNonQuery()
                    ' As in InsertBank, a negative status disposes the command and returns -1
                    ' before the second slot is touched.
                    If CInt(m_std_command.Parameters("@MESSAGE").Value) < 0 Then
                        m_std_command.Dispose()
                        m_std_command = Nothing
                        Return -1
                    End If

                    m_std_command.Dispose()
                    m_std_command = Nothing
                End If
            Else

                ' Second slot: insert when sch_Bank2_Id is 0, otherwise update by that id.
                If colBank.sch_Bank2_Id = 0 Then
                    m_std_command = New SqlClient.SqlCommand
                    m_std_command.CommandType = CommandType.StoredProcedure
                    m_std_command.CommandText = "COM_COMPANY_BANK2_MST_INS_SP"
                    m_std_command.Transaction = SQLHelper.Transaction
                    m_std_command.Connection = SQLHelper.igisqlconnection
                    With m_std_command.Parameters
                        .Add(New SqlClient.SqlParameter("@M_SCH_MST_ID", SqlDbType.Int)).Value = compId
                        .Add(New SqlClient.SqlParameter("@M_LOCATION_MST_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colBank.Location_Mst_Id)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_NAME", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Name)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_ADDRESS1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Add1)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_ADDRESS2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Add2)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_ADDRESS3", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Add3)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_PINCODE", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_ZipCode)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_CITY", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_City)
                        .Add(New SqlClient.SqlParameter("@M_2ACCOUNT1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Account1)
                        .Add(New SqlClient.SqlParameter("@M_2ACCOUNT2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Account2)
                        .Add(New SqlClient.SqlParameter("@M_2SWIFT", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.swift2)
                        .Add(New SqlClient.SqlParameter("@M_2IBAN", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.IBAN2)
                        .Add(New SqlClient.SqlParameter("@MESSAGE", SqlDbType.Int))
                    End With
                    m_std_command.Parameters("@MESSAGE").Direction = ParameterDirection.Output
                    m_std_command.ExecuteNonQuery()
                    If CInt(m_std_command.Parameters("@MESSAGE").Value) < 0 Then
                        m_std_command.Dispose()
                        m_std_command = Nothing
                        Return -1
                    End If

                    m_std_command.Dispose()
                    m_std_command = Nothing
                Else
                    ' Updates the existing second-slot row by sch_Bank2_Id, sending compId and the
                    ' shared location id with it.
                    m_std_command = New SqlClient.SqlCommand
                    m_std_command.CommandType = CommandType.StoredProcedure
                    m_std_command.CommandText = "COM_COMPANY_BANK2_MST_UP_SP"
                    m_std_command.Transaction = SQLHelper.Transaction
                    m_std_command.Connection = SQLHelper.igisqlconnection
                    With m_std_command.Parameters
                        .Add(New SqlClient.SqlParameter("@M_SCH_BANK_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colBank.sch_Bank2_Id)
                        .Add(New SqlClient.SqlParameter("@M_SCH_MST_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(compId)
                        .Add(New SqlClient.SqlParameter("@M_LOCATION_MST_ID", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colBank.Location_Mst_Id)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_NAME", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Name)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_ADDRESS1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Add1)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_ADDRESS2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Add2)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_ADDRESS3", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Add3)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_PINCODE", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_ZipCode)
                        .Add(New SqlClient.SqlParameter("@M_BANK2_CITY", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_City)
                        .Add(New SqlClient.SqlParameter("@M_2ACCOUNT1", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Account1)
                        .Add(New SqlClient.SqlParameter("@M_2ACCOUNT2", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.Bank2_Account2)
                        .Add(New SqlClient.SqlParameter("@M_2SWIFT", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.swift2)
                        .Add(New SqlClient.SqlParameter("@M_2IBAN", SqlDbType.NVarChar)).Value = ModComm.FormatCharData(colBank.IBAN2)
                        .Add(New SqlClient.SqlParameter("@MESSAGE", SqlDbType.Int))
                    End With
                    m_std_command.Parameters("@MESSAGE").Direction = ParameterDirection.Output
                    m_std_command.ExecuteNonQuery()
                    If CInt(m_std_command.Parameters("@MESSAGE").Value) < 0 Then
                        m_std_command.Dispose()
                        m_std_command = Nothing
                        Return -1
                    End If

                    m_std_command.Dispose()
                    m_std_command = Nothing
                End If
            End If

        Next
        ' Both slots were written without a negative status.
        Return 1
    End Function

    ''' <summary>
    ''' Fetches bank rows for a company id and location id through SQLHelper.ExecuteDataTable. Any
    ''' failure is rethrown rather than reported through the return value.
    ''' </summary>
    Public Function getBankList(ByVal compId As Integer, ByVal LocId As Integer) As DataTable
        Dim m_db_param(1) As IDbDataParameter
        Dim dtBank As DataTable
        Try
            ' compId is sent under @M_COMPANY_MST_ID, while the write procedures in this class
            ' receive the school id as @M_SCH_MST_ID.
            m_db_param(0) = New SqlClient.SqlParameter("@M_COMPANY_MST_ID", compId)
            m_db_param(1) = New SqlClient.SqlParameter("@M_LOCATION_MST_ID", LocId)
            ' The location id goes in as @M_LOCATION_MST_ID, the same name the bank write
            ' procedures use for Location_Mst_Id.
            dtBank = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure _
                                    , "COM_COMPANY_BANK_MST_GET_SP", m_db_param)
            Return dtBank
        Catch ex As Exception
            dtBank = Nothing
            Throw ex
        End Try
    End Function
End Class
