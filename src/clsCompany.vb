' Runs company master records through SQL Server stored procedures, together with each company's
' e-mail rows and its miscellaneous-number rows. Insert, Update, DeleteDetails and
' DeleteCompanyDetails each open a transaction through SQLHelper and call the single-table helpers
' in a fixed order, parent row before children on insert and children before parent on delete.
' Each helper builds a command bound to SQLHelper's current connection and transaction, runs it,
' and reads the integer @MESSAGE output parameter. Any result of zero or less, or any exception,
' rolls the whole transaction back. The read methods wrap SQLHelper calls, and most of them turn
' errors into Nothing.
Imports System.Data.SqlClient

Public Class clsCompany
    ''' <summary>
    ''' Holds only the command currently being run. Every writer creates it, executes it, disposes
    ''' it and sets it back to Nothing. The public wrappers' Catch blocks dispose whatever an
    ''' exception left behind. Because one field is reused, calls on one instance must not overlap.
    ''' </summary>
    Private mCommand As SqlCommand

    Public Structure Company
        Dim compId As Integer
        Dim Name As String
        Dim code As String
        Dim addr1 As String
        Dim addr2 As String
        Dim addr3 As String
        Dim pin As String
        Dim city As String
        Dim state As String
        Dim countryId As Integer
        Dim website As String
        Dim tel1 As String
        Dim tel2 As String
        Dim fax As String
        Dim mob As String
        Dim status As String
        Dim EnteredBy As String
        Dim EnteredOn As String
        Dim ModifiedBy As String
        Dim ModifiedOn As String
        Dim MachineName As String
        Dim LocationId As Integer
        Dim rmc As Integer

    End Structure

    ''' <summary>
    ''' One e-mail row of a company. UpdateEmails treats an Id of 0 as a new row to insert and any
    ''' other Id as an existing row to update. The insert paths overwrite compId with the master id
    ''' passed in.
    ''' </summary>
    Public Structure Email
        Dim Id As Integer
        Dim compId As Integer
        Dim email As String
        Dim emailAddr As String
        Dim EnteredBy As String
        Dim EnteredOn As String
        Dim ModifiedBy As String
        Dim ModifiedOn As String
        Dim MachineName As String
        Dim LocationId As Integer
        Dim rmc As Integer
    End Structure


#Region "Misc_type_insert and updation in data grid"
    ''' <summary>
    ''' One miscellaneous-number row. row_status picks the insert or update procedure. A
    ''' Company_Mst_Id stored here is ignored, because the caller's company id is sent instead. An
    ''' empty Issue_Date or Expiry_Date becomes a database null.
    ''' </summary>
    Public Structure Company_Misc_type
        Dim Company_MiscNo_Id As Integer
        Dim Company_Mst_Id As Integer
        Dim Location_Mst_Id As Integer
        Dim MiscNo_Type_Id As Integer
        Dim Misc_Number As String
        Dim Comments As String
        Dim Issue_Date As String
        Dim Expiry_Date As String
        Dim Record_Modified_Count As Integer
        Dim Entered_by As String
        Dim Modified_by As String
        Dim Machine_Name As String
        ''' <summary>
        ''' Compared case-sensitively against "INSERT" and "UPDATE" in insert_update_Comp_mics_type.
        ''' </summary>
        Dim row_status As String

    End Structure
#End Region

#Region "Methods"

    ''' <summary>
    ''' Inserts the master row, then its e-mails, then any misc rows, all in one transaction. On
    ''' success it returns the new company id. Otherwise it returns the failing step's result (zero
    ''' or less), or -1 on an exception. colEmail and Comp_mics must not be Nothing: calling .Count
    ''' on either throws, and the Catch turns that into a rollback and -1.
    ''' </summary>
    Public Function Insert(ByVal comp As Company, ByVal colEmail As Collection, ByVal Comp_mics As Collection) As Integer
        Dim ret As Integer = 0
        Dim id As Integer
        Dim mstTransaction As Integer

        Try
            ' Every helper below attaches SQLHelper.Transaction to its command, so this must run
            ' before any of them.
            SQLHelper.BeginTransaction()

            'inserting master
            id = InsertCompany(comp)
            ret = id
            ' The id from COM_COMPANY_MST_INS_SP doubles as the status: zero or a negative value
            ' means no row was created, and that value is returned unchanged.
            If id <= 0 Then
                SQLHelper.RollbackTransaction()
                Return id
            End If

            'inserting emails
            mstTransaction = InsertEmails(colEmail, id)
            ' InsertEmails returns 1 on success, including when the collection is empty, and -1 as
            ' soon as one row reports a negative @MESSAGE.
            If mstTransaction <= 0 Then
                SQLHelper.RollbackTransaction()
                Return mstTransaction
            End If

            'insert_update_Comp_mics_type
            If Comp_mics.Count > 0 Then

                ' ret equals id here, so each misc row is tied to the company just created. The
                ' return value is the last row's @MESSAGE, or -2 or -4 from the helper's failure
                ' paths.
                mstTransaction = insert_update_Comp_mics_type(Comp_mics, ret)
                If mstTransaction <= 0 Then
                    SQLHelper.RollbackTransaction()
                    Return mstTransaction
                End If

            End If

            ' The return value is assigned before the commit. If CommitTransaction throws, the
            ' Catch still exits with -1.
            Insert = id
            SQLHelper.CommitTransaction()

        Catch ex As Exception

            ' An exception can leave a half-built command in the shared field; it is released here
            ' before rolling back.
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
                mCommand = Nothing
            End If

            SQLHelper.RollbackTransaction()
            Return -1
        End Try


    End Function

    ''' <summary>
    ''' Updates the master row, then upserts the e-mails, then the misc rows, in one transaction,
    ''' keyed by comp.compId. It returns the last step's result, or the first result of zero or
    ''' less, or -1 on an exception.
    ''' </summary>
    Public Function Update(ByVal comp As Company, ByVal colEmail As Collection, ByVal Comp_mics As Collection) As Integer
        Dim result As Integer

        Try
            SQLHelper.BeginTransaction()

            'updating company master
            result = UpdateCompany(comp)
            If result <= 0 Then
                SQLHelper.RollbackTransaction()
                Return result
            End If

            'updating emails
            result = UpdateEmails(colEmail, comp.compId)
            ' UpdateEmails gives 1 or -1, so a successful update with no misc rows returns 1 even
            ' if UpdateCompany returned a larger value.
            If result <= 0 Then
                SQLHelper.RollbackTransaction()
                Return result
            End If

            'insert_update_Comp_mics_type

            If Comp_mics.Count > 0 Then

                ' Only rows tagged INSERT or UPDATE are in scope. Rows missing from the collection
                ' are not deleted here; removing e-mails goes through DeleteDetails.
                result = insert_update_Comp_mics_type(Comp_mics, comp.compId)

                If result <= 0 Then

                    SQLHelper.RollbackTransaction()

                    Return result

                End If

            End If

            SQLHelper.CommitTransaction()

            ' result holds the last step's value, e.g. 1 from UpdateEmails or the final misc row's
            ' @MESSAGE.
            Update = result
        Catch ex As Exception
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
                mCommand = Nothing
            End If

            SQLHelper.RollbackTransaction()
            Return -1
        End Try

    End Function

    Public Function DeleteDetails(ByVal ids As String) As Integer
        Try
            Dim result As Integer
            SQLHelper.BeginTransaction()
            'deleting emails
            result = DeleteEmails(ids, 0)
            If result <= 0 Then
                SQLHelper.RollbackTransaction()
                Return result
            End If
            SQLHelper.CommitTransaction()
            Return result
        Catch ex As Exception
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
                mCommand = Nothing
            End If
            SQLHelper.RollbackTransaction()
            Return -1

        End Try

    End Function

    Public Function DeleteCompanyDetails(ByVal mstId As Integer) As Integer
        Dim result As Integer
        Try
            SQLHelper.BeginTransaction()
            'deleting emails
            result = DeleteEmails("", mstId)

            If result <= 0 Then
                SQLHelper.RollbackTransaction()
                Return result
            End If

            'deleting Mics_type
            result = Delete_Mics_type(mstId)
            If result <= 0 Then
                SQLHelper.RollbackTransaction()
                Return result
            End If


            'deleting the company master
            result = DeleteCompany(mstId)
            If result <= 0 Then
                SQLHelper.RollbackTransaction()
                Return result
            End If

            SQLHelper.CommitTransaction()

            Return result

        Catch ex As Exception
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
                mCommand = Nothing
            End If
            SQLHelper.RollbackTransaction()
            Return -1

        End Try
    End Function

    Public Function InsertCompany(ByVal colCompany As Company) As Integer

        mCommand = New SqlCommand
        mCommand.CommandType = CommandType.StoredProcedure
        mCommand.CommandText = "COM_COMPANY_MST_INS_SP"
        ' Binding both the transaction and the connection from SQLHelper is what lets one rollback
        ' undo this row together with the e-mail and misc rows.
        mCommand.Transaction = SQLHelper.Transaction
        mCommand.Connection = SQLHelper.igisqlconnection

        With mCommand.Parameters
            .Add(New SqlParameter("@M_Company_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.Name)
            .Add(New SqlParameter("@M_Company_Code", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.code)
            .Add(New SqlParameter("@M_Address1", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.addr1)
            .Add(New SqlParameter("@M_Address2", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.addr2)
            .Add(New SqlParameter("@M_Address3", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.addr3)
            .Add(New SqlParameter("@M_Pincode", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.pin)
            .Add(New SqlParameter("@M_City", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.city)
            .Add(New SqlParameter("@M_State", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.state)
            .Add(New SqlParameter("@M_Country", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colCompany.countryId)
            .Add(New SqlParameter("@M_Phone1", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.tel1)
            .Add(New SqlParameter("@M_Phone2", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.tel2)
            .Add(New SqlParameter("@M_Fax", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.fax)
            .Add(New SqlParameter("@M_Mobile", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.mob)
            .Add(New SqlParameter("@M_Website", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.website)
            .Add(New SqlParameter("@M_Company_Status", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.status)
            .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colCompany.rmc)
            .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.EnteredBy)
            .Add(New SqlParameter("@M_Entered_on", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.EnteredOn)
            .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.ModifiedBy)
            .Add(New SqlParameter("@M_Modified_on", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.ModifiedOn)
            .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.MachineName)
            .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colCompany.LocationId)
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With


        mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output
        mCommand.ExecuteNonQuery()
        ' CInt throws if the procedure leaves @MESSAGE as DBNull. The exception surfaces in
        ' Insert, which returns -1.
        InsertCompany = CInt(mCommand.Parameters("@MESSAGE").Value)

        mCommand.Dispose()
        mCommand = Nothing

    End Function

    Public Function InsertEmails(ByVal colEmail As Collection, ByVal compId As Integer) As Integer
        Dim objValue As Object
        Dim objEmail As Email
        Dim i As Integer

        For i = 1 To colEmail.Count
            objValue = colEmail.Item(i)
            objEmail = DirectCast(objValue, Email)
            ' DirectCast unboxes a copy of the structure, so setting compId here changes only this
            ' local copy, not the collection item.
            objEmail.compId = compId

            mCommand = New SqlCommand
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.CommandText = "COM_COMPANY_EMAIL_MST_INS_SP"
            mCommand.Transaction = SQLHelper.Transaction
            mCommand.Connection = SQLHelper.igisqlconnection

            With mCommand.Parameters
                .Add(New SqlParameter("@M_Company_Mst_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(objEmail.compId)
                .Add(New SqlParameter("@M_Email_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.email)
                .Add(New SqlParameter("@M_Email_Address", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.emailAddr)
                .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(objEmail.rmc)
                .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.EnteredBy)
                .Add(New SqlParameter("@M_Entered_on", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.EnteredOn)
                .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.ModifiedBy)
                .Add(New SqlParameter("@M_Modified_on", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.ModifiedOn)
                .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.MachineName)
                .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(objEmail.LocationId)
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
            End With

            mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output
            mCommand.ExecuteNonQuery()

            ' Only negative values count as failure. A @MESSAGE of 0 or any positive value lets
            ' the loop continue.
            If CInt(mCommand.Parameters("@MESSAGE").Value) < 0 Then
                mCommand.Dispose()
                mCommand = Nothing
                Return -1
            End If

            mCommand.Dispose()
            mCommand = Nothing
        Next

        Return 1

    End Function

    Public Function UpdateCompany(ByVal colCompany As Company) As Integer
        mCommand = New SqlCommand
        mCommand.CommandType = CommandType.StoredProcedure
        mCommand.CommandText = "COM_COMPANY_MST_UP_SP"
        mCommand.Transaction = SQLHelper.Transaction
        mCommand.Connection = SQLHelper.igisqlconnection

        With mCommand.Parameters
            .Add(New SqlParameter("@M_Company_Mst_Id", SqlDbType.Int)).Value = ModComm.FormatCharData(colCompany.compId)
            .Add(New SqlParameter("@M_Company_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.Name)
            .Add(New SqlParameter("@M_Company_Code", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.code)
            .Add(New SqlParameter("@M_Address1", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.addr1)
            .Add(New SqlParameter("@M_Address2", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.addr2)
            .Add(New SqlParameter("@M_Address3", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.addr3)
            .Add(New SqlParameter("@M_Pincode", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.pin)
            .Add(New SqlParameter("@M_City", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.city)
            .Add(New SqlParameter("@M_State", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.state)
            .Add(New SqlParameter("@M_Country", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colCompany.countryId)
            .Add(New SqlParameter("@M_Phone1", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.tel1)
            .Add(New SqlParameter("@M_Phone2", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.tel2)
            .Add(New SqlParameter("@M_Fax", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.fax)
            .Add(New SqlParameter("@M_Mobile", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.mob)
            .Add(New SqlParameter("@M_Website", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.website)
            .Add(New SqlParameter("@M_Company_Status", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.status)
            .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colCompany.rmc)
            .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.ModifiedBy)
            .Add(New SqlParameter("@M_Modified_on", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.ModifiedOn)
            .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colCompany.MachineName)
            .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(colCompany.LocationId)
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With

        mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output
        mCommand.ExecuteNonQuery()
        ' Like InsertCompany, a DBNull @MESSAGE makes CInt throw, and Update turns that into -1.
        UpdateCompany = CInt(mCommand.Parameters("@MESSAGE").Value)

        mCommand.Dispose()
        mCommand = Nothing
    End Function

    Public Function UpdateEmails(ByVal colEmail As Collection, ByVal compId As Integer) As Integer
        Dim objValue As Object
        Dim objEmail As Email
        Dim i As Integer

        For i = 1 To colEmail.Count
            objValue = colEmail.Item(i)
            objEmail = DirectCast(objValue, Email)

            ' Example: items with Id 12 and Id 0 produce one COM_COMPANY_EMAIL_MST_UP_SP call for
            ' row 12, then one COM_COMPANY_EMAIL_MST_INS_SP call.
            If objEmail.Id <> 0 Then
                mCommand = New SqlCommand
                mCommand.CommandType = CommandType.StoredProcedure
                mCommand.CommandText = "COM_COMPANY_EMAIL_MST_UP_SP"
                mCommand.Transaction = SQLHelper.Transaction
                mCommand.Connection = SQLHelper.igisqlconnection

                With mCommand.Parameters
                    .Add(New SqlParameter("@M_Company_Email_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(objEmail.Id)
                    ' The update branch sends the compId already stored in the item; only the
                    ' insert branch below replaces it with the compId argument.
                    .Add(New SqlParameter("@M_Company_Mst_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(objEmail.compId)
                    .Add(New SqlParameter("@M_Email_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.email)
                    .Add(New SqlParameter("@M_Email_Address", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.emailAddr)
                    .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(objEmail.rmc)
                    .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.ModifiedBy)
                    .Add(New SqlParameter("@M_Modified_on", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.ModifiedOn)
                    .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.MachineName)
                    .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(objEmail.LocationId)
                    .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
                End With

                mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output
                mCommand.ExecuteNonQuery()

                If CInt(mCommand.Parameters("@MESSAGE").Value) < 0 Then
                    mCommand.Dispose()
                    mCommand = Nothing
                    Return -1
                End If

                mCommand.Dispose()
                mCommand = Nothing
            Else
                objEmail = DirectCast(colEmail.Item(i), Email)
                ' New rows always take the company id passed in, whatever the item carried.
                objEmail.compId = compId

                mCommand = New SqlCommand
                mCommand.CommandType = CommandType.StoredProcedure
                mCommand.CommandText = "COM_COMPANY_EMAIL_MST_INS_SP"
                mCommand.Transaction = SQLHelper.Transaction
                mCommand.Connection = SQLHelper.igisqlconnection

                With mCommand.Parameters
                    .Add(New SqlParameter("@M_Company_Mst_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(objEmail.compId)
                    .Add(New SqlParameter("@M_Email_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.email)
                    .Add(New SqlParameter("@M_Email_Address", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.emailAddr)
                    .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(objEmail.rmc)
                    .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.EnteredBy)
                    .Add(New SqlParameter("@M_Entered_on", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.EnteredOn)
                    .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.ModifiedBy)
                    .Add(New SqlParameter("@M_Modified_on", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.ModifiedOn)
                    .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmail.MachineName)
                    .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = ModComm.FormatNumberDataForZero(objEmail.LocationId)
                    .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
                End With

                mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output
                mCommand.ExecuteNonQuery()

                If CInt(mCommand.Parameters("@MESSAGE").Value) < 0 Then
                    mCommand.Dispose()
                    mCommand = Nothing
                    Return -1
                End If

                mCommand.Dispose()
                mCommand = Nothing
            End If


        Next

        Return 1

    End Function

#Region "insert_update_Comp_mics_type"
    ''' <summary>
    ''' update and insert collecion wise company_misc_type
    ''' </summary>
    Public Function insert_update_Comp_mics_type(ByVal Company_mics As Collection, ByVal Comp_id As Integer) As Integer
        ' Holds the @MESSAGE of the most recent row, so the method returns the last row's value.
        ' Earlier rows' values are not checked.
        Dim result As Integer
        Dim ObjCompany_mics As Company_Misc_type
        Try
            Dim i As Integer = 0
            Dim ObjValue As Object
            Dim Comp_mics As Company_Misc_type
            For i = 1 To Company_mics.Count
                ObjValue = Company_mics(i)
                ' A Nothing entry is replaced by ObjCompany_mics, which is never assigned, so the
                ' structure's default field values are used.
                If ObjValue Is Nothing Then
                    ObjValue = ObjCompany_mics
                End If
                Comp_mics = DirectCast(ObjValue, Company_Misc_type)
                mCommand = New SqlCommand
                mCommand.Connection = SQLHelper.igisqlconnection
                mCommand.Transaction = SQLHelper.Transaction
                ' The procedure is chosen from row_status before the shared parameter helper fills
                ' the command, because both procedures take the same parameter list.
                If Comp_mics.row_status = "INSERT" Then
                    mCommand.CommandText = "COM_COMPANY_MISC_NO_DETL_MST_INS_SP"
                ElseIf Comp_mics.row_status = "UPDATE" Then
                    mCommand.CommandText = "COM_COMPANY_MISC_NO_DETL_MST_UP_SP"
                End If
                mCommand.CommandType = CommandType.StoredProcedure
                ' The helper returns 1 or throws. A throw skips to the Catch below, which returns
                ' -4 after the helper has already rolled back.
                If Update_Comp_Mics_type_pararmeter(Comp_mics, Comp_id, mCommand) = 1 Then
                    mCommand.ExecuteNonQuery()
                    result = CInt(mCommand.Parameters("@MESSAGE").Value)
                    mCommand.Dispose()
                    mCommand = Nothing
                Else
                    Return -2
                End If
            Next
        Catch ex As Exception
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
                mCommand = Nothing
            End If
            ' Callers see -4 for an exception and -2 for a helper result other than 1; both are at
            ' most zero, so both trigger a rollback.
            Return -4
        End Try
        Return result
    End Function
#End Region

#Region "common paramatars update"
    ''' <summary>
    ''' Creted for update perameters
    ''' </summary>
    Public Function Update_Comp_Mics_type_pararmeter(ByVal Comp_mics As Company_Misc_type, ByVal Comp_id As Integer, ByRef mCommand As SqlCommand) As Integer
        ' Fills mCommand with the parameter set shared by the misc-number insert and update
        ' procedures and marks @MESSAGE as output. It returns 1 on success. On any error it rolls
        ' back the shared transaction and rethrows. mCommand is passed ByRef, so inside this
        ' method it hides the class field of the same name.
        Try
            With mCommand.Parameters
                .Add(New SqlParameter("@M_Company_MiscNo_Id", SqlDbType.Int)).Value = Comp_mics.Company_MiscNo_Id
                ' The company id comes from the argument rather than from
                ' Comp_mics.Company_Mst_Id, so on insert the rows attach to the master id Insert
                ' just created.
                .Add(New SqlParameter("@M_Company_Mst_Id", SqlDbType.Int)).Value = Comp_id
                .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = Comp_mics.Location_Mst_Id
                .Add(New SqlParameter("@M_MiscNo_Type_Id", SqlDbType.Int)).Value = Comp_mics.MiscNo_Type_Id
                .Add(New SqlParameter("@M_Misc_Number", SqlDbType.VarChar)).Value = Comp_mics.Misc_Number
                .Add(New SqlParameter("@M_Comments", SqlDbType.VarChar)).Value = Comp_mics.Comments
                ' An empty date string is sent as SqlDateTime.Null. Any other value is converted
                ' by ModComm.Getdate1, so a string it cannot parse throws into the Catch below.
                If Comp_mics.Issue_Date = "" Then
                    .Add(New SqlParameter("@M_Issue_Date", SqlDbType.DateTime)).Value = Data.SqlTypes.SqlDateTime.Null
                Else
                    .Add(New SqlParameter("@M_Issue_Date", SqlDbType.DateTime)).Value = ModComm.Getdate1(Comp_mics.Issue_Date)
                End If

                If Comp_mics.Expiry_Date = "" Then
                    .Add(New SqlParameter("@M_Expiry_Date", SqlDbType.DateTime)).Value = Data.SqlTypes.SqlDateTime.Null
                Else
                    .Add(New SqlParameter("@M_Expiry_Date", SqlDbType.DateTime)).Value = ModComm.Getdate1(Comp_mics.Expiry_Date)
                End If

                .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = Comp_mics.Record_Modified_Count
                .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = Comp_mics.Entered_by
                .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = Comp_mics.Modified_by
                .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = Comp_mics.Machine_Name
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
            End With
            ' The caller reads this value after ExecuteNonQuery; without the Output direction it
            ' would not be returned.
            mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output
            Return 1
        Catch ex As Exception
            ' Rolling back here means the caller's own rollback runs on a transaction that has
            ' already been rolled back.
            SQLHelper.RollbackTransaction()
            Throw ex
        End Try
    End Function
#End Region

    Public Function DeleteEmails(ByVal Ids As String, ByVal mstId As Integer) As Integer
        mCommand = New SqlCommand
        mCommand.CommandType = CommandType.StoredProcedure
        mCommand.CommandText = "COM_COMPANY_EMAIL_MST_DEL_SP"
        mCommand.Transaction = SQLHelper.Transaction
        mCommand.Connection = SQLHelper.igisqlconnection

        With mCommand.Parameters
            ' Ids must not be Nothing, because .ToString is called on it before formatting.
            .Add(New SqlParameter("@IDS", SqlDbType.VarChar)).Value = ModComm.FormatCharData(Ids.ToString)
            .Add(New SqlParameter("@COMPANY_MST_ID", SqlDbType.Int)).Value = mstId
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With

        mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output
        mCommand.ExecuteNonQuery()
        DeleteEmails = CInt(mCommand.Parameters("@MESSAGE").Value)

        mCommand.Dispose()
        mCommand = Nothing

    End Function

    Public Function Delete_Mics_type(ByVal ids As String) As Integer
        mCommand = New SqlCommand
        mCommand.CommandType = CommandType.StoredProcedure
        mCommand.CommandText = "COM_COMPANY_MICS_NO_DEL_SP"
        mCommand.Transaction = SQLHelper.Transaction
        mCommand.Connection = SQLHelper.igisqlconnection

        With mCommand.Parameters
            ' The string is bound to an Int parameter, so it must hold a whole number.
            ' DeleteCompanyDetails passes an Integer, which VB converts implicitly.
            .Add(New SqlParameter("@COMPANY_MST_ID", SqlDbType.Int)).Value = ids
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With

        mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output
        mCommand.ExecuteNonQuery()
        Delete_Mics_type = CInt(mCommand.Parameters("@MESSAGE").Value)

        mCommand.Dispose()
        mCommand = Nothing
    End Function

    Public Function DeleteCompany(ByVal mstId As Integer) As Integer
        mCommand = New SqlCommand
        mCommand.CommandType = CommandType.StoredProcedure
        mCommand.CommandText = "COM_COMPANY_MST_DEL_SP"
        mCommand.Transaction = SQLHelper.Transaction
        mCommand.Connection = SQLHelper.igisqlconnection

        With mCommand.Parameters
            .Add(New SqlParameter("@COMPANY_MST_ID", SqlDbType.Int)).Value = mstId
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
        End With

        mCommand.Parameters("@MESSAGE").Direction = ParameterDirection.Output
        mCommand.ExecuteNonQuery()
        DeleteCompany = CInt(mCommand.Parameters("@MESSAGE").Value)

        mCommand.Dispose()
        mCommand = Nothing

    End Function

    ''' <summary>
    ''' Returns an open reader over the country list, or Nothing if SQLHelper throws. Callers must
    ''' check for Nothing and close the reader when done.
    ''' </summary>
    Public Shared Function getCountry() As SqlDataReader
        Try
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_COUNTRY_MST_GET_SP")
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as getCountry, for the city list: Nothing on any error, and the caller closes
    ''' the reader.
    ''' </summary>
    Public Shared Function getCity() As SqlDataReader
        Try
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_CITY_MST_GET_SP")
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function getCompanySearch(ByVal code As String, ByVal name As String, ByVal city As String, ByVal country As String, ByRef query As String) As DataTable
        Dim objParam(4) As IDbDataParameter
        Dim dtCompanySearch As DataTable

        Try
            objParam(0) = New SqlClient.SqlParameter("@CODE", code)
            objParam(1) = New SqlClient.SqlParameter("@NAME", name)
            objParam(2) = New SqlClient.SqlParameter("@CITY", city)
            objParam(3) = New SqlClient.SqlParameter("@COUNTRY", country)
            objParam(4) = New SqlClient.SqlParameter("@Sqlquery", query)
            ' Only @Sqlquery is an output; the four filters are input parameters typed from their
            ' string values.
            objParam(4).Direction = ParameterDirection.Output

            dtCompanySearch = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_COMPANY_MST_SEARCH_SP", objParam)

            ' This is read after ExecuteDataTable returns, so it depends on SQLHelper having run
            ' the command with this same parameter object. If the procedure returns DBNull, the
            ' implicit conversion to String throws and the method returns Nothing.
            query = objParam(4).Value
            Return dtCompanySearch
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader over one company's master row, or Nothing on error. The caller owns the
    ''' reader and must close it.
    ''' </summary>
    Public Function getCompany(ByVal compId As Integer) As SqlDataReader
        Dim objParam(0) As IDbDataParameter
        Try
            objParam(0) = New SqlClient.SqlParameter("@COMPANY_ID", compId)
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_COMPANY_MST_GET_SP", objParam)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the company's e-mail rows as a DataTable, or Nothing on error. This is the data
    ''' UpdateEmails later sends back by Id.
    ''' </summary>
    Public Function getEmailList(ByVal compId As Integer) As DataTable
        Dim objParam(0) As IDbDataParameter
        Try
            objParam(0) = New SqlClient.SqlParameter("@COMPANY_ID", compId)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_COMPANY_EMAIL_MST_GET_SP", objParam)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Asks COM_COMPANY_MST_CHECK_CODE about a code and name pair and returns the first cell of the
    ''' first row, narrowed to Short. Any exception returns 0, including an empty result or a value
    ''' too large for Short.
    ''' </summary>
    Public Shared Function checkCompanyCode(ByVal code As String, ByVal cname As String) As Short
        Dim objParam(1) As IDbDataParameter
        Dim dtCheck As DataTable
        Try
            objParam(0) = New SqlClient.SqlParameter("@CODE", code)
            objParam(1) = New SqlClient.SqlParameter("@CNAME", cname)
            dtCheck = New DataTable
            dtCheck = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_COMPANY_MST_CHECK_CODE", objParam)
            ' Rows(0) throws when the procedure returns no rows, so "no rows" and "check returned
            ' 0" give the same result to the caller.
            Return CInt(dtCheck.Rows(0).Item(0))
        Catch ex As Exception
            Return 0
        End Try
    End Function

#Region "Misc type"
#Region "Getting misc no type under company screen id=1"
    Public Function Get_Mics_type(ByVal id As Integer) As DataTable
        Dim spParamList(1) As IDbDataParameter
        spParamList(0) = New SqlParameter("@loc_id", id)
        spParamList(1) = New SqlParameter("@SCREEN_ID", ModComm.ScreenId.Company)
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_MICS_TYPE_MST_GET_SCREEN_SP", spParamList)
    End Function
    ''' <summary>
    ''' Identical to Get_Mics_type except that the location screen id is sent, so the same procedure
    ''' returns that screen's types.
    ''' </summary>
    Public Function Get_Mics_type_Loc(ByVal id As Integer) As DataTable
        Dim spParamList(1) As IDbDataParameter
        spParamList(0) = New SqlParameter("@loc_id", id)
        spParamList(1) = New SqlParameter("@SCREEN_ID", ModComm.ScreenId.Location)
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_MICS_TYPE_MST_GET_SCREEN_SP", spParamList)
    End Function
#End Region

#Region "Getting Employee Mics Type by company  mst Id"
    ''' <summary>
    ''' Returns the misc-number rows saved for one company. Unlike the other getters, errors are
    ''' rethrown to the caller instead of becoming Nothing.
    ''' </summary>
    Public Function Get_Emp_Mics_Type(ByVal compId As Integer) As DataTable
        Try
            Dim spParamList(0) As IDbDataParameter
            spParamList(0) = New SqlParameter("@M_Company_Mst_Id", compId)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_COMPANY_MICS_TYPE_GET_SP", spParamList)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#End Region

#End Region

End Class
