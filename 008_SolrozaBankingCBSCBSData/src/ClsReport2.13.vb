' Builds a Crystal report of loan accounts whose debit balance is above their drawing power, with
' optional transaction totals over a period. A single SQL string is chosen from three branches.
' With no dates, the query uses each account's current balance. With dates and the current-account
' base type, it uses the balance as of the end date. With dates and any other base type, it uses
' day-wise balance rows. Each branch has an Oracle form and a SQL Server form, picked by DBType.
' When blnWithTrnAmount is set, a limit-register query replaces that string. The rows are then
' bound to a template loaded through clsCallReport, and the header and footer text objects are
' filled in before the report is returned.
Imports Solroza.Banking.CBS.Enums

Partial Public Class ClsReport2
    Inherits clsCommon
    ''' <summary>
    ''' Returns Nothing when the account range is reversed, when the query finds no rows, or when no
    ''' template can be loaded. The last two cases also set blndata to False. blndata becomes True
    ''' only when a report is returned. When both period dates keep their default value, the report
    ''' shows the position on mWorkingDate; otherwise it covers mvarStDate to mvarEnDate.
    ''' </summary>
    Public Function GetDpExcess(ByRef blndata As Boolean, ByVal mStartAcNo As Long, ByVal mEndAcNo As Long, _
                                ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, ByVal WithSec As Short, _
                                Optional ByVal mvarStDate As Date = #12:00:00 AM#, _
                                Optional ByVal mvarEnDate As Date = #12:00:00 AM#, _
                                Optional ByVal mOnlyDpExc As Short = 1,
                                  Optional ByVal blnWithTrnAmount As Boolean = False, _
                                  Optional blnSummary As Boolean = False, _
                                  Optional ByVal baseType As EnumClass.BaseTypeEnum = Enums.EnumClass.BaseTypeEnum.BorrowerAccount, Optional ByVal progId As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        '*****************************************************************************************************
        ' Objective : To Print List of Accounts with overdue and Dp excess                                   *
        ' Date      : 08/12/2000                                                                              *
        '*****************************************************************************************************
        Dim strSQL As String
        Dim strCondition As String
        Dim WhereCond As String
        Dim rptFileName As String
        Dim intReportType As Short
        ' mDpPowerAmount holds SQL text rather than a number: the expression for whichever power
        ' column (DPower or StockPower) is compared against the balance.
        Dim mDpPowerAmount, mDpSelection As String
        ' Extra WHERE text that keeps only limits still within renewal date plus grace period. It
        ' is built only when the DP renewal check is on, and is otherwise an empty string so
        ' concatenating it changes nothing.
        Dim mLmtRenewSelection As String
        ' The template loader. Its m_Report is both configured and returned, so every path that
        ' returns a report goes through GetReport first.
        Dim objReport As New clsCallReport
        Dim objDpRpt As New DataTable
        Dim dataBaseName As String
        mDpPowerAmount = String.Empty : WhereCond = String.Empty
        Try
            ' Setting the return value first means every early Exit Function below returns
            ' Nothing.
            GetDpExcess = Nothing
            ' A reversed range, for example start 5000 and end 100, exits before blndata is
            ' touched, so the caller's value is left as it was.
            If mStartAcNo > mEndAcNo Then Exit Function
            ' Defaults to the dated layout (2). Only the no-date branch switches it to 1, which
            ' later selects the title text and the column suppression.
            intReportType = 2
            mDpSelection = "" : dataBaseName = "" : mLmtRenewSelection = ""
            Dim objParams As New dBankParameters

            If objParams.CheckDPRenewal Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Oracle adds a number of days by plain date arithmetic. A renewal date of
                    ' 31-Mar with a grace period of 15 days therefore stays valid through 15-Apr,
                    ' and a working date of 10-Apr passes. The fragment refers to the aliases L
                    ' and at, so it only fits queries that use those names.
                    mLmtRenewSelection = " And (L.RenewalDate + nvl(at.limitgraceperiod,0)) >='" & GetDateStringForSQL(mWorkingDate, False) & "' "
                Else
                    ' SQL Server needs DATEADD for the same grace-period shift. GetIsNullForSQL
                    ' supplies the null-replacement function name, which is placed directly before
                    ' the parenthesised arguments.
                    mLmtRenewSelection = " And DATEADD(day," & GetIsNullForSQL() & "(at.limitgraceperiod,0),L.RenewalDate) >='" & _
                    GetDateStringForSQL(mWorkingDate, False) & "' "
                End If
            End If
            'Update Date- 06/28/2010- Insert missing Data for Security. Attention: DPower is not as per Security Value
            If WithSec = 1 Then
                mDpPowerAmount = GetIsNullForSQL() & "(R.DPower,0)"
            Else
                mDpPowerAmount = GetIsNullForSQL() & "(R.StockPower,0)" 'As StockPower is used only if no limit is canclled from FD account
            End If

            'If Abs(ClearBalance+PendingCLG)>DPower+Frozen Limit+House Loan Advance
            If mOnlyDpExc = 1 Then
                ' With mOnlyDpExc = 1, only accounts over their power are kept. For example,
                ' ClearBalance -120000 and PendingCLG 5000 give Abs(-115000) = 115000, which is
                ' above a DPower of 100000, so the row stays. With any other value WhereCond stays
                ' empty and every debit-balance account is listed, with the OD column carrying the
                ' amount.
                WhereCond = " Where  (Abs(R.ClearBalance+R.PendingCLG))>  " & mDpPowerAmount & " "
            End If
            'For DpExcess without Transaction Amount 
            If mvarStDate = #12:00:00 AM# And mvarEnDate = #12:00:00 AM# Then
                intReportType = 1
                ' Below the head-office code, the query is limited to the caller's branch; the
                ' head office sees all branches in the range.
                If mBranchCode <> HOBRANCHCODE Then strCondition = " And A.BranchCode=" & mBranchCode
                ' Urban cooperative banks also filter on npacode being at most 1. strCondition is
                ' inserted both in the frozen-limit subquery and in the main WHERE clause.
                If getBankNature() = Enums.EnumClass.BankNatureenum.UrbanCooperativeBank Then strCondition = strCondition & " and " & GetIsNullForSQL() & "(am.npacode,0) <= 1"

                ' The no-date queries read the current ClearBalance from AccountMaster and
                ' consider only negative balances.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The inner R sums drawing power and limit amount per account and takes the
                    ' earliest renewal date. FZ already holds one summed frozen amount per
                    ' account, repeated on each limit row, so Max takes it once instead of adding
                    ' it per row. Example: limits of 60000 and 50000 with 10000 frozen give a
                    ' DPower of 100000. OD is the absolute balance when the earliest renewal date
                    ' is before the working date, and 0 otherwise. DPExcess here is power minus
                    ' the absolute balance, so an excess shows as a negative number.
                    strSQL = " Select case when R.RenDate < '" & GetDateStringForSQL(mWorkingDate, False) & "' then abs(R.ClearBalance) else 0 end as OD , " & _
                        WithSec & " as WithSec ,   R.Code,R.Alphacode,r.AccountName, R.Acno,R.Name,R.ClearBalance,R.PendingClg,R.Limit as LimitAmt, R.DPower, (nvl(r.clearbalance,0)+nvl(r.pendingclg,0)) as balance,  R.FzLimit as Frozenlmt ,R.RenDate as lmtRendate,  R.DPower - (Abs(R.ClearBalance+R.PendingClg)) DPExcess,  1 as DPInd,r.openingdate as TrnDate, r.currencyCode  From " & _
                        "(Select at.code,at.Alphacode, at.AccountName, at.CurrencyCode,a.openingdate, L.Acno,A.Name,Sum(L.DrawingPower)-Max(nvl(Fz.FzLimit,0)) as DPower,Sum(L.Amount) as Limit,  Min(L.RenewalDate) as RenDate,Max(nvl(Fz.FzLimit,0)) as FzLimit,AM.ClearBalance,AM.PendingClg  From Accounts A,AccountMaster AM, AccountType at, LimitAccount L Left Outer Join    (Select F.Acno,nvl(sum(F.FrozenAmount),0) As FzLimit From FrozenLimit F,Accounts A  Where A.Acno=F.Acno And A.Acno Between " & mStartAcNo & " and " & mEndAcNo & " and A.Basetype <> " & EnumClass.BaseTypeEnum.GeneralLedgerAccount & " And nvl(A.Status,0)<>9 " & strCondition & " And '" & GetDateStringForSQL(mWorkingDate, False) & "' Between F.FrozenFrom And F.FrozenUpto  And nvl(F.Status,0)<>0 Group By F.Acno ) FZ On L.Acno=Fz.Acno  Where A.Acno Between " & mStartAcNo & " and " & mEndAcNo & " and a.BaseType <> " & EnumClass.BaseTypeEnum.GeneralLedgerAccount & " And A.Acno=AM.Acno And a.Actype = at.code  And nvl(A.Status,0)<>9 " & strCondition & " And nvl(AM.ClearBalance,0)<0 " & _
                    " And nvl(L.Status,0)<>9  " & mLmtRenewSelection & _
                    " Group By at.code,at.Alphacode,at.AccountName,at.CurrencyCode,a.openingdate, L.Acno,A.Name,AM.ClearBalance,AM.PendingClg  )R " & WhereCond & " Order By R.Acno "
                Else 'For SQLO
                    strSQL = " Select OD = case when R.RenDate < '" & GetDateStringForSQL(mWorkingDate, False) & "' then abs(R.ClearBalance) else 0 end   , " & _
                       WithSec & " as WithSec , R.Code,R.Alphacode,r.AccountName, R.Acno,R.Name,R.ClearBalance,R.PendingClg," & _
                       GetIsNullForSQL() & "(R.Limit,0) as LimitAmt, " & GetIsNullForSQL() & "(R.DPower,0) as DPower," & GetIsNullForSQL() & _
                       "(R.StockPower,0) as StockPower, (" & GetIsNullForSQL() & "(r.clearbalance,0)+" & GetIsNullForSQL() & _
                       "(r.pendingclg,0)) as balance,  R.FzLimit as Frozenlmt ,R.RenDate as lmtRendate,  DPExcess= " & mDpPowerAmount & _
                       " - (Abs(R.ClearBalance+R.PendingClg)) ,  1 as DPInd,r.openingdate as TrnDate, r.currencyCode  From " & _
                       "(Select at.code,at.Alphacode, at.AccountName, at.CurrencyCode,a.openingdate, a.Acno,A.Name,Sum(L.DrawingPower)-Max(" & _
                       GetIsNullForSQL() & "(Fz.FzLimit,0)) as DPower,Sum(L.stockvalue)-Max(" & GetIsNullForSQL() & "(Fz.FzLimit,0)) as StockPower,Sum(L.Amount) as Limit, " & _
                        " Min(L.RenewalDate) as RenDate,Max(" & GetIsNullForSQL() & "(Fz.FzLimit,0)) as FzLimit,AM.ClearBalance,AM.PendingClg  From" & _
                        " AccountMaster AM, AccountType at,Accounts A left outer join  LimitAccount L  on a.acno=l.acno and  " & GetIsNullForSQL() & "(L.Status,0)<>9  "
                    ' The renewal test sits in the ON clause of the left join. An expired limit
                    ' therefore just drops out of the sums and the account stays listed with a
                    ' smaller, or zero, power.
                    If objParams.CheckDPRenewal Then
                        ' The grace period is taken from the AccountType row whose code equals
                        ' characters 5 to 7 of the account number as text. For example,
                        ' 100120300045 gives 203. Max reduces the subquery to a single value.
                        strSQL = strSQL & " And (DATEADD(day," & GetIsNullForSQL() & "((select max(" & GetIsNullForSQL() & "(limitgraceperiod,0)) from accounttype where code=substring(cast(a.acno as varchar),5,3)),0),L.RenewalDate) >='" & _
                        GetDateStringForSQL(mWorkingDate, False) & "') "
                    End If
                    ' Frozen amounts count only when the working date lies between FrozenFrom and
                    ' FrozenUpto and the status is non-zero. The account range, base-type, status
                    ' and strCondition filters are repeated inside the subquery, so it only sums
                    ' accounts that the outer query can return.
                    strSQL = strSQL & " Left Outer Join (Select F.Acno," & _
                    GetIsNullForSQL() & "(sum(F.FrozenAmount),0) As FzLimit From FrozenLimit F,Accounts A  Where A.Acno=F.Acno And A.Acno Between " & mStartAcNo & " and " & mEndAcNo & " and a.Basetype <> " & EnumClass.BaseTypeEnum.GeneralLedgerAccount & " And " & GetIsNullForSQL() & "(A.Status,0)<>9 " & strCondition & " And '" & GetDateStringForSQL(mWorkingDate, False) & "' Between F.FrozenFrom And F.FrozenUpto  And " & GetIsNullForSQL() & "(F.Status,0)<>0 Group By F.Acno ) FZ On L.Acno=Fz.Acno  Where A.Acno Between " & mStartAcNo & " and " & mEndAcNo & " and A.BaseType <> " & EnumClass.BaseTypeEnum.GeneralLedgerAccount & " And A.Acno=AM.Acno And a.Actype = at.code  And " & GetIsNullForSQL() & "(A.Status,0)<>9 " & strCondition & " And " & GetIsNullForSQL() & "(AM.ClearBalance,0)<0 " & _
                    " Group By  at.code,at.Alphacode,at.AccountName,at.CurrencyCode,a.openingdate, a.Acno,A.Name,AM.ClearBalance,AM.PendingClg  )R " & WhereCond & " Order By R.Acno "
                End If

                'For DpExcess with Transaction Amount (Based on  Balance)
            ElseIf baseType = EnumClass.BaseTypeEnum.CurrentAccount Then
                ' Current accounts with a period: the balance is taken as of the end date, not per
                ' day.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then

                    ' The Oracle form joins one Balances row per account per day in the period
                    ' with a negative closing balance. pendingclg is fixed at 0, so each day an
                    ' account was over its power becomes a separate report row. lmtrendate comes
                    ' from a correlated subquery and applies mLmtRenewSelection there.
                    strSQL = "select " & WithSec & " as WithSec,a.code,a.alphacode,a.accountname,dp.acno,dp.name,dp.clearbalance, dp.pendingclg,dp.limitamt,dp.dpower,(dp.clearbalance+dp.pendingclg) as balance, dp.frozenlmt," & _
                            " (select min(renewaldate) from limitAccount l,accounts s,accounttype at where l.acno=dp.acno and l.acno = s.acno and  at.code = s.actype and at.currencycode = s.currencycode  " & mLmtRenewSelection & " and nvl(l.status,0)<>9)" & _
                            " lmtrendate, abs(dp.clearbalance+dp.pendingclg)-dp.dpower as dpexcess, dp.trndate,2 as DPInd" & _
                            " From (select a.acno,a.actype,a.name,b.closingbalance as clearbalance,0 as pendingclg, nvl(sum(l.drawingpower),0)-nvl((select sum(f.frozenamount) from frozenlimit f" & _
                            " where f.acno=a.acno and '" & GetDateStringForSQL(mWorkingDate, False) & "' between f.frozenfrom and f.frozenupto and nvl(f.status,0)<>0),0) as dpower," & _
                            " nvl(sum(l.amount),0) as limitamt,nvl((select sum(f.frozenamount) from frozenlimit f where f.acno=a.acno and '" & GetDateStringForSQL(mWorkingDate, False) & "' between f.frozenfrom and f.frozenupto and nvl(f.status,0)<>0),0) frozenlmt," & _
                            " b.TrnDate" & _
                            " from accountmaster am,balances b,accounts a left outer join limitaccount l" & _
                            " on a.acno = l.acno and nvl(l.status,0)<>9  where a.BaseType = " & baseType & " and a.acno = am.acno And a.Authorised = 0  and nvl(a.status,0)<>9 " & _
                            " and a.acno between " & mStartAcNo & " and " & mEndAcNo & ""
                    ' The branch restriction is appended before the balance conditions because the
                    ' SQL is still inside the inner WHERE clause at this point.
                    If mBranchCode <> HOBRANCHCODE Then strSQL = strSQL & " and a.branchcode=" & mBranchCode
                    ' The dp subquery is closed and joined to AccountType, which gives the code,
                    ' alpha code and type name. DPExcess here is the absolute balance minus power,
                    ' which is positive for an excess, the opposite sign from the no-date queries.
                    strSQL = strSQL & " and b.closingbalance<0 and b.acno=a.acno" & _
                    " and am.acno=b.acno and b.branchcode=a.branchcode" & _
                    " and b.trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'" & _
                    " group by a.acno,a.actype,a.name,b.closingbalance,b.trndate)dp,accounttype a " & _
                    "Where Abs(dp.CLearBalance + dp.PendingClg) > dp.dpower" & _
                    " And a.Code = dp.AcType  " & _
                    " order by dp.acno"
                Else
                    ' The end-date balance comes from a fallback chain. First the closing balance
                    ' on the end date; if there is none, the opening balance of the first later
                    ' row; if still none, the current clear balance. Example: no row for 31-Mar
                    ' and a 2-Apr row opening at -50000 gives -50000. Only limits renewed on or
                    ' after the end date count, and TrnDate is the end date on every row.
                    strSQL = "select " & WithSec & " as WithSec,a.code,a.alphacode,a.accountname,dp.acno,dp.name" & _
                                        ",dp.clearbalance, dp.pendingclg,dp.limitamt,dp.dpower,(" & GetIsNullForSQL() & "(dp.clearbalance,0)+" & GetIsNullForSQL() & "(dp.pendingclg,0)) as balance" & _
                                        ", dp.frozenlmt, lmtrendate=(select min(renewaldate) from limitAccount l,accounts s,accounttype at where l.acno=dp.acno and l.acno = s.acno and  at.code = s.actype and at.currencycode = s.currencycode " & _
                                        mLmtRenewSelection & " and " & GetIsNullForSQL() & "(l.status,0)<>9)" & _
                                        ", abs(dp.clearbalance+dp.pendingclg)-dp.dpower as dpexcess, dp.trndate,2 as DPInd" & _
                                        " From (select a.acno,a.actype,a.name,isnull((select closingbalance from balances where acno=a.acno and branchcode=a.branchcode and trndate='" & GetDateStringForSQL(mvarEnDate, False) & "'), isnull((select top 1 openingbalance" & _
                                        " from balances where acno=a.acno and branchcode=a.branchcode and trndate>'" & GetDateStringForSQL(mvarEnDate, False) & "' order by trndate),am.clearbalance))  as clearbalance,0 as" & _
                                        " pendingclg, " & GetIsNullForSQL() & "(sum(l.drawingpower),0)-" & GetIsNullForSQL() & "((select sum(f.frozenamount) from " & _
                                        "frozenlimit f where f.acno=a.acno and '" & GetDateStringForSQL(mWorkingDate, False) & "' between f.frozenfrom and f.frozenupto and " & GetIsNullForSQL() & "(f.status,0)<>0),0) as dpower, " & _
                                        GetIsNullForSQL() & "(sum(l.amount),0) as limitamt, frozenlmt=" & GetIsNullForSQL() & "((select sum(f.frozenamount) from " & _
                                       "frozenlimit f where f.acno=a.acno and '" & GetDateStringForSQL(mWorkingDate, False) & "' between f.frozenfrom and f.frozenupto and " & GetIsNullForSQL() & "(f.status,0)<>0),0)" & _
                                        ", '" & GetDateStringForSQL(mvarEnDate, False) & "' as TrnDate " & _
                                        " from accountmaster am,accounts a left outer join limitaccount l" & _
                                        " on a.acno = l.acno and " & GetIsNullForSQL() & "(l.status,0)<>9 " & _
                                        " and l.renewaldate >='" & GetDateStringForSQL(mvarEnDate, False) & "' " & _
                                        " where a.BaseType = " & baseType & " and a.acno = am.acno And a.Authorised = 0  and " & GetIsNullForSQL() & "(a.status,0)<>9" & _
                                        " and a.acno between " & mStartAcNo & " and " & mEndAcNo & ""
                    ' As in the Oracle form, the branch filter goes into the inner WHERE clause.
                    If mBranchCode <> HOBRANCHCODE Then strSQL = strSQL & " and a.branchcode=" & mBranchCode
                    ' The same fallback expression is repeated in WHERE because SQL cannot refer
                    ' to a select-list alias in the WHERE clause of the same SELECT. Only accounts
                    ' negative as of the end date go through.
                    strSQL = strSQL & " and isnull((select closingbalance from balances where acno=a.acno and branchcode=a.branchcode and trndate='" & GetDateStringForSQL(mvarEnDate, False) & "'), isnull((select top 1 openingbalance from balances where acno=a.acno and branchcode=a.branchcode and trndate>'" & GetDateStringForSQL(mvarEnDate, False) & "' order by trndate),am.clearbalance)) <0 "
                    ' branchcode and am.clearbalance are grouped on because the correlated balance
                    ' lookups in the select list use them.
                    strSQL = strSQL & " group by a.acno,a.actype,a.name,a.branchcode,am.clearbalance)dp,accounttype a " & _
                    "Where Abs(dp.CLearBalance + dp.PendingClg) > dp.dpower" & _
                    " And a.Code = dp.AcType  " & _
                    " order by dp.acno"
                End If
                'For DpExcess with Transaction Amount
            Else
                ' For all other base types with a period, each day's closing balance is tested
                ' separately.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then

                    ' Same shape as the current-account Oracle query: per-day negative balances in
                    ' the period, compared with drawing power net of the frozen amount.
                    strSQL = "select " & WithSec & " as WithSec,a.code,a.alphacode,a.accountname,dp.acno,dp.name,dp.clearbalance, dp.pendingclg,dp.limitamt,dp.dpower,(dp.clearbalance+dp.pendingclg) as balance, dp.frozenlmt," & _
                              " (select min(renewaldate) from limitAccount l,accounts s,accounttype at where l.acno=dp.acno and l.acno = s.acno and  at.code = s.actype and at.currencycode = s.currencycode  " & mLmtRenewSelection & " and nvl(l.status,0)<>9) lmtrendate, abs(dp.clearbalance+dp.pendingclg)-dp.dpower as dpexcess, dp.trndate,2 as DPInd" & _
                              " From (select a.acno,a.actype,a.name,b.closingbalance as clearbalance,0 as pendingclg, nvl(sum(l.drawingpower),0)-nvl((select sum(f.frozenamount) from frozenlimit f" & _
                              " where f.acno=a.acno and '" & GetDateStringForSQL(mWorkingDate, False) & "' between f.frozenfrom and f.frozenupto and nvl(f.status,0)<>0),0) as dpower," & _
                              " nvl(sum(l.amount),0) as limitamt,nvl((select sum(f.frozenamount) from frozenlimit f where f.acno=a.acno and '" & GetDateStringForSQL(mWorkingDate, False) & "' between f.frozenfrom and f.frozenupto and nvl(f.status,0)<>0),0) frozenlmt," & _
                              " b.TrnDate" & _
                              " from accountmaster am,balances b,accounts a left outer join limitaccount l" & _
                              " on a.acno = l.acno and nvl(l.status,0)<>9  where a.BaseType = " & baseType & " and a.acno = am.acno And a.Authorised = 0  and nvl(a.status,0)<>9 " & _
                              " and a.acno between " & mStartAcNo & " and " & mEndAcNo & ""
                    If mBranchCode <> HOBRANCHCODE Then strSQL = strSQL & " and a.branchcode=" & mBranchCode
                    ' Balance rows must be negative, belong to the account's branch and fall
                    ' within the period.
                    strSQL = strSQL & " and b.closingbalance<0 and b.acno=a.acno" & _
                    " and am.acno=b.acno and b.branchcode=a.branchcode" & _
                    " and b.trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'" & _
                    " group by a.acno,a.actype,a.name,b.closingbalance,b.trndate)dp,accounttype a " & _
                    "Where Abs(dp.CLearBalance + dp.PendingClg) > dp.dpower" & _
                    " And a.Code = dp.AcType  " & _
                    " order by dp.acno"
                Else
                    ' The query is assembled in pieces because the source used as b depends on
                    ' progId.
                    strSQL = "select " & WithSec & " as WithSec,a.code,a.alphacode,a.accountname,dp.acno,dp.name" & _
                                        ",dp.clearbalance, dp.pendingclg,dp.limitamt,dp.dpower,(" & GetIsNullForSQL() & "(dp.clearbalance,0)+" & GetIsNullForSQL() & "(dp.pendingclg,0)) as balance" & _
                                        ", dp.frozenlmt, lmtrendate=(select min(renewaldate) from limitAccount l,accounts s,accounttype at where l.acno=dp.acno and l.acno = s.acno and  at.code = s.actype and at.currencycode = s.currencycode " & _
                                        mLmtRenewSelection & " and " & GetIsNullForSQL() & "(l.status,0)<>9), abs(dp.clearbalance+dp.pendingclg)-dp.dpower as dpexcess, dp.trndate,2 as DPInd" & _
                                        " From (select a.acno,a.actype,a.name,b.closingbalance as clearbalance,0 as pendingclg, " & GetIsNullForSQL() & "(sum(l.drawingpower),0)-" & GetIsNullForSQL() & "((select sum(f.frozenamount) from " & _
                                        "frozenlimit f where f.acno=a.acno and '" & GetDateStringForSQL(mWorkingDate, False) & "' between f.frozenfrom and f.frozenupto and " & GetIsNullForSQL() & "(f.status,0)<>0),0) as dpower, " & _
                                        GetIsNullForSQL() & "(sum(l.amount),0) as limitamt, frozenlmt=" & GetIsNullForSQL() & "((select sum(f.frozenamount) from frozenlimit f where f.acno=a.acno and '" & GetDateStringForSQL(mWorkingDate, False) & "' between f.frozenfrom and f.frozenupto and " & GetIsNullForSQL() & "(f.status,0)<>0),0)" & _
                                        ", b.TrnDate " & _
                                        " from accountmaster am , "
                    If progId = 80279 Then
                        'Register not showing last records as part of limit drawing power not showing in DP enxcess bcoz its status <> 9
                        'Update Date:-22/11/2019
                        strSQL = strSQL & _
                                        " (select b.* from balances b,(select Acno,max(TrnDate)  as Trndate from balances where trndate <='" & GetDateStringForSQL(mvarEnDate, False) & "' " & _
                                        " and acno between " & mStartAcNo & " and " & mEndAcNo & " " & _
                                        " group by acno) a " & _
                                        " where b.acno=a.acno and b.trndate =a.trndate ) b "
                    Else
                        strSQL = strSQL & " balances b "
                    End If

                    ' Accounts with status 9 are kept only when their closing date falls on or
                    ' after the end date, so accounts closed after the period still report.
                    strSQL = strSQL & _
                                         ",accounts a" & _
                                        " left outer join limitaccount l" & _
                                        " on a.acno = l.acno and " & GetIsNullForSQL() & "(l.status,0)<>9 " & _
                                        " where a.BaseType = " & baseType & " and a.acno = am.acno And a.Authorised = 0  and ((" & GetIsNullForSQL() & "(a.status,0)<>9) or (a.status =9 and a.closingdate >='" & GetDateStringForSQL(mvarEnDate, False) & "'))" & _
                                        " and a.acno between " & mStartAcNo & " and " & mEndAcNo & ""
                    ' Restricts the result to the caller's branch unless it is the head office.
                    If mBranchCode <> HOBRANCHCODE Then strSQL = strSQL & " and a.branchcode=" & mBranchCode
                    ' In this branch the npacode filter is added directly to the SQL, because
                    ' strCondition is not used here.
                    If getBankNature() = Enums.EnumClass.BankNatureenum.UrbanCooperativeBank Then strSQL = strSQL & " and " & GetIsNullForSQL() & "(am.npacode,0) <= 1"
                    ' Only negative balance rows matching both the account and its branch are
                    ' taken.
                    strSQL = strSQL & " and b.closingbalance<0 and b.acno=a.acno" & _
                    " and am.acno=b.acno and b.branchcode=a.branchcode"

                    If progId <> 80279 Then
                        'Register not showing last records as part of limit drawing power not showing in DP enxcess bcoz its status <> 9
                        'Update Date:-22/11/2019
                        strSQL = strSQL & " and b.trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'"
                    End If

                    ' Rows are kept when the balance is above the power, or when the power is 0 or
                    ' null and the balance is negative.
                    strSQL = strSQL & " group by a.acno,a.actype,a.name,b.closingbalance,b.trndate)dp,accounttype a " & _
                                  "Where  ((Abs(dp.CLearBalance + dp.PendingClg) > dp.dpower) or (isnull(dp.dpower,0)=0 and dp.CLearBalance < 0))  And a.Code = dp.AcType " & _
                                  "order by dp.acno"
                End If

                'Update Date:-08/05/2017-Issue In DP Excess Register added table Name as well in function AddToLog.
                'It was not showing table name in Function , so query was uncertain

            End If
            ' The query is logged here, before the transaction-amount block, so the logged text is
            ' always the DP query even when it is replaced below.
            AddToLog("GetDpExcess", strSQL)

            ' The limit-register query replaces whatever DP query was built, and the date fields
            ' decide which transaction table it reads.
            If blnWithTrnAmount Then
                Dim mTransTableName As String

                ' A period of the single working day is read from Dailytransactions.
                If mWorkingDate = mvarStDate And mvarStDate = mvarEnDate Then
                    mTransTableName = "Dailytransactions"
                Else
                    ' A period within one calendar month uses that month's table, for example
                    ' 5-Mar to 20-Mar. One that crosses months, for example 25-Feb to 10-Mar, uses
                    ' Monthlytransactions.
                    If mvarStDate.Month = mvarEnDate.Month And mvarStDate.Year = mvarEnDate.Year Then
                        mTransTableName = GetTrnMonthTableName(mvarEnDate, True)
                    Else
                        mTransTableName = "Monthlytransactions"
                    End If
                End If

                ' The opening balance is the opening balance of the first Balances row on or after
                ' the start date, or else the account's own opening balance. Credit and Debit sum
                ' the chosen table over the period, split on crdr below 4 and above 3, with type
                ' below 26. Because of the left join to limitaccount, an account with two limit
                ' rows produces two report rows.
                strSQL = "select " & WithSec & " as WithSec,cast('" & GetDateStringForSQL(mvarStDate, False) & "' as datetime) as " & _
                     " FromDate, " & _
                     " cast('" & GetDateStringForSQL(mvarEnDate, False) & "' as datetime) as " & _
                     " ToDate, " & _
                     " at.code,at.alphacode,at.accountname,a.acno,a.name, " & _
                     " " & GetIsNullForSQL() & "((Select Top 1 OpeningBalance From Balances  " & _
                     " where Balances.Acno = a.acno " & _
                     " and Trndate >='" & GetDateStringForSQL(mvarStDate, False) & "' " & _
                     " Order By TrnDate), " & _
                     " " & GetIsNullForSQL() & "(A.OpeningBalance,0)) as OpeningBalance, " & _
                     " Credit =(select " & GetIsNullForSQL() & "(sum(amount),0) from " & mTransTableName & _
                     " where acno  = a.acno " & _
                     " and trndate  between '" & GetDateStringForSQL(mvarStDate, False) & "' " & _
                     " and '" & GetDateStringForSQL(mvarEnDate, False) & "' " & _
                     " and crdr <4 " & _
                     " and type < 26), " & _
                     " Debit =(select " & GetIsNullForSQL() & "(sum(amount),0) from " & mTransTableName & _
                     " where acno  = a.acno " & _
                     " and trndate  between '" & GetDateStringForSQL(mvarStDate, False) & "' " & _
                     " and '" & GetDateStringForSQL(mvarEnDate, False) & "' " & _
                     " and crdr > 3 " & _
                     " and type < 26), " & _
                     " l.RenewalDate, l.amount, l.drawingpower " & _
                     " from accounttype at ,accounts a " & _
                     " left outer join limitaccount l" & _
                     " on a.acno = l.acno " & _
                     " where a.basetype in (" & baseType & " ) And (a.status <> 9 or (a.ClosingDate is not null and a.ClosingDate > '" & GetDateStringForSQL(mvarStDate, False) & "')) " & _
                     " and a.actype = at.code and " & GetIsNullForSQL() & "(todatint,0) = 0 " & _
                     " And A.Acno Between " & mStartAcNo & " and " & mEndAcNo & " "
            End If

            ' One DataTable holds whichever query ran. That same table is bound to either
            ' template.
            objDpRpt = OpenDataTable(strSQL, "", True)
            ' An empty result is reported through blndata instead of an empty report.
            If objDpRpt.Rows.Count = 0 Then
                blndata = False
                GetDpExcess = Nothing
                Exit Function
            End If
            If blnWithTrnAmount AndAlso objReport.GetReport(IIf(blnSummary, Enums.EnumClass.ReportId.LimitSummaryRegister, Enums.EnumClass.ReportId.LimitDetailRegister), 2, True) Then
                ' The data goes to the template's first table.
                objReport.m_Report.Database.Tables(0).SetDataSource(objDpRpt)
                ' A text object missing from the template is skipped, leaving the header unchanged
                ' rather than failing the whole report.
                Try
                    CType(objReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).
                          ReportObjects.Item("txtBankTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' The title is built inline with the account range and period dates in
                    ' dd-MM-yyyy format.
                    If blnSummary Then
                        CType(objReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).
                              ReportObjects.Item("txtRptTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Limit Summary Register, A/c From : " & mStartAcNo.ToString & " To " & mEndAcNo.ToString & " For The Period From " & mvarStDate.ToString("dd-MM-yyyy") & " To " & mvarEnDate.ToString("dd-MM-yyyy")
                    Else
                        CType(objReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).
                              ReportObjects.Item("txtRptTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Limit Detail Register, A/c From : " & mStartAcNo.ToString & " To " & mEndAcNo.ToString & " For The Period From " & mvarStDate.ToString("dd-MM-yyyy") & " To " & mvarEnDate.ToString("dd-MM-yyyy")
                    End If
                Catch ex As Exception

                End Try
                ' Jumps past the DP-template setup to the shared user and date stamping.
                GoTo LabelFin

            End If

            ' Loads the DP excess template.
            If objReport.GetReport(70, 1, True) Then

                objReport.m_Report.Database.Tables(0).SetDataSource(objDpRpt)
                Try
                    CType(objReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).
                          ReportObjects.Item("txtBankTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' The no-date title uses the working date in dd/MM/yyyy; the dated title uses
                    ' both period dates.
                    If intReportType = 1 Then
                        CType(objReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).
                              ReportObjects.Item("txtRptTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GetBusinessMessage(BusinessResource.ReportResource, "lblDpExcessReport1", _
                                                        mStartAcNo, mEndAcNo, mWorkingDate.ToString("dd/MM/yyyy"))
                    Else
                        CType(objReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).
                             ReportObjects.Item("txtRptTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GetBusinessMessage(BusinessResource.ReportResource, "lblDpExcessReport2", _
                                                        mStartAcNo, mEndAcNo, mvarStDate.ToString("dd-MM-yyyy"), mvarEnDate.ToString("dd-MM-yyyy"))
                    End If
                    ' The no-date layout has no transaction date, so that field is hidden.
                    If intReportType = 1 Then
                        objReport.m_Report.ReportDefinition.Areas.Item("GroupHeaderArea1").Sections(0).ReportObjects.Item("txtDPTrndate").ObjectFormat.EnableSuppress = True
                        ' With mOnlyDpExc = 0 the OD1 column is shown; with 1 the overdue header
                        ' is blanked instead.
                        If mOnlyDpExc = 0 Then
                            'If overdue selected only ,then the tottal blank column in the report should not show
                            objReport.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(0).ReportObjects.Item("OD1").ObjectFormat.EnableSuppress = False
                        Else
                            CType(objReport.m_Report.ReportDefinition.Areas.Item("GroupHeaderArea1").Sections(0).ReportObjects.Item("txtOverDue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ""
                        End If
                    End If
                Catch ex As Exception

                End Try
            Else
                ' The template could not be loaded, so no report is returned even though data
                ' exists.
                blndata = False
                GetDpExcess = Nothing
                Exit Function
            End If
' Both template paths meet here to stamp the user and terminal and the print time.
LabelFin:

            Try
                CType(objReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).
                      ReportObjects.Item("user"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Trim(userid) & " / " & Trim(terminalid)
                ' The print time is taken from the local clock at the moment of building.
                CType(objReport.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).
                     ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Now.ToString("dd/MM/yyyy") & " " & Now.ToString("HH:mm")
            Catch ex As Exception

            End Try
            ' blndata is set only after the report is fully configured.
            blndata = True

            ' The configured ReportDocument held by clsCallReport is handed to the caller.
            GetDpExcess = objReport.m_Report
        Catch ex As Exception
            ' Any failure, from SQL execution to template loading, is wrapped with the method and
            ' module name and rethrown, so the caller gets an exception rather than Nothing.
            Throw LANVOVEXError(ex, "GetDpExcess", g_modName, True)
        End Try
    End Function
End Class
