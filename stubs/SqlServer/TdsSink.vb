' Stand-in for SQL Server (not the real server): what the engine produces, as TDS tokens
' (COLMETADATA, TABNAME, COLINFO, ROW, DONE/DONEINPROC/DONEPROC, ERROR, INFO). A statement's DONE is
' held back until the next token, so the last one of a request goes out without the MORE bit.

Friend Class TdsSink
    Implements IResultSink

    Private ReadOnly out As TdsOut
    Private ReadOnly isCancelled As Func(Of Boolean)
    Private types As TdsType()
    Private pendingToken As Byte, pendingStatus As Integer, pendingCmd As Integer, pendingCount As Long
    Private hasPending As Boolean, hadResult As Boolean, hadError As Boolean
    ''' <summary>Inside an RPC every statement's DONE is a DONEINPROC.</summary>
    Public InRpc As Boolean
    ''' <summary>SET FMTONLY ON: the client takes no rows (it would wait for more after them).</summary>
    Public SchemaOnly As Boolean

    Public Sub New(ByVal out As TdsOut, ByVal isCancelled As Func(Of Boolean))
        Me.out = out : Me.isCancelled = isCancelled
    End Sub

    Private Sub Check()
        If isCancelled() Then Throw New OperationCanceledException()
    End Sub

    ''' <summary>Writes the held-back DONE (with MORE when more follows).</summary>
    Public Sub Flush(ByVal more As Boolean)
        If Not hasPending Then Return
        out.Done(pendingToken, pendingStatus Or If(more, 1, 0), pendingCmd, pendingCount)
        hasPending = False
    End Sub

    Public Sub BeginResult(ByVal columns As IList(Of ColumnInfo), ByVal withBrowseInfo As Boolean) Implements IResultSink.BeginResult
        Check() : Flush(True)
        hadResult = True
        types = columns.Select(Function(c) TdsType.FromColumn(c)).ToArray()
        Dim w = out.W
        w.Write(CByte(&H81)) : w.Write(CUShort(columns.Count))
        Dim tables As New List(Of String)
        For i = 0 To columns.Count - 1
            Dim c = columns(i)
            ' nullable; identity (read-only) or updatable (the client takes bit 3 as "not read-only")
            Dim flags = If(c.AllowNull, 1, 0) Or If(c.IsIdentity, &H10, &H8)
            w.Write(0) : w.Write(CUShort(flags))
            types(i).WriteTypeInfo(w, True)
            TdsOut.WriteB(w, c.Name)
            If Not String.IsNullOrEmpty(c.BaseTable) AndAlso Not tables.Contains(c.BaseTable) Then tables.Add(c.BaseTable)
        Next
        If withBrowseInfo Then
            out.Token(&HA4, Sub(b)
                                For Each t In tables
                                    Dim parts = t.Split("."c)
                                    b.Write(CByte(parts.Length))
                                    For Each part In parts : TdsOut.WriteUS(b, part) : Next
                                Next
                            End Sub)
            out.Token(&HA5, Sub(b)
                                For i = 0 To columns.Count - 1
                                    Dim c = columns(i)
                                    Dim tnum = If(String.IsNullOrEmpty(c.BaseTable), 0, tables.IndexOf(c.BaseTable) + 1)
                                    Dim status = If(tnum = 0, &H4, 0) Or If(c.IsKey, &H8, 0) Or If(c.IsHidden, &H10, 0)
                                    Dim diff = tnum > 0 AndAlso Not String.IsNullOrEmpty(c.BaseColumn) AndAlso c.BaseColumn <> c.Name
                                    If diff Then status = status Or &H20
                                    b.Write(CByte((i + 1) And &HFF)) : b.Write(CByte(tnum)) : b.Write(CByte(status))
                                    If diff Then TdsOut.WriteB(b, c.BaseColumn)
                                Next
                            End Sub)
        End If
        out.Spill()
    End Sub

    Public Sub Row(ByVal values As Object()) Implements IResultSink.Row
        Check()
        If SchemaOnly Then Return
        out.W.Write(CByte(&HD1))
        For i = 0 To types.Length - 1
            types(i).WriteValue(out.W, If(i < values.Length, values(i), Nothing))
        Next
        out.Spill()
    End Sub

    Public Sub Done(ByVal count As Long?, ByVal inProc As Boolean) Implements IResultSink.Done
        Check() : Flush(True)
        hasPending = True
        pendingToken = If(inProc OrElse InRpc, CByte(&HFF), CByte(&HFD))
        pendingStatus = If(count.HasValue, &H10, 0) Or If(hadError, 2, 0)
        pendingCmd = If(hadResult, &HC1, 0)
        pendingCount = If(count, 0)
        hadResult = False : hadError = False
    End Sub

    Public Sub Info(ByVal message As String, ByVal number As Integer) Implements IResultSink.Info
        Check() : Flush(True)
        out.Message(&HAB, number, 1, 0, message)
        out.Spill()
    End Sub

    Public Sub [Error](ByVal ex As TdsException) Implements IResultSink.Error
        Flush(True)
        out.Message(&HAA, ex.Number, ex.State, ex.Severity, ex.Message)
        hadError = True
        out.Spill()
    End Sub

    ''' <summary>A DONEPROC ending one RPC of the request.</summary>
    Public Sub DoneProc(ByVal more As Boolean)
        Flush(True)
        out.Done(&HFE, If(more, 1, 0) Or If(hadError, 2, 0), 0, 0)
        hadError = False : hadResult = False : InRpc = False
    End Sub

    ''' <summary>Ends the request: its last DONE (token &amp;HFD) or DONEPROC (&amp;HFE), without MORE.</summary>
    Public Sub Finish(ByVal token As Byte, ByVal more As Boolean)
        If token = &HFE Then DoneProc(more) : Return
        If hasPending AndAlso pendingToken = &HFD AndAlso Not hadError Then Flush(more) : Return
        Flush(True)
        out.Done(&HFD, If(more, 1, 0) Or If(hadError, 2, 0), 0, 0)
        hadError = False
    End Sub
End Class
