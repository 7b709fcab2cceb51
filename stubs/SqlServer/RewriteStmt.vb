' Stand-in for SQL Server (not the real server): the rewrite of whole T-SQL statements whose
' shape PostgreSQL writes differently (SELECT INTO, UPDATE/DELETE with FROM, old outer joins, DDL).

Partial Public Module Rewrite

    Private Function Kw(ByVal text As String) As Tok
        Return New Tok(TT.W, text)
    End Function

    Friend Sub Stmt(ByVal l As List(Of Tok))
        If l.Count = 0 Then Exit Sub
        Select Case l(0).U
            Case "SELECT", "WITH" : SelectInto(l)
            Case "INSERT" : If l.Count > 1 AndAlso Not l(1).Is("INTO") Then l.Insert(1, Kw("INTO"))
            Case "UPDATE" : Update(l)
            Case "DELETE" : Delete(l)
            Case "CREATE"
                Dim k = 1
                ' CLUSTERED and NONCLUSTERED are dropped, so a clustered key here does not order
                ' how the table's rows are stored, as it does in SQL Server. UNIQUE is kept.
                While k < l.Count AndAlso l(k).Is("UNIQUE", "CLUSTERED", "NONCLUSTERED")
                    If l(k).Is("UNIQUE") Then k += 1 Else l.RemoveAt(k)
                End While
                If k < l.Count AndAlso l(k).Is("TABLE") Then CreateTable(l)
                If k < l.Count AndAlso l(k).Is("INDEX") Then CreateIndex(l, k)
            Case "ALTER"
                If l.Count > 3 AndAlso l(1).Is("TABLE") Then AlterTable(l)
                If l.Count > 1 AndAlso l(1).Is("VIEW") Then   ' dropped and made again: OR REPLACE can't change a column's type
                    Dim a = Find(l, 2, "AS")
                    l(0) = Raw("CREATE")
                    ' Unlike SQL Server's ALTER VIEW, which keeps the view's existing permissions,
                    ' the view here is dropped and created anew.
                    If a > 2 Then l.InsertRange(0, {Raw("DROP VIEW IF EXISTS")}.Concat(l.GetRange(2, a - 2)).Concat({Raw(";")}).ToList())
                End If
        End Select
    End Sub

    Private Function IsTemp(ByVal t As Tok) As Boolean
        Return t.K = TT.W AndAlso t.T.StartsWith("#")
    End Function

    ''' <summary>SELECT ... INTO t FROM -> CREATE [TEMP] TABLE t AS SELECT ... FROM.</summary>
    Private Sub SelectInto(ByVal l As List(Of Tok))
        Dim s = Find(l, 0, "SELECT")
        If s < 0 Then Exit Sub
        Dim i = Find(l, s, "INTO", "FROM")
        If i < 0 OrElse Not l(i).Is("INTO") OrElse i + 1 >= l.Count Then Exit Sub
        Dim n = 1
        While i + n + 1 < l.Count AndAlso l(i + n).T = "." : n += 2 : End While
        Dim target = l.GetRange(i + 1, n)
        l.RemoveRange(i, n + 1)
        Dim pre As New List(Of Tok) From {Raw(If(IsTemp(target(0)), "CREATE TEMP TABLE", "CREATE TABLE"))}
        pre.AddRange(target) : pre.Add(Raw("AS"))
        l.InsertRange(0, pre)
    End Sub

    ' ---- FROM lists ----

    Private Class Ref
        Public Toks As List(Of Tok)      ' the table and its alias
        Public JoinType As List(Of Tok)  ' INNER JOIN / LEFT OUTER JOIN ...; Nothing for the first
        Public Cond As List(Of Tok)      ' ON condition
        Public Function Table() As String
            Return If(Toks(0).K = TT.W, Toks(0).T.ToLowerInvariant(), "")
        End Function
        Public Function AliasName() As String
            Dim last = Toks(Toks.Count - 1)
            Return If(Toks.Count > 1 AndAlso last.IsName(), last.T.ToLowerInvariant(), Table())
        End Function
        Public Function Inner() As Boolean
            Return JoinType Is Nothing OrElse JoinType.TrueForAll(Function(t) t.Is("INNER", "JOIN"))
        End Function
    End Class

    Private Function JoinStart(ByVal it As List(Of Tok), ByVal k As Integer) As Boolean
        Dim t = it(k)
        If t.Is("LEFT", "RIGHT") Then Return k + 1 < it.Count AndAlso it(k + 1).K <> TT.G
        Return t.Is("INNER", "FULL", "CROSS", "JOIN")
    End Function

    ''' <summary>One FROM item (a table or a join chain) as its tables.</summary>
    Private Function Chain(ByVal it As List(Of Tok)) As List(Of Ref)
        Dim r As New List(Of Ref)
        Dim k = 0
        Dim cur As New Ref With {.Toks = New List(Of Tok)}
        r.Add(cur)
        Dim inCond = False
        While k < it.Count
            If JoinStart(it, k) Then
                cur = New Ref With {.Toks = New List(Of Tok), .JoinType = New List(Of Tok)}
                r.Add(cur)
                While k < it.Count AndAlso Not it(k).Is("JOIN") : cur.JoinType.Add(it(k)) : k += 1 : End While
                If k < it.Count Then cur.JoinType.Add(it(k)) : k += 1
                inCond = False
                Continue While
            End If
            If it(k).Is("ON") AndAlso Not inCond Then
                inCond = True : cur.Cond = New List(Of Tok) : k += 1 : Continue While
            End If
            If inCond Then cur.Cond.Add(it(k)) Else If Not it(k).Is("AS") Then cur.Toks.Add(it(k))
            k += 1
        End While
        Return r
    End Function

    Private Function ChainToks(ByVal refs As List(Of Ref)) As List(Of Tok)
        Dim r As New List(Of Tok)
        For Each f In refs
            If r.Count > 0 Then r.AddRange(If(f.JoinType, New List(Of Tok) From {Kw("INNER"), Kw("JOIN")}))
            r.AddRange(f.Toks)
            If r.Count > f.Toks.Count AndAlso f.Cond IsNot Nothing Then r.Add(Kw("ON")) : r.AddRange(f.Cond)
        Next
        Return r
    End Function

    ''' <summary>Takes the table named target (by alias or name) out of the FROM items; returns it
    ''' (its tokens) and adds the ON conditions that thereby lose their join to conds.</summary>
    Private Function TakeTarget(ByVal items As List(Of List(Of Tok)), ByVal target As String, ByVal conds As List(Of List(Of Tok))) As List(Of Tok)
        For n = 0 To items.Count - 1
            Dim refs = Chain(items(n))
            Dim hit = refs.FindIndex(Function(f) f.AliasName() = target)
            If hit < 0 Then hit = refs.FindIndex(Function(f) f.Table() = target)
            If hit < 0 Then Continue For
            Dim found = refs(hit)
            If refs.TrueForAll(Function(f) f.Inner()) Then
                ' an inner join chain becomes a list; its conditions go to WHERE
                items.RemoveAt(n)
                Dim k = n
                For Each f In refs
                    If f.Cond IsNot Nothing Then conds.Add(f.Cond)
                    If f IsNot found Then items.Insert(k, f.Toks) : k += 1
                Next
            ElseIf hit = 0 Then
                refs.RemoveAt(0)
                If refs(0).Cond IsNot Nothing Then conds.Add(refs(0).Cond)
                refs(0).JoinType = Nothing : refs(0).Cond = Nothing
                items(n) = ChainToks(refs)
            Else
                Return Nothing
            End If
            Return found.Toks
        Next
        Return Nothing
    End Function

    Private Function AndAll(ByVal conds As List(Of List(Of Tok))) As List(Of Tok)
        Dim r As New List(Of Tok)
        For Each c In conds
            If r.Count > 0 Then r.Add(Kw("AND"))
            r.Add(Grp(c))
        Next
        Return r
    End Function

    ''' <summary>Rebuilds [head] [FROM|USING items] [WHERE conds] from index f (the FROM) to w (the WHERE or end).</summary>
    Private Sub TargetOut(ByVal l As List(Of Tok), ByVal f As Integer, ByVal target As String, ByVal keyword As String, ByVal targetAt As Integer, ByVal targetLen As Integer)
        Dim w = Find(l, f + 1, "WHERE")
        If w < 0 Then w = l.Count
        Dim items = Split(l, f + 1, w)
        Dim conds As New List(Of List(Of Tok))
        Dim taken = TakeTarget(items, target, conds)
        If taken Is Nothing Then
            If keyword <> "FROM" Then l(f) = Kw(keyword)
            Exit Sub
        End If
        If w < l.Count Then conds.Add(l.GetRange(w + 1, l.Count - w - 1))
        l.RemoveRange(f, l.Count - f)
        If items.Count > 0 Then l.Add(Kw(keyword)) : l.AddRange(Join(items))
        If conds.Count > 0 Then l.Add(Kw("WHERE")) : l.AddRange(AndAll(conds))
        l.RemoveRange(targetAt, targetLen)
        Dim targetToks As New List(Of Tok)(taken)
        If targetToks.Count > 1 Then targetToks.Insert(targetToks.Count - 1, Kw("AS"))
        l.InsertRange(targetAt, targetToks)
    End Sub

    ''' <summary>UPDATE a SET ... FROM t a, u WHERE -> UPDATE t AS a SET ... FROM u WHERE.</summary>
    Private Sub Update(ByVal l As List(Of Tok))
        Dim s = Find(l, 1, "SET")
        If s < 0 Then Exit Sub
        Dim f = Find(l, s, "FROM")
        Dim w = Find(l, s, "WHERE")
        If f >= 0 AndAlso w >= 0 AndAlso w < f Then f = -1
        ' SET a.col = ... -> SET col = ...
        Dim e = If(f >= 0, f, If(w >= 0, w, l.Count))
        Dim items = Split(l, s + 1, e)
        For Each it In items
            If it.Count > 3 AndAlso it(0).K = TT.W AndAlso it(1).T = "." AndAlso it(2).K = TT.W AndAlso it(3).T = "=" Then it.RemoveRange(0, 2)
        Next
        l.RemoveRange(s + 1, e - s - 1) : l.InsertRange(s + 1, Join(items))
        f = Find(l, s, "FROM")
        w = Find(l, s, "WHERE")
        If f < 0 OrElse (w >= 0 AndAlso w < f) OrElse s <> 2 Then Exit Sub
        TargetOut(l, f, l(1).T.ToLowerInvariant(), "FROM", 1, 1)
    End Sub

    ''' <summary>DELETE t WHERE -> DELETE FROM t WHERE; DELETE a FROM t a JOIN u ON .. -> DELETE FROM t AS a USING u WHERE ..</summary>
    Private Sub Delete(ByVal l As List(Of Tok))
        If l.Count < 2 Then Exit Sub
        If Not l(1).Is("FROM") Then l.Insert(1, Kw("FROM"))
        Dim f = Find(l, 3, "FROM")
        Dim w = Find(l, 3, "WHERE")
        If f < 0 OrElse (w >= 0 AndAlso w < f) OrElse f <> 3 Then Exit Sub
        TargetOut(l, f, l(2).T.ToLowerInvariant(), "USING", 2, 1)
    End Sub

    ' ---- old outer joins ----

    ''' <summary>FROM a, b WHERE a.x *= b.y -> FROM a LEFT JOIN b ON a.x = b.y (=* the other way), in each SELECT of a UNION.</summary>
    Friend Sub OldJoins(ByVal l As List(Of Tok))
        Dim s = 0
        While s < l.Count
            Dim u = Find(l, s, "UNION", "EXCEPT", "INTERSECT")
            If u < 0 Then u = l.Count
            s = OldJoinsAt(l, s, u) + 1
        End While
    End Sub

    Private Function IsOldJoin(ByVal t As Tok) As Boolean
        Return t.K = TT.O AndAlso (t.T = "*=" OrElse t.T = "=*")
    End Function

    ''' <summary>An old outer join (*=, =*) in l, or in a bracketed term of l.</summary>
    Friend Function HasOldJoin(ByVal l As List(Of Tok)) As Boolean
        Return l.Exists(Function(t) IsOldJoin(t) OrElse t.K = TT.G AndAlso t.Kids.Exists(AddressOf IsOldJoin))
    End Function

    ''' <summary>OldJoins for the SELECT in l(s) .. l(u - 1); returns where that SELECT now ends.</summary>
    Private Function OldJoinsAt(ByVal l As List(Of Tok), ByVal s As Integer, ByVal u As Integer) As Integer
        Dim f = Find(l, s, "FROM"), w = Find(l, s, "WHERE")
        If f < 0 OrElse w < f OrElse w >= u Then Return u
        Dim e = w + 1
        While e < l.Count AndAlso Not l(e).Is("GROUP", "HAVING", "ORDER", "UNION", "EXCEPT", "INTERSECT", "FOR", "OPTION") AndAlso Not (l(e).K = TT.R AndAlso l(e).U.StartsWith("LIMIT")) : e += 1 : End While
        If Not HasOldJoin(l.GetRange(w, e - w)) Then Return u
        ' the WHERE's AND terms
        Dim terms As New List(Of List(Of Tok)) From {New List(Of Tok)}
        Dim betw = False
        For k = w + 1 To e - 1
            If l(k).Is("BETWEEN") Then betw = True
            If l(k).Is("AND") AndAlso Not betw Then terms.Add(New List(Of Tok)) : Continue For
            If l(k).Is("AND") Then betw = False
            terms(terms.Count - 1).Add(l(k))
        Next
        Dim items = Split(l, f + 1, w)
        Dim refs = items.Select(Function(it) Chain(it)(0)).ToList()
        Dim joins As New Dictionary(Of Integer, List(Of List(Of Tok)))
        Dim rest As New List(Of List(Of Tok))
        For n = 0 To terms.Count - 1
            ' (a.x *= b.y): the term in brackets
            If terms(n).Count = 1 AndAlso terms(n)(0).K = TT.G AndAlso terms(n)(0).Kids.Exists(AddressOf IsOldJoin) AndAlso Not terms(n)(0).Kids.Exists(Function(t) t.Is("AND", "OR")) Then terms(n) = terms(n)(0).Kids
        Next
        For Each tm In terms
            Dim op = tm.FindIndex(AddressOf IsOldJoin)
            If op <= 0 Then rest.Add(tm) : Continue For
            Dim inner = If(tm(op).T = "*=", tm.GetRange(op + 1, tm.Count - op - 1), tm.GetRange(0, op))
            Dim q = If(inner.Count >= 3 AndAlso inner(1).T = ".", inner(0).T.ToLowerInvariant(), "")
            Dim n = refs.FindIndex(Function(r) r.AliasName() = q)
            If n < 0 Then n = refs.FindIndex(Function(r) r.Table() = q)
            tm(op) = New Tok(TT.O, "=")
            If n < 0 Then rest.Add(tm) : Continue For
            If Not joins.ContainsKey(n) Then joins(n) = New List(Of List(Of Tok))
            joins(n).Add(tm)
        Next
        ' a filter on an outer-joined table alone belongs to its join (SQL Server applied it before the join)
        For Each tm In rest.ToList()
            Dim qs = Enumerable.Range(0, Math.Max(tm.Count - 1, 0)).Where(Function(k) tm(k).K = TT.W AndAlso tm(k + 1).T = ".").Select(Function(k) tm(k).T.ToLowerInvariant()).Distinct().ToList()
            If qs.Count <> 1 Then Continue For
            Dim n = refs.FindIndex(Function(r) r.AliasName() = qs(0))
            If n >= 0 AndAlso joins.ContainsKey(n) Then joins(n).Add(tm) : rest.Remove(tm)
        Next
        Dim nf As New List(Of Tok)
        For n = 0 To items.Count - 1
            If joins.ContainsKey(n) Then Continue For
            If nf.Count > 0 Then nf.Add(Raw("CROSS JOIN"))
            nf.AddRange(items(n))
        Next
        For Each kv In joins
            nf.Add(Raw("LEFT JOIN")) : nf.AddRange(items(kv.Key)) : nf.Add(Kw("ON")) : nf.AddRange(AndAll(kv.Value))
        Next
        Dim nw = AndAll(rest)
        l.RemoveRange(f + 1, e - f - 1)
        If nw.Count > 0 Then nf.Add(Kw("WHERE")) : nf.AddRange(nw)
        l.InsertRange(f + 1, nf)
        Return u + f + 1 + nf.Count - e
    End Function

    ' ---- DDL ----

    ''' <summary>A column definition (name type modifiers) or a table constraint, for PostgreSQL.</summary>
    Private Function ColDef(ByVal it As List(Of Tok)) As List(Of Tok)
        Dim r As New List(Of Tok)
        Dim k = 0, isCol = False
        If it.Count > 1 AndAlso Not it(0).Is("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "INDEX") AndAlso it(1).K = TT.W Then
            Dim used As Integer
            r.Add(it(0)) : r.Add(Raw(TypeAt(it, 1, True, used)))
            k = 1 + used : isCol = True
        End If
        While k < it.Count
            Dim t = it(k)
            ' T-SQL takes a table constraint after the last column without a comma
            If isCol AndAlso t.Is("CONSTRAINT", "PRIMARY", "UNIQUE") AndAlso it.Skip(k).Take(6).Any(Function(x) x.K = TT.G) AndAlso
               Not it.Skip(k).TakeWhile(Function(x) x.K <> TT.G).Any(Function(x) x.Is("DEFAULT", "CHECK", "REFERENCES")) Then r.Add(New Tok(TT.O, ",")) : isCol = False
            If t.Is("IDENTITY") Then
                Dim opt = ""
                If k + 1 < it.Count AndAlso it(k + 1).K = TT.G Then
                    Dim a = Split(it(k + 1).Kids)
                    If a.Count = 2 Then opt = " (START WITH " & Emit(a(0)) & " INCREMENT BY " & Emit(a(1)) & ")"
                    k += 1
                End If
                ' GENERATED BY DEFAULT lets an INSERT give the identity column its own value. SQL
                ' Server refuses that unless IDENTITY_INSERT is on for the table.
                r.Add(Raw("GENERATED BY DEFAULT AS IDENTITY" & opt))
            ElseIf t.Is("CLUSTERED", "NONCLUSTERED", "ROWGUIDCOL") Then
            ElseIf t.K = TT.G AndAlso k > 0 AndAlso it(k - 1).Is("KEY", "UNIQUE", "NONCLUSTERED", "CLUSTERED") Then
                r.Add(Grp(t.Kids.Where(Function(c) Not c.Is("ASC", "DESC")).ToList()))
            ElseIf t.Is("COLLATE") OrElse (t.Is("ON") AndAlso k + 1 < it.Count AndAlso it(k + 1).K = TT.W) Then
                ' A COLLATE clause or an ON filegroup is skipped together with its argument, so a
                ' collation named on a column in T-SQL is never applied here.
                k += 1
            ElseIf t.Is("WITH") AndAlso k + 1 < it.Count AndAlso it(k + 1).K = TT.G Then
                ' WITH (...) options on a constraint are dropped, so settings such as a fill
                ' factor have no effect here.
                k += 1
            ElseIf t.Is("NOT") AndAlso k + 1 < it.Count AndAlso it(k + 1).Is("FOR") Then
                ' NOT FOR REPLICATION is dropped, and with it the difference SQL Server makes for
                ' replication agents.
                k += 2
            Else
                r.Add(t)
            End If
            k += 1
        End While
        Return r
    End Function

    Private Sub CreateTable(ByVal l As List(Of Tok))
        Dim k = Find(l, 0, "TABLE")
        If k + 1 >= l.Count Then Exit Sub
        If IsTemp(l(k + 1)) Then l(k) = Raw("TEMP TABLE")
        If k + 2 < l.Count AndAlso l(k + 2).K = TT.G Then
            l(k + 2) = Grp(Join(Split(l(k + 2).Kids).Select(Function(it) ColDef(it))))
            l.RemoveRange(k + 3, l.Count - k - 3)   ' ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]
        End If
    End Sub

    ''' <summary>CREATE INDEX name ON t (cols) ... -> CREATE INDEX ON t (cols): PostgreSQL names
    ''' indexes per schema, T-SQL per table.</summary>
    Private Sub CreateIndex(ByVal l As List(Of Tok), ByVal k As Integer)
        Dim o = Find(l, k, "ON")
        If o < 0 Then Exit Sub
        ' The index name is removed and PostgreSQL picks its own, so the index does not carry the
        ' name the T-SQL gave it.
        l.RemoveRange(k + 1, o - k - 1)
        o = k + 1
        Dim g = l.FindIndex(o, Function(t) t.K = TT.G)
        If g < 0 Then Exit Sub
        If g + 1 < l.Count AndAlso l(g + 1).Is("INCLUDE") Then g += 2
        ' Everything after the column list, or after INCLUDE's list, is cut. A filtered index's
        ' WHERE and any WITH or ON clause are lost, so the index covers every row where SQL
        ' Server's would cover only the filtered ones.
        l.RemoveRange(g + 1, l.Count - g - 1)
    End Sub

    Private Sub AlterTable(ByVal l As List(Of Tok))
        Dim k = 3
        ' WITH CHECK or WITH NOCHECK is removed, so NOCHECK's skipping of the check on rows
        ' already in the table is not kept.
        If l(k).Is("WITH") AndAlso k + 1 < l.Count AndAlso l(k + 1).U.EndsWith("CHECK") Then l.RemoveRange(k, 2)
        If k >= l.Count Then Exit Sub
        If l(k).Is("ADD") Then
            Dim items = Split(l, k + 1)
            Dim r As New List(Of List(Of Tok))
            For Each it In items
                ' CONSTRAINT df DEFAULT x FOR col -> ALTER COLUMN col SET DEFAULT x
                Dim fo = Find(it, 0, "FOR")
                Dim df = Find(it, 0, "DEFAULT")
                If df >= 0 AndAlso fo > df AndAlso fo + 1 < it.Count Then
                    Dim nl As New List(Of Tok) From {Kw("ALTER"), Kw("COLUMN"), it(fo + 1), Kw("SET")}
                    nl.AddRange(it.GetRange(df, fo - df))
                    r.Add(nl)
                Else
                    Dim nl = ColDef(it) : nl.Insert(0, Kw("ADD")) : r.Add(nl)
                End If
            Next
            l.RemoveRange(k, l.Count - k) : l.AddRange(Join(r))
        ElseIf l(k).Is("ALTER") AndAlso k + 3 < l.Count AndAlso l(k + 1).Is("COLUMN") Then
            Dim col = l(k + 2)
            Dim used As Integer
            Dim ty = TypeAt(l, k + 3, True, used)
            Dim tail = l.GetRange(k + 3 + used, l.Count - k - 3 - used)
            l.RemoveRange(k + 3, l.Count - k - 3)
            l.Add(Raw("TYPE " & ty & " USING " & Emit(New List(Of Tok) From {col}) & "::" & ty.Replace(" COLLATE ci", "")))
            If tail.Count > 0 AndAlso tail(0).Is("NOT") Then l.AddRange({New Tok(TT.O, ","), Kw("ALTER"), Kw("COLUMN"), col, Raw("SET NOT NULL")})
            If tail.Count > 0 AndAlso tail(0).Is("NULL") Then l.AddRange({New Tok(TT.O, ","), Kw("ALTER"), Kw("COLUMN"), col, Raw("DROP NOT NULL")})
        ElseIf l(k).Is("DROP") AndAlso k + 1 < l.Count AndAlso l(k + 1).Is("COLUMN") Then
            Dim items = Split(l, k + 2)
            l.RemoveRange(k, l.Count - k)
            l.AddRange(Join(items.Select(Function(it) New List(Of Tok)({Kw("DROP"), Kw("COLUMN")}).Concat(it).ToList())))
        End If
    End Sub

End Module
