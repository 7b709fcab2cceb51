' Builds and runs the SQL for end-of-day supplementary checks: per-type and per-currency totals of
' the day's transactions, trial-balance tallies, cashier and teller balances, cash-in-transit
' balances, and a recomputation of GL clear balances. Each public method checks DBType and writes
' either Oracle text (nvl, substr, max wrappers, dual) or SQL Server text (isnull, convert, alias
' = expression, a temp table). It then hands that text to OpenDataTable, ExecuteQuery or
' ExecuteScalar inherited from DataCommon. Several methods build into the instance field SqlStr
' and run it at once, so two calls on one instance must not overlap. The transaction filters
' repeat across queries: Status 0, Type 1 to 25, authorised, mostly a non-zero amount, and
' FriTransIndicator below 1 or below 2 with null as 0; DeleteSuppleVouchers removes the rows the
' below-2 filters leave out.
Imports Solroza.Banking.CBS.Enums
Imports System.text
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' SuppleVouchers rewrites glpl.clearbalance for type-1 accounts, which CheckTBtally and
''' CheckCurrencyWiseTBTally read, so the results of those two depend on whether it ran first.
''' </summary>
Public Class dSupple
    Inherits Solroza.Banking.CBS.CBSData.DataCommon
    ''' <summary>
    ''' Passed as the module argument to LANVOVEXError in every catch of this class that rethrows.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSupple"
    ''' <summary>
    ''' Name given to each returned DataTable except in CheckCashInTransitAcClBalToZero, which uses
    ''' CashInTransit.
    ''' </summary>
    Protected Const TableName As String = "Supple"
    ''' <summary>
    ''' Shared statement buffer: GetAccountTypeTotal, GetGLCashOpBalance, GetAllCashierBalance,
    ''' DeleteSuppleVouchers and SuppleVouchers write it and then run it, while
    ''' GetAcTypeCurrencyWiseTotal declares a local of the same name that hides it.
    ''' </summary>
    Dim SqlStr As String
    ''' <summary>
    ''' Returns one row per account type that has a qualifying transaction today, with its name, GL
    ''' account and alphacode, plus eight sums and eight counts. Each figure is a correlated
    ''' subquery over dailytransactions for the same actype, narrowed by crdr: 1, 2 and 3 fill the
    ''' cr columns, 4, 5 and 6 fill the dr columns, and the totl columns take the range 1 to 3 or 4
    ''' to 6. Columns ending in v hold counts and the others hold sums.
    ''' </summary>
    Public Function GetAccountTypeTotal() As DataTable
        Try
            ' Despite their names, strCrVch and strDrVch differ in sum versus count, not in credit
            ' versus debit; the crdr test appended at each use picks the side.
            Dim strCrVch As String
            Dim strDrVch As String
            Dim strCondClr As String
            ' In the Oracle text each scalar subquery is wrapped in max(). The subquery depends
            ' only on dt.actype, which is grouped, so every row of a group gives the same value
            ' and max returns it once per group. That is why each use closes with two parentheses:
            ' one for the subquery and one for max.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strCrVch = "  max((select nvl(sum(d.Amount), 0) from dailytransactions d "
                ' A count over no rows is already 0; the sum form above needs nvl to turn an empty
                ' sum from null into 0.
                strDrVch = "  max((select nvl(count(d.Amount), 0) from dailytransactions d "
                ' Filter shared by every subquery: same account type, null status read as 0, type
                ' 1 to 25, non-zero amount, FriTransIndicator below 2 with null as 0, and
                ' authorised. It ends with no closing parenthesis so that each use can add its own
                ' crdr test before closing.
                strCondClr = " where dt.actype = d.actype and nvl(d.Status,0) = 0 And d.Type > 0 And d.Type < 26 And d.Amount <> 0 and nvl(d.fritransindicator, 0) < 2 and d.authorised = 1 "
                ' The outer rows decide which types appear and are stricter than the subqueries:
                ' status exactly 0, crdr 1 to 6, and FriTransIndicator below 1. Example: type 5
                ' has a crdr 1 row of 100 with indicator 0 and a crdr 1 row of 50 with indicator
                ' 1, so it appears with crcash 150 and crcashv 2. If it had only the 50 row, it
                ' would not appear at all.
                SqlStr = " select dt.actype, t.accountname, t.glaccountnumber, t.alphacode, " & _
                            strCrVch & strCondClr & " and d.crdr = 1)) as crcash,  " & _
                            strCrVch & strCondClr & " and d.crdr = 2)) as crclrg, " & _
                            strCrVch & strCondClr & " and d.crdr = 3)) as crtrfr, " & _
                            strCrVch & strCondClr & " and d.crdr > 0 and d.crdr < 4)) as crtotl , " & _
                            strCrVch & strCondClr & " and d.crdr = 4)) as drcash , " & _
                            strCrVch & strCondClr & " and d.crdr = 5)) as drclrg , " & _
                            strCrVch & strCondClr & " and d.crdr = 6)) as  drtrfr, " & _
                            strCrVch & strCondClr & " and d.crdr > 3 and d.crdr < 7)) as drtotl, " & _
                            strDrVch & strCondClr & " and d.crdr = 1)) as crcashv, " & _
                            strDrVch & strCondClr & " and d.crdr = 2)) as crclrgv, " & _
                            strDrVch & strCondClr & " and d.crdr = 3)) as crtrfrv, " & _
                            strDrVch & strCondClr & " and d.crdr > 0 and d.crdr < 4)) as crtotlv, " & _
                            strDrVch & strCondClr & " and d.crdr = 4)) as drcashv, " & _
                            strDrVch & strCondClr & " and d.crdr = 5)) as drclrgv, " & _
                            strDrVch & strCondClr & " and d.crdr = 6)) as drtrfrv, " & _
                            strDrVch & strCondClr & " and d.crdr > 3 and d.crdr < 7)) as drtotlv " & _
                            " From DailyTransactions dt , accounttype t where dt.AcType = t.code " & _
                            " and dt.Status = 0 And dt.Type > 0 And dt.Type < 26 And dt.CrDr > 0 And dt.CrDr < 7 And dt.Amount <> 0 And nvl(dt.fritransindicator, 0) < 1 and dt.authorised = 1 " & _
                            " group by dt.Actype, t.Accountname, t.Glaccountnumber, t.alphacode " & _
                            " order by Actype "
            Else
                ' The SQL Server text names each column with the alias = (subquery) form, so each
                ' fragment starts with = and each use closes a single parenthesis.
                strCrVch = " = (select isnull(sum(d.Amount), 0) from dailytransactions d "
                strDrVch = " = (select isnull(count(d.Amount), 0) from dailytransactions d "
                strCondClr = " where dt.actype = d.actype and IsNull(d.Status,0) = 0 And d.Type > 0 And d.Type < 26 And d.Amount <> 0 and isnull(d.fritransindicator, 0) < 2 and d.authorised = 1 "
                ' The outer filters match the Oracle text, and the groups come back ordered by
                ' actype.
                SqlStr = " select dt.actype, t.accountname, t.glaccountnumber, t.alphacode, " & _
                            " crcash " & strCrVch & strCondClr & " and d.crdr = 1), " & _
                            " crclrg " & strCrVch & strCondClr & " and d.crdr = 2), " & _
                            " crtrfr " & strCrVch & strCondClr & " and d.crdr = 3), " & _
                            " crtotl " & strCrVch & strCondClr & " and d.crdr > 0 and d.crdr < 4), " & _
                            " drcash " & strCrVch & strCondClr & " and d.crdr = 4), " & _
                            " drclrg " & strCrVch & strCondClr & " and d.crdr = 5), " & _
                            " drtrfr " & strCrVch & strCondClr & " and d.crdr = 6), " & _
                            " drtotl " & strCrVch & strCondClr & " and d.crdr > 3 and d.crdr < 7), " & _
                            " crcashv " & strDrVch & strCondClr & " and d.crdr = 1), " & _
                            " crclrgv " & strDrVch & strCondClr & " and d.crdr = 2), " & _
                            " crtrfrv " & strDrVch & strCondClr & " and d.crdr = 3), " & _
                            " crtotlv " & strDrVch & strCondClr & " and d.crdr > 0 and d.crdr < 4), " & _
                            " drcashv " & strDrVch & strCondClr & " and d.crdr = 4), " & _
                            " drclrgv " & strDrVch & strCondClr & " and d.crdr = 5), " & _
                            " drtrfrv " & strDrVch & strCondClr & " and d.crdr = 6), " & _
                            " drtotlv " & strDrVch & strCondClr & " and d.crdr > 3 and d.crdr < 7) " & _
                            " From DailyTransactions dt left outer join accounttype t on dt.AcType = t.code " & _
                            " Where dt.Status = 0 And dt.Type > 0 And dt.Type < 26 And dt.CrDr > 0 " & _
                            "And dt.CrDr < 7 And dt.Amount <> 0 And isnull(dt.fritransindicator, 0) < 1 and dt.authorised = 1  group by Actype, t.Accountname, t.Glaccountnumber, t.alphacode " & _
                            " order by Actype "
            End If
            ' Both dialects produce the same column names, so callers read the result the same way
            ' on either database.
            Return OpenDataTable(SqlStr, TableName, True)

        Catch ex As Exception
            ' Failures are passed to LANVOVEXError with the method and module names, and what it
            ' returns is thrown.
            Throw LANVOVEXError(ex, "GetAccountTypeTotal", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the GL account number of account type code 1 and a balance Bal, taken from the
    ''' accounts row of that GL account in the type's currency. When that opening balance is exactly
    ''' 0, the query falls back to the opening balance of the glpl row's contraacno account.
    ''' Example: GL opening 0 and contra opening 1500 give Bal 1500, while GL opening 200 gives 200
    ''' whatever the contra holds. A null opening balance matches no WHEN branch and comes back as
    ''' null.
    ''' </summary>
    Public Function GetGLCashOpBalance() As DataTable
        Try
            ' The SQL Server text aliases the CASE result with Bal =, and the Oracle text with a
            ' trailing Bal.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                ' The fallback subquery must return at most one row; if it returns more, the
                ' database raises an error that the catch below turns into Nothing.
                SqlStr = " select t.glaccountnumber, Bal = case aa.openingbalance when 0 then " & _
                                "(select am.openingbalance from accounts am where a.contraacno = am.acno) else " & _
                                "aa.openingbalance end from glpl a, accounttype t, accounts aa " & _
                                "Where a.Acno = t.glaccountnumber And t.Code = 1 " & _
                                "And a.Acno = aa.Acno and t.currencycode=aa.CurrencyCode "
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                SqlStr = " select t.glaccountnumber, case aa.openingbalance when 0 then " & _
                                "(select am.openingbalance from accounts am where a.contraacno = am.acno) else " & _
                                "aa.openingbalance end Bal  from glpl a, accounttype t, accounts aa " & _
                                "Where a.Acno = t.glaccountnumber And t.Code = 1 " & _
                                "And a.Acno = aa.Acno and t.currencycode=aa.CurrencyCode "
            End If
            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            ' Unlike the rethrowing methods, failures here are swallowed and Nothing is returned,
            ' so callers must test for Nothing before using the table.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns a one-row table whose bal is the sum, over all cashier rows, of opening balance plus
    ''' credit minus debit, with each null read as 0. No currency or branch filter is applied.
    ''' Example: rows (100, 50, 30) and (null, 20, null) give 120 + 20 = 140. With no cashier rows,
    ''' the single row holds null.
    ''' </summary>
    Public Function GetAllCashierBalance() As DataTable
        Try
            SqlStr = " select sum((" & _
                        GetIsNullForSQL() & "(openingbalance, 0) + " & _
                        GetIsNullForSQL() & "(credit, 0) - " & _
                        GetIsNullForSQL() & "(debit, 0))) bal From cashier "

            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            ' As in GetGLCashOpBalance, an error gives Nothing rather than an exception.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deletes from dailytransactions every row with FriTransIndicator above 1, which are the rows
    ''' the below-2 filters in this class already leave out. Rows with a null indicator stay, since
    ''' null &gt; 1 is not true. Returns True once ExecuteQuery returns and False on any exception,
    ''' and the error itself is discarded.
    ''' </summary>
    Public Function DeleteSuppleVouchers() As Boolean
        Try
            SqlStr = " delete from dailytransactions where FriTransIndicator > 1 "
            ' 180 is passed as the third argument here, the same value every ExecuteQuery call in
            ' this class uses.
            ExecuteQuery(SqlStr, True, 180)
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Trial-balance check over accounts of type 1. For bank nature FENMELIO it returns one
    ''' row, split by the tail of the account number. Otherwise it returns one row per currency,
    ''' split by balancesheettype: 2 goes to totcr and 1 to totdr. totdf is totcr + totdr, so it
    ''' reads as the difference only when the two sides carry opposite signs.
    ''' </summary>
    Public Function CheckTBtally() As DataTable
        'Check Trail balance tally 
        Dim strTemp As StringBuilder = New StringBuilder
        Try

            ' Bank nature picks the split. FENMELIO divides type-1 accounts into one overall row
            ' by the last six digits of the account number against 50000. Any other nature divides
            ' them per currency by glpl.balancesheettype.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                If getBankNature() = EnumClass.BankNatureEnum.FENMELIO Then
                    ' Oracle FENMELIO text: substr from position length-5 takes the last six
                    ' characters of acno, which Oracle compares with 50000 as a number. Example:
                    ' an acno ending in 012345 gives 12345, below 50000, so its clearbalance plus
                    ' pendingclg goes to totcr, while one ending in 061000 goes to totdr. The sum
                    ' column is named totalDf here but totdf in the SQL Server text, and selecting
                    ' from dual yields one row.
                    strTemp.Append("select max((select sum(nvl(g.clearbalance, 0)) + sum(nvl(g.pendingclg, 0))  from glpl g, accounts a " & _
                                   "where a.actype = 1 and  substr(g.acno,length(g.acno)-5,length(g.acno)) < 50000 " & _
                                   " and g.acno = a.acno)) as totcr ,  max((select sum(nvl(g.clearbalance, 0)) + sum(nvl(g.pendingclg, 0))  from glpl g, accounts a " & _
                                   " Where a.AcType = 1 And substr(g.AcNo, length(g.AcNo) - 5, length(g.AcNo)) >= 50000  and g.acno = a.acno)) as totdr,(max((select sum(nvl(g.clearbalance, 0)) + sum(nvl(g.pendingclg, 0)) from glpl g, accounts a " & _
                                   " Where a.AcType = 1 And substr(g.AcNo, length(g.AcNo) - 5, length(g.AcNo)) < 50000  and g.acno = a.acno)) " & _
                                   "  + " & _
                                   "  max((select sum(nvl(g.clearbalance, 0)) + sum(nvl(g.pendingclg, 0)) from glpl g, accounts a " & _
                                   " Where a.AcType = 1  and substr(g.acno,length(g.acno)-5,length(g.acno)) >= 50000  and g.acno = a.acno))) as totalDf from dual")
                Else
                    ' Oracle per-currency text: the inner query makes one row per currency, with
                    ' nvl turning an empty sum into 0, and the outer Where keeps a currency only
                    ' when either total is above 0. Example: totcr 2500 with totdr -2500 is kept
                    ' with totdf 0, while a currency with no type-1 accounts gives 0 and 0 and is
                    ' dropped.
                    strTemp.Append("select ab.currencycode,ab.totcr,ab.totdr,ab.totcr+ab.totdr as totdf from (select c.code as currencycode, nvl((select sum(nvl(g.clearbalance, 0)) ")
                    strTemp.Append(" + sum(nvl(g.pendingclg, 0)) from glpl g, accounts a where a.actype = 1  and g.balancesheettype=2 and g.acno = a.acno and a.currencycode=c.code),0) as totcr, ")
                    strTemp.Append(" nvl((select sum( nvl(g.clearbalance, 0)) + sum(nvl(g.pendingclg, 0)) from glpl g, accounts a where a.actype = 1 and g.balancesheettype=1 and g.acno = a.acno and a.currencycode=c.code and a.currencycode=c.code),0) totdr" & _
                                   " from currency c)ab  Where(ab.totcr > 0 Or ab.totdr > 0) ")
                End If

            Else
                If getBankNature() = EnumClass.BankNatureEnum.FENMELIO Then
                    ' SQL Server FENMELIO text: right(convert(varchar, acno), 6) takes the last
                    ' six characters, which are converted implicitly to a number when compared
                    ' with 50000, and each amount is cast to numeric before summing. None of the
                    ' three subqueries carries isnull, so if a side has no matching accounts it is
                    ' null and totdf is null too.
                    strTemp.Append(" select totcr = (select sum(convert(numeric(20, 2), isnull(g.clearbalance, 0))) + sum(convert(numeric(20, 2), " & _
                                    "isnull(g.pendingclg, 0))) from glpl g, accounts a where a.actype = 1 and right(convert(varchar, g.acno), 6) < 50000 " & _
                                    "and g.acno = a.acno), " & _
                                    " totdr = (select sum(convert(numeric(20, 2), isnull(g.clearbalance, 0))) + sum(convert(numeric(20, 2), " & _
                                    "isnull(g.pendingclg, 0))) from glpl g, accounts a " & _
                                    " where a.actype = 1 and right(convert(varchar, g.acno), 6) >= 50000 and g.acno = a.acno), " & _
                                    " totdf = " & _
                                    "(select sum(convert(numeric(20, 2), isnull(g.clearbalance, 0))) + sum(convert(numeric(20, 2), " & _
                                    "isnull(g.pendingclg, 0))) from glpl g, accounts a " & _
                                    " where a.actype = 1 and right(convert(varchar, g.acno), 6) < 50000 and g.acno = a.acno) " & _
                                    " + (select sum(convert(numeric(20, 2), isnull(g.clearbalance, 0))) + sum(convert(numeric(20, 2), " & _
                                    "isnull(g.pendingclg, 0))) from glpl g, accounts a " & _
                                    " where a.actype = 1 and right(convert(varchar, g.acno), 6) >= 50000 and g.acno = a.acno) ")
                Else
                    ' SQL Server per-currency text: same shape as the Oracle one, with isnull in
                    ' place of nvl and totdf computed in the outer select from the two derived
                    ' columns.
                    strTemp.Append("select ab.currencycode,ab.totcr,ab.totdr,totdf=ab.totcr+ab.totdr from (select c.code as currencycode, ")
                    strTemp.Append("totcr = isnull((select sum(convert(numeric(20, 4),isnull(g.clearbalance, 0))) + sum(convert(numeric(20, 4), ")
                    strTemp.Append("isnull(g.pendingclg, 0))) from glpl g, accounts a where a.actype = 1  and g.balancesheettype=2 and g.acno = a.acno and a.currencycode=c.code),0), ")
                    strTemp.Append("totdr = isnull((select sum(convert(numeric(20, 2), isnull(g.clearbalance, 0))) + sum(convert(numeric(20, 2),  ")
                    strTemp.Append("isnull(g.pendingclg, 0))) from glpl g, accounts a where a.actype = 1 and g.balancesheettype=1 and g.acno = a.acno and a.currencycode=c.code ")
                    strTemp.Append("and a.currencycode=c.code),0) from currency c)ab Where(ab.totcr > 0 Or ab.totdr > 0) ")

                End If

            End If

            ' At this point strTemp holds exactly one of the four statements, since each branch
            ' appends only to an empty builder.
            Return OpenDataTable(strTemp.ToString, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckTBtally", gModuleName, True)
        Finally
            ' Dropping the builder reference has no effect on the table already returned.
            strTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs two updates on glpl and then returns a combined summary, in that order. First, glpl
    ''' rows whose acno lies between 9999001000000 and 9999001999999 get clearbalance set to the
    ''' account's opening balance. Second, type-1 accounts with qualifying transactions today get
    ''' clearbalance recomputed from opening balance and the day's amounts. The final select reads
    ''' only dailytransactions, accounttype and accounts, not glpl.
    ''' </summary>
    Public Function SuppleVouchers() As DataTable

        Try
            Dim strSql As String
            Dim strSql2 As String
            Dim strSql3 As String
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle form: a correlated subquery runs per glpl row, so an acno in the range
                ' with no accounts row gets a null subquery result and a null clearbalance.
                strSql = "update glpl g set clearbalance = " & _
                            " (select a.openingbalance from  accounts a where  g.acno = a.acno ) where g.acno between 9999001000000 and 9999001999999 "
            Else
                ' SQL Server form: an update with an inner join, so glpl rows with no matching
                ' accounts row are left unchanged.
                strSql = "update glpl set clearbalance = a.openingbalance from glpl g inner join accounts a on g.acno = a.acno where g.acno between 9999001000000 and 9999001999999"
            End If
            ' If an account in that range is also a type-1 account with transactions today, the
            ' second update below overwrites the value set here.
            ExecuteQuery(ReplaceIsNull(strSql), True, 180)
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Target rows are glpl accounts that appear in today's qualifying type-1
                ' transactions with crdr 1 to 6. The new value is the nvl-wrapped opening balance,
                ' plus the sum of crdr 1 to 3 amounts, minus the sum of crdr 4 to 6 amounts, with
                ' a missing side counting as 0. Example: opening 5000, credits 1200 and 300, and a
                ' debit of 700 give 5000 + 1500 - 700 = 5800. The subquery also requires
                ' accounts.actype = 1; without such a row the value is null.
                strSql = "UPDATE glpl SET glpl.clearbalance = (SELECT   NVL (a.openingbalance, 0)   + NVL ((SELECT SUM (NVL (dt.amount, 0)) FROM dailytransactions dt WHERE dt.acno = glpl.acno AND dt.status = 0 AND NVL (dt.TYPE, 0) > 0 AND NVL (dt.TYPE, 0) < 26 AND dt.amount <> 0 AND NVL (dt.fritransindicator, 0) < 2 AND dt.authorised = 1 AND dt.crdr > 0 AND dt.crdr < 4),0)  - NVL ((SELECT SUM (NVL (dt.amount, 0)) FROM dailytransactions dt WHERE dt.acno = glpl.acno AND dt.status = 0 AND NVL (dt.TYPE, 0) > 0 AND NVL (dt.TYPE, 0) < 26 AND dt.amount <> 0 AND NVL (dt.fritransindicator, 0) < 2 AND dt.authorised = 1 AND dt.crdr > 3 AND dt.crdr < 7),0)  FROM accounts a  WHERE glpl.acno = a.acno AND a.actype = 1)  WHERE glpl.acno IN (SELECT acno FROM dailytransactions WHERE status = 0 AND NVL (TYPE, 0) > 0 AND NVL (TYPE, 0) < 26 AND NVL (fritransindicator, 0) < 2 AND authorised = 1 AND crdr > 0 AND crdr < 7 AND actype = 1) "
            Else
                ' SQL Server form uses update ... from accounts, so it changes only glpl rows that
                ' join to a type-1 accounts row and fall in the same acno set. The arithmetic is
                ' the same as in the Oracle text.
                strSql = " update glpl set glpl.clearbalance = " & _
                            "isnull(a.openingbalance, 0) + " & _
                            "isnull((select sum(isnull(dt.amount, 0)) from dailytransactions dt where " & _
                            "dt.acno = glpl.acno and dt.Status = 0 And isnull(dt.Type, 0) > 0 And isnull(dt.Type, 0) < 26 " & _
                            "And dt.Amount <> 0 and isnull(dt.fritransindicator, 0) < 2 and dt.authorised = 1 and dt.crdr > 0 and dt.crdr < 4), 0) - " & _
                            "isnull((select sum(isnull(dt.amount, 0)) from dailytransactions dt where " & _
                            "dt.acno = glpl.acno and dt.Status = 0 And isnull(dt.Type, 0) > 0 And isnull(dt.Type, 0) < 26 " & _
                            "And dt.Amount <> 0 and isnull(dt.fritransindicator, 0) < 2 and dt.authorised = 1 and dt.crdr > 3 and dt.crdr < 7), 0) " & _
                            "from accounts a where glpl.acno = a.acno and a.actype = 1 " & _
                            "and glpl.acno in (select acno from dailytransactions where status = 0 " & _
                            "And isnull(Type, 0) > 0 And isnull(Type, 0) < 26 " & _
                            "And isnull(fritransindicator, 0) < 2 and authorised = 1 and crdr > 0 and crdr < 7 " & _
                            "and actype = 1) "
            End If
            strSql = ReplaceIsNull(strSql)
            ExecuteQuery(strSql, True, 180)
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' First part of the union: one row per branch and currency that has cash
                ' transactions (crdr 1 or 4) today. Actype, glaccountnumber and alphacode are
                ' looked up from the code-1 account type of that currency, so every row of this
                ' part carries type 1's ledger details. crtotl sums crdr 1 and drtotl sums crdr 4
                ' over all transactions of that branch and currency, whatever their account type.
                ' Rows with neither total above 0 are dropped. Currency codes are compared through
                ' UPPER, so case differences still match.
                strSql = "select dt.actype,dt.glaccountnumber,dt.alphacode,dt.branchcode,dt.crtotl,dt.drtotl From(select (select code from accounttype where code = 1 and UPPER(currencycode)=UPPER(a.currencycode)) Actype, (select glaccountnumber from accounttype " & _
                   "where code = 1 and UPPER(currencycode)=UPPER(a.currencycode)) glaccountnumber, (select alphacode from accounttype where code = 1 and UPPER(currencycode)=UPPER(a.currencycode))alphacode, dt.branchcode,a.currencycode, " & _
                   "(select NVL(sum(d.Amount), 0) from dailytransactions d where dt.branchcode = d.branchcode and d.Status = 0 And d.Type > 0 " & _
                   "And d.Type < 26 And d.Amount <> 0 and NVL(d.fritransindicator, 0) < 2 and d.authorised = 1 " & _
                   "and d.crdr = 1 and UPPER(d.currencycode)=UPPER(a.currencycode)) crtotl, " & _
                   "(select NVL(sum(d.Amount), 0) from dailytransactions d where dt.branchcode = d.branchcode and d.Status = 0 And d.Type > 0 " & _
                   "And d.Type < 26 And d.Amount <> 0 and NVL(d.fritransindicator, 0) < 2 and d.authorised = 1 " & _
                   "and d.crdr = 4 and UPPER(d.currencycode)=UPPER(a.currencycode)) drtotl From DailyTransactions dt,accounttype  a,accounts ab " & _
                   "Where Dt.Status = 0 and ab.acno=dt.acno and ab.actype=dt.actype and ab.actype=a.code and UPPER(ab.currencycode)=UPPER(a.currencycode) And Dt.Type > 0 " & _
                   "And Dt.Type < 26 And (Dt.CrDr = 1 Or Dt.CrDr = 4) And Dt.Amount <> 0 And NVL(Dt.FriTransIndicator, 0) < 2 " & _
                   "And Dt.Authorised = 1 and dt.actype=a.code and dt.amount<>0 " & _
                   "group by a.currencycode,dt.branchcode )dt where dt.crtotl>0 or dt.drtotl>0"
            Else
                ' The SQL Server form compares currency codes directly, so matching follows the
                ' column collation.
                strSql = "select dt.actype,dt.glaccountnumber,dt.alphacode,dt.branchcode,dt.crtotl,dt.drtotl From(select (select code from accounttype where code = 1 and currencycode=a.currencycode) Actype, (select glaccountnumber from accounttype " & _
                    "where code = 1 and currencycode=a.currencycode) glaccountnumber, (select alphacode from accounttype where code = 1 and currencycode=a.currencycode)alphacode, dt.branchcode,a.currencycode, " & _
                    "crtotl = (select isnull(sum(d.Amount), 0) from dailytransactions d where dt.branchcode = d.branchcode " & _
                    "and d.Status = 0 And d.Type > 0 And d.Type < 26 And d.Amount <> 0 and isnull(d.fritransindicator, 0) < 2 " & _
                    "and d.authorised = 1 and d.crdr = 1 and d.currencycode=a.currencycode), " & _
                    "drtotl = (select isnull(sum(d.Amount), 0) from dailytransactions d where dt.branchcode = d.branchcode " & _
                    "and d.Status = 0 And d.Type > 0 And d.Type < 26 And d.Amount <> 0 and isnull(d.fritransindicator, 0) < 2 " & _
                    "and d.authorised = 1 and d.crdr = 4 and d.currencycode=a.currencycode) From DailyTransactions dt,accounttype  a,accounts ab" & _
                    " Where Dt.Status = 0 and ab.acno=dt.acno and ab.actype=dt.actype and ab.actype=a.code and ab.currencycode=a.currencycode And Dt.Type > 0 " & _
                    "And Dt.Type < 26 And (Dt.CrDr = 1 Or Dt.CrDr = 4) And Dt.Amount <> 0 And IsNull(Dt.FriTransIndicator, 0) < 2 " & _
                    "And Dt.Authorised = 1 and dt.actype=a.code and dt.amount<>0 " & _
                    "group by a.currencycode,dt.branchcode )dt where dt.crtotl>0 or dt.drtotl>0"
            End If

            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                ' Second part: account type 2, per type, GL account, alphacode, currency and
                ' branch. One half sums crdr above 3 as DrTotal with CrTotal 0, and the other sums
                ' crdr below 4 as CrTotal with DrTotal 0; the outer group adds the two halves into
                ' one row. Example: branch 5 with credits of 300 and debits of 120 gives inner
                ' rows (Cr 0, Dr 120) and (Cr 300, Dr 0), merged into Cr 300, Dr 120. Credit is
                ' listed before debit so that it lines up by position with crtotl and drtotl of
                ' the first part.
                strSql2 = " select a.code as Actype,a.glaccountnumber,a.Alphacode,a.branchcode,sum(a.CrTotal) as CrTotal, sum(a.DrTotal) as DrTotal From " & _
                            "(select t.code,t.glaccountnumber,t.Alphacode, t.currencycode,d.branchcode,sum(amount) as DrTotal,0 as CrTotal    from dailytransactions d,accounttype t,accounts a " & _
                            "where(d.crdr > 3 And d.status = 0 And  d.actype = 2 And d.type > 0 And d.type < 26) and d.amount <> 0 And  IsNull(d.fritransindicator, 0) < 2 And d.authorised = 1 And  " & _
                            "d.actype = t.code And a.acno = d.acno And a.actype = t.code And a.actype = d.actype And  a.currencycode = t.currencycode  group by t.code,t.Alphacode,t.currencycode,d.branchcode, " & _
                            "t.glaccountnumber Union " & _
                            "select t.code,t.glaccountnumber,t.Alphacode,t.currencycode,d.branchcode, 0 as DrTotal, sum(amount) as CrTotal from dailytransactions d,accounttype t,accounts a  " & _
                            "where(d.crdr < 4 And d.status = 0 And d.actype = 2 And d.type > 0 And d.type < 26)  and  d.amount <> 0 And IsNull(d.fritransindicator, 0) < 2 And d.authorised = 1 and  " & _
                            " d.actype = t.code And a.acno = d.acno And a.actype = t.code And a.actype = d.actype And  a.currencycode = t.currencycode  group by t.code,t.Alphacode,t.currencycode,d.branchcode, " & _
                            "t.glaccountnumber) A Group By a.code,a.glaccountnumber,a.Alphacode,a.currencycode,a.branchcode"
            Else
                ' The Oracle form is the same apart from NVL and UPPER on currency codes.
                strSql2 = " select a.code as Actype,a.glaccountnumber,a.Alphacode,a.branchcode,sum(a.CrTotal) as CrTotal, sum(a.DrTotal) as DrTotal From " & _
                            "(select t.code,t.glaccountnumber,t.Alphacode, t.currencycode,d.branchcode,sum(amount) as DrTotal,0 as CrTotal    from dailytransactions d,accounttype t,accounts a " & _
                            "where(d.crdr > 3 And d.status = 0 And  d.actype = 2 And d.type > 0 And d.type < 26) and d.amount <> 0 And  NVL(d.fritransindicator, 0) < 2 And d.authorised = 1 And  " & _
                            "d.actype = t.code And a.acno = d.acno And a.actype = t.code And a.actype = d.actype And  UPPER(a.currencycode) = UPPER(t.currencycode) group by t.code,t.Alphacode,t.currencycode,d.branchcode, " & _
                            "t.glaccountnumber Union " & _
                            "select t.code,t.glaccountnumber,t.Alphacode,t.currencycode,d.branchcode, 0 as DrTotal, sum(amount) as CrTotal from dailytransactions d,accounttype t,accounts a  " & _
                            "where(d.crdr < 4 And d.status = 0 And d.actype = 2 And d.type > 0 And d.type < 26)  and  d.amount <> 0 And NVL(d.fritransindicator, 0) < 2 And d.authorised = 1 and  " & _
                            " d.actype = t.code And a.acno = d.acno And a.actype = t.code And a.actype = d.actype And  UPPER(a.currencycode) = UPPER(t.currencycode)  group by t.code,t.Alphacode,t.currencycode,d.branchcode, " & _
                            "t.glaccountnumber) A Group By a.code,a.glaccountnumber,a.Alphacode,a.currencycode,a.branchcode"
            End If

            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                ' Third part: same as the second, but for every account type above 2, with each
                ' type giving its own rows per currency and branch.
                strSql3 = " select a.code as Actype,a.glaccountnumber,a.Alphacode,a.branchcode,sum(a.CrTotal) as CrTotal, sum(a.DrTotal) as DrTotal From " & _
                            "(select t.code,t.glaccountnumber,t.Alphacode, t.currencycode,d.branchcode,sum(amount) as DrTotal,0 as CrTotal    from dailytransactions d,accounttype t,accounts a " & _
                            "where(d.crdr > 3 And d.status = 0 And  d.actype > 2 And d.type > 0 And d.type < 26) and d.amount <> 0 And  IsNull(d.fritransindicator, 0) < 2 And d.authorised = 1 And  " & _
                            "d.actype = t.code And a.acno = d.acno And a.actype = t.code And a.actype = d.actype And  a.currencycode = t.currencycode  group by t.code,t.Alphacode,t.currencycode,d.branchcode, " & _
                            "t.glaccountnumber Union " & _
                            "select t.code,t.glaccountnumber,t.Alphacode,t.currencycode,d.branchcode, 0 as DrTotal, sum(amount) as CrTotal from dailytransactions d,accounttype t,accounts a  " & _
                            "where(d.crdr < 4 And d.status = 0 And d.actype > 2 And d.type > 0 And d.type < 26)  and  d.amount <> 0 And IsNull(d.fritransindicator, 0) < 2 And d.authorised = 1 and  " & _
                            " d.actype = t.code And a.acno = d.acno And a.actype = t.code And a.actype = d.actype And  a.currencycode = t.currencycode  group by t.code,t.Alphacode,t.currencycode,d.branchcode, " & _
                            "t.glaccountnumber) A Group By a.code,a.glaccountnumber,a.Alphacode,a.currencycode,a.branchcode"
            Else
                strSql3 = " select a.code as Actype,a.glaccountnumber,a.Alphacode,a.branchcode,sum(a.CrTotal) as CrTotal, sum(a.DrTotal) as DrTotal From " & _
                           "(select t.code,t.glaccountnumber,t.Alphacode, t.currencycode,d.branchcode,sum(amount) as DrTotal,0 as CrTotal    from dailytransactions d,accounttype t,accounts a " & _
                           "where(d.crdr > 3 And d.status = 0 And  d.actype > 2 And d.type > 0 And d.type < 26) and d.amount <> 0 And  NVL(d.fritransindicator, 0) < 2 And d.authorised = 1 And  " & _
                           "d.actype = t.code And a.acno = d.acno And a.actype = t.code And a.actype = d.actype And  UPPER(a.currencycode) = UPPER(t.currencycode) group by t.code,t.Alphacode,t.currencycode,d.branchcode, " & _
                           "t.glaccountnumber Union " & _
                           "select t.code,t.glaccountnumber,t.Alphacode,t.currencycode,d.branchcode, 0 as DrTotal, sum(amount) as CrTotal from dailytransactions d,accounttype t,accounts a  " & _
                           "where(d.crdr < 4 And d.status = 0 And d.actype > 2 And d.type > 0 And d.type < 26)  and  d.amount <> 0 And NVL(d.fritransindicator, 0) < 2 And d.authorised = 1 and  " & _
                           " d.actype = t.code And a.acno = d.acno And a.actype = t.code And a.actype = d.actype And  UPPER(a.currencycode) = UPPER(t.currencycode) group by t.code,t.Alphacode,t.currencycode,d.branchcode, " & _
                           "t.glaccountnumber) A Group By a.code,a.glaccountnumber,a.Alphacode,a.currencycode,a.branchcode"
            End If

            ' UNION matches the three parts by column position and takes its names from the first
            ' part, so the result columns are actype, glaccountnumber, alphacode, branchcode,
            ' crtotl and drtotl. Plain UNION also drops any row that is repeated exactly across
            ' parts.
            SqlStr = strSql & " union " & strSql2 & " union " & strSql3

            ' The order by applies to the whole union. Oracle uses the bare column names, while
            ' the SQL Server text qualifies them with dt, the alias of the first part's derived
            ' table.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                SqlStr = SqlStr & " order by Actype, branchcode "
            Else
                SqlStr = SqlStr & " order by dt.Actype, dt.branchcode "
            End If
            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SuppleVouchers", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Fills two tables through the ByRef parameters and returns True; errors are rethrown, so the
    ''' function never returns False. rsTotCrDr gets credit and debit counts and sums per account
    ''' type and currency. rsOpCashCrDr gets, per currency, a credit row (ind 1) carrying opening
    ''' cash and cashier balance, and a debit row (ind 2). A pBranchId above 0 and other than 9999
    ''' limits both tables to that branch; 0, negatives and 9999 cover all branches.
    ''' </summary>
    Public Function GetAcTypeCurrencyWiseTotal(ByVal pBranchId As Integer, ByRef rsTotCrDr As DataTable, ByRef rsOpCashCrDr As DataTable) As Boolean

        Try
            Dim rsData As DataTable
            Dim BrCd As String
            Dim BrCdJ1 As String
            Dim BrCdJ2 As String
            BrCd = "" : BrCdJ1 = "" : BrCdJ2 = ""
            ' Three fragments are needed because the queries name the branch column under
            ' different aliases: d for transactions, a2 for the accounts row of the opening
            ' balance, and no alias for cashier. Example: pBranchId 12 gives the fragment " and
            ' d.branchcode=12". The value is an Integer above 0, so only digits are appended.
            If pBranchId > 0 And pBranchId <> 9999 Then
                BrCd = " and d.branchcode=" & pBranchId
                BrCdJ1 = " and a2.branchcode=" & pBranchId
                BrCdJ2 = " and branchcode=" & pBranchId
            End If
            ' This local hides the SqlStr field, so this method leaves the shared field untouched.
            Dim SqlStr As String
            Dim TempG As String
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                ' The temp table name is #tmpBrDend plus the current time formatted as
                ' ddMMyyyyhhmmss, where hh is the 12-hour clock. Two calls in the same second, or
                ' exactly twelve hours apart on the same day, therefore build the same name.
                TempG = "#tmpBrDend"
                TempG = TempG & Now.ToString("ddMMyyyyhhmmss")
                ' Per account type and currency: crvch and cramt count and sum crdr 1 to 3, drvch
                ' and dramt do the same for crdr 4 to 6, and each excludes vouchertype CVT.
                ' crdrvch adds the two counts, and crdrdiffamt is cramt minus dramt. Example:
                ' credits of 500 and 400 with one debit of 400 give crvch 2, cramt 900, drvch 1,
                ' dramt 400, crdrvch 3 and crdrdiffamt 500. The two constant columns of the inner
                ' query are not in the outer select list, so they do not reach the result.
                SqlStr = "select ab.code,ab.accountname,ab.currencycode,ab.crvch,ab.cramt,ab.dramt,ab.drvch,ab.crvch+ab.drvch as crdrvch,(cramt-dramt) as crdrdiffamt "
                ' SELECT INTO creates and fills the temp table in one statement; the select built
                ' below reads the rows back.
                SqlStr = SqlStr & " into " & TempG
                SqlStr = SqlStr & " from  " & _
                                  "(select a.code,a.accountname,a.currencycode," & _
                                  "(select isnull(count(d.amount),0) from dailytransactions d,accounts am where d.acno=am.acno and d.actype=a.code and a.currencycode=am.currencycode " & _
                                  "and d.crdr in (1,2,3) and d.vouchertype<>" & VoucherTypeEnum.CVT & " and d.status = 0 and d.type > 0 and d.type < 26 " & _
                                  "and d.amount<>0 and  d.authorised=1 and isnull(d.fritransindicator, 0) < 2 " & _
                                  BrCd & ")  as crvch," & _
                                  "(select isnull(sum(d.amount),0) from dailytransactions d ,accounts am where d.acno=am.acno and d.actype=a.code and a.currencycode=am.currencycode " & _
                                  "and d.crdr in (1,2,3)  and d.vouchertype<>" & VoucherTypeEnum.CVT & " and IsNull(d.status,0)=0 and d.Type > 0 And d.Type < 26 " & _
                                  "and d.amount<>0 and d.authorised=1 and isnull(d.fritransindicator, 0) < 2 " & _
                                  BrCd & ") as cramt," & _
                                  "(select isnull(count(d.amount),0) from dailytransactions d ,accounts am where d.acno=am.acno and d.actype=a.code and a.currencycode=am.currencycode " & _
                                  "and d.crdr in (4,5,6) and d.vouchertype<>" & VoucherTypeEnum.CVT & " and d.status = 0 and d.type > 0 and d.type < 26 " & _
                                  "and d.amount<>0 and  d.authorised=1 and isnull(d.fritransindicator, 0) < 2 " & _
                                  BrCd & ")  as drvch," & _
                                  "(select isnull(sum(d.amount),0) from dailytransactions d,accounts am where d.acno=am.acno and d.actype=a.code and a.currencycode=am.currencycode " & _
                                  "and d.crdr in (4,5,6) and d.vouchertype<>" & VoucherTypeEnum.CVT & " and IsNull(d.status,0)=0 and d.Type > 0 And d.Type < 26 " & _
                                  "and d.amount<>0 and d.authorised=1 and isnull(d.fritransindicator, 0) < 2 " & _
                                  BrCd & ") as dramt,0 as crdrtotalv,0.2525 as crdrtotalamt " & _
                                  "from accounttype a,dailytransactions d1,accounts b where d1.acno=b.acno and a.code=d1.actype and a.currencycode=b.currencycode and IsNull(d1.status,0)=0 and d1.authorised=1 and d1.type>0 and d1.type<26 and d1.crdr>0 and d1.crdr<7 " & _
                                  "and isnull(d1.fritransindicator,0)<1 and d1.amount<>0 "
                ' The outer rows use the same branch as the subqueries, so with a branch set, a
                ' type and currency appear only when that branch has at least one qualifying row
                ' with FriTransIndicator below 1.
                If pBranchId > 0 And pBranchId <> 9999 Then
                    SqlStr = SqlStr & " and d1.branchcode=" & pBranchId
                End If
                SqlStr = SqlStr & " group by a.code,a.accountname,a.currencycode)ab order by ab.code,ab.currencycode"
                ' A SQL Server local temp table is visible only to the session that created it, so
                ' the read below finds it only when OpenDataTable runs on the same session as this
                ' ExecuteQuery.
                ExecuteQuery(SqlStr, False, 180)
                SqlStr = " select * from " & TempG & " order by code,currencycode  "

            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then


                ' Oracle runs the same aggregation directly, without a temp table.
                SqlStr = "select ab.code,ab.accountname,ab.currencycode,ab.crvch,ab.cramt,ab.dramt,ab.drvch,ab.crvch+ab.drvch as crdrvch,(cramt-dramt) as crdrdiffamt " _
                        & "from " & _
                        "(select a.code,a.accountname,a.currencycode," & _
                        "(select nvl(count(d.amount),0) from dailytransactions d,accounts am where d.acno=am.acno and d.actype=a.code and a.currencycode=am.currencycode and d.crdr in (1,2,3) " & _
                        "and d.vouchertype<>" & VoucherTypeEnum.CVT & " and d.status = 0 and d.type > 0 and d.type < 26 and d.amount<>0 and  d.authorised=1 and nvl(d.fritransindicator, 0) < 2 " & _
                        BrCd & ")  as crvch," & _
                        "(select nvl(sum(d.amount),0) from dailytransactions d ,accounts am where d.acno=am.acno and d.actype=a.code and a.currencycode=am.currencycode and d.crdr in (1,2,3)  " & _
                        "and d.vouchertype<>" & VoucherTypeEnum.CVT & " and nvl(d.status,0)=0 and d.Type > 0 And d.Type < 26 and d.amount<>0 and d.authorised=1 and nvl(d.fritransindicator, 0) < 2 " & _
                        BrCd & ") as cramt," & _
                        "(select nvl(count(d.amount),0) from dailytransactions d ,accounts am where d.acno=am.acno and d.actype=a.code and a.currencycode=am.currencycode and d.crdr in (4,5,6) " & _
                        "and d.vouchertype<>" & VoucherTypeEnum.CVT & " and d.status = 0 and d.type > 0 and d.type < 26 and d.amount<>0 and  d.authorised=1 and nvl(d.fritransindicator, 0) < 2 " & _
                        BrCd & ")  as drvch," & _
                        "(select nvl(sum(d.amount),0) from dailytransactions d,accounts am where d.acno=am.acno and d.actype=a.code and a.currencycode=am.currencycode and d.crdr in (4,5,6) " & _
                        "and d.vouchertype<>" & VoucherTypeEnum.CVT & " and nvl(d.status,0)=0 and d.Type > 0 And d.Type < 26 and d.amount<>0 and d.authorised=1 and nvl(d.fritransindicator, 0) < 2 " & _
                        BrCd & ") as dramt,0 as crdrtotalv,0.2525 as crdrtotalamt " & _
                        "from accounttype a,dailytransactions d1,accounts b where d1.acno=b.acno and a.code=d1.actype and a.currencycode=b.currencycode and nvl(d1.status,0)=0 and d1.authorised=1 and d1.type>0 " & _
                        "and d1.type<26 and d1.crdr>0 and d1.crdr<7 and nvl(d1.fritransindicator,0)<1 and d1.amount<>0 "
                If pBranchId > 0 And pBranchId <> 9999 Then
                    SqlStr = SqlStr & " and d1.branchcode=" & pBranchId
                End If
                SqlStr = SqlStr & " group by a.code,a.accountname,a.currencycode)ab order by ab.code,ab.currencycode"

            End If
            rsData = OpenDataTable(SqlStr, TableName, True)
            ' rsTotCrDr is assigned before the second query runs, so it stays set even if that
            ' query fails.
            rsTotCrDr = rsData

            ' First half of rsOpCashCrDr, one ind 1 row per currency. opcash is the opening
            ' balance of the accounts row for the code-1 type's GL account in that currency, or 0
            ' when there is none. crdrcash, crdrclrg and crdrtrfr sum crdr 1, 2 and 3, each with a
            ' matching Count column. cashierbal sums opening plus credit minus debit over that
            ' currency's cashiers. Only the cash pair excludes vouchertype CVT, and every
            ' transaction filter here requires FriTransIndicator below 1.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                ' The opcash subquery must return at most one row; if several accounts rows match,
                ' the database raises an error, which is rethrown.
                SqlStr = "select 1 as ind,c.code as curr, opcash=isnull((select " & _
                              "isnull(a2.openingbalance,0) from accounttype a1,accounts a2 where a1.code=1 " & _
                              "and a1.currencycode=c.code and a1.glaccountnumber=a2.acno" & BrCdJ1 & "),0), " & _
                              "crdrcash=(select isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a Where d.vouchertype<>" & VoucherTypeEnum.CVT & " and d.AcNo = a.AcNo " & _
                              "And d.AcType = a.AcType And d.CrDr = 1 And d.Authorised = 1 And d.Status = 0 " & BrCd & _
                              " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code ),crdrcashCount=(select isnull(Count(d.amount),0) as amount from dailytransactions d,accounts a Where d.vouchertype<>" & VoucherTypeEnum.CVT & " and d.AcNo = a.AcNo " & _
                              "And d.AcType = a.AcType And d.CrDr = 1 And d.Authorised = 1 And d.Status = 0 " & BrCd & _
                              " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code )," & _
                              " crdrclrg=(select " & _
                              "isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 2 " & _
                              "And d.Authorised = 1 And d.Status = 0" & BrCd & _
                              " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code )," & _
                              "crdrclrgCount=(select " & _
                              "isnull(Count(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 2 " & _
                              "And d.Authorised = 1 And d.Status = 0" & BrCd & _
                              " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code )," & _
                              " crdrtrfr=(select " & _
                              "isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 3 " & _
                              "And d.Authorised = 1 And d.Status = 0" & BrCd & _
                              " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code )," & _
                              "crdrtrfrCount=(select " & _
                              "isnull(Count(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 3 " & _
                              "And d.Authorised = 1 And d.Status = 0" & BrCd & _
                              " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code ), " & _
                              " cashierbal=isnull((select sum((isnull(openingbalance, 0) + isnull(credit, 0) " & _
                              "- isnull(debit, 0))) From cashier where currencycode=c.code " & BrCdJ2 & "),0) "
                SqlStr = SqlStr & " from currency c "
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                SqlStr = "select 1 as ind,c.code as curr, nvl((select nvl(a2.openingbalance,0) from accounttype a1,accounts a2 where a1.code=1  and a1.currencycode=c.code and a1.glaccountnumber=a2.acno" & BrCdJ1 & "),0) as opcash, " & _
                         " (select nvl(sum(d.amount),0) as amount from dailytransactions d,accounts a " & _
                         " Where d.vouchertype<>" & VoucherTypeEnum.CVT & " and  d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 1 And d.Authorised = 1 And  d.Status = 0 " & BrCd & _
                         " and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1  and a.currencycode=c.code ) as crdrcash," & _
                         "(select nvl(count(d.amount),0) from dailytransactions d,accounts a Where d.vouchertype<>" & VoucherTypeEnum.CVT & " and d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 1 And d.Authorised = 1 And d.Status = 0 " & BrCd & _
                         " and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1 and a.currencycode=c.code ) as crdrcashCount," & _
                         " (select nvl(sum(d.amount),0) as amount from  dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And  d.CrDr = 2 And d.Authorised = 1 " & _
                         "And d.Status = 0" & BrCd & _
                         " and d.type>0 and  d.type<26 and nvl(d.fritransindicator,0)<1 and a.currencycode=c.code ) as crdrclrg," & _
                         " (select nvl(count(d.amount),0) from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 2 And d.Authorised = 1 And d.Status = 0" & BrCd & _
                         " and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1 and a.currencycode=c.code ) as crdrclrgCount," & _
                         " (select nvl(sum(d.amount),0) as amount from dailytransactions d,accounts a Where  d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 3 And d.Authorised = 1 " & _
                         "And  d.Status = 0" & BrCd & _
                         " and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1  and a.currencycode=c.code ) as crdrtrfr," & _
                         " (select nvl(count(d.amount),0) from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 3 And d.Authorised = 1 And d.Status = 0" & BrCd & _
                         " and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1 and a.currencycode=c.code ) as crdrtrfrCount," & _
                         "nvl((select sum((nvl(openingbalance, 0) +  nvl(credit, 0) - nvl(debit, 0))) From cashier where currencycode=c.code " & BrCdJ2 & "),0) cashierbal" & _
                         " from currency c "

            End If

            ' With a specific branch, the ind 1 statement is rebuilt and replaces the one above:
            ' opcash then comes from branchglpl for that branch and the currency's code-1 GL
            ' account, instead of from accounts. Example: pBranchId 0 reads
            ' accounts.openingbalance, while pBranchId 7 reads branchglpl where branchcode is 7.
            ' The other columns keep the same text as above.
            If pBranchId > 0 And pBranchId <> 9999 Then
                If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                    SqlStr = "select 1 as ind,c.code as curr, opcash=isnull((select " & _
                                  "isnull(a1.openingbalance,0) from branchglpl a1 where  a1.branchcode=" & pBranchId & _
                                  " and a1.acno=(select glaccountnumber from accounttype a2 where a2.code=1 and a2.currencycode=c.code)" & _
                                  "),0), " & _
                                  " crdrcash=(select isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a Where d.vouchertype<>" & VoucherTypeEnum.CVT & " and d.AcNo = a.AcNo " & _
                                  "And d.AcType = a.AcType And d.CrDr = 1 And d.Authorised = 1 And d.Status = 0 " & BrCd & _
                                  " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code ),crdrcashCount=(select isnull(Count(d.amount),0) as amount from dailytransactions d,accounts a Where d.vouchertype<>" & VoucherTypeEnum.CVT & " and d.AcNo = a.AcNo " & _
                                  "And d.AcType = a.AcType And d.CrDr = 1 And d.Authorised = 1 And d.Status = 0 " & BrCd & _
                                  " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code )," & _
                                  " crdrclrg=(select " & _
                                  "isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 2 " & _
                                  "And d.Authorised = 1 And d.Status = 0" & BrCd & _
                                  " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code )," & _
                                  "crdrclrgCount=(select " & _
                                  "isnull(Count(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 2 " & _
                                  "And d.Authorised = 1 And d.Status = 0" & BrCd & _
                                  " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code )," & _
                                  " crdrtrfr=(select " & _
                                  "isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 3 " & _
                                  "And d.Authorised = 1 And d.Status = 0" & BrCd & _
                                  " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code )," & _
                                  "crdrtrfrCount=(select " & _
                                  "isnull(Count(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 3 " & _
                                  "And d.Authorised = 1 And d.Status = 0" & BrCd & _
                                  " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code ), " & _
                                  " cashierbal=isnull((select sum((isnull(openingbalance, 0) + isnull(credit, 0) " & _
                                  "- isnull(debit, 0))) From cashier where currencycode=c.code " & BrCdJ2 & "),0) " & _
                                  "from currency c "
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    SqlStr = "select 1 as ind,c.code as curr,nvl((select nvl(a1.openingbalance,0) from branchglpl a1 where  a1.branchcode=" & pBranchId & " and a1.acno=(select glaccountnumber from " & _
                            " accounttype a2 where a2.code=1 and a2.currencycode=c.code)),0) as opcash, " & _
                            "(select nvl(sum(d.amount),0) as amount from dailytransactions d,accounts a " & _
                             " Where d.vouchertype<>" & VoucherTypeEnum.CVT & " and d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 1 And d.Authorised = 1  And d.Status = 0 " & BrCd & _
                             " and d.type>0 and d.type<26 and  nvl(d.fritransindicator,0)<1 and a.currencycode=c.code ) as crdrcash," & _
                             " (select nvl(count(d.amount),0) from dailytransactions d,accounts a Where d.vouchertype<>" & VoucherTypeEnum.CVT & " and d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 1 And d.Authorised = 1 And d.Status = 0 " & BrCd & _
                             " and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1 and a.currencycode=c.code ) as crdrcashCount," & _
                             " (select nvl(sum(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 2 And d.Authorised = 1  And d.Status = 0" & BrCd & _
                             " and d.type>0 and d.type<26 and  nvl(d.fritransindicator,0)<1 and a.currencycode=c.code ) as crdrclrg," & _
                             " (select nvl(count(d.amount),0) from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 2 And d.Authorised = 1 And d.Status = 0" & BrCd & _
                             " and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1 and a.currencycode=c.code ) as crdrclrgCount," & _
                             " (select nvl(sum(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 3 And d.Authorised = 1  And d.Status = 0" & BrCd & _
                             " and d.type>0 and d.type<26 and  nvl(d.fritransindicator,0)<1 and a.currencycode=c.code ) as crdrtrfr," & _
                             " (select nvl(count(d.amount),0) from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 3 And d.Authorised = 1 And d.Status = 0" & BrCd & _
                             " and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1 and a.currencycode=c.code ) as crdrtrfrCount," & _
                             " nvl((select sum((nvl(openingbalance, 0) + nvl(credit, 0) - nvl(debit, 0))) From  cashier where currencycode=c.code " & BrCdJ2 & "),0) as cashierbal " & _
                             " from currency c"
                End If
            End If
            ' UNION ALL appends the debit rows. Column names come from the first half, so
            ' crdrcash, crdrclrg and crdrtrfr hold crdr 1, 2 and 3 sums in ind 1 rows and crdr 4,
            ' 5 and 6 sums in ind 2 rows.
            SqlStr = SqlStr & " UNION ALL "

            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                ' In the ind 2 row, opcash and cashierbal are fixed at 0, so each currency's
                ' opening cash and cashier balance appear only once, on its ind 1 row.
                SqlStr = SqlStr & "select 2 as ind,c.code as curr, 0 as opcash" & ", " & _
                       "crdrcash=(select isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a Where d.vouchertype<>" & VoucherTypeEnum.CVT & _
                       " and d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 4 And d.Authorised = 1 And d.Status = 0" & BrCd & _
                       " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code ),crdrcashCount=(select isnull(Count(d.amount),0) as amount from dailytransactions d,accounts a Where d.vouchertype<>" & VoucherTypeEnum.CVT & _
                       " and d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 4 And d.Authorised = 1 And d.Status = 0" & BrCd & _
                       " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code ), " & _
                       "crdrclrg=(select " & _
                       "isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 5 And d.Authorised = 1 And d.Status = 0" & BrCd & _
                       " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code )," & _
                       "crdrclrgCount=(select " & _
                       "isnull(Count(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 5 And d.Authorised = 1 And d.Status = 0" & BrCd & _
                       " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code ), " & _
                       " crdrtrfr=(select " & _
                       "isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 6 And d.Authorised = 1 And d.Status = 0" & BrCd
                SqlStr = SqlStr & " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code )," & _
                       "crdrtrfrCount=(select " & _
                       "isnull(Count(d.amount),0) as amount from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 6 And d.Authorised = 1 And d.Status = 0" & BrCd & _
                       " and d.type>0 and d.type<26 and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code ), " & _
                       " 0 as cashierbal"
                SqlStr = SqlStr & " from currency c "
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                SqlStr = SqlStr & "select 2 as ind,c.code as curr, 0 as opcash,(select nvl(sum(d.amount),0) as " & _
                         " amount from dailytransactions d,accounts a" & _
                         " Where d.vouchertype<>" & VoucherTypeEnum.CVT & " and d.AcNo =  a.AcNo And d.AcType = a.AcType And d.CrDr = 4 And d.Authorised = 1 And d.Status = 0" & BrCd & _
                         " and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1 and  a.currencycode=c.code )  as crdrcash ,(select nvl(count(d.amount),0) from dailytransactions d,accounts a" & _
                         " Where d.vouchertype<> " & VoucherTypeEnum.CVT & " and d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 4 And d.Authorised = 1 And d.Status = 0 " & BrCd & _
                         " and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1 and a.currencycode=c.code ) as crdrcashCount ," & _
                         " (select nvl(sum(d.amount),0) as amount from  dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And  d.CrDr = 5 And d.Authorised = 1 And d.Status = 0" & BrCd & _
                         " and d.type>0 and  d.type<26 and nvl(d.fritransindicator,0)<1 and a.currencycode=c.code ) as crdrclrg,(select nvl(count(d.amount),0) from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 5 And d.Authorised = 1 And d.Status = 0" & BrCd & _
                         " and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1 and a.currencycode=c.code ) as crdrclrgCount, " & _
                         " (select nvl(sum(d.amount),0) as amount from dailytransactions d,accounts a Where  d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 6 And d.Authorised = 1 And  d.Status = 0" & BrCd
                SqlStr = SqlStr & " and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1  and a.currencycode=c.code ) crdrtrfr, (select nvl(Count(d.amount),0) from dailytransactions d,accounts a Where d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 6 And d.Authorised = 1 And d.Status = 0" & BrCd & _
                         " and d.type>0 and d.type<26 and nvl(d.fritransindicator,0)<1 and a.currencycode=c.code ) crdrtrfrCount, " & _
                         " 0 as cashierbal"
                SqlStr = SqlStr & " from currency c "
            End If
            ' Sorting by curr and then ind puts each currency's credit row directly before its
            ' debit row. Example: two currencies give four rows, credit then debit for the first
            ' and then for the second.
            SqlStr = SqlStr & " order by curr,ind"
            rsData = OpenDataTable(SqlStr, TableName, True)
            rsOpCashCrDr = rsData
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcTypeCurrencyWiseTotal", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Per-currency form of the account-number split used for FENMELIO in CheckTBtally: type-1
    ''' accounts whose number ends in six digits below 50000 go to totcr, the rest go to totdr, and
    ''' totdf adds the two. Currencies with neither total above 0 are left out.
    ''' </summary>
    Public Function CheckCurrencyWiseTBTally() As DataTable
        'Check Trail balance tally 
        Try
            Dim strSql As String
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                strSql = "select ab.currencycode,ab.totcr,ab.totdr,totdf=ab.totcr+ab.totdr"
                strSql = strSql & " from (select c.code as currencycode,"
                ' SQL Server takes the last six characters with right(convert(varchar, acno), 6).
                ' Example: an acno ending in 049999 compares as 49999 and goes to totcr, while one
                ' ending in 050000 goes to totdr.
                strSql = strSql & " totcr = isnull((select sum(convert(numeric(20, 4), isnull(g.clearbalance, 0))) + sum(convert(numeric(20, 4), isnull(g.pendingclg, 0))) from glpl g, accounts a where a.actype = 1 and right(convert(varchar, g.acno), 6) < 50000 and g.acno = a.acno and a.currencycode=c.code),0),"
                strSql = strSql & " totdr = isnull((select sum(convert(numeric(20, 2), isnull(g.clearbalance, 0))) + sum(convert(numeric(20, 2), isnull(g.pendingclg, 0))) from glpl g, accounts a where a.actype = 1 and right(convert(varchar, g.acno), 6) >= 50000 and g.acno = a.acno and a.currencycode=c.code and a.currencycode=c.code),0) from currency c)ab Where ab.totcr > 0 Or ab.totdr > 0 "

            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSql = "select ab.currencycode,ab.totcr,ab.totdr,ab.totcr+ab.totdr totdf"
                strSql = strSql & " from (select c.code as currencycode,"
                ' Oracle casts acno to varchar2(13) and takes the last six characters with substr
                ' and -6. Currency codes are compared through UPPER, so case differences still
                ' match.
                strSql = strSql & "  nvl((select sum(cast(nvl(g.clearbalance, 0) as number(20, 4))) + sum(cast(nvl(g.pendingclg, 0) as number(20, 4))) from glpl g, accounts a where a.actype = 1 and substr(cast(g.acno as varchar2(13)), -6) < 50000 and g.acno = a.acno and UPPER(a.currencycode)=UPPER(c.code)),0) totcr ,"
                strSql = strSql & "  nvl((select sum(cast(nvl(g.clearbalance, 0) as number(20, 4))) + sum(cast(nvl(g.pendingclg, 0) as number(20, 4))) from glpl g, accounts a where a.actype = 1 and substr(cast(g.acno as varchar2(13)), -6) >= 50000 and g.acno = a.acno and UPPER(a.currencycode)=UPPER(c.code)),0) totdr " _
                        & " from currency c)ab Where ab.totcr > 0 Or ab.totdr > 0 "
            End If
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckCurrencyWiseTBTally", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists teller GL accounts whose balance is not zero. CashierAccounts maps each cashier user
    ''' to a teller GL account, and users whose code appears in atmdetails are skipped. The first
    ''' half reads clearbalance from glpl and the second from accountmaster; they are joined with
    ''' UNION ALL, so an account found in both appears twice. A null balance counts as 0 and is not
    ''' listed, so an empty table means every such balance is zero.
    ''' </summary>
    Public Function CheckTellerGLAcClosingBalance() As DataTable
        'Check Teller GL Account closing balance
        Try
            Dim strSql As String
            strSql = "select a.acno,a.name,a.currencycode,g.clearbalance,u.alphacode,u.name as username " & _
                     " from users u,accounts a,glpl g,CashierAccounts ca Where ca.CashierId=u.Code and ca.tellerglacno = a.Acno And a.Acno = g.Acno " & _
                     " and " & GetIsNullForSQL() & " (g.clearbalance,0)<>0 and u.code not in (select code from atmdetails) "
            strSql = strSql & " union all "
            strSql = strSql & "select a.acno,a.name,a.currencycode,g.clearbalance,u.alphacode,u.name as username " & _
                     " from users u,accounts a,accountmaster g,CashierAccounts ca Where ca.CashierId=u.Code and ca.tellerglacno = a.Acno And a.Acno = g.Acno " & _
                     " and " & GetIsNullForSQL() & "(g.clearbalance,0)<>0 and u.code not in (select code from atmdetails) "
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckTellerGLAcClosingBalance", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists branch GL rows with accountnature CITA and a non-zero closing balance (null counts as
    ''' 0), with branch code and name and account details, ordered by branch. A pBranchCode above 0
    ''' limits the list to that branch, while 0 or less covers all branches. Unlike
    ''' GetAcTypeCurrencyWiseTotal, 9999 gets no special treatment here. An empty table means every
    ''' such balance in scope is zero.
    ''' </summary>
    Public Function CheckCashInTransitAcClBalToZero(ByVal pBranchCode As Long) As DataTable
        'Check closing balance of Cash in Transit A/c should be zero
        Try
            Dim strSql As String
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                ' The two dialect texts differ only in isnull versus nvl.
                strSql = "select b.code as brcode,b.name as brname,a.acno,a.name,a.currencycode,bg.closingbalance from accounts a,branchglpl bg,branchmaster b " & _
                        "where a.acno=bg.acno and bg.branchcode=b.code and bg.accountnature=" & AccountNatureEnum.CITA & " and isnull(bg.closingbalance,0)<>0 "
                If pBranchCode > 0 Then
                    strSql = strSql & " and bg.branchcode=" & pBranchCode
                End If
                strSql = strSql & " order by bg.branchcode"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSql = "select b.code as brcode,b.name as brname,a.acno,a.name,a.currencycode,bg.closingbalance from accounts a,branchglpl bg,branchmaster b " & _
                        "where a.acno=bg.acno and bg.branchcode=b.code and bg.accountnature=" & AccountNatureEnum.CITA & " and nvl(bg.closingbalance,0)<>0 "
                If pBranchCode > 0 Then
                    strSql = strSql & " and bg.branchcode=" & pBranchCode
                End If
                strSql = strSql & " order by bg.branchcode"
            End If
            Return OpenDataTable(strSql, "CashInTransit", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckCashInTransitAcCLBalToZero", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Reads banknature from bankparameters. A DBNull result gives 0, and an Object of Nothing
    ''' also converts to 0 on return. Any other value is converted implicitly to Int16, so a
    ''' non-numeric value throws and is rethrown through LANVOVEXError.
    ''' </summary>
    Private Function getBankNature() As Int16
        Try
            Dim vbk As Object
            ' bankparameters is read afresh on each call; CheckTBtally calls this once, in
            ' whichever dialect branch runs.
            vbk = ExecuteScalar("select banknature from bankparameters", True)
            If IsDBNull(vbk) = False Then
                Return vbk
            Else
                Return 0
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getBankNature", gModuleName, True)
        End Try
    End Function

End Class
