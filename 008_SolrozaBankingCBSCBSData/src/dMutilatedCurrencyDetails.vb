''' <summary>
''' Reads and saves MutilatedCurrencyDetails rows, either one row by its Auto key or all rows
''' belonging to a master record through MasterAuto, and numbers new rows before UpdateDataTable
''' writes the table back.
''' </summary>
Public Class dMutilatedCurrencyDetails
    Inherits DataCommon

    Private Const TableName As String = "MutilatedCurrencyDetails"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dMutilatedCurrencyDetails"

    Public Function GetRecord(ByVal AutoNo As Integer) As DataTable

        Dim rs As DataTable = Nothing
        Try
            Dim sSQL As String = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE Auto={1}", TableName, AutoNo)
            rs = OpenDataTable(sSQL, TableName, True)
            Return rs
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal MasterAutoNo As Integer) As DataTable

        Dim rs As DataTable = Nothing
        Try
            ' Returns every detail row of one master, or an empty table when the master has none.
            Dim sSQL As String = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE MasterAuto={1}", TableName, MasterAutoNo)
            rs = OpenDataTable(sSQL, TableName, True)
            Return rs
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bOK As Boolean = False
        Try
            '** Assign new Autonos where they are not assigned
            Dim nAutoSrNo As Long
            For Each row As DataRow In dt.Rows
                If row.RowState = DataRowState.Added Then
                    ' The next number is fetched only when the first added row is met, so a save
                    ' with only edits makes no lookup; later added rows take consecutive values,
                    ' e.g. 20, 21, 22.
                    If nAutoSrNo = 0 Then
                        nAutoSrNo = GetNextAutoNo(TableName)
                    End If
                    row("Auto") = nAutoSrNo
                    nAutoSrNo += 1
                End If
            Next

            bOK = UpdateDataTable(dt, True)
            Return bOK
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class
