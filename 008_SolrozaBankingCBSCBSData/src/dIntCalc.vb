' Reads the account, account-type, loan, transaction-sum, limit and rate rows that an interest
' calculation works from, and writes changed tables back. It does this by building SQL text and
' handing it to the inherited OpenDataTable, ExecuteQuery and UpdateDataTable. Account numbers,
' codes and dates are concatenated straight into the SQL, with dates rendered through
' SQLDATEFORMAT(False) in usCulture so the literal does not shift with the thread's culture. Each
' rate kind has a pair of methods: a point lookup that finds the rate in force on a date, and a
' Range method that lists every change from that date on. Each method wraps any exception through
' LANVOVEXError with its own name and gModuleName, so failures surface as thrown errors rather
' than as empty results.
Imports Solroza.Banking.CBS.CBSFunctions
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.GlobalEnums
Partial Public Class dIntCalc
    Inherits DataCommon

    ''' <summary>
    ''' Every query in this class loads its result under the table name RateMaster, whatever
    ''' table it reads. The Range methods also use this constant as the table they select from.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIntCalc"
    Protected Const TableName As String = "RateMaster"

    Public Function MasterReadAc(ByVal pStartNo As Double, ByVal pEndNo As Double) As DataTable
        Try
            ' Both bounds are inclusive, so 1000 and 1999 return accounts 1000 through 1999. The
            ' null-substitution function named by GetIsNullForSQL turns a null status into 0, so
            ' those accounts are kept while status 9 rows are dropped.
            Dim SqlStr As String = dbHelper.GetSelectQuery("accounts") & " where acno >= " & pStartNo & " And acno <= " & pEndNo & " and " & GetIsNullForSQL() & "(status,0)<>9 order by acno"
            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MasterReadAc", gModuleName, True)
        End Try
    End Function
    Public Function MasterReadAcMst(ByVal pStartNo As Double, ByVal pEndNo As Double) As DataTable
        Try
            ' Uses the same inclusive acno range as MasterReadAc but has no status filter, so
            ' every row in the range comes back, ordered by account number.
            Dim SqlStr As String = dbHelper.GetSelectQuery("accountmaster") & " where acno >= " & pStartNo & " And acno <= " & pEndNo & " order by acno"
            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MasterReadAcMst", gModuleName, True)
        End Try
    End Function

    Public Function MasterReadAcType(ByVal pAcType As Short) As DataTable
        Try
            ' Selects the account type whose code equals pAcType; an empty table means no
            ' accountType row carries that code.
            Dim SqlStr As String = dbHelper.GetSelectQuery("accountType") & " where code  = " & pAcType
            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MasterReadAcType", gModuleName, True)
        End Try
    End Function
    Public Function MasterReadAcTypeBr(ByVal pAcType As Short) As DataTable
        Try
            ' Does the same lookup by code as MasterReadAcType, against the per-branch parameter
            ' table.
            Dim SqlStr As String = dbHelper.GetSelectQuery("accountTypeBranchParameters") & " where code  = " & pAcType
            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MasterReadAcTypeBr", gModuleName, True)
        End Try
    End Function
    Public Function MasterReadLoanDet(ByVal pAcno As Double) As DataTable
        Try
            ' Returns every loandetails row for the account, in no stated order.
            Dim SqlStr As String = dbHelper.GetSelectQuery("loandetails") & " where acno = " & pAcno
            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MasterReadLoanDet", gModuleName, True)
        End Try
    End Function
    Public Function MasterReadLoanRePay(ByVal pAcno As Double, Optional ByVal pFDate As Object = Nothing, Optional ByVal pTDate As Object = Nothing) As DataTable
        Try
            Dim SqlStr As String = dbHelper.GetSelectQuery("Loanrepaymentsschedule") & " where acno = " & pAcno
            ' The date filter is added only when pTDate is supplied, and pFDate is then converted
            ' with CDate. A missing pFDate converts to Date's default value, so the range starts
            ' at the earliest possible date. BETWEEN includes both end dates.
            If IsNothing(pTDate) = False Then
                SqlStr += " and paymentdate between '" & CDate(pFDate).ToString(SQLDATEFORMAT(False), usCulture) & "' "
                SqlStr += " and '" & CDate(pTDate).ToString(SQLDATEFORMAT(False), usCulture) & "' "
            End If
            ' The ordering applies whether or not the date filter was added.
            SqlStr += " Order by date"
            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MasterReadLoanRePay", gModuleName, True)
        End Try
    End Function
    Public Function MasterReadMthSum(ByVal pAcno As Double, ByVal pTrnsDate As Object) As DataTable
        Try
            ' Totals amount from pTrnsDate onward, inclusive, counting only rows with trnstatus 0,
            ' crdr below 4 and trntype below 30. With no matching rows SUM still gives one row
            ' whose TOTAL is DBNull, so callers must test for that rather than for an empty table.
            Dim SqlStr As String = "select sum(amount) as TOTAL  from monthlytransactions where acno= " & pAcno & " and  TransactionDate >= '" & CDate(pTrnsDate).ToString(SQLDATEFORMAT(False), usCulture) & "'  and trnstatus = 0 and crdr < 4 and trntype<30"
            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MasterReadMthSum", gModuleName, True)
        End Try
    End Function


    Public Function GetEffRateCr(ByVal pAcno As Double, ByRef pDate As Object) As DataTable
        Dim DT As DataTable
        Try
            Dim sDate As Object
            Dim SqlStr As String
            ' This is step one of two: it finds the latest EffectiveDate on or before pDate that
            ' carries a non-null CreditRate. With rows effective on days 10 and 40 and pDate on
            ' day 25, it returns day 10. Unlike the debit, clearing and penal lookups, a zero
            ' credit rate still qualifies here.
            SqlStr = " Select Max(EffectiveDate) as effectivedate  from RateMaster where AcNo = " & pAcno & " and EffectiveDate <= '" & CDate(pDate).ToString(SQLDATEFORMAT(False), usCulture) & "' and CreditRate is not null "
            DT = OpenDataTable(SqlStr, TableName, True)
            If DT.Rows.Count > 0 Then
                If IsDBNull(DT.Rows(0).Item(0)) Then
                    ' When no row qualifies, MAX yields one DBNull row, and this query returns an
                    ' empty table with a CreditRate column instead of a rate.
                    SqlStr = " Select 0 as CreditRate  from RateMaster where 1= 2"
                Else
                    sDate = DT.Rows(0).Item(0)
                    ' Reads the rate at the date found; if several rows for the account share that
                    ' date, all of them are returned.
                    SqlStr = " Select CreditRate  from RateMaster where AcNo = " & pAcno & " and EffectiveDate = '" & CDate(sDate).ToString(SQLDATEFORMAT(False), usCulture) & "'"
                End If
            End If
            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEffRateCr", gModuleName, True)
        Finally
            DT = Nothing
        End Try
    End Function
    Public Function GetEffRateCrRange(ByVal pAcno As Double, ByVal pDate As Object) As DataTable
        Try
            Dim SqlStr As String
            ' Lists every RateMaster row for the account from pDate onward, earliest first, with
            ' no rate filter. The rate in force at pDate comes from GetEffRateCr; this list
            ' contains it only when a row starts exactly on pDate.
            SqlStr = dbHelper.GetSelectQuery(TableName) & " where acno=" & pAcno & " And EffectiveDate>='" & CDate(pDate).ToString(SQLDATEFORMAT(False), usCulture) & "'  order by EffectiveDate "
            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEffRateCrRange", gModuleName, True)
        End Try
    End Function

    Public Function GetEffRateAgCl(ByVal pAcno As Double, ByRef pDate As Object) As DataTable
        Dim DT As DataTable
        Try
            Dim sDate As Object
            Dim SqlStr As String
            ' Follows the same two-step lookup as GetEffRateCr, but only rows with
            ' AgainstClearingRate above zero count, so a zero entry never becomes the rate in
            ' force. On day 25, with a positive rate from day 10 and a zero rate from day 20, day
            ' 10 wins.
            SqlStr = " Select Max(EffectiveDate) as effectivedate  from RateMaster where AcNo = " & pAcno & " and EffectiveDate <= '" & CDate(pDate).ToString(SQLDATEFORMAT(False), usCulture) & "'  and AgainstClearingRate  > 0  and AgainstClearingRate is not null "
            DT = OpenDataTable(SqlStr, TableName, True)
            If DT.Rows.Count > 0 Then
                If IsDBNull(DT.Rows(0).Item(0)) Then
                    SqlStr = " Select 0 as AgainstClearingRate from RateMaster where 1= 2"
                Else
                    sDate = DT.Rows(0).Item(0)
                    ' The positive-rate filter is repeated so that a row sharing the found date
                    ' without a positive rate is not returned.
                    SqlStr = " Select AgainstClearingRate  from RateMaster where AcNo = " & pAcno & " and EffectiveDate = '" & CDate(sDate).ToString(SQLDATEFORMAT(False), usCulture) & "'  and AgainstClearingRate  > 0  and AgainstClearingRate is not null "
                End If
                Return OpenDataTable(SqlStr, TableName, True)
            Else
                ' Callers must handle both outcomes: Nothing here, and an empty table when no
                ' positive rate exists on or before pDate.
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEffRateAgCl", gModuleName, True)
        Finally
            DT = Nothing
        End Try
    End Function
    Public Function GetEffRateAgClRange(ByVal pAcno As Double, ByVal pDate As Object) As DataTable
        Try
            Dim SqlStr As String
            ' Lists later positive against-clearing rate changes in date order; zero or null
            ' entries are skipped rather than reported as a change to zero.
            SqlStr = dbHelper.GetSelectQuery(TableName) & " where acno=" & pAcno & " And EffectiveDate>='" & CDate(pDate).ToString(SQLDATEFORMAT(False), usCulture) & "'  and AgainstClearingRate  > 0  and AgainstClearingRate is not null  order by EffectiveDate "
            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEffRateAgClRange", gModuleName, True)
        End Try
    End Function
    Public Function GetEffRateDr(ByVal pAcno As Double, ByRef pDate As Object) As DataTable
        Dim DT As DataTable
        Try
            Dim sDate As Object
            Dim SqlStr As String
            ' This is the debit-rate form of the two-step lookup, keyed on DebitRate1 being above
            ' zero.
            SqlStr = " Select Max(EffectiveDate) as effectivedate  from RateMaster where AcNo = " & pAcno & " and EffectiveDate <= '" & CDate(pDate).ToString(SQLDATEFORMAT(False), usCulture) & "'  and DebitRate1  > 0  and DebitRate1 is not null "
            DT = OpenDataTable(SqlStr, TableName, True)
            If DT.Rows.Count > 0 Then
                If IsDBNull(DT.Rows(0).Item(0)) Then
                    SqlStr = " Select 0 as CreditRate  from RateMaster where 1= 2"
                Else
                    sDate = DT.Rows(0).Item(0)
                    ' As in the clearing lookup, the positive filter is repeated so that only
                    ' qualifying rows at the found date come back.
                    SqlStr = " Select DebitRate1  from RateMaster where AcNo = " & pAcno & " and EffectiveDate = '" & CDate(sDate).ToString(SQLDATEFORMAT(False), usCulture) & "' and DebitRate1  > 0  and DebitRate1 is not null "
                End If
                Return OpenDataTable(SqlStr, TableName, True)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEffRateDr", gModuleName, True)
        Finally
            DT = Nothing
        End Try
    End Function
    Public Function GetEffRateDrRange(ByVal pAcno As Double, ByVal pDate As Object) As DataTable
        Try
            Dim SqlStr As String
            ' Lists ascending DebitRate1 changes from pDate on; only positive rates appear.
            SqlStr = dbHelper.GetSelectQuery(TableName) & " where acno=" & pAcno & " And EffectiveDate>='" & CDate(pDate).ToString(SQLDATEFORMAT(False), usCulture) & "'  and DebitRate1  > 0  and DebitRate1 is not null  order by EffectiveDate "
            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEffRateDrRange", gModuleName, True)
        End Try
    End Function

    Public Function GetEffRatePenal(ByVal pAcno As Double, ByRef pDate As Object) As DataTable
        Dim DT As DataTable
        Try
            Dim sDate As Object
            Dim SqlStr As String
            ' This is the penal-rate form, so the found date is that of the latest positive
            ' PenalRate on or before pDate.
            SqlStr = " Select Max(EffectiveDate) as effectivedate  from RateMaster where AcNo = " & pAcno & " and EffectiveDate <= '" & CDate(pDate).ToString(SQLDATEFORMAT(False), usCulture) & "' and PenalRate  > 0  and PenalRate is not null "
            DT = OpenDataTable(SqlStr, TableName, True)
            If DT.Rows.Count > 0 Then
                If IsDBNull(DT.Rows(0).Item(0)) Then
                    SqlStr = " Select 0 as PenalRate from RateMaster where 1= 2"
                Else
                    sDate = DT.Rows(0).Item(0)
                    SqlStr = " Select PenalRate  from RateMaster where AcNo = " & pAcno & " and EffectiveDate = '" & CDate(sDate).ToString(SQLDATEFORMAT(False), usCulture) & "'  and PenalRate  > 0  and PenalRate is not null "
                End If
                Return OpenDataTable(SqlStr, TableName, True)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEffRatePenal", gModuleName, True)
        Finally
            DT = Nothing
        End Try
    End Function
    Public Function GetEffRatePenalRange(ByVal pAcno As Double, ByVal pDate As Object) As DataTable
        Try
            Dim SqlStr As String
            ' Lists ascending positive PenalRate changes from pDate onward, excluding any row with
            ' a zero or null penal rate.
            SqlStr = dbHelper.GetSelectQuery(TableName) & " where acno=" & pAcno & " And EffectiveDate>='" & CDate(pDate).ToString(SQLDATEFORMAT(False), usCulture) & "'  and PenalRate  > 0  and PenalRate is not null  order by EffectiveDate "
            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEffRatePenalRange", gModuleName, True)
        End Try
    End Function

    Public Function GetDPLimitMst(ByVal pAcno As Double) As DataTable
        Try
            ' Returns all limit rows for the account ordered by limitnumber, so the first row
            ' holds the lowest limit number.
            Dim SqlStr As String = dbHelper.GetSelectQuery("limitaccount") & " where acno = " & pAcno & " order by limitnumber "
            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDPLimitMst", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordSet(ByVal SqlQuery As String) As DataTable
        Try
            ' Runs caller-built SQL unchanged, so the caller owns its column list and filters.
            Return OpenDataTable(SqlQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordSet", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordSet(ByVal pSQL As String, ByVal pTableName As String) As DataTable
        Try
            ' This overload passes the SQL through ReplaceIsNull before running it and loads the
            ' result under pTableName; the one-argument overload does neither.
            ReplaceIsNull(pSQL)
            Return OpenDataTable(pSQL, pTableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordSet", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns True whenever ExecuteQuery does not throw, whatever the number of rows affected. Any
    ''' failure is raised as a LANVOVEXError, never returned as False.
    ''' </summary>
    Public Function ExecCmd(ByVal SqlQuery As String) As Boolean
        Try
            Dim Qry As Integer = ExecuteQuery(SqlQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ExecCmd", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Passes UpdateDataTable's Boolean result through unchanged, while exceptions are
            ' still wrapped through LANVOVEXError.
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable, ByVal pTableName As String) As Boolean
        Try
            ' Works like the one-argument overload, but hands pTableName to UpdateDataTable along
            ' with the table.
            Return UpdateDataTable(rs, pTableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function fGetHOWorkingDate() As Object
        ' Returns Nothing on every call without touching the database.
        Return Nothing
    End Function
End Class
