' Reads and writes master records through stored procedures on the shared SQLHelper connection:
' countries, cities, locations with their emails and misc numbers, configuration, lookups,
' customers, programs, reports, and standard and special tariffs. Most read methods build a
' parameter array, pass it to SQLHelper and turn any exception into Nothing, so callers must check
' for Nothing. Each save path has a public entry point that begins a SQLHelper transaction and
' calls private helpers in a fixed order: deletions, then the master row, then the child or detail
' rows. Each helper builds a new command in the shared mCommand field, attaches it to SQLHelper's
' connection and transaction, and reads an integer @MESSAGE output. The master row's @MESSAGE is
' then used as the id for its children, and a failing result makes the entry point roll back.
Imports System.Data.SqlClient
Imports System.Data.DataTable

Public Class clsMaster
#Region " Clsmaster "
    ''' <summary>
    ''' Holds the command of whichever write is running. Each write method puts a new SqlCommand
    ''' here and, on success, disposes it and sets it back to Nothing. Calls on one instance must
    ''' therefore not overlap, or one call would replace another's command.
    ''' </summary>
    Private mCommand As SqlCommand

    ''' <summary>
    ''' Returns an open reader over the country list, or Nothing if the call throws, so callers must
    ''' test for Nothing before reading. The reader stays open until the caller closes it.
    ''' </summary>
    Public Function getCountry() As SqlDataReader
        Try
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_COUNTRY_MST_GET_SP")
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as getCountry, but for currencies: an open reader, or Nothing on
    ''' any exception.
    ''' </summary>
    Public Function getCurrency() As SqlDataReader
        Try
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "STP_FETCH_CURRENCY")
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the city list as a forward-only reader. get_City below runs the same procedure but
    ''' returns a DataTable.
    ''' </summary>
    Public Function getCity() As SqlDataReader
        Try
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_CITY_MST_GET_SP")
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the same procedure as getCity but fills a DataTable, so no reader is left open. Returns
    ''' Nothing on any exception.
    ''' </summary>
    Public Function get_City() As DataTable
        Try
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_CITY_MST_GET_SP")
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Shared Function getCityFilter(Optional ByVal city As String = "") As DataTable
        Dim Params(0) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@CITY_NAME", city)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_CITY_MST_FILTER_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Shared Function getCountryFilter(Optional ByVal country As String = "") As DataTable
        Dim Params(0) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@COUNTRY_NAME", country)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_COUNTRY_MST_FILTER_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Has no Try block, unlike getMiscType, so a database error reaches the caller as an exception
    ''' instead of Nothing. The screen id ModComm.ScreenId.Location is sent alongside the location
    ''' id.
    ''' </summary>
    Function Get_Mics_type(ByVal id As Integer) As DataTable
        Dim Params(1) As IDbDataParameter

        Params(0) = New SqlParameter("@loc_id", id)
        Params(1) = New SqlParameter("@SCREEN_ID", ModComm.ScreenId.Location)

        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_MICS_TYPE_MST_GET_SCREEN_SP", Params)
    End Function


    ''' <summary>
    ''' Fetches the misc number types for one location. Any exception yields Nothing.
    ''' </summary>
    Function getMiscType(ByVal location_id As Integer) As DataTable
        Dim Params(0) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@M_Location_Mst_Id", location_id)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "STP_FETCH_SCREEN_MISC_TYPE", Params)

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

''' <summary>
''' Saves a location and its children in one transaction, in this order: optional email deletion,
''' the location row, its emails, then its misc types. fnManageLocation must run before the child
''' inserts because the location id it returns is handed to both. If any step returns zero or less,
''' the transaction is rolled back and that value is returned. Otherwise the location id is returned
''' after commit.
''' </summary>
Public Function ManageLocation(ByVal delemailid As String, ByVal Loc As strLocation, ByVal colEmail As Collection, ByVal colMiscType As Collection) As Integer
        Dim iRetValue As Integer
        Dim icolEmailResult As Integer = 0
        Dim iLocationResult As Integer = 0
        Dim iRetValue1 As Integer = 0
        Dim iRetValue2 As Integer = 0
      

        Try
            SQLHelper.BeginTransaction()

            ' Only Nothing skips deletion. An empty string still reaches DeleteEmail and the
            ' delete procedure.
            If delemailid IsNot Nothing Then
                iRetValue = Me.DeleteEmail(delemailid)
                If iRetValue <= 0 Then
                    SQLHelper.RollbackTransaction()
                    Return iRetValue
                End If
            End If

            ' The @MESSAGE from the location procedure doubles as the location id, for example 37
            ' for the saved row, and it must be positive for the save to continue.
            iLocationResult = Me.fnManageLocation(Loc)
            If iLocationResult <= 0 Then
                SQLHelper.RollbackTransaction()
                Return iLocationResult
            End If

            ' InsertEmails returns 1 for an empty collection, so a location with no emails still
            ' commits.
            icolEmailResult = Me.InsertEmails(colEmail, iLocationResult)
            If icolEmailResult <= 0 Then
                SQLHelper.RollbackTransaction()
                Return icolEmailResult
            End If

            ' The same rule applies as for emails: an empty misc type collection counts as
            ' success.
            iRetValue2 = Me.InsertMiscTypes(colMiscType, iLocationResult)
            If iRetValue2 <= 0 Then
                SQLHelper.RollbackTransaction()
                Return iRetValue2
            End If

            SQLHelper.CommitTransaction()
            Return iLocationResult
        Catch ex As Exception
            ' Undoes whatever the helpers already ran, then passes the exception on to the caller.
            SQLHelper.RollbackTransaction()
            Throw ex
        End Try
    End Function


#Region "Locationtable "

    Function fnManageLocation(ByVal colLocation As strLocation) As Integer

        Try

            mCommand = New SqlCommand
            mCommand.CommandType = CommandType.StoredProcedure

            mCommand.CommandText = "COM_LOCATION_MST_MANAGE_SP"

            ' ADO.NET refuses to run a command on a connection with a pending local transaction
            ' unless the command carries that transaction. The same assignment appears in every
            ' write method below.
            mCommand.Transaction = SQLHelper.Transaction

            mCommand.Connection = SQLHelper.igisqlconnection


            With mCommand.Parameters


                ' A single procedure handles both insert and update, so the id is passed as given.
                ' There is no insert/update branch here, unlike InsertMiscTypes.
                .Add(New SqlParameter("@Location_Mst_Id", SqlDbType.Int)).Value = colLocation.Location_Mst_Id
                ' String fields go through ModComm.FormatCharData before being sent, while Country
                ' and the counts are sent as integers.
                .Add(New SqlParameter("@Location_Name", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colLocation.Location_Name)
                .Add(New SqlParameter("@Location_Code", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colLocation.Location_Code)
                .Add(New SqlParameter("@Prefix", SqlDbType.Char)).Value = ModComm.FormatCharData(colLocation.Prefix)
                .Add(New SqlParameter("@SPECIAL_COMMENTS", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colLocation.SPECIAL_COMMENTS)
                .Add(New SqlParameter("@Address1", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colLocation.Address1)
                .Add(New SqlParameter("@Address2", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colLocation.Address2)
                .Add(New SqlParameter("@Address3", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colLocation.Address3)
                .Add(New SqlParameter("@City", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colLocation.City)
                .Add(New SqlParameter("@State", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colLocation.State)
                .Add(New SqlParameter("@Country", SqlDbType.Int)).Value = colLocation.Country
                .Add(New SqlParameter("@Pincode", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colLocation.Pincode)
                .Add(New SqlParameter("@Phone1", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colLocation.Phone1)
                .Add(New SqlParameter("@Phone2", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colLocation.Phone2)
                .Add(New SqlParameter("@Fax", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colLocation.Fax)
                .Add(New SqlParameter("@Mobile", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colLocation.Mobile)
                ' Sent unchanged, whereas the tariff saves add 1 to their counts before sending.
                .Add(New SqlParameter("@Record_Modified_Count", SqlDbType.Int)).Value = colLocation.Record_Modified_Count
                .Add(New SqlParameter("@ENTERED_BY", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colLocation.Entered_by)
                .Add(New SqlParameter("@MACHINE_NAME", SqlDbType.VarChar)).Value = ModComm.FormatCharData(colLocation.Machine_Name)
                ' @MESSAGE is added without a value. It is made an output parameter below and read
                ' after execution.
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With

            With mCommand
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With

            mCommand.ExecuteNonQuery()
            ' Convert.ToInt16 narrows the output, so a value above 32767 throws and the catch
            ' returns -1.
            fnManageLocation = Convert.ToInt16(mCommand.Parameters("@MESSAGE").Value)


            mCommand.Dispose()
            mCommand = Nothing
        Catch ex As Exception
            Return -1
        End Try

    End Function
#End Region


#Region " Follow Ups"
    ''' <summary>
    ''' Has no Try block, so errors propagate to the caller. LocId is sent as 0 when omitted. The
    ''' returned reader stays open until the caller closes it.
    ''' </summary>
    Public Function get_Config_Rec(Optional ByVal LocId As Integer = 0) As SqlDataReader
        Dim Params(0) As IDbDataParameter
        Params(0) = New SqlParameter("@M_Location_Mst_Id ", LocId)
        Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "CTL_CONFIG_MST_GET_SP", Params)

    End Function

    ''' <summary>
    ''' A configuration row as handled by update_Configuration. That method sends only
    ''' Config_Mst_Id, Location_Mst_Id, Config_Value, Record_Modified_Count plus one, Modified_by
    ''' and Machine_Name.
    ''' </summary>
    Public Structure ConfigRec
        Dim Config_Mst_Id As Integer
        Dim Location_Mst_Id As Integer
        Dim Config_Name As String
        Dim Config_Description As String
        Dim Config_Type As String
        Dim Config_Prefix As String
        Dim Config_Value As String
        Dim Signature_Picture As String
        Dim Record_Modified_Count As Integer
        Dim Entered_by As String
        Dim Entered_on As String
        Dim Modified_by As String
        Dim Modified_on As String
        Dim Machine_Name As String
    End Structure


#End Region

#Region "Location Email "

    ''' <summary>
    ''' One email of a location, held in the Collection given to InsertEmails. There, Location_Id is
    ''' overwritten with the saved location id, and Modified_by is never sent.
    ''' </summary>
    Public Structure strEmailDetails


        ''' <summary>
        ''' Passed straight to the manage procedure; no branch in this class depends on it.
        ''' </summary>
        Dim Email_Id As Integer
        Dim Location_Id As Integer
        Dim EMail_Name As String
        Dim EMail_Address As String

        Dim Record_Modified_Count As Integer
        Dim Entered_by As String
        Dim Modified_by As String
        Dim Machine_Name As String

    End Structure
#End Region

#Region "Location "

    ''' <summary>
    ''' A location row for fnManageLocation, which sends every field here except Unit, Sub_Unit,
    ''' Symbol and Modified_by.
    ''' </summary>
    Public Structure strLocation

        Dim Location_Mst_Id As Integer
        Dim Location_Name As String
        Dim Location_Code As String
        Dim Prefix As String
        Dim Unit As String
        Dim Sub_Unit As String
        Dim Symbol As String
        Dim SPECIAL_COMMENTS As String
        Dim Address1 As String
        Dim Address2 As String
        Dim Address3 As String
        Dim City As String
        Dim State As String
        ''' <summary>
        ''' An integer key, not a name, sent as SqlDbType.Int.
        ''' </summary>
        Dim Country As Integer
        Dim Pincode As String
        Dim Phone1 As String
        Dim Phone2 As String
        Dim Fax As String
        Dim Mobile As String

        Dim Record_Modified_Count As Integer
        Dim Entered_by As String
        Dim Modified_by As String
        Dim Machine_Name As String

    End Structure
#End Region

#Region "Location Misctype no "

    ''' <summary>
    ''' One misc number of a location, for InsertMiscTypes. location_MiscNo_Id chooses the
    ''' procedure: 0 inserts and anything else updates that row. Location_Mst_Id is overwritten with
    ''' the saved location id, and loc_id, Modified_by and row_status are never sent.
    ''' </summary>
    Public Structure strMISCNoType


      
        Dim location_MiscNo_Id As Integer

        Dim Location_Mst_Id As Integer
        Dim loc_id As Integer
        Dim MiscNo_Type_Id As Integer
        Dim Misc_Number As String
        Dim Comments As String
        ''' <summary>
        ''' Dates are held as strings and sent as VarChar through FormatCharData, so their format is
        ''' whatever the caller supplied.
        ''' </summary>
        Dim Issue_Date As String
        Dim Expiry_Date As String

        Dim Record_Modified_Count As Integer
        Dim Entered_by As String
        Dim Modified_by As String
        Dim Machine_Name As String
        Dim row_status As String

    End Structure
#End Region

#Region "Insert email "
    Public Function InsertEmails(ByVal colEmail As Collection, ByVal LocationId As Integer) As Integer
        Dim robjEmailDetails As New strEmailDetails()
        Dim objEmailDetails As strEmailDetails
        Try

            For i As Integer = 1 To colEmail.Count()
                ' CType unboxes a copy of the structure, so setting Location_Id changes only this
                ' copy, not the item in the collection. An item of any other type throws here, and
                ' the method returns -1.
                objEmailDetails = CType(colEmail.Item(i), strEmailDetails)
                objEmailDetails.Location_Id = LocationId

                mCommand = New SqlCommand()
                mCommand.CommandType = CommandType.StoredProcedure

                mCommand.CommandText = "COM_LOCATION_EMAIL_MST_MANAGE_SP"

                mCommand.Transaction = SQLHelper.Transaction

                mCommand.Connection = SQLHelper.igisqlconnection

                With mCommand.Parameters
                    ' Email_Id is sent as given; no branch in this method depends on it.
                    .Add(New SqlParameter("@M_LOCATION_EMAIL_ID", SqlDbType.Int)).Value = objEmailDetails.Email_Id
                    .Add(New SqlParameter("@M_LOCATION_ID", SqlDbType.Int)).Value = objEmailDetails.Location_Id
                    .Add(New SqlParameter("@M_EMAIL_NAME", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmailDetails.EMail_Name)
                    .Add(New SqlParameter("@M_EMAIL_ADDRESS", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmailDetails.EMail_Address)
                    .Add(New SqlParameter("@M_RECORD_MODIFIED_COUNT", SqlDbType.Int)).Value = objEmailDetails.Record_Modified_Count
                    .Add(New SqlParameter("@M_ENTERED_BY", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmailDetails.Entered_by)
                    .Add(New SqlParameter("@M_MACHINE_NAME", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objEmailDetails.Machine_Name)
                    .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))


                End With

                With mCommand
                    .Parameters("@MESSAGE").Direction = ParameterDirection.Output
                End With


                'Execute the command.
                mCommand.ExecuteNonQuery()

                ' Zero counts as success; only a negative value stops the loop. For example,
                ' messages 5, 0 and -2 for three emails return -1 after the third call.
                If CType(mCommand.Parameters("@MESSAGE").Value, Integer) < 0 Then
                    mCommand.Dispose()
                    mCommand = Nothing

                    Return -1
                End If
                mCommand.Dispose()
                mCommand = Nothing

            Next
            Return 1
        Catch ex As Exception
            Return -1
        End Try
    End Function
#End Region

#Region "Misctypetable insert "
    Public Function InsertMiscTypes(ByVal colMiscType As Collection, ByVal LocationId As Integer) As Integer
        Dim robjMiscType As New strMISCNoType()
        Dim objMiscType As strMISCNoType
        Dim iRetValue As Integer

        Try
            For i As Integer = 1 To colMiscType.Count()
                objMiscType = CType(colMiscType.Item(i), strMISCNoType)
                objMiscType.Location_Mst_Id = LocationId


                mCommand = New SqlCommand()
                mCommand.CommandType = CommandType.StoredProcedure

                ' An id of 0 calls the insert procedure without @M_Location_MiscNo_Id. Any other
                ' id calls the update procedure and sends that id as its first parameter.
                If objMiscType.location_MiscNo_Id = 0 Then

                    mCommand.CommandText = "COM_LOC_MISC_NO_DETL_MST_INS_SP"
                Else
                    mCommand.CommandText = "COM_LOC_MISC_NO_DETL_MST_UP_SP"
                End If

                mCommand.Transaction = SQLHelper.Transaction

                mCommand.Connection = SQLHelper.igisqlconnection

                With mCommand.Parameters
                    If objMiscType.location_MiscNo_Id <> 0 Then
                        .Add(New SqlParameter("@M_Location_MiscNo_Id", SqlDbType.Int)).Value = objMiscType.location_MiscNo_Id
                    End If

                    .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = objMiscType.Location_Mst_Id
                    .Add(New SqlParameter("@M_MiscNo_Type_Id", SqlDbType.Int)).Value = objMiscType.MiscNo_Type_Id
                    ' Number, comments, entered-by and machine name are sent as they are, while
                    ' the two dates go through FormatCharData.
                    .Add(New SqlParameter("@M_Number", SqlDbType.VarChar)).Value = objMiscType.Misc_Number
                    .Add(New SqlParameter("@M_Comments", SqlDbType.VarChar)).Value = objMiscType.Comments
                    .Add(New SqlParameter("@M_Issue_Date", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objMiscType.Issue_Date)
                    .Add(New SqlParameter("@M_Expiry_Date", SqlDbType.VarChar)).Value = ModComm.FormatCharData(objMiscType.Expiry_Date)
                    .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = objMiscType.Record_Modified_Count
                    .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = objMiscType.Entered_by
                    .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = objMiscType.Machine_Name
                    .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))


                End With

                With mCommand
                    .Parameters("@MESSAGE").Direction = ParameterDirection.Output
                End With


                'Execute the command.
                iRetValue = mCommand.ExecuteNonQuery()

                ' As in InsertEmails, the row count from ExecuteNonQuery plays no part; only a
                ' negative @MESSAGE counts as failure.
                If CType(mCommand.Parameters("@MESSAGE").Value, Integer) < 0 Then
                    mCommand.Dispose()
                    mCommand = Nothing

                    iRetValue = -1
                    Return iRetValue
                End If
                mCommand.Dispose()
                mCommand = Nothing

            Next
            Return 1
        Catch ex As Exception
            Return -1
        End Try
    End Function
#End Region

#Region "REPORT HEADER"

#Region " Function to Check & Find the Location"


    ''' <summary>
    ''' Reads one location's details as an open reader, or Nothing on any exception.
    ''' </summary>
    Function fnGetLocationdetails(ByVal Location_id As Integer) As SqlDataReader
        Dim Params(0) As IDbDataParameter


        Try
            Params(0) = New SqlParameter("@Location_Id", Location_id)
            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "STP_GET_LOCATION", Params)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
#End Region

#Region " Function to Check & Find the email "


    ''' <summary>
    ''' Returns the emails stored for a location as a DataSet, or Nothing on any exception.
    ''' </summary>
    Function fnGetEmail(ByVal Location_Id As Integer) As DataSet
        Dim Params(0) As IDbDataParameter


        Try
            Params(0) = New SqlParameter("@Location_Mst_Id", Location_Id)
            Return SQLHelper.ExecuteDataSet(CommandType.StoredProcedure, "STP_GET_LOCATION_EMAIL", Params)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

#End Region

#Region " Function to Check & Find the Misc type "


    ''' <summary>
    ''' Returns the misc numbers stored for a location as a DataSet, or Nothing on any exception.
    ''' </summary>
    Function fnMiscType(ByVal Location_Id As Integer) As DataSet
        Dim Params(0) As IDbDataParameter


        Try
            Params(0) = New SqlParameter("@Location_Mst_Id", Location_Id)
            Return SQLHelper.ExecuteDataSet(CommandType.StoredProcedure, "STP_GET_LOCATION_MISC_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

#End Region


    ''' <summary>
    ''' Wraps DeleteEmails and rolls back the current SQLHelper transaction itself when the result
    ''' is zero or less, or when an exception occurs. It returns that result, or -1 on exception. It
    ''' runs inside the transaction that ManageLocation begins.
    ''' </summary>
    Public Function DeleteEmail(ByVal ids As String) As Integer
        Dim iRetValue As Integer

        Try

            iRetValue = Me.DeleteEmails(ids)
            If iRetValue <= 0 Then
                SQLHelper.RollbackTransaction()
                Return iRetValue
            End If
            Return iRetValue

        Catch ex As Exception
            ' DeleteEmails has no Try block of its own, so the command it left in mCommand is
            ' disposed here.
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
                mCommand = Nothing
            End If
            SQLHelper.RollbackTransaction()
            Return -1
        End Try

    End Function


    Public Function DeleteEmails(ByVal Ids As String) As Integer

        mCommand = New SqlCommand
        mCommand.CommandType = CommandType.StoredProcedure

        mCommand.CommandText = "COM_LOCATION_EMAIL_MST_DEL_SP"

        mCommand.Transaction = SQLHelper.Transaction

        mCommand.Connection = SQLHelper.igisqlconnection

        With mCommand.Parameters
            'Set values to delete
            .Add(New SqlParameter("@IDS", SqlDbType.VarChar)).Value = FormatCharData(Ids.ToString)
            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

        End With

        With mCommand
            .Parameters("@MESSAGE").Direction = ParameterDirection.Output
        End With


        mCommand.ExecuteNonQuery()

        ' CType throws on a null @MESSAGE, and DeleteEmail then turns the exception into -1.
        DeleteEmails = CType(mCommand.Parameters("@MESSAGE").Value, Integer)
        mCommand.Dispose()
        mCommand = Nothing

    End Function


#End Region


    ''' <summary>
    ''' Looks up programs filtered by code and name. Both default to empty strings, which are still
    ''' sent. Returns Nothing on any exception.
    ''' </summary>
    Public Shared Function getProgramFilter(Optional ByVal code As String = "", Optional ByVal name As String = "") As DataTable

        Dim Params(1) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@CODE", code)
            Params(1) = New SqlParameter("@NAME", name)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_PROGRAM_MST_FILTER_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Takes the same two parameters as getProgramFilter but queries the customer program
    ''' procedure.
    ''' </summary>
    Public Shared Function getCustProgramFilter(Optional ByVal code As String = "", Optional ByVal name As String = "") As DataTable
        Dim Params(1) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@CODE", code)
            Params(1) = New SqlParameter("@NAME", name)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_CUST_PROGRAM_MST_FILTER_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks up customers by code and name, returning Nothing on any exception.
    ''' </summary>
    Public Shared Function getCustomerFilter(Optional ByVal code As String = "", Optional ByVal name As String = "") As DataTable

        Dim Params(1) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@CODE", code)
            Params(1) = New SqlParameter("@NAME", name)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_CUSTOMER_MST_FILTER_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function getBillNo(Optional ByVal billno As String = "") As DataTable

        Dim Params(0) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@BILL_NO", billno)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_INVOICE_BILL_NO_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks up students by name and company, returning Nothing on any exception.
    ''' </summary>
    Public Shared Function getStudentFilter(Optional ByVal name As String = "", Optional ByVal comp As String = "") As DataTable

        Dim Params(1) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@NAME", name)
            Params(1) = New SqlParameter("@Company", comp)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_STUDENT_MST_FILTER_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Looks up customers by name and mobile through the discount procedure, whereas
    ''' getCustomerFilter filters by code and name.
    ''' </summary>
    Public Shared Function getCustomerFilter1(Optional ByVal name As String = "", Optional ByVal mobile As String = "") As DataTable

        Dim Params(1) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@Name", name)
            Params(1) = New SqlParameter("@Mobile", mobile)

            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_CUSTOMER_DISCOUNT_FILTER_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function getLookUpFilter(ByVal intLookupId As String) As DataTable

        Dim Params(0) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@Lookup_Name_Code", intLookupId)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_LOOKUP_VALUES_FILTER_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sends both the lookup name code and the lookup id. With the defaults, an empty string and 0
    ''' are sent. Returns Nothing on any exception.
    ''' </summary>
    Public Shared Function getLookUp(Optional ByVal strLookupName As String = "", Optional ByVal intLookupId As Integer = 0) As DataTable

        Dim Params(1) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@Lookup_Name_Code", strLookupName)
            Params(1) = New SqlParameter("@Lookup_ID", intLookupId)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_LOOKUP_VALUES_GET_FOR_ALL_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns job link rows for one lookup id, or Nothing on any exception.
    ''' </summary>
    Public Shared Function getJobLinkFilter(ByVal intLookupId As Integer) As DataTable

        Dim Params(0) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@lookup_Id", intLookupId)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_JOB_LINK_MST_FILTER_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function getDiamondFilter(ByVal intnamecode As String) As DataTable

        Dim Params(0) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@Lookup_Name_Code", intnamecode)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_DIAMOND_PICTURE_MST_FILTER_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the full job link list with no filter, or Nothing on any exception.
    ''' </summary>
    Public Shared Function getJobLink() As DataTable
        Try
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_JOB_LINK_MST_GET_SP")
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns customer discount rows for one lookup name code, or Nothing on any exception.
    ''' </summary>
    Public Shared Function getDiscountFilter(ByVal Lookup_Name_Code As String) As DataTable
        Dim Params(0) As IDbDataParameter

        Try
            Params(0) = New SqlParameter("@Lookup_Name_Code", Lookup_Name_Code)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_CUSTOMER_DISCOUNT_MST_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function



#Region "Teriff"

#Region "Get Lookup Value "
    ''' <summary>
    ''' Takes the first table of the returned DataSet. If there is none, Tables(0) throws and the
    ''' catch returns Nothing. fnFillCommentsType, fnFillTariffGood, fnFillTariffJob and
    ''' fnFillTariffUnit call the same procedure with the same parameters.
    ''' </summary>
    Friend Function fnFillDiscountType(ByVal intLookupId As Integer, ByVal intLocationId As Integer) As DataTable
        ' Create the parameters for this procedure
        Dim Params(1) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@lookupId", intLookupId)
            Params(1) = New SqlParameter("@locationid", intLocationId)
            Return SQLHelper.ExecuteDataSet(CommandType.StoredProcedure, "COM_LOOKUP__VALUES_MST_GET_SP", Params).Tables(0)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same procedure and parameters as fnFillDiscountType but fills a DataTable directly,
    ''' so no DataSet indexing is involved.
    ''' </summary>
    Friend Function fnGetLookup_Data(ByVal intLookupId As Integer, ByVal intLocationId As Integer) As DataTable

        ' Create the parameters for this procedure
        Dim Params(1) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@lookupId", intLookupId)
            Params(1) = New SqlParameter("@locationid", intLocationId)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_LOOKUP__VALUES_MST_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Dim Params(-1) creates a zero-length array, so the procedure runs with no parameters.
    ''' </summary>
    Friend Function fnFillExportFormat() As DataTable
        ' Create the parameters for this procedure
        Dim Params(-1) As IDbDataParameter
        Try

            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "CTL_EXPORT_FORMAT_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Has the same body as fnFillDiscountType: it returns the first table of the DataSet, or
    ''' Nothing on any exception.
    ''' </summary>
    Friend Function fnFillCommentsType(ByVal intLookupId As Integer, ByVal intLocationId As Integer) As DataTable

        ' Create the parameters for this procedure
        Dim Params(1) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@lookupId", intLookupId)
            Params(1) = New SqlParameter("@locationid", intLocationId)
            Return SQLHelper.ExecuteDataSet(CommandType.StoredProcedure, "COM_LOOKUP__VALUES_MST_GET_SP", Params).Tables(0)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Has the same body as fnFillDiscountType.
    ''' </summary>
    Friend Function fnFillTariffGood(ByVal intLookupId As Integer, ByVal intLocationId As Integer) As DataTable

        ' Create the parameters for this procedure
        Dim Params(1) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@lookupId", intLookupId)
            Params(1) = New SqlParameter("@locationid", intLocationId)
            Return SQLHelper.ExecuteDataSet(CommandType.StoredProcedure, "COM_LOOKUP__VALUES_MST_GET_SP", Params).Tables(0)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Has the same body as fnFillDiscountType.
    ''' </summary>
    Friend Function fnFillTariffJob(ByVal intLookupId As Integer, ByVal intLocationId As Integer) As DataTable

        ' Create the parameters for this procedure
        Dim Params(1) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@lookupId", intLookupId)
            Params(1) = New SqlParameter("@locationid", intLocationId)
            Return SQLHelper.ExecuteDataSet(CommandType.StoredProcedure, "COM_LOOKUP__VALUES_MST_GET_SP", Params).Tables(0)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Has the same body as fnFillDiscountType.
    ''' </summary>
    Friend Function fnFillTariffUnit(ByVal intLookupId As Integer, ByVal intLocationId As Integer) As DataTable

        ' Create the parameters for this procedure
        Dim Params(1) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@lookupId", intLookupId)
            Params(1) = New SqlParameter("@locationid", intLocationId)
            Return SQLHelper.ExecuteDataSet(CommandType.StoredProcedure, "COM_LOOKUP__VALUES_MST_GET_SP", Params).Tables(0)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region "Save Teriff "

    ''' <summary>
    ''' Saves a standard tariff in one transaction: optional detail deletions, then the master row,
    ''' then every detail row, each detail pointing at the master id. Returns that master id, or a
    ''' non-positive result on failure. Errors are rolled back and rethrown.
    ''' </summary>
    Friend Function fnSaveTeriff(ByRef dtTeriff As DataTable, Optional ByVal strDeleteIds As String = "") As Integer

        Dim intRetTariff As Integer = 0
        Dim intResultDeleteScreenTariff As Integer = 0
        Dim intResultTariff_M As Integer = 0

        Dim intResultTariffDtls As Integer = 0


        Try
            SQLHelper.BeginTransaction()
            ' An empty string skips deletion entirely.
            If strDeleteIds <> "" Then
                intResultDeleteScreenTariff = Me.fnDeleteTariff(strDeleteIds)
                ' Deletion fails only on a negative result, while the master and detail steps
                ' below also fail on 0.
                If intResultDeleteScreenTariff < 0 Then
                    SQLHelper.RollbackTransaction()
                    Return intResultDeleteScreenTariff
                End If
            End If

            ' The master save must run before the details: its @MESSAGE is the tariff id that
            ' every detail row is written against.
            intResultTariff_M = Me.fnSaveTariff_M(dtTeriff)
            If intResultTariff_M <= 0 Then
                SQLHelper.RollbackTransaction()
                Return intResultTariff_M
            End If

            ' fnSaveTariffDtls returns only 1 or -1, so this check fails only on -1. Exceptions
            ' from either helper reach the catch.
            intResultTariffDtls = Me.fnSaveTariffDtls(dtTeriff, intResultTariff_M)
            If intResultTariffDtls <= 0 Then
                SQLHelper.RollbackTransaction()
                Return intResultTariffDtls
            End If

            SQLHelper.CommitTransaction()
            Return intResultTariff_M
        Catch ex As Exception
            SQLHelper.RollbackTransaction()
            Throw ex
        End Try
    End Function
    Private Function fnSaveTariff_M(ByRef dtTeriff As DataTable) As Integer
        Dim iRetValue As Integer
        Dim intRetVal As Integer = 0
        Dim drprimary As DataRow
        Dim filteredArr() As DataRow
        drprimary = dtTeriff.Rows(0)
        ' The first row with a non-zero Tarrif_Id supplies the master id. For example, ids 0, 12,
        ' 12 give 12 and the update procedure, while all zeros mean an insert.
        filteredArr = dtTeriff.Select("Tarrif_Id <> 0")
        If filteredArr.Length > 0 Then
            intRetVal = Convert.ToInt32(filteredArr(0)("Tarrif_Id").ToString())
        End If
        mCommand = New SqlCommand()
        mCommand.CommandType = CommandType.StoredProcedure

        If intRetVal = 0 Then


            mCommand.CommandText = "SYTANIX_TARRIF_MST_INS_SP"
        Else
            mCommand.CommandText = "SYTANIX_TARRIF_MST_UP_SP"
        End If
        mCommand.Transaction = SQLHelper.Transaction
        mCommand.Connection = SQLHelper.igisqlconnection
        With mCommand.Parameters

            If intRetVal <> "0" Then
                .Add(New SqlParameter("@M_Tarrif_Id", SqlDbType.Int)).Value = intRetVal
            End If

            ' The name is trimmed before sending. The numeric columns are parsed from their text,
            ' so a blank or DBNull cell throws a FormatException.
            .Add(New SqlParameter("@M_Tarrif_Name", SqlDbType.Char)).Value = drprimary("Tarrif_Name").ToString().Trim()
            .Add(New SqlParameter("@M_Goods_Type", SqlDbType.Int)).Value = Convert.ToInt16(drprimary("Goods_Type").ToString())
            .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = Convert.ToInt16(drprimary("Location_Mst_Id").ToString())

            ' Sends the stored count plus one; for example, a Record_Modified_Count_M of 3 sends
            ' 4.
            .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = Convert.ToInt16((drprimary("Record_Modified_Count_M").ToString())) + 1
            .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = drprimary("Entered_by").ToString()
            .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = drprimary("Machine_Name").ToString()

            .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

        End With

        With mCommand
            .Parameters("@MESSAGE").Direction = ParameterDirection.Output
        End With

        iRetValue = mCommand.ExecuteNonQuery()

        ' Both branches return the @MESSAGE value. fnSaveTeriff rolls back when it is 0 or
        ' negative.
        intRetVal = CType(mCommand.Parameters("@MESSAGE").Value, Integer)
        If CType(mCommand.Parameters("@MESSAGE").Value, Integer) < 0 Then
            mCommand.Dispose()
            mCommand = Nothing
            Return intRetVal
        Else
            mCommand.Dispose()
            mCommand = Nothing

            Return intRetVal
        End If


    End Function

    Private Function fnDeleteTariff(Optional ByRef strDeleteIds As String = "") As Integer
        Dim iRetValue As Integer
        If strDeleteIds <> "" Then
            mCommand = New SqlCommand
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.CommandText = "SYTANIX_TARRIF_DETL_TRAN_DEL_SP"
            mCommand.Transaction = SQLHelper.Transaction
            mCommand.Connection = SQLHelper.igisqlconnection

            With mCommand.Parameters
                'Set values to delete

                .Add(New SqlParameter("@M_Tarrif_Detl_Ids", SqlDbType.VarChar)).Value = strDeleteIds
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With

            With mCommand
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With


            iRetValue = mCommand.ExecuteNonQuery()
            iRetValue = CType(mCommand.Parameters("@MESSAGE").Value, Integer)
            If CType(mCommand.Parameters("@MESSAGE").Value, Integer) < 0 Then
                mCommand.Dispose()
                mCommand = Nothing
                Return iRetValue
            Else
                mCommand.Dispose()
                mCommand = Nothing

                Return iRetValue
            End If

        End If

    End Function
    Private Function fnSaveTariffDtls(ByVal dtTeriff As DataTable, ByVal intRetVal As Integer) As Integer
        Dim iRetValue As Integer

        For Each drTeriff As DataRow In dtTeriff.Rows
            mCommand = New SqlCommand()
            mCommand.CommandType = CommandType.StoredProcedure


            ' Compared as text, so the cell must hold exactly "0" for an insert. A blank or DBNull
            ' cell takes the update branch and then fails to parse at Convert.ToInt32.
            If drTeriff("Tarrif_Sp_Detl_Id").ToString() = "0" Then


                mCommand.CommandText = "SYTANIX_TARRIF_DETL_TRAN_INS_SP"
            Else
                mCommand.CommandText = "SYTANIX_TARRIF_DETL_TRAN_UP_SP"
            End If


            mCommand.Transaction = SQLHelper.Transaction
            mCommand.Connection = SQLHelper.igisqlconnection
            With mCommand.Parameters
                If drTeriff("Tarrif_Sp_Detl_Id").ToString() <> "0" Then
                    .Add(New SqlParameter("@M_Tarrif_Detl_Id", SqlDbType.Int)).Value = Convert.ToInt32(drTeriff("Tarrif_Sp_Detl_Id").ToString())
                End If
                .Add(New SqlParameter("@M_Tarrif_Id", SqlDbType.Int)).Value = intRetVal
                ' Min, max and fee are parsed as Decimal from the cell text, using the current
                ' culture's number format.
                .Add(New SqlParameter("@M_Tarrif_Min", SqlDbType.Decimal)).Value = Convert.ToDecimal(drTeriff("Tarrif_Sp_Min").ToString())
                .Add(New SqlParameter("@M_Tarrif_Max", SqlDbType.Decimal)).Value = Convert.ToDecimal(drTeriff("Tarrif_Sp_Max").ToString())
                ' The Int16 conversions throw OverflowException for values above 32767, and the
                ' exception reaches fnSaveTeriff's catch.
                .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = Convert.ToInt16(drTeriff("Location_Mst_Id").ToString())
                .Add(New SqlParameter("@M_Tarrif_Stone", SqlDbType.Int)).Value = Convert.ToInt16(drTeriff("Tarrif_Sp_Stone").ToString())
                .Add(New SqlParameter("@M_Tarrif_Job_Id", SqlDbType.Int)).Value = Convert.ToInt16(drTeriff("Tarrif_Sp_Job_Id").ToString())
                .Add(New SqlParameter("@M_Tarrif_Fee", SqlDbType.Decimal)).Value = Convert.ToDecimal(drTeriff("Tarrif_Sp_Fee").ToString())
                .Add(New SqlParameter("@M_Tarrif_Unit_Id", SqlDbType.Int)).Value = Convert.ToInt16(drTeriff("Tarrif_Sp_Unit_Id").ToString())
                .Add(New SqlParameter("@M_Currency_Id", SqlDbType.Int)).Value = Convert.ToInt16(drTeriff("Currency_Id").ToString())
                ' Always sends the stored count plus one, even for new rows; for example, 0
                ' becomes 1. The special tariff details instead send 1 for new rows.
                .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = Convert.ToInt16(drTeriff("Record_Modified_Count_D").ToString()) + 1
                .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = drTeriff("Entered_by").ToString()
                .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = drTeriff("Machine_Name").ToString()
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With

            With mCommand
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With


            iRetValue = mCommand.ExecuteNonQuery()


            If CType(mCommand.Parameters("@MESSAGE").Value, Integer) < 0 Then
                mCommand.Dispose()
                mCommand = Nothing

                Return -1
            End If
            mCommand.Dispose()
            mCommand = Nothing

        Next

        Return 1
    End Function

    Public Function update_Configuration(ByVal colConfig As Collection) As Integer
        Dim objConfig, robjConfig As New ConfigRec
        Dim iRetValue1 As Integer
        Try

            iRetValue1 = 0

            For iCount As Integer = 1 To colConfig.Count

                objConfig = CType(colConfig.Item(iCount), ConfigRec)
                mCommand = New SqlCommand
                ' Joins whatever SQLHelper.Transaction currently holds; this method begins no
                ' transaction and commits none.
                mCommand.Transaction = SQLHelper.Transaction
                SQLHelper.OpenConnection()
                mCommand.Connection = SQLHelper.igisqlconnection
                mCommand.CommandText = "CTL_CONFIG_MST_UPD_SP"
                mCommand.CommandType = CommandType.StoredProcedure
                With mCommand.Parameters
                    .Add(New SqlParameter("@M_Config_Mst_Id", SqlDbType.Int)).Value = objConfig.Config_Mst_Id
                    .Add(New SqlParameter("@M_Location_Mst_Id ", SqlDbType.Int)).Value = objConfig.Location_Mst_Id
                    .Add(New SqlParameter("@M_Config_Value", SqlDbType.VarChar)).Value = objConfig.Config_Value
                    ' Sends the caller's count plus one; for example, 2 becomes 3.
                    .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = objConfig.Record_Modified_Count + 1
                    .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = objConfig.Modified_by
                    .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = objConfig.Machine_Name
                    .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

                End With
                With mCommand
                    .Parameters("@MESSAGE").Direction = ParameterDirection.Output
                End With
                ' Opens the connection directly if OpenConnection left it closed, because
                ' ExecuteNonQuery needs an open connection.
                If SQLHelper.igisqlconnection.State = ConnectionState.Closed Then
                    SQLHelper.igisqlconnection.Open()
                End If
                iRetValue1 = mCommand.ExecuteNonQuery()

            Next
            ' The shared connection is closed here whether or not it was open before this call.
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                SQLHelper.igisqlconnection.Close()
            End If
            Return iRetValue1

        Catch ex As Exception
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                SQLHelper.igisqlconnection.Close()
            End If
            Return -4
        End Try

    End Function

    ''' <summary>
    ''' Filters misc number types by type text and location, returning Nothing on any exception.
    ''' </summary>
    Public Shared Function getMics_type(Optional ByVal code As String = "", Optional ByVal loc_id As Integer = 0) As DataTable
        Try
            Dim Params(1) As IDbDataParameter
            Params(0) = New SqlParameter("@Mics_Number_type", code)
            Params(1) = New SqlParameter("@location_id", loc_id)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_MICS_TYPE_GET_FILTER_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' The lookup id 14 is fixed; only the location and shape name vary. getDiamond_Shapes_I sends
    ''' the same three parameters to a different procedure.
    ''' </summary>
    Public Shared Function getDiamond_Shapes(Optional ByVal criteria1 As String = "", Optional ByVal LocationID As Integer = 0) As DataTable

        Dim Params(2) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@LOOKUP_ID", 14)
            Params(1) = New SqlParameter("@LOCATION_MST_ID", LocationID)
            Params(2) = New SqlParameter("@SHAPENAME", criteria1)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_LOOKUP_MST_DIA_SHP_T", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sends the same fixed lookup id, location and shape name as getDiamond_Shapes, returning
    ''' Nothing on any exception.
    ''' </summary>
    Public Shared Function getDiamond_Shapes_I(Optional ByVal criteria1 As String = "", Optional ByVal LocationID As Integer = 0) As DataTable

        Dim Params(2) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@LOOKUP_ID", 14)
            Params(1) = New SqlParameter("@LOCATION_MST_ID", LocationID)
            Params(2) = New SqlParameter("@SHAPENAME", criteria1)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_LOOKUP_MST_DIAM_SHP_T", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
   

    ''' <summary>
    ''' Searches tariffs by goods type, code and location. fnGetTariff_T sends the same parameters
    ''' to another procedure.
    ''' </summary>
    Friend Function fnGetTariff(ByVal Goods_Type As Integer, ByVal Teriff_code As String, ByVal LocationID As Integer) As DataTable

        Try
            Dim Params(2) As IDbDataParameter
            Params(0) = New SqlParameter("@Goods_Type", Goods_Type)
            Params(1) = New SqlParameter("@Teriff_code", Teriff_code)
            Params(2) = New SqlParameter("@location_id", LocationID)

            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_TARRIF_MST_GET_I_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Takes the same three parameters as fnGetTariff and returns Nothing on any exception.
    ''' </summary>
    Friend Function fnGetTariff_T(ByVal Goods_Type As Integer, ByVal Teriff_code As String, ByVal LocationID As Integer) As DataTable

        Try
            Dim Params(2) As IDbDataParameter
            Params(0) = New SqlParameter("@Goods_Type", Goods_Type)
            Params(1) = New SqlParameter("@Teriff_code", Teriff_code)
            Params(2) = New SqlParameter("@location_id", LocationID)

            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_TARRIF_MST_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Declared without an As clause, so it returns Object: a DataTable, or Nothing on any
    ''' exception. The next four functions have the same shape.
    ''' </summary>
    Friend Function fnFillProgram(ByVal CostomerId As Integer, ByVal locationid As Integer)

        Try
            Dim Params(1) As IDbDataParameter
            Params(0) = New SqlParameter("@CUSTOMER_MST_ID", CostomerId)
            Params(1) = New SqlParameter("@LOCATION_MST_ID", locationid)

            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_CUST_PROGRAM_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns customer details for one customer and location, or Nothing on any exception.
    ''' </summary>
    Friend Function fnFillCustDtl(ByVal CostomerId As Integer, ByVal locationid As Integer)

        Try
            Dim Params(1) As IDbDataParameter
            Params(0) = New SqlParameter("@CUSTOMER_MST_ID", CostomerId)
            Params(1) = New SqlParameter("@LOCATION_MST_ID", locationid)

            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_CUST_DTL_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Adds goods type to the customer and location filter of fnFillCustDtl, using a different
    ''' procedure.
    ''' </summary>
    Friend Function fnFillCustDtl_I(ByVal CostomerId As Integer, ByVal locationid As Integer, ByVal Goods_Type As Integer)

        Try
            Dim Params(2) As IDbDataParameter
            Params(0) = New SqlParameter("@CUSTOMER_MST_ID", CostomerId)
            Params(1) = New SqlParameter("@GOODS_TYPE", Goods_Type)
            Params(2) = New SqlParameter("@LOCATION_MST_ID", locationid)

            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_CUST_DTLS_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns programs for one goods type, or Nothing on any exception.
    ''' </summary>
    Friend Function fnFillPrograms(ByVal GoodsType As Integer)

        Try
            Dim Params(0) As IDbDataParameter
            Params(0) = New SqlParameter("@GOODS_TYPE", GoodsType)


            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_PROGRAMS_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the tariff code for a customer, goods type and location, or Nothing on any
    ''' exception.
    ''' </summary>
    Friend Function fnGetTariffCode(ByVal CustomerId As Integer, ByVal GoodsType As Integer, ByVal locationid As Integer)

        Try
            Dim Params(2) As IDbDataParameter
            Params(0) = New SqlParameter("@CUSTOMER_MST_ID", CustomerId)
            Params(1) = New SqlParameter("@GOODS_TYPE", GoodsType)
            Params(2) = New SqlParameter("@LOCATION_MST_ID", locationid)


            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_CUST_MST_GET_TARIFF_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region


#Region "Save Special Teriff "

    ''' <summary>
    ''' The special tariff counterpart of fnSaveTeriff, following the same order: delete the listed
    ''' details, save the master for this customer and program, then save each detail against the
    ''' returned id. Returns that id after commit, or the failing value after rollback. On exception
    ''' it rolls back and rethrows. An empty or Nothing table makes both helpers return 1, so any
    ''' deletions commit and 1 is returned.
    ''' </summary>
    Friend Function fnSaveSpecialTariff(ByRef dtSpTeriff As DataTable, ByVal Program_id As Integer, Optional ByVal strDeleteIds As String = "", Optional ByVal Customer_Id As Integer = 0) As Integer

        Dim intRetTariff As Integer = 0
        Dim intResultDeleteScreenTariff As Integer = 0
        Dim intResultTariff_M As Integer = 0

        Dim intResultTariffDtls As Integer = 0


        Try
            SQLHelper.BeginTransaction()
            If strDeleteIds <> "" Then
                ' Only a negative result counts as failure here, as in fnSaveTeriff.
                intResultDeleteScreenTariff = Me.fnDeleteSpTariff(strDeleteIds)
                If intResultDeleteScreenTariff < 0 Then
                    SQLHelper.RollbackTransaction()
                    Return intResultDeleteScreenTariff
                End If
            End If

            intResultTariff_M = Me.fnSaveSpTariff_M(dtSpTeriff, Customer_Id, Program_id)
            If intResultTariff_M <= 0 Then
                SQLHelper.RollbackTransaction()
                Return intResultTariff_M
            End If

            intResultTariffDtls = Me.fnSaveSpTariffDtls(dtSpTeriff, intResultTariff_M)
            If intResultTariffDtls <= 0 Then
                SQLHelper.RollbackTransaction()
                Return intResultTariffDtls
            End If

            SQLHelper.CommitTransaction()
            Return intResultTariff_M
        Catch ex As Exception
            SQLHelper.RollbackTransaction()
            Throw ex
        End Try
    End Function
    Private Function fnSaveSpTariff_M(ByRef dtTeriff As DataTable, ByVal Customer_Id As Integer, ByVal Program_Id As Integer) As Integer
        Dim iRetValue As Integer
        If dtTeriff IsNot Nothing AndAlso dtTeriff.Rows IsNot Nothing AndAlso dtTeriff.Rows.Count > 0 Then

            Dim intRet As Integer = 0
            Dim drprimary As DataRow
            Dim filteredArr() As DataRow

            drprimary = dtTeriff.Rows(0)

            mCommand = New SqlCommand()
            mCommand.CommandType = CommandType.StoredProcedure

            filteredArr = dtTeriff.Select("Tarrif_Sp_Id <> 0")

            If filteredArr.Length > 0 Then
                ' CType parses the cell's text. For example, Tarrif_Sp_Id values 0, 8 give 8 and
                ' the update procedure with @M_Tarrif_Sp_Id set to 8.
                intRet = CType(filteredArr(0)("Tarrif_Sp_Id").ToString(), Integer)
            End If
            If intRet = 0 Then
                mCommand.CommandText = "SYTANIX_TARRIF_SP_MST_INS_SP"
            Else
                mCommand.CommandText = "SYTANIX_TARRIF_SP_MST_UP_SP"
            End If
            mCommand.Transaction = SQLHelper.Transaction
            mCommand.Connection = SQLHelper.igisqlconnection
            With mCommand.Parameters

                If intRet <> 0 Then
                    .Add(New SqlParameter("@M_Tarrif_Sp_Id", SqlDbType.Int)).Value = intRet
                End If
                ' The standard tariff id comes from row 0 and links the special tariff to it.
                .Add(New SqlParameter("@M_Tarrif_Id", SqlDbType.Int)).Value = Convert.ToInt32(drprimary("Tarrif_Id").ToString())

                .Add(New SqlParameter("@M_Customer_Id", SqlDbType.Int)).Value = Customer_Id
                ' Program_Id is narrowed to Int16 before sending, so values above 32767 throw.
                .Add(New SqlParameter("@M_Cust_Program_Id", SqlDbType.Int)).Value = Convert.ToInt16(Program_Id)
                .Add(New SqlParameter("@M_Goods_Type", SqlDbType.Int)).Value = Convert.ToInt16(drprimary("Goods_Type").ToString())
                .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = Convert.ToInt16(drprimary("Location_Mst_Id").ToString())

                ' Tested on row 0 only, separately from the filtered rows above. A "0" there sends
                ' a count of 1; any other id sends Record_Modified_Count_M plus one, so 4 becomes
                ' 5.
                If drprimary("Tarrif_Sp_Id").ToString() <> "0" Then
                    .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = Convert.ToInt16((drprimary("Record_Modified_Count_M").ToString())) + 1
                Else
                    .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = 1
                End If

                .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = drprimary("Entered_by").ToString()
                .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = drprimary("Machine_Name").ToString()

                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With

            With mCommand
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With

            iRetValue = mCommand.ExecuteNonQuery()

            intRet = CType(mCommand.Parameters("@MESSAGE").Value, Integer)
            If CType(mCommand.Parameters("@MESSAGE").Value, Integer) < 0 Then
                mCommand.Dispose()
                mCommand = Nothing

                Return intRet
            Else
                mCommand.Dispose()
                mCommand = Nothing

                Return intRet

            End If
        Else
            Return 1
        End If
    End Function

    Private Function fnDeleteSpTariff(Optional ByRef strDeleteIds As String = "") As Integer
        Dim iRetValue As Integer
        If strDeleteIds <> "" Then
            mCommand = New SqlCommand
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.CommandText = "SYTANIX_TARRIF_SP_DETL_TRAN_DEL_SP"
            mCommand.Transaction = SQLHelper.Transaction
            mCommand.Connection = SQLHelper.igisqlconnection

            With mCommand.Parameters
                'Set values to delete

                .Add(New SqlParameter("@M_Tarrif_Sp_Detl_Ids", SqlDbType.VarChar)).Value = strDeleteIds
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With

            With mCommand
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With


            iRetValue = mCommand.ExecuteNonQuery()
            iRetValue = CType(mCommand.Parameters("@MESSAGE").Value, Integer)
            If CType(mCommand.Parameters("@MESSAGE").Value, Integer) < 0 Then
                mCommand.Dispose()
                mCommand = Nothing
                Return iRetValue
            Else
                mCommand.Dispose()
                mCommand = Nothing

                Return iRetValue
            End If

        End If

    End Function
    Private Function fnSaveSpTariffDtls(ByVal dtTeriff As DataTable, ByVal intRetVal As Integer) As Integer
        Dim iRetValue As Integer
        If dtTeriff IsNot Nothing AndAlso dtTeriff.Rows IsNot Nothing AndAlso dtTeriff.Rows.Count > 0 Then
            For Each drTeriff As DataRow In dtTeriff.Rows
                mCommand = New SqlCommand()
                mCommand.CommandType = CommandType.StoredProcedure


                ' A text comparison with "0" selects the insert procedure; any other text updates
                ' that detail id.
                If drTeriff("Tarrif_Special_Detl_Id").ToString() = "0" Then


                    mCommand.CommandText = "SYTANIX_TARRIF_SP_DETL_TRAN_INS_SP"
                Else
                    mCommand.CommandText = "SYTANIX_TARRIF_SP_DETL_TRAN_UP_SP"
                End If


                mCommand.Transaction = SQLHelper.Transaction
                mCommand.Connection = SQLHelper.igisqlconnection
                With mCommand.Parameters
                    If drTeriff("Tarrif_Special_Detl_Id").ToString() <> "0" Then
                        .Add(New SqlParameter("@M_Tarrif_Sp_Detl_Id", SqlDbType.Int)).Value = Convert.ToInt32(drTeriff("Tarrif_Special_Detl_Id").ToString())
                    End If
                    .Add(New SqlParameter("@M_Tarrif_Sp_Id", SqlDbType.Int)).Value = intRetVal
                    .Add(New SqlParameter("@M_Tarrif_Sp_Min", SqlDbType.Decimal)).Value = Convert.ToDecimal(drTeriff("Tarrif_Sp_Min").ToString())
                    .Add(New SqlParameter("@M_Tarrif_Sp_Max", SqlDbType.Decimal)).Value = Convert.ToDecimal(drTeriff("Tarrif_Sp_Max").ToString())
                    .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = Convert.ToInt16(drTeriff("Location_Mst_Id").ToString())
                    .Add(New SqlParameter("@M_Tarrif_Sp_Stone", SqlDbType.Int)).Value = Convert.ToInt16(drTeriff("Tarrif_Sp_Stone").ToString())
                    .Add(New SqlParameter("@M_Tarrif_Sp_Job_Id", SqlDbType.Int)).Value = Convert.ToInt16(drTeriff("Tarrif_Sp_Job_Id").ToString())
                    .Add(New SqlParameter("@M_Tarrif_Sp_Fee", SqlDbType.Decimal)).Value = Convert.ToDecimal(drTeriff("Tarrif_Sp_Fee").ToString())
                    .Add(New SqlParameter("@M_Tarrif_Sp_Unit_Id", SqlDbType.Int)).Value = Convert.ToInt16(drTeriff("Tarrif_Sp_Unit_Id").ToString())
                    .Add(New SqlParameter("@M_Currency_Id", SqlDbType.Int)).Value = Convert.ToInt16(drTeriff("Currency_Id").ToString())

                    ' New detail rows send a count of 1, and existing ones send
                    ' Record_Modified_Count_D plus one; for example, 0 becomes 1.
                    If drTeriff("Tarrif_Special_Detl_Id").ToString() <> "0" Then
                        .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = Convert.ToInt16(drTeriff("Record_Modified_Count_D").ToString()) + 1
                    Else
                        .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = 1
                    End If
                    .Add(New SqlParameter("@M_Entered_by", SqlDbType.VarChar)).Value = drTeriff("Entered_by").ToString()
                    .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = drTeriff("Machine_Name").ToString()
                    .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

                End With

                With mCommand
                    .Parameters("@MESSAGE").Direction = ParameterDirection.Output
                End With


                iRetValue = mCommand.ExecuteNonQuery()


                If CType(mCommand.Parameters("@MESSAGE").Value, Integer) < 0 Then
                    mCommand.Dispose()
                    mCommand = Nothing

                    Return -1
                End If
                mCommand.Dispose()
                mCommand = Nothing

            Next

            Return 1
        Else
            Return 1
        End If
    End Function


    ''' <summary>
    ''' Returns special tariffs for a goods type, program, location and tariff id, or Nothing on any
    ''' exception.
    ''' </summary>
    Friend Function fnGetSpTariff_P(ByVal GoodsType As Integer, ByVal ProgramId As Integer, ByVal LocationId As Integer, ByVal Tariff_ID As Integer) As DataTable

        Try
            Dim Params(3) As IDbDataParameter
            Params(0) = New SqlParameter("@Goods_Type", GoodsType)
            Params(1) = New SqlParameter("@CUST_PROGRAM_ID", ProgramId)
            Params(2) = New SqlParameter("@LOCATION_MST_ID", LocationId)
            Params(3) = New SqlParameter("@Tarrif_Id", Tariff_ID)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_SP_TARRIF_MST_GET_P_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns special tariffs for a goods type, program, customer and location, or Nothing on any
    ''' exception.
    ''' </summary>
    Friend Function fnGetSpTariff(ByVal GoodsType As Integer, ByVal ProgramId As Integer, ByVal CustomerID As Integer, ByVal LocationId As Integer) As DataTable

        Try
            Dim Params(3) As IDbDataParameter
            Params(0) = New SqlParameter("@Goods_Type", GoodsType)
            Params(1) = New SqlParameter("@CUST_PROGRAM_ID", ProgramId)
            Params(2) = New SqlParameter("@CUSTOMER_ID", CustomerID)
            Params(3) = New SqlParameter("@LOCATION_MST_ID", LocationId)

            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_SP_TARRIF_MST_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns tariff codes for a goods type and location, or Nothing on any exception.
    ''' </summary>
    Public Function fnFillTariffCode(ByVal Goods_Type As Integer, ByVal LocationId As Integer) As DataTable

        Try
            Dim Params(1) As IDbDataParameter
            Params(0) = New SqlParameter("@GOODS_TYPE", Goods_Type)
            Params(1) = New SqlParameter("@LOCATION_MST_ID", LocationId)

            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_TARRIF_MST_T_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Checks a tariff name for a goods type and location. Returns an open reader holding the
    ''' procedure's result, or Nothing on any exception.
    ''' </summary>
    Public Function fnCheckCode(ByVal Code As String, ByVal Goods_Type As Integer, ByVal LocationId As Integer) As SqlDataReader

        Try
            Dim Params(2) As IDbDataParameter
            Params(0) = New SqlParameter("@TARRIF_NAME", Code)
            Params(1) = New SqlParameter("@GOODS_TYPE", Goods_Type)
            Params(2) = New SqlParameter("@LOCATION_MST_ID", LocationId)

            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "SYTANIX_TARRIF_CODE_CHECK_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
 
    Public Function fnDeleteSpTariff(ByVal Tarrif_Sp_Id As Integer, ByVal Location_id As Integer) As Integer
        Try
            mCommand = New SqlCommand
            mCommand.CommandType = CommandType.StoredProcedure

            mCommand.CommandText = "SYTANIX_TARRIF_SP_MST_T_DEL_SP"

            mCommand.Transaction = SQLHelper.Transaction

            mCommand.Connection = SQLHelper.igisqlconnection

            With mCommand.Parameters
                'Set values to delete

                .Add(New SqlParameter("@Tarrif_Sp_Id", SqlDbType.VarChar)).Value = Tarrif_Sp_Id
                .Add(New SqlParameter("@Location_id", SqlDbType.VarChar)).Value = Location_id

                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With

            With mCommand
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With


            mCommand.ExecuteNonQuery()

            ' CType throws on a null @MESSAGE, and the exception then goes through the catch and
            ' is rethrown.
            fnDeleteSpTariff = CType(mCommand.Parameters("@MESSAGE").Value, Integer)
            mCommand.Dispose()
            mCommand = Nothing

        Catch ex As Exception
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
                mCommand = Nothing
            End If
            Throw
        End Try

    End Function


    Public Function fnDeleteTeriff(ByVal Tarrif_Id As Integer, ByVal Location_id As Integer) As Integer
        Try
            mCommand = New SqlCommand
            mCommand.CommandType = CommandType.StoredProcedure

            mCommand.CommandText = "SYTANIX_TARRIF_MST_T_DEL_SP"

            mCommand.Transaction = SQLHelper.Transaction

            mCommand.Connection = SQLHelper.igisqlconnection

            With mCommand.Parameters
                'Set values to delete

                .Add(New SqlParameter("@Tarrif_Id", SqlDbType.VarChar)).Value = Tarrif_Id
                .Add(New SqlParameter("@Location_id", SqlDbType.VarChar)).Value = Location_id

                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With

            With mCommand
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With


            mCommand.ExecuteNonQuery()

            fnDeleteTeriff = CType(mCommand.Parameters("@MESSAGE").Value, Integer)
            mCommand.Dispose()
            mCommand = Nothing

        Catch ex As Exception
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
                mCommand = Nothing
            End If
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Report query. Unlike the lookup methods, it rethrows exceptions instead of turning them into
    ''' Nothing.
    ''' </summary>
    Public Function getTarrif_Report(ByVal tariff_code As String, ByVal goods_code As Integer) As DataTable
        Try
            Dim Params(1) As IDbDataParameter

            Params(0) = New SqlParameter("@TariffCode", tariff_code)
            Params(1) = New SqlParameter("@GoodsType", goods_code)

            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_TARIFF_MST_GET_V_SP", Params)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

  
    ''' <summary>
    ''' Returns the country code for one country id as an open reader, or Nothing on any exception.
    ''' </summary>
    Public Function getCountry_Code(ByVal countryId As Integer) As SqlDataReader
        Dim Params(0) As IDbDataParameter
        Try
            Params(0) = New SqlParameter("@CountryId", countryId)

            Return SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_COUNTRY_CODE_GET_SP", Params)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns reception report data by id and type and rethrows any exception.
    ''' </summary>
    Public Function getPreRecep_Report(ByVal recp_id As Integer, ByVal recp_type As Integer) As DataTable
        Try
            Dim Params(1) As IDbDataParameter

            Params(0) = New SqlParameter("@Reception_Id", recp_id)
            Params(1) = New SqlParameter("@Reception_Type", recp_type)

            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_RECEPTION_PRERECEPTION_GET_SP", Params)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns job envelope report data for one reception and rethrows any exception.
    ''' </summary>
    Public Function getJobEnv_Report(ByVal recp_id As Integer) As DataTable
        Try
            Dim Params(0) As IDbDataParameter

            Params(0) = New SqlParameter("@Reception_Id", recp_id)

            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_RECEPTION_JOBENVELOPE_GET_SP", Params)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns reception report data for one reception and rethrows any exception.
    ''' </summary>
    Public Function getReception_Report(ByVal recp_id As Integer) As DataTable
        Try
            Dim Params(0) As IDbDataParameter

            Params(0) = New SqlParameter("@Reception_Id", recp_id)

            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_RECEPTION_REPORT_GET_SP", Params)

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns reception image data for one reception and rethrows any exception.
    ''' </summary>
    Public Function getReception_Image_Report(ByVal recp_id As Integer) As DataTable
        Try
            Dim Params(0) As IDbDataParameter

            Params(0) = New SqlParameter("@Reception_Id", recp_id)

            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SYTANIX_RECEPTION_IMAGE_GET_SP", Params)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region
#End Region
End Class
