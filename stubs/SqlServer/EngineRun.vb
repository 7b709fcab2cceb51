' Stand-in for SQL Server (not the real server): the batch engine's statement interpreter
' (control flow, variables, cursors, EXEC, TRY/CATCH, RAISERROR, transactions in T-SQL).
Imports System.Text.RegularExpressions
Imports Microsoft.SqlServer.TransactSql.ScriptDom

Partial Public Class Engine

    Private Enum Flow
        Normal
        Break
        [Continue]
        [Return]
    End Enum

    ''' <summary>Parses and runs T-SQL text in a scope. Text that does not parse goes to PostgreSQL whole.</summary>
    Private Sub RunText(ByVal sql As String, ByVal f As Frame)
        Dim errs As IList(Of ParseError) = Nothing
        Dim script = TryCast(parser.Parse(New IO.StringReader(sql), errs), TSqlScript)
        If errs.Count > 0 OrElse script Is Nothing Then
            ' Text that fails to parse is sent whole to PostgreSQL in this stub, whereas SQL
            ' Server rejects such a batch with a syntax error and runs none of its statements.
            ExecOne(Sub() RunData(sql, f, sql.TrimStart().StartsWith("select", StringComparison.OrdinalIgnoreCase)))
            Return
        End If
        f.Src = sql
        ' Batches come from GO separators recognised by the parser, and a RETURN in one batch
        ' skips every later batch here; SQL Server does not know GO, which only client tools split
        ' on, and a RETURN there ends only its own batch.
        For Each b In script.Batches
            If ExecList(b.Statements, f) = Flow.Return Then Exit For
        Next
    End Sub

    Private Function ExecList(ByVal list As IList(Of TSqlStatement), ByVal f As Frame) As Flow
        For Each s In list
            Dim fl = ExecOne(s, f)
            If fl <> Flow.Normal Then Return fl
        Next
        Return Flow.Normal
    End Function

    ''' <summary>Runs one statement; outside TRY an error goes to the client and the batch goes on.</summary>
    Private Function ExecOne(ByVal s As TSqlStatement, ByVal f As Frame) As Flow
        Dim fl = Flow.Normal
        ExecOne(Sub() fl = ExecStmt(s, f))
        Return fl
    End Function

    Private Sub ExecOne(ByVal a As Action)
        Try
            a()
        Catch ex As Exception When tryDepth = 0
            Report(ToTds(ex))
        End Try
    End Sub

    Private Sub Report(ByVal ex As TdsException)
        lastError = ex.Number
        If ex.Severity <= 10 Then sink.Info(ex.Message, ex.Number) Else sink.Error(ex)
    End Sub

    Private Function ExecStmt(ByVal s As TSqlStatement, ByVal f As Frame) As Flow
        Select Case True
            Case TypeOf s Is BeginEndBlockStatement
                Return ExecList(CType(s, BeginEndBlockStatement).StatementList.Statements, f)
            Case TypeOf s Is IfStatement
                Dim i = CType(s, IfStatement)
                If Cond(i.Predicate, f) Then Return ExecOne(i.ThenStatement, f)
                If i.ElseStatement IsNot Nothing Then Return ExecOne(i.ElseStatement, f)
            Case TypeOf s Is WhileStatement
                Dim w = CType(s, WhileStatement)
                Do While Cond(w.Predicate, f)
                    Dim fl = ExecOne(w.Statement, f)
                    If fl = Flow.Break Then Exit Do
                    If fl = Flow.Return Then Return fl
                Loop
            Case TypeOf s Is BreakStatement : Return Flow.Break
            Case TypeOf s Is ContinueStatement : Return Flow.Continue
            Case TypeOf s Is ReturnStatement
                Dim e = CType(s, ReturnStatement).Expression
                If f.Kind = FrameKind.Func Then
                    f.RetVal = If(e Is Nothing, DBNull.Value, Eval(e, f))
                ElseIf e IsNot Nothing Then
                    f.RetVal = Conv.Coerce(Eval(e, f), TType.Parse("int"))
                End If
                Return Flow.Return
            ' USE is accepted and ignored in this stub, so the database context never changes; SQL
            ' Server switches the current database.
            Case TypeOf s Is LabelStatement, TypeOf s Is UseStatement
            Case TypeOf s Is GoToStatement
                ' GOTO always fails in this stub with error 50000, while SQL Server supports GOTO
                ' to a label in the same batch or module.
                Throw New TdsException("GOTO is not supported by this server.", 50000)
            Case TypeOf s Is TryCatchStatement
                Return TryCatch(CType(s, TryCatchStatement), f)
            Case TypeOf s Is DeclareVariableStatement
                For Each d In CType(s, DeclareVariableStatement).Declarations
                    Dim t = TType.FromRef(d.DataType, 1)
                    Dim name = d.VariableName.Value
                    ' Declaring the same name twice is accepted here: a declaration with an
                    ' initializer replaces the variable, and one without keeps the old value. SQL
                    ' Server rejects a batch that declares a name twice, with error 134.
                    If d.Value IsNot Nothing Then
                        f.Vars(name) = New Var(name, t, Eval(d.Value, f))
                    ElseIf Not f.Vars.ContainsKey(name) Then
                        f.Vars(name) = New Var(name, t, DBNull.Value)
                    End If
                Next
            Case TypeOf s Is SetVariableStatement
                Dim sv = CType(s, SetVariableStatement)
                If sv.Expression IsNot Nothing Then
                    Assign(sv.Variable.Name, sv.AssignmentKind, Eval(sv.Expression, f), f)
                    rowCount = 1
                End If
            Case TypeOf s Is SelectStatement
                Return ExecSelect(CType(s, SelectStatement), f)
            Case TypeOf s Is PredicateSetStatement
                Dim ps = CType(s, PredicateSetStatement)
                If (ps.Options And SetOptions.NoCount) <> 0 Then noCount = ps.IsOn
                If (ps.Options And SetOptions.FmtOnly) <> 0 Then fmtOnly = ps.IsOn
                If (ps.Options And SetOptions.NoBrowsetable) <> 0 Then browse = ps.IsOn
            Case s.GetType().Name.StartsWith("Set")
                ' other SET options: accepted and ignored
            Case TypeOf s Is PrintStatement
                sink.Info(Conv.ToStr(Nz(Eval(CType(s, PrintStatement).Expression, f), "")), 0)
            Case TypeOf s Is RaiseErrorStatement
                RaiseError(CType(s, RaiseErrorStatement), f)
            Case TypeOf s Is ThrowStatement
                Dim t = CType(s, ThrowStatement)
                If t.ErrorNumber Is Nothing Then
                    ' A THROW without arguments outside a CATCH block does nothing in this stub,
                    ' whereas SQL Server rejects it.
                    If handling.Count > 0 Then Throw handling.Peek().Key
                Else
                    Throw New TdsException(Conv.ToStr(Eval(t.Message, f)), CInt(Conv.ToDec(Eval(t.ErrorNumber, f))), 16, CByte(Conv.ToDec(Eval(t.State, f))))
                End If
            Case TypeOf s Is ExecuteStatement
                ExecExecute(CType(s, ExecuteStatement).ExecuteSpecification, f)
            Case TypeOf s Is DeclareCursorStatement
                Dim dc = CType(s, DeclareCursorStatement)
                Dim name = dc.Name.Value
                cursors(name) = New Cursor With {.SelectText = f.Text(dc.CursorDefinition.Select), .Scope = f}
                If dc.CursorDefinition.Options.Any(Function(o) o.OptionKind = CursorOptionKind.Local) Then f.LocalCursors.Add(name)
            Case TypeOf s Is OpenCursorStatement
                Dim c = FindCursor(CType(s, OpenCursorStatement).Cursor)
                If c.Rows IsNot Nothing Then Throw New TdsException("The cursor is already open.", 16905)
                ' The rows are read once at OPEN and kept, so the cursor acts as a static snapshot
                ' whatever its options. SQL Server cursors that are not STATIC or INSENSITIVE can
                ' reflect changes made after OPEN.
                c.Rows = RunQuery(c.SelectText, c.Scope, Nothing) : c.Pos = -1
                rowCount = c.Rows.Count
            Case TypeOf s Is FetchCursorStatement
                Fetch(CType(s, FetchCursorStatement), f)
            Case TypeOf s Is CloseCursorStatement
                Dim c = FindCursor(CType(s, CloseCursorStatement).Cursor)
                If c.Rows Is Nothing Then Throw New TdsException("The cursor is not open.", 16917)
                c.Rows = Nothing
            Case TypeOf s Is DeallocateCursorStatement
                Dim cid = CType(s, DeallocateCursorStatement).Cursor
                FindCursor(cid)
                cursors.Remove(cid.Name.Value)
            Case TypeOf s Is BeginTransactionStatement
                BeginTransaction()
            Case TypeOf s Is CommitTransactionStatement
                CommitTransaction()
            Case TypeOf s Is RollbackTransactionStatement
                Dim nm = CType(s, RollbackTransactionStatement).Name
                If nm IsNot Nothing AndAlso tranCount > 0 AndAlso saves.Contains(nm.Value) Then
                    Raw("ROLLBACK TO SAVEPOINT " & SaveName(nm.Value))
                Else
                    RollbackTransaction()
                    saves.Clear()
                End If
            Case TypeOf s Is SaveTransactionStatement
                If tranCount = 0 Then Throw New TdsException("The SAVE TRANSACTION request has no corresponding BEGIN TRANSACTION.", 628)
                Dim nm = CType(s, SaveTransactionStatement).Name.Value
                Raw("SAVEPOINT " & SaveName(nm)) : saves.Add(nm)
            Case TypeOf s Is ProcedureStatementBody, TypeOf s Is FunctionStatementBody
                SaveModule(s, f)
            Case TypeOf s Is DropProcedureStatement, TypeOf s Is DropFunctionStatement
                DropModules(CType(s, DropObjectsStatement))
            Case Else
                If TypeOf s Is CreateTableStatement Then NoteTemp(CType(s, CreateTableStatement).SchemaObjectName, f)
                RunData(f.Text(s), f, False)
        End Select
        Return Flow.Normal
    End Function

    Private ReadOnly saves As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private Shared Function SaveName(ByVal n As String) As String
        Return """tsql_save_" & n.ToLowerInvariant().Replace("""", "") & """"
    End Function

    Private Shared Function Nz(ByVal v As Object, ByVal dflt As Object) As Object
        Return If(Conv.IsNull(v), dflt, v)
    End Function

    ''' <summary>Temp tables created in a procedure or dynamic batch are dropped when it ends.</summary>
    Private Sub NoteTemp(ByVal o As SchemaObjectName, ByVal f As Frame)
        If o IsNot Nothing AndAlso o.BaseIdentifier.Value.StartsWith("#") AndAlso f.Kind <> FrameKind.Batch Then f.TempTables.Add(o.BaseIdentifier.Value.ToLowerInvariant())
    End Sub

    Private Sub EndScope(ByVal f As Frame)
        For Each c In f.LocalCursors
            cursors.Remove(c)
        Next
        For Each t In f.TempTables
            Try
                Protect(Sub() Raw("DROP TABLE IF EXISTS """ & t.Replace("""", """""") & """"))
            Catch ex As PostgresException
            End Try
        Next
    End Sub

    Private Sub Assign(ByVal name As String, ByVal kind As AssignmentKind, ByVal v As Object, ByVal f As Frame)
        Dim x = GetVar(name, f)
        Select Case kind
            Case AssignmentKind.AddEquals : v = Conv.Arith(BinaryExpressionType.Add, x.Value, v)
            Case AssignmentKind.SubtractEquals : v = Conv.Arith(BinaryExpressionType.Subtract, x.Value, v)
            Case AssignmentKind.MultiplyEquals : v = Conv.Arith(BinaryExpressionType.Multiply, x.Value, v)
            Case AssignmentKind.DivideEquals : v = Conv.Arith(BinaryExpressionType.Divide, x.Value, v)
        End Select
        x.Value = Conv.Coerce(v, x.Type)
    End Sub

    Private Function GetVar(ByVal name As String, ByVal f As Frame) As Var
        Dim v As Var = Nothing
        If f.Vars.TryGetValue(name, v) Then Return v
        Throw New TdsException("Must declare the scalar variable """ & name & """.", 137)
    End Function

    ''' <summary>SELECT: an assignment select (SELECT @v = ...; last row wins) or a data statement.</summary>
    Private Function ExecSelect(ByVal sel As SelectStatement, ByVal f As Frame) As Flow
        Dim qs = TryCast(sel.QueryExpression, QuerySpecification)
        Dim sets = If(qs Is Nothing, New List(Of SelectSetVariable), qs.SelectElements.OfType(Of SelectSetVariable)().ToList())
        If sets.Count = 0 Then
            NoteTemp(sel.Into, f)
            RunData(f.Text(sel), f, sel.Into Is Nothing)
            Return Flow.Normal
        End If
        If fmtOnly Then Return Flow.Normal
        If qs.FromClause Is Nothing AndAlso qs.WhereClause Is Nothing Then
            Dim vals As List(Of Object) = Nothing
            Try
                vals = sets.Select(Function(sv) EvalLocal(sv.Expression, f)).ToList()
            Catch ex As NotLocal
            End Try
            If vals IsNot Nothing Then
                For i = 0 To sets.Count - 1
                    Assign(sets(i).Variable.Name, sets(i).AssignmentKind, vals(i), f)
                Next
                rowCount = 1 : lastError = 0
                Return Flow.Normal
            End If
        End If
        ' The same select with the expressions in place of the assignments, run by PostgreSQL.
        ' SELECT @s = @s + x + y ... accumulates over the rows: x and y are selected and added row by row.
        Dim parts As New List(Of List(Of ScalarExpression))
        For Each sv In sets
            Dim acc As New List(Of ScalarExpression)
            Dim e = sv.Expression
            Do While TypeOf e Is BinaryExpression AndAlso CType(e, BinaryExpression).BinaryExpressionType = BinaryExpressionType.Add
                acc.Insert(0, CType(e, BinaryExpression).SecondExpression)
                e = CType(e, BinaryExpression).FirstExpression
            Loop
            Dim self = TypeOf e Is VariableReference AndAlso String.Equals(CType(e, VariableReference).Name, sv.Variable.Name, StringComparison.OrdinalIgnoreCase)
            parts.Add(If(self AndAlso sv.AssignmentKind = AssignmentKind.Equals, acc, Nothing))
        Next
        Dim text = f.Text(sel), start = sel.StartOffset
        For i = sets.Count - 1 To 0 Step -1
            Dim sv = sets(i)
            Dim cols = If(parts(i) Is Nothing, f.Text(sv.Expression), String.Join(", ", parts(i).Select(Function(x) f.Text(x))))
            text = text.Substring(0, sv.StartOffset - start) & cols & text.Substring(sv.StartOffset - start + sv.FragmentLength)
        Next
        Dim rows = RunQuery(text, f, Nothing)
        For r = 0 To rows.Count - 1
            If r < rows.Count - 1 AndAlso parts.All(Function(x) x Is Nothing) Then Continue For
            Dim k = 0
            For i = 0 To sets.Count - 1
                If parts(i) Is Nothing Then
                    If r = rows.Count - 1 Then Assign(sets(i).Variable.Name, sets(i).AssignmentKind, rows(r)(k), f)
                    k += 1
                Else
                    Dim v = GetVar(sets(i).Variable.Name, f).Value
                    For Each x In parts(i)
                        v = Conv.Arith(BinaryExpressionType.Add, v, rows(r)(k)) : k += 1
                    Next
                    Assign(sets(i).Variable.Name, AssignmentKind.Equals, v, f)
                End If
            Next
        Next
        rowCount = rows.Count : lastError = 0
        Return Flow.Normal
    End Function

    Private Function TryCatch(ByVal tc As TryCatchStatement, ByVal f As Frame) As Flow
        Dim caught As TdsException = Nothing
        Dim fl As Flow
        tryDepth += 1
        Try
            fl = ExecList(tc.TryStatements.Statements, f)
        Catch ex As Exception
            caught = ToTds(ex)
        Finally
            tryDepth -= 1
        End Try
        If caught Is Nothing Then Return fl
        lastError = caught.Number
        handling.Push(New KeyValuePair(Of TdsException, String)(caught, f.ProcName))
        Try
            Return ExecList(tc.CatchStatements.Statements, f)
        Finally
            handling.Pop()
        End Try
    End Function

    Private Sub RaiseError(ByVal r As RaiseErrorStatement, ByVal f As Frame)
        Dim msg = Eval(r.FirstParameter, f)
        Dim sev = CInt(Conv.ToDec(Nz(Eval(r.SecondParameter, f), 16)))
        Dim state = CInt(Conv.ToDec(Nz(Eval(r.ThirdParameter, f), 1)))
        Dim args = r.OptionalParameters.Select(Function(p) Eval(p, f)).ToList()
        Dim number = 50000
        Dim msgText As String
        If Conv.IsNum(msg) Then
            number = CInt(Conv.ToDec(msg))
            ' A numeric first argument becomes error number and the fixed text "Error N raised."
            ' here, while SQL Server takes the message text for that number from sys.messages and
            ' fills in its placeholders.
            msgText = "Error " & number & " raised."
        Else
            Dim k = 0
            msgText = Regex.Replace(Conv.ToStr(Nz(msg, "")), "%%|%[-+ 0#]*(\d+|\*)?(\.\d+)?(I64|h|l)?[disuoxX]",
                Function(m As Match) As String
                    If m.Value = "%%" Then Return "%"
                    If k >= args.Count Then Return "(null)"
                    k += 1
                    Return If(Conv.IsNull(args(k - 1)), "(null)", Conv.ToStr(args(k - 1)))
                End Function)
        End If
        If sev >= 11 Then Throw New TdsException(msgText, number, CByte(Math.Max(0, Math.Min(25, sev))), CByte(Math.Max(0, Math.Min(255, state))))
        sink.Info(msgText, number)
    End Sub

    ' ---- cursors ----

    Private Function FindCursor(ByVal id As CursorId) As Cursor
        Dim c As Cursor = Nothing
        If cursors.TryGetValue(id.Name.Value, c) Then Return c
        Throw New TdsException("A cursor with the name '" & id.Name.Value & "' does not exist.", 16916)
    End Function

    Private Sub Fetch(ByVal fc As FetchCursorStatement, ByVal f As Frame)
        Dim c = FindCursor(fc.Cursor)
        If c.Rows Is Nothing Then Throw New TdsException("The cursor is not open.", 16917)
        ' Every fetch orientation is allowed on every cursor here; SQL Server only allows FETCH
        ' NEXT on a forward-only cursor and raises an error for the others.
        Dim o = If(fc.FetchType Is Nothing, FetchOrientation.Next, fc.FetchType.Orientation)
        Select Case o
            Case FetchOrientation.First : c.Pos = 0
            Case FetchOrientation.Last : c.Pos = c.Rows.Count - 1
            Case FetchOrientation.Prior : c.Pos = Math.Max(-1, c.Pos - 1)
            Case FetchOrientation.Absolute : c.Pos = CInt(Conv.ToDec(Eval(fc.FetchType.RowOffset, f))) - 1
            Case FetchOrientation.Relative : c.Pos += CInt(Conv.ToDec(Eval(fc.FetchType.RowOffset, f)))
            Case Else : c.Pos = Math.Min(c.Rows.Count, c.Pos + 1)
        End Select
        If c.Pos < 0 OrElse c.Pos >= c.Rows.Count Then
            fetchStatus = -1
            Return
        End If
        Dim row = c.Rows(c.Pos)
        If fc.IntoVariables.Count > 0 Then
            If fc.IntoVariables.Count <> row.Length Then Throw New TdsException("Cursor Fetch: The number of variables declared in the INTO list must match that of selected columns.", 16924)
            For i = 0 To row.Length - 1
                Assign(fc.IntoVariables(i).Name, AssignmentKind.Equals, row(i), f)
            Next
        End If
        fetchStatus = 0 : rowCount = 1
    End Sub

    ' ---- EXEC ----

    Private Sub ExecExecute(ByVal spec As ExecuteSpecification, ByVal f As Frame)
        If fmtOnly Then Return
        Dim strs = TryCast(spec.ExecutableEntity, ExecutableStringList)
        If strs IsNot Nothing Then
            RunDynamic(String.Concat(strs.Strings.Select(Function(x) Conv.ToStr(Nz(Eval(x, f), "")))), "", New List(Of Arg), FrameKind.Dynamic)
            Return
        End If
        Dim pr = CType(spec.ExecutableEntity, ExecutableProcedureReference)
        Dim nm As String
        If pr.ProcedureReference.ProcedureReference IsNot Nothing Then
            nm = pr.ProcedureReference.ProcedureReference.Name.BaseIdentifier.Value
        Else
            nm = Conv.ToStr(GetVar(pr.ProcedureReference.ProcedureVariable.Name, f).Value)
        End If
        Dim args As New List(Of Arg)
        For Each p In pr.Parameters
            Dim a As New Arg With {.Name = If(p.Variable Is Nothing, Nothing, p.Variable.Name), .IsOutput = p.IsOutput}
            If TypeOf p.ParameterValue Is DefaultLiteral Then a.IsDefault = True Else a.Value = Eval(p.ParameterValue, f)
            args.Add(a)
        Next
        Dim status As Object
        If BareName(nm) = "sp_executesql" Then
            If args.Count = 0 Then Throw New TdsException("Procedure expects parameter '@statement'.", 201)
            RunDynamic(Conv.ToStr(Nz(args(0).Value, "")), If(args.Count > 1, Conv.ToStr(Nz(args(1).Value, "")), ""), args.Skip(2).ToList(), FrameKind.Dynamic)
            status = 0
        Else
            Dim m = LoadModule(nm)
            If m Is Nothing OrElse m.IsFunc Then Throw New TdsException("Could not find stored procedure '" & nm & "'.", 2812)
            status = RunModule(m, args)
        End If
        For i = 0 To pr.Parameters.Count - 1
            Dim pv = TryCast(pr.Parameters(i).ParameterValue, VariableReference)
            If args(i).IsOutput AndAlso pv IsNot Nothing Then Assign(pv.Name, AssignmentKind.Equals, args(i).Value, f)
        Next
        If spec.Variable IsNot Nothing Then Assign(spec.Variable.Name, AssignmentKind.Equals, status, f)
    End Sub

    ''' <summary>EXEC(@sql) and sp_executesql: a new scope with the declared parameters.</summary>
    Private Sub RunDynamic(ByVal sql As String, ByVal decl As String, ByVal args As List(Of Arg), ByVal kind As FrameKind)
        Dim f As New Frame(kind, sql)
        Dim names As New List(Of String)
        For Each d In SplitTop(decl)
            Dim m = Regex.Match(d.Trim(), "^(@[\w@#$]+)\s+(?:AS\s+)?(.+?)(?:\s*=\s*(.+?))?(\s+(?:OUTPUT|OUT))?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not m.Success Then Throw New TdsException("Incorrect syntax in the parameter declarations of sp_executesql.", 102)
            Dim v As Object = DBNull.Value
            If m.Groups(3).Success Then v = Regex.Replace(m.Groups(3).Value.Trim(), "^N?'(.*)'$", "$1")
            f.Vars(m.Groups(1).Value) = New Var(m.Groups(1).Value, TType.Parse(m.Groups(2).Value, 30), v)
            names.Add(m.Groups(1).Value)
        Next
        For i = 0 To args.Count - 1
            Dim nm = If(args(i).Name, If(i < names.Count, names(i), Nothing))
            If nm Is Nothing OrElse Not f.Vars.ContainsKey(nm) Then Throw New TdsException("Parameter '" & If(nm, "#" & (i + 1)) & "' was not declared for sp_executesql.", 8145)
            If Not args(i).IsDefault Then f.Vars(nm).Value = Conv.Coerce(args(i).Value, f.Vars(nm).Type)
            args(i).Name = nm
        Next
        Dim savedNoCount = noCount
        nestLevel += 1
        Try
            If nestLevel > 32 Then Throw New TdsException("Maximum stored procedure, function, trigger, or view nesting level exceeded (limit 32).", 217)
            RunText(sql, f)
            For Each a In args.Where(Function(x) x.IsOutput)
                a.Value = f.Vars(a.Name).Value
            Next
        Finally
            nestLevel -= 1
            noCount = savedNoCount
            EndScope(f)
        End Try
    End Sub

    ''' <summary>Splits at commas outside parentheses and quotes.</summary>
    Private Shared Function SplitTop(ByVal s As String) As List(Of String)
        Dim r As New List(Of String)
        If String.IsNullOrWhiteSpace(s) Then Return r
        Dim depth = 0, q = False, st = 0
        For i = 0 To s.Length - 1
            Dim c = s(i)
            If c = "'"c Then q = Not q
            If q Then Continue For
            If c = "("c Then depth += 1
            If c = ")"c Then depth -= 1
            If c = ","c AndAlso depth = 0 Then r.Add(s.Substring(st, i - st)) : st = i + 1
        Next
        r.Add(s.Substring(st))
        Return r
    End Function

    ''' <summary>Runs a stored procedure or function with its parameters; returns RETURN's value.</summary>
    Private Function RunModule(ByVal m As ModuleDef, ByVal args As List(Of Arg)) As Object
        Dim f As New Frame(If(m.IsFunc, FrameKind.Func, FrameKind.Proc), m.Text) With {.ProcName = m.Name}
        Dim bound(args.Count - 1) As Boolean
        For i = 0 To m.Params.Count - 1
            Dim p = m.Params(i)
            Dim pn = p.VariableName.Value
            Dim k = args.FindIndex(Function(a) a.Name IsNot Nothing AndAlso String.Equals(a.Name, pn, StringComparison.OrdinalIgnoreCase))
            If k < 0 AndAlso i < args.Count AndAlso args(i).Name Is Nothing Then k = i
            Dim t = TType.FromRef(p.DataType, 1)
            If k >= 0 AndAlso Not args(k).IsDefault Then
                f.Vars(pn) = New Var(pn, t, args(k).Value)
            ElseIf p.Value IsNot Nothing Then
                f.Vars(pn) = New Var(pn, t, Eval(p.Value, f))
            Else
                Throw New TdsException(If(m.IsFunc, "An insufficient number of arguments were supplied for the procedure or function " & m.Name & ".",
                                          "Procedure or function '" & m.Name & "' expects parameter '" & pn & "', which was not supplied."), If(m.IsFunc, 313, 201))
            End If
            If k >= 0 Then bound(k) = True : args(k).Name = pn
        Next
        For i = 0 To args.Count - 1
            If Not bound(i) Then Throw New TdsException(If(args(i).Name, "#" & (i + 1)) & " is not a parameter for procedure " & m.Name & ".", 8145)
        Next
        Dim savedNoCount = noCount, startTran = tranCount
        nestLevel += 1
        Try
            If nestLevel > 32 Then Throw New TdsException("Maximum stored procedure, function, trigger, or view nesting level exceeded (limit 32).", 217)
            ExecList(m.Body, f)
        Finally
            nestLevel -= 1
            noCount = savedNoCount
            EndScope(f)
        End Try
        For Each a In args.Where(Function(x) x.IsOutput)
            a.Value = f.Vars(a.Name).Value
        Next
        If m.IsFunc Then Return Conv.Coerce(f.RetVal, m.RetType)
        If tranCount <> startTran AndAlso Not m.IsFunc Then
            Dim ex As New TdsException("Transaction count after EXECUTE indicates a mismatching number of BEGIN and COMMIT statements. Previous count = " & startTran & ", current count = " & tranCount & ".", 266)
            If tryDepth > 0 Then Throw ex
            Report(ex)
        End If
        Return If(f.RetVal, 0)
    End Function
End Class
