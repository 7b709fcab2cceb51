' Reads and refreshes general-ledger figures for inter-branch head-office postings, rent received
' and unrealized foreign-exchange positions. Each method builds SQL text, choosing Oracle syntax
' or the other engine's syntax where they differ, and hands it to the inherited OpenDataTable,
' ExecuteQuery and ExecuteScalar helpers. The balance queries total authorised, status-0 rows of
' dailytransactions. They count crdr below 4 as credit and above 3 as debit, and add the result to
' branchglpl opening balances. GetUnrealizedForexBalance is the only method that writes: it
' recomputes closing balances, rolls them into glpl and replaces the working date's
' forexunrealizeddetails rows, each step reading what the one before wrote. Each public method
' wraps any failure with LANVOVEXError and rethrows it.
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient

Partial Public Class dFriTrans
    Inherits DataCommon

    ''' <summary>
    ''' Totals authorised rent amounts per branch, account type and currency. It counts rows with
    ''' vouchertype 32, status null or 0 and a positive type, whose account type has basetype 5 and
    ''' a positive bankingmethod. The transaction is tied to its account type both through accounts
    ''' and directly through d.actype, so a row counts only when both agree.
    ''' </summary>
    Public Function GetRentReceived() As DataTable
        Try
            Dim sSQL As String
            ' Oracle compares currency codes through UPPER, so case differences still match, and
            ' uses nvl. The other branch uses isnull and compares the codes exactly as stored.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSQL = "select d.branchcode,ac.code,ac.currencycode,nvl(sum(amount),0) as Amount from  " & _
                    "dailytransactions d ,accounttype ac,accounts a  " & _
                    "where a.acno =d.acno and a.actype=ac.code and  " & _
                    "d.actype=ac.code and a.actype=ac.code and  " & _
                    "UPPER(a.currencycode) = UPPER(ac.currencycode) and   " & _
                    " d.vouchertype=32 and d.authorised=1 and nvl(d.status,0)=0 and  " & _
                    "nvl(d.type,0) > 0  and ac.basetype =5 and nvl(ac.bankingmethod,0) > 0  " & _
                    "group by ac.code,ac.currencycode,d.branchcode"


            Else
                sSQL = "select d.branchcode,ac.code,ac.currencycode,isnull(sum(amount),0) as Amount from    " & _
                "dailytransactions d ,accounttype ac,accounts a   " & _
                     "where  a.acno =d.acno and a.actype=ac.code and    " & _
                     "d.actype=ac.code and a.actype=ac.code and     " & _
                     "a.currencycode =ac.currencycode and    " & _
                     "d.vouchertype=32 and d.authorised=1 and isnull(d.status,0)=0 and    " & _
                     "isnull(d.type,0) > 0  and ac.basetype =5 and isnull(ac.bankingmethod,0) > 0   " & _
                     "group by ac.code,ac.currencycode,d.branchcode"
            End If

            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            ' Any failure, including a SQL error, is wrapped with the method and module names and
            ' rethrown, so the caller gets an exception instead of a table.
            Throw LANVOVEXError(ex, "GetRentReceived", gModuleName, True)

        End Try
    End Function

    ''' <summary>
    ''' For each head-office account that has an inter-branch counterpart with status other than 9
    ''' and actype 1, returns the opening balance, credits, debits and Balance. For example, opening
    ''' 5000, credits 1200 and debits 700 give 5500. Both credit and debit subqueries are
    ''' inner-joined, so a branch/account pair appears only when it has at least one qualifying
    ''' credit and one qualifying debit. Totals are also grouped by currency code.
    ''' </summary>
    Public Function GetDataForInterBranchHOTrans() As DataTable
        Try
            ' GetIsNullForSQL is spliced in front of each (value,0) pair as the null-default
            ' function, so this single string serves both engine types.
            Dim sSQL As String = "select g.BranchCode,g.Acno,g.Openingbalance,a.credit,b.debit," & _
                "(g.Openingbalance + a.credit  - b.debit) as Balance, " & _
                " h.HOAcForInterBranch from branchglpl g ,branchhoaccounts h, " & _
                "(select d.currencycode,d.branchcode,d.acno, " & GetIsNullForSQL() & "(sum(Amount),0) as Credit " & _
                "from dailytransactions d,branchhoaccounts b " & _
                " where d.acno = b.Hoaccountnumber and  d.branchcode = b.branchcode " & _
                " and crdr < 4 and status = 0 and type <26 and authorised = 1 " & _
                " group by d.acno,d.branchcode,d.currencycode ) a ,  " & _
                "(select d.currencycode,d.branchcode,d.acno, " & GetIsNullForSQL() & "(sum(Amount),0) as Debit " & _
                "from dailytransactions d,branchhoaccounts b " & _
                " where d.acno = b.Hoaccountnumber and d.branchcode = b.branchcode " & _
                " and crdr >3 and status = 0 and type <26 and authorised = 1 " & _
                " group by d.acno,d.branchcode,d.currencycode ) b " & _
                " where(g.branchcode = a.branchcode And g.acno = a.acno And " & _
                "g.branchcode = b.branchcode And g.acno = b.acno) " & _
                " and g.branchcode =  h.branchcode and g.acno = h.Hoaccountnumber   and  " & GetIsNullForSQL() & "(h.HOAcForInterBranch,0)<>0 and h.HOAcForInterBranch in" & _
                "(select acno from accounts where status <> 9 and actype = 1)"
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForInterBranchHOTrans", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Computes one branch's balance for a single GL account as opening balance plus credits minus
    ''' debits. It counts only authorised, status-0, type-below-26 rows whose fritransindicator is
    ''' null or 0. For example, opening 1000, credits 500 and debits 200 give Balance 1300. The
    ''' final filter drops the row when both sums are zero, so an empty table means no qualifying
    ''' movement. Both parameters are concatenated into the SQL as text.
    ''' </summary>
    Public Function GetBalanceForInterBranchVoucher(ByVal pAcNo As Double, ByVal pBranchCode As Integer) As DataTable
        Try

            Dim sSQl As String
            ' Each sum subquery unions a literal 0 row onto the grouped total, so the outer SUM
            ' always sees a row and yields 0 instead of nothing when the account had no movement.
            ' Oracle needs FROM dual for that literal row, which is the only difference between
            ' the two strings.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                sSQl = "select  Branchcode,g.openingbalance,a.credit,b.debit," & _
                                "(" & GetIsNullForSQL() & "(g.Openingbalance,0) + " & GetIsNullForSQL() & "(a.credit ,0) - " & _
                                 GetIsNullForSQL() & "(b.debit,0)) as Balance from branchglpl g ,  " & _
                                            "(select sum(Amount) as Credit from   (select sum(Amount) Amount from dailytransactions where BranchCode = " & pBranchCode & " and acno = " & pAcNo & " and crdr < 4 and status = 0 and type <26 and authorised = 1 and " & _
                                             GetIsNullForSQL() & "(fritransindicator,0) = 0 group by acno " & _
                                             "union all select 0 as Amount from dual) c) a, " & _
                                             " (select sum(Amount) as Debit from    (select sum(Amount) Amount from dailytransactions " & _
                                             "where BranchCode = " & pBranchCode & " and acno = " & pAcNo & " and crdr > 3 and status = 0 and type <26 and " & _
                                             "authorised = 1 and " & GetIsNullForSQL() & "(fritransindicator,0) = 0 group by acno " & _
                                             "union all select 0 as Amount  from dual) c) b  " & _
                                             "where(g.acno = " & pAcNo & "  And g.branchcode = " & pBranchCode & ") " & _
                                             " and (a.credit <>0 or b.debit <>0 ) "
            Else
                sSQl = "select  Branchcode,g.openingbalance,a.credit,b.debit," & _
                                "(" & GetIsNullForSQL() & "(g.Openingbalance,0) + " & GetIsNullForSQL() & "(a.credit ,0) - " & _
                                 GetIsNullForSQL() & "(b.debit,0)) as Balance from branchglpl g ,  " & _
                                            "(select sum(Amount) as Credit from   (select sum(Amount) Amount from dailytransactions where BranchCode = " & pBranchCode & " and acno = " & pAcNo & " and crdr < 4 and status = 0 and type <26 and authorised = 1 and " & _
                                             GetIsNullForSQL() & "(fritransindicator,0) = 0 group by acno " & _
                                             "union all select 0 as Amount ) c) a, " & _
                                             " (select sum(Amount) as Debit from    (select sum(Amount) Amount from dailytransactions " & _
                                             "where BranchCode = " & pBranchCode & " and acno = " & pAcNo & " and crdr > 3 and status = 0 and type <26 and " & _
                                             "authorised = 1 and " & GetIsNullForSQL() & "(fritransindicator,0) = 0 group by acno " & _
                                             "union all select 0 as Amount ) c) b  " & _
                                             "where(g.acno = " & pAcNo & "  And g.branchcode = " & pBranchCode & ") " & _
                                             " and (a.credit <>0 or b.debit <>0 ) "
            End If
            Return OpenDataTable(sSQl, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBalanceForInterBranchVoucher", gModuleName, True)

        End Try
    End Function
    ''' <summary>
    ''' Lists branchhoaccounts rows whose inter-branch account is non-zero after null defaulting,
    ''' and whose inter-branch and head-office accounts are both in accounts with status other than
    ''' 9 and actype 1. getBankNature is called up to three times. For natures 12, 19 and 15 the
    ''' branch GL account is not checked; for any other nature it must be present and pass the same
    ''' active test.
    ''' </summary>
    Public Function GetHOBranchAcccountList() As DataTable
        Try
            Dim sSQL As String
            If getBankNature() = 12 OrElse getBankNature() = 19 OrElse getBankNature() = 15 Then
                sSQL = "select * from branchhoaccounts where " & GetIsNullForSQL() & "(hoacforinterbranch ,0) <> 0 " & _
                   " and HOAcForInterBranch in(select acno from accounts where status <> 9 and actype = 1) " & _
                   " and HOAccountnumber in (select acno from accounts where status <> 9 and actype = 1) "
            Else
                sSQL = "select * from branchhoaccounts where " & GetIsNullForSQL() & "(hoacforinterbranch ,0) <> 0 " & _
                   " and HOAcForInterBranch in(select acno from accounts where status <> 9 and actype = 1) " & _
                   " and HOAccountnumber in (select acno from accounts where status <> 9 and actype = 1) " & _
                   " and BranchGLAcNo is not null and BranchGLAcNo in (select acno from accounts where status <> 9 and actype = 1) "
            End If

            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHOBranchAcccountList", gModuleName, True)

        End Try
    End Function
    ''' <summary>
    ''' Returns head-office account rows with the inter-branch test reversed between branches.
    ''' Natures 12, 19 and 15 keep rows whose hoacforinterbranch is non-zero. Every other nature
    ''' keeps rows where it is null or zero and also requires an active BranchGLAcNo; a null
    ''' BranchGLAcNo fails the IN test, so no separate null check is needed.
    ''' </summary>
    Public Function GetHOAccount() As DataTable
        Try
            Dim sSQL As String
            If getBankNature() = 12 OrElse getBankNature() = 19 OrElse getBankNature() = 15 Then
                sSQL = "select * from branchhoaccounts where " & GetIsNullForSQL() & "(hoacforinterbranch ,0) <> 0 " & _
                   " and HOAccountnumber in (select acno from accounts where status <> 9 and actype = 1) "
            Else
                sSQL = "select * from branchhoaccounts where " & GetIsNullForSQL() & "(hoacforinterbranch ,0) = 0 " & _
                   " and HOAccountnumber in (select acno from accounts where status <> 9 and actype = 1) " & _
                   " and BranchGLAcNo in (select acno from accounts where status <> 9 and actype = 1) "
            End If


            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHOAccount", gModuleName, True)

        End Try
    End Function
    ''' <summary>
    ''' Runs a fixed sequence: recompute closing balances of currency nostro GL accounts, then those
    ''' of the base currency's unrealized gain and loss accounts, then copy the latter's all-branch
    ''' totals into glpl.ClearBalance. It then replaces the working date's forexunrealizeddetails
    ''' rows and returns per-branch base-currency totals. Later steps read closing balances written
    ''' by earlier ones, so the order must be kept. Each statement runs separately through
    ''' ExecuteQuery with the three-minute timeout.
    ''' </summary>
    Public Function GetUnrealizedForexBalance() As DataTable
        Dim dtMain As New DataTable
        Dim sSQL As String = ""
        ' The inner Try wraps and rethrows any failure; the outer Finally only clears the SQL
        ' text.
        Try
            Try
                If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                    ' Sets closingbalance to openingbalance plus credits minus debits for each
                    ' branchglpl row of a nostroglacno account. Credit-only and debit-only rows
                    ' are unioned and then grouped, with cast(0 as money) keeping the column types
                    ' aligned. The left outer join plus null defaulting gives an account without
                    ' movement a closing balance equal to its opening balance.
                    sSQL = "update branchglpl set closingbalance = b.openingbalance + t.credits - t.debits " & _
                         "from branchglpl b inner join ( select b.branchcode, b.acno, openingbalance, closingbalance, " & _
                         GetIsNullForSQL() & "(t.credits,0) as credits," & _
                         GetIsNullForSQL() & "(t.debits,0) as debits " & _
                         "from branchglpl b inner join currency c on b.acno = c.nostroglacno " & _
                         "left outer join (select a.branchcode, a.acno, " & GetIsNullForSQL() & "(sum(credits),0) as credits, " & GetIsNullForSQL() & "(sum(debits),0) as debits  " & _
                         "from (select branchcode, acno, " & GetIsNullForSQL() & "(sum(amount),0) as credits, cast(0 as money) as debits from dailytransactions " & _
                         "where status = 0 and authorised = 1 and type < 26 and crdr < 4 " & _
                         "and acno in (select nostroglacno from currency) group by branchcode, acno " & _
                         "union all select branchcode, acno, cast(0 as money) as credits, " & GetIsNullForSQL() & "(sum(amount),0) as debits " & _
                         "from dailytransactions where status = 0 and authorised = 1 and type < 26 and crdr > 3 " & _
                         "and acno in (select nostroglacno from currency) group by branchcode, acno) a " & _
                         "group by a.branchcode, a.acno) t " & _
                         "on b.branchcode = t.branchcode and b.acno = t.acno ) t on b.branchcode = t.branchcode and b.acno = t.acno "
                    SaveErrorLog("UR1 >> " & sSQL)
                    ExecuteQuery(sSQL, True, EnumClass.CommandTimeOutEnum.Time_3_Min)

                    ' Same recomputation for the UnRealizedGainPLAC and UnRealizedLossPLAC
                    ' accounts of currencies flagged IsBaseCurrency = 1. Here the row set comes
                    ' from a WHERE on that account list instead of an inner join on currency.
                    sSQL = "update branchglpl set closingbalance = b.openingbalance + t.credits - t.debits " & _
                        "from branchglpl b inner join ( select b.branchcode, b.acno, openingbalance, closingbalance, " & _
                        GetIsNullForSQL() & "(t.credits,0) as credits," & _
                        GetIsNullForSQL() & "(t.debits,0) as debits " & _
                        "from branchglpl b left outer join (select a.branchcode, a.acno, " & GetIsNullForSQL() & "(sum(credits),0) as credits, " & GetIsNullForSQL() & "(sum(debits),0) as debits  " & _
                        "from (select branchcode, acno, " & GetIsNullForSQL() & "(sum(amount),0) as credits, cast(0 as money) as debits from dailytransactions " & _
                        "where status = 0 and authorised = 1 and type < 26 and crdr < 4 " & _
                        "and acno in (select distinct AcNo from ( " & _
                        "SELECT UnRealizedGainPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1 " & _
                        "UNion all " & _
                        "SELECT UnRealizedLossPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1)a) group by branchcode, acno " & _
                        "union all select branchcode, acno, cast(0 as money) as credits, " & GetIsNullForSQL() & "(sum(amount),0) as debits " & _
                        "from dailytransactions where status = 0 and authorised = 1 and type < 26 and crdr > 3 " & _
                        "and acno in (select distinct AcNo from ( " & _
                        "SELECT UnRealizedGainPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1 " & _
                        "UNion all " & _
                        "SELECT UnRealizedLossPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1)a) group by branchcode, acno) a " & _
                        "group by a.branchcode, a.acno) t " & _
                        "on b.branchcode = t.branchcode and b.acno = t.acno " & _
                        "where b.acno in (select distinct AcNo from (" & _
                        "SELECT UnRealizedGainPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1 " & _
                        "UNion all " & _
                        "SELECT UnRealizedLossPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1)a)) " & _
                        "t on b.branchcode = t.branchcode and b.acno = t.acno "

                    SaveErrorLog("UR11 >> " & sSQL)
                    ExecuteQuery(sSQL, True, EnumClass.CommandTimeOutEnum.Time_3_Min)
                    'Creating a new sub query
                    sSQL = "update glpl set ClearBalance = " & GetIsNullForSQL() & "(t.ClosingBalance,0) from " & _
                            " (select AcNo,sum(ClosingBalance) as ClosingBalance  from branchglpl where acno in (select distinct AcNo from ( " & _
                            " SELECT UnRealizedGainPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1 " & _
                            " UNion all " & _
                            " SELECT UnRealizedLossPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1)a) " & _
                            " group by AcNo)t where glpl.acno = t.acno "

                    ' The glpl update above sets each gain or loss account's ClearBalance to the
                    ' sum of its closing balances over all branches; branch closings of 300 and
                    ' -120 give 180. It must follow the branchglpl update so that it reads the
                    ' fresh values.
                    SaveErrorLog("UR111 >> " & sSQL)
                    ExecuteQuery(sSQL, True, EnumClass.CommandTimeOutEnum.Time_3_Min)

                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                    ' Oracle form: each nostro row is set through a correlated subquery that
                    ' recomputes credits minus debits for its own branch and account, using
                    ' number(18,2) casts in place of money. The outer WHERE limits the update to
                    ' nostro accounts, so other branchglpl rows keep their closing balance.
                    sSQL = "update branchglpl set closingbalance = openingbalance +  " & _
                     "(select bal from ( select b.branchcode, b.acno, openingbalance, closingbalance, " & _
                     GetIsNullForSQL() & "(t.credits,0) - " & _
                     GetIsNullForSQL() & "(t.debits,0) as bal " & _
                     "from branchglpl b inner join currency c on b.acno = c.nostroglacno " & _
                     "left outer join (select a.branchcode, a.acno, " & GetIsNullForSQL() & "(sum(credits),0) as credits, " & GetIsNullForSQL() & "(sum(debits),0) as debits  " & _
                     "from (select branchcode, acno, " & GetIsNullForSQL() & "(sum(amount),0) as credits, cast(0 as number(18,2)) as debits from dailytransactions " & _
                     "where status = 0 and authorised = 1 and type < 26 and crdr < 4 " & _
                     "and acno in (select nostroglacno from currency) group by branchcode, acno " & _
                     "union all select branchcode, acno, cast(0 as number(18,2)) as credits, " & GetIsNullForSQL() & "(sum(amount),0) as debits " & _
                     "from dailytransactions where status = 0 and authorised = 1 and type < 26 and crdr > 3 " & _
                     "and acno in (select nostroglacno from currency) group by branchcode, acno) a " & _
                     "group by a.branchcode, a.acno) t " & _
                     "on b.branchcode = t.branchcode and b.acno = t.acno ) t where branchglpl.branchcode = t.branchcode and branchglpl.acno = t.acno) " & _
                     " where acno in (select nostroglacno from currency) "
                    SaveErrorLog("UR1 >> " & sSQL)
                    ExecuteQuery(sSQL, True, EnumClass.CommandTimeOutEnum.Time_3_Min)

                    ' Same correlated form for the base currency's gain and loss accounts.
                    sSQL = "update branchglpl set closingbalance = openingbalance +  " & _
                        "(select bal from ( select b.branchcode, b.acno, openingbalance, closingbalance, " & _
                        GetIsNullForSQL() & "(t.credits,0) - " & _
                        GetIsNullForSQL() & "(t.debits,0) as bal " & _
                        "from branchglpl b left outer join (select a.branchcode, a.acno, " & GetIsNullForSQL() & "(sum(credits),0) as credits, " & GetIsNullForSQL() & "(sum(debits),0) as debits  " & _
                        "from (select branchcode, acno, " & GetIsNullForSQL() & "(sum(amount),0) as credits, cast(0 as number(18,2)) as debits from dailytransactions " & _
                        "where status = 0 and authorised = 1 and type < 26 and crdr < 4 " & _
                        "and acno in (select distinct AcNo from ( " & _
                        "SELECT UnRealizedGainPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1 " & _
                        "UNion all " & _
                        "SELECT UnRealizedLossPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1)a) group by branchcode, acno " & _
                        "union all select branchcode, acno, cast(0 as number(18,2)) as credits, " & GetIsNullForSQL() & "(sum(amount),0) as debits " & _
                        "from dailytransactions where status = 0 and authorised = 1 and type < 26 and crdr > 3 " & _
                        "and acno in (select distinct AcNo from ( " & _
                        "SELECT UnRealizedGainPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1 " & _
                        "UNion all " & _
                        "SELECT UnRealizedLossPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1)a) group by branchcode, acno) a " & _
                        "group by a.branchcode, a.acno) t " & _
                        "on b.branchcode = t.branchcode and b.acno = t.acno " & _
                        "where b.acno in (select distinct AcNo from (" & _
                        "SELECT UnRealizedGainPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1 " & _
                        "UNion all " & _
                        "SELECT UnRealizedLossPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1)a)) " & _
                        "t where branchglpl.branchcode = t.branchcode and branchglpl.acno = t.acno) "
                    ' This separately appended WHERE restricts the update to the gain and loss
                    ' accounts, matching the rows the correlated subquery can find.
                    sSQL += " where acno in (select AcNo from ( " & _
                            " SELECT UnRealizedGainPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1  " & _
                            " UNion all  " & _
                            " SELECT UnRealizedLossPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1)) " & _
                            "  "
                    SaveErrorLog("UR11 >> " & sSQL)
                    ExecuteQuery(sSQL, True, EnumClass.CommandTimeOutEnum.Time_3_Min)
                    'Creating a new sub query
                    sSQL = "update glpl set ClearBalance = (" & _
                            "select " & GetIsNullForSQL() & "(ClosingBalance,0) from (" & _
                            "select AcNo,sum(ClosingBalance) as ClosingBalance " & _
                            "from branchglpl where acno in ( " & _
                            "select distinct AcNo from ( " & _
                            "SELECT UnRealizedGainPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1 " & _
                            "UNion all " & _
                            "SELECT UnRealizedLossPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1)a) " & _
                            "group by AcNo)t " & _
                            "where glpl.acno = t.acno) " & _
                            "where glpl.acno in (select distinct AcNo from ( " & _
                            "SELECT UnRealizedGainPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1  " & _
                            "UNion all " & _
                            "SELECT UnRealizedLossPLAC as AcNo FROM curreNcy where IsBaseCurrency = 1)a) "

                    ' The glpl update just built sets ClearBalance from a correlated per-account
                    ' sum of branch closing balances, and its outer WHERE touches only the gain
                    ' and loss accounts.
                    SaveErrorLog("UR111 >> " & sSQL)
                    ExecuteQuery(sSQL, True, EnumClass.CommandTimeOutEnum.Time_3_Min)
                End If

                ' Deleting rows already stored for the bank's working date lets the method rerun
                ' on the same day without duplicating entries. The insert below stamps its rows
                ' with that same workingdate.
                sSQL = "delete from forexunrealizeddetails where trndate = (select workingdate from bankparameters)"
                SaveErrorLog("UR2 >> " & sSQL)
                ExecuteQuery(sSQL, True, EnumClass.CommandTimeOutEnum.Time_3_Min)

                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' On Oracle the Auto key is supplied here as the current maximum (0 on an
                    ' empty table) plus rownum. With a maximum of 40, three inserted rows get 41,
                    ' 42 and 43. The other branch leaves Auto out of the column list.
                    Dim lAuto As Long = 0
                    sSQL = " select nvl(max(auto),0) from ForexUnRealizedDetails"
                    lAuto = CLng(ExecuteScalar(sSQL, True))

                    sSQL = "insert into forexunrealizeddetails (Auto,trndate, currencycode, branchcode, positionacno, balance, cablerate, balanceinbasecurrency) " & _
                           "select " & lAuto & "+rownum,(select workingdate from bankparameters), c.code, b.branchcode, a.acno, b.closingbalance, c.cablerate, " & _
                           " "
                    ' CEIL rounds the converted balance up to the next whole unit. A balance of
                    ' 100.25 at rate 1.1 gives 110.275 and stores 111, while -110.275 becomes -110
                    ' because rounding goes toward positive.
                    sSQL += "CEIL(b.closingbalance * c.cablerate) as Basebal "
                Else
                    sSQL = "insert into forexunrealizeddetails (trndate, currencycode, branchcode, positionacno, balance, cablerate, balanceinbasecurrency) " & _
                           "select (select workingdate from bankparameters), c.code, b.branchcode, a.acno, b.closingbalance, c.cablerate, " & _
                           " "
                    sSQL += "ceiling(b.closingbalance * c.cablerate) as Basebal "
                End If
                ' One row is written per branchglpl row of each currency's nostro account, using
                ' the closing balances recomputed above.
                sSQL += "from currency c inner join accounts a on c.nostroglacno = a.acno " & _
                        "inner join branchglpl b on a.acno = b.acno "
                SaveErrorLog("UR3 >> " & sSQL)
                ExecuteQuery(sSQL, True, EnumClass.CommandTimeOutEnum.Time_3_Min)

                ' Returns, per branch, the sum of the same rounded amounts, computed again from
                ' the source tables instead of read back from forexunrealizeddetails. Each amount
                ' is rounded before summing, so 110.275 and 20.1 total 132, not 131.
                sSQL = "select a.branchcode, " & GetIsNullForSQL() & "(sum(a.basebal),0) as BaseBalance from ( select c.code, b.branchcode, a.acno, b.closingbalance, c.cablerate, "
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    sSQL += "CEIL(b.closingbalance * c.cablerate) as Basebal "
                ElseIf DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                    sSQL += "ceiling(b.closingbalance * c.cablerate) as Basebal "
                End If

                sSQL += "from currency c inner join accounts a on c.nostroglacno = a.acno " & _
                        "inner join branchglpl b on a.acno = b.acno ) a group by a.branchcode "

                SaveErrorLog("UR4 >> " & sSQL)
                dtMain = OpenDataTable(sSQL, TableName, True)
                SaveErrorLog("UR5 No of Records >> " & dtMain.Rows.Count.ToString)

            Catch ex As Exception
                Throw LANVOVEXError(ex, "GetUnrealizedForexBalance", gModuleName, True)
            End Try
        Finally
            ' Runs on success and failure alike; clearing the local string does not affect the
            ' returned table.
            sSQL = ""
        End Try

        ' Reached only when every step succeeded. The table holds one row per branch that has a
        ' nostro branchglpl row, and is empty when there are none.
        Return dtMain
    End Function
    ''' <summary>
    ''' The body is empty, so each step-tagged SQL string passed in from GetUnrealizedForexBalance
    ''' is discarded. These calls affect neither the database nor the result.
    ''' </summary>
    Private Sub SaveErrorLog(ByVal strLog As String)
    End Sub
    Private Sub SaveErrorLog1(ByVal strLog As String)
    End Sub
End Class
