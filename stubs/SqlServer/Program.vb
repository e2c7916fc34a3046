' Stand-in for SQL Server: a TDS server on 127.0.0.1 that runs every request on PostgreSQL.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Npgsql

Module Program
    Public PgConnectionString As String

    Sub Main(args As String())
        Dim port = If(args.Length > 0, Integer.Parse(args(0)), 14330)
        Dim cs = If(args.Length > 1, args(1), If(Environment.GetEnvironmentVariable("PG_CONNECTION"),
            "Host=127.0.0.1;Port=5432;Username=calrivex;Password=calrivex;Database=calrivex"))
        PgConnectionString = New NpgsqlConnectionStringBuilder(cs) With {.Options = "-c DateStyle=ISO,DMY", .Pooling = True, .MaxPoolSize = 80}.ConnectionString
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Globalization.CultureInfo.DefaultThreadCurrentCulture = Globalization.CultureInfo.InvariantCulture
        Try
            Sql.Connect().Dispose()
        Catch ex As Exception
            Console.Error.WriteLine("PostgreSQL not reachable yet: " & ex.Message)
        End Try
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim s As New Session(client)
            Dim t As New Threading.Thread(AddressOf s.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub
End Module

' One client connection: its TDS stream, its PostgreSQL connection and its transaction.
Public Class Session
    ReadOnly tcp As TcpClient
    ReadOnly ns As NetworkStream
    Dim pgConn As NpgsqlConnection
    Public InTran As Boolean
    Dim tranId As Long
    Dim packetSize As Integer = 4096
    Public W As New TdsWriter

    Sub New(c As TcpClient)
        tcp = c : tcp.NoDelay = True : ns = c.GetStream()
    End Sub

    Public ReadOnly Property Pg As NpgsqlConnection
        Get
            If pgConn Is Nothing OrElse pgConn.State <> Data.ConnectionState.Open Then
                pgConn?.Dispose() : pgConn = Nothing : InTran = False
                pgConn = Sql.Connect()
            End If
            Return pgConn
        End Get
    End Property

    Public Sub Exec(text As String)
        Using cmd As New NpgsqlCommand(text, Pg)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Sub Run()
        Try
            Do
                Dim status As Integer
                Dim type = ReadMessage(status, payload)
                If type < 0 Then Exit Do
                W.M.SetLength(0)
                If (status And &H18) <> 0 Then ResetConnection((status And &H10) <> 0)
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10 : Login()
                    Case &H1 : Guarded(False, Sub() Sql.ExecText(Me, Batch(), New List(Of Prm), False))
                    Case &H3 : Rpc()
                    Case &HE : TransactionRequest()
                    Case &H6 : W.Done(&HFD, &H20, 0, 0)
                End Select
                Send()
            Loop
        Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            pgConn?.Dispose()
            tcp.Close()
        End Try
    End Sub

    Dim payload As Byte()

    ' Reads the packets of one message; returns its type, or -1 at the end of the stream.
    Function ReadMessage(ByRef status As Integer, ByRef data As Byte()) As Integer
        Dim ms As New IO.MemoryStream, header(7) As Byte, type = -1
        Do
            If Not ReadFull(header, 8) Then Return -1
            If type < 0 Then type = header(0) : status = header(1)
            Dim len = (CInt(header(2)) << 8) Or header(3)
            Dim body(len - 9) As Byte
            If Not ReadFull(body, len - 8) Then Return -1
            ms.Write(body, 0, body.Length)
            If (header(1) And 1) = 1 Then Exit Do
        Loop
        data = ms.ToArray()
        Return type
    End Function

    Function ReadFull(buf As Byte(), n As Integer) As Boolean
        Dim got = 0
        While got < n
            Dim k = ns.Read(buf, got, n - got)
            If k <= 0 Then Return False
            got += k
        End While
        Return True
    End Function

    Sub Send()
        Dim data = W.M.ToArray(), pos = 0, id = 1
        If data.Length = 0 Then Return
        Do
            Dim n = Math.Min(packetSize - 8, data.Length - pos)
            Dim last = pos + n >= data.Length
            Dim len = n + 8
            Dim packet(len - 1) As Byte
            packet(0) = 4 : packet(1) = CByte(If(last, 1, 0)) : packet(2) = CByte(len >> 8) : packet(3) = CByte(len And 255) : packet(6) = CByte(id And 255)
            Buffer.BlockCopy(data, pos, packet, 8, n)
            ns.Write(packet, 0, packet.Length)
            pos += n : id += 1
            If last Then Exit Do
        Loop
    End Sub

    Sub PreLogin()
        ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS
        W.Bs({0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF})
        W.Bs({11, 0, 8, &H34, 0, 0, 2, 0, 0})
    End Sub

    Sub Login()
        ' Login never reads the user name or password, so every login succeeds once PostgreSQL
        ' answers, where SQL Server checks them and fails with error 18456; the requested database
        ' name is only echoed back in the database ENVCHANGE and is never opened.
        Dim requested = BitConverter.ToInt32(payload, 8)
        packetSize = If(requested >= 512 AndAlso requested <= 32767, requested, 4096)
        Dim dbLen = BitConverter.ToUInt16(payload, 70)
        Dim db = If(dbLen > 0, Encoding.Unicode.GetString(payload, BitConverter.ToUInt16(payload, 68), dbLen * 2), "master")
        Try
            Dim unused = Pg
        Catch ex As Exception
            W.ErrorToken("Cannot open database: " & ex.Message, 14, 4060)
            W.Done(&HFD, 2, 0, 0)
            Return
        End Try
        W.EnvChange(1, TdsWriter.BV(db), TdsWriter.BV("master"))
        W.EnvCollation()
        W.EnvChange(2, TdsWriter.BV("us_english"), TdsWriter.BV(""))
        W.LoginAck()
        W.EnvChange(4, TdsWriter.BV(packetSize.ToString()), TdsWriter.BV("4096"))
        W.Done(&HFD, 0, 0, 0)
    End Sub

    Function Batch() As String
        Dim r As New TdsReader(payload)
        r.SkipHeaders()
        Return Encoding.Unicode.GetString(payload, r.Pos, payload.Length - r.Pos)
    End Function

    Sub Rpc()
        Guarded(True, Sub()
                          Dim r As New TdsReader(payload)
                          r.SkipHeaders()
                          Dim nameLen = r.U16(), name As String = Nothing, procId = 0
                          If nameLen = &HFFFF Then procId = r.U16() Else name = r.Str(nameLen)
                          r.U16()
                          Dim prms As New List(Of Prm)
                          While r.Pos < payload.Length AndAlso payload(r.Pos) <> &H80 AndAlso payload(r.Pos) <> &HFF
                              prms.Add(r.ReadParam())
                          End While
                          ' Of the procedure ids, only 10 (sp_executesql) is run; SQL Server also
                          ' runs the other ids, such as sp_prepare and sp_execute, which end in an
                          ' error here.
                          If procId = 10 OrElse String.Equals(name, "sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                              Sql.ExecText(Me, CStr(prms(0).Value), prms.Skip(If(prms.Count > 1, 2, 1)).ToList(), True)
                          ElseIf name Is Nothing Then
                              Throw New NotSupportedException("RPC procedure id " & procId & " is not supported.")
                          Else
                              Dim args = prms.Where(Function(p) Not p.IsDefault).Select(Function(p) New Sql.CallArg With {.Name = p.Name, .Value = p.Value}).ToList()
                              Dim res = Sql.CallProc(Me, name, args)
                              Sql.EndRpc(W, prms, 0, res.Status, Function(p) If(res.Outs.ContainsKey(p.Name), res.Outs(p.Name), p.Value))
                          End If
                      End Sub)
    End Sub

    ' Runs one request in its own transaction, or under a savepoint inside the client's transaction.
    Sub Guarded(isRpc As Boolean, body As Action)
        Dim mark = W.M.Length
        Try
            ' Each request is committed or rolled back as a whole, so a failing statement also
            ' undoes the earlier statements of its batch, where SQL Server outside a transaction
            ' commits each statement on its own.
            Exec(If(InTran, "SAVEPOINT tds_request", "BEGIN"))
            body()
            Exec(If(InTran, "RELEASE SAVEPOINT tds_request", "COMMIT"))
        Catch ex As Exception
            W.M.SetLength(mark)
            Try
                Exec(If(InTran, "ROLLBACK TO SAVEPOINT tds_request", "ROLLBACK"))
            Catch
                pgConn?.Dispose() : pgConn = Nothing : InTran = False
            End Try
            W.ErrorToken(If(TryCast(ex, PostgresException)?.MessageText, ex.Message))
            W.Done(If(isRpc, &HFE, &HFD), 2, 0, 0)
        End Try
        Release()
    End Sub

    ' Outside a transaction the PostgreSQL connection goes back to Npgsql's pool, so client connections
    ' that the site leaves open hold no server connection.
    Sub Release()
        If Not InTran Then pgConn?.Dispose() : pgConn = Nothing
    End Sub

    Sub TransactionRequest()
        Dim r As New TdsReader(payload)
        r.SkipHeaders()
        Dim kind = r.U16()
        Try
            Select Case kind
                Case 5
                    ' The isolation level byte is read and dropped, so the transaction runs at
                    ' PostgreSQL's default level instead of the level the client asked for.
                    r.B()
                    BeginTran()
                Case 7, 8
                    Dim name = r.Str(r.B())
                    Dim flags = r.B()
                    If kind = 8 AndAlso name <> "" Then
                        Exec("ROLLBACK TO SAVEPOINT """ & name & """")
                    Else
                        If Not InTran Then Throw New InvalidOperationException("The transaction request has no corresponding BEGIN TRANSACTION.")
                        InTran = False
                        Exec(If(kind = 7, "COMMIT", "ROLLBACK"))
                        W.EnvChange(If(kind = 7, 9, 10), TdsWriter.BB({}), TdsWriter.BB(BitConverter.GetBytes(tranId)))
                        If (flags And 1) <> 0 Then r.B() : BeginTran()
                    End If
                Case 9
                    Exec("SAVEPOINT """ & r.Str(r.B()) & """")
                Case Else
                    Throw New NotSupportedException("Transaction request " & kind & " is not supported.")
            End Select
            W.Done(&HFD, 0, 0, 0)
        Catch ex As Exception
            W.ErrorToken(If(TryCast(ex, PostgresException)?.MessageText, ex.Message))
            W.Done(&HFD, 2, 0, 0)
        End Try
        Release()
    End Sub

    Sub BeginTran()
        ' A second BEGIN inside an open transaction only draws a PostgreSQL warning, so one commit
        ' ends everything, unlike SQL Server, where a nested BEGIN TRANSACTION raises @@TRANCOUNT
        ' and only the outermost commit ends it.
        Exec("BEGIN")
        InTran = True : tranId += 1
        W.EnvChange(8, TdsWriter.BB(BitConverter.GetBytes(tranId)), TdsWriter.BB({}))
    End Sub

    ' A pooled connection handed out again: drop its transaction and session settings.
    Sub ResetConnection(keepTran As Boolean)
        Try
            If Not keepTran AndAlso InTran Then InTran = False : Exec("ROLLBACK")
            If Not InTran AndAlso pgConn IsNot Nothing Then Exec("RESET ALL")
        Catch
            pgConn?.Dispose() : pgConn = Nothing : InTran = False
        End Try
        W.EnvChange(18, TdsWriter.BB({}), TdsWriter.BB({}))
    End Sub
End Class
