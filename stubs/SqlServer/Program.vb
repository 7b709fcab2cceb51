' Stand-in for SQL Server (not the real server): the program's start.
'   dotnet SqlServer.dll [port]                                   TDS server on 127.0.0.1 (port or SQLSERVER_PORT, 1433)
'   dotnet SqlServer.dll load <db> <user> <password> <file.sql>...  runs T-SQL files (batches split on GO lines)
' PostgreSQL is found at PGHOST (127.0.0.1) / PGPORT (55432).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Function Main(ByVal args As String()) As Integer
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        If args.Length > 0 AndAlso args(0) = "load" Then Return Load(args)
        Dim port = CInt(If(args.Length > 0, args(0), If(Environment.GetEnvironmentVariable("SQLSERVER_PORT"), "1433")))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim session As New TdsSession(client)
            Dim t As New Thread(AddressOf session.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Function

    ''' <summary>The schema loader: each file's batches through the engine; stops at the first error.</summary>
    Private Function Load(ByVal args As String()) As Integer
        If args.Length < 4 Then Console.Error.WriteLine("usage: load <db> <user> <password> <file.sql>...") : Return 2
        Dim sb As New NpgsqlConnectionStringBuilder() With {
            .Host = If(Environment.GetEnvironmentVariable("PGHOST"), "127.0.0.1"),
            .Port = CInt(If(Environment.GetEnvironmentVariable("PGPORT"), "55432")),
            .Database = args(1).ToLowerInvariant(), .Username = args(2), .Password = args(3), .Pooling = False, .CommandTimeout = 0}
        Dim pg As New NpgsqlConnection(sb.ConnectionString)
        pg.Open()
        Using engine As New Engine(pg) With {.Database = args(1)}
            For Each file In args.Skip(4)
                Dim lines = IO.File.ReadAllLines(file)
                Dim batch As New StringBuilder(), startLine = 1
                For i = 0 To lines.Length
                    ' A GO line with a repeat count, which sqlcmd accepts and uses to run the
                    ' batch that many times, does not match here and is kept as batch text.
                    If i < lines.Length AndAlso Not lines(i).Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) Then
                        batch.AppendLine(lines(i)) : Continue For
                    End If
                    Dim sql = batch.ToString()
                    batch.Clear()
                    If sql.Trim() <> "" Then
                        Dim sink As New LoadSink()
                        Try
                            engine.ExecuteBatch(sql, New List(Of SqlParam)(), sink)
                        Catch ex As Exception
                            sink.Error(If(TryCast(ex, TdsException), New TdsException(If(TryCast(ex, PostgresException)?.MessageText, ex.Message))))
                        End Try
                        ' The load ends at the first failing batch, whereas sqlcmd run without -b
                        ' reports the error and goes on with the next batch.
                        If sink.Failed IsNot Nothing Then
                            Console.Error.WriteLine(Path.GetFileName(file) & " (batch at line " & startLine & "): " & sink.Failed)
                            Return 1
                        End If
                    End If
                    startLine = i + 2
                Next
                Console.WriteLine("loaded " & Path.GetFileName(file))
            Next
        End Using
        Return 0
    End Function

    Private Class LoadSink
        Implements IResultSink
        Public Failed As String
        Public Sub BeginResult(ByVal columns As IList(Of ColumnInfo), ByVal withBrowseInfo As Boolean) Implements IResultSink.BeginResult
        End Sub
        Public Sub Row(ByVal values As Object()) Implements IResultSink.Row
        End Sub
        Public Sub Done(ByVal count As Long?, ByVal inProc As Boolean) Implements IResultSink.Done
        End Sub
        Public Sub Info(ByVal message As String, ByVal number As Integer) Implements IResultSink.Info
            Console.WriteLine(message)
        End Sub
        Public Sub [Error](ByVal ex As TdsException) Implements IResultSink.Error
            If Failed Is Nothing Then Failed = "error " & ex.Number & ": " & ex.Message
        End Sub
    End Class
End Module
