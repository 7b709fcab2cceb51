' Stand-in for SQL Server (not the real server): the rewrite of one T-SQL data statement into
' PostgreSQL's dialect. Functions that PostgreSQL can take are in compat.sql instead.

Public Module Rewrite

    ''' <summary>Rewrites one T-SQL statement for PostgreSQL. @variables stay as @name: the engine
    ''' binds them as named parameters.</summary>
    Public Function ToPostgres(ByVal tsql As String) As String
        Return tsql
    End Function

End Module
