' Stand-in for SQL Server (not the real server): the batch engine. It runs T-SQL batches and
' procedures statement by statement on one PostgreSQL session, handing each data statement to
' the rewrite (Rewrite.ToPostgres) and its results to the TDS layer through an IResultSink.
' Variables, control flow, cursors, procedures and transactions live here; PostgreSQL evaluates
' what the engine cannot evaluate itself. Procedures and functions created at run time are kept
' in tsql.procs (see Setup) and run from their own T-SQL text.
Imports Microsoft.SqlServer.TransactSql.ScriptDom

Partial Public Class Engine
    Implements IDisposable

    Private ReadOnly pg As NpgsqlConnection
    Private sink As IResultSink
    Private tranCount As Integer
    Private noCount, fmtOnly, browse As Boolean
    Private rowCount As Long
    Private lastError As Integer
    Private fetchStatus As Integer = -1
    Private tryDepth, nestLevel As Integer
    Private ReadOnly handling As New Stack(Of KeyValuePair(Of TdsException, String))   ' errors being handled in CATCH, with their procedure
    Private ReadOnly cursors As New Dictionary(Of String, Cursor)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly parser As New TSql160Parser(True)

    Public Sub New(ByVal connection As NpgsqlConnection)
        pg = connection
    End Sub

    ''' <summary>The database the client logged in to.</summary>
    Public Property Database As String

    ''' <summary>Runs a batch (SQL batch packet, or sp_executesql's @stmt with its parameters).
    ''' OUTPUT parameters get their new values in SqlParam.Value.</summary>
    Public Sub ExecuteBatch(ByVal sql As String, ByVal params As IList(Of SqlParam), ByVal sink As IResultSink)
        Me.sink = sink
        EnsureSetup()
        Dim dyn = params IsNot Nothing AndAlso params.Count > 0
        Dim f As New Frame(If(dyn, FrameKind.Dynamic, FrameKind.Batch), sql)
        Dim savedNoCount = noCount
        Try
            If dyn Then
                For Each p In params
                    f.Vars(ParamName(p.Name)) = New Var(ParamName(p.Name), TType.Parse(p.SqlType, 30), p.Value)
                Next
            End If
            RunText(sql, f)
            If dyn Then
                For Each p In params.Where(Function(x) x.IsOutput)
                    p.Value = f.Vars(ParamName(p.Name)).Value
                Next
            End If
        Catch ex As Exception
            Report(ToTds(ex))
        Finally
            If dyn Then noCount = savedNoCount
            EndScope(f)
        End Try
    End Sub

    ''' <summary>Runs a stored procedure called by name (RPC or EXEC); returns its RETURN status.
    ''' OUTPUT parameters get their new values in SqlParam.Value.</summary>
    Public Function ExecuteProc(ByVal name As String, ByVal params As IList(Of SqlParam), ByVal sink As IResultSink) As Integer
        Me.sink = sink
        EnsureSetup()
        params = If(params, New List(Of SqlParam))
        If BareName(name) = "sp_executesql" Then
            Dim rest = params.Skip(If(params.Count > 1, 2, 1)).ToList()
            Dim stmt = If(params.Count > 0, Conv.ToStr(params(0).Value), "")
            Dim decl = If(params.Count > 1, Conv.ToStr(params(1).Value), "")
            Dim args = rest.Select(Function(p) New Arg With {.Name = ParamName(p.Name), .Value = p.Value, .IsOutput = p.IsOutput}).ToList()
            Try
                RunDynamic(stmt, decl, args, FrameKind.Dynamic)
            Catch ex As Exception
                Report(ToTds(ex))
            End Try
            For i = 0 To rest.Count - 1
                If rest(i).IsOutput Then rest(i).Value = args(i).Value
            Next
            Return 0
        End If
        Dim m = LoadModule(name)
        If m Is Nothing OrElse m.IsFunc Then Throw New TdsException("Could not find stored procedure '" & name & "'.", 2812)
        Dim cargs = params.Select(Function(p) New Arg With {.Name = ParamName(p.Name), .Value = p.Value, .IsOutput = p.IsOutput}).ToList()
        Dim status As Object = 0
        Try
            status = RunModule(m, cargs)
        Catch ex As Exception
            Report(ToTds(ex))
        End Try
        For i = 0 To params.Count - 1
            If params(i).IsOutput Then params(i).Value = cargs(i).Value
        Next
        Return If(Conv.IsNull(status), 0, CInt(status))
    End Function

    ''' <summary>Transaction manager requests of the client (and BEGIN TRAN / COMMIT / ROLLBACK).</summary>
    Public Sub BeginTransaction()
        EnsureSetup()
        If tranCount = 0 Then Raw("BEGIN")
        tranCount += 1
    End Sub
    Public Sub CommitTransaction()
        If tranCount = 0 Then Throw New TdsException("The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3902)
        tranCount -= 1
        If tranCount = 0 Then Raw("COMMIT")
    End Sub
    Public Sub RollbackTransaction()
        If tranCount = 0 Then Throw New TdsException("The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3903)
        tranCount = 0
        Raw("ROLLBACK")
    End Sub
    ''' <summary>@@TRANCOUNT.</summary>
    Public ReadOnly Property TransactionCount As Integer
        Get
            Return tranCount
        End Get
    End Property

    ''' <summary>A pooled connection's reset: roll back, drop temp tables, clear session settings.</summary>
    Public Sub ResetSession()
        If tranCount > 0 Then
            tranCount = 0
            Raw("ROLLBACK")
        End If
        Raw("DISCARD TEMP")
        cursors.Clear() : handling.Clear() : saves.Clear()
        noCount = False : fmtOnly = False : browse = False
        rowCount = 0 : lastError = 0 : fetchStatus = -1 : tryDepth = 0 : nestLevel = 0
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        pg.Dispose()
    End Sub

    ' ---- procedures and functions kept in tsql.procs ----

    ''' <summary>A procedure or function parsed from its stored text.</summary>
    Private Class ModuleDef
        Public Name As String
        Public IsFunc As Boolean
        Public Text As String
        Public Params As IList(Of ProcedureParameter)
        Public Body As IList(Of TSqlStatement)
        Public RetType As TType
    End Class

    Private Shared ReadOnly setupDone As New HashSet(Of String)
    Private Shared ReadOnly modules As New Dictionary(Of String, ModuleDef)
    Private Shared ReadOnly funcs As New Dictionary(Of String, HashSet(Of String))

    Private Shared ReadOnly SetupSql As String() = {
        "CREATE SCHEMA IF NOT EXISTS tsql",
        "CREATE TABLE IF NOT EXISTS tsql.procs (name text PRIMARY KEY, type char(2) NOT NULL, id int NOT NULL, definition text NOT NULL, crdate timestamp(3) NOT NULL DEFAULT localtimestamp)",
        "CREATE COLLATION IF NOT EXISTS tsql.ci (provider = icu, locale = 'und-u-ks-level2', deterministic = false)",
        "CREATE OR REPLACE VIEW public.sysobjects AS " &
        "SELECT c.relname::varchar(128) COLLATE tsql.ci AS name, c.oid::int AS id, (CASE c.relkind WHEN 'v' THEN 'V' ELSE 'U' END)::char(2) COLLATE tsql.ci AS xtype, " &
        "(CASE c.relkind WHEN 'v' THEN 'V' ELSE 'U' END)::char(2) COLLATE tsql.ci AS type, 1::smallint AS uid, 0 AS parent_obj, localtimestamp(3) AS crdate " &
        "FROM pg_class c JOIN pg_namespace s ON s.oid = c.relnamespace WHERE c.relkind IN ('r','v','p','m','f') " &
        "AND s.nspname NOT IN ('pg_catalog','information_schema','tsql') AND s.nspname NOT LIKE 'pg_toast%' AND s.nspname NOT LIKE 'pg_temp%' " &
        "UNION ALL SELECT name::varchar(128) COLLATE tsql.ci, id, type COLLATE tsql.ci, type COLLATE tsql.ci, 1::smallint, 0, crdate FROM tsql.procs",
        "CREATE OR REPLACE FUNCTION public.object_id(p text) RETURNS int LANGUAGE sql STABLE AS $f$ " &
        "SELECT COALESCE((SELECT c.oid::int FROM pg_class c WHERE c.relname IN (x.n, lower(x.n)) AND c.relkind IN ('r','v','p','m','f') AND pg_table_is_visible(c.oid) LIMIT 1), " &
        "(SELECT id FROM tsql.procs WHERE name = lower(x.n))) FROM (SELECT regexp_replace(replace(replace(btrim(p), '[', ''), ']', ''), '^.*\.', '') AS n) x $f$",
        "CREATE OR REPLACE FUNCTION public.objectproperty(i int, p text) RETURNS int LANGUAGE sql STABLE AS $f$ SELECT CASE lower(p) " &
        "WHEN 'isusertable' THEN (SELECT count(*)::int FROM pg_class WHERE oid::int = i AND relkind IN ('r','p')) " &
        "WHEN 'isview' THEN (SELECT count(*)::int FROM pg_class WHERE oid::int = i AND relkind = 'v') " &
        "WHEN 'isprocedure' THEN (SELECT count(*)::int FROM tsql.procs WHERE id = i AND type = 'P') " &
        "WHEN 'isscalarfunction' THEN (SELECT count(*)::int FROM tsql.procs WHERE id = i AND type = 'FN') END $f$"}

    ''' <summary>Once per database: the engine's own catalog (tsql.procs, sysobjects, object_id, objectproperty).</summary>
    Private Sub EnsureSetup()
        Dim db = pg.Database
        SyncLock setupDone
            If setupDone.Contains(db) Then Return
            For Each s In SetupSql
                Try
                    Raw(s)
                Catch ex As PostgresException
                End Try
            Next
            Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Using cmd As New NpgsqlCommand("SELECT name FROM tsql.procs WHERE type = 'FN'", pg), r = cmd.ExecuteReader()
                While r.Read() : names.Add(r.GetString(0)) : End While
            End Using
            funcs(db) = names
            setupDone.Add(db)
        End SyncLock
    End Sub

    ''' <summary>An RPC parameter's name as T-SQL names it (blanks trimmed, with its @); Nothing if positional.</summary>
    Private Shared Function ParamName(ByVal n As String) As String
        If String.IsNullOrWhiteSpace(n) Then Return Nothing
        n = n.Trim()
        Return If(n.StartsWith("@"), n, "@" & n)
    End Function

    Private Shared Function BareName(ByVal name As String) As String
        name = name.Replace("[", "").Replace("]", "").Trim()
        Return name.Substring(name.LastIndexOf("."c) + 1).ToLowerInvariant()
    End Function

    Private Function FuncNames() As HashSet(Of String)
        SyncLock setupDone
            Return funcs(pg.Database)
        End SyncLock
    End Function

    Private Function LoadModule(ByVal name As String) As ModuleDef
        ' The key keeps only the database and the lowercased name after the last dot. So
        ' procedures with the same name in two schemas share one cache entry and one tsql.procs
        ' row. SQL Server keeps each schema's object apart.
        Dim key = pg.Database & "|" & BareName(name)
        SyncLock setupDone
            If modules.ContainsKey(key) Then Return modules(key)
        End SyncLock
        Dim rows = RunQuery("SELECT definition FROM tsql.procs WHERE name = @n", New Frame(FrameKind.Batch, ""),
                            New Dictionary(Of String, Var)(StringComparer.OrdinalIgnoreCase) From {{"@n", New Var("@n", TType.Parse("varchar(200)"), BareName(name))}}, True)
        If rows.Count = 0 Then Return Nothing
        Dim text = CStr(rows(0)(0))
        Dim errs As IList(Of ParseError) = Nothing
        Dim script = CType(parser.Parse(New IO.StringReader(text), errs), TSqlScript)
        If errs.Count > 0 Then Throw New TdsException("Stored module '" & name & "' does not parse: " & errs(0).Message, 102)
        Dim st = script.Batches(0).Statements(0)
        Dim m As New ModuleDef With {.Name = BareName(name), .Text = text}
        If TypeOf st Is ProcedureStatementBody Then
            Dim p = CType(st, ProcedureStatementBody)
            m.Params = p.Parameters : m.Body = If(p.StatementList Is Nothing, New List(Of TSqlStatement), p.StatementList.Statements)
        Else
            Dim fn = CType(st, FunctionStatementBody)
            m.IsFunc = True : m.Params = fn.Parameters : m.Body = fn.StatementList.Statements
            Dim rt = TryCast(fn.ReturnType, ScalarFunctionReturnType)
            m.RetType = If(rt Is Nothing, TType.Parse("sql_variant"), TType.FromRef(rt.DataType, 1))
        End If
        SyncLock setupDone
            modules(key) = m
        End SyncLock
        Return m
    End Function

    ''' <summary>CREATE / ALTER PROCEDURE or FUNCTION: keeps the statement's text.</summary>
    Private Sub SaveModule(ByVal s As TSqlStatement, ByVal f As Frame)
        Dim isFunc = TypeOf s Is FunctionStatementBody
        Dim obj = If(isFunc, CType(s, FunctionStatementBody).Name, CType(s, ProcedureStatementBody).ProcedureReference.Name)
        Dim name = BareName(obj.BaseIdentifier.Value)
        Dim typ = If(isFunc, "FN", "P")
        Dim sql As String
        If TypeOf s Is CreateProcedureStatement OrElse TypeOf s Is CreateFunctionStatement Then
            ' The object id is hashtext of the bare name, so it comes from the name alone and two
            ' names can get the same id. SQL Server assigns object ids rather than deriving them
            ' from names.
            sql = "INSERT INTO tsql.procs (name, type, id, definition) VALUES (@n, @t, hashtext(@n), @d) ON CONFLICT (name) DO NOTHING"
        ElseIf TypeOf s Is AlterProcedureStatement OrElse TypeOf s Is AlterFunctionStatement Then
            sql = "UPDATE tsql.procs SET definition = @d, type = @t WHERE name = @n"
        Else
            sql = "INSERT INTO tsql.procs (name, type, id, definition) VALUES (@n, @t, hashtext(@n), @d) ON CONFLICT (name) DO UPDATE SET definition = excluded.definition, type = excluded.type"
        End If
        Dim n = ExecCatalog(sql, name, typ, f.Text(s))
        If n = 0 AndAlso sql.StartsWith("INSERT") Then Throw New TdsException("There is already an object named '" & obj.BaseIdentifier.Value & "' in the database.", 2714)
        If n = 0 Then Throw New TdsException("Invalid object name '" & obj.BaseIdentifier.Value & "'.", 208)
        Forget(name, isFunc, True)
    End Sub

    Private Sub DropModules(ByVal d As DropObjectsStatement)
        Dim isFunc = TypeOf d Is DropFunctionStatement
        For Each o In d.Objects
            Dim name = BareName(o.BaseIdentifier.Value)
            If ExecCatalog("DELETE FROM tsql.procs WHERE name = @n AND type = @t", name, If(isFunc, "FN", "P"), "") = 0 AndAlso Not d.IsIfExists Then
                Throw New TdsException("Cannot drop the " & If(isFunc, "function", "procedure") & " '" & o.BaseIdentifier.Value & "', because it does not exist or you do not have permission.", 3701)
            End If
            Forget(name, isFunc, False)
        Next
    End Sub

    Private Function ExecCatalog(ByVal sql As String, ByVal name As String, ByVal typ As String, ByVal def As String) As Integer
        Dim n = 0
        Protect(Sub()
                    Using cmd As New NpgsqlCommand(sql, pg)
                        cmd.Parameters.AddWithValue("n", name) : cmd.Parameters.AddWithValue("t", typ) : cmd.Parameters.AddWithValue("d", def)
                        n = cmd.ExecuteNonQuery()
                    End Using
                End Sub)
        Return n
    End Function

    Private Sub Forget(ByVal name As String, ByVal isFunc As Boolean, ByVal exists As Boolean)
        SyncLock setupDone
            modules.Remove(pg.Database & "|" & name)
            If isFunc AndAlso exists Then funcs(pg.Database).Add(name)
            If isFunc AndAlso Not exists Then funcs(pg.Database).Remove(name)
        End SyncLock
    End Sub

    ' ---- PostgreSQL session and transactions ----

    Private Sub Raw(ByVal sql As String)
        Using cmd As New NpgsqlCommand(sql, pg)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Runs a PostgreSQL action; inside a transaction under a savepoint, so that a failed
    ''' statement does not doom the transaction (SQL Server's statement-level rollback).</summary>
    Private Sub Protect(ByVal action As Action)
        If tranCount = 0 Then
            action()
            Return
        End If
        Raw("SAVEPOINT tsql_stmt")
        Try
            action()
        Catch ex As PostgresException When ex.SqlState = "40P01" OrElse ex.SqlState = "40001"
            ' a deadlock victim's transaction is rolled back whole, as in SQL Server
            tranCount = 0
            Raw("ROLLBACK")
            Throw
        Catch
            Raw("ROLLBACK TO SAVEPOINT tsql_stmt")
            Raw("RELEASE SAVEPOINT tsql_stmt")
            Throw
        End Try
        Raw("RELEASE SAVEPOINT tsql_stmt")
    End Sub
End Class
