' Stand-in for SQL Server (not the real server): the batch engine. It runs T-SQL batches and
' procedures statement by statement on one PostgreSQL session, handing each data statement to
' the rewrite (Rewrite.ToPostgres) and its results to the TDS layer through an IResultSink.

Public Class Engine
    Implements IDisposable

    Private ReadOnly pg As NpgsqlConnection

    Public Sub New(ByVal connection As NpgsqlConnection)
        pg = connection
    End Sub

    ''' <summary>The database the client logged in to.</summary>
    Public Property Database As String

    ''' <summary>Runs a batch (SQL batch packet, or sp_executesql's @stmt with its parameters).
    ''' OUTPUT parameters get their new values in SqlParam.Value.</summary>
    Public Sub ExecuteBatch(ByVal sql As String, ByVal params As IList(Of SqlParam), ByVal sink As IResultSink)
        Throw New TdsException("Engine not written yet")
    End Sub

    ''' <summary>Runs a stored procedure called by name (RPC or EXEC); returns its RETURN status.
    ''' OUTPUT parameters get their new values in SqlParam.Value.</summary>
    Public Function ExecuteProc(ByVal name As String, ByVal params As IList(Of SqlParam), ByVal sink As IResultSink) As Integer
        Throw New TdsException("Could not find stored procedure '" & name & "'.", 2812)
    End Function

    ''' <summary>Transaction manager requests of the client (and BEGIN TRAN / COMMIT / ROLLBACK).</summary>
    Public Sub BeginTransaction()
    End Sub
    Public Sub CommitTransaction()
    End Sub
    Public Sub RollbackTransaction()
    End Sub
    ''' <summary>@@TRANCOUNT.</summary>
    Public ReadOnly Property TransactionCount As Integer

    ''' <summary>A pooled connection's reset: roll back, drop temp tables, clear session settings.</summary>
    Public Sub ResetSession()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        pg.Dispose()
    End Sub
End Class
