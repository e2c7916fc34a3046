Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Public Class clsDiamondPicture
    ''' <summary>
    ''' Command field shared by the instance methods Insert_update_Shape, Insert_plotting_object and
    ''' Update_plotting_object. Each of them replaces it with a new SqlCommand on every use. The
    ''' Shared methods cannot reach this field, so Insert_update_Diamond declares a local command of
    ''' the same name instead.
    ''' </summary>
    Private m_command As SqlCommand
    ''' <summary>
    ''' Carries fields for both the picture master and the shape image rows. row_status selects the
    ''' master procedure, and row_status1 selects the shape procedure.
    ''' </summary>
    Public Structure strDiamondPic
        ''' <summary>
        ''' Both the master insert/update and the shape insert/update bind this id. For shape rows
        ''' it links the image row back to its picture master.
        ''' </summary>
        Public Diamond_Picture_Mst_Id As Integer
        Public Shape_Code_Mst_Id As Integer
        Public Location_Mst_Id As Integer
        Public Diamond_Name As String
        Public Shape_1_Name As String
        Public Shape_2_Name As String
        Public Shape_3_Name As String
        Public Record_Modified_Count As Integer
        Public Entered_By As String
        Public Modified_By As String
        Public Machine_Name As String
        Public Special_Shape As String
        Public Cut_Grade As String
        Public Angle As String
        Public Lookup_name_code As String
        Public Lookup_value_name As String
        ''' <summary>
        ''' Identifies an existing shape image row. Shape_Insert_Update sends it only when
        ''' row_status1 is "UPDATE".
        ''' </summary>
        Public CTL_IMAGE_ID As Integer
        Public SHAPE As String
        Public TOP_FLAG As String
        Public IMAGE_NAME As String
        Public DEFAULT_FLAG As String
        Public row_status As String
        Public row_status1 As String
    End Structure
    ''' <summary>
    ''' Shared, with no error handling, so any SQL or connection failure reaches the caller. The
    ''' command runs through SQLHelper's helper rather than the class's own command field.
    ''' </summary>
    Public Shared Function getDiamondGroup(ByVal loc_id As Integer, ByVal id As Integer) As DataTable
        ' Parameters are matched by name, not position. @GroupId takes the second argument and
        ' @locationId the first.
        Dim params As IDbDataParameter() = New IDbDataParameter(1) {}
        params(0) = New SqlParameter("@GroupId", id)
        params(1) = New SqlParameter("@locationId", loc_id)
       
        Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure,"COM_DIAMOND_PICTURE_MST_GET_GROUP_SP", params)

    End Function
    ''' <summary>
    ''' The Catch only rethrows, so callers see the same exception they would see without the Try.
    ''' The result is whatever table the procedure returns for the lookup code.
    ''' </summary>
    Public Function Get_Diamond_Pic(ByVal pic As String) As DataTable
        Try

            Dim params As IDbDataParameter() = New IDbDataParameter(0) {}
            params(0) = New SqlParameter("@Lookup_Name_Code", pic)
            Return SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "COM_DIAMOND_PICTURE_MST_GET_SP", params)

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Shared Function Insert_update_Diamond(ByVal diamond_class As strDiamondPic) As Integer

        Try

            Call SQLHelper.OpenConnection()
            Dim m_command As New SqlCommand
            ' Enlists in whatever transaction SQLHelper currently holds. This method neither
            ' begins nor commits one.
            m_command.Transaction = SQLHelper.Transaction
            m_command.Connection = SQLHelper.igisqlconnection
            m_command.CommandType = CommandType.StoredProcedure

            If diamond_class.row_status = "INSERT" Then
                m_command.CommandText = "COM_DIAMOND_PICTURE_MST_INS_SP"
            ElseIf diamond_class.row_status = "UPDATE" Then
                m_command.CommandText = "COM_DIAMOND_PICTURE_MST_UP_SP"
            End If
            ' The command is passed ByRef and filled in place. The parameters it receives depend
            ' on the same row_status that chose the procedure above.
            Dim intResult As Integer = InsertUpdate_Diamond(diamond_class, m_command)
            ' InsertUpdate_Diamond reports success as 1 and failure as 0. Only 1 leads to
            ' execution.
            If intResult = 1 Then
                Call m_command.ExecuteNonQuery()
                ' @MESSAGE's Object value is converted to Integer on return. A DBNull value would
                ' make that conversion throw, and the Catch turns it into -4.
                Return m_command.Parameters("@MESSAGE").Value
            Else
                Return -2
            End If


        Catch ex As Exception
            Return -4
        End Try

    End Function
    Public Shared Function InsertUpdate_Diamond(ByVal diamond_class As strDiamondPic, ByRef m_command As SqlCommand) As Integer
        Try
            ' Called again here even though Insert_update_Diamond has already called it before
            ' building the command.
            Call SQLHelper.OpenConnection()
            With m_command.Parameters
                ' The two procedures take different keys. UPDATE alone sends the record id, and
                ' INSERT alone sends Entered_By.
                If diamond_class.row_status = "UPDATE" Then
                    .Add(New SqlParameter("@M_Diamond_Picture_Mst_Id", SqlDbType.Int)).Value = diamond_class.Diamond_Picture_Mst_Id

                End If
                If diamond_class.row_status = "INSERT" Then
                    ' Entered_By goes through FormatCharData. The other string fields below are
                    ' bound exactly as given.
                    .Add(New SqlParameter("@M_ENTERED_BY", SqlDbType.VarChar)).Value = FormatCharData(diamond_class.Entered_By)

                End If

                ' The fields from here to @MESSAGE are sent for both INSERT and UPDATE, so both
                ' procedures must accept them.
                .Add(New SqlParameter("@M_Shape_Code_Mst_Id", SqlDbType.Int)).Value = diamond_class.Shape_Code_Mst_Id

                .Add(New SqlParameter("@M_Special_Shape", SqlDbType.VarChar)).Value = diamond_class.Special_Shape
                .Add(New SqlParameter("@M_Cut_Grade", SqlDbType.VarChar)).Value = diamond_class.Cut_Grade
                .Add(New SqlParameter("@M_Angle", SqlDbType.Char)).Value = diamond_class.Angle
                .Add(New SqlParameter("@M_Diamond_Name", SqlDbType.VarChar)).Value = diamond_class.Diamond_Name
                .Add(New SqlParameter("@M_Shape_1_Name", SqlDbType.VarChar)).Value = diamond_class.Shape_1_Name
                .Add(New SqlParameter("@M_Shape_2_Name", SqlDbType.VarChar)).Value = diamond_class.Shape_2_Name
                .Add(New SqlParameter("@M_Shape_3_Name", SqlDbType.VarChar)).Value = diamond_class.Shape_3_Name

                .Add(New SqlParameter("@M_Location_Mst_Id", SqlDbType.Int)).Value = diamond_class.Location_Mst_Id
                ' Record_Modified_Count is passed through unchanged. Whatever the procedures do
                ' with it happens on the database side.
                .Add(New SqlParameter("@M_Record_Modified_Count", SqlDbType.Int)).Value = diamond_class.Record_Modified_Count
                .Add(New SqlParameter("@M_Modified_by", SqlDbType.VarChar)).Value = diamond_class.Modified_By
                .Add(New SqlParameter("@M_Machine_Name", SqlDbType.VarChar)).Value = diamond_class.Machine_Name

                ' @MESSAGE is the procedure's result. It must be marked Output before execution,
                ' or Value stays empty after ExecuteNonQuery.
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
            End With
            With m_command
                ' The parameter is found again by name here. Renaming it in one place but not the
                ' other makes the lookup throw, and the method returns 0.
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Function Insert_update_Shape(ByVal diamond_class As Collection) As Integer
        Dim obj As strDiamondPic
        Try
            Call SQLHelper.BeginTransaction()
            ' Each element is assigned to a strDiamondPic. An element of any other type fails that
            ' conversion, and the whole call returns -4.
            For Each obj In diamond_class
                Dim enumobj As strDiamondPic = obj
                ' A fresh command per row keeps each row's parameters separate. Reusing one
                ' command would make a second @MESSAGE Add fail.
                m_command = New SqlCommand
                m_command.Transaction = SQLHelper.Transaction

                m_command.Connection = SQLHelper.igisqlconnection
                m_command.CommandType = CommandType.StoredProcedure

                If enumobj.row_status1 = "INSERT" Then
                    m_command.CommandText = "CTL_SHAPE_IMAGE_T_SP"
                ElseIf enumobj.row_status1 = "UPDATE" Then
                    m_command.CommandText = "CTL_SHAPE_IMAGE_UP_SP"
                End If

                ' Every row must be INSERT or UPDATE. Any other status leaves the command with no
                ' text or parameters, ExecuteNonQuery throws, and the whole call ends at -4.
                If enumobj.row_status1 = "INSERT" Or enumobj.row_status1 = "UPDATE" Then
                    ' The command is new, so Clear has nothing to remove here. Parameters come
                    ' solely from Shape_Insert_Update.
                    m_command.Parameters.Clear()

                    ' The 1/0 result is not checked. If building fails, the ExecuteNonQuery below
                    ' runs with the parameters gathered so far.
                    Call Shape_Insert_Update(enumobj, m_command)
                End If


                Call m_command.ExecuteNonQuery()
                ' Only the last row's @MESSAGE is kept, so the returned value reports the final
                ' row alone. An empty collection commits nothing and returns 0.
                Insert_update_Shape = m_command.Parameters("@MESSAGE").Value

            Next obj

            ' Reached only after every row has executed, so the commit covers all rows together.
            Call SQLHelper.CommitTransaction()
        Catch ex As Exception
            ' On failure the shared connection is closed if open. CommitTransaction is skipped for
            ' every row already executed.
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                Call SQLHelper.igisqlconnection.Close()
            End If
            Return -4
        End Try
    End Function
    ''' <summary>
    ''' Adds the shape procedure's parameters to the given command without executing it. It returns
    ''' 1 when all are added and 0 on any exception.
    ''' </summary>
    Public Function Shape_Insert_Update(ByVal shape As strDiamondPic, ByRef m_command As SqlCommand) As Integer
        Try

            With m_command.Parameters

                ' UPDATE identifies the row by CTL_IMAGE_ID. INSERT instead supplies the image
                ' name and top flag, which an update never changes here.
                If shape.row_status1 = "UPDATE" Then
                    .Add(New SqlParameter("@M_CTL_IMAGE_ID", SqlDbType.Int)).Value = shape.CTL_IMAGE_ID
                End If
                If shape.row_status1 = "INSERT" Then
                    .Add(New SqlParameter("@M_IMAGE_NAME", SqlDbType.VarChar)).Value = FormatCharData(shape.IMAGE_NAME)
                    .Add(New SqlParameter("@M_TOP_FLAG", SqlDbType.VarChar)).Value = FormatCharData(shape.TOP_FLAG)
                End If
                ' All three ids go through FormatNumberDataForZero before binding, unlike the
                ' master insert, which binds them directly.
                .Add(New SqlParameter("@M_Diamond_Picture_Mst_Id", SqlDbType.Int)).Value = FormatNumberDataForZero(shape.Diamond_Picture_Mst_Id)
                .Add(New SqlParameter("@M_Shape_Code_Mst_Id", SqlDbType.Int)).Value = FormatNumberDataForZero(shape.Shape_Code_Mst_Id)
                .Add(New SqlParameter("@M_LOCATION_MST_ID", SqlDbType.Int)).Value = FormatNumberDataForZero(shape.Location_Mst_Id)
                ' SHAPE and DEFAULT_FLAG are sent for both INSERT and UPDATE, each through
                ' FormatCharData.
                .Add(New SqlParameter("@M_SHAPE", SqlDbType.VarChar)).Value = FormatCharData(shape.SHAPE)
                .Add(New SqlParameter("@M_DEFAULT_FLAG", SqlDbType.VarChar)).Value = FormatCharData(shape.DEFAULT_FLAG)

                ' Added without a value. Direction is set to Output just below, before the caller
                ' executes the command.
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))
            End With
            With m_command
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Fetches plotting data for a report number, optionally narrowed by stone number. There is no
    ''' error handling, so failures reach the caller.
    ''' </summary>
    Public Function Get_plotting_object(ByVal Report_no As String, Optional ByVal stone_no As Integer = 0) As DataTable
        Dim dt As DataTable
        Dim params As IDbDataParameter() = New IDbDataParameter(1) {}
        ' The SqlParameter type is inferred from the String value, as no SqlDbType is given.
        params(0) = New SqlParameter("@REPORT_NUMBER", Report_no)
        ' stone_no defaults to 0, which is sent to the procedure as is.
        params(1) = New SqlParameter("@stoneNo", stone_no)
        dt = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "GET_PLOTTING_OBJECT_SP", params)
        Return dt
    End Function
    ''' <summary>
    ''' Same pattern as Get_plotting_object, but it calls the history procedure with a report id in
    ''' place of the stone number.
    ''' </summary>
    Public Function Get_plotting_object_History(ByVal Report_no As String, Optional ByVal reportId As Integer = 0) As DataTable
        Dim dt As DataTable
        Dim params As IDbDataParameter() = New IDbDataParameter(1) {}
        params(0) = New SqlParameter("@REPORT_NUMBER", Report_no)
        ' reportId defaults to 0, which is sent to the procedure as is.
        params(1) = New SqlParameter("@reportId", reportId)
        dt = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "GET_PLOTTING_OBJECT_HISTORY_SP", params)
        Return dt
    End Function

    ''' <summary>
    ''' Used for both insert and update. Update reads only pobject, Machine_name and report_id.
    ''' </summary>
    Structure Plotting_object
        ''' <summary>
        ''' Only Insert_plotting_object sends report_no. Update identifies the row by report_id
        ''' instead.
        ''' </summary>
        Public report_no As String
        Public report_id As String
        Public pobject As String
        Public shape1 As String
        Public shape2 As String
        Public Machine_name As String
        Public shapeId As Integer
        Public clarity As String
        Public graderId As Integer

    End Structure
    Public Function Insert_plotting_object(ByVal obj_plotting As Plotting_object) As Integer
        Dim enumobj As Plotting_object = obj_plotting
        Dim int_ As Integer
        Try
            m_command = New SqlCommand
            ' Enlists in SQLHelper's current transaction, if any. This method does not begin or
            ' commit one.
            m_command.Transaction = SQLHelper.Transaction

            m_command.Connection = SQLHelper.igisqlconnection
            m_command.CommandType = CommandType.StoredProcedure
            m_command.CommandText = "PLOTTING_OBJECT_INSERT_SP"

            With m_command.Parameters
                .Add(New SqlParameter("@ReportNo", SqlDbType.VarChar)).Value = enumobj.report_no
                .Add(New SqlParameter("@Shape1", SqlDbType.VarChar)).Value = enumobj.shape1
                .Add(New SqlParameter("@Shape2 ", SqlDbType.VarChar)).Value = enumobj.shape2
                ' The plotting data is the only NVarChar value. The other strings are bound as
                ' VarChar.
                .Add(New SqlParameter("@Plotting", SqlDbType.NVarChar)).Value = enumobj.pobject
                .Add(New SqlParameter("@Machine_Name", SqlDbType.VarChar)).Value = enumobj.Machine_name
                ' shapeId and graderId are Integers, so an unset value is sent as 0 rather than
                ' NULL.
                .Add(New SqlParameter("@shapeId", SqlDbType.Int)).Value = enumobj.shapeId
                .Add(New SqlParameter("@clarity", SqlDbType.VarChar)).Value = enumobj.clarity
                .Add(New SqlParameter("@graderId", SqlDbType.Int)).Value = enumobj.graderId
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With
            With m_command
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With

            ' The connection is opened only when closed and is closed again after use. Any other
            ' state is left as found.
            If SQLHelper.igisqlconnection.State = ConnectionState.Closed Then
                Call SQLHelper.igisqlconnection.Open()
            End If
            m_command.ExecuteNonQuery()

            ' Read before disposal, because the command object is released on the next lines.
            int_ = m_command.Parameters("@MESSAGE").Value
            m_command.Dispose()
            m_command = Nothing
            ' Closes the shared connection after a successful run, even if it was already open
            ' before this method began.
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                Call SQLHelper.igisqlconnection.Close()
            End If
        Catch ex As Exception
            ' The Nothing check covers a failure after disposal, when the field has already been
            ' cleared on the success path.
            If m_command IsNot Nothing Then
                m_command.Dispose()
                m_command = Nothing
            End If
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                Call SQLHelper.igisqlconnection.Close()
            End If
        End Try
        Return int_
    End Function
    Public Function Update_plotting_object(ByVal obj_plotting As Plotting_object) As Integer
        Dim enumobj As Plotting_object = obj_plotting
        Dim int_ As Integer

        Try
            m_command = New SqlCommand
            m_command.Transaction = SQLHelper.Transaction

            m_command.Connection = SQLHelper.igisqlconnection
            m_command.CommandType = CommandType.StoredProcedure
            ' Only three inputs plus @MESSAGE are bound, so changes to report_no, shapes, clarity,
            ' shapeId or graderId are not saved by this method.
            m_command.CommandText = "PLOTTING_OBJECT_UPDATE_SP"

            With m_command.Parameters

                .Add(New SqlParameter("@Plotting", SqlDbType.NVarChar)).Value = enumobj.pobject
                .Add(New SqlParameter("@Machine_Name", SqlDbType.VarChar)).Value = enumobj.Machine_name
                ' report_id is a String bound to an Int parameter. A non-numeric value fails when
                ' the command executes and the method returns 0.
                .Add(New SqlParameter("@Report_id", SqlDbType.Int)).Value = enumobj.report_id
                .Add(New SqlParameter("@MESSAGE", SqlDbType.Int))

            End With
            With m_command
                .Parameters("@MESSAGE").Direction = ParameterDirection.Output
            End With

            If SQLHelper.igisqlconnection.State = ConnectionState.Closed Then
                Call SQLHelper.igisqlconnection.Open()
            End If
            m_command.ExecuteNonQuery()

            ' A DBNull @MESSAGE fails the Integer conversion. The Catch then disposes the command,
            ' closes the connection and returns 0.
            int_ = m_command.Parameters("@MESSAGE").Value
            m_command.Dispose()
            m_command = Nothing
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                Call SQLHelper.igisqlconnection.Close()
            End If
        Catch ex As Exception
            If m_command IsNot Nothing Then
                m_command.Dispose()
                m_command = Nothing
            End If
            If SQLHelper.igisqlconnection.State = ConnectionState.Open Then
                Call SQLHelper.igisqlconnection.Close()
            End If
            Return 0
        End Try
        ' Reached only on success. The Catch path returns 0 earlier.
        Return int_
    End Function


End Class
