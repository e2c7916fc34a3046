Imports Npgsql

' Reads and writes the site's PostgreSQL database directly, to check what a job left there.
Public Module Db
    ''' <summary>
    ''' Taken from the CALRIVEX_PG environment variable when it is set, otherwise a local default;
    ''' each helper below opens a new connection with it.
    ''' </summary>
    Public ReadOnly ConnectionString As String = If(Environment.GetEnvironmentVariable("CALRIVEX_PG"), "Host=127.0.0.1;Username=calrivex;Password=calrivex;Database=calrivex")

    ''' <summary>
    ''' args are read as pairs: an even position is the parameter name and the next position is its
    ''' value, with Nothing sent as DBNull; a trailing name with no value is skipped by the loop
    ''' bound.
    ''' </summary>
    Private Function Command(connection As NpgsqlConnection, sql As String, args() As Object) As NpgsqlCommand
        Dim cmd As New NpgsqlCommand(sql, connection)
        For i = 0 To args.Length - 2 Step 2
            cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, so INSERT ... RETURNING yields the new id.
    ''' </summary>
    Public Function Scalar(sql As String, ParamArray args() As Object) As Object
        Using connection As New NpgsqlConnection(ConnectionString)
            connection.Open()
            Return Command(connection, sql, args).ExecuteScalar()
        End Using
    End Function

    Public Function Table(sql As String, ParamArray args() As Object) As DataTable
        Using connection As New NpgsqlConnection(ConnectionString)
            connection.Open()
            Dim dt As New DataTable()
            ' Load reads every row before the Using block closes the connection, so the returned
            ' table stays usable.
            dt.Load(Command(connection, sql, args).ExecuteReader())
            Return dt
        End Using
    End Function
End Module
