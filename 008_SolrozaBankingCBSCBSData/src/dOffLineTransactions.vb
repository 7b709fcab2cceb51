' Reads and saves OffLineTransactions rows, keyed by branch code, transaction date and an auto
' number counted separately within each branch and date. InsertUpdateRecord numbers new rows
' through GetNextOffLineAuto before saving, and GetPendingTrnTotal nets the pending credits and
' debits of one account. Dates are turned into SQL text by GetDateStringForSQL, both in the
' filters and in the per-save key cache.
Option Strict Off
Option Explicit On
Imports System.Data.OracleClient
Imports System.Collections.Generic
Public Class dOffLineTransactions
    Inherits Solroza.Banking.CBS.CBSData.DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOffLineTransactions"
    Protected Const TableName As String = "OffLineTransactions"
    Public Function GetRecord(ByVal BranchID As Int32, ByVal TrnDate As Date, ByVal auto_Renamed As Int32, Optional ByRef sQuery As System.Object = Nothing) As DataTable
        Try
            Dim sSql As String
            If IsNothing(sQuery) Then
                sSql = "Select " & dbHelper.GetFieldNames(TableName) & " from OffLineTransactions where branchcode = " & BranchID & " and trndate = '" & GetDateStringForSQL(TrnDate, False) & "' and auto = " & auto_Renamed
            Else
                sSql = sQuery
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Add the missing primary key
            Dim BranchCode As Integer
            Dim trndate As Date
            ' nextAuto holds one entry per branch-and-date text. NextNumberInSave is given this
            ' dictionary, that key and a function that queries the database for that branch and
            ' date, so new rows sharing both values share one sequence within this save.
            Dim nextAuto As New Dictionary(Of String, Integer)
            For Each row As DataRow In rs.Rows
                If row.RowState = DataRowState.Added Then
                    BranchCode = row("BranchCode")
                    trndate = row("TrnDate")
                    Dim autoKey As String = BranchCode & "|" & GetDateStringForSQL(trndate, False)
                    row("Auto") = NextNumberInSave(nextAuto, autoKey, Function() GetNextOffLineAuto(BranchCode, trndate))
                End If
            Next
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetNextOffLineAuto(ByVal BranchID As Int32, ByVal TrnDate As Date) As Integer
        Try
            Dim rs As DataTable
            Dim sSql As String
            sSql = "select max(AUTO)+ 1 as NewValue from OffLineTransactions" _
                & " where BranchCode = " & BranchID _
                & " and trndate = '" & GetDateStringForSQL(TrnDate, False) & "' "

            rs = OpenDataTable(sSql, TableName, True)
            If rs.Rows.Count > 0 Then
                ' MAX over no rows is DBNull, so the first transaction of a branch and date gets
                ' 1; otherwise it is the highest auto plus one, so 7 gives 8.
                Return IIf(IsDBNull(rs.Rows(0).Item(0)), 1, (rs.Rows(0).Item(0)))
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextOffLineAuto", gModuleName, True)
        End Try
    End Function

    Public Function GetPendingTrnTotal(ByVal iBranchCode As Integer, ByVal iAcno As Double) As Decimal
        Dim rs As DataTable
        Dim sSql As String
        Dim sWhere As String
        Try
            Dim dCreditTotal, dDebitTotal As Decimal

            ' A row is pending when both status and updatestatus are 0 or null.
            sWhere = " where (status = 0 or status is null) and (updatestatus = 0 or updatestatus is null) and acno = " & iAcno
            Dim cliBranch As Integer = gBranchCode(iAcno)
            ' If gBranchCode gives 5 and branch 5 is asked for, only branch 5 rows count; if 8 is
            ' asked for, rows of every branch other than 5 count.
            If cliBranch = iBranchCode Then
                sWhere = sWhere & " and branchcode = " & iBranchCode
            Else
                sWhere = sWhere & " and branchcode <> " & cliBranch
            End If

            sSql = "select "
            ' crdr 1 to 3 counts as credit and 4 to 6 as debit; the two scalar subqueries give a
            ' single row.
            sSql = sSql & " (select sum(amount) from OffLineTransactions " & sWhere & " and crdr between 1 and 3) as CreditTotal,"
            sSql = sSql & " (select sum(amount) from OffLineTransactions " & sWhere & " and crdr between 4 and 6) as DebitTotal"

            rs = OpenDataTable(sSql, TableName, True)

            If rs.Rows.Count > 0 Then
                ' An empty SUM is DBNull and counts as 0, so credits of 500 and no debits give
                ' 500.
                dCreditTotal = IIf(IsDBNull(rs.Rows(0).Item("CreditTotal")), 0, (rs.Rows(0).Item("CreditTotal")))
                dDebitTotal = IIf(IsDBNull(rs.Rows(0).Item("DebitTotal")), 0, (rs.Rows(0).Item("DebitTotal")))
                Return dCreditTotal - dDebitTotal
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingTrnTotal", gModuleName, True)
        End Try
    End Function
End Class
