' Regenerates the SQL Server stored procedure LANVOVEX_REPManagementDayEnd, which produces the
' data for the management day-end report. The method first reads the system lock flag from
' bankparameters and, when asked, checks that the reporting server is live; if either check fails
' it returns False with a message. It then records the reporting-server choice in state held
' outside the method, drops any existing copy of the procedure, builds the full CREATE PROCEDURE
' text in a StringBuilder and runs it in one ExecuteQuery call. The generated procedure takes a
' report date, a target currency and an output total. It converts balances into the target
' currency through a temporary rate table, and uses the balances history table when the date is
' before the bank's working date. It returns its result sets in the order its queries run, and
' re-raises any error it hits.
Imports iCBSEnums.enumGen
Imports Solroza.Banking.CBS.CBSData.basGen
Imports Solroza.Banking.CBS
Imports System.Data.OracleClient
Imports VB6 = Microsoft.VisualBasic.Compatibility

Partial Public Class DataCommon

    ''' <summary>
    ''' Rebuilds LANVOVEX_REPManagementDayEnd. Returns False with poutErrMsg set when the bank
    ''' is not in day-end mode or the requested reporting server is not live. Any other failure
    ''' is wrapped and thrown, not returned as False.
    ''' </summary>
    Public Function CreateManagementDayEndStoredProc(ByRef poutErrMsg As String, ByVal blnReportServer As Boolean) As Boolean

        ' Every failure inside the Try is rethrown wrapped by the Catch below, including database
        ' errors from the lock query, the existence check, the drop or the create. Only the two
        ' precondition checks return False.
        Try
            Dim lngDayendLock As Integer
            Dim strSql As String
            Dim dt As DataTable
            ' isnull maps a null systemlock to 0, so a null flag counts as not being in day-end
            ' mode. Only the first row of bankparameters is read.
            strSql = "select isnull(systemlock,0) from bankparameters"
            dt = OpenDataTable(strSql, "", True)
            ' With no rows, lngDayendLock keeps its default of 0, so an empty bankparameters table
            ' also fails the day-end check below.
            If dt.Rows.Count > 0 Then
                lngDayendLock = CInt(dt.Rows(0).Item(0))
            End If
            dt = Nothing
            ' Any nonzero lock value passes; only zero is rejected.
            If lngDayendLock = 0 Then
                poutErrMsg = "Bank Has To Be In Day-End Mode,To Run This Program."
                Return False
            End If

            'Check whether Report Server configured or not if Report pressed 
            If blnReportServer Then
                ' This check only runs when the caller asks for the reporting server; with
                ' blnReportServer False the live check is skipped entirely.
                If IsReportingServerLive() = False Then
                    poutErrMsg = "Reporting Server Not Found, Please check Report Connection"
                    Return False
                End If
            End If
            ' The assignment comes after both checks pass, so the shared value is left unchanged
            ' when the method returns False early. It keeps the new value after the method
            ' returns.
            blnUseReportingServer = blnReportServer
            ' The old procedure is dropped first because CREATE PROCEDURE fails when an object of
            ' that name already exists. The drop and the create are separate calls, so if the
            ' create fails, no procedure is left in place.
            If CheckStoredProcedureExists("LANVOVEX_REPManagementDayEnd") = True Then
                DropStoredProcedure("LANVOVEX_REPManagementDayEnd")
            End If

            'Create new sp LANVOVEX_REPManagementDayEnd
            Dim T1 As New System.Text.StringBuilder

            ' The text built from here to END CATCH is one T-SQL batch. String literals in the
            ' dynamic queries that span several AppendLine calls carry the line breaks inside
            ' them, which the query text accepts as whitespace.
            T1.AppendLine("CREATE PROCEDURE [dbo].[LANVOVEX_REPManagementDayEnd] ")
            T1.AppendLine("( ")
            T1.AppendLine("    @Date                 DateTime,")
            T1.AppendLine("    @CurrencyCode         nvarchar(5), ")
            ' @curRtnTotAdv is set near the end from the sum of negative USD balances. Apart from
            ' the result sets, it is the only value the procedure hands back.
            T1.AppendLine("    @curRtnTotAdv        money output ")
            T1.AppendLine(") ")
            T1.AppendLine("With ENCRYPTION  ")
            T1.AppendLine("AS ")
            ' NOCOUNT suppresses the row-count messages from the many inserts, so a client reading
            ' the output sees only the SELECT results.
            T1.AppendLine("SET NOCOUNT ON ")

            ' Holds the error text for the CATCH block, which re-raises it so the caller still
            ' sees a failure.
            T1.AppendLine("DECLARE @ErrorMsg                nvarchar(500) ")

            T1.AppendLine("BEGIN TRY ")

            T1.AppendLine("    DECLARE @mTmpCurrTbl        nvarchar(50) ")
            T1.AppendLine("    DECLARE @strQuery             nvarchar(2000) ")
            T1.AppendLine("    DECLARE @mWorkingDate        DateTime ")
            T1.AppendLine("    DECLARE @dblCurrRate        money ")
            ' @mBalCond1 is reused by each section as a text fragment spliced into dynamic SQL.
            ' Every section sets it before use, so a value never carries over from one section to
            ' the next.
            T1.AppendLine("    DECLARE @mBalCond1            nvarchar(1000)        ; SET @mBalCond1 = '' ")
            T1.AppendLine("    DECLARE @mPrevBalCond        nvarchar(1000)        ; SET @mPrevBalCond = '' ")
            T1.AppendLine("    DECLARE @mTmpTblSub            nvarchar(50) ")
            T1.AppendLine("    DECLARE @mTmpTblSub1        nvarchar(50) ")
            T1.AppendLine("    DECLARE @mTmpTblSub2        nvarchar(50) ")
            ' @vPrevDate stays an empty string unless the run is back-dated; it is then set to the
            ' day before @Date.
            T1.AppendLine("    DECLARE @vPrevDate            nvarchar(10)        ; SET @vPrevDate = '' ")

            ' An empty currency code defaults to USD, so all conversions below then target USD.
            T1.AppendLine("    IF @CurrencyCode = '' ")
            T1.AppendLine("        BEGIN ")
            T1.AppendLine("            SET @CurrencyCode = 'USD' ")
            T1.AppendLine("        END ")
            T1.AppendLine("    --END IF ")

            ' Every IF @Date < @mWorkingDate below compares against this working date to choose
            ' between live balances and the balances history table.
            T1.AppendLine("    SELECT @mWorkingDate = WorkingDate FROM BankParameters ")

            ' The temp table name is kept in a variable because the dynamic queries splice it into
            ' their text; it must match the table created on the next line.
            T1.AppendLine("    SET @mTmpCurrTbl = '#tmpMGRCurrTbl' ")

            ' Temporary tables created in the procedure's own scope stay visible inside the nested
            ' sp_executesql and exec batches below. That is why every work table is created
            ' outside the dynamic SQL and only filled or read inside it.
            T1.AppendLine("    Create Table #tmpMGRCurrTbl (code varchar(5),notrate money) ")
            ' A null notrate becomes 1, so a currency without a rate converts at par in the
            ' formulas below.
            T1.AppendLine("    Insert into #tmpMGRCurrTbl select code,isnull(notrate,1) as notrate from currency ")

            ' For a back-dated report, current rates are replaced with currencyhistory rates whose
            ' applcableratedate equals @Date exactly. Currencies with no history row for that date
            ' keep their current rate.
            T1.AppendLine("    IF @Date < @mWorkingDate ")
            T1.AppendLine("        BEGIN ")
            T1.AppendLine("            update #tmpMGRCurrTbl set notrate=c.notrate from currencyhistory c, #tmpMGRCurrTbl a ")
            T1.AppendLine("            where c.code=a.code and c.applcableratedate=@Date ")
            T1.AppendLine("        END ")
            T1.AppendLine("    --END IF ")

            ' If the target currency has no row, the SELECT assigns nothing and @@ROWCOUNT is 0,
            ' so the next block falls back to a rate of 1.
            T1.AppendLine("    select @dblCurrRate = notrate from #tmpMGRCurrTbl where code='' + @CurrencyCode + ''  ")
            T1.AppendLine("    IF @@Rowcount = 0 ")
            T1.AppendLine("        BEGIN ")
            T1.AppendLine("            SET @dblCurrRate = 1 ")
            T1.AppendLine("        END ")
            T1.AppendLine("    --END IF ")

            ' A zero rate would make every conversion below divide by zero, since each one divides
            ' by @dblCurrRate, so zero is also forced to 1.
            T1.AppendLine("    IF @dblCurrRate = 0 ")
            T1.AppendLine("        BEGIN ")
            T1.AppendLine("            SET @dblCurrRate = 1 ")
            T1.AppendLine("        END ")
            T1.AppendLine("    --END IF ")
            'Changed multiplication earlier by division 210705.
            T1.AppendLine("    Create Table #mTmpTblOne (BranchCode int, BranchName varchar(100), currencyCode varchar(5),prevbal money, clearbalance money ) ")

            ' Fragment for a live-date report: the account's opening balance serves as the
            ' previous balance, and the current clear balance as the balance. It is later spliced
            ' in as the column list of the first insert.
            T1.AppendLine("    SET @mBalCond1 = 'ac.openingbalance prevbal,IsNull(a.clearbalance,0) clearbalance' ")
            ' Back-dated fragment for one account. prevbal is the last closingbalance before
            ' @Date; if there is none, the opening balance of the first history row after @Date;
            ' if none, the account's openingbalance. clearbalance is the closingbalance on @Date,
            ' then the same two fallbacks.
            T1.AppendLine("    IF @Date < @mWorkingDate ")
            T1.AppendLine("        BEGIN ")
            ' @Date is written into the text in style 101 (mm/dd/yyyy) and wrapped in doubled
            ' quotes, so it becomes a quoted literal inside the dynamic query.
            T1.AppendLine("            SET @mBalCond1 = 'prevbal=isnull((select top 1 b1.closingbalance from balances b1 where b1.trndate<''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=a.acno order by b1.trndate desc), ")
            T1.AppendLine("            isnull((select top 1 b1.openingbalance from balances b1 where b1.trndate>''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=a.acno order by b1.trndate),isnull(ac.openingbalance,0)))' ")
            T1.AppendLine("            SET @mBalCond1 = @mBalCond1 + ',clearbalance=isnull((select b1.closingbalance from balances b1 where b1.trndate=''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=a.acno), ")
            T1.AppendLine("            isnull((select top 1 b1.openingbalance from balances b1 where b1.trndate>''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=a.acno order by b1.trndate),isnull(ac.openingbalance,0)))' ")
            T1.AppendLine("        END ")
            T1.AppendLine("    --END IF ")

            ' Each dynamic query reads the table-name variables at the moment its string is built.
            ' Moving an assignment after the query that uses it would point that query at the
            ' wrong table.
            T1.AppendLine("    SET @mTmpTblSub = '#mTmpTblOne' ")
            ' Fills #mTmpTblOne with customer accounts of base types 2, 3 and 4 that have a
            ' positive current clear balance. It excludes types flagged ExcludeFromMgrDayEndRpt
            ' and types named as some type's npaactype. It also adds branch GL rows mapped in
            ' ManagerReportMapping with code 1.
            T1.AppendLine("    SET @strQuery = 'Insert Into  ' + @mTmpTblSub + ' ")
            T1.AppendLine("         select ac.branchCode, B.Name as BranchName, ac.currencyCode,' + @mBalCond1 + ' ")
            T1.AppendLine("         from accounts ac,accountMaster a,accounttype at, BranchMaster B")
            ' Accounts with status 9 are kept only when their closingdate is before @Date;
            ' accounts with any other status are kept.
            T1.AppendLine("         Where ac.acno=a.acno and ac.actype=at.code and ac.currencycode=at.currencycode and ac.branchcode = b.code and a.clearbalance > 0 And (ac.Status <> 9 or (ac.status = 9 and ac.closingdate < ''' + convert(varchar(10),@Date,101 ) + ''')) ")
            T1.AppendLine("         and ac.basetype in (2,3,4) and isnull(at.ExcludeFromMgrDayEndRpt,0)=0 and ac.actype not in (select npaactype from accounttype where npaactype <> 0 and npaactype is not null)")
            ' UNION rather than UNION ALL, so two rows identical in every column collapse into one
            ' before they are summed.
            T1.AppendLine("         Union ")
            ' replace swaps a.clearbalance for g.closingbalance in the balance fragment, so this
            ' half of the UNION reads the branch GL balance instead of the account master balance.
            T1.AppendLine("         select g.branchCode, B.Name as BranchName, ac.currencyCode,' + replace(@mBalCond1,'a.clearbalance','g.closingbalance') + ' ")
            T1.AppendLine("         from accounts ac,branchglpl g,accounttype at, BranchMaster B, ManagerReportMapping MRM ")
            T1.AppendLine("         Where ac.acno=g.acno and ac.actype=at.code and ac.currencycode=at.currencycode and ac.branchcode = b.code and g.closingbalance <> 0 And (ac.Status <> 9 or (ac.status = 9 and ac.closingdate < ''' + convert(varchar(10),@Date,101 ) + ''')) ")
            T1.AppendLine("         and at.basetype = 1 and at.code = 1 and MRM.AcNo = ac.acno and MRM.code = 1 ' ")
            T1.AppendLine("     ")
            ' No parameters are passed because this query references no procedure variables; their
            ' values are already pasted into the text.
            T1.AppendLine("    Execute SP_ExecuteSQL @strQuery ")

            ' This builds the first result set: total and previous deposits per branch and
            ' currency, each in the account currency and converted into @CurrencyCode.
            T1.AppendLine("    SET @strQuery = ' select ac.branchCode, B.Name as BranchName, ac.currencyCode, sum(ac.clearbalance) as totDeposit,  ")
            T1.AppendLine("        totDepositDoll = case ac.currencyCode when @CurrencyCode then Sum(ac.ClearBalance) ")
            ' Conversion used throughout is amount / (@dblCurrRate / notrate of the row's
            ' currency), which equals amount × notrate / @dblCurrRate. For example, 1000 at
            ' notrate 2 into a target rate of 4 gives 1000 / (4 / 2) = 500. The target rate is
            ' pasted in with cast(money as varchar), which writes two decimal places.
            T1.AppendLine("                else  Sum(ac.ClearBalance)/(' + cast(@dblCurrRate as varchar) + '/(select isnull(notrate,1) from ' + @mTmpCurrTbl + ' where code=ac.currencycode)) end' ")

            T1.AppendLine("    SET @strQuery = @strQuery + ',sum(ac.prevbal) as totPrevDep, ' ")
            T1.AppendLine("    SET @strQuery = @strQuery + ' totPrevDepositDoll = case ac.currencyCode when @CurrencyCode then Sum(ac.prevbal) ")
            T1.AppendLine("                else  Sum(ac.prevbal)/(' + cast(@dblCurrRate as varchar) + '/(select isnull(notrate,1) from ' + @mTmpCurrTbl + ' where code=ac.currencycode)) end ' ")
            T1.AppendLine("    SET @strQuery = @strQuery + ' from ' + @mTmpTblSub + ' ac,BranchMaster B ")
            ' In a back-dated run, the clearbalance stored in #mTmpTblOne comes from the history
            ' table and can be zero or negative, so this filter drops such rows from the totals.
            T1.AppendLine("        Where ac.branchcode = b.code and ac.CLearBalance > 0  ")
            T1.AppendLine("        group by ac.branchCode, B.Name, ac.currencyCode ")
            T1.AppendLine("        Union  ")
            T1.AppendLine("        select ac.branchcode, B.Name as BranchName, ac.currencyCode,  ")
            ' Second half of the union covers term deposits per branch and currency. The balance
            ' is deposit amount less part withdrawals, with nulls counted as 0, always taken from
            ' depositmaster's current values even for a back-dated @Date.
            T1.AppendLine("        totDeposit = sum(isnull(d.depositamount,0) - isnull(d.PartWithdrawal,0) ) ,  ")
            T1.AppendLine("        totDepositDoll = case ac.currencycode when  @CurrencyCode  then Sum(isnull(d.depositamount,0) - isnull(d.PartWithdrawal,0) )  ")
            T1.AppendLine("                Else Sum(isnull(d.depositamount,0) - isnull(d.PartWithdrawal,0))/(' + cast(@dblCurrRate as varchar) + '/(select isnull(notrate,1) from ' + @mTmpCurrTbl + ' where code=ac.currencycode)) End ' ")

            ' The previous balance for deposits is the account's openingbalance from accounts, not
            ' a history lookup.
            T1.AppendLine("    SET @strQuery = @strQuery + ',sum(ac.openingbalance) as totPrevDep,' ")
            T1.AppendLine("    SET @strQuery = @strQuery + ' totPrevDepositDoll = case ac.currencycode when  @CurrencyCode  then Sum(ac.openingbalance) ")
            T1.AppendLine("                Else Sum(ac.openingbalance)/(' + cast(@dblCurrRate as varchar) + '/(select isnull(notrate,1) from ' + @mTmpCurrTbl + ' where code=ac.currencycode)) End ' ")

            T1.AppendLine("    SET @strQuery = @strQuery + ' from depositmaster d, accounts ac, BranchMaster B ")
            T1.AppendLine("        Where d.Acno = ac.Acno And (d.Status <> 9 or (d.status = 9 and d.closingdate < ''' + convert(varchar(10),@Date,101 ) + ''')) and ac.branchcode = b.code ")
            T1.AppendLine("        group by ac.branchCode, B.Name, ac.currencyCode ")
            T1.AppendLine("        order by ac.branchCode, B.Name, ac.currencyCode' ")
            ' @CurrencyCode is passed as a parameter because the CASE expressions name it inside
            ' the dynamic text, and the nested batch cannot otherwise see the procedure's
            ' variables.
            T1.AppendLine("    Execute SP_ExecuteSQL @strQuery, N'@CurrencyCode nvarchar(5)', @CurrencyCode    --rsChild2 ")
            T1.AppendLine("     ")

            T1.AppendLine("    --Part 3 Union 4 ")
            T1.AppendLine("    SET @strQuery = 'select ac.currencycode,glpl.acno, ac.name as alphacode, glpl.clearbalance, flag = ''ACType'', ")
            T1.AppendLine("            clearBalanceDollar = case ac.currencycode when  @CurrencyCode then glpl.clearbalance ")
            'Changed Multiplication to Division 210705
            T1.AppendLine("                   Else  (glpl.clearbalance / (' + cast(@dblCurrRate as varchar) + '/(select isnull(notrate,1) from ' + @mTmpCurrTbl + ' where code=ac.currencycode))) End from ")
            T1.AppendLine("            accounttype at, glpl, accounts ac where ac.acno =glpl.acno ")
            T1.AppendLine("            and at.basetype = 1 and at.code = 1 ")
            T1.AppendLine("            and at.glaccountnumber = glpl.acno ")
            T1.AppendLine("            Union ")
            T1.AppendLine("            select ac.currencycode,glpl.acno, ac.name as alphaCode, glpl.clearbalance, flag = ''OtherBranch'', ")
            T1.AppendLine("            clearBalanceDollar = case ac.currencycode when  @CurrencyCode  then glpl.clearbalance ")
            'Changed Multiplication to Division 210705                   
            T1.AppendLine("                   Else  (glpl.clearbalance / (' + cast(@dblCurrRate as varchar) + '/(select isnull(notrate,1) from ' + @mTmpCurrTbl + ' where code=ac.currencycode))) End from ")
            T1.AppendLine("            accounts ac, glpl , ManagerReportMapping MRM where ")
            T1.AppendLine("            ac.acno = glpl.acno  and MRM.AcNo = ac.acno and MRM.code in (3,4) ")
            T1.AppendLine("            order by glpl.acno, ac.currencycode' ")

            T1.AppendLine("    --New Query 171105 BackDated ")

            ' Live balances for the next two work tables come from the GL tables. A back-dated run
            ' instead looks up the balance per branch in the history table, with the same
            ' closing-then-opening fallback as above.
            T1.AppendLine("    SET @mBalCond1 = 'IsNull(b.closingbalance,0)' ")
            T1.AppendLine("    IF @Date < @mWorkingDate ")
            T1.AppendLine("        BEGIN ")
            T1.AppendLine("            SET @mBalCond1 = 'isnull((select b1.closingbalance from balances b1 where b1.branchcode=bm.code and b1.trndate=''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno), ")
            T1.AppendLine("            isnull((select top 1 b1.openingbalance from balances b1 where b1.branchcode=bm.code and b1.trndate>''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno order by b1.trndate),isnull(ac.openingbalance,0)))' ")
            T1.AppendLine("        END ")
            T1.AppendLine("    --END IF ")

            T1.AppendLine("    SET @mTmpTblSub = '#mTmpTbl34' ")
            ' #mTmpTbl34 and #mTmpTbl34B share one column layout so their rows can be combined by
            ' the UNION that produces the second result set.
            T1.AppendLine("    Create Table #mTmpTbl34 (currencycode varchar(5), acno Numeric(15),alphacode varchar(50), clearbalance money, flag varchar(20),    BrCode int, BrName varchar(100), BankInd tinyint )    ")
            ' Inserts branch-level GL balances of the account type with basetype 1 and code 1,
            ' joined on that type's glaccountnumber and tagged with flag ACType and BankInd 0.
            T1.AppendLine("    SET @strQuery = 'Insert into ' + @mTmpTblSub + ' select ac.currencycode,b.acno, ac.name as alphacode,' + @mBalCond1 + '  as clearbalance, flag = ''ACType'', ")
            T1.AppendLine("            B.BranchCode as BrCode,BM.Name as BrName,0 as BankInd from ")
            T1.AppendLine("            accounttype at, accounts ac , BranchGLPL b,BranchMaster BM where ac.acno = b.acno ")
            T1.AppendLine("            and at.currencycode=ac.currencycode and at.code=ac.actype and b.branchcode=BM.Code and at.basetype = 1 and at.code = 1 ")
            T1.AppendLine("            and at.glaccountnumber = b.acno ' ")
            T1.AppendLine("    Execute SP_ExecuteSQL @strQuery ")

            'BrCode,BrName 161205 added

            T1.AppendLine("    SET @mBalCond1 = 'IsNull(b.clearbalance,0)' ")
            T1.AppendLine("    IF @Date < @mWorkingDate ")
            T1.AppendLine("        BEGIN ")
            T1.AppendLine("            SET @mBalCond1 = 'isnull((select b1.closingbalance from balances b1 where b1.branchcode=br.code and b1.trndate=''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno), ")
            T1.AppendLine("            isnull((select top 1 b1.openingbalance from balances b1 where b1.branchcode=br.code and b1.trndate>''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno order by b1.trndate),isnull(ac.openingbalance,0)))' ")
            T1.AppendLine("        END ")
            T1.AppendLine("    --END IF ")

            ' #mTmpTbl34B holds the OtherBranch rows that are later unioned with #mTmpTbl34.
            T1.AppendLine("    SET @mTmpTblSub1 = '#mTmpTbl34B' ")
            T1.AppendLine("    Create Table #mTmpTbl34B (currencycode varchar(5), acno Numeric(15),alphacode varchar(50), clearbalance money, flag varchar(20), BrCode int, BrName varchar(100), BankInd tinyint ) ")
            ' Inserts GL accounts mapped in ManagerReportMapping with code 3 or 4 whose own branch
            ' matches the GL branch, tagged OtherBranch and carrying the mapping's BankInd.
            T1.AppendLine("    SET @strQuery = 'Insert Into ' + @mTmpTblSub1 + ' select ac.currencycode,b.acno, ac.name as alphaCode,' + @mBalCond1 + ' as clearbalance, flag = ''OtherBranch'', ")
            T1.AppendLine("    Br.Code as BrCode,Br.Name as BrName,MRM.BankInd from ")
            T1.AppendLine("    accounts ac, glpl b,BranchMaster Br, ManagerReportMapping MRM where ")
            T1.AppendLine("    ac.branchcode=Br.Code and b.BranchCode=Br.Code and ac.acno = b.acno  and MRM.AcNo = ac.acno and MRM.code in (3,4) ' ")
            ' exec runs the string without parameters, which works because the text refers to no
            ' procedure variables.
            T1.AppendLine("    exec(@strQuery) ")

            'BrCode,BrName 161205 added

            T1.AppendLine("    SET @strQuery = ' select ac.currencycode,ac.acno, ac.alphacode,ac.clearbalance, ac.flag,  ")
            T1.AppendLine("            clearBalanceDollar = case ac.currencycode when  @CurrencyCode  then ac.CLearBalance ")
            'Changed Multiplication to Division 210705                   
            T1.AppendLine("            Else  (ac.clearbalance / (' + cast(@dblCurrRate as varchar) + '/(select isnull(notrate,1) from ' + @mTmpCurrTbl + ' where code=ac.currencycode))) End,ac.BrCode,ac.BrName,ac.BankInd from ")
            ' Rows whose balance is exactly zero are left out of the result, from both work
            ' tables.
            T1.AppendLine("            ' + @mTmpTblSub + ' ac where ac.clearbalance<>0' ")

            'BrCode,BrName 161205 added

            T1.AppendLine("    SET @strQuery = @strQuery + ' UNION ' ")
            T1.AppendLine("    SET @strQuery = @strQuery + ' select ac.currencycode,ac.acno, ac.alphacode,ac.clearbalance, ac.flag, ")
            T1.AppendLine("            clearBalanceDollar = case ac.currencycode when  @CurrencyCode  then ac.CLearBalance ")
            'Changed Multiplication to Dvision 210705
            T1.AppendLine("            Else  (ac.clearbalance / (' + cast(@dblCurrRate as varchar) + '/(select isnull(notrate,1) from ' + @mTmpCurrTbl + ' where code=ac.currencycode))) End,ac.BrCode,ac.BrName,ac.BankInd from ")
            T1.AppendLine("            ' + @mTmpTblSub1 + ' ac where ac.clearbalance<>0' ")
            'BrCode,BrName 161205 added
            T1.AppendLine("    SET @strQuery = @strQuery + ' order by ac.acno, ac.currencycode ' ")
            ' Second result set: both work tables combined and sorted by account number, then
            ' currency.
            T1.AppendLine("    Execute SP_ExecuteSQL @strQuery, N'@CurrencyCode nvarchar(5)', @CurrencyCode --rsChild34 ")

            T1.AppendLine("    --Part 5 ")
            ' Third result set, in static SQL: per customer group and currency, the sum of clear
            ' balances for base types 2 to 5. The UNION ALL half adds deposit amounts for base
            ' type 6, flagged Deposit. Only Authorised 0 rows of Accounts, and of Customer in the
            ' first half, are counted.
            T1.AppendLine("    select C.GroupNo, CM.Description ,A.CurrencyCode,  sum(AM.ClearBalance) as Balance, flag = '' ")
            T1.AppendLine("        from Customer C, CustomerGroupMaster CM, Accounts A, AccountMaster AM ")
            T1.AppendLine("        Where c.GroupNo = CM.Code And c.Code = a.CustomerNumber ")
            ' In static SQL the empty strings simply concatenate, so this compares closingdate
            ' with @Date converted to mm/dd/yyyy text.
            T1.AppendLine("        and AM.AcNo = A.AcNo And (a.Status <> 9 or (a.status = 9 and a.closingdate < '' + convert(varchar(10),@Date,101 ) + '')) And A.Authorised=0 And C.Status<>9 And C.Authorised=0 ")
            T1.AppendLine("        and A.BaseType in (2,3,4,5) ")
            T1.AppendLine("        group by c.groupno, CM.Description , A.CurrencyCode ")

            ' UNION ALL keeps every row from both halves, with no duplicate removal.
            T1.AppendLine("        Union All ")

            T1.AppendLine("        select C.GroupNo, CM.Description ,A.CurrencyCode,  sum(DM.DepositAmount) as Balance, flag = 'Deposit' ")
            T1.AppendLine("        from Customer C, CustomerGroupMaster CM, Accounts A, Depositmaster DM ")
            T1.AppendLine("        Where c.GroupNo = CM.Code And c.Code = a.CustomerNumber ")
            ' Deposit rows exclude depositmaster status 9 outright, while the account's own status
            ' follows the closingdate rule.
            T1.AppendLine("        and DM.AcNo = A.AcNo And (a.Status <> 9 or (a.status = 9 and a.closingdate < '' + convert(varchar(10),@Date,101 ) + '')) And A.Authorised=0 And DM.Status<>9 ")
            T1.AppendLine("        and A.BaseType in (6) ")
            T1.AppendLine("        group by c.groupno, CM.Description , A.CurrencyCode ")

            T1.AppendLine("        order by c.groupno, a.currencycode ")

            T1.AppendLine("    --Execute SP_ExecuteSQL @strQuery --rsChild5 ")
            T1.AppendLine("     ")

            T1.AppendLine("    --Part 6 ")

            ' Fourth result set: per customer group and currency, the sum of CurrencyAmount for
            ' transactions dated exactly @Date with crdr 1, 2 or 3, status 0 and Authorised 1. It
            ' reads DailyTransactions only, with no history lookup.
            T1.AppendLine("    select C.GroupNo, CM.Description ,A.CurrencyCode,  sum(d.CurrencyAmount) as Balance ")
            T1.AppendLine("        from Customer C, CustomerGroupMaster CM, Accounts A, AccountMaster AM, DailyTransactions D ")
            T1.AppendLine("        Where c.GroupNo = CM.Code and d.crdr in (1,2,3 ) And c.Code = a.CustomerNumber ")
            T1.AppendLine("        and AM.AcNo = A.AcNo And d.Status = 0 and d.Authorised = 1 and ")
            T1.AppendLine("        (a.Status <> 9 or (a.status = 9 and a.closingdate < '' + convert(varchar(10),@Date,101 ) + '')) And A.Authorised=0 ")
            T1.AppendLine("        and D.AcNo = A.AcNo and D.TrnDate = @Date ")
            T1.AppendLine("        group by c.groupno, CM.Description , A.CurrencyCode ")
            T1.AppendLine("    --Execute SP_ExecuteSQL @strQuery --rsChild6 ")
            T1.AppendLine("     ")

            T1.AppendLine("    --Part 7A Union 7 ")

            ' @mTmpTblSub names #mTmpTbl7A here, and the fifth result set reads through this
            ' variable.
            T1.AppendLine("    SET @mTmpTblSub = '#mTmpTbl7A'     ")
            T1.AppendLine("    SET @mBalCond1 = 'IsNull(b.closingbalance,0)' ")
            T1.AppendLine("    Create Table #mTmpTbl7A (BranchCode int, currencycode varchar(5), BranchName varchar(100),AcName varchar(50), acno Numeric(15), alphacode varchar(50), closingbalance money, Part varchar(10) ) ")
            T1.AppendLine("    IF @Date < @mWorkingDate ")
            T1.AppendLine("        BEGIN ")
            T1.AppendLine("            SET @mBalCond1 = 'isnull((select b1.closingbalance from balances b1 where b1.branchcode=br.code and b1.trndate=''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno), ")
            T1.AppendLine("            isnull((select top 1 b1.openingbalance from balances b1 where b1.branchcode=br.code and b1.trndate>''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno order by b1.trndate),isnull(ac.openingbalance,0)))' ")
            T1.AppendLine("        END ")
            T1.AppendLine("    --END IF ")

            'int,varchar(5),varchar(100),varchar(50),Numeric(15),varchar(50),money,varchar(10)
            T1.AppendLine("    SET @strQuery = 'Insert into ' + @mTmpTblSub + ' select Br.Code as BranchCode,ac.currencycode,br.name as BranchName,ac.name as AcName, ac.acno, at.AccountName as alphacode, ")
            ' Inserts branch GL balances of the account type with basetype 1 and code 2, labelled
            ' Part 7A.
            T1.AppendLine("         ' + @mBalCond1 + ' as closingbalance   , Part= ''7A'' from accounttype at, Branchglpl b, accounts ac, branchmaster br where ac.acno =b.acno ")
            T1.AppendLine("         and br.code = b.branchcode ")
            T1.AppendLine("         and at.basetype = 1 and at.code = 2 ")
            T1.AppendLine("         and at.glaccountnumber = b.acno' ")


            T1.AppendLine("    -- and at.currencycode='USD'  ")

            T1.AppendLine("    exec(@strQuery) ")
            'BranchCode,BranchName,AcName 161205 added
            T1.AppendLine("    SET @mTmpTblSub1 = '#mTmpTbl7B' ")
            'int,varchar(5),varchar(100),varchar(50),Numeric(15),varchar(50),money,varchar(10)
            T1.AppendLine("    Create Table #mTmpTbl7B (BranchCode int, currencycode varchar(5), BranchName varchar(100),[Name] varchar(50), acno Numeric(15), alphacode varchar(50), closingbalance money, Part varchar(10) ) ")


            T1.AppendLine("    SET @strQuery = 'Insert Into ' + @mTmpTblSub1 + ' select br.code as BranchCode, ac.currencycode, br.name as BranchName, ac.Name, ac.acno, at.AccountName as alphacode, ")
            'int,varchar(5),varchar(100),varchar(50),Numeric(15),varchar(50),money,varchar(10)
            T1.AppendLine("    ' + @mBalCond1 + ' as closingbalance, part = ''7B'' from accounts ac,managerreportmapping mr,accounttype at,branchglpl b, ")
            T1.AppendLine("     branchmaster br where ac.acno=mr.acno and ac.actype=at.code and mr.branchcode <> 9999 ")
            T1.AppendLine("    and ac.currencycode=at.currencycode and b.acno=ac.acno and mr.branchcode = b.branchcode ")
            T1.AppendLine("    and br.code=b.branchcode and mr.code = ''7'' and at.currencycode=''USD'' ' ")
            T1.AppendLine("    exec(@strQuery) ")
            'BranchCode,BranchName,AcName 161205 added
            T1.AppendLine("    SET @mTmpTblSub2 = '#mTmpTbl7C' ")
            T1.AppendLine("    SET @mBalCond1 = 'IsNull(b.clearbalance,0)' ")
            T1.AppendLine("    IF @Date < @mWorkingDate ")
            T1.AppendLine("        BEGIN ")
            T1.AppendLine("            SET @mBalCond1 = 'isnull((select b1.closingbalance from balances b1 where b1.branchcode=br.code and b1.trndate=''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno), ")
            T1.AppendLine("            isnull((select top 1 b1.openingbalance from balances b1 where b1.branchcode=br.code and b1.trndate>''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno order by b1.trndate),isnull(ac.openingbalance,0)))' ")
            T1.AppendLine("        END ")
            T1.AppendLine("    --END IF ")
            'int,varchar(5),varchar(100),varchar(50),Numeric(15),varchar(50),money,varchar(10)
            T1.AppendLine("    Create Table #mTmpTbl7C (BranchCode int, currencycode varchar(5), BranchName varchar(100),[Name] varchar(50), acno Numeric(15), alphacode varchar(50), closingbalance money, Part varchar(10) ) ")
            'Int,varchar(5),varchar(100),varchar(50),Numeric(15),varchar(50),money,varchar(10)
            T1.AppendLine("    SET @strQuery = 'Insert Into ' + @mTmpTblSub2 + ' select br.code as BranchCode, ac.currencycode, br.name as BranchName, ac.Name, ac.acno, '' '' as alphacode, ' + @mBalCond1 + ' as closingbalance, part = ''7B'' ")
            T1.AppendLine("         from accounts ac,managerreportmapping mr,glpl b, branchmaster br ")
            T1.AppendLine("         Where ac.Acno = mr.Acno And br.Code = ac.BranchCode ")
            T1.AppendLine("         and b.acno=ac.acno and mr.branchcode = 9999 ")
            T1.AppendLine("         and mr.code = ''7'' and ac.currencycode=''USD'' ' ")
            T1.AppendLine("    exec(@strQuery) ")
            'BranchCode,BranchName,AcName 161205 added

            T1.AppendLine("    SET @strQuery = 'select a1.*,equitoUSD=isnull((isnull(a1.closingbalance,0)*cm.notrate)/' + cast(@dblCurrRate as varchar) + ',0)  from ' + @mTmpTblSub + ' a1,' + @mTmpCurrTbl + ' cm' ")
            ' The inner join to the rate table drops any row whose currency has no entry there.
            ' equitoUSD is closingbalance × notrate / @dblCurrRate, so it is expressed in
            ' @CurrencyCode; for example, 300 at notrate 3 with a target rate of 1.5 gives 600.
            T1.AppendLine("    SET @strQuery = @strQuery + ' where a1.currencycode=cm.code order by acno,currencycode,branchcode' ")
            ' Fifth result set, read from @mTmpTblSub, which at this point still names #mTmpTbl7A.
            T1.AppendLine("    exec(@strQuery) --rsChild7 ")


            T1.AppendLine("    --Part 8 ")
            ' Parts 8, 9 and 10 repeat one pattern for ManagerReportMapping codes 8, 9 and 10.
            ' Each returns GL balances unconverted, or, in a back-dated run, the history balance
            ' looked up with branchcode 9999.
            T1.AppendLine("    SET @mBalCond1 = 'IsNull(glpl.clearbalance,0)' ")
            T1.AppendLine("    IF @Date < @mWorkingDate ")
            T1.AppendLine("        BEGIN ")
            T1.AppendLine("            SET @mBalCond1 = 'isnull((select b1.closingbalance from balances b1 where b1.branchcode=9999 and b1.trndate=''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno), ")
            T1.AppendLine("            isnull((select top 1 b1.openingbalance from balances b1 where b1.branchcode=9999 and b1.trndate>''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno order by b1.trndate),isnull(ac.openingbalance,0)))' ")
            T1.AppendLine("        END ")
            T1.AppendLine("    --END IF ")
            T1.AppendLine("    SET @strQuery = ' select glpl.acno, ac.name , ac.currencycode,' + @mBalCond1 + ' as clearbalance from ")
            T1.AppendLine("        accounts ac, glpl , ManagerReportMapping MRM where ")
            T1.AppendLine("        ac.acno = glpl.acno  and MRM.AcNo = ac.acno and MRM.code in (8) ")
            T1.AppendLine("        order by glpl.acno, ac.currencycode ' ")
            ' Sixth result set. No @CurrencyCode parameter is needed because its amounts are not
            ' converted.
            T1.AppendLine("    Execute SP_ExecuteSQL @strQuery --rsChild8 ")
            T1.AppendLine("     ")


            T1.AppendLine("    --''Part9 B ")
            T1.AppendLine("    SET @mBalCond1 = 'IsNull(glpl.clearbalance,0)' ")
            T1.AppendLine("    IF @Date < @mWorkingDate ")
            T1.AppendLine("        BEGIN ")
            T1.AppendLine("            SET @mBalCond1 = 'isnull((select b1.closingbalance from balances b1 where b1.branchcode=9999 and b1.trndate=''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno), ")
            T1.AppendLine("            isnull((select top 1 b1.openingbalance from balances b1 where b1.branchcode=9999 and b1.trndate>''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno order by b1.trndate),isnull(ac.openingbalance,0)))' ")
            T1.AppendLine("        END ")
            T1.AppendLine("    --END IF ")
            T1.AppendLine("    SET @strQuery = ' select glpl.acno, ac.name , ac.currencycode,' + @mBalCond1 + ' as clearbalance  from  ")
            T1.AppendLine("        accounts ac, glpl , ManagerReportMapping MRM where ")
            T1.AppendLine("        ac.acno = glpl.acno  and MRM.AcNo = ac.acno and MRM.code in (9) ")
            T1.AppendLine("        order by glpl.acno, ac.currencycode ' ")
            ' Seventh result set, same shape as the sixth, for mapping code 9.
            T1.AppendLine("    Execute SP_ExecuteSQL @strQuery --rsChild9 ")
            T1.AppendLine("    --Part 10 B ")
            T1.AppendLine("    SET @mBalCond1 = 'IsNull(glpl.clearbalance,0)' ")
            T1.AppendLine("    IF @Date < @mWorkingDate ")
            T1.AppendLine("        BEGIN ")
            T1.AppendLine("            SET @mBalCond1 = 'isnull((select b1.closingbalance from balances b1 where b1.branchcode=9999 and b1.trndate=''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno), ")
            T1.AppendLine("            isnull((select top 1 b1.openingbalance from balances b1 where b1.branchcode=9999 and b1.trndate>''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno order by b1.trndate),isnull(ac.openingbalance,0)))' ")
            T1.AppendLine("        END ")
            T1.AppendLine("    --END IF ")

            T1.AppendLine("    SET @strQuery = ' select glpl.acno, ac.name , ac.currencycode,' + @mBalCond1 + ' as clearbalance from ")
            T1.AppendLine("        accounts ac, glpl , ManagerReportMapping MRM where ")
            T1.AppendLine("        ac.acno = glpl.acno  and MRM.AcNo = ac.acno and MRM.code in (10) ")
            T1.AppendLine("        order by glpl.acno, ac.currencycode ' ")
            ' Eighth result set, same shape, for mapping code 10.
            T1.AppendLine("    Execute SP_ExecuteSQL @strQuery --rsChild10 ")
            T1.AppendLine("     ")

            T1.AppendLine("    --Total of Advances ")
            ' The total of advances sums the balances of USD accounts with base types 2 to 5 whose
            ' current clear balance is negative. In a back-dated run the summed value comes from
            ' the history table, but the a.clearbalance < 0 filter still reads the current
            ' balance.
            T1.AppendLine("    SET @mBalCond1 = 'IsNull(a.clearbalance,0)' ")
            T1.AppendLine("    IF @Date < @mWorkingDate ")
            T1.AppendLine("        BEGIN ")
            T1.AppendLine("            SET @mBalCond1 = 'isnull((select b1.closingbalance from balances b1 where b1.trndate=''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno), ")
            T1.AppendLine("            isnull((select top 1 b1.openingbalance from balances b1 where b1.trndate>''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno order by b1.trndate),isnull(ac.openingbalance,0)))' ")
            T1.AppendLine("        END ")
            T1.AppendLine("    --END IF ")
            T1.AppendLine("    SET @mTmpTblSub = '#mTmpTblPty' ")
            ' A single-column work table is used so the dynamic insert can hand its rows back to
            ' the static SUM on the output parameter.
            T1.AppendLine("    Create Table #mTmpTblPty (clearbalance money)     ")
            T1.AppendLine("    DECLARE @mSql nvarchar(2000) ")
            T1.AppendLine("    SET @mSql = 'Insert into ' + @mTmpTblSub + '  select ' + @mBalCond1 + ' as clearbalance ")
            T1.AppendLine("           from accountmaster a, accounts ac, accounttype at ")
            T1.AppendLine("           where at.code =ac.acType and at.currencycode =  ac.currencycode and ac.basetype in (2,3,4,5) and ac.acno = a.acno and ac.currencycode = ''USD'' ")
            T1.AppendLine("           and (ac.Status <> 9 or (ac.status = 9 and ac.closingdate < ''' + convert(varchar(10),@Date,101 ) + ''')) and a.clearbalance < 0 ' ")
            T1.AppendLine("    Execute SP_ExecuteSQL @mSql ")
            ' IsNull makes the output 0 when no account qualifies. The total is not converted,
            ' since only USD accounts are summed.
            T1.AppendLine("    select @curRtnTotAdv = IsNull(sum(clearbalance),0) from #mTmpTblPty ")
            ' The balance fragments for the last result set include the conversion, written as
            ' balance × notrate / @dblCurrRate. A missing notrate becomes 0, so such balances
            ' convert to 0.
            T1.AppendLine("    SET @mBalCond1 = 'isnull((a.clearbalance * isnull(cm.notrate,0))/' + cast(@dblCurrRate as varchar) + ',0)' ")
            T1.AppendLine("    SET @mPrevBalCond = 'isnull((ac.openingbalance * isnull(cm.notrate,0))/' + cast(@dblCurrRate as varchar) + ',0)' ")
            T1.AppendLine("    IF @Date < @mWorkingDate ")
            T1.AppendLine("        BEGIN ")
            ' Style 101 text of the day before @Date, used for the previous balance and for
            ' lasttrndate.
            T1.AppendLine("            SET @vPrevDate = convert(varchar(10),DateAdd(day, -1, @Date),101) ")
            T1.AppendLine("            SET @mBalCond1 = 'isnull((select (isnull(b1.closingbalance,0)*isnull(cm.notrate,0))/' + cast(@dblCurrRate as varchar) + ' from balances b1 where b1.trndate=''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno), ")
            T1.AppendLine("            isnull((select top 1 (isnull(b1.openingbalance,0)*isnull(cm.notrate,0))/' + cast(@dblCurrRate as varchar) + ' from balances b1 where b1.trndate>''' + convert(varchar(10),@Date,101 ) + ''' and b1.acno=ac.acno order by b1.trndate),((isnull(ac.openingbalance,0)*isnull(cm.notrate,0))/' + cast(@dblCurrRate as varchar) + ')))' ")
            ' In a back-dated run, the previous balance is the closingbalance on the day before
            ' @Date. If there is none, it is the opening balance of the first history row after
            ' that day, else the account's openingbalance, each converted.
            T1.AppendLine("            SET @mPrevBalCond = 'isnull((select (isnull(b1.closingbalance,0)*isnull(cm.notrate,0))/' + cast(@dblCurrRate as varchar) + ' from balances b1 where b1.trndate=''' + @vPrevDate + ''' and b1.acno=ac.acno), ")
            T1.AppendLine("            isnull((select top 1 (isnull(b1.openingbalance,0)*isnull(cm.notrate,0))/' + cast(@dblCurrRate as varchar) + ' from balances b1 where b1.trndate>''' + @vPrevDate + ''' and b1.acno=ac.acno order by b1.trndate),((isnull(ac.openingbalance,0)*isnull(cm.notrate,0))/' + cast(@dblCurrRate as varchar) + ')))' ")
            T1.AppendLine("        END ")
            T1.AppendLine("    --END IF ")
            T1.AppendLine("    SET @mSql = ' select alphacode=case when ac.basetype in (2,3) then ''Other Accounts'' else ''Advances'' end, ac.currencycode, ac.acno, ac.name,' + @mBalCond1 + ' as clearbalance , ")
            ' lmtamt is the converted sum of the account's limitaccount amounts whose status is
            ' not 9. intrate is rate1 from the intratemaster row of ratetype 2 with the highest
            ' auto value, or 0 when there is none.
            T1.AppendLine("           lmtamt=isnull((select (isnull(sum(amount),0) * isnull(cm.notrate,0))/' + cast(@dblCurrRate as varchar) + ' from limitaccount l where l.acno=a.acno and isnull(l.status,0)<>9),0), ")
            ' When the branch's workingdate equals @Date, lasttrndate and WorkingDate come from
            ' branchmaster. Otherwise lasttrndate is the day before @Date (empty text outside a
            ' back-dated run) and WorkingDate is @Date.
            T1.AppendLine("           intrate=isnull((select top 1 rate1 from intratemaster ir where ir.acno=a.acno and ir.ratetype=2 order by ir.auto desc),0),' + @mPrevBalCond + ' as prevbalance,at.AccountName as orgacalpha,lasttrndate=case when br.workingdate=''' + convert(varchar(10),@Date,101 ) + ''' then br.lasttrndate else ''' + @vPrevDate + ''' end,WorkingDate=case when br.workingdate=''' + convert(varchar(10),@Date,101 ) + ''' then br.workingdate else ''' + convert(varchar(10),@Date,101 ) + ''' end,ac.basetype, a.toddate ")
            T1.AppendLine("           from accountmaster a, accounts ac, accounttype at , branchmaster br, ' + @mTmpCurrTbl + ' cm ")
            T1.AppendLine("           where at.code = ac.acType and ac.currencycode=cm.code and at.currencycode = ac.currencycode and ac.basetype in (2,3,4,5) and ac.acno = a.acno ")
            ' Only accounts with a negative current clear balance are listed, excluding one
            ' account type, ordered by account number.
            T1.AppendLine("           and a.branchcode=br.code and ac.branchcode=br.code and (ac.Status <> 9 or (ac.status = 9 and ac.closingdate < ''' + convert(varchar(10),@Date,101 ) + ''')) and a.clearbalance < 0 and ac.actype<>614  order by a.acno' ")
            ' Ninth and last result set. It runs after @curRtnTotAdv is set, and a client using a
            ' data reader sees the output value only once the reader is closed.
            T1.AppendLine("    Execute SP_ExecuteSQL @mSql --rsChild1 ")
            T1.AppendLine("     ")

            ' NOCOUNT is switched back off on both the normal path and the error path.
            T1.AppendLine("    SET NOCOUNT OFF ")

            T1.AppendLine("END TRY ")
            T1.AppendLine("BEGIN CATCH ")
            T1.AppendLine("    SELECT @ErrorMsg = ERROR_MESSAGE() ")
            T1.AppendLine("    SET NOCOUNT OFF ")
            ' Severity 16 makes the re-raised message an error the client receives, carrying the
            ' original message text instead of ending silently.
            T1.AppendLine("    RAISERROR (@ErrorMsg,16,1) ")
            T1.AppendLine("END CATCH ")

            ' Runs the entire CREATE PROCEDURE text as one batch. CREATE PROCEDURE must be the
            ' only statement in its batch, which is why the drop happens in a separate call
            ' beforehand.
            ExecuteQuery(T1.ToString, True, 180)

            T1 = Nothing

            ' True only means the procedure was created; its queries do not run until it is
            ' executed with a date and currency.
            Return True

        Catch ex As Exception
            ' Every exception, including a failure of the create itself, is rethrown through
            ' LANVOVEXError with this method and class name; none is swallowed.
            Throw LANVOVEXError(ex, "CreateManagementDayEndStoredProc", "DataCommon", True)
        End Try

    End Function


End Class
