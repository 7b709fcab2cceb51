' DataCommon's protected members for the tests, reached as the data classes reach them, from a class
' that inherits it.
Friend Class Db
    Inherits Solroza.Banking.CBS.CBSData.DataCommon
    Public Function Table(ByVal sql As String, Optional ByVal tableName As String = "") As DataTable
        Return OpenDataTable(sql, tableName)
    End Function
    Public Function Scalar(ByVal sql As String) As Object
        Return ExecuteScalar(sql)
    End Function
    Public Sub Execute(ByVal sql As String)
        ExecuteQuery(sql)
    End Sub
    Public Sub Save(ByVal dt As DataTable)
        UpdateDataTable(dt)
    End Sub
    Public Function GetTransaction(ByRef conn As Common.DbConnection) As Common.DbTransaction
        Return GetTransactionObject(conn)
    End Function
    ' Runs the statement in a transaction of its own that is committed or rolled back.
    Public Sub ExecuteInTransaction(ByVal sql As String, ByVal bCommit As Boolean)
        Dim conn As Common.DbConnection = Nothing
        Dim tr As Common.DbTransaction = GetTransactionObject(conn)
        ExecuteQuery(sql, conn, tr)
        If bCommit Then tr.Commit() Else tr.Rollback()
        conn.Close()
    End Sub
End Class
