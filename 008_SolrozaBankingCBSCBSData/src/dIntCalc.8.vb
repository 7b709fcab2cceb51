' Builds two SQL query texts without running them. Each query returns one row per account of a
' given account type, account-number range and branch or branch range, with that account's lowest
' balance over a period as crProduct and the credit rate that amount falls under. The inherited
' DBType selects the dialect: Oracle (WITH clauses, NVL, (+) outer joins, rownum) or the other
' (ISNULL, TOP, ANSI joins, correlated subqueries). Dates, account numbers, type and branch codes
' are written into the text as literals. Dates are formatted through usCulture with
' SQLDATEFORMAT(False), through GetDateStringForSQL, or with a fixed dd-MMM-yyyy pattern.
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient
Partial Public Class dIntCalc
    Inherits DataCommon

    ''' <summary>
    ''' Returns the query for a single branch. Each row carries Auto fixed at 1, the period bounds
    ''' as text, MonthId from the month of dtMinProdDay and ProductDays as the number of days in the
    ''' month of dtMaxProdDay. For example, 1 Feb 2024 to 29 Feb 2024 gives MonthId 2 and
    ''' ProductDays 29. Only accounts opened before dtMinProdDay are included, and only those with a
    ''' status other than 9 and a crinterestappldate (or opening date when that is null) before
    ''' dtMinProdDay.
    ''' </summary>
    Public Function GenerateSqlForSBInt(ByVal shtActype As Short, ByVal dtMinProdDay As Date, ByVal dtMaxProdDay As Date, ByVal dblFromAcno As Double, ByVal dblToAcno As Double, ByVal dtCalcDate As Date, ByVal intBranchCode As Integer) As String

        Try
            '2016-11-03
            Dim strSQL As String
            Dim strSQLInline1 As String
            ' In the Oracle branch the balance candidates come from two common table expressions
            ' placed before the main select. inline2 holds opening balances dated after
            ' dtMaxProdDay, ordered by trndate, and is used only when the period has no balance
            ' rows for an account.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' inline1 gathers the candidate balances: the closing balance on the first day,
                ' plus opening and closing balances from the second day through the last. The
                ' opening balance of the first day is left out. These dd-MMM-yyyy literals use the
                ' usCulture, as the rest of the query does.
                strSQLInline1 = " with inline1 as ( select acno,closingBalance as balance  from balances b" _
                              & " where trndate  between '" & DateAdd(DateInterval.Day, 1, dtMinProdDay).ToString("dd-MMM-yyyy", usCulture) & "' and '" & dtMaxProdDay.ToString("dd-MMM-yyyy", usCulture) & "'" _
                              & " and  b.acno  between " & dblFromAcno & "  and " & dblToAcno _
                              & " union all  select acno,openingbalance as balance  from balances b where trndate between '" & DateAdd(DateInterval.Day, 1, dtMinProdDay).ToString("dd-MMM-yyyy", usCulture) & "' and '" & dtMaxProdDay.ToString("dd-MMM-yyyy", usCulture) & "'" _
                              & " and b.acno   between " & dblFromAcno & "  and " & dblToAcno _
                              & " union  all select acno,closingBalance as balance from balances b where trndate = '" & dtMinProdDay.ToString("dd-MMM-yyyy", usCulture) & "' and  b.acno between " & dblFromAcno & "  and " & dblToAcno & " ), " _
                              & " inline2 as (select acno,openingbalance from balances b " _
                              & " where b.acno between " & dblFromAcno & "  and " & dblToAcno & " and  b.trndate > '" & dtMaxProdDay.ToString("dd-MMM-yyyy", usCulture) & "' order by b.trndate) "

                ' The two-slab CASE picks rate1 when crProduct is at most amount1, else rate2 when
                ' it is at most amount2. With amount1 10000 and amount2 50000, a crProduct of 8000
                ' gets rate1, 20000 gets rate2, and 60000 gets null because the CASE has no ELSE.
                ' CrRate is also null when no pattern row was joined.
                strSQL = strSQLInline1 _
                       & " select a.Auto,a.Acno,a.IntFromDate,a.IntToDate,am.CrPattern,'" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' as productdate,a.Monthid," _
                       & "   a.Productdays,a.crProduct,  " _
                       & " case when a.crproduct <= c.amount1 then rate1" _
                       & " when    a.crproduct <= c.amount2 then c.rate2" _
                       & " end as CrRate " _
                       & " from( select 1 as auto, a.acno,'" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' as IntFromDate,'" & dtMaxProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' as IntToDate, " _
                       & " nvl(min(am.crpattern),0) as CrPattern,'" & dtCalcDate.ToString(SQLDATEFORMAT(False), usCulture) & "' as productdate, " & dtMinProdDay.Month & " as MonthId," _
                       & DateTime.DaysInMonth(dtMaxProdDay.Year, dtMaxProdDay.Month) & "  as ProductDays,"
                ' crProduct falls back in three steps. First comes the smallest inline1 balance
                ' for the account. If there is none, the first inline2 row for it (rownum < 2) is
                ' used. Failing that, it is the smallest account opening balance, with null
                ' counted as 0. Example: a closing balance of 5000 on the first day, then 4200 and
                ' 4700 later in the period, gives 4200.
                strSQL = strSQL & " NVL((select min(inline1 .balance) from inline1  where  inline1 .acno = a.acno)," _
                                & "NVL((select inline2.openingbalance from inline2 where inline2.acno = a.acno and  rownum < 2), " _
                                & " min(NVL(a.openingbalance,0))) ) as crProduct "
                ' The (+) joins keep accounts that have no balances rows. Because b1 is not
                ' limited by date, each account yields one joined row per balances row, and GROUP
                ' BY a.acno with MIN aggregates folds them back into one row. Pattern rows are
                ' then outer-joined by code, keeping those with startingdate on or before
                ' dtMinProdDay and endingdate on or after dtMaxProdDay. An account with no such
                ' pattern still appears, and one with several appears once per matching pattern
                ' row.
                strSQL = strSQL & "  from  accountmaster am ,accounts a ,balances b1 where a.acno=b1.acno(+)   and  a.acno=  am.acno  " _
                  & " and a.acno between " & dblFromAcno & "  and " & dblToAcno _
                  & " and a.openingdate < '" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' and a.status <> 9 " _
                  & " and NVL(am.crinterestappldate,a.openingdate) <'" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) _
                  & "' and a.actype= " & shtActype _
                  & " and a.branchcode=" & intBranchCode _
                  & " group by a.acno ) a" _
                  & " , accountmaster am" _
                  & " ,creditratepattern c " _
                  & " where a.acno =am.acno " _
                  & " and  am.crpattern=c.code(+)" _
                  & " and  c.startingdate(+) <=  '" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "'" _
                  & " and c.endingdate(+) >= '" & dtMaxProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "'"
            Else '2016-11-03
                ' The other dialect builds the same candidates in a correlated subquery per
                ' account: the minimum closing and minimum opening balance from the day after
                ' dtMinProdDay to dtMaxProdDay, plus the closing balance of dtMinProdDay. It then
                ' takes the smallest of these. MIN ignores the nulls from empty parts, so an
                ' account with no rows gets null and falls back to the TOP 1 opening balance after
                ' dtMaxProdDay, then to its opening balance or 0. Here b1 is joined only within
                ' the period. A pattern matches when dtMaxProdDay lies between its start and end
                ' dates.
                strSQL = " select a.Auto,a.Acno,a.IntFromDate,a.IntToDate,am.CrPattern,'" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' as productdate,a.Monthid," _
                     & "   a.Productdays,a.crProduct,  " _
                     & " case when a.crproduct <= c.amount1 then rate1" _
                     & " when    a.crproduct <= c.amount2 then c.rate2" _
                     & " end as CrRate " _
                     & " from( select 1 as auto, a.acno,'" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' as IntFromDate,'" & dtMaxProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' as IntToDate, " _
                     & " isnull(min(am.crpattern),0) as CrPattern,'" & dtCalcDate.ToString(SQLDATEFORMAT(False), usCulture) & "' as productdate, " & dtMinProdDay.Month & " as MonthId," _
                     & DateTime.DaysInMonth(dtMaxProdDay.Year, dtMaxProdDay.Month) & "  as ProductDays, " _
                     & "isnull(  (select min(minbal.balance) from(  " _
                     & "select min(closingBalance) as balance  from balances b" _
                     & " where trndate  between '" & DateAdd(DateInterval.Day, 1, dtMinProdDay).ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & dtMaxProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "'" _
                     & " and  b.acno =a.acno " _
                     & " union all  select min(openingbalance) as balance " _
                     & " from balances b where trndate between '" & DateAdd(DateInterval.Day, 1, dtMinProdDay).ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & dtMaxProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "'" _
                     & " and b.acno =a.acno" _
                     & " union all  select min(closingBalance) as balance from balances b where trndate = '" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' and  b.acno =a.acno" _
                     & ") minbal) " _
                     & ",isnull((select top 1 b.openingbalance from balances b " _
                     & " where b.acno = a.acno and  b.trndate > '" & dtMaxProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "'" _
                     & " order by b.trndate), " _
                     & " min(isnull(a.openingbalance,0)))) as crProduct  " _
                     & " from  accounts a left outer join balances b1 on " _
                     & " a.acno=b1.acno and " _
                     & " b1.trndate between '" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & dtMaxProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                     & "inner join accountmaster am on a.acno=  am.acno " _
                     & " where a.acno between " & dblFromAcno & "  and " & dblToAcno _
                     & " and a.openingdate < '" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' and a.status <> 9 " _
                     & " and isnull(am.crinterestappldate,a.openingdate) <'" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) _
                     & "' and a.actype= " & shtActype _
                     & " and a.branchcode=" & intBranchCode _
                     & " group by a.acno ) a" _
                     & "  inner join accountmaster am" _
                     & "   on a.acno =am.acno left outer join creditratepattern c on am.crpattern=c.code and '" & dtMaxProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' between   c.startingdate  AND c.endingdate "
            End If
            '2016-11-03
            Return strSQL
        Catch ex As Exception
            ' On failure the exception goes to basGen.LANVOVEXError with this method's name and
            ' gModuleName, and the exception it returns is thrown, so no query text reaches the
            ' caller.
            Throw basGen.LANVOVEXError(ex, "GenerateSqlForSBInt", gModuleName, True)

        End Try

    End Function

    ''' <summary>
    ''' Variant covering the branch range intFromBranch to intToBranch. MonthId and ProductDays are
    ''' taken directly from pRegMonth and pRegDays instead of from the calendar, so pRegMonth 5 and
    ''' pRegDays 32 appear as the literals 5 and 32 in every row. crProduct is graded across ten
    ''' amount slabs instead of two. Most date literals here go through GetDateStringForSQL(date,
    ''' False).
    ''' </summary>
    Public Function GenerateSqlForSBIntNepal(ByVal shtActype As Short _
                                             , ByVal dtMinProdDay As Date _
                                             , ByVal dtMaxProdDay As Date _
                                             , ByVal dblFromAcno As Double _
                                             , ByVal dblToAcno As Double _
                                             , ByVal dtCalcDate As Date _
                                             , ByVal intFromBranch As Integer _
                                             , ByVal intToBranch As Integer _
                                             , ByVal pRegYear As Integer _
                                             , ByVal pRegMonth As Byte _
                                             , ByVal pRegDays As Byte) As String

        Try
            Dim strSql As String

            ' The Oracle query outer-joins creditratepattern on code only. The date predicates on
            ' c carry no (+), so an account appears only when a pattern row of its code has
            ' startingdate strictly before and endingdate strictly after dtMaxProdDay, and it
            ' appears once per such row.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Here the WITH clause sits inside the derived table. inline1 takes closing
                ' balances from dtMinProdDay through dtMaxProdDay and opening balances only after
                ' dtMinProdDay, so the first day's opening balance is left out. inline2 exposes
                ' later opening balances under the name closingbalance as the fallback. The
                ' ten-slab CASE returns the first rate whose amount bound is not below crProduct:
                ' with amount1 1000 and amount2 10000, a crProduct of 2500 gets rate2, and a
                ' crProduct above amount10 gets null.
                strSql = " select a.Auto,a.Acno,a.IntFromDate,a.IntToDate,am.CrPattern,'" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' as productdate,a.Monthid," _
                          & "   a.Productdays,a.crProduct,  " _
                          & " case  " _
                          & " when a.crproduct <= c.amount1 then rate1  " _
                          & " when a.crproduct <= c.amount2 then rate2  " _
                          & " when a.crproduct <= c.amount3 then rate3  " _
                          & " when a.crproduct <= c.amount4 then rate4  " _
                          & " when a.crproduct <= c.amount5 then rate5  " _
                          & " when a.crproduct <= c.amount6 then rate6  " _
                          & " when a.crproduct <= c.amount7 then rate7  " _
                          & " when a.crproduct <= c.amount8 then rate8  " _
                          & " when a.crproduct <= c.amount9 then rate9  " _
                          & " when a.crproduct <= c.amount10 then rate10  " _
                          & " end as CrRate " _
                          & " from ( " _
                          & " WITH inline1 AS (SELECT acno,closingbalance AS balance " _
                          & " FROM balances b1 " _
                          & " WHERE b1.trndate BETWEEN '" & GetDateStringForSQL(dtMinProdDay, False) & "' and '" & GetDateStringForSQL(dtMaxProdDay, False) & "' " _
                          & " AND b1.acno  BETWEEN " & dblFromAcno & "  and " & dblToAcno _
                          & "  UNION ALL  SELECT acno,openingbalance AS balance " _
                          & " FROM balances b1 " _
                          & " WHERE b1.trndate > '" & GetDateStringForSQL(dtMinProdDay, False) & "' and b1.trndate <=  '" & GetDateStringForSQL(dtMaxProdDay, False) & "' " _
                          & " AND b1.acno  BETWEEN " & dblFromAcno & "  and " & dblToAcno _
                          & "), " _
                          & " inline2 as (SELECT  b1.acno, b1.openingbalance as closingbalance " _
                          & "FROM balances b1 " _
                          & " Where b1.acno  BETWEEN " & dblFromAcno & "  and " & dblToAcno _
                          & "  AND b1.trndate > '" & GetDateStringForSQL(dtMaxProdDay, False) & "' " _
                          & " ORDER BY b1.trndate )  select 1 as auto, a.acno,'" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' as IntFromDate,'" & dtMaxProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' as IntToDate, " _
                          & " nvl(min(am.crpattern),0) as CrPattern,'" & dtCalcDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" _
                          & " as productdate, " & pRegMonth & " as MonthId," & pRegDays & "  as ProductDays," _
                          & " NVL((select min(inline1.balance) from inline1 where inline1.acno=a.acno), " _
                          & " NVL((SELECT inline2.closingbalance FROM inline2 WHERE inline2.acno = a.acno and rownum<2), " _
                          & " MIN(NVL(a.openingbalance, 0)))) AS crproduct  " _
                          & " from  accountmaster am ,accounts a ,balances b1 " _
                          & " where a.acno=b1.acno(+) " _
                          & " and a.acno=  am.acno  and a.acno between " & dblFromAcno & "  and " & dblToAcno _
                          & " and a.openingdate < '" & GetDateStringForSQL(dtMinProdDay, False) & "' and a.status <> 9 " _
                          & " and NVL(am.crinterestappldate,a.openingdate) <'" & GetDateStringForSQL(dtMinProdDay, False) _
                          & "' and a.actype= " & shtActype _
                          & " and a.branchcode between " & intFromBranch _
                          & " and " & intToBranch _
                          & " group by a.acno ) a,accountmaster am ,creditratepattern c  " _
                          & "  where a.acno =am.acno" _
                          & " and am.crpattern=c.code(+)" _
                          & " and  c.startingdate < '" & GetDateStringForSQL(dtMaxProdDay, False) & "'" _
                          & " and c.endingdate > '" & GetDateStringForSQL(dtMaxProdDay, False) & "'"
            Else
                ' The rate comes from a scalar subquery per row. Among pattern rows of the
                ' account's code whose dates enclose dtMinProdDay, TOP 1 ordered by startingdate
                ' takes the earliest. An account with no such row is still returned, with a null
                ' crrate. crProduct is the smaller of the minimum closing and minimum opening
                ' balance from dtMinProdDay through dtMaxProdDay, including the first day's
                ' opening balance. With no rows it falls back to the latest closing balance before
                ' dtMaxProdDay, then to the opening balance or 0.
                strSql = " select a.Auto,a.Acno,a.IntFromDate,a.IntToDate,am.CrPattern,'" & dtMinProdDay.ToString(SQLDATEFORMAT(False), usCulture) & "' as productdate,a.Monthid," _
                          & "   a.Productdays,a.crProduct, " _
                          & " (select  top 1 case  " _
                          & " when a.crproduct <=  c.amount1 then rate1  " _
                          & " when a.crproduct <= c.amount2 then rate2  " _
                          & " when a.crproduct <=  c.amount3 then rate3  " _
                          & " when a.crproduct <= c.amount4 then rate4  " _
                          & " when a.crproduct <=   c.amount5 then rate5  " _
                          & " when a.crproduct <= c.amount6 then rate6  " _
                          & " when a.crproduct <=  c.amount7 then rate7  " _
                          & " when a.crproduct <= c.amount8 then rate8  " _
                          & " when a.crproduct <=  c.amount9 then rate9  " _
                          & " when a.crproduct <= c.amount10 then rate10  " _
                          & " end " _
                          & " from creditratepattern c" _
                          & " where  am.crpattern=c.code and(('" & GetDateStringForSQL(dtMinProdDay, False) & "' between c.startingdate " _
                          & " and c.endingdate) " _
                          & "  or ('" & GetDateStringForSQL(dtMinProdDay, False) & "' " _
                          & " between c.startingdate " _
                          & " and c.endingdate)) order by startingdate " _
                          & " ) crrate from ( select 1 as auto, a.acno,'" & GetDateStringForSQL(dtMinProdDay, False) & "' as IntFromDate,'" & GetDateStringForSQL(dtMaxProdDay, False) & "' as IntToDate, " _
                          & " isnull(min(am.crpattern),0) as CrPattern,'" & GetDateStringForSQL(dtCalcDate, False) & "'" _
                          & " as productdate, " & pRegMonth & " as MonthId," & pRegDays & "  as ProductDays, " _
                          & "isnull(  (select min(minbal.balance) from(  " _
                          & "select min(closingBalance) as balance  from balances b" _
                          & " where trndate  between '" & GetDateStringForSQL(dtMinProdDay, False) & "' and '" & GetDateStringForSQL(dtMaxProdDay, False) _
                          & "' and  b.acno =a.acno " _
                          & " union all  select min(openingbalance) as balance " _
                          & " from balances b where trndate between '" & GetDateStringForSQL(dtMinProdDay, False) & "' and '" & GetDateStringForSQL(dtMaxProdDay, False) _
                          & "' and b.acno =a.acno ) minbal) " _
                          & ",isnull((select top 1 b.closingBalance from balances b " _
                          & " where b.acno = a.acno and  b.trndate < '" & GetDateStringForSQL(dtMaxProdDay, False) & "'" _
                          & " order by b.trndate desc), " _
                          & " min(isnull(a.openingbalance,0)))) as crProduct  " _
                          & " from  accounts a left outer join balances b1 on " _
                          & " a.acno=b1.acno and " _
                          & " b1.trndate between '" & GetDateStringForSQL(dtMinProdDay, False) & "' and '" & GetDateStringForSQL(dtMaxProdDay, False) & "' " _
                          & "inner join accountmaster am on a.acno=  am.acno " _
                          & " where a.acno between " & dblFromAcno & "  and " & dblToAcno _
                          & " and a.openingdate < '" & GetDateStringForSQL(dtMinProdDay, False) & "' and a.status <> 9 " _
                          & " and isnull(am.crinterestappldate,a.openingdate) <'" & GetDateStringForSQL(dtMinProdDay, False) _
                          & "' and a.actype= " & shtActype _
                          & " and a.branchcode between " & intFromBranch _
                          & " and " & intToBranch _
                          & " group by a.acno ) a" _
                          & "  inner join accountmaster am " _
                          & " on a.acno =am.acno "
            End If

            Return strSql

        Catch ex As Exception
            ' Same error path as the single-branch method, tagged with this method's name.
            Throw basGen.LANVOVEXError(ex, "GenerateSqlForSBIntNepal", gModuleName, True)

        End Try
    End Function

End Class
