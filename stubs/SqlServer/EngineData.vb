' Stand-in for SQL Server (not the real server): the batch engine's expressions and data
' statements: what it evaluates itself, what it sends to PostgreSQL (through Rewrite.ToPostgres,
' with the T-SQL variables bound as parameters), result sets and errors.
Imports System.Text.RegularExpressions
Imports Microsoft.SqlServer.TransactSql.ScriptDom
Imports NpgsqlTypes

Partial Public Class Engine

    ' ---- expressions: the engine's own evaluator first, PostgreSQL for the rest ----

    Private Function Eval(ByVal e As ScalarExpression, ByVal f As Frame) As Object
        Try
            Return EvalLocal(e, f)
        Catch ex As NotLocal
        End Try
        Dim rows = RunQuery("SELECT " & f.Text(e), f, Nothing)
        Return If(rows.Count = 0, DBNull.Value, rows(0)(0))
    End Function

    Private Function Cond(ByVal b As BooleanExpression, ByVal f As Frame) As Boolean
        Try
            Dim r = CondLocal(b, f)
            Return r.HasValue AndAlso r.Value
        Catch ex As NotLocal
        End Try
        Dim rows = RunQuery("SELECT CASE WHEN " & f.Text(b) & " THEN 1 ELSE 0 END", f, Nothing)
        Return rows.Count > 0 AndAlso Not Conv.IsNull(rows(0)(0)) AndAlso Conv.ToDec(rows(0)(0)) = 1D
    End Function

    Private Function CondLocal(ByVal b As BooleanExpression, ByVal f As Frame) As Boolean?
        Select Case True
            Case TypeOf b Is BooleanParenthesisExpression
                Return CondLocal(CType(b, BooleanParenthesisExpression).Expression, f)
            Case TypeOf b Is BooleanNotExpression
                Dim r = CondLocal(CType(b, BooleanNotExpression).Expression, f)
                If r.HasValue Then Return Not r.Value
                Return Nothing
            Case TypeOf b Is BooleanBinaryExpression
                Dim bb = CType(b, BooleanBinaryExpression)
                Dim isAnd = bb.BinaryExpressionType = BooleanBinaryExpressionType.And
                Dim l = CondLocal(bb.FirstExpression, f)
                If l.HasValue AndAlso l.Value <> isAnd Then Return l.Value
                Dim r = CondLocal(bb.SecondExpression, f)
                If r.HasValue AndAlso r.Value <> isAnd Then Return r.Value
                If l.HasValue AndAlso r.HasValue Then Return isAnd
                Return Nothing
            Case TypeOf b Is BooleanComparisonExpression
                Dim c = CType(b, BooleanComparisonExpression)
                Dim r = Conv.Compare(EvalLocal(c.FirstExpression, f), EvalLocal(c.SecondExpression, f))
                If Not r.HasValue Then Return Nothing
                Select Case c.ComparisonType
                    Case BooleanComparisonType.Equals : Return r.Value = 0
                    Case BooleanComparisonType.NotEqualToBrackets, BooleanComparisonType.NotEqualToExclamation : Return r.Value <> 0
                    Case BooleanComparisonType.GreaterThan : Return r.Value > 0
                    Case BooleanComparisonType.LessThan : Return r.Value < 0
                    Case BooleanComparisonType.GreaterThanOrEqualTo, BooleanComparisonType.NotLessThan : Return r.Value >= 0
                    Case BooleanComparisonType.LessThanOrEqualTo, BooleanComparisonType.NotGreaterThan : Return r.Value <= 0
                End Select
            Case TypeOf b Is BooleanIsNullExpression
                Dim n = CType(b, BooleanIsNullExpression)
                Return Conv.IsNull(EvalLocal(n.Expression, f)) <> n.IsNot
            Case TypeOf b Is BooleanTernaryExpression
                Dim t = CType(b, BooleanTernaryExpression)
                Dim v = EvalLocal(t.FirstExpression, f)
                Dim lo = Conv.Compare(v, EvalLocal(t.SecondExpression, f)), hi = Conv.Compare(v, EvalLocal(t.ThirdExpression, f))
                If Not lo.HasValue OrElse Not hi.HasValue Then Return Nothing
                Return (lo.Value >= 0 AndAlso hi.Value <= 0) = (t.TernaryExpressionType = BooleanTernaryExpressionType.Between)
            Case TypeOf b Is InPredicate
                Dim ip = CType(b, InPredicate)
                If ip.Subquery IsNot Nothing Then Exit Select
                Dim v = EvalLocal(ip.Expression, f)
                Dim found = False, unknown = False
                For Each x In ip.Values
                    Dim r = Conv.Compare(v, EvalLocal(x, f))
                    If Not r.HasValue Then unknown = True Else If r.Value = 0 Then found = True
                Next
                If found Then Return Not ip.NotDefined
                If unknown Then Return Nothing
                Return ip.NotDefined
        End Select
        Throw New NotLocal
    End Function

    Private Function EvalLocal(ByVal e As ScalarExpression, ByVal f As Frame) As Object
        Select Case True
            Case TypeOf e Is IntegerLiteral
                Dim s = CType(e, Literal).Value, i As Integer
                If Integer.TryParse(s, i) Then Return i
                Return Decimal.Parse(s, Conv.Inv)
            Case TypeOf e Is NumericLiteral : Return Decimal.Parse(CType(e, Literal).Value, Globalization.NumberStyles.Float, Conv.Inv)
            Case TypeOf e Is RealLiteral : Return Double.Parse(CType(e, Literal).Value, Conv.Inv)
            Case TypeOf e Is MoneyLiteral : Return Decimal.Parse(CType(e, Literal).Value.TrimStart("$"c), Conv.Inv)
            Case TypeOf e Is StringLiteral : Return CType(e, StringLiteral).Value
            Case TypeOf e Is NullLiteral : Return DBNull.Value
            Case TypeOf e Is VariableReference : Return GetVar(CType(e, VariableReference).Name, f).Value
            Case TypeOf e Is GlobalVariableExpression : Return GlobalValue(CType(e, GlobalVariableExpression).Name.TrimStart("@"c))
            Case TypeOf e Is ParenthesisExpression : Return EvalLocal(CType(e, ParenthesisExpression).Expression, f)
            Case TypeOf e Is UnaryExpression
                Dim u = CType(e, UnaryExpression)
                Dim v = EvalLocal(u.Expression, f)
                If u.UnaryExpressionType = UnaryExpressionType.Positive Then Return v
                If u.UnaryExpressionType = UnaryExpressionType.Negative Then Return Conv.Arith(BinaryExpressionType.Subtract, If(Conv.IsFloat(v), CObj(0.0), If(TypeOf v Is Decimal, CObj(0D), CObj(0))), v)
            Case TypeOf e Is BinaryExpression
                Dim b = CType(e, BinaryExpression)
                Return Conv.Arith(b.BinaryExpressionType, EvalLocal(b.FirstExpression, f), EvalLocal(b.SecondExpression, f))
            Case TypeOf e Is CastCall
                Dim c = CType(e, CastCall)
                Return Conv.Coerce(EvalLocal(c.Parameter, f), TType.FromRef(c.DataType, 30))
            Case TypeOf e Is ConvertCall
                Dim c = CType(e, ConvertCall)
                Dim t = TType.FromRef(c.DataType, 30)
                Dim v = EvalLocal(c.Parameter, f)
                Dim st = If(c.Style Is Nothing, -1, CInt(Conv.ToDec(EvalLocal(c.Style, f))))
                If st >= 0 AndAlso TypeOf v Is DateTime AndAlso t.Kind = "s"c Then v = Conv.DateStyle(CDate(v), st)
                If st >= 0 AndAlso TypeOf v Is String AndAlso t.Kind = "t"c AndAlso (st Mod 100 = 3 OrElse st Mod 100 = 4 OrElse st Mod 100 = 5) Then
                    Dim d As DateTime
                    If DateTime.TryParseExact(CStr(v).Trim(), {"dd/MM/yyyy", "d/M/yyyy", "dd.MM.yyyy", "dd-MM-yyyy", "dd/MM/yy", "dd-MM-yy"}, Conv.EnUs, Globalization.DateTimeStyles.None, d) Then v = d
                End If
                Return Conv.Coerce(v, t)
            Case TypeOf e Is CoalesceExpression
                For Each x In CType(e, CoalesceExpression).Expressions
                    Dim v = EvalLocal(x, f)
                    If Not Conv.IsNull(v) Then Return v
                Next
                Return DBNull.Value
            Case TypeOf e Is NullIfExpression
                Dim n = CType(e, NullIfExpression)
                Dim a = EvalLocal(n.FirstExpression, f)
                Return If(Conv.Compare(a, EvalLocal(n.SecondExpression, f)) = 0, DBNull.Value, a)
            Case TypeOf e Is ParameterlessCall
                If CType(e, ParameterlessCall).ParameterlessCallType = ParameterlessCallType.CurrentTimestamp Then Return DatetimeNow()
            Case TypeOf e Is FunctionCall
                Return CallLocal(CType(e, FunctionCall), f)
        End Select
        Throw New NotLocal
    End Function

    ''' <summary>GETDATE as datetime holds it: the millisecond that the nearest 1/300 s tick reads back as.</summary>
    Private Shared Function DatetimeNow() As Date
        Dim t = Now
        Dim frac = t.Ticks Mod TimeSpan.TicksPerSecond
        Return New Date(t.Ticks - frac + TimeSpan.TicksPerMillisecond * CLng(Math.Round(Math.Round(frac * 300.0 / TimeSpan.TicksPerSecond) / 0.3)))
    End Function

    Private Function CallLocal(ByVal fc As FunctionCall, ByVal f As Frame) As Object
        Dim name = fc.FunctionName.Value
        Dim ps = fc.Parameters
        Dim a = Function(i As Integer) EvalLocal(ps(i), f)
        ' An unqualified call also runs a stored function here, and it wins over a built-in of the
        ' same name. SQL Server needs at least a two-part name to call a scalar user function.
        If FuncNames().Contains(name) AndAlso (fc.CallTarget Is Nothing OrElse TypeOf fc.CallTarget Is MultiPartIdentifierCallTarget) Then
            Dim m = LoadFunc(name)
            Dim args = ps.Select(Function(p) New Arg With {.Value = EvalLocal(p, f)}).ToList()
            Return RunModule(m, args)
        End If
        If fc.CallTarget IsNot Nothing Then Throw New NotLocal
        Dim n = name.ToUpperInvariant()
        Select Case ps.Count
            Case 0
                Select Case n
                    Case "GETDATE", "CURRENT_TIMESTAMP" : Return DatetimeNow()
                    Case "DB_NAME" : Return pg.Database
                    Case "SCOPE_IDENTITY", "XACT_STATE", "ERROR_MESSAGE", "ERROR_NUMBER", "ERROR_SEVERITY", "ERROR_STATE", "ERROR_LINE", "ERROR_PROCEDURE"
                        Return GlobalValue(n)
                End Select
            Case 1
                Dim v = a(0)
                If n = "ISDATE" Then
                    If TypeOf v Is DateTime Then Return 1
                    If Not TypeOf v Is String Then Return 0
                    Try
                        Conv.ParseDate(CStr(v))
                        Return 1
                    Catch ex As TdsException
                        Return 0
                    End Try
                End If
                If Conv.IsNull(v) Then
                    If {"LEN", "UPPER", "LOWER", "LTRIM", "RTRIM", "SPACE", "STR", "ABS", "YEAR", "MONTH", "DAY", "FLOOR", "CEILING"}.Contains(n) Then Return DBNull.Value
                    Throw New NotLocal
                End If
                Select Case n
                    Case "LEN" : Return Conv.ToStr(v).TrimEnd(" "c).Length
                    Case "UPPER" : Return Conv.ToStr(v).ToUpperInvariant()
                    Case "LOWER" : Return Conv.ToStr(v).ToLowerInvariant()
                    Case "LTRIM" : Return Conv.ToStr(v).TrimStart(" "c)
                    Case "RTRIM" : Return Conv.ToStr(v).TrimEnd(" "c)
                    ' A negative count gives an empty string here, where SQL Server's SPACE
                    ' returns NULL.
                    Case "SPACE" : Return New String(" "c, Math.Max(0, CInt(Conv.ToDec(v))))
                    Case "STR" : Return Str(v, 10, 0)
                    ' There is no length limit here. SQL Server's QUOTENAME returns NULL for input
                    ' longer than 128 characters.
                    Case "QUOTENAME" : Return "[" & Conv.ToStr(v).Replace("]", "]]") & "]"
                    Case "ABS" : Return If(Conv.IsFloat(v), CObj(Math.Abs(CDbl(v))), If(TypeOf v Is Decimal, CObj(Math.Abs(CDec(v))), Conv.Coerce(Math.Abs(Conv.ToDec(v)), TType.Parse(If(TypeOf v Is Long, "bigint", "int")))))
                    Case "FLOOR" : If TypeOf v Is Decimal Then Return Math.Floor(CDec(v))
                    Case "CEILING" : If TypeOf v Is Decimal Then Return Math.Ceiling(CDec(v))
                    Case "YEAR" : Return CDate(Conv.Coerce(v, TType.Parse("datetime"))).Year
                    Case "MONTH" : Return CDate(Conv.Coerce(v, TType.Parse("datetime"))).Month
                    Case "DAY" : Return CDate(Conv.Coerce(v, TType.Parse("datetime"))).Day
                End Select
            Case Else
                Select Case n
                    Case "ISNULL"
                        Dim v = a(0)
                        ' The replacement comes back unconverted. SQL Server converts it to the
                        ' type of the first argument, so ISNULL(CAST(NULL AS varchar(2)), 'abcd')
                        ' gives 'ab' there and 'abcd' here.
                        Return If(Conv.IsNull(v), a(1), v)
                    Case "STR"
                        Dim v = a(0)
                        If Conv.IsNull(v) Then Return DBNull.Value
                        Return Str(v, CInt(Conv.ToDec(a(1))), If(ps.Count > 2, CInt(Conv.ToDec(a(2))), 0))
                    Case "LEFT", "RIGHT", "REPLICATE"
                        Dim v = a(0), k = a(1)
                        If Conv.IsNull(v) OrElse Conv.IsNull(k) Then Return DBNull.Value
                        ' A negative count acts as zero here. LEFT and RIGHT give an empty string
                        ' where SQL Server raises an invalid-length error, and REPLICATE gives an
                        ' empty string where SQL Server returns NULL.
                        Dim s = Conv.ToStr(v), c = Math.Max(0, CInt(Conv.ToDec(k)))
                        If n = "REPLICATE" Then Return String.Concat(Enumerable.Repeat(s, c))
                        c = Math.Min(c, s.Length)
                        Return If(n = "LEFT", s.Substring(0, c), s.Substring(s.Length - c))
                    Case "SUBSTRING"
                        Dim v = a(0), st = a(1), ln = a(2)
                        If Conv.IsNull(v) OrElse Conv.IsNull(st) OrElse Conv.IsNull(ln) Then Return DBNull.Value
                        Dim s = Conv.ToStr(v), i = CInt(Conv.ToDec(st)), l = CInt(Conv.ToDec(ln))
                        ' A negative length gives an empty string instead of SQL Server's
                        ' invalid-length error. For example, SUBSTRING('abc', 2, -1) has e =
                        ' Min(3, 0) = 0 and b = 1, so the result is "".
                        Dim e = Math.Min(s.Length, i - 1 + l), b = Math.Max(0, i - 1)
                        Return If(e > b, s.Substring(b, e - b), "")
                    Case "REPLACE"
                        Dim v = a(0), x = a(1), y = a(2)
                        If Conv.IsNull(v) OrElse Conv.IsNull(x) OrElse Conv.IsNull(y) Then Return DBNull.Value
                        If Conv.ToStr(x) = "" Then Return Conv.ToStr(v)
                        ' Matching always ignores case. SQL Server's REPLACE follows the input's
                        ' collation, so under a case-sensitive collation 'a' would not match 'A'.
                        Return Conv.ToStr(v).Replace(Conv.ToStr(x), Conv.ToStr(y), StringComparison.OrdinalIgnoreCase)
                    Case "STUFF"
                        Dim v = a(0), st = a(1), ln = a(2), r = a(3)
                        If Conv.IsNull(v) OrElse Conv.IsNull(st) OrElse Conv.IsNull(ln) Then Return DBNull.Value
                        Dim sv = Conv.ToStr(v), i = CInt(Conv.ToDec(st)), l = CInt(Conv.ToDec(ln))
                        If i < 1 OrElse i > sv.Length OrElse l < 0 Then Return DBNull.Value
                        Return sv.Substring(0, i - 1) & If(Conv.IsNull(r), "", Conv.ToStr(r)) & sv.Substring(Math.Min(sv.Length, i - 1 + l))
                    Case "CHARINDEX"
                        Dim x = a(0), v = a(1)
                        If Conv.IsNull(v) OrElse Conv.IsNull(x) Then Return DBNull.Value
                        Dim st = If(ps.Count > 2, Math.Max(1, CInt(Conv.ToDec(a(2)))), 1)
                        Dim s = Conv.ToStr(v)
                        If st > s.Length Then Return 0
                        ' An empty search string gives the start position here (1 for
                        ' CHARINDEX('', 'abc')), because IndexOf finds an empty string anywhere.
                        ' SQL Server returns 0.
                        Return s.IndexOf(Conv.ToStr(x), st - 1, StringComparison.OrdinalIgnoreCase) + 1
                End Select
        End Select
        Throw New NotLocal
    End Function

    Private Function LoadFunc(ByVal name As String) As ModuleDef
        Dim m = LoadModule(name)
        If m Is Nothing OrElse Not m.IsFunc Then
            Forget(BareName(name), True, False)
            Throw New TdsException("Cannot find either column ""dbo"" or the user-defined function or aggregate ""dbo." & name & """, or the name is ambiguous.", 4121)
        End If
        Return m
    End Function

    ''' <summary>STR(n, length, decimals): right-justified, '*' when it does not fit.</summary>
    Private Shared Function Str(ByVal v As Object, ByVal len As Integer, ByVal dec As Integer) As String
        dec = Math.Max(0, Math.Min(16, dec))
        Dim s = Math.Round(Convert.ToDouble(v, Conv.Inv), dec, MidpointRounding.AwayFromZero).ToString("F" & dec, Conv.Inv)
        If s.Length > len AndAlso dec > 0 Then
            Dim intLen = s.IndexOf("."c)
            If intLen <= len Then Return Math.Round(Convert.ToDouble(v, Conv.Inv), Math.Max(0, len - intLen - 1), MidpointRounding.AwayFromZero).ToString("F" & Math.Max(0, len - intLen - 1), Conv.Inv).PadLeft(len)
        End If
        If s.Length > len Then Return New String("*"c, len)
        Return s.PadLeft(len)
    End Function

    Private Function GlobalValue(ByVal g As String) As Object
        Dim e = If(handling.Count > 0, handling.Peek().Key, Nothing)
        Select Case g.ToUpperInvariant()
            Case "ROWCOUNT" : Return CInt(Math.Min(rowCount, Integer.MaxValue))
            Case "FETCH_STATUS" : Return fetchStatus
            Case "TRANCOUNT" : Return tranCount
            Case "ERROR" : Return lastError
            Case "NESTLEVEL" : Return nestLevel
            ' This is the PostgreSQL backend's process id, not a SQL Server session id.
            Case "SPID" : Return pg.ProcessID
            Case "VERSION" : Return "SQL Server stand-in on PostgreSQL " & pg.PostgreSqlVersion.ToString()
            Case "SERVERNAME" : Return Environment.MachineName
            Case "LANGUAGE" : Return "us_english"
            ' This is fixed at 7 here. SQL Server's @@DATEFIRST follows SET DATEFIRST and the
            ' session language.
            Case "DATEFIRST" : Return 7
            ' This is only 1 or 0 here. SQL Server also returns -1 when the open transaction can
            ' no longer be committed.
            Case "XACT_STATE" : Return If(tranCount > 0, 1, 0)
            Case "IDENTITY", "SCOPE_IDENTITY"
                Try
                    Dim v As Object = Nothing
                    Protect(Sub()
                                ' Both @@IDENTITY and SCOPE_IDENTITY read lastval(), the last
                                ' value any sequence gave this session, so they always agree here.
                                ' SQL Server's SCOPE_IDENTITY ignores values made in other scopes,
                                ' such as triggers.
                                Using cmd As New NpgsqlCommand("SELECT lastval()", pg)
                                    v = cmd.ExecuteScalar()
                                End Using
                            End Sub)
                    Return Conv.ToDec(v)
                Catch ex As PostgresException
                    Return DBNull.Value
                End Try
        End Select
        If e Is Nothing Then Return DBNull.Value
        Select Case g.ToUpperInvariant()
            Case "ERROR_MESSAGE" : Return e.Message
            Case "ERROR_NUMBER" : Return e.Number
            Case "ERROR_SEVERITY" : Return CInt(e.Severity)
            Case "ERROR_STATE" : Return CInt(e.State)
            ' This is always 1 here, where SQL Server reports the line the error was raised on.
            Case "ERROR_LINE" : Return 1
            Case "ERROR_PROCEDURE" : Return If(handling.Peek().Value, CObj(DBNull.Value))
        End Select
        Return DBNull.Value
    End Function

    Private Shared Function GlobalType(ByVal g As String) As TType
        Select Case g.ToLowerInvariant()
            Case "error_message", "error_procedure", "version", "servername", "language" : Return TType.Parse("nvarchar(4000)")
            Case "identity", "scope_identity" : Return TType.Parse("numeric(38,0)")
        End Select
        Return TType.Parse("int")
    End Function

    ' ---- T-SQL text before the rewrite: globals and user functions become bound values ----

    Private Shared ReadOnly GlobalRx As New Regex("@@(\w+)|\b(SCOPE_IDENTITY|ERROR_MESSAGE|ERROR_NUMBER|ERROR_SEVERITY|ERROR_STATE|ERROR_LINE|ERROR_PROCEDURE|XACT_STATE)\s*\(\s*\)", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared ReadOnly CallRx As New Regex("(?<![\w.@#$])(?:\[?dbo\]?\s*\.\s*)?\[?([A-Za-z_]\w*)\]?\s*\(", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared ReadOnly VarRx As New Regex("(?<![\w@#$])@[A-Za-z_#$@][\w#$@]*", RegexOptions.Compiled)

    Private Function Preprocess(ByVal t As String, ByVal f As Frame, ByVal extra As Dictionary(Of String, Var)) As String
        Dim mask = CodeMask(t, False)
        t = GlobalRx.Replace(t, Function(m As Match) As String
                                    If Not mask(m.Index) Then Return m.Value
                                    Dim g = If(m.Groups(1).Success, m.Groups(1).Value, m.Groups(2).Value).ToLowerInvariant()
                                    Dim nm = "@__g_" & g
                                    If Not extra.ContainsKey(nm) Then extra(nm) = New Var(nm, GlobalType(g), GlobalValue(g))
                                    Return nm
                                End Function)
        Dim fn = FuncNames()
        If fn.Count = 0 Then Return t
        Do
            mask = CodeMask(t, False)
            Dim hit As Match = Nothing
            For Each m As Match In CallRx.Matches(t)
                If mask(m.Index) AndAlso fn.Contains(m.Groups(1).Value) Then hit = m : Exit For
            Next
            If hit Is Nothing Then Return t
            Dim depth = 1, j = hit.Index + hit.Length
            While j < t.Length AndAlso depth > 0
                If mask(j) AndAlso t(j) = "("c Then depth += 1
                If mask(j) AndAlso t(j) = ")"c Then depth -= 1
                j += 1
            End While
            Dim argText = t.Substring(hit.Index + hit.Length, j - 1 - hit.Index - hit.Length)
            Dim args As New List(Of Arg)
            If argText.Trim() <> "" Then
                ' A stored function in a statement runs once, before the statement. Its arguments
                ' are evaluated in a SELECT with no FROM, and its result is bound as one
                ' parameter. So it cannot take column values and is not called per row, as SQL
                ' Server calls a scalar function.
                args = RunQuery("SELECT " & argText, f, extra)(0).Select(Function(v) New Arg With {.Value = v}).ToList()
            End If
            Dim nm = "@__f" & extra.Count
            Dim md = LoadFunc(hit.Groups(1).Value)
            extra(nm) = New Var(nm, md.RetType, RunModule(md, args))
            t = t.Substring(0, hit.Index) & nm & t.Substring(j)
        Loop
    End Function

    ''' <summary>True where the text is code (not inside a literal, quoted name or comment).</summary>
    Friend Shared Function CodeMask(ByVal s As String, ByVal isPg As Boolean) As Boolean()
        Dim m(s.Length) As Boolean
        Dim i = 0
        While i < s.Length
            Dim c = s(i), e = -1
            If c = "'"c Then
                Dim bs = isPg AndAlso i > 0 AndAlso Char.ToUpperInvariant(s(i - 1)) = "E"c AndAlso (i < 2 OrElse Not (Char.IsLetterOrDigit(s(i - 2)) OrElse s(i - 2) = "_"c))
                e = i + 1
                While e < s.Length
                    If bs AndAlso s(e) = "\"c Then
                        e += 2
                    ElseIf s(e) = "'"c AndAlso e + 1 < s.Length AndAlso s(e + 1) = "'"c Then
                        e += 2
                    ElseIf s(e) = "'"c Then
                        Exit While
                    Else
                        e += 1
                    End If
                End While
            ElseIf c = """"c OrElse (c = "["c AndAlso Not isPg) Then
                e = s.IndexOf(If(c = "["c, "]"c, """"c), i + 1)
            ElseIf c = "-"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "-"c Then
                e = s.IndexOf(ControlChars.Lf, i)
            ElseIf c = "/"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "*"c Then
                e = s.IndexOf("*/", i + 2, StringComparison.Ordinal)
                If e >= 0 Then e += 1
            ElseIf isPg AndAlso c = "$"c AndAlso (i = 0 OrElse Not (Char.IsLetterOrDigit(s(i - 1)) OrElse s(i - 1) = "_"c)) Then
                Dim tag = Regex.Match(s.Substring(i), "^\$[A-Za-z_]*\$")
                If tag.Success Then
                    e = s.IndexOf(tag.Value, i + tag.Length, StringComparison.Ordinal)
                    If e >= 0 Then e += tag.Length - 1
                End If
                If Not tag.Success Then m(i) = True : i += 1 : Continue While
            Else
                m(i) = True
                i += 1
                Continue While
            End If
            i = If(e < 0 OrElse e >= s.Length, s.Length, e + 1)
        End While
        Return m
    End Function

    ' ---- PostgreSQL ----

    Private Shared ReadOnly Trace As Boolean = Environment.GetEnvironmentVariable("TSQL_TRACE") = "1"
    Private Shared ReadOnly TypeErrors As New HashSet(Of String) From {"42P18", "42725", "42883", "42804", "42P08"}

    ''' <summary>Runs one statement on PostgreSQL: rewritten, variables bound, under a savepoint in a
    ''' transaction. Strings are first bound untyped (PostgreSQL infers their type as T-SQL converts
    ''' them implicitly); where that leaves a type undecided, again as text.</summary>
    Private Sub RunPg(ByVal tsql As String, ByVal f As Frame, ByVal extra As Dictionary(Of String, Var), ByVal use As Action(Of NpgsqlDataReader),
                   Optional ByVal behavior As CommandBehavior = CommandBehavior.Default, Optional ByVal noRewrite As Boolean = False)
        If extra Is Nothing Then extra = New Dictionary(Of String, Var)(StringComparer.OrdinalIgnoreCase)
        Dim pgText = If(noRewrite, tsql, Rewrite.ToPostgres(Preprocess(tsql, f, extra)))
        If Trace Then Console.Error.WriteLine("[engine] " & pgText)
        For attempt = 0 To 1
            Dim untyped = False
            Using cmd = Bind(pgText, f, extra, attempt = 0, untyped)
                Try
                    Protect(Sub()
                                Using r = cmd.ExecuteReader(behavior)
                                    use(r)
                                End Using
                            End Sub)
                    Return
                Catch ex As PostgresException When attempt = 0 AndAlso untyped AndAlso TypeErrors.Contains(ex.SqlState)
                End Try
            End Using
        Next
    End Sub

    Private Function Bind(ByVal pgText As String, ByVal f As Frame, ByVal extra As Dictionary(Of String, Var), ByVal loose As Boolean, ByRef untyped As Boolean) As NpgsqlCommand
        Dim cmd As New NpgsqlCommand() With {.Connection = pg, .CommandTimeout = 0}
        Dim mask = CodeMask(pgText, True)
        Dim names As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim sb As New StringBuilder
        Dim last = 0
        For Each m As Match In VarRx.Matches(pgText)
            If Not mask(m.Index) Then Continue For
            Dim pn As String = Nothing
            If Not names.TryGetValue(m.Value, pn) Then
                Dim v As Var = Nothing
                If Not extra.TryGetValue(m.Value, v) AndAlso Not f.Vars.TryGetValue(m.Value, v) Then
                    Throw New TdsException("Must declare the scalar variable """ & m.Value & """.", 137)
                End If
                pn = "tsqlp" & names.Count
                names(m.Value) = pn
                Dim t = v.Type.DbType(v.Value, loose)
                Dim value = v.Value
                Select Case True
                    Case TypeOf value Is Boolean : value = CShort(If(CBool(value), 1, 0))
                    Case TypeOf value Is Byte : value = CShort(CByte(value))
                    Case TypeOf value Is DateTime : value = DateTime.SpecifyKind(CDate(value), DateTimeKind.Unspecified)
                End Select
                If t = NpgsqlDbType.Unknown Then
                    untyped = True
                    If Not Conv.IsNull(value) Then value = Conv.ToStr(value)
                End If
                cmd.Parameters.Add(New NpgsqlParameter(pn, t) With {.Value = value})
            End If
            sb.Append(pgText, last, m.Index - last).Append("@"c).Append(pn)
            last = m.Index + m.Length
        Next
        sb.Append(pgText, last, pgText.Length - last)
        cmd.CommandText = sb.ToString()
        Return cmd
    End Function

    ''' <summary>Runs a select for the engine itself (assignment, cursor, expression): the rows of its first result.</summary>
    Private Function RunQuery(ByVal tsql As String, ByVal f As Frame, ByVal extra As Dictionary(Of String, Var), Optional ByVal noRewrite As Boolean = False) As List(Of Object())
        Dim rows As New List(Of Object())
        RunPg(tsql, f, extra, Sub(r)
                               rows.Clear()
                               Do While r.FieldCount = 0 AndAlso r.NextResult()
                               Loop
                               If r.FieldCount = 0 Then Return
                               Dim cols = Enumerable.Range(0, r.FieldCount).Select(Function(i) MapColumn(r.GetName(i), r.GetDataTypeName(i))).ToList()
                               While r.Read()
                                   rows.Add(ReadRow(r, cols))
                               End While
                           End Sub, CommandBehavior.Default, noRewrite)
        Return rows
    End Function

    ''' <summary>A data statement: its result sets and row counts go to the client.</summary>
    Private Sub RunData(ByVal tsql As String, ByVal f As Frame, ByVal isSelect As Boolean)
        If fmtOnly AndAlso Not isSelect Then Return
        Dim beh = CommandBehavior.Default
        If browse Then beh = beh Or CommandBehavior.KeyInfo
        If fmtOnly Then beh = beh Or CommandBehavior.SchemaOnly
        Dim inProc = f.Kind <> FrameKind.Batch
        RunPg(tsql, f, Nothing, Sub(r) Stream(r, inProc), beh)
        lastError = 0
    End Sub

    Private Sub Stream(ByVal r As NpgsqlDataReader, ByVal inProc As Boolean)
        Dim results = 0
        Do
            If r.FieldCount = 0 Then Continue Do
            results += 1
            Dim cols As New List(Of ColumnInfo)
            For i = 0 To r.FieldCount - 1
                cols.Add(MapColumn(r.GetName(i), r.GetDataTypeName(i)))
            Next
            If browse Then
                Dim sch = r.GetColumnSchema()
                For i = 0 To cols.Count - 1
                    Dim c = cols(i), s = sch(i)
                    c.BaseTable = s.BaseTableName : c.BaseColumn = s.BaseColumnName
                    c.IsKey = s.IsKey = True
                    c.IsIdentity = s.IsAutoIncrement = True OrElse s.IsIdentity = True
                    c.AllowNull = s.AllowDBNull <> False
                Next
            End If
            Dim open = cols.Where(Function(c) c.SqlType = "decimal" AndAlso c.Precision = 0).ToList()
            Dim n As Long = 0
            If open.Count = 0 Then
                sink.BeginResult(cols, browse)
                While r.Read()
                    sink.Row(ReadRow(r, cols)) : n += 1
                End While
            Else
                ' numeric without a declared scale: the scale that holds the values
                Dim rows As New List(Of Object())
                While r.Read()
                    rows.Add(ReadRow(r, cols))
                End While
                For Each c In open
                    Dim k = cols.IndexOf(c)
                    ' The scale is the largest scale among the row values, capped at 18, and the
                    ' precision is always 38. For values 1.5 and 2.125 that gives decimal(38,3).
                    ' SQL Server derives both from the expression's types, not from the values.
                    Dim sc = rows.Select(Function(x) If(TypeOf x(k) Is Decimal, (Decimal.GetBits(CDec(x(k)))(3) >> 16) And &HFF, 0)).DefaultIfEmpty(0).Max()
                    c.Precision = 38 : c.Scale = CByte(Math.Min(sc, 18))
                    For Each x In rows
                        If TypeOf x(k) Is Decimal Then x(k) = Math.Round(CDec(x(k)), c.Scale, MidpointRounding.AwayFromZero)
                    Next
                Next
                sink.BeginResult(cols, browse)
                For Each x In rows
                    sink.Row(x)
                Next
                n = rows.Count
            End If
            sink.Done(If(noCount, CType(Nothing, Long?), n), inProc)
            rowCount = n
        Loop While r.NextResult()
        If results > 0 Then Return
        Dim total As Long = 0, counted = False
#Disable Warning BC40000
        For Each st In r.Statements
#Enable Warning BC40000
            Select Case st.StatementType
                Case Npgsql.StatementType.Insert, Npgsql.StatementType.Update, Npgsql.StatementType.Delete, Npgsql.StatementType.Merge, Npgsql.StatementType.Copy,
                     Npgsql.StatementType.Select, Npgsql.StatementType.CreateTableAs, Npgsql.StatementType.Move, Npgsql.StatementType.Fetch
                    total += CLng(st.Rows) : counted = True
            End Select
        Next
        rowCount = total
        sink.Done(If(noCount OrElse Not counted, CType(Nothing, Long?), total), inProc)
    End Sub

    Private Shared Function ReadRow(ByVal r As NpgsqlDataReader, ByVal cols As IList(Of ColumnInfo)) As Object()
        Dim a(cols.Count - 1) As Object
        For i = 0 To a.Length - 1
            a(i) = ReadValue(r, i, cols(i))
        Next
        Return a
    End Function

    Private Shared Function ReadValue(ByVal r As NpgsqlDataReader, ByVal i As Integer, ByVal col As ColumnInfo) As Object
        If r.IsDBNull(i) Then Return DBNull.Value
        Dim v As Object
        Try
            v = r.GetValue(i)
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            v = r.GetFieldValue(Of Double)(i)
            ' A numeric that Npgsql cannot give as Decimal is read as Double, so digits beyond
            ' Double's precision are lost, and a value of 7.9E+27 or more becomes NULL. SQL
            ' Server's decimal returns all of its up to 38 digits.
            If col.ClrType Is GetType(Decimal) Then v = If(Math.Abs(CDbl(v)) < 7.9E+27, CObj(CDec(CDbl(v))), DBNull.Value)
        End Try
        Select Case True
            Case TypeOf v Is DateOnly : v = CType(v, DateOnly).ToDateTime(TimeOnly.MinValue)
            Case TypeOf v Is DateTimeOffset : v = CType(v, DateTimeOffset).DateTime
            Case TypeOf v Is UInteger : v = CLng(CUInt(v))
        End Select
        If col.ClrType Is GetType(String) AndAlso Not TypeOf v Is String Then v = If(TypeOf v Is IFormattable, CType(v, IFormattable).ToString(Nothing, Conv.Inv), v.ToString())
        Return v
    End Function

    ''' <summary>A PostgreSQL column type (as Npgsql names it, with its modifiers) as SQL Server shows it.</summary>
    Friend Shared Function MapColumn(ByVal name As String, ByVal dtn As String) As ColumnInfo
        Dim c As New ColumnInfo With {.Name = If(name = "?column?", "", name)}
        Dim base = dtn, args As String() = {}
        Dim k = dtn.IndexOf("("c)
        If k >= 0 Then
            base = dtn.Substring(0, k).Trim()
            args = dtn.Substring(k + 1, dtn.IndexOf(")"c) - k - 1).Split(","c)
        End If
        Dim arg = Function(i As Integer) As Integer
                      Dim v As Integer
                      Return If(i < args.Length AndAlso Integer.TryParse(args(i).Trim(), v), v, -1)
                  End Function
        Dim setT = Sub(sqlType As String, clr As Type, size As Integer)
                       c.SqlType = sqlType : c.ClrType = clr : c.Size = size
                   End Sub
        Select Case base
            Case "integer" : setT("int", GetType(Integer), 4)
            Case "smallint" : setT("smallint", GetType(Short), 2)
            Case "bigint", "oid", "xid" : setT("bigint", GetType(Long), 8)
            Case "boolean" : setT("bit", GetType(Boolean), 1)
            Case "numeric"
                setT("decimal", GetType(Decimal), 17)
                If args.Length = 2 Then c.Precision = CByte(Math.Min(38, arg(0))) : c.Scale = CByte(Math.Min(38, arg(1)))
            Case "money" : setT("money", GetType(Decimal), 8) : c.Precision = 19 : c.Scale = 4
            Case "double precision" : setT("float", GetType(Double), 8) : c.Precision = 53
            Case "real" : setT("real", GetType(Single), 4) : c.Precision = 24
            Case "timestamp", "timestamp without time zone", "timestamp with time zone", "date" : setT("datetime", GetType(DateTime), 8)
            Case "character", "bpchar" : setT("char", GetType(String), If(arg(0) > 0, arg(0), 1))
            Case "character varying", "varchar"
                If arg(0) > 0 Then setT("varchar", GetType(String), arg(0)) Else setT("text", GetType(String), -1)
            Case "bytea" : setT("image", GetType(Byte()), -1)
            Case """char""" : setT("char", GetType(String), 1)
            Case "name" : setT("varchar", GetType(String), 128)
            Case Else : setT("text", GetType(String), -1)
        End Select
        Return c
    End Function

    ''' <summary>An error as SQL Server would number it.</summary>
    Private Shared Function ToTds(ByVal ex As Exception) As TdsException
        If TypeOf ex Is TdsException Then Return CType(ex, TdsException)
        Dim pe = TryCast(ex, PostgresException)
        If pe Is Nothing Then Return New TdsException(ex.Message, 50000)
        Dim q = Function(rx As String) As String
                    Dim m = Regex.Match(pe.MessageText, rx)
                    Return If(m.Success, m.Groups(1).Value, "")
                End Function
        Select Case pe.SqlState
            Case "42P01"
                If pe.MessageText.StartsWith("table ") Then Return New TdsException("Cannot drop the table '" & q("table ""(.+?)""") & "', because it does not exist or you do not have permission.", 3701)
                Return New TdsException("Invalid object name '" & q("relation ""(.+?)""") & "'.", 208)
            Case "42703" : Return New TdsException("Invalid column name '" & q("column ""?([^"" ]+?)""? (?:of relation .* )?does not exist") & "'.", 207)
            Case "23505"
                Dim pk = If(pe.ConstraintName, "").EndsWith("_pkey")
                Return New TdsException("Violation of " & If(pk, "PRIMARY KEY", "UNIQUE KEY") & " constraint '" & pe.ConstraintName & "'. Cannot insert duplicate key in object 'dbo." & pe.TableName & "'.", 2627, 14)
            Case "23502" : Return New TdsException("Cannot insert the value NULL into column '" & pe.ColumnName & "', table '" & pe.TableName & "'; column does not allow nulls. INSERT fails.", 515)
            Case "23503", "23514" : Return New TdsException("The statement conflicted with the constraint """ & pe.ConstraintName & """. " & pe.MessageText, 547)
            Case "22012" : Return New TdsException("Divide by zero error encountered.", 8134)
            Case "22003" : Return New TdsException("Arithmetic overflow error: " & pe.MessageText, 8115)
            Case "22001" : Return New TdsException("String or binary data would be truncated.", 8152)
            ' Date and time failures (22007, 22008) also get 245 here. SQL Server numbers a failed
            ' conversion of a string to a date 241.
            Case "22P02", "22007", "22008" : Return New TdsException("Conversion failed: " & pe.MessageText, 245)
            Case "21000" : Return New TdsException("Subquery returned more than 1 value. This is not permitted when the subquery follows =, !=, <, <= , >, >= or when the subquery is used as an expression.", 512)
            Case "42P07" : Return New TdsException("There is already an object named '" & q("""(.+?)""") & "' in the database.", 2714)
            Case "42601" : Return New TdsException("Incorrect syntax: " & pe.MessageText, 102)
            Case "42883" : Return New TdsException(pe.MessageText, 195)
            Case "40P01" : Return New TdsException("Transaction was deadlocked on resources with another process and has been chosen as the deadlock victim. Rerun the transaction.", 1205, 13)
            Case "57014" : Return New TdsException("Operation cancelled by user.", 3617, 11)
        End Select
        ' Any other PostgreSQL error keeps PostgreSQL's own text and gets number 50000, the number
        ' SQL Server gives ad hoc RAISERROR messages.
        Return New TdsException(pe.MessageText, 50000)
    End Function
End Class
