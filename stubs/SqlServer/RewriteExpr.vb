' Stand-in for SQL Server (not the real server): the rewrite of T-SQL expressions and select
' levels (functions, types, TOP, alias = expr, ORDER BY's NULLs, LIKE, = '', table hints).

Partial Public Module Rewrite

    ' ---- types ----

    ''' <summary>The PostgreSQL type for a T-SQL type name with its (arguments); ddl: a column's type
    ''' (lengthless char/varchar = 1, strings compare case-blind), else a CAST's (lengthless = 30).</summary>
    Friend Function MapType(ByVal name As String, ByVal args As Tok, ByVal ddl As Boolean) As String
        Dim a = If(args Is Nothing, "", Emit(args.Kids))
        Dim n = name.ToLowerInvariant()
        Dim ci = If(ddl, " COLLATE ci", "")
        Select Case n
            Case "int", "integer" : Return "int"
            Case "bigint", "smallint", "real", "date", "time" : Return n
            ' SQL Server stores any nonzero value in a bit as 1 and keeps tinyint within 0 to 255.
            ' As smallint, both types here take values such as 5 or -1 unchanged.
            Case "tinyint", "bit" : Return "smallint"
            Case "money" : Return "numeric(19,4)"
            Case "smallmoney" : Return "numeric(10,4)"
            Case "decimal", "numeric", "dec" : Return "numeric(" & If(a = "", "18,0", a) & ")"
            Case "float" : Return If(a <> "" AndAlso Val(a) <= 24, "real", "double precision")
            ' SQL Server's datetime2 keeps seven fractional digits by default, and smalldatetime
            ' rounds to the minute. Here all three keep three digits in a column and microseconds
            ' in a cast.
            Case "datetime", "smalldatetime", "datetime2" : Return If(ddl, "timestamp(3)", "timestamp")
            Case "char", "nchar", "character"
                Return "char(" & If(a = "", If(ddl, "1", "30"), a) & ")" & ci
            Case "varchar", "nvarchar", "sysname"
                If a.ToLowerInvariant() = "max" Then Return "text" & ci
                Return "varchar(" & If(a = "", If(n = "sysname", "128", If(ddl, "1", "30")), a) & ")" & ci
            Case "text", "ntext", "xml", "sql_variant" : Return "text" & ci
            Case "image", "varbinary", "binary", "timestamp", "rowversion" : Return "bytea"
            ' As text, a uniqueidentifier sorts by its characters, not in the byte-group order SQL
            ' Server uses for that type.
            Case "uniqueidentifier" : Return "varchar(36)" & ci
            Case Else : Return n & If(a = "", "", "(" & a & ")")
        End Select
    End Function

    ''' <summary>Reads a type at l(i) (name and optional group); returns the PostgreSQL type and the tokens used.</summary>
    Friend Function TypeAt(ByVal l As List(Of Tok), ByVal i As Integer, ByVal ddl As Boolean, ByRef used As Integer) As String
        Dim args As Tok = If(i + 1 < l.Count AndAlso l(i + 1).K = TT.G, l(i + 1), Nothing)
        used = If(args Is Nothing, 1, 2)
        ' int(4) is int
        If args IsNot Nothing AndAlso (l(i).U = "INT" OrElse l(i).U = "INTEGER" OrElse l(i).U = "BIGINT" OrElse l(i).U = "SMALLINT" OrElse l(i).U = "TINYINT") Then args = Nothing
        Return MapType(l(i).T, args, ddl)
    End Function

    Private Function IsStringType(ByVal pgType As String) As Boolean
        Return pgType.StartsWith("char") OrElse pgType.StartsWith("varchar") OrElse pgType.StartsWith("text")
    End Function

    ' ---- functions ----

    Private ReadOnly DateParts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"yy", "year"}, {"yyyy", "year"}, {"year", "year"}, {"qq", "quarter"}, {"q", "quarter"}, {"quarter", "quarter"},
        {"mm", "month"}, {"m", "month"}, {"month", "month"}, {"dy", "dayofyear"}, {"y", "dayofyear"}, {"dayofyear", "dayofyear"},
        {"dd", "day"}, {"d", "day"}, {"day", "day"}, {"wk", "week"}, {"ww", "week"}, {"week", "week"},
        {"dw", "weekday"}, {"w", "weekday"}, {"weekday", "weekday"}, {"hh", "hour"}, {"hour", "hour"},
        {"mi", "minute"}, {"n", "minute"}, {"minute", "minute"}, {"ss", "second"}, {"s", "second"}, {"second", "second"},
        {"ms", "millisecond"}, {"millisecond", "millisecond"}}

    ''' <summary>Rewrites function calls, innermost first, at every level.</summary>
    Friend Sub Funcs(ByVal l As List(Of Tok), Optional ByVal parent As String = "")
        Dim i = 0
        While i < l.Count
            Dim t = l(i)
            If t.K = TT.G Then Funcs(t.Kids)
            If t.K = TT.W AndAlso i + 1 < l.Count AndAlso l(i + 1).K = TT.G AndAlso (i = 0 OrElse Not l(i - 1).Is(".", "INTO", "TABLE", "ON", "FROM", "JOIN", "UPDATE", "VIEW", "INDEX")) Then
                Dim g = l(i + 1)
                Funcs(g.Kids, t.U)
                ' char(10) as a type: after a column name, AS, or first in CONVERT
                Dim typePos = (i > 0 AndAlso l(i - 1).K = TT.W AndAlso (l(i - 1).Id OrElse l(i - 1).Is("AS"))) OrElse (i = 0 AndAlso parent = "CONVERT")
                Dim rep = If(typePos, Nothing, Func(t, g, l, i))
                If rep IsNot Nothing Then
                    l.RemoveRange(i, 2) : l.InsertRange(i, rep) : i += rep.Count : Continue While
                End If
                i += 2 : Continue While
            End If
            i += 1
        End While
    End Sub

    Private Function FuncCall(ByVal fname As String, ByVal args As List(Of Tok)) As List(Of Tok)
        Return New List(Of Tok) From {New Tok(TT.W, fname, True), Grp(args)}
    End Function

    Private Function CastTo(ByVal ex As List(Of Tok), ByVal ty As String) As List(Of Tok)
        ' T-SQL cuts the fraction off when making an integer; PostgreSQL rounds
        If (ty = "int" OrElse ty = "bigint" OrElse ty = "smallint") AndAlso Not (ex.Count = 1 AndAlso ex(0).K = TT.N AndAlso Not ex(0).T.Contains(".")) Then ex = FuncCall("tsql_trunc", ex)
        Dim k As New List(Of Tok)(ex) : k.Add(Raw("AS " & ty))
        Return New List(Of Tok) From {New Tok(TT.W, "CAST"), Grp(k)}
    End Function

    Private Function Lit(ByVal t As List(Of Tok)) As String
        ' a literal as a PostgreSQL string literal, or Nothing
        If t.Count = 1 AndAlso t(0).K = TT.S Then Return t(0).T
        If t.Count = 1 AndAlso t(0).K = TT.N Then Return "'" & t(0).T & "'"
        If t.Count = 2 AndAlso t(0).T = "-" AndAlso t(1).K = TT.N Then Return "'-" & t(1).T & "'"
        Return Nothing
    End Function

    ''' <summary>The replacement for call name(g), or Nothing to keep it.</summary>
    Private Function Func(ByVal name As Tok, ByVal g As Tok, ByVal l As List(Of Tok), ByVal at As Integer) As List(Of Tok)
        Dim a = Split(g.Kids)
        Select Case name.U
            Case "ISNULL", "COALESCE"
                If a.Count = 2 Then
                    Dim s = Lit(a(1))
                    If s IsNot Nothing Then Return FuncCall("isnull_lit", Join({a(0), New List(Of Tok) From {Raw(s & "::text")}}))
                End If
            Case "CONVERT"
                If a.Count >= 2 AndAlso a(0).Count > 0 Then
                    Dim used As Integer
                    Dim ty = TypeAt(a(0), 0, False, used)
                    If a.Count = 3 Then
                        If IsStringType(ty) Then Return CastTo(FuncCall("tsql_convert", Join({a(1), a(2)})), ty)
                        If ty = "timestamp" OrElse ty = "date" Then Return CastTo(FuncCall("tsql_todate", Join({a(1), a(2)})), ty)
                    End If
                    Return CastTo(a(1), ty)
                End If
            Case "CAST"
                Dim k = -1
                For j = g.Kids.Count - 1 To 0 Step -1
                    If g.Kids(j).Is("AS") Then k = j : Exit For
                Next
                If k > 0 AndAlso k + 1 < g.Kids.Count Then
                    Dim used As Integer
                    Return CastTo(g.Kids.GetRange(0, k), TypeAt(g.Kids, k + 1, False, used))
                End If
            Case "DATEADD", "DATEDIFF", "DATEPART", "DATENAME"
                If a(0).Count = 1 AndAlso a(0)(0).K = TT.W Then
                    Dim p As String = Nothing
                    If DateParts.TryGetValue(a(0)(0).T, p) Then a(0)(0) = New Tok(TT.S, "'" & p & "'")
                    Return FuncCall(name.T.ToLowerInvariant(), Join(a))
                End If
            ' SQL Server's CHAR gives NULL for codes outside 0 to 255. PostgreSQL's chr accepts
            ' larger code points and raises an error for 0.
            Case "CHAR" : Return FuncCall("chr", g.Kids)
            Case "REPLACE" : Return FuncCall("tsql_replace", g.Kids)
            Case "LOG" : If a.Count = 1 Then Return FuncCall("ln", g.Kids)
            Case "LOG10" : Return FuncCall("log", g.Kids)
            Case "COUNT_BIG" : Return FuncCall("count", g.Kids)
            ' Numbering here starts at 1 and steps by 1 whatever seed and increment the IDENTITY
            ' call gives, whereas SQL Server uses both.
            Case "IDENTITY" : If a(0).Count > 0 AndAlso a(0)(0).K = TT.W Then Return New List(Of Tok) From {Raw("row_number() OVER ()")}
        End Select
        Return Nothing
    End Function

    ' ---- select levels ----

    Private ReadOnly Hints As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "NOLOCK", "ROWLOCK", "UPDLOCK", "HOLDLOCK", "TABLOCK", "TABLOCKX", "PAGLOCK", "READPAST", "READUNCOMMITTED",
        "READCOMMITTED", "REPEATABLEREAD", "SERIALIZABLE", "XLOCK", "NOWAIT", "FASTFIRSTROW"}

    Private Function IsHintGroup(ByVal t As Tok) As Boolean
        If t.K <> TT.G OrElse t.Kids.Count = 0 Then Return False
        For Each k In t.Kids
            If Not (k.T = "," OrElse (k.K = TT.W AndAlso Hints.Contains(k.T))) Then Return False
        Next
        Return True
    End Function

    Private ReadOnly ClauseEnd() As String = {"INTO", "FROM", "WHERE", "GROUP", "HAVING", "ORDER", "UNION", "EXCEPT", "INTERSECT", "FOR", "OPTION"}

    ''' <summary>Rewrites each select at this level and, first, at every inner level.
    ''' inSet: this level is an UPDATE's (its SET list holds assignments).</summary>
    Friend Sub Sel(ByVal l As List(Of Tok), ByVal inSet As Boolean)
        For Each t In l
            If t.K = TT.G Then Sel(t.Kids, False)
        Next
        ' table hints
        Dim i = 0
        While i < l.Count
            ' With the hint group dropped, NOLOCK, UPDLOCK and the other hints change no locking
            ' or isolation here, unlike in SQL Server.
            If IsHintGroup(l(i)) AndAlso i > 0 AndAlso (l(i - 1).K = TT.W) Then
                l.RemoveAt(i)
                If l(i - 1).Is("WITH") Then l.RemoveAt(i - 1)
                Continue While
            End If
            i += 1
        End While
        ForXml(l)
        ' each SELECT: TOP, select list
        i = 0
        While i < l.Count
            If l(i).Is("SELECT") Then SelectAt(l, i)
            i += 1
        End While
        OrderBy(l)
        ' x + '' is x in T-SQL whatever x's type ('' converts to 0 and 1900-01-01 too)
        i = 0
        While i + 1 < l.Count
            Dim pm = l(i).K = TT.O AndAlso l(i).T = "+"
            If pm AndAlso i > 0 AndAlso l(i + 1).K = TT.S AndAlso l(i + 1).T = "''" AndAlso Not (i + 2 < l.Count AndAlso l(i + 2).Is("*", "/", "%")) Then
                l.RemoveRange(i, 2) : Continue While
            End If
            If l(i).K = TT.S AndAlso l(i).T = "''" AndAlso l(i + 1).T = "+" AndAlso l(i + 1).K = TT.O AndAlso (i = 0 OrElse l(i - 1).Is(Bound)) AndAlso i + 2 < l.Count Then
                l.RemoveRange(i, 2) : Continue While
            End If
            i += 1
        End While
        LikeAndBlank(l, inSet)
        If HasOldJoin(l) Then OldJoins(l)
    End Sub

    ''' <summary>(SELECT ',' + x FROM .. ORDER BY .. FOR XML PATH('')) -> (SELECT string_agg(',' + x, '' ORDER BY ..) FROM ..)</summary>
    Private Sub ForXml(ByVal l As List(Of Tok))
        Dim x = Find(l, 0, "FOR")
        ' Any FOR XML form is taken as plain concatenation. SQL Server would escape characters
        ' such as & and < as entities, and RAW, AUTO or a named PATH would add element tags;
        ' string_agg does neither.
        If x < 0 OrElse x + 1 >= l.Count OrElse l(x + 1).U <> "XML" Then Exit Sub
        Dim s = Find(l, 0, "SELECT"), f = Find(l, 0, "FROM")
        If s < 0 OrElse f < s OrElse f > x Then Exit Sub
        Dim o = Find(l, f, "ORDER")
        Dim agg = l.GetRange(s + 1, f - s - 1)
        Dim ord As List(Of Tok) = Nothing
        If o >= 0 AndAlso o < x Then ord = l.GetRange(o, x - o) Else o = x
        l.RemoveRange(o, l.Count - o)
        Dim k As New List(Of Tok) From {Raw("CAST("), Grp(agg), Raw("AS text), ''")}
        If ord IsNot Nothing Then OrderBy(ord) : k.AddRange(ord)
        l.RemoveRange(s + 1, f - s - 1)
        l.InsertRange(s + 1, {New Tok(TT.W, "string_agg", True), Grp(k)})
    End Sub

    Private Sub SelectAt(ByVal l As List(Of Tok), ByVal s As Integer)
        Dim e = Find(l, s + 1, "UNION", "EXCEPT", "INTERSECT")
        If e < 0 Then e = l.Count
        Dim p = s + 1
        If p < e AndAlso l(p).Is("DISTINCT", "ALL") Then p += 1
        ' Only the count after TOP is taken. A following PERCENT or WITH TIES is not given SQL
        ' Server's meaning.
        If p + 1 < e AndAlso l(p).Is("TOP") Then
            Dim n = Emit(New List(Of Tok) From {l(p + 1)})
            l.RemoveRange(p, 2) : e -= 2
            If e < l.Count Then
                ' (select ... limit n) union ...
                Dim part = l.GetRange(s, e - s)
                l.RemoveRange(s, e - s)
                part.Add(Raw("LIMIT " & n))
                l.Insert(s, Grp(part))
                Return
            End If
            l.Insert(e, Raw("LIMIT " & n))
        End If
        ' the select list: alias = expr, 'alias' = expr, expr 'alias', AS 'alias'
        Dim le = p
        While le < e AndAlso Not l(le).Is(ClauseEnd) : le += 1 : End While
        Dim items = Split(l, p, le)
        Dim changed = False
        For Each it In items
            If it.Count >= 3 AndAlso it(1).K = TT.O AndAlso it(1).T = "=" AndAlso (it(0).IsName() OrElse it(0).K = TT.S OrElse it(0).K = TT.V) Then
                Dim al = it(0)
                it.RemoveRange(0, 2)
                it.Add(Raw("AS")) : it.Add(AliasTok(al))
                changed = True
            ElseIf it.Count >= 2 AndAlso it(it.Count - 1).K = TT.S AndAlso (it(it.Count - 2).Is("AS") OrElse it(it.Count - 2).K = TT.W OrElse it(it.Count - 2).K = TT.G OrElse it(it.Count - 2).K = TT.N OrElse it(it.Count - 2).K = TT.R) Then
                it(it.Count - 1) = AliasTok(it(it.Count - 1))
                changed = True
            End If
        Next
        If changed Then
            l.RemoveRange(p, le - p)
            l.InsertRange(p, Join(items))
        End If
    End Sub

    Private Function AliasTok(ByVal t As Tok) As Tok
        Select Case t.K
            Case TT.S : Return Raw("""" & t.T.Substring(1, t.T.Length - 2).Replace("''", "'").Replace("""", """""") & """")
            Case TT.V : Return Raw("""" & t.T & """")
            Case Else : Return t
        End Select
    End Function

    ''' <summary>ORDER BY items sort NULLs first when ascending, as SQL Server does. After a UNION, an item
    ''' that is a qualified name or an expression of the first select names that select's column (its
    ''' alias); another qualified item names the result column of its own name.</summary>
    Private Sub OrderBy(ByVal l As List(Of Tok))
        Dim i = 0, afterSet = False
        While i + 1 < l.Count
            If l(i).Is("UNION", "EXCEPT", "INTERSECT") Then afterSet = True
            If l(i).Is("ORDER") AndAlso l(i + 1).Is("BY") Then
                Dim a = i + 2, e = a
                While e < l.Count AndAlso Not l(e).Is("UNION", "EXCEPT", "INTERSECT", "FOR", "OPTION") AndAlso Not (l(e).K = TT.R AndAlso l(e).U.StartsWith("LIMIT")) : e += 1 : End While
                Dim items = Split(l, a, e)
                Dim named = If(afterSet, FirstSelectAliases(l), Nothing)
                For Each it In items
                    If it.Count = 0 Then Continue For
                    If afterSet Then
                        Dim n = If(it(it.Count - 1).Is("ASC", "DESC"), it.Count - 1, it.Count)
                        Dim al As Tok = Nothing
                        If named.TryGetValue(Emit(it.GetRange(0, n)).ToUpperInvariant(), al) Then
                            it.RemoveRange(0, n) : it.Insert(0, al)
                        ElseIf it.Count >= 3 AndAlso it(0).IsName() AndAlso it(1).T = "." AndAlso it(2).IsName() Then
                            it.RemoveRange(0, 2)
                        End If
                    End If
                    it.Add(Raw(If(it(it.Count - 1).Is("DESC"), "NULLS LAST", "NULLS FIRST")))
                Next
                Dim nl = Join(items)
                l.RemoveRange(a, e - a) : l.InsertRange(a, nl)
                i = a + nl.Count
            Else
                i += 1
            End If
        End While
    End Sub

    ''' <summary>The first select's aliased items: expression text (upper case) -> alias, the first one kept.</summary>
    Private Function FirstSelectAliases(ByVal l As List(Of Tok)) As Dictionary(Of String, Tok)
        Dim r As New Dictionary(Of String, Tok)
        Dim s = Find(l, 0, "SELECT")
        If s < 0 Then Return r
        Dim p = s + 1
        If p < l.Count AndAlso l(p).Is("DISTINCT", "ALL") Then p += 1
        Dim le = p
        While le < l.Count AndAlso Not l(le).Is(ClauseEnd) : le += 1 : End While
        For Each it In Split(l, p, le)
            Dim x = it.Count - 1
            If x < 1 OrElse Not (it(x).IsName() OrElse it(x).K = TT.R) Then Continue For
            Dim hasAs = it(x - 1).Is("AS")
            If Not hasAs AndAlso it(x - 1).K = TT.O Then Continue For   ' a.b, x + y: no alias
            Dim ex = it.GetRange(0, If(hasAs, x - 1, x))
            If ex.Count = 0 Then Continue For
            Dim k = Emit(ex).ToUpperInvariant()
            If Not r.ContainsKey(k) Then r(k) = it(x)
        Next
        Return r
    End Function

    Private ReadOnly Bound() As String = {",", "=", "<>", "<", ">", "<=", ">=", "*=", "=*", "AND", "OR", "NOT", "WHERE", "ON", "WHEN", "THEN", "ELSE",
        "HAVING", "SET", "SELECT", "CASE", "IF", "WHILE", "RETURN", "BETWEEN", "IS", "IN", "LIKE", "ILIKE", "EXISTS", "BY", "VALUES"}

    ''' <summary>Start of the operand that ends just before index e.</summary>
    Private Function OperandStart(ByVal l As List(Of Tok), ByVal e As Integer) As Integer
        Dim b = e
        While b > 0
            Dim t = l(b - 1)
            If t.Is("END") Then
                ' CASE ... END is one operand
                Dim depth = 0
                Do
                    b -= 1
                    If l(b).Is("END") Then depth += 1
                    If l(b).Is("CASE") Then depth -= 1
                Loop While b > 0 AndAlso depth > 0
                Continue While
            End If
            If t.Is(Bound) Then Exit While
            b -= 1
        End While
        Return b
    End Function

    ''' <summary>LIKE ignores case (and the schema's collation): ILIKE under the default collation;
    ''' x = '' and x &lt;&gt; '' for dates (1900-01-01) and numbers (0) as SQL Server converts ''.</summary>
    Private Sub LikeAndBlank(ByVal l As List(Of Tok), ByVal inSet As Boolean)
        Dim setNow = False
        Dim i = 0
        While i < l.Count
            Dim t = l(i)
            If inSet AndAlso t.Is("SET") Then setNow = True
            If inSet AndAlso t.Is("FROM", "WHERE") Then setNow = False
            If t.K = TT.W AndAlso t.Is("LIKE") AndAlso i + 1 < l.Count Then
                l(i) = Raw("ILIKE")
                Dim j = i + 1
                If l(j).K = TT.S Then l(j) = New Tok(TT.S, LikePattern(l(j).T))
                If l(j).K = TT.W AndAlso j + 2 < l.Count AndAlso l(j + 1).T = "." Then j += 2
                If l(j).K = TT.W AndAlso j + 1 < l.Count AndAlso l(j + 1).K = TT.G Then j += 1
                l.Insert(j + 1, Raw("COLLATE ""default"""))
                i = j + 2 : Continue While
            End If
            If t.K = TT.O AndAlso (t.T = "=" OrElse t.T = "<>") AndAlso i + 1 < l.Count AndAlso l(i + 1).K = TT.S AndAlso l(i + 1).T = "''" AndAlso
               (i + 2 >= l.Count OrElse l(i + 2).K <> TT.O OrElse l(i + 2).T = ",") Then
                Dim b = OperandStart(l, i)
                If b < i AndAlso Not (setNow AndAlso b > 0 AndAlso l(b - 1).Is("SET", ",")) Then
                    Dim lhs = l.GetRange(b, i - b)
                    l.RemoveRange(b, i - b + 2)
                    Dim rep = FuncCall("tsql_isblank", lhs)
                    If t.T = "<>" Then rep.Insert(0, Raw("NOT"))
                    l.InsertRange(b, rep)
                    i = b + rep.Count : Continue While
                End If
            End If
            i += 1
        End While
    End Sub

    ''' <summary>A T-SQL LIKE pattern as PostgreSQL's: [_] [%] [[] escape, a backslash is plain.</summary>
    Private Function LikePattern(ByVal lit As String) As String
        ' Bracket forms such as [a-c] or [^0-9], which are character sets in SQL Server's LIKE,
        ' stay unchanged and match literally under ILIKE, which knows only % and _.
        Return lit.Replace("\", "\\").Replace("[_]", "\_").Replace("[%]", "\%").Replace("[[]", "[")
    End Function

End Module
