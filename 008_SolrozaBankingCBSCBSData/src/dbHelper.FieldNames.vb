Partial Public NotInheritable Class dbHelper

    ''' <summary>
    ''' The field list the select queries use for a table. Every field of the table is taken, so
    ''' this returns "*" (and GetFieldNames(table, "a") gives "a.*").
    ''' </summary>
    Public Shared Function GetFieldNames(ByVal sTableName As String) As String
        Return "*"
    End Function

End Class
