''' <summary>
''' Reads TrnCashierExchange rows by Auto, or by cashier, branch and date, and saves changed tables
''' through the inherited OpenDataTable and UpdateDataTable helpers, wrapping any failure with
''' LANVOVEXError. The date-based GetRecord returns an empty table with the full column set when no
''' date is given. InsertUpdateRecord numbers the newly added rows from GetNextAutoNo before saving
''' the table.
''' </summary>
Public Class dTrnCashierExchange : Inherits DataCommon

    Private Const TableName As String = "TrnCashierExchange"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnCashierExchange"

    Public Function GetRecord(ByVal AutoNo As Integer) As DataTable
        GetRecord = Nothing
        Try
            Dim sSQL As String = String.Format( _
                            "SELECT " & GetFieldNames(TableName) & _
                            " FROM {0}" & " WHERE " & _
                            "Auto={1}", TableName, AutoNo)
            GetRecord = OpenDataTable(sSQL, TableName, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName, True)
        End Try

    End Function
    Public Function GetRecord(ByVal BranchID As Integer, ByVal TrnDate As Date, ByVal CashierAuto As Integer) As DataTable
        GetRecord = Nothing
        Dim sSQL As String
        Try
            ' An unset date, DateTime.MinValue, takes the 1=2 query, which returns no rows but
            ' keeps every column.
            If IsNothing(TrnDate) OrElse TrnDate = DateTime.MinValue Then
                sSQL = String.Format( _
                               "SELECT " & GetFieldNames(TableName) & _
                               "  FROM {0}" & " WHERE " & _
                               "1=2", TableName)
            Else
                sSQL = String.Format( _
                               "SELECT " & GetFieldNames(TableName) & _
                               " FROM {0}" & " WHERE " & _
                               "CashierAuto={1} AND TrnDate='{2}'" & " AND BranchCode={3} ", _
                               TableName, CashierAuto, TrnDate.ToString(SQLDATEFORMAT(False)), BranchID)
            End If
            GetRecord = OpenDataTable(sSQL, TableName, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        InsertUpdateRecord = False
        Try
            Dim SequenceNo As Long
            ' Only Added rows get new keys. GetNextAutoNo is called for the first such row, and
            ' later added rows take the following numbers. Example: with three added rows and
            ' GetNextAutoNo returning 40, they get Auto 40, 41 and 42, while modified rows keep
            ' their Auto.
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If SequenceNo = 0 Then
                        SequenceNo = GetNextAutoNo(TableName)
                    End If
                    dr("Auto") = SequenceNo
                    SequenceNo += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class
