' Builds a day-range credit-interest worksheet for savings accounts (basetype 2) in a SQL work
' table named by the caller, then computes the interest on it. Balance rows for the period are
' collected first, with an opening row and a working-date row added. Each row then gets the span
' up to the next row's date, a slab rate from the credit rate patterns, and interest of balance ×
' rate × days / 36500. Optional steps add value-dated rows, cut products for clearing credits, and
' compare against the last applied interest or write one history row per account. Every step is a
' separate statement on the same table, so columns must be added by ALTER before the statements
' that fill or join on them.
Imports iCBSEnums.eInterestCalculation
Imports iCBSEnums.deDBTypes
Imports iCBSEnums.eGeneral
Imports iCBSEnums.eCommonOperations
Imports Solroza.Banking.CBS.CBSData.basGen
Imports Functions.basAccounts
Imports Functions.basParameters

Partial Public Class dIntCalc
    Inherits DataCommon

    ''' <summary>
    ''' Returns True when every statement runs, and otherwise wraps and rethrows the error. The
    ''' account range, branch and account type are concatenated straight into the SQL text.
    ''' mClearNetBal = 0 turns on the clearing adjustment, pForCheck takes precedence over
    ''' mPartyEffect, and mCheckValDate adds value-dated rows.
    ''' </summary>
    Public Function GenerateDataForSBIntcalcDailyNew(ByVal strTemtblName As String, ByVal dtUserInputStDate As Date, ByVal dtUserInputEndDate As Date, ByVal strRptDesc As String, _
                                                    ByVal mPartyEffect As Boolean, ByVal mStrDummTableName As String, ByVal mBranchcode As Integer, ByVal mActype As Integer, _
                                                    ByVal dblFromAcno As Double, ByVal dblToAcno As Double, Optional ByVal pForCheck As Boolean = False, _
                                                    Optional ByVal mClearNetBal As Short = 1, Optional ByVal mCheckFolio As Short = 0, Optional mCheckValDate As Boolean = False) As Boolean
        Try
            ' i stays 1 and only sets the seed of the auto identity column, which becomes i + 1 =
            ' 2.
            Dim i As Long
            Dim dtMonthDate As Date
            Dim mTransDate As Date
            Dim strSql As String, strTmp As String = ""
            Dim dtLockingDate As Date
            ' Name of the value-date work table, derived from the main table's name so that the
            ' two stay paired.
            Dim mTableValDate13 As String = ""

            ' Working date of the bank. Balances are read from the balances table only up to the
            ' day before it, and the working date's own balance is taken from accounts.
            dtLockingDate = getBankWorkingDate()
            ' A value-date table left over from an earlier run with the same name is dropped
            ' before it is rebuilt by SELECT INTO.
            If mCheckValDate Then
                mTableValDate13 = strTemtblName & "ValDate"
                DropTableExist(mTableValDate13, True)
            End If

            '    *********************************  Test Negative Interest ****************************
            i = 1
            ' The work table is rebuilt on each call, because the SELECT INTO below fails if it
            ' already exists.
            DropTableExist(strTemtblName, True)

            ' The condition 1=2 copies only the column layout of balances. The later positional
            ' inserts rely on that column order.
            strSql = "select * into " & strTemtblName & " from balances where 1=2"
            ExecuteQuery(strSql, False, 180)
            mTransDate = dtUserInputStDate
            ' The day before the working date is used as the end only when the working date falls
            ' after the start and on or before the end. The working date's row is then added
            ' separately at the next step.
            If dtLockingDate <= dtUserInputEndDate And dtLockingDate > mTransDate Then
                strSql = "insert into " & strTemtblName & " select b.* from balances b,accounts a where a.acno=b.acno and a.branchcode = b.branchcode and a.basetype = 2 and a.actype = " & mActype & " and a.status <> 9 and a.branchcode = " & mBranchcode & " and b.trndate between '" & mTransDate.ToString(SQLDATEFORMAT(False)) & "' and '" & GetDateStringForSQL(dtLockingDate.AddDays(-1), False) & "'  and b.acno between " & dblFromAcno & " and " & dblToAcno
            Else
                strSql = "insert into " & strTemtblName & " select b.* from balances b,accounts a where a.acno=b.acno and a.branchcode = b.branchcode and a.basetype = 2 and a.actype = " & mActype & " and a.status <> 9 and a.branchcode = " & mBranchcode & " and b.trndate between '" & mTransDate.ToString(SQLDATEFORMAT(False)) & "' and '" & GetDateStringForSQL(dtUserInputEndDate, False) & "'  and b.acno between " & dblFromAcno & " and " & dblToAcno
            End If
            ExecuteQuery(strSql, False, 180)
            ' For accounts with unposted (status 0) transactions of type below 26 on the working
            ' date, the current Clearbalance of the account becomes that day's closing balance.
            If dtLockingDate <= dtUserInputEndDate Then
                strSql = "insert into " & strTemtblName & " select a.Acno,'" & dtLockingDate.ToString(SQLDATEFORMAT(False)) & "' as Trndate,b.openingbalance,Clearbalance as Closingbalance,a.branchcode from accountmaster a,accounts b where a.acno = b.acno " & _
                         "and b.status <> 9 and b.actype = " & mActype & " and a.acno between " & dblFromAcno & " and " & dblToAcno & " and a.acno in(select acno from dailytransactions " & _
                         "where  actype = " & mActype & " and trndate = '" & dtLockingDate.ToString(SQLDATEFORMAT(False)) & "' and status = 0 and type<26)"
                ExecuteQuery(strSql, False, 180)
            End If

            ' For each account that was opened on or before the start date but whose first row is
            ' later, this adds a start-date row carrying that first row's opening balance. For
            ' example, if the first row is dated the 5th with an opening balance of 8000, a row
            ' dated the 1st with closing balance 8000 covers the 1st to the 4th.
            strSql = "insert into " & strTemtblName & "  select acno, '" & mTransDate.ToString(SQLDATEFORMAT(False)) & "' , openingbalance, openingbalance, branchcode  from " & _
            strTemtblName & "  where acno between " & dblFromAcno & " and " & dblToAcno & " and  trndate = ( Select min(trndate) from " & strTemtblName & "  b " & _
            "where " & strTemtblName & " .acno = b.acno) and acno in ( select a.acno from " & strTemtblName & "  a, accounts b  where b.openingdate <= '" & _
            mTransDate.ToString(SQLDATEFORMAT(False)) & "' and a.acno = b.acno and a.openingbalance <> 0  group by a.acno having min(trndate) <> '" & _
            mTransDate.ToString(SQLDATEFORMAT(False)) & "')"
            ExecuteQuery(strSql, False, 180)

            If mCheckValDate = True Then
                strSql = "alter table " & strTemtblName & " add Valuedate datetime"
                ExecuteQuery(strSql, False, 180)
                ' Collects transactions whose value date differs from the posting date. Each one
                ' becomes a row dated at its value date, and the posting date is kept in
                ' valuedate. The starting balance is the opening balance of the first balances row
                ' on or after the posting date, or the account's opening balance if there is none.
                strSql = "select m.acno,valuedate as Trndate,0 as Openingbalance,m.branchcode,m.amount,trndate as valuedate,isnull((select top 1 openingbalance from balances where Acno=m.Acno and TrnDate >=m.trndate order by TrnDate),a.OpeningBalance) as ClosingBalance ," & _
                          "m.crdr into " & mTableValDate13 & "   from monthlytrnview  m,accounts a where a.acno=m.acno and trndate <> ValueDate and m.status = 0 and TYPE<26 and m.Acno between " & dblFromAcno & " and " & dblToAcno & " and TrnDate between '" & mTransDate.ToString(SQLDATEFORMAT(False)) & "' and '" & GetDateStringForSQL(dtUserInputEndDate, False) & "'  order by valuedate"
                ExecuteQuery(strSql, False, 180)
                strSql = "create index ix_" & strTemtblName & "_Acnotrndate  on " & strTemtblName & "(acno,trndate)"
                ExecuteQuery(strSql, False, 180)
                ' Transactions with crdr above 3 are negated so that the sum below treats them as
                ' debits.
                strSql = "update " & mTableValDate13 & "  set Amount = -Amount where crdr>3"
                ExecuteQuery(strSql, False, 180)
                ' One row per account, value date and base balance, with closing balance = base
                ' balance + net amount. For example, a base of 5000 with a credit of 1000 and a
                ' debit of 300 gives 5700.
                strSql = "insert into " & strTemtblName & "  select Acno,trndate,Openingbalance,ClosingBalance + SUM(Amount) as Closingbalance,BranchCode,valuedate  from " & mTableValDate13 & " group by Acno,trndate,Openingbalance,BranchCode,ClosingBalance,valuedate order by Acno,trndate"
                ExecuteQuery(strSql, False, 180)
                strSql = "drop table " & mTableValDate13
                ExecuteQuery(strSql, False, 180)
            End If
            ' Start-date rows of accounts opened later than the start date are moved to the
            ' opening date, so no interest accrues before the account existed.
            strSql = "Update " & strTemtblName & " set trndate = openingdate from accounts where accounts.acno = " & strTemtblName & ".acno and trndate = '" & mTransDate.ToString(SQLDATEFORMAT(False)) & "' and openingdate >'" & mTransDate.ToString(SQLDATEFORMAT(False)) & "'"
            ExecuteQuery(strSql, False, 180)

            strSql = "alter table " & strTemtblName & " add nexttrndate datetime"
            ExecuteQuery(strSql, False, 180)
            ' The identity column is what the duplicate delete and the rate updates below use to
            ' match individual rows.
            strSql = "alter table " & strTemtblName & " add auto int identity(" & i + 1 & " ,1)"
            ExecuteQuery(strSql, False, 180)
            If mCheckValDate = True Then
                ' Where an account has more than one row on the same date, the rows without a
                ' value date are dropped, so the value-dated row wins.
                strSql = " delete from " & strTemtblName & "  where auto in(select a.auto from " & strTemtblName & "  a,(select acno,TrnDate,COUNT(*) as Rec " & _
                         "from " & strTemtblName & " group by acno,TrnDate having COUNT(*)>1) b where a.trndate = b.trndate and a.acno =b.acno and a.valuedate is null)"
                ExecuteQuery(strSql, False, 180)
            End If
            ' Each row's span ends at the account's next row date.
            strSql = "Update " & strTemtblName & " set nexttrndate = (Select min(trndate) from " & strTemtblName & " c  where c.acno = " & strTemtblName & ".acno " & _
                      " and c.trndate > " & strTemtblName & ".trndate) "
            ExecuteQuery(strSql, False, 180)
            ' The last row of each account runs to the day after the end date, so the end date
            ' itself is counted. For example, with an end date of the 31st, a row dated the 20th
            ' gets a next date of the 1st and 12 days.
            strSql = "Update " & strTemtblName & " set nexttrndate = '" & dtUserInputEndDate.AddDays(1).ToString(SQLDATEFORMAT(False)) & "' where nexttrndate is null"
            ExecuteQuery(strSql, False, 180)
            strSql = "alter table " & strTemtblName & " add days int"
            ExecuteQuery(strSql, False, 180)
            ' When the working date is past the end date, accounts with no rows yet but with a
            ' later balances row get one row for the period. Its balance is the opening balance of
            ' their first balances row after the end date, and it is dated at the start or at the
            ' opening date if that is later.
            If dtLockingDate > dtUserInputEndDate Then
                strSql = "insert into " & strTemtblName & " (acno, trndate, openingbalance, closingbalance, BranchCode, nexttrndate) Select " & _
                " b.acno, case when a.openingdate < '" & _
                  mTransDate.ToString(SQLDATEFORMAT(False)) & "' then '" & mTransDate.ToString(SQLDATEFORMAT(False)) & "' else isnull(a.Openingdate,'" & _
                  mTransDate.ToString(SQLDATEFORMAT(False)) & "') end, b.openingbalance," & _
                  " b.openingbalance, b.branchcode, '" & dtUserInputEndDate.AddDays(1).ToString(SQLDATEFORMAT(False)) & "'  from balances b,accounts a,(select " & _
                  " acno ,min(trndate) as trndate from balances where acno between  " & dblFromAcno & _
                  " and " & dblToAcno & "  and trndate >'" & dtUserInputEndDate.ToString(SQLDATEFORMAT(False)) & _
                  "' group by acno ) c  where a.acno =b.acno and b.acno = c.acno and b.trndate = c.trndate and " & _
                  "b.acno between " & dblFromAcno & " and " & dblToAcno & " and  b.acno not in (Select acno from " & _
                  strTemtblName & " ) and b.branchcode = " & mBranchcode & " and b.trndate > '" & dtUserInputEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                  " order by b.trndate "
                ExecuteQuery(strSql, False, 180)
            End If
            ' Accounts that still have no row in the range for this branch are given a single row
            ' over the whole period, using the opening balance held in accounts.
            strSql = "insert into " & strTemtblName & " (acno, trndate, openingbalance, closingbalance, BranchCode, nexttrndate) Select acno, case when openingdate < '" & _
                      mTransDate.ToString(SQLDATEFORMAT(False)) & "' then '" & mTransDate.ToString(SQLDATEFORMAT(False)) & "' else isnull(Openingdate,'" & _
                      mTransDate.ToString(SQLDATEFORMAT(False)) & "') end, openingbalance, openingbalance, branchcode, '" & _
                      dtUserInputEndDate.AddDays(1).ToString(SQLDATEFORMAT(False)) & "'  from accounts  where acno between " & dblFromAcno & " and " & dblToAcno & _
                      " and  acno not in (Select acno from " & strTemtblName & " ) and branchcode = " & mBranchcode & " and basetype = 2 and status <> 9"
            ExecuteQuery(strSql, False, 180)
            ' Rows inserted by the two statements above had days unset until this point.
            strSql = "Update " & strTemtblName & " set days = datediff(day, trndate, nexttrndate) "
            ExecuteQuery(strSql, False, 180)
            strSql = "alter table " & strTemtblName & " add CrRate smallmoney,CrPAttern int,crinterestamt money,InterestIndCr smallint,CrInterestApplDate datetime"
            ExecuteQuery(strSql, False, 180)

            ' Slab rate: rate1 if the balance is at most amount1, rate2 if it is at most amount2,
            ' and 0 above that or when no pattern matches. This pass only takes patterns that span
            ' the whole period.
            strSql = "update " & strTemtblName & _
                     "   set crrate = b.crrate,interestindcr = b.interestindcr,crpattern=b.crpattern,CrInterestApplDate=b.CrInterestApplDate from " & _
                     " (select a.Acno,am.CrPattern,am.InterestIndCr ,a.auto,am.CrInterestApplDate,isnull(case when a.Closingbalance <= c.amount1 then rate1 when " & _
                     "   a.Closingbalance <= c.amount2 then c.rate2 end,0) as CrRate    from  " & strTemtblName & " a inner join accountmaster am on a.acno=  am.acno  " & _
                     "left outer join creditratepattern c on am.crpattern=c.code   and  c.startingdate < '" & mTransDate.ToString(SQLDATEFORMAT(False)) & _
                     "' and c.endingdate > '" & dtUserInputEndDate.ToString(SQLDATEFORMAT(False)) & "') b  where " & strTemtblName & ".acno = b.acno And " & _
                     strTemtblName & ".auto = b.auto "

            ExecuteQuery(strSql, False, 180)
            ' This figure is provisional and is overwritten after the rows are split. Negative
            ' balances are left without interest.
            strSql = "update " & strTemtblName & " set crinterestamt = isnull(closingbalance,0) * isnull(crrate,0) * isnull(days,0) /36500 where " & _
                     " isnull(closingbalance,0)>=0 "
            ExecuteQuery(strSql, False, 180)
            strSql = "alter table " & strTemtblName & " add BrName varchar(100)"
            ExecuteQuery(strSql, False, 180)
            ' Covering index for the per-account updates and readers. It includes brname, which is
            ' filled by the next statement.
            strSql = "create index ix_" & strTemtblName & "_acno on " & strTemtblName & "(acno) include(days,branchcode, brname,trndate,closingbalance,crrate,crinterestamt,crpattern,CrInterestApplDate ,InterestIndCr  )"
            ExecuteQuery(strSql, False, 180)
            strSql = "update " & strTemtblName & "  set brname = b.name from branchmaster b where " & strTemtblName & ".branchcode = b.code"
            ExecuteQuery(strSql, False, 180)
            ' The opening balance is not needed from here on, and the inserts below list their
            ' columns by name.
            strSql = "alter table " & strTemtblName & "  drop column openingbalance"
            ExecuteQuery(strSql, False, 180)
            ' Rates are reassigned from the pattern whose date range contains each row's own date.
            ' Rows with no such pattern get 0.
            strSql = " update " & strTemtblName & _
                      "   set crrate = b.crrate,interestindcr = b.interestindcr,crpattern=b.crpattern,CrInterestApplDate=b.CrInterestApplDate from " & _
                      " (select a.Acno,am.CrPattern,am.InterestIndCr ,a.auto,am.CrInterestApplDate,isnull(case when a.Closingbalance <= c.amount1 then rate1 when " & _
                      "   a.Closingbalance <= c.amount2 then c.rate2 end,0) as CrRate    from  " & strTemtblName & " a inner join accountmaster am on a.acno=  am.acno  " & _
                      "left outer join creditratepattern c on am.crpattern=c.code   and  trndate between c.startingdate and c.endingdate ) " & _
                      "b  where " & strTemtblName & ".acno = b.acno And " & strTemtblName & ".auto = b.auto  "
            ExecuteQuery(strSql, False, 180)
            strSql = " alter table " & strTemtblName & " add startingdate datetime,Endingdate datetime,NewRate smallmoney "
            ExecuteQuery(strSql, False, 180)

            ' Each row also records the bounds of its pattern and that pattern's slab rate as
            ' NewRate. NewRate is what the clearing adjustment later uses.
            strSql = " update t set t.startingdate = c.startingdate ,endingdate = c.endingdate ,newrate= isnull(case when t.Closingbalance <= c.amount1" & _
                   " then rate1 when    t.Closingbalance <= c.amount2 then c.rate2 end,0) from " & strTemtblName & " t,creditratepattern  c where c.code =" & _
                   " t.crpattern AND TRNDATE BETWEEN c.STARTINGDATE AND c.ENDINGDATE"
            ExecuteQuery(strSql, False, 180)

            ' A pattern that runs past the end date needs no split, so endingdate is set equal to
            ' startingdate. That equality is the no-split marker tested below.
            strSql = " update " & strTemtblName & " set endingdate = startingdate where endingdate >='" & dtUserInputEndDate.AddDays(1).ToString(SQLDATEFORMAT(False)) & "'"
            ExecuteQuery(strSql, False, 180)
            ' A row whose span runs beyond its pattern's end gets a second row starting the day
            ' after that end, rated by the pattern in force on that day. For example, a row from
            ' the 10th of one month to the 20th of the next, with a pattern ending on the 31st,
            ' gains a row starting on the 1st with 19 days. Each row is split at most once.
            strSql = " insert into " & strTemtblName & "(Acno,TrnDate,ClosingBalance,Branchcode,nexttrndate,days,CrRate,CrPAttern,crinterestamt,InterestIndCr,CrInterestApplDate,BrName,startingdate,Endingdate) select " & _
                     " Acno,dateadd(d,1,t.endingdate),closingbalance,branchcode,t.nexttrndate,datediff(d,dateadd(d,1,t.endingdate),nexttrndate)," & _
                     "isnull(case when t.Closingbalance <= c.amount1 then rate1 when    t.Closingbalance <= c.amount2 then c.rate2 end,0) as crrate," & _
                     "crpattern,0.00 as  crinterestamt,interestindcr,crinterestappldate,brname,t.startingdate,t.endingdate" & _
                     " from " & strTemtblName & " t, CreditRatePattern c where c.code = t.crpattern" & _
                     " AND dateadd(d,1,t.endingdate) BETWEEN c.STARTINGDATE AND c.ENDINGDATE and t.startingdate<> t.endingdate and t.nexttrndate > t.endingdate" & _
                     " order by acno,trndate "
            ExecuteQuery(strSql, False, 180)
            ' The original row is cut back to end at its pattern's end. The trndate <= endingdate
            ' test leaves the rows just inserted untouched, because they start the day after
            ' endingdate.
            strSql = " update " & strTemtblName & " set nexttrndate = dateadd(d,1,endingdate) where startingdate<> endingdate and nexttrndate > endingdate " & _
                        " and trndate <=endingdate  "
            ExecuteQuery(strSql, False, 180)
            strSql = " Update " & strTemtblName & " set days = datediff(day, trndate, nexttrndate) "
            ExecuteQuery(strSql, False, 180)

            ' A split row whose pattern ends the day before the next date gets 0 days and would
            ' add nothing, so it is removed.
            strSql = " delete from " & strTemtblName & "  where days = 0 "
            ExecuteQuery(strSql, False, 180)
            ' Final interest per row, for example 10000 × 4 × 30 / 36500 ≈ 32.88. Rows with a
            ' negative balance keep the null or earlier value.
            strSql = " update " & strTemtblName & " set crinterestamt = isnull(closingbalance,0) * isnull(crrate,0) * isnull(days,0) /36500 where isnull(closingbalance,0) >=0 "
            ExecuteQuery(strSql, False, 180)
            If mClearNetBal = 0 Then
                ' The name starts with #, which makes the table temporary to this SQL Server
                ' session. The time suffix varies its name.
                strTmp = "#tmpClgTrn" & Now.ToString("ddMMHHss")
                strSql = "create table " & strTmp & " (Acno numeric(15),trndate datetime,crdr tinyint,type tinyint,creditdate datetime,returnindicator tinyint,amount money,days smallint,clgProduct money)"
                ExecuteQuery(strSql, False, 180)

                'fetching clearings
                dtMonthDate = New Date(dtUserInputStDate.Year, dtUserInputStDate.Month, 1)
                ' Reads one transaction table per month, from the start date's month. Months
                ' without a table are skipped.
                Do While dtMonthDate <= dtUserInputEndDate
                    strSql = GetTrnMonthTableName(dtMonthDate, False)
                    If CheckTableExists(strSql, False) Then
                        ' Gathers clearing credits (crdr 2, type below 30) whose credit date
                        ' differs from the booking date, summed per account, date, type, credit
                        ' date and return flag.
                        strSql = "insert into " & strTmp & " select  b.acno ,a.trndate, b.crdr,a.type,a.creditdate, a.returnindicator , sum(amount) As amount,0,0  " & _
                                " from trnclgdetails a, " & strSql & " b   where a.auto = b.auto " & _
                                "And a.branchcode = b.branchcode  and a.trndate = b.trndate  " & _
                                "and b.trndate >= '" & GetDateStringForSQL(dtUserInputStDate, False) & "'   " & _
                                " and  b.crdr=2 and b.type<30 and a.creditdate is not null  and " & _
                                " a.creditdate<> b.trndate and b.acno between " & dblFromAcno & " and " & dblToAcno & " group by " & _
                                " b.acno,a.trndate, b.crdr, a.Type, a.creditdate, a.returnindicator   "
                        ExecuteQuery(strSql, False, 180)
                    End If
                    dtMonthDate = dtMonthDate.AddMonths(1)
                Loop

                'fetching outwardsreturns
                strSql = "insert into " & strTmp & " select  a.acno ,t.trnDate as trndate, 2 as crdr,25 as type,a.TrnDate as Creditdate," & _
                         " 1 as returnindicator , sum(a.amount) As amount,0,0  from outwardreturn  a ,trnclgdetails t where a.ClearingDate" & _
                         " >= '" & GetDateStringForSQL(dtUserInputStDate, False) & "'  and a.acno between " & dblFromAcno & " and " & dblToAcno & _
                         " and a.acno=t.acno and a.clearingdate= t.bookingdate and a.bankcode = t.bankcode and a.branchcode = t.branchcode  group by  a.acno,a.trndate, t.Trndate "
                ExecuteQuery(strSql, False, 180)
                ' The number of days the clearing amount was not yet available to the account.
                strSql = "update " & strTmp & " set days = datediff(d,trndate,creditdate) "
                ExecuteQuery(strSql, False, 180)

                ' For example, 20000 credited 3 days after booking gives a clearing product of
                ' 60000.
                strSql = " update " & strTmp & "  set clgProduct = days * amount "
                ExecuteQuery(strSql, False, 180)
                strSql = " alter table " & strTemtblName & " add clearingAmt money   "
                ExecuteQuery(strSql, False, 180)
                ' The summed product is attached only to the work-table row of the same account
                ' and date.
                strSql = " update t set clearingAmt = clgproduct" & _
                         " from  " & strTemtblName & " t,(select acno,trndate,sum(clgproduct) as clgproduct from " & strTmp & _
                         " group by acno,trndate) t1  where t.acno=t1.acno and t1.trndate = t.trndate "
                ExecuteQuery(strSql, False, 180)

                ' The clearing product is taken off the balance product, and NewRate is applied.
                ' For example, (50000 × 10 − 60000) × 4 / 36500 ≈ 48.22. Rows whose reduced
                ' product is not positive keep their earlier interest.
                strSql = " update " & strTemtblName & " set crinterestamt = ((closingbalance *  days)-isnull(clearingamt,0)) * NewRate /36500 where ((closingbalance *  days)-isnull(clearingamt,0))>0 and  clearingamt is not null "
                ExecuteQuery(strSql, False, 180)

            End If

            strSql = " alter table " & strTemtblName & " add actype smallint,crinterestroundoff smallint,ChkFolioForSBInt tinyint,MaxFolioForSBInt smallint "
            ExecuteQuery(strSql, False, 180)
            ' Adds the account type and its branch parameters for rounding and folio checks. Rows
            ' that find no parameter row keep nulls.
            strSql = " update t set actype = a.actype,crinterestroundoff=isnull(ab.CreditInterestRoundOff,0),ChkFolioForSBInt = isnull(ab.ChkFolioForSBInt,0)," & _
                     "MaxFolioForSBInt = isnull(ab.MaxFolioForSBInt,0) " & _
                     " from " & strTemtblName & " t,accounts a,accounttypebranchparameters ab where t.acno=a.acno and a.actype = ab.code and trndate is not null "
            ExecuteQuery(strSql, False, 180)
            If pForCheck = True Then
                Dim MaxIntApplyDate As Object
                ' The most recent interest application date among accounts in the range that are
                ' not closed.
                MaxIntApplyDate = ExecuteScalar("select Max(i.intapplydate) from intapplieddetails i,accounts a where i.acno =a.acno and a.status <> 9 and a.acno between " & dblFromAcno & " and " & dblToAcno, False)
                strSql = "alter table " & strTemtblName & " add AppliedInt money,AppliedDate datetime"
                ExecuteQuery(strSql, False, 180)
                If IsDateNull(MaxIntApplyDate) = False Then
                    ' Each account's interest credited on that date is copied onto its rows.
                    strSql = "update a set  AppliedInt = crinterest,Applieddate = intapplydate  from " & strTemtblName & " a, intapplieddetails b where a.acno =b.acno and intapplydate = '" & GetDateStringForSQL(CDate(MaxIntApplyDate), False) & "'"
                    ExecuteQuery(strSql, False, 180)
                    ' The rounded applied interest is removed from the balance on the application
                    ' date, so interest already credited does not earn interest. For example,
                    ' 10520 less round(120.4) gives 10400.
                    strSql = "update " & strTemtblName & _
                              " set closingbalance = closingbalance - round(AppliedInt,0) where trndate = '" & GetDateStringForSQL(CDate(MaxIntApplyDate), False) & "'"
                    ExecuteQuery(strSql, False, 180)
                    ' Unlike the earlier passes, this recomputation has no non-negative filter, so
                    ' negative balances now yield negative amounts.
                    strSql = "update " & strTemtblName & " set crinterestamt = isnull(closingbalance,0) * isnull(crrate,0) * isnull(days,0) /36500"
                    ExecuteQuery(strSql, False, 180)
                Else
                    ' With no earlier application, AppliedInt holds the account's total interest
                    ' computed here, repeated on each of its rows.
                    strSql = " update " & strTemtblName & "  set Applieddate = null ,AppliedInt = (select " & _
                           "sum(crinterestamt) from " & strTemtblName & "  a where a.acno =" & strTemtblName & " .acno) "
                    ExecuteQuery(strSql, False, 180)
                End If
            ElseIf mPartyEffect = True Then
                ' Writes one summary row per account to InterestCalcHistory. The product is the
                ' sum of balance × days, the interest is the total, and the rate is the lowest on
                ' the rows. Debit, clearing and penal fields are written as 0. Quotes in the
                ' description are doubled.
                strSql = "Insert Into InterestCalcHistory" & _
                         " (Auto,Acno,UserInputStDate,UserInputEndDate,IntFromDate,IntToDate,CrPattern,ProductDate," & _
                         "MonthID,DrawingPower,CrProduct,CrRate,CrInterestAmt,DrProduct,DrRate,DrInterestAmt,AgClgProduct," & _
                         "AgClgRate,AgClgInterestAmt,PnlProduct,PnlRate,PnlInterestAmt,IntCalcDate,IntApplyDate," & _
                         "ReportDesc,InterestIndCr,InterestIndDr,InterestIndPenal,DrProdDays,AgClgProdDays,PenalProdDays,DrBalance,TaxOnCrInt) " & _
                         " select min(auto),acno,'" & dtUserInputStDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                         " as userinputstdate,'" & dtUserInputEndDate.ToString(SQLDATEFORMAT(False)) & "' as userinputenddate," & _
                         "'" & dtUserInputStDate.ToString(SQLDATEFORMAT(False)) & "' as intfromdate, " & _
                         " '" & dtUserInputEndDate.ToString(SQLDATEFORMAT(False)) & "' as inttodate, isnull(min(crpattern),0)," & _
                         "max(Trndate) as Productdate,month(min(trndate)) as monthid,0 as drawingpower," & _
                         "sum(closingbalance * days) as crproduct,min(crrate) as crrate, " & _
                         "  IsNull(sum(crinterestamt),0) as  crinterestamt,0 as drproduct, " & _
                         " 0 as drrate,0 as drinterestamt,0 as agclgproduct,0 as AgClgRate, " & _
                         " 0 as AgClgInterestAmt,0 as PnlProduct,0 as PnlRate,0 as PnlInterestAmt, " & _
                         " max(trndate) as IntCalcDate,null as IntApplyDate,'" & Replace(strRptDesc, "'", "''") & "' as ReportDesc," & _
                         " 0 as InterestIndCr,0 as InterestIndDr,0 as InterestIndPenal,0 as DrProdDays," & _
                         " 0 as AgClgProdDays,0 as PenalProdDays,0 as DrBalance,0 as TaxOnCrInt " & _
                         " from " & strTemtblName & " group by acno "
                ExecuteQuery(strSql, False, 180)
            End If
            Return True

        Catch ex As Exception
            ' Any failure in the sequence is wrapped with the method and module name and rethrown.
            ' Statements that already ran are not undone here.
            Throw LANVOVEXError(ex, "GenerateDataForSBIntcalcDailyNew", gModuleName, True)
        End Try
    End Function

 End Class
