' Stand-in for SQL Server (not the real server): the rewrite of one T-SQL data statement into
' PostgreSQL's dialect. Functions that PostgreSQL can take are in compat.sql instead.
' The statement is cut into tokens by ScriptDom, nested by parentheses into groups, changed
' in place (RewriteExpr.vb: expressions and selects; RewriteStmt.vb: UPDATE/DELETE/DDL) and
' written out again. Names are lower-cased (quoted when PostgreSQL reserves them), #t is the temp
' table "#t", string columns in DDL get COLLATE ci (case-blind, as SQL Server's default collation),
' ORDER BY puts NULLs first, LIKE becomes ILIKE; SELECT @v = x becomes x AS "@v".
Imports Microsoft.SqlServer.TransactSql.ScriptDom

Public Module Rewrite

    ''' <summary>Rewrites one T-SQL statement for PostgreSQL. @variables stay as @name: the engine
    ''' binds them as named parameters.</summary>
    Public Function ToPostgres(ByVal tsql As String) As String
        Dim l = Tree(Lex(tsql), 0)
        While l.Count > 0 AndAlso l(l.Count - 1).Is(";") : l.RemoveAt(l.Count - 1) : End While
        Funcs(l)
        Sel(l, l.Count > 0 AndAlso l(0).Is("UPDATE"))
        Stmt(l)
        Return Emit(l)
    End Function

    ' ---- tokens ----

    Friend Enum TT
        W   ' word: keyword (Id False) or identifier
        S   ' string literal, as PostgreSQL writes it
        N   ' number
        V   ' @variable
        O   ' operator or punctuation
        G   ' (group)
        R   ' PostgreSQL text made here, written as it is
    End Enum

    Friend Class Tok
        Public K As TT, T As String, U As String, Id As Boolean, Kids As List(Of Tok)
        Public Sub New(ByVal k As TT, ByVal t As String, Optional ByVal id As Boolean = False)
            Me.K = k : Me.T = t : Me.U = t.ToUpperInvariant() : Me.Id = id
        End Sub
        ''' <summary>A keyword (not an identifier) or operator with this text.</summary>
        Public Function [Is](ByVal ParamArray words() As String) As Boolean
            If K = TT.W AndAlso Id Then Return False
            If K <> TT.W AndAlso K <> TT.O AndAlso K <> TT.R Then Return False
            Return Array.IndexOf(words, U) >= 0
        End Function
        Public Function IsName() As Boolean
            Return K = TT.W AndAlso Id
        End Function
    End Class

    Friend Function Raw(ByVal text As String) As Tok
        Return New Tok(TT.R, text)
    End Function

    Friend Function Grp(ByVal kids As List(Of Tok)) As Tok
        Dim g As New Tok(TT.G, "()") : g.Kids = kids : Return g
    End Function

    Private Function Lex(ByVal sql As String) As List(Of Tok)
        Dim errs As IList(Of ParseError) = Nothing
        Dim r As New List(Of Tok)
        For Each t In New TSql160Parser(True).GetTokenStream(New IO.StringReader(sql), errs)
            Dim s = t.Text
            Select Case t.TokenType
                Case TSqlTokenType.WhiteSpace, TSqlTokenType.SingleLineComment, TSqlTokenType.MultilineComment, TSqlTokenType.EndOfFile
                Case TSqlTokenType.Identifier : r.Add(New Tok(TT.W, s, True))
                Case TSqlTokenType.QuotedIdentifier
                    Dim q = s.Substring(1, s.Length - 2)
                    q = If(s(0) = "["c, q.Replace("]]", "]"), q.Replace("""""", """"))
                    r.Add(New Tok(TT.W, q, True))
                Case TSqlTokenType.AsciiStringLiteral : r.Add(New Tok(TT.S, s))
                Case TSqlTokenType.UnicodeStringLiteral : r.Add(New Tok(TT.S, s.Substring(1)))
                Case TSqlTokenType.Integer, TSqlTokenType.Numeric, TSqlTokenType.Real : r.Add(New Tok(TT.N, s))
                Case TSqlTokenType.Money : r.Add(New Tok(TT.N, s.TrimStart("$"c))) ' $0.00: a money constant
                Case TSqlTokenType.Variable : r.Add(New Tok(TT.V, s))
                Case Else
                    If s.Length > 0 AndAlso (Char.IsLetter(s(0)) OrElse s(0) = "_"c) Then
                        r.Add(New Tok(TT.W, s))
                    Else
                        ' ScriptDom gives <> >= <= != as two tokens
                        Dim p = If(r.Count > 0, r(r.Count - 1), Nothing)
                        If p IsNot Nothing AndAlso p.K = TT.O AndAlso (p.T = "<" OrElse p.T = ">" OrElse p.T = "!") AndAlso (s = "=" OrElse s = ">" OrElse s = "<") AndAlso Not (p.T = ">" AndAlso s <> "=") Then
                            Dim m = p.T & s
                            m = If(m = "!=", "<>", If(m = "!<", ">=", If(m = "!>", "<=", m)))
                            r(r.Count - 1) = New Tok(TT.O, m)
                        Else
                            r.Add(New Tok(TT.O, s))
                        End If
                    End If
            End Select
        Next
        ' names: dbo.x -> x, db..x -> x, tempdb..x -> x
        Dim i = 0
        While i < r.Count
            If i + 2 < r.Count AndAlso r(i).K = TT.W AndAlso r(i + 1).T = "." AndAlso r(i + 2).T = "." Then
                r.RemoveRange(i, 3) : Continue While
            End If
            If i + 1 < r.Count AndAlso r(i).K = TT.W AndAlso r(i).U = "DBO" AndAlso r(i + 1).T = "." AndAlso (i = 0 OrElse r(i - 1).T <> ".") Then
                r.RemoveRange(i, 2) : Continue While
            End If
            i += 1
        End While
        Return r
    End Function

    Private Function Tree(ByVal flat As List(Of Tok), ByRef pos As Integer) As List(Of Tok)
        Dim l As New List(Of Tok)
        While pos < flat.Count
            Dim t = flat(pos) : pos += 1
            If t.K = TT.O AndAlso t.T = "(" Then
                l.Add(Grp(Tree(flat, pos)))
            ElseIf t.K = TT.O AndAlso t.T = ")" Then
                Return l
            Else
                l.Add(t)
            End If
        End While
        Return l
    End Function

    ' ---- writing out ----

    ' PostgreSQL's reserved words (and those that cannot name a column), quoted when used as names
    Private ReadOnly Reserved As New HashSet(Of String)(("all analyse analyze and any array as asc asymmetric both case cast check collate column " &
        "constraint create current_catalog current_date current_role current_time current_timestamp current_user default deferrable desc " &
        "distinct do else end except false fetch for foreign from grant group having in initially intersect into lateral leading limit " &
        "localtime localtimestamp not null offset on only or order placing primary references returning select session_user some symmetric " &
        "table then to trailing true union unique user using variadic when where window with authorization binary collation concurrently " &
        "cross current_schema freeze full ilike inner is isnull join left like natural notnull outer overlaps right similar tablesample verbose " &
        "year month day hour minute second over filter within without").Split(" "c))

    Friend Function Name(ByVal n As String) As String
        Dim s = n.ToLowerInvariant()
        If Reserved.Contains(s) OrElse Not Text.RegularExpressions.Regex.IsMatch(s, "^[a-z_][a-z0-9_$]*$") Then Return """" & s.Replace("""", """""") & """"
        Return s
    End Function

    Friend Function Emit(ByVal l As List(Of Tok)) As String
        Dim sb As New StringBuilder
        EmitTo(l, sb)
        Return sb.ToString()
    End Function

    Private Sub EmitTo(ByVal l As List(Of Tok), ByVal sb As StringBuilder)
        For i = 0 To l.Count - 1
            Dim t = l(i)
            If i > 0 AndAlso t.T <> "," AndAlso t.T <> "." AndAlso l(i - 1).T <> "." AndAlso Not (t.K = TT.G AndAlso l(i - 1).K = TT.W) Then sb.Append(" "c)
            Select Case t.K
                Case TT.G : sb.Append("("c) : EmitTo(t.Kids, sb) : sb.Append(")"c)
                Case TT.W
                    If t.Id AndAlso i + 1 < l.Count AndAlso l(i + 1).K = TT.G AndAlso Text.RegularExpressions.Regex.IsMatch(t.T, "^[A-Za-z_][A-Za-z0-9_$]*$") AndAlso Not (i > 0 AndAlso l(i - 1).Is("TABLE", "INTO")) Then
                        sb.Append(t.T.ToLowerInvariant())   ' a function's name (not a table's before its column list)
                    ElseIf t.Id Then
                        sb.Append(Name(t.T))
                    Else
                        sb.Append(t.T)
                    End If
                Case Else : sb.Append(t.T)
            End Select
        Next
    End Sub

    ' ---- helpers over one level ----

    ''' <summary>Splits a level at its commas.</summary>
    Friend Function Split(ByVal l As List(Of Tok), Optional ByVal a As Integer = 0, Optional ByVal b As Integer = -1) As List(Of List(Of Tok))
        If b < 0 Then b = l.Count
        Dim r As New List(Of List(Of Tok)) From {New List(Of Tok)}
        For i = a To b - 1
            If l(i).K = TT.O AndAlso l(i).T = "," Then r.Add(New List(Of Tok)) Else r(r.Count - 1).Add(l(i))
        Next
        Return r
    End Function

    Friend Function Join(ByVal parts As IEnumerable(Of List(Of Tok)), Optional ByVal sep As String = ",") As List(Of Tok)
        Dim r As New List(Of Tok)
        For Each p In parts
            If r.Count > 0 Then r.Add(If(sep = ",", New Tok(TT.O, ","), Raw(sep)))
            r.AddRange(p)
        Next
        Return r
    End Function

    ''' <summary>Index of the first keyword of words at this level from start, or -1.</summary>
    Friend Function Find(ByVal l As List(Of Tok), ByVal start As Integer, ByVal ParamArray words() As String) As Integer
        For i = Math.Max(start, 0) To l.Count - 1
            If l(i).Is(words) Then Return i
        Next
        Return -1
    End Function

End Module
