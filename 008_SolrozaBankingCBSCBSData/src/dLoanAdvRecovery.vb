' Reads and saves rows of the LoanAdvRecovery table through helpers inherited from DataCommon.
' Each lookup builds a SELECT string, by Auto key, by account number, or by branch, date and a
' cashier or daily reference. That string goes to OpenDataTable with the table name. Writes go
' through InsertUpdateRecord, which numbers new rows before handing the whole DataTable to
' UpdateDataTable. Every method passes a failure, its own name and the module name to
' LANVOVEXError and throws what comes back.
Option Explicit On

Imports System.Data.OracleClient

Public Class dLoanAdvRecovery
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLoanAdvRecovery"

    Protected Const TableName As String = "LoanAdvRecovery"

    ''' <summary>
    ''' When sQuery is Nothing, the method selects the row whose Auto equals pAuto. Otherwise the
    ''' object is run as the complete SQL text and pAuto plays no part. Although sQuery is ByRef, it
    ''' is never assigned.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Long, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim rs As DataTable
        Dim sSql As String
        Try
            If IsNothing(sQuery) Then
                sSql = "Select " & GetFieldNames(dLoanAdvRecovery.TableName) & " from LoanAdvRecovery where Auto = " & pAuto
            Else
                sSql = sQuery
            End If
            rs = OpenDataTable(sSql, dLoanAdvRecovery.TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return rs
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim pAuto As Long
        Dim row As DataRow
        Try
            ' One starting number comes from GetNextAutoNo, and consecutive values go only to rows
            ' in Added state, in table order. For example, a start of 500 with three added rows
            ' gives 500, 501 and 502, while modified or unchanged rows keep their Auto.
            pAuto = GetNextAutoNo(dLoanAdvRecovery.TableName)
            For Each row In rs.Rows
                If row.RowState = DataRowState.Added Then
                    row.Item("Auto") = pAuto
                    pAuto = pAuto + 1
                End If
            Next
            ' The Auto values are set before this call, so the inserted rows carry them.
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRSByAcNo(ByVal pAcNo As Long) As DataTable
        Dim rs As DataTable
        Dim sApply As String
        Try
            ' The result of GetIsNullForSQL is used as a function name that wraps each column with
            ' a default of 0. A null Authorised therefore counts as 0, and a null status passes
            ' the not-9 test.
            sApply = "Select " & GetFieldNames(TableName) & " from LoanAdvRecovery where " & _
                    GetIsNullForSQL() & "(Authorised,0) = 0 and " & GetIsNullForSQL() & "(status,0) <> 9 and AcNo = " & pAcNo
            rs = OpenDataTable(sApply, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSByAcNo", gModuleName, True)
        End Try
        Return rs
    End Function

    Public Function GetRecordByCashierAuto(ByVal BranchCode As Integer, ByVal TrnDate As Date, ByVal CashierAuto As Long) As DataTable
        Dim rs As DataTable
        Dim sSql As String
        Try
            ' The field list is joined into the format string before String.Format runs. TrnDate
            ' is quoted and formatted by GetDateStringForSQL with False.
            sSql = String.Format("SELECT " & GetFieldNames(TableName) & " FROM {0} WHERE BranchCode={1} AND TrnDate='{2}' AND RefCashierAutoNo={3}", _
                                 TableName, BranchCode, GetDateStringForSQL(TrnDate, False), CashierAuto)
            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCashierAuto", gModuleName, True)
        End Try
        Return rs
    End Function

    Public Function GetRecordByDailyAuto(ByVal BranchCode As Integer, ByVal TrnDate As Date, ByVal DailyAuto As Long) As DataTable
        Dim rs As DataTable
        Dim sSql As String
        Try
            ' Matches on the same branch and date as GetRecordByCashierAuto, but on RefDailyAutoNo
            ' instead of RefCashierAutoNo.
            sSql = String.Format("SELECT " & GetFieldNames(TableName) & " FROM {0} WHERE BranchCode={1} AND TrnDate='{2}' AND RefDailyAutoNo={3}", _
                                 TableName, BranchCode, GetDateStringForSQL(TrnDate, False), DailyAuto)
            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", gModuleName, True)
        End Try
        Return rs
    End Function

End Class
