''' <summary>
''' Reads and saves MutilatedCurrencyMaster rows, looked up either by Auto or by a cashier entry,
''' transaction date and branch, and numbers new rows before UpdateDataTable writes them back. New
''' rows take consecutive Auto values starting from GetNextAutoNo, which is called only when the
''' first added row is found, so a save of edits alone makes no lookup.
''' </summary>
Public Class dMutilatedCurrencyMaster
    Inherits DataCommon

    Private Const TableName As String = "MutilatedCurrencyMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dMutilatedCurrencyMaster"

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

    Public Function GetRecord(ByVal BranchID As Integer, ByVal TrnDate As Date, ByVal CashierAuto As Integer, ByVal Indicator As Byte) As DataTable

        Dim rs As DataTable = Nothing
        Try
            ' An unset date, equal to the default Date, returns an empty table that still has the
            ' column layout, since 1=2 matches no row.
            If IsNothing(TrnDate) OrElse TrnDate = Nothing Then
                Dim sSQL As String = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE 1=2", TableName)
                rs = OpenDataTable(sSQL, TableName, True)
            Else

                Dim sMain As String
                ' Indicator 1 matches on CashierRecAuto and any other value on CashierPayAuto, so
                ' Indicator 2 with CashierAuto 15 filters on CashierPayAuto=15.
                If (Indicator = 1) Then
                    sMain = "CashierRecAuto"
                Else
                    sMain = "CashierPayAuto"
                End If

                ' TrnDate is formatted with SQLDATEFORMAT and quoted, and BranchID is compared
                ' against the BranchCode column.
                Dim sSQL As String = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE {1}={2} AND TrnDate='{3}' AND BranchCode={4} ", TableName, sMain, CashierAuto, TrnDate.ToString(Me.SQLDATEFORMAT(False)), BranchID)

                rs = OpenDataTable(sSQL, TableName, True)
            End If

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
