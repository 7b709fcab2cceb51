''' <summary>
''' Reads and saves MisFrequency rows. GetRecord runs either a select of the whole table or the
''' caller's own SQL through OpenDataTable. InsertUpdateRecord passes an edited table to
''' UpdateDataTable. Both methods wrap errors with LANVOVEXError.
''' </summary>
Public Class dMisFrequency
    Inherits DataCommon


#Region "Data Handler for Table"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dMisFrequency"
    Protected Const TableName As String = "MisFrequency"

#End Region

#Region "Methods"
    Public Function GetRecord(Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim() = "" Then
                ' Because sQuery is ByRef, the generated SQL is written back into the caller's
                ' variable.
                sQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from MisFrequency "
            Else
                sQuery = sQuery
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

#End Region


End Class
