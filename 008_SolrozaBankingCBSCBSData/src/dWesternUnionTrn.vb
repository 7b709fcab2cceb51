' Data access for WesternUnionTrn rows: lookups by Auto, by daily-voucher reference, by MCTN and
' by branch, account and amount, plus a save path and a next-key query. Each query is a SQL string
' built from the arguments and opened through OpenDataTable. Errors are rethrown through
' LANVOVEXError. Status drives filtering: GetList hides rows with status 9, while
' GetListWestrnWith keeps only rows whose status is null or 0.
Option Strict Off
Option Explicit On

Imports System.Data


Public Class dWesternUnionTrn
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dWesternUnionTrn"
    Protected Const TableName As String = "WesternUnionTrn"

    Public Function GetRecord(ByVal pCode As Integer) As DataTable
        'Language=StoredProcedure
        Dim pSql As String
        Try
            pSql = "Select " & dbHelper.GetFieldNames(TableName) & "  from WesternUnionTrn where Auto=" & pCode
            Return OpenDataTable(pSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Saves the table as given; unlike the voucher-reprint class, no Auto values are assigned
    ''' here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetList() As DataTable
        'Language=StoredProcedure
        Dim pSql As String

        Try
            ' A null status counts as 0, so only rows with status 9 are dropped.
            pSql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM  WesternUnionTrn where " & GetIsNullForSQL() & "(status,0)<>9"
            Return OpenDataTable(pSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function GetAutoNo() As Integer
        'Language=StoredProcedure
        Dim pSql As String
        Dim dt As DataTable

        Try
            ' MAX on an empty table is null, which is turned into 1 below. Otherwise a highest
            ' Auto of 52 gives 53.
            pSql = "SELECT MAX(Auto) + 1 FROM  WesternUnionTrn"
            dt = OpenDataTable(pSql, TableName, True)
            If IsDBNull(dt.Rows(0).Item(0)) Then
                GetAutoNo = 1
            Else
                GetAutoNo = dt.Rows(0).Item(0)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function

    'To Get Auto 
    Public Function GetRecordByDailyAutoNo(ByVal DailyAutoNo As Integer, Optional ByVal pTrndate As Date = Nothing, Optional ByVal pBranchcode As Integer = 0) As Integer
        Dim dt As DataTable
        Dim pSql As String
        Try
            dt = New DataTable
            pSql = "SELECT Auto FROM  WesternUnionTrn WHERE  RefDailyAuto = " & DailyAutoNo
            ' The date and branch filter applies only when a date is given and
            ' pBranchcode is nonzero.
            If pTrndate <> Nothing And pBranchcode <> 0 Then
                pSql = pSql & " and TrnDate = '" & GetDateStringForSQL(pTrndate, False) & "'  and BranchCode = " & pBranchcode
            End If
            dt = OpenDataTable(pSql, TableName, True)
            ' Returns the Auto of the first matching row. With no match, the function ends without
            ' Return and yields the Integer default 0.
            If dt.Rows.Count > 0 Then
                Return dt.Rows(0).Item(0)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAutoNo", gModuleName, True)
        End Try
    End Function
    Public Function GetListWestrnWith(ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pAmount As Integer) As DataTable
        Dim pSQL As String
        Try
            ' DISTINCT collapses duplicate rows produced by the joins. CurrencyCode comes from the
            ' account's Accounts row. Only rows with null or 0 status for the given branch,
            ' account and amount are kept.
            pSQL = " select   distinct w.auto ,w.TrnDate,w.branchcode,w.acno ,w.Particulars,  w.RefDailyAuto, w.RefCashierAuto, w.RemmiterName, w.BenfName,a.CurrencyCode  from  westernUniontrn W,Accounts a,BranchMaster b  where(w.acno = a.acno And w.branchCode = " & pBranchCode & " And w.acno = " & pAcno & ") and w.Amount = " & pAmount & " and (w.status is null or w.status=0) "
            Return OpenDataTable(pSQL, "dWesternUnionTrn", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDayEndListForCancelSQUAREOFF", gModuleName, True)
        End Try

    End Function
    Public Function GetMCTN(ByVal pBranchCode As Integer, ByVal pMCTN As String) As DataTable
        Dim pSQL As String
        Try
            ' Both sides are upper-cased so the MCTN match ignores case. Single quotes in the
            ' input are doubled so the value stays inside the SQL string literal.
            pSQL = "select " + dbHelper.GetFieldNames(TableName) + " from WesternUnionTrn  where UPPER(MCTNNo) = '" & pMCTN.ToUpper.Replace("'", "''") & "'"
            Return OpenDataTable(pSQL, "dWesternUnionTrn", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDayEndListForCancelSQUAREOFF", gModuleName, True)
        End Try
    End Function

End Class
