' Reads daily-transaction data for clearing, deposit, loan-disbursement and offline-entry screens.
' Each method builds SQL text by concatenation, runs it through OpenDataTable, and turns the
' result into counts, sums, dates, flags or a row set. Rows for the working date come from
' DailyTransactions, and earlier dates come from MonthlyTransactions, a per-month table or
' monthlytrnview. Several methods branch on DBType to use Oracle ROWNUM or subquery columns
' instead of TOP or scalar subqueries. No fields are declared here, so each method can be called
' on its own.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports Functions.Messaging
Imports Functions

Partial Public Class dDailytransactions
    Inherits DataCommon

    ''' <summary>
    ''' Gathers four clearing totals for one branch, clearing type and date, and writes each count
    ''' and amount into its ByRef pair. A pair keeps its passed-in value if its query returns no
    ''' row. Returns True whenever no exception occurs.
    ''' </summary>
    Public Function GetListToMarkInwardClgOver(ByVal lgBranchId As Integer, ByVal intClgTp As Short, ByVal vrTrnDate As Date, ByVal vrWorkingDate As Date, ByRef lgRtnTotChqs As Integer, ByRef cRtnTotAmt As Decimal, ByRef lgRtnTotUnAuthoChqs As Integer, ByRef cRtnTotUnAuthoAmt As Decimal, ByRef lgRtnTotAuthoChqs As Integer, ByRef cRtnTotAuthoAmt As Decimal, ByRef lgRtnTotReturnChqs As Integer, ByRef cRtnTotReturnAmt As Decimal) As Boolean
        Dim Rs As DataTable = New DataTable
        Dim strSQL As String, strInwardTable As String
        Try

            ' For a date before the working date, inward rows are read from the table
            ' GetTrnMonthTableName returns for that date; otherwise they come from
            ' DailyTransactions.
            If vrWorkingDate > vrTrnDate Then
                strInwardTable = GetTrnMonthTableName(vrTrnDate, True)
            Else
                strInwardTable = "DailyTransactions"
            End If
            ' Cheques received: BranchWiseCheques rows for this clearing date, type and branch
            ' with Status 1 that are flagged as both sent to and received by the branch.
            strSQL = "SELECT COUNT(*),SUM(Amount) FROM BranchWiseCheques WHERE " _
                & " ClgDate='" & GetDateStringForSQL(vrTrnDate, False) & "' " _
                & " AND ClgType=" & intClgTp _
                & " AND BranchCode=" & lgBranchId & " AND " & GetIsNullForSQL() & "(Status,0)=1" _
                & " AND SendToBranch=1 AND RecdByBranch=1"
            Rs = OpenDataTable(strSQL, TableName, True)
            ' COUNT without GROUP BY returns one row even when nothing matches, so SUM can be
            ' DBNull here. This query has no ISNULL around SUM, so the IIf turns that case into 0.
            If Rs.Rows.Count Then
                lgRtnTotChqs = CInt(Rs.Rows(0)(0))
                cRtnTotAmt = CDec(IIf(IsDBNull(Rs.Rows(0)(1)), 0, Rs.Rows(0)(1)))
            End If

            ' Unauthorised Status 0 clearing debits, joined to TrnClgDetails on Auto, BranchCode
            ' and TrnDate so the clearing type can be filtered.
            strSQL = "SELECT Count(*)," & GetIsNullForSQL() & "(SUM(Amount),0) FROM " & strInwardTable & " D,TrnClgDetails T " _
                & "WHERE  D.BranchCode=" & lgBranchId & " AND " & GetIsNullForSQL() & "(D.Status,0)=0 AND D.Authorised=0 AND " _
                & " T.Auto=D.Auto And T.BranchCode=D.BranchCode AND T.TrnDate=D.TrnDate AND " _
                & " D.CrDr=" & TransactionNatureEnum.ClearingDebit _
                & " AND T.Type=" & intClgTp & " AND D.TrnDate='" & GetDateStringForSQL(vrTrnDate, False) & "'"
            Rs = OpenDataTable(strSQL, TableName, True)
            If Rs.Rows.Count Then
                lgRtnTotUnAuthoChqs = CInt(Rs.Rows(0)(0))
                cRtnTotUnAuthoAmt = CDec(IIf(IsDBNull(Rs.Rows(0)(1)), 0, Rs.Rows(0)(1)))
            End If

            ' Same join as the previous query with Authorised=1, giving the authorised count and
            ' amount.
            strSQL = "SELECT Count(*)," & GetIsNullForSQL() & "(SUM(Amount),0) FROM " & strInwardTable & " D,TrnClgDetails T " _
                & "WHERE  D.BranchCode=" & lgBranchId & " AND " & GetIsNullForSQL() & "(D.Status,0)=0 AND D.Authorised=1 AND " _
                & " T.Auto=D.Auto And T.BranchCode=D.BranchCode AND T.TrnDate=D.TrnDate AND " _
                & " D.CrDr=" & TransactionNatureEnum.ClearingDebit _
                & " AND T.Type=" & intClgTp & " AND D.TrnDate='" & GetDateStringForSQL(vrTrnDate, False) & "'"
            Rs = OpenDataTable(strSQL, TableName, True)
            If Rs.Rows.Count Then
                lgRtnTotAuthoChqs = CInt(Rs.Rows(0)(0))
                cRtnTotAuthoAmt = CDec(IIf(IsDBNull(Rs.Rows(0)(1)), 0, Rs.Rows(0)(1)))
            End If

            ' Returned cheques: authorised Status 1 debits that also have an InwardReturn row with
            ' the same Auto, BranchCode and TrnDate. The IR conditions are stated against both T
            ' and D.
            strSQL = "SELECT Count(*)," & GetIsNullForSQL() & "(SUM(D.Amount),0) FROM " & strInwardTable & " D,TrnClgDetails T, " _
                & " InwardReturn IR WHERE D.BranchCode=" & lgBranchId & " AND " & GetIsNullForSQL() & "(D.Status,0)=1 AND " _
                & " D.Authorised=1 AND T.Auto=D.Auto And T.BranchCode=D.BranchCode AND T.TrnDate=D.TrnDate AND " _
                & " IR.DailyAuto = T.Auto And IR.BranchCode = T.BranchCode And IR.TrnDate = T.TrnDate " _
                & " AND IR.DailyAuto=D.Auto AND IR.BranchCode=D.BranchCode AND IR.TrnDate=D.TrnDate " _
                & " AND D.CrDr=" & TransactionNatureEnum.ClearingDebit _
                & " AND T.Type=" & intClgTp & " AND  D.TrnDate='" & GetDateStringForSQL(vrTrnDate, False) & "'"
            Rs = OpenDataTable(strSQL, TableName, True)
            If Rs.Rows.Count Then
                lgRtnTotReturnChqs = CInt(Rs.Rows(0)(0))
                cRtnTotReturnAmt = CDec(IIf(IsDBNull(Rs.Rows(0)(1)), 0, Rs.Rows(0)(1)))
            End If
            Return True

        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError with the method and module name. Every
            ' method in this class does the same.
            Throw LANVOVEXError(ex, "GetListToMarkInwardClgOver", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns authorised Status 0 deposit rows for a branch, an account range and a deposit-number
    ''' range within a date range. The working date is read from DailyTransactions and earlier dates
    ''' from MonthlyTransactions.
    ''' </summary>
    Public Function GetDepositListRsForTDPassBook(ByVal lgBranchId As Integer, _
                        ByVal dblStAcno As Double, ByVal dblEdAcno As Double, _
                        ByVal intStDepNo As Short, ByVal intEdDepNo As Short, _
                        ByVal vStTrnDate As Date, ByVal vEdTrnDate As Date, _
                        ByVal vWorkingdate As Date) As DataTable

        Dim isTdLimitEqualToday, isTdLimitLessThanToday As Boolean
        Dim sqlStr As String
        Dim vcwhere As String = ""
        Try

            ' A start on the working date, or an end on or after it, marks the daily part as
            ' needed. A start before it marks the monthly part. A start after the working date
            ' sets only the daily flag, so only the daily query runs.
            If vStTrnDate = vWorkingdate Then
                isTdLimitEqualToday = True
            End If
            If vStTrnDate < vWorkingdate Then
                isTdLimitLessThanToday = True
            End If
            If vEdTrnDate >= vWorkingdate Then
                isTdLimitEqualToday = True
            End If

            ' Both BETWEEN bounds use vWorkingdate, so the daily part covers only the working date
            ' whatever range the caller asked for.
            sqlStr = "Select Auto, Acno, DepositNumber, TrnDate, Type, " _
                    & "  Crdr, Amount, VoucherType   " _
                    & "From DailyTransactions     " _
                    & "Where Status = 0 And Authorised = 1 " _
                    & "And Acno Between " & dblStAcno & " And " & dblEdAcno _
                    & " And DepositNumber Between " & intStDepNo & " And " & intEdDepNo _
                    & " And BranchCode=" & lgBranchId _
                    & " And TrnDate Between '" & GetDateStringForSQL(vWorkingdate, False) _
                    & "'  And '" & GetDateStringForSQL(vWorkingdate, False) & "'"

            ' The daily query only covers the working date. When the range starts before it,
            ' monthly rows are added; the two parts are joined by UNION only if the range also
            ' ends on or after the working date. Otherwise the daily part is dropped. Example: working
            ' date 10th, range 1st–10th gives daily (10th) UNION monthly (1st–10th); range
            ' 1st–5th gives monthly only.
            If isTdLimitLessThanToday = True Then
                If isTdLimitEqualToday = True Then
                    sqlStr = sqlStr & " UNION "
                Else
                    sqlStr = ""
                End If

                ' The monthly part uses the caller's own start and end dates, formatted with
                ' SQLDATEFORMAT in usCulture rather than GetDateStringForSQL.
                sqlStr = sqlStr & "Select Auto , Acno, DepositNumber, " _
                    & "  TrnDate, Type, Crdr, Amount, VoucherType   " _
                    & "From MonthlyTransactions   " _
                    & "Where Status = 0 And Authorised = 1 " _
                    & "And Acno Between " & dblStAcno & " And " & dblEdAcno _
                    & " And DepositNumber Between " & intStDepNo & " And " & intEdDepNo _
                    & " And BranchCode=" & lgBranchId _
                    & " And TrnDate Between '" & vStTrnDate.ToString(SQLDATEFORMAT(False), usCulture) _
                    & "'  And '" & vEdTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "'"
            End If
            ' Placed after the UNION, this ORDER BY sorts the combined result by account, deposit,
            ' date and Auto.
            sqlStr = sqlStr & " Order By Acno,DepositNumber, Trndate asc, Auto asc"

            Return OpenDataTable(sqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepositListRsForTDPassBook", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Reports whether another pending voucher of the same type exists for the account, leaving out
    ''' the row whose Auto is iAuto.
    ''' </summary>
    Public Function IsTransactionAlreadyInQueue(ByVal iAcno As Double, ByVal iDepositNumber As Short, _
                                                ByVal vType As VoucherTypesEnum, ByVal iAuto As Integer) As Boolean
        Dim StrSql As String
        Dim strDepNoTxt As String
        Dim StrCondition As String
        Dim dt As DataTable = New DataTable
        Try

            ' Pending means Status 0 or NULL and Authorised 0 or NULL, so rows whose flags were
            ' never set also count.
            StrCondition = " where (status = 0 or status is null) and " _
                    & "(authorised = 0 or authorised is null) and vouchertype = " & vType _
                    & " and auto <> " & iAuto
            strDepNoTxt = ""
            ' A deposit number of 0 leaves that column unfiltered, so every deposit of the account
            ' matches.
            If iDepositNumber <> 0 Then
                strDepNoTxt = " and depositnumber = " & iDepositNumber
            End If

            StrSql = "select auto from dailytransactions " & StrCondition & strDepNoTxt & " and acno = " & iAcno
            dt = OpenDataTable(StrSql, TableName, True)
            If dt IsNot Nothing Then
                ' Any matching row gives True. With no match the function ends without a Return
                ' and yields the default False.
                If dt.Rows.Count Then
                    Return True
                End If
                dt = Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsTransactionAlreadyInQueue", g_modName, True)
        End Try

    End Function
    ''' <summary>
    ''' Computes the amount still open for disbursement: undisbursed schedule amounts due up to the
    ''' date, less pending loan vouchers, plus any positive clear balance. Example: scheduled
    ''' 100000, actual 60000, pending 15000 and clear balance 5000 give 30000; a clear balance of
    ''' -2000 adds 0.
    ''' </summary>
    Public Function GetMaxLoanDisbAmtForAllotment(ByVal dblAcNo As Double, ByVal vrTrnDate As Date) As Decimal
        Dim dt As DataTable = New DataTable
        Dim sqlstr As String
        Try
            ' Each subquery reduces to one value. If AccountMaster has no row for the account, the
            ' added term is NULL, the whole expression becomes NULL, and it is read back as 0.
            sqlstr = "Select Sum(" & GetIsNullForSQL() & "(DisbAmount,0)-" & GetIsNullForSQL() & "(ActualAmount,0)) - " _
                 & " " & GetIsNullForSQL() & "((Select Sum(Amount) From DailyTransactions Where Acno=" & dblAcNo _
                 & " And " & GetIsNullForSQL() & "(Status,0)=0 And Authorised=0 And VoucherType=" & VoucherTypesEnum.Loan & "),0) " _
                 & " + + (Select Case When " & GetIsNullForSQL() & "(a.ClearBalance,0) > 0 " _
                 & "Then a.ClearBalance Else 0 End From AccountMaster a Where a.AcNo=" & dblAcNo & ")" _
                 & " From DisbursementSchedule D " _
                 & " Where D.Acno=" & dblAcNo _
                 & " And  D.DisbDate<='" & vrTrnDate.ToString(SQLDATEFORMAT(False), usCulture) _
                 & "' " _
                 & " Group By Acno Having Sum(" & GetIsNullForSQL() & "(DisbAmount,0)-" & GetIsNullForSQL() & "(ActualAmount,0))>0"
            dt = OpenDataTable(sqlstr, TableName, True)
            ' HAVING drops the account when nothing remains undisbursed, so no row comes back. The
            ' function then falls through and returns the default 0.
            If dt.Rows.Count Then
                Return CDec(IIf(IsDBNull(dt.Rows(0)(0)), 0, dt.Rows(0)(0)))
            End If
            dt = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMaxLoanDisbAmtForAllotment", g_modName, True)
        End Try

    End Function
    ''' <summary>
    ''' Returns the latest installment or deposit-payment date before pInstBeforeDate. The result is
    ''' Nothing, an empty string or the date value, so callers must handle all three.
    ''' </summary>
    Public Function GetPreviousInstPaidDate(ByVal pAcno As Double, ByVal pDepositNo As Short, ByVal pInstBeforeDate As Date) As Object
        Dim dtPrevInstDt As DataTable
        Dim strSql As String
        Try
            dtPrevInstDt = New DataTable
            ' The Oracle form takes the first row of a descending subquery through ROWNUM. The
            ' other form uses MAX and adds filters on the account's branch, Auto>0, Status 0 and
            ' Authorised 1, which the Oracle form does not have. CrDr below 4 is the range
            ' GetPendingOffLineTrnTotal sums as credits.
            If DBType = DataBaseTypeEnum.Oracle Then
                strSql = " select * from (Select trndate from monthlytrnview " & _
                "  where acno = " & pAcno & " and DepositNumber = " & pDepositNo & _
                " and Trndate < '" & pInstBeforeDate.ToString(SQLDATEFORMAT(False), usCulture) & "'  " & _
                " and CrDr < 4 and (VoucherType = " & VoucherTypesEnum.Installment & " or VoucherType = " & _
                VoucherTypesEnum.DepositPayment & ")" & " order by trndate desc) " & _
                "where rownum < 2 "
            Else
                strSql = " Select MAX(trndate) from monthlytrnview " & _
                " where Trndate < '" & GetDateStringForSQL(pInstBeforeDate, False) & "'" & _
                " and acno = " & pAcno & " and DepositNumber = " & pDepositNo & _
                "  and BranchCode=" & gBranchCode(pAcno) & " and  Auto>0  and Status=0 and Authorised=1" & _
                " and CrDr < 4 and (VoucherType = " & VoucherTypesEnum.Installment & " or VoucherType = " & _
                VoucherTypesEnum.DepositPayment & ")" & " "
            End If

            dtPrevInstDt = OpenDataTable(strSql, TableName, True)
            ' Only the Oracle form can return no row. MAX always yields one row, holding DBNull
            ' when nothing matches; that value fails IsDate and produces the empty string.
            If dtPrevInstDt Is Nothing OrElse dtPrevInstDt.Rows.Count = 0 Then
                Return Nothing
            End If
            If Not IsDate(dtPrevInstDt.Rows(0)(0)) Then
                Return ""
            Else
                Return dtPrevInstDt.Rows(0)(0)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPreviousInstPaidDate", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Looks forward instead of back: returns the earliest installment or deposit-payment date
    ''' after pInstAfterDate. It reads monthlytransactions with CrDr between the Credit and Cheque
    ''' enum values and applies no branch, status or authorisation filter.
    ''' </summary>
    Public Function GetNextInstPaidDate(ByVal pAcno As Double, ByVal pDepositNo As Short, ByVal pInstAfterDate As Date) As Object
        Dim dtPrevInstDt As DataTable
        Dim strSql As String
        Try
            dtPrevInstDt = New DataTable
            If DBType = DataBaseTypeEnum.Oracle Then
                strSql = " select * from ( Select trndate from monthlytransactions " & _
                "  where acno = " & pAcno & " and DepositNumber = " & pDepositNo & _
                " and Trndate > '" & pInstAfterDate.ToString(SQLDATEFORMAT(False), usCulture) & "'  " & _
                " and CrDr between " & TransactionNatureEnum.Credit & " and " & TransactionNatureEnum.Cheque & " and (VoucherType = " & _
                VoucherTypesEnum.Installment & " or VoucherType = " & _
                VoucherTypesEnum.DepositPayment & ")" & " order by trndate asc ) " & _
                "where rownum < 2"
            Else
                ' Both forms take the first row in ascending date order. No match therefore gives
                ' zero rows and Nothing, and an empty string comes back only when a matched
                ' trndate is NULL.
                strSql = " Select top 1 trndate from monthlytransactions " & _
                "  where acno = " & pAcno & " and DepositNumber = " & pDepositNo & _
                " and Trndate > '" & pInstAfterDate.ToString(SQLDATEFORMAT(False), usCulture) & "'  " & _
                " and CrDr between " & TransactionNatureEnum.Credit & " and " & TransactionNatureEnum.Cheque & " and (VoucherType = " & _
                VoucherTypesEnum.Installment & " or VoucherType = " & _
                VoucherTypesEnum.DepositPayment & ")" & " order by trndate asc "
            End If

            dtPrevInstDt = OpenDataTable(strSql, TableName, True)
            If dtPrevInstDt Is Nothing OrElse dtPrevInstDt.Rows.Count = 0 Then
                Return Nothing
            End If
            If Not IsDate(dtPrevInstDt.Rows(0)(0)) Then
                Return ""
            Else
                Return dtPrevInstDt.Rows(0)(0)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextInstPaidDate", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the net offline amount for an account: credit natures 1–3 minus debit natures 4–6,
    ''' over Status 0 or NULL rows marked offlineind=1. Example: credits 5000 and debits 1200 give
    ''' 3800; with no row the function returns the default 0.
    ''' </summary>
    Public Function GetPendingOffLineTrnTotal(ByVal iBranchCode As Integer, ByVal iAcno As Double, _
            ByRef AuStat As AuthoriseStatusEnum) As Decimal
        Dim strSQL As String = ""
        Dim rsD = New DataTable
        Dim whereclause As String = ""
        Dim CreditTotal As Decimal
        Dim DebitTotal As Decimal
        Dim AcnoBranchCode As Integer

        Try

            whereclause = " where (status = 0 or status is null) and (offlineind = 1)" _
                          & " and acno = " & iAcno

            ' AuStat selects authorised or unauthorised rows. Any other value adds no filter, so
            ' both are counted. It is passed ByRef but never changed.
            If AuStat = AuthoriseStatusEnum.Authorised Then
                whereclause = whereclause & " and authorised = 1"
            ElseIf AuStat = AuthoriseStatusEnum.UnAuthorised Then
                whereclause = whereclause & " and (authorised = 0 or authorised is null)"
            End If
            AcnoBranchCode = gBranchCode(iAcno)
            ' When the caller's branch is the account's home branch, only rows posted there are
            ' summed. Otherwise the sum covers rows posted at every branch other than the home
            ' branch.
            If AcnoBranchCode = iBranchCode Then
                whereclause = whereclause & " and branchcode = " & iBranchCode
            Else
                whereclause = whereclause & " and branchcode <> " & AcnoBranchCode
            End If

            ' Both forms return one row with CreditTotal and DebitTotal columns. Oracle
            ' cross-joins two single-row subqueries with aliased columns, and the other database
            ' uses scalar subqueries.
            If DBType = DataBaseTypeEnum.Oracle Then
                strSQL = "select * from "
                strSQL = strSQL & " (select sum(amount) CreditTotal from dailytransactions " & whereclause & " and crdr between 1 and 3) ,"
                strSQL = strSQL & " (select sum(amount) DebitTotal  from dailytransactions " & whereclause & " and crdr between 4 and 6) "
            Else
                strSQL = "select "
                strSQL = strSQL & " (select sum(amount) from dailytransactions " & whereclause & " and crdr between 1 and 3) as CreditTotal,"
                strSQL = strSQL & " (select sum(amount) from dailytransactions " & whereclause & " and crdr between 4 and 6) as DebitTotal"
            End If

            rsD = OpenDataTable(strSQL, TableName, True)
            If rsD.Rows.Count Then
                ' SUM over no rows is NULL, so a side with no transactions counts as 0.
                CreditTotal = CDec(IIf(IsDBNull(rsD.Rows(0)("CreditTotal")), 0, rsD.Rows(0)("CreditTotal")))
                DebitTotal = CDec(IIf(IsDBNull(rsD.Rows(0)("DebitTotal")), 0, rsD.Rows(0)("DebitTotal")))
                Return CreditTotal - DebitTotal
            End If
            rsD = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingOffLineTrnTotal", g_modName, True)
        End Try

    End Function
    ''' <summary>
    ''' Lists authorised Status 0 offline transactions whose account numbers fall in the block
    ''' derived from BranchID, ordered by Auto.
    ''' </summary>
    Public Function GetOffLineTrnList(ByVal BranchID As Integer) As DataTable
        Dim strsql As String = ""
        Dim dblStartAcno, dblEndAcno As Long
        Dim rs As DataTable

        Try

            ' The range starts at BranchID × 10^9 and ends 99,999,999 higher. Example: branch 12
            ' gives 12,000,000,000 to 12,099,999,999. 10^9 is a Double, so CLng converts the
            ' product.
            dblStartAcno = CLng(BranchID * 10 ^ 9)
            dblEndAcno = dblStartAcno + 99000000 + 999999
            strsql = "select auto, trndate, branchcode, acno, depositnumber, status, crdr, amount, authorised, vouchertakenfrom, vouchertype from" _
                    & " dailytransactions where offlineind = 1 and status = 0 and authorised = 1 and acno between " _
                    & dblStartAcno & " and " & dblEndAcno _
                    & " order by auto "
            rs = OpenDataTable(strsql, TableName, True)
            Return rs

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOffLineTrnList", g_modName, True)
        End Try

    End Function
    ''' <summary>
    ''' True when a Status 0, Authorised 0 DailyTransactions row exists for the account, deposit
    ''' number and voucher type. Unlike IsTransactionAlreadyInQueue, NULL flags do not match, no
    ''' Auto is left out, and a deposit number of 0 is matched literally.
    ''' </summary>
    Public Function GetRecordByVchTypeAcNoDepNo(ByVal pdblAcNo As Double, ByVal pDepNo As Integer, ByVal pVoucherType As VoucherTypesEnum) As Boolean
        Dim dt As DataTable = New DataTable
        Dim strSQL As String
        Try

            ' GetSelectQuery supplies the SELECT and FROM part for DailyTransactions. Only whether
            ' any row comes back is used.
            strSQL = dbHelper.GetSelectQuery("DailyTransactions") _
                & " where AcNo = " & pdblAcNo & " and DepositNumber = " & pDepNo _
                & " and VoucherType = " & pVoucherType _
                & " and Status = 0 " _
                & " and authorised = 0 "

            dt = OpenDataTable(strSQL, TableName, True)

            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByVchTypeAcNoDepNo", g_modName, True)
        End Try
    End Function

End Class
