''' <summary>
''' Reads and saves FDIntPaySchedule rows through the inherited DataCommon helpers, rethrowing any
''' failure through LANVOVEXError tagged with the method name and gModuleName.
''' </summary>
Public Class dFDIntPaySchedule
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFDIntPaySchedule"

    Public Function GetEmptyDataTable() As DataTable
        Try
            ' The condition 1=2 matches no row, so only the column layout returns: an empty table
            ' shaped like FDIntPaySchedule, ready for rows that InsertUpdateRecord saves.
            Dim sSql As String = "Select " & dbHelper.GetFieldNames("FDIntPaySchedule") & " from FDIntPaySchedule where 1=2"
            Return OpenDataTable(sSql, "FDIntPaySchedule")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEmptyDataTable", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
