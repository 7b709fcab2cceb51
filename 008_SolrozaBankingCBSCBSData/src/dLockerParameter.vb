''' <summary>
''' Reads the whole LockerParameter table, or runs a caller-supplied query instead, and writes
''' changes back through UpdateDataTable.
''' </summary>
Public Class dLockerParameter
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLockerParameter"
    Protected Const TableName As String = "LockerParameter"

    Public Function GetRecord(Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSelQry As String
            If IsNothing(sQuery) Then
                sSelQry = "Select " & GetFieldNames(TableName) & " from LockerParameter"
            Else
                sSelQry = sQuery
            End If
            GetRecord = OpenDataTable(sSelQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            ' A save failure is swallowed and reported only as False.
            InsertUpdateRecord = False
        End Try
    End Function

End Class
