''' <summary>
''' Reads, saves and updates loan pre-closure rows. Lookups find rows by Auto, by account, or by the
''' cashier, daily or clearing entry a row refers to, all through OpenDataTable. InsertUpdateRecord
''' numbers new rows before UpdateDataTable saves them. The two status methods write PostingStatus
''' directly. UpdateBookingReleaseStatus also stores the daily entry number and date that
''' GetRecordByDailyAuto later searches on. Failures are rethrown through LANVOVEXError.
''' </summary>
Public Class dLoanPreCloser
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    Protected Const gModuleName = "Solroza.Banking.CBS.CBSData.dLoanPreCloser"
    Protected Const TableName = "LoanPreCloser"

    Public Function GetRecord(ByVal pAuto As Long) As DataTable
        Try
            Dim sSql As String = "Select " & dbHelper.GetFieldNames(TableName) & " from LoanPreCloser where Auto = " & pAuto

            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' GetNextAutoNo is read once, and each added row takes the next Auto in row order. For
    ''' example, a start of 10 and two added rows give 10 and 11. Modified rows keep their values.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim iNewAuto As Long = GetNextAutoNo(TableName)
            For Each dr As DataRow In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = iNewAuto
                    iNewAuto = iNewAuto + 1
                End If
            Next
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    Public Function GetRSByAcNo(ByVal pAcNo As Long) As DataTable
        Try
            ' GetIsNullForSQL supplies the current database's null-replacing function, so a null
            ' Authorised or status counts as 0. Only the account's pre-closures with Authorised 0
            ' and status other than 9 are returned.
            Dim sSql As String = "Select " & dbHelper.GetFieldNames(TableName) & " from LoanPreCloser where " & GetIsNullForSQL() & "(Authorised,0) = 0 and " & GetIsNullForSQL() & "(status,0) <> 9 and AcNo = " & pAcNo
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSByAcNo", gModuleName, True)
        End Try

    End Function

    Public Function GetRecordByCashierAuto(ByVal BranchCode As Integer, ByVal TrnDate As Date, ByVal CashierAuto As Long) As DataTable
        Try
            ' String.Format fills {0} with TableName, {1} with the branch, {2} with the date text
            ' and {3} with the cashier entry number. The column list is joined in before
            ' formatting, so it must not contain braces.
            Dim sSql As String = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE BranchCode={1} AND TrnDate='{2}' AND RefCashierAutoNo={3}"
            sSql = String.Format(sSql, TableName, BranchCode, GetDateStringForSQL(TrnDate, False), CashierAuto)
            Return OpenDataTable(sSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCashierAuto", gModuleName, True)
        End Try

    End Function

    Public Function GetRecordByDailyAuto(ByVal BranchCode As Integer, ByVal TrnDate As Date, ByVal DailyAuto As Long) As DataTable
        Try
            Dim sSql As String = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE BranchCode={1} AND TrnDate='{2}' AND RefDailyAutoNo={3}"
            sSql = String.Format(sSql, TableName, BranchCode, GetDateStringForSQL(TrnDate, False), DailyAuto)
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", gModuleName, True)
        End Try

    End Function
    Public Function GetRecordByClgAuto(ByVal BranchCode As Integer, ByVal TrnDate As Date, ByVal DailyAuto As Long) As DataTable
        Try
            ' TrnDate is matched against RefClgTrnDate, and the argument named DailyAuto is
            ' matched against RefClgAuto, not against the daily columns.
            Dim sSql As String = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE BranchCode={1} AND RefClgTrnDate='{2}' AND RefClgAuto={3}"
            sSql = String.Format(sSql, TableName, BranchCode, GetDateStringForSQL(TrnDate, False), DailyAuto)
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByClgAuto", gModuleName, True)
        End Try

    End Function

    Public Function UpdateBookingStatus(ByVal pAutoNo As Integer, ByVal pPostingStatus As Short) As Boolean
        Try
            ' Returns True whenever ExecuteQuery does not throw, whether or not any row had that
            ' Auto.
            ExecuteQuery("Update LoanPrecloser set PostingStatus=" & pPostingStatus & " where Auto=" & pAutoNo, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBookingStatus", gModuleName, True)
        End Try
    End Function
    Public Function UpdateBookingReleaseStatus(ByVal pAuto As Integer, ByVal pDailyAuto As Integer, ByVal pDailyTrnDate As Date) As Boolean
        Try
            ' Sets PostingStatus to 3 and overwrites TrnDate and RefDailyAutoNo.
            ' GetRecordByDailyAuto then finds the row from those two values and its branch.
            ExecuteQuery("Update LoanPrecloser set PostingStatus=3,RefDailyAutoNo=" & pDailyAuto & ",TrnDate='" & GetDateStringForSQL(pDailyTrnDate, False) & "' " & _
                         " where Auto=" & pAuto, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBookingReleaseStatus", gModuleName, True)
        End Try
    End Function
End Class
