' Stand-in for SQL Server (not the real server): the shapes that the TDS layer (Tds*.vb), the
' batch engine (Engine*.vb) and the T-SQL rewrite (Rewrite*.vb) hand each other.

''' <summary>One column of a result set, as the TDS layer describes it to the client.</summary>
Public Class ColumnInfo
    Public Name As String
    ''' <summary>The CLR type of the values (Integer, Short, Byte, Long, Boolean, Decimal, Double, Single, Date, String, Byte()).</summary>
    Public ClrType As Type
    ''' <summary>The SQL Server type name the client should see: int, smallint, tinyint, bigint, bit, decimal, numeric, money, float, real, datetime, char, varchar, nvarchar, text, ntext, image, varbinary.</summary>
    Public SqlType As String
    Public Size As Integer          ' characters or bytes; -1 for max/unknown
    Public Precision As Byte
    Public Scale As Byte
    Public AllowNull As Boolean = True
    ' Browse (key) information, sent only when the client asked for it (SET NO_BROWSETABLE ON).
    Public BaseTable As String
    Public BaseColumn As String
    Public IsKey As Boolean
    Public IsIdentity As Boolean
    Public IsHidden As Boolean
End Class

''' <summary>A parameter of an RPC call (sp_executesql or a procedure called by name).</summary>
Public Class SqlParam
    Public Name As String           ' with the leading @; Nothing for a positional parameter
    Public Value As Object          ' DBNull.Value for NULL
    Public SqlType As String        ' as declared, e.g. "int", "varchar(50)", "datetime", "money"
    Public IsOutput As Boolean
End Class

''' <summary>An error to send back as SQL Server's ERROR token.</summary>
Public Class TdsException
    Inherits Exception
    Public ReadOnly Number As Integer
    Public ReadOnly Severity As Byte
    Public ReadOnly State As Byte
    Public Sub New(ByVal message As String, Optional ByVal number As Integer = 50000, Optional ByVal severity As Byte = 16, Optional ByVal state As Byte = 1)
        MyBase.New(message)
        Me.Number = number : Me.Severity = severity : Me.State = state
    End Sub
End Class

''' <summary>Where the engine writes what a request produces; the TDS layer turns it into tokens.</summary>
Public Interface IResultSink
    ''' <summary>Starts a result set. withBrowseInfo: also send TABNAME/COLINFO (key info).</summary>
    Sub BeginResult(ByVal columns As IList(Of ColumnInfo), ByVal withBrowseInfo As Boolean)
    Sub Row(ByVal values As Object())
    ''' <summary>Ends a statement: a DONE (or DONEINPROC inside a procedure) with the row count when count is not Nothing.</summary>
    Sub Done(ByVal count As Long?, ByVal inProc As Boolean)
    ''' <summary>A non-fatal message (PRINT, RAISERROR below severity 11): an INFO token.</summary>
    Sub Info(ByVal message As String, ByVal number As Integer)
    ''' <summary>An error raised by a statement; the batch may go on (SQL Server's rules).</summary>
    Sub [Error](ByVal ex As TdsException)
End Interface
