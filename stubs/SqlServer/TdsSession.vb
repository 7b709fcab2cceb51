' Stand-in for SQL Server (not the real server): one client connection. It reads TDS messages
' (PRELOGIN, LOGIN7, SQL batch, RPC, transaction manager requests, ATTENTION), logs the client in
' by opening its PostgreSQL session with the same user and password, and hands each request to
' the Engine; the engine's results come back through TdsSink as TDS tokens.
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading

Partial Friend Class TdsSession
    Private ReadOnly client As TcpClient
    Private ReadOnly net As Stream
    Private ReadOnly out As TdsOut
    Private engine As Engine
    Private pg As NpgsqlConnection
    Private pgConnString As String
    Private worker As Thread
    Private cancelled As Boolean
    Private txnId As Long

    Public Sub New(ByVal client As TcpClient)
        Me.client = client
        client.NoDelay = True
        net = client.GetStream()
        out = New TdsOut(net)
    End Sub

    Private Class Message
        Public Type As Byte
        Public Status As Byte
        Public Data As Byte()
    End Class

    Private Function ReadExact(ByVal n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim got = 0
        While got < n
            Dim k = net.Read(b, got, n - got)
            If k <= 0 Then Return Nothing
            got += k
        End While
        Return b
    End Function

    ''' <summary>One message: packets joined up to the end-of-message bit. Nothing when the client has gone.</summary>
    Private Function ReadMessage() As Message
        Dim m As Message = Nothing
        Dim ms As New MemoryStream()
        Do
            Dim hdr = ReadExact(8)
            If hdr Is Nothing Then Return Nothing
            Dim len = (CInt(hdr(2)) << 8) Or hdr(3)
            Dim body = ReadExact(len - 8)
            If body Is Nothing Then Return Nothing
            If hdr(0) = 6 AndAlso m IsNot Nothing Then m = Nothing : ms.SetLength(0)   ' an ATTENTION ends a part-sent request: that is dropped
            If m Is Nothing Then m = New Message With {.Type = hdr(0), .Status = hdr(1)}
            ms.Write(body, 0, body.Length)
            If (hdr(1) And 1) <> 0 Then Exit Do
        Loop
        m.Data = ms.ToArray()
        Return m
    End Function

    Public Sub Run()
        Try
            Dim m = ReadMessage()
            If m IsNot Nothing AndAlso m.Type = 18 Then PreLogin() : m = ReadMessage()
            If m Is Nothing OrElse m.Type <> 16 OrElse Not Login(m.Data) Then Return
            Do
                m = ReadMessage()
                If m Is Nothing Then Exit Do
                If m.Type = 6 Then   ' ATTENTION
                    If worker IsNot Nothing AndAlso worker.IsAlive Then cancelled = True : CancelPg() : worker.Join()
                    cancelled = False
                    out.Done(&HFD, &H20, 0, 0) : out.Flush(True)
                    Continue Do
                End If
                If worker IsNot Nothing Then worker.Join()
                Dim req = m
                worker = New Thread(Sub() Handle(req)) With {.IsBackground = True}
                worker.Start()
            Loop
            If worker IsNot Nothing AndAlso worker.IsAlive Then cancelled = True : CancelPg() : worker.Join()
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine("session: " & ex.ToString())
        Finally
            Try
                If engine IsNot Nothing Then engine.Dispose() Else If pg IsNot Nothing Then pg.Dispose()
            Catch
            End Try
            client.Close()
        End Try
    End Sub

    ''' <summary>Asks PostgreSQL to cancel what the session's backend is running.</summary>
    Private Sub CancelPg()
        Try
            Using c As New NpgsqlConnection(pgConnString)
                c.Open()
                Using cmd As New NpgsqlCommand("SELECT pg_cancel_backend(" & pg.ProcessID & ")", c)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Console.Error.WriteLine("cancel: " & ex.Message)
        End Try
    End Sub

    ' ---------------- login ----------------

    Private Sub PreLogin()
        ' options: VERSION, ENCRYPTION (NOT_SUP), INSTOPT, THREADID, MARS; then the data
        Dim opts As Byte()() = {New Byte() {15, 0, 7, 208, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        ' The ENCRYPTION answer is NOT_SUP whatever the client sent, since the PRELOGIN body is
        ' never read; real SQL Server can negotiate TLS, so a client that insists on encryption
        ' cannot log in here.
        Dim off = opts.Length * 5 + 1
        For i = 0 To opts.Length - 1
            out.W.Write(CByte(i)) : out.W.Write(CByte(off >> 8)) : out.W.Write(CByte(off And &HFF))
            out.W.Write(CByte(0)) : out.W.Write(CByte(opts(i).Length))
            off += opts(i).Length
        Next
        out.W.Write(CByte(&HFF))
        For Each o In opts : out.W.Write(o) : Next
        out.Flush(True)
    End Sub

    Private Function Login(ByVal p As Byte()) As Boolean
        Dim str = Function(at As Integer) Encoding.Unicode.GetString(p, BitConverter.ToUInt16(p, at), BitConverter.ToUInt16(p, at + 2) * 2)
        Dim tdsVersion = BitConverter.ToUInt32(p, 4)
        Dim packetSize = BitConverter.ToInt32(p, 8)
        ' Only SQL authentication is handled here: the user name and scrambled password fields are
        ' read, and any integrated-security data in the packet is not; real SQL Server can also
        ' carry out an SSPI exchange during login.
        Dim user = str(40)
        Dim pwBytes = New Byte(BitConverter.ToUInt16(p, 46) * 2 - 1) {}
        Dim ib = BitConverter.ToUInt16(p, 44)
        For i = 0 To pwBytes.Length - 1
            Dim x = p(ib + i) Xor &HA5
            pwBytes(i) = CByte(((x And &HF) << 4) Or (x >> 4))
        Next
        Dim password = Encoding.Unicode.GetString(pwBytes)
        Dim database = str(68)
        ' An empty database name falls back to the CBS_DB environment variable or "cbs"; real SQL
        ' Server uses the login's default database instead.
        If database = "" Then database = If(Environment.GetEnvironmentVariable("CBS_DB"), "cbs")
        Dim sb As New NpgsqlConnectionStringBuilder() With {
            .Host = If(Environment.GetEnvironmentVariable("PGHOST"), "127.0.0.1"),
            .Port = CInt(If(Environment.GetEnvironmentVariable("PGPORT"), "55432")),
            .Username = user, .Password = password, .Database = database.ToLowerInvariant(),
            .Pooling = False, .CommandTimeout = 0, .Timeout = 15, .ApplicationName = str(48)}
        pgConnString = sb.ConnectionString
        Try
            pg = New NpgsqlConnection(pgConnString)
            pg.Open()
        Catch ex As Exception
            Dim pe = TryCast(ex, PostgresException)
            If pe IsNot Nothing AndAlso pe.SqlState = "3D000" Then
                out.Message(&HAA, 4060, 1, 11, "Cannot open database """ & database & """ requested by the login. The login failed.")
            Else
                If pe Is Nothing Then Console.Error.WriteLine("login: " & ex.Message)
                out.Message(&HAA, 18456, 1, 14, "Login failed for user '" & user & "'.")
            End If
            out.Done(&HFD, 2, 0, 0) : out.Flush(True)
            Return False
        End Try
        engine = New Engine(pg) With {.Database = database}
        ' answer in the client's TDS version when it is one the stand-in speaks (7.2, 7.3, 7.4)
        Dim ver As UInteger = If(tdsVersion >= &H74000004UI, &H74000004UI, If(tdsVersion >= &H730B0003UI, &H730B0003UI, &H72090002UI))
        out.EnvChange(1, database, "master")
        out.Message(&HAB, 5701, 2, 0, "Changed database context to '" & database & "'.")
        out.EnvChangeBytes(7, TdsType.Collation, New Byte() {})
        out.EnvChange(2, "us_english", "")
        out.Message(&HAB, 5703, 1, 0, "Changed language setting to us_english.")
        out.Token(&HAD, Sub(b)
                            b.Write(CByte(1))
                            b.Write(CByte(ver >> 24)) : b.Write(CByte((ver >> 16) And &HFF)) : b.Write(CByte((ver >> 8) And &HFF)) : b.Write(CByte(ver And &HFF))
                            TdsOut.WriteB(b, "Microsoft SQL Server")
                            b.Write(New Byte() {15, 0, 7, 208})
                        End Sub)
        If packetSize < 512 OrElse packetSize > 32767 Then packetSize = 4096
        out.EnvChange(4, packetSize.ToString(), "4096")
        out.Done(&HFD, 0, 0, 0)
        out.Flush(True)
        out.PacketSize = packetSize
        Return True
    End Function

    ' ---------------- requests ----------------

    Private Sub Handle(ByVal m As Message)
        Dim sink As New TdsSink(out, Function() cancelled)
        Dim before = 0
        Try
            If (m.Status And &H18) <> 0 Then engine.ResetSession()
            before = engine.TransactionCount
            Dim r As New BinaryReader(New MemoryStream(m.Data), Encoding.Unicode)
            If m.Type = 1 OrElse m.Type = 3 OrElse m.Type = 14 Then
                Dim total = r.ReadInt32()           ' ALL_HEADERS: skipped (the transaction descriptor is the session's own)
                r.BaseStream.Position = total
            End If
            Select Case m.Type
                Case 1
                    Dim sql = Encoding.Unicode.GetString(m.Data, CInt(r.BaseStream.Position), m.Data.Length - CInt(r.BaseStream.Position))
                    If Not BulkBatch(sql, sink) Then
                        ' SchemaOnly is set whenever the batch text contains FMTONLY ON anywhere,
                        ' even in a comment or string literal, and it lasts only for this request;
                        ' real SQL Server acts only on an executed SET FMTONLY ON and keeps it as
                        ' a session setting.
                        sink.SchemaOnly = sql.IndexOf("FMTONLY ON", StringComparison.OrdinalIgnoreCase) >= 0
                        Run(sink, Sub() engine.ExecuteBatch(sql, New List(Of SqlParam)(), sink))
                    End If
                    TxnEnv(before)
                    sink.Finish(&HFD, False)
                Case 3 : Rpc(r, sink, before)
                Case 7
                    BulkLoad(m.Data, sink)
                    sink.Finish(&HFD, False)
                Case 14 : TransactionRequest(r, sink)
                Case Else
                    sink.Error(New TdsException("The stand-in does not take TDS packets of type " & m.Type & ".", 8009))
                    sink.Finish(&HFD, False)
            End Select
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
            Try : client.Close() : Catch : End Try
            Return
        Catch ex As Exception
            Console.Error.WriteLine("request: " & ex.ToString())
            Try
                sink.Error(New TdsException(ex.Message, 50000, 16))
                sink.Finish(&HFD, False)
            Catch
                Try : client.Close() : Catch : End Try
                Return
            End Try
        End Try
        Try
            out.Flush(True)
        Catch
            Try : client.Close() : Catch : End Try
        End Try
    End Sub

    ''' <summary>Runs an engine call; what it throws becomes an ERROR token (a cancel ends it quietly).</summary>
    Private Sub Run(ByVal sink As TdsSink, ByVal a As Action)
        Try
            a()
        Catch ex As OperationCanceledException
        Catch ex As TdsException
            If Not cancelled Then sink.Error(ex)
        Catch ex As PostgresException
            If Not cancelled Then sink.Error(New TdsException(ex.MessageText, 50000, 16))
        Catch ex As Exception When Not (TypeOf ex Is IOException OrElse TypeOf ex Is SocketException)
            If Not cancelled Then sink.Error(New TdsException(ex.Message, 50000, 16))
        End Try
    End Sub

    ''' <summary>ENVCHANGE begin/commit/rollback when a request opened or ended a transaction, so the
    ''' client's idea of its transaction follows the server's.</summary>
    Private Sub TxnEnv(ByVal before As Integer)
        Dim after = engine.TransactionCount
        If before = 0 AndAlso after > 0 Then
            txnId += 1 : out.EnvChangeBytes(8, BitConverter.GetBytes(txnId), New Byte() {})
        ElseIf before > 0 AndAlso after = 0 Then
            out.EnvChangeBytes(10, New Byte() {}, BitConverter.GetBytes(txnId))
        End If
    End Sub

    Private Sub TransactionRequest(ByVal r As BinaryReader, ByVal sink As TdsSink)
        Dim kind = r.ReadUInt16()
        Dim begin = (kind = 5)
        If kind = 7 OrElse kind = 8 Then
            r.ReadBytes(r.ReadByte() * 2)                           ' transaction name
            begin = r.BaseStream.Position < r.BaseStream.Length AndAlso (r.ReadByte() And 1) <> 0
            Dim ok = True
            If engine.TransactionCount > 0 Then
                Try
                    If kind = 7 Then engine.CommitTransaction() Else engine.RollbackTransaction()
                Catch ex As TdsException
                    sink.Error(ex) : ok = False
                End Try
            End If
            If ok OrElse engine.TransactionCount = 0 Then out.EnvChangeBytes(CByte(If(kind = 7, 9, 10)), New Byte() {}, BitConverter.GetBytes(txnId))
        ElseIf kind <> 5 Then
            sink.Error(New TdsException("The stand-in does not take transaction manager request " & kind & ".", 8009))
        End If
        If begin Then
            Try
                engine.BeginTransaction()
                txnId += 1 : out.EnvChangeBytes(8, BitConverter.GetBytes(txnId), New Byte() {})
            Catch ex As TdsException
                sink.Error(ex)
            End Try
        End If
        sink.Finish(&HFD, False)
    End Sub

    Private Class RpcCall
        Public Name As String
        Public Params As New List(Of SqlParam)
        Public Types As New List(Of TdsType)
    End Class

    Private Sub Rpc(ByVal r As BinaryReader, ByVal sink As TdsSink, ByVal before As Integer)
        Dim calls As New List(Of RpcCall)
        Dim len = r.BaseStream.Length
        While r.BaseStream.Position < len
            Dim c As New RpcCall()
            Dim nameLen = r.ReadUInt16()
            If nameLen = &HFFFF Then
                Dim id = r.ReadUInt16()
                ' Only procedure id 10 gets a name. Any other id, such as those real SQL Server
                ' takes for sp_prepare or sp_execute, is stored as "#id" and ends in error 2812
                ' further down.
                c.Name = If(id = 10, "sp_executesql", "#" & id)
            Else
                c.Name = Encoding.Unicode.GetString(r.ReadBytes(nameLen * 2))
            End If
            r.ReadUInt16()                                         ' option flags
            While r.BaseStream.Position < len
                Dim pnameLen = r.ReadByte()
                If pnameLen = &HFF OrElse pnameLen = &HFE OrElse pnameLen = &H80 Then Exit While   ' next RPC of the batch
                Dim pname = Encoding.Unicode.GetString(r.ReadBytes(pnameLen * 2))
                Dim status = r.ReadByte()
                Dim t = TdsType.ReadTypeInfo(r)
                c.Params.Add(New SqlParam With {.Name = If(pname = "", Nothing, pname), .SqlType = t.SqlName(), .IsOutput = (status And 1) <> 0, .Value = t.ReadValue(r)})
                c.Types.Add(t)
            End While
            calls.Add(c)
        End While
        For i = 0 To calls.Count - 1
            If cancelled Then Exit For
            Dim c = calls(i)
            Dim status = 0
            Dim outFrom = 0
            Dim name = c.Name.ToLowerInvariant()
            If name = "sp_executesql" OrElse name.EndsWith(".sp_executesql") Then
                outFrom = Math.Min(2, c.Params.Count)
                Dim args = c.Params.Skip(2).ToList()
                If c.Params.Count > 1 Then ApplyDeclarations(args, Convert.ToString(c.Params(1).Value))
                Dim stmt = If(c.Params.Count > 0, Convert.ToString(c.Params(0).Value), "")
                sink.SchemaOnly = stmt.IndexOf("FMTONLY ON", StringComparison.OrdinalIgnoreCase) >= 0
                sink.InRpc = True
                Run(sink, Sub() engine.ExecuteBatch(stmt, args, sink))
            ElseIf name = "sp_reset_connection" Then
                engine.ResetSession()
            ElseIf c.Name.StartsWith("#") Then
                sink.Error(New TdsException("The stand-in does not take RPC procedure id " & c.Name.Substring(1) & ".", 2812))
            Else
                sink.InRpc = True
                Run(sink, Sub() status = engine.ExecuteProc(c.Name, c.Params, sink))
            End If
            If cancelled Then Exit For
            sink.Flush(True)
            out.W.Write(CByte(&H79)) : out.W.Write(status)          ' RETURNSTATUS
            For k = outFrom To c.Params.Count - 1
                Dim p = c.Params(k)
                If Not p.IsOutput Then Continue For
                out.W.Write(CByte(&HAC)) : out.W.Write(CUShort(k))  ' RETURNVALUE
                TdsOut.WriteB(out.W, p.Name) : out.W.Write(CByte(1)) : out.W.Write(0) : out.W.Write(CUShort(1))
                c.Types(k).WriteTypeInfo(out.W, False)
                c.Types(k).WriteValue(out.W, p.Value)
            Next
            If i < calls.Count - 1 Then
                sink.DoneProc(True)
                out.Spill()
            End If
        Next
        TxnEnv(before)
        sink.Finish(&HFE, False)
    End Sub

    ''' <summary>sp_executesql's @params ("@p1 int,@p2 varchar(50) output"): the declared types.</summary>
    Private Shared Sub ApplyDeclarations(ByVal args As List(Of SqlParam), ByVal decl As String)
        Dim parts As New List(Of String)
        Dim depth = 0, start = 0
        For i = 0 To decl.Length - 1
            If decl(i) = "("c Then depth += 1
            If decl(i) = ")"c Then depth -= 1
            If decl(i) = ","c AndAlso depth = 0 Then parts.Add(decl.Substring(start, i - start)) : start = i + 1
        Next
        parts.Add(decl.Substring(start))
        For Each part In parts
            Dim s = part.Trim()
            Dim sp = s.IndexOfAny({" "c, ControlChars.Tab})
            If sp < 0 OrElse Not s.StartsWith("@") Then Continue For
            Dim pname = s.Substring(0, sp)
            Dim type = s.Substring(sp + 1).Trim()
            Dim low = type.ToLowerInvariant()
            If low.EndsWith(" output") Then type = type.Substring(0, type.Length - 7).Trim() Else If low.EndsWith(" out") Then type = type.Substring(0, type.Length - 4).Trim()
            For Each a In args
                If String.Equals(a.Name, pname, StringComparison.OrdinalIgnoreCase) Then a.SqlType = type
            Next
        Next
    End Sub
End Class
