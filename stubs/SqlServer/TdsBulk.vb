' Stand-in for SQL Server (not the real server): SqlBulkCopy. The client first asks for the target's
' columns (identity ones flagged, so that the client leaves them out) and their collations
' (sp_tablecollations_100: answered here with NULL collations), then
' sends "insert bulk T (...)" and a BULK LOAD message (type 7: COLMETADATA, ROW tokens, DONE), whose
' rows go into T as parameterised INSERTs through the engine.
Imports System.IO
Imports System.Text.RegularExpressions

Partial Friend Class TdsSession
    Private bulkTable As String

    ''' <summary>The client's preamble batch ("... exec ..sp_tablecollations_100 N'T'") or "insert bulk T (...)";
    ''' False when the batch is neither.</summary>
    Private Function BulkBatch(ByVal sql As String, ByVal sink As TdsSink) As Boolean
        Dim m = Regex.Match(sql, "^\s*insert\s+bulk\s+(.+?)\s*\(", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If m.Success Then
            bulkTable = m.Groups(1).Value
            ' Only the table name is kept. The column list and hints such as CHECK_CONSTRAINTS,
            ' FIRE_TRIGGERS or TABLOCK are ignored.
            sink.Done(Nothing, False)
            Return True
        End If
        m = Regex.Match(sql, "^(.*)\bexec\s+\S*sp_tablecollations\w*\s+N'.*'\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If Not m.Success Then Return False
        Dim cap As New CaptureSink(sink, True)
        Dim t = Regex.Match(m.Groups(1).Value, "\bfrom\s+(.+?)\s+SET\s+FMTONLY\s+OFF", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If t.Success Then
            Using q As New NpgsqlCommand("SELECT attname FROM pg_attribute WHERE attrelid = to_regclass(@t) AND attnum > 0 AND attidentity <> ''", pg)
                q.Parameters.AddWithValue("t", t.Groups(1).Value.Split("."c).Last().Trim("["c, "]"c, """"c).ToLowerInvariant())
                Using rd = q.ExecuteReader()
                    While rd.Read() : cap.Identity.Add(rd.GetString(0)) : End While
                End Using
            End Using
        End If
        Run(sink, Sub() engine.ExecuteBatch(m.Groups(1).Value, New List(Of SqlParam)(), cap))
        If cap.Columns Is Nothing Then Return True
        Dim cols As New List(Of ColumnInfo) From {New ColumnInfo With {.Name = "colid", .ClrType = GetType(Integer), .SqlType = "int"}}
        For Each n In {"name", "tds_collation_28", "tds_collation_90", "tds_collation_100", "collation_28", "collation_90", "collation_100"}
            cols.Add(New ColumnInfo With {.Name = n, .ClrType = GetType(String), .SqlType = "nvarchar(128)", .Size = 128})
        Next
        sink.BeginResult(cols, False)
        For i = 0 To cap.Columns.Count - 1
            sink.Row(New Object() {i + 1, cap.Columns(i).Name, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value})
        Next
        sink.Done(cap.Columns.Count, False)
        Return True
    End Function

    ''' <summary>A BULK LOAD message: its rows inserted into the "insert bulk" target; DONE with the count.</summary>
    Private Sub BulkLoad(ByVal data As Byte(), ByVal sink As TdsSink)
        Dim r As New BinaryReader(New MemoryStream(data), Encoding.Unicode)
        Dim names As New List(Of String), types As New List(Of TdsType)
        Dim rows As New List(Of Object())
        While r.BaseStream.Position < r.BaseStream.Length
            Dim tok = r.ReadByte()
            If tok = &H81 Then
                Dim n = r.ReadUInt16()
                If n = &HFFFF Then n = 0
                For i = 1 To n
                    r.ReadUInt32() : r.ReadUInt16()                 ' user type, flags
                    Dim t = TdsType.ReadTypeInfo(r)
                    If t.Code = TdsType.TEXT OrElse t.Code = TdsType.NTEXT OrElse t.Code = TdsType.IMAGE Then r.ReadBytes(r.ReadUInt16() * 2)
                    types.Add(t)
                    names.Add(Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2)))
                Next
            ElseIf tok = &HD1 Then
                Dim row(types.Count - 1) As Object
                For i = 0 To types.Count - 1
                    Dim t = types(i)
                    If t.Code = TdsType.TEXT OrElse t.Code = TdsType.NTEXT OrElse t.Code = TdsType.IMAGE Then
                        Dim pl = r.ReadByte()
                        If pl = 0 Then row(i) = DBNull.Value : Continue For
                        r.ReadBytes(pl + 8)                           ' text pointer, timestamp
                    End If
                    If t.Code = TdsType.DECIMALN OrElse t.Code = TdsType.NUMERICN Then    ' the client sends sign + 16 bytes whatever the length says
                        If r.ReadByte() = 0 Then row(i) = DBNull.Value : Continue For
                        row(i) = t.ReadValue(New BinaryReader(New MemoryStream({CByte(17)}.Concat(r.ReadBytes(17)).ToArray())))
                        Continue For
                    End If
                    row(i) = t.ReadValue(r)
                Next
                rows.Add(row)
            Else
                Exit While                                            ' DONE
            End If
        End While
        Dim count = 0L
        Dim cap As New CaptureSink(sink, False)
        Dim colList = String.Join(", ", names.Select(Function(n) "[" & n.Replace("]", "]]") & "]"))
        For start = 0 To rows.Count - 1 Step 100
            If cancelled OrElse cap.Failed Then Exit For
            Dim ps As New List(Of SqlParam), vals As New List(Of String)
            For k = start To Math.Min(start + 99, rows.Count - 1)
                Dim pn As New List(Of String)
                For i = 0 To types.Count - 1
                    Dim p = "@b" & k & "_" & i
                    ps.Add(New SqlParam With {.Name = p, .SqlType = types(i).SqlName(), .Value = rows(k)(i)})
                    pn.Add(p)
                Next
                vals.Add("(" & String.Join(", ", pn) & ")")
            Next
            ' Rows go in as ordinary INSERTs of up to 100 rows each, so triggers fire and check
            ' constraints apply. SQL Server's bulk load skips both unless the client asks for
            ' them.
            Run(sink, Sub() engine.ExecuteBatch("INSERT INTO " & bulkTable & " (" & colList & ") VALUES " & String.Join(", ", vals), ps, cap))
            If Not cap.Failed Then count += vals.Count
        Next
        bulkTable = Nothing
        sink.Done(count, False)
    End Sub

    ''' <summary>Keeps the last result's columns; passes errors and messages on, and (pass) all else.</summary>
    Private Class CaptureSink
        Implements IResultSink
        Private ReadOnly inner As IResultSink
        Public Columns As IList(Of ColumnInfo)
        Public Failed As Boolean
        Public ReadOnly Identity As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly pass As Boolean
        Public Sub New(ByVal inner As IResultSink, ByVal pass As Boolean)
            Me.inner = inner : Me.pass = pass
        End Sub
        Public Sub BeginResult(ByVal columns As IList(Of ColumnInfo), ByVal withBrowseInfo As Boolean) Implements IResultSink.BeginResult
            Me.Columns = columns
            For Each c In columns
                c.IsIdentity = c.IsIdentity OrElse Identity.Contains(c.Name)
            Next
            If pass Then inner.BeginResult(columns, withBrowseInfo)
        End Sub
        Public Sub Row(ByVal values As Object()) Implements IResultSink.Row
            If pass Then inner.Row(values)
        End Sub
        Public Sub Done(ByVal count As Long?, ByVal inProc As Boolean) Implements IResultSink.Done
            If pass Then inner.Done(count, inProc)
        End Sub
        Public Sub Info(ByVal message As String, ByVal number As Integer) Implements IResultSink.Info
            inner.Info(message, number)
        End Sub
        Public Sub [Error](ByVal ex As TdsException) Implements IResultSink.Error
            Failed = True : inner.Error(ex)
        End Sub
    End Class
End Class
