' Builds and runs per-branch daily summary queries over the occ and obc tables, returning one
' DataTable row per branchcode with totals for a given working date. Each method assembles a
' single SELECT where every amount column is a correlated subquery. That subquery sums rows of the
' same branch whose relevant date equals the working date, wrapped in nvl or isnull so that no
' matching rows gives 0. The SQL dialect and the filters come from DBType, and for occ also from
' getBankNature and the BankShortName application setting. The Hyn argument decides which amount
' column the purchase totals sum. The finished text goes to OpenDataTable under TableName, and any
' exception is rethrown through LANVOVEXError with the method name.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OracleClient
Imports System.Configuration
Imports iCBSEnums.Utilities
Imports System.Transactions

Partial Public Class dFriTrans
    Inherits DataCommon

    ''' <summary>
    ''' Returns branchcode, amtiss, amtrel, amtiprch and amtrprch for each branch present in occ,
    ''' plus amtrtn in every form except the Oracle one, so a caller reading amtrtn must allow for
    ''' its absence on Oracle. Rows come from grouping occ itself, so a branch with no occ rows at
    ''' all is missing from the result, while a branch with rows but no activity on WorkingDate gets
    ''' zeros. Rows with basetype 3 are left out of every column except amtrprch, whose subqueries
    ''' have no basetype test.
    ''' </summary>
    Public Function OccContra(ByVal WorkingDate As Date, ByVal Hyn As String) As DataTable
        Try
            Dim sql As String
            ' The checks run in this order: an Oracle connection wins regardless of bank nature or
            ' settings, then bank nature 11, then 17, then the BankShortName setting, then the
            ' default SQL Server text; getBankNature may be called up to twice on the way.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Oracle form, using "expression alias" columns. amtiss takes unrealised rows
                ' issued on the day outside status 8 and 9. amtrel adds rows realised on the day
                ' in any status but 8 or 9 to status 8 rows realised on the day whose occdate
                ' differs. Example on day D: 100 in status 7 realised D, 50 in status 8 issued
                ' earlier and realised D, and 30 in status 8 issued and realised on D give amtrel
                ' 150. Each half has its own nvl, so an empty half cannot turn the addition into
                ' null.
                sql = " select branchcode," _
            & "nvl((select nvl(sum(occamount), 0) from occ where o.branchcode = branchcode and occdate = '" & GetDateStringForSQL(WorkingDate, False) & "' and nvl(status, 0) not in (8,9) and realised = 0 and basetype <> 3), 0) amtiss, " _
            & "nvl((select nvl(sum(occamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & GetDateStringForSQL(WorkingDate, False) & "' and nvl(status, 0) not in (8,9) and basetype <> 3) + " _
            & "(select nvl(sum(occamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and occdate <> realisedate and nvl(status, 0) = 8 and basetype <> 3), 0) amtrel,"

                ' Left takes at most the first two characters, so any Hyn beginning with "WP" (for
                ' example "WPX") makes the purchase columns sum occamount, and any other value,
                ' including "W", sums purchaseamount. Left on Nothing returns an empty string, so
                ' a null Hyn goes to the Else.
                If Left(Hyn, 2) = "WP" Then
                    ' amtiprch adds unrealised rows purchased on the day outside status 8 and 9 to
                    ' unrealised status 8 rows purchased on the day whose occdate differs from
                    ' purchasedate. amtrprch splits purchased rows realised on the day the same
                    ' way and also requires realisedate <> purchasedate, so a row whose
                    ' realisedate equals its purchasedate, or has no purchasedate, never reaches
                    ' amtrprch.
                    sql = sql & "nvl((select nvl(sum(occamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & GetDateStringForSQL(WorkingDate, False) & "' and realised = 0 and nvl(status, 0) not in (8,9) and basetype <> 3) + " _
                & "(select nvl(sum(occamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & GetDateStringForSQL(WorkingDate, False) & "' and occdate <> purchasedate and realised = 0 and nvl(status, 0) = 8 and basetype <> 3), 0) amtiprch," _
                & "nvl((select nvl(sum(occamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & GetDateStringForSQL(WorkingDate, False) & "' and nvl(status, 0) not in (8,9) and ispurchased <> 0 And realisedate <> purchasedate) + " _
                & "(select nvl(sum(occamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & GetDateStringForSQL(WorkingDate, False) & "' and nvl(status, 0) = 8 and occdate <> realisedate and ispurchased <> 0 and realisedate <> purchasedate), 0) amtrprch  "
                Else
                    ' The filters match the "WP" branch exactly; only the summed column changes
                    ' from occamount to purchaseamount.
                    sql = sql & "nvl((select nvl(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & GetDateStringForSQL(WorkingDate, False) & "' and realised = 0 and nvl(status, 0) not in (8,9) and basetype <> 3) + " _
                & "(select nvl(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & GetDateStringForSQL(WorkingDate, False) & "' and occdate <> purchasedate and realised = 0 and nvl(status, 0) = 8 and basetype <> 3), 0) amtiprch ," _
                & "nvl((select nvl(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & GetDateStringForSQL(WorkingDate, False) & "' and nvl(status, 0) not in (8,9) and ispurchased <> 0 And realisedate <> purchasedate) + " _
                & "(select nvl(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & GetDateStringForSQL(WorkingDate, False) & "' and nvl(status, 0) = 8 and occdate <> realisedate and ispurchased <> 0 And realisedate <> purchasedate), 0) amtrprch "
                End If
                ' The outer occ only supplies the list of branches, since every amount comes from
                ' a correlated subquery; grouping gives one row per distinct branchcode, sorted by
                ' it.
                sql = sql & " from occ o group by o.branchcode order by o.branchcode "

            ElseIf getBankNature() = 11 Then
                ' SQL Server form for bank nature 11, with T-SQL "alias = expression" columns and
                ' dates from WorkingDate.ToString(SQLDATEFORMAT(False)). Unlike the Oracle text,
                ' amtiss has no realised = 0 test, and amtrel takes only status 7 rows realised on
                ' the day, with no occdate check and no status 8 half.
                sql = " select branchcode," &
            "amtiss = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and occdate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) not in (8,9)  and basetype <> 3), 0), " &
            "amtrel = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "'  and isnull(status, 0) = 7 and basetype <> 3), 0),"
                ' amtrtn sums rows returned on the day that are in status 10 with returned = 1.
                sql = sql & " amtrtn = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and returndate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) =10 and returned = 1 and basetype <> 3), 0),"
                If Left(Hyn, 2) = "WP" Then
                    ' The purchase columns here repeat the Oracle purchase filters one for one,
                    ' with isnull in place of nvl.
                    sql = sql & " amtiprch = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and realised = 0 and isnull(status, 0) not in (8,9) and basetype <> 3) + " _
                & "(select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and occdate <> purchasedate and realised = 0 and isnull(status, 0) = 8 and basetype <> 3), 0)," _
                & "amtrprch = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) not in (8,9) and ispurchased <> 0 And realisedate <> purchasedate) + " _
                & "(select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) = 8 and occdate <> realisedate and ispurchased <> 0 and realisedate <> purchasedate), 0) "
                Else
                    sql = sql & " amtiprch = isnull((select isnull(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and realised = 0 and isnull(status, 0) not in (8,9) and basetype <> 3) + " _
                & "(select isnull(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and occdate <> purchasedate and realised = 0 and isnull(status, 0) = 8 and basetype <> 3), 0)," _
                & "amtrprch = isnull((select isnull(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) not in (8,9) and ispurchased <> 0 And realisedate <> purchasedate) + " _
                & "(select isnull(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) = 8 and occdate <> realisedate and ispurchased <> 0 And realisedate <> purchasedate), 0) "
                End If
                sql = sql & " from occ o group by o.branchcode order by o.branchcode "

            ElseIf getBankNature() = 17 Then
                ' Bank nature 17 differs from nature 11 in three ways. amtiss excludes only status
                ' 9, so status 8 rows issued on the day count, but it requires realised = 0.
                ' amtrel requires occdate <> realisedate. amtrtn also picks up cancelled rows.
                sql = " select branchcode," &
            "amtiss = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and occdate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) not in (9) and realised = 0 and basetype <> 3), 0), " _
            & "amtrel = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and occdate <> realisedate and isnull(status, 0) = 7 and basetype <> 3), 0),"

                ' The parentheses keep the branch match and basetype <> 3 applied to both
                ' alternatives. Example: a 40 row returned on D in status 10 with returned = 1 and
                ' a 25 row in status 8 with canceldate D give amtrtn 65 for that branch.
                sql = sql & " amtrtn = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and ((returndate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) =10 and returned = 1) or (canceldate='" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) =8)) and basetype <> 3), 0),"
                If Left(Hyn, 2) = "WP" Then
                    sql = sql & " amtiprch = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and realised = 0 and isnull(status, 0) not in (8,9) and basetype <> 3) + " _
                & "(select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and occdate <> purchasedate and realised = 0 and isnull(status, 0) = 8 and basetype <> 3), 0)," _
                & "amtrprch = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) not in (8,9) and ispurchased <> 0 And realisedate <> purchasedate) + " _
                & "(select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) = 8 and occdate <> realisedate and ispurchased <> 0 and realisedate <> purchasedate), 0) "
                Else
                    sql = sql & " amtiprch = isnull((select isnull(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and realised = 0 and isnull(status, 0) not in (8,9) and basetype <> 3) + " _
                & "(select isnull(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and occdate <> purchasedate and realised = 0 and isnull(status, 0) = 8 and basetype <> 3), 0)," _
                & "amtrprch = isnull((select isnull(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) not in (8,9) and ispurchased <> 0 And realisedate <> purchasedate) + " _
                & "(select isnull(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) = 8 and occdate <> realisedate and ispurchased <> 0 And realisedate <> purchasedate), 0) "
                End If
                sql = sql & " from occ o group by o.branchcode order by o.branchcode "

            ElseIf (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "PMCB" Then
                ' The text built for this BankShortName value is identical, column for column, to
                ' the bank nature 11 text. Appending "" before ToUpper turns a missing setting
                ' into an empty string, so a missing key falls through to the default branch
                ' instead of throwing.
                sql = " select branchcode," &
            "amtiss = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and occdate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) not in (8,9) and basetype <> 3), 0), " _
            & "amtrel = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "'  and isnull(status, 0) = 7 and basetype <> 3), 0),"
                sql = sql & " amtrtn = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and returndate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) =10 and returned = 1 and basetype <> 3), 0),"
                If Left(Hyn, 2) = "WP" Then
                    sql = sql & " amtiprch = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and realised = 0 and isnull(status, 0) not in (8,9) and basetype <> 3) + " _
                & "(select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and occdate <> purchasedate and realised = 0 and isnull(status, 0) = 8 and basetype <> 3), 0)," _
                & "amtrprch = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) not in (8,9) and ispurchased <> 0 And realisedate <> purchasedate) + " _
                & "(select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) = 8 and occdate <> realisedate and ispurchased <> 0 and realisedate <> purchasedate), 0) "
                Else
                    sql = sql & " amtiprch = isnull((select isnull(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and realised = 0 and isnull(status, 0) not in (8,9) and basetype <> 3) + " _
                & "(select isnull(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and occdate <> purchasedate and realised = 0 and isnull(status, 0) = 8 and basetype <> 3), 0)," _
                & "amtrprch = isnull((select isnull(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) not in (8,9) and ispurchased <> 0 And realisedate <> purchasedate) + " _
                & "(select isnull(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) = 8 and occdate <> realisedate and ispurchased <> 0 And realisedate <> purchasedate), 0) "

                End If
                sql = sql & " from occ o group by o.branchcode order by o.branchcode "

            Else
                ' Default SQL Server form. amtiss keeps realised = 0 as on Oracle, but amtrel
                ' takes only status 7 rows realised on the day whose occdate differs. For example,
                ' a 100 row issued and realised on D counts in the Oracle amtrel but adds nothing
                ' here.
                sql = " select branchcode," &
            "amtiss = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and occdate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) not in (8,9) and realised = 0 and basetype <> 3), 0), " _
            & "amtrel = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and occdate <> realisedate and isnull(status, 0) = 7 and basetype <> 3), 0),"
                sql = sql & " amtrtn = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and returndate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) =10 and returned = 1 and basetype <> 3), 0),"
                If Left(Hyn, 2) = "WP" Then
                    sql = sql & " amtiprch = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and realised = 0 and isnull(status, 0) not in (8,9) and basetype <> 3) + " _
                    & "(select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and occdate <> purchasedate and realised = 0 and isnull(status, 0) = 8 and basetype <> 3), 0)," _
                    & "amtrprch = isnull((select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) not in (8,9) and ispurchased <> 0 And realisedate <> purchasedate) + " _
                    & "(select isnull(sum(occamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) = 8 and occdate <> realisedate and ispurchased <> 0 and realisedate <> purchasedate), 0) "

                Else
                    sql = sql & " amtiprch = isnull((select isnull(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and realised = 0 and isnull(status, 0) not in (8,9) and basetype <> 3) + " _
                    & "(select isnull(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and occdate <> purchasedate and realised = 0 and isnull(status, 0) = 8 and basetype <> 3), 0)," _
                    & "amtrprch = isnull((select isnull(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) not in (8,9) and ispurchased <> 0 And realisedate <> purchasedate) + " _
                    & "(select isnull(sum(purchaseamount), 0) from occ where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) = 8 and occdate <> realisedate and ispurchased <> 0 And realisedate <> purchasedate), 0) "

                End If
                sql = sql & " from occ o group by o.branchcode order by o.branchcode "

            End If

            ' By this point WorkingDate and Hyn are already folded into the text as literals, so
            ' the assembled string is the only query input passed on.
            OccContra = OpenDataTable(sql, TableName, True)
        Catch ex As Exception
            ' A failure is rethrown through LANVOVEXError with the method name, so no partial table is
            ' returned.
            Throw LANVOVEXError(ex, "OccContra", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns branchcode, amtiss, amtrel, amtiprch and amtrprch for each branch present in obc,
    ''' with no amtrtn column on either database. It chooses only between Oracle and SQL Server,
    ''' with no bank nature or setting check. Its status tests exclude only status 8, so status 9
    ''' rows are counted, and none of its columns filters on basetype.
    ''' </summary>
    Public Function ObcContra(ByVal WorkingDate As Date, ByVal Hyn As String) As DataTable
        Try
            Dim sql As String
            If (DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE) Then
                ' The amtiss inner sum has no nvl, so a branch with nothing dated on the day
                ' yields null there and the outer nvl makes it 0. amtrel follows the occ pattern:
                ' rows realised on the day outside status 8, plus status 8 rows realised on the
                ' day whose obcdate differs.
                sql = " select branchcode,nvl((select sum(goodsvalue) from obc where o.branchcode = branchcode and obcdate = '" & GetDateStringForSQL(WorkingDate, False) & "' and nvl(status, 0) <> 8 and isrealised = 0), 0) amtiss," _
                    & "nvl((select nvl(sum(goodsvalue), 0) from obc where o.branchcode = branchcode and realisedate = '" & GetDateStringForSQL(WorkingDate, False) & "' and nvl(status, 0) <> 8) + " _
                    & "(select nvl(sum(goodsvalue), 0) from obc where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and obcdate <> realisedate and nvl(status, 0) = 8), 0) amtrel , "

                If Left(Hyn, 2) = "WP" Then
                    ' A row enters amtiprch if either purchasedate or discountdate is the day; a
                    ' row both purchased and discounted that day still matches each subquery once,
                    ' not twice. The status 8 half also needs obcdate <> realisedate, so a status
                    ' 8 row with no realisedate compares as unknown and is left out.
                    sql = sql & " nvl((select nvl(sum(goodsvalue), 0) from obc where o.branchcode = branchcode and (purchasedate = '" & GetDateStringForSQL(WorkingDate, False) & "' or discountdate = '" & GetDateStringForSQL(WorkingDate, False) & "') and nvl(status, 0) <> 8) " _
                    & "            + (select nvl(sum(goodsvalue), 0) from obc where o.branchcode = branchcode and (purchasedate = '" & GetDateStringForSQL(WorkingDate, False) & "' or discountdate = '" & GetDateStringForSQL(WorkingDate, False) & "') and obcdate <> realisedate and nvl(status, 0) = 8), 0) amtiprch, " _
                    & " nvl((select nvl(sum(goodsvalue), 0) from obc where o.branchcode = branchcode and realisedate = '" & GetDateStringForSQL(WorkingDate, False) & "' and nvl(status, 0) <> 8 and " _
                    & "            (ispurchased <> 0 Or isDiscounted <> 0) And (realisedate <> purchasedate Or realisedate <> discountdate)) " _
                    & "            + (select nvl(sum(goodsvalue), 0) from obc where o.branchcode = branchcode and realisedate = '" & GetDateStringForSQL(WorkingDate, False) & "' and nvl(status, 0) = 8 " _
                    & "            and obcdate <> realisedate and (ispurchased <> 0 Or isdiscounted <> 0) And (realisedate <> purchasedate Or realisedate <> discountdate)), 0) amtrprch "

                Else

                    ' Each row contributes nvl(purchaseamount, 0) + nvl(discountamount, 0),
                    ' because a null on either side would make that row's value null and SUM would
                    ' skip it. Example: purchaseamount 200 with discountamount null adds 200
                    ' rather than nothing. The filters match the "WP" branch exactly.
                    sql = sql & " nvl((select nvl(sum(nvl(purchaseamount, 0) + nvl(discountamount, 0)), 0) from obc where o.branchcode = branchcode and (purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' or discountdate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "') and nvl(status, 0) <> 8) + " _
                    & "(select nvl(sum(nvl(purchaseamount, 0) + nvl(discountamount, 0)), 0) from obc where o.branchcode = branchcode and (purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' or discountdate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "') and obcdate <> realisedate and nvl(status, 0) = 8), 0) amtiprch , " _
                    & "nvl((select nvl(sum(nvl(purchaseamount, 0) + nvl(discountamount, 0)), 0) from obc where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and nvl(status, 0) <> 8 and " _
                    & "(ispurchased <> 0 Or isdiscounted <> 0) And (realisedate <> purchasedate Or realisedate <> discountdate)) + " _
                    & "(select nvl(sum(nvl(purchaseamount, 0) + nvl(discountamount, 0)), 0) from obc where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and nvl(status, 0) = 8  and obcdate <> realisedate and (ispurchased <> 0 Or isdiscounted <> 0) And (realisedate <> purchasedate Or realisedate <> discountdate)), 0) amtrprch  "
                End If
                ' As for occ, grouping the outer obc yields one sorted row per branch found in
                ' obc.
                sql = sql & " from obc o group by o.branchcode order by o.branchcode "

            Else 'sql server

                ' SQL Server form with the same amtiss and amtrel filters as the Oracle text,
                ' written with isnull and "alias = expression" columns.
                sql = " select branchcode,  amtiss = isnull((select sum(goodsvalue) from obc where o.branchcode = branchcode and obcdate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) <> 8 and isrealised = 0), 0)," _
                   & "  amtrel = isnull((select isnull(sum(goodsvalue), 0) from obc where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) <> 8) " _
                   & "          + (select isnull(sum(goodsvalue), 0) from obc where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and obcdate <> realisedate and isnull(status, 0) = 8), 0), "

                If Left(Hyn, 2) = "WP" Then

                    ' The amtrprch test (realisedate <> purchasedate Or realisedate <>
                    ' discountdate) follows SQL null rules. A row realised on D, purchased earlier
                    ' and never discounted passes on the first comparison. A row realised and
                    ' purchased on D with no discountdate gives false OR unknown, which is
                    ' unknown, so it is left out.
                    sql = sql & " amtiprch = isnull((select isnull(sum(goodsvalue), 0) from obc where o.branchcode = branchcode and (purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' or discountdate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "') and isnull(status, 0) <> 8) " _
                    & "            + (select isnull(sum(goodsvalue), 0) from obc where o.branchcode = branchcode and (purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' or discountdate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "') and obcdate <> realisedate and isnull(status, 0) = 8), 0), " _
                    & " amtrprch = isnull((select isnull(sum(goodsvalue), 0) from obc where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) <> 8 and " _
                    & "            (ispurchased <> 0 Or isDiscounted <> 0) And (realisedate <> purchasedate Or realisedate <> discountdate)) " _
                    & "            + (select isnull(sum(goodsvalue), 0) from obc where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) = 8 " _
                    & "            and obcdate <> realisedate and (ispurchased <> 0 Or isdiscounted <> 0) And (realisedate <> purchasedate Or realisedate <> discountdate)), 0) "

                Else

                    ' As in the Oracle text, both amounts go through isnull per row, so a row
                    ' carrying only a discountamount still adds that amount.
                    sql = sql & " amtiprch = isnull((select isnull(sum(isnull(purchaseamount, 0) + isnull(discountamount, 0)), 0) from obc where o.branchcode = branchcode and (purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' or discountdate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "') and isnull(status, 0) <> 8) " _
                    & "            + (select isnull(sum(isnull(purchaseamount, 0) + isnull(discountamount, 0)), 0) from obc where o.branchcode = branchcode and (purchasedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' or discountdate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "') and obcdate <> realisedate and isnull(status, 0) = 8), 0), " _
                    & " amtrprch = isnull((select isnull(sum(isnull(purchaseamount, 0) + isnull(discountamount, 0)), 0) from obc where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) <> 8 and " _
                    & "            (ispurchased <> 0 Or isdiscounted <> 0) And (realisedate <> purchasedate Or realisedate <> discountdate)) " _
                    & "            + (select isnull(sum(isnull(purchaseamount, 0) + isnull(discountamount, 0)), 0) from obc where o.branchcode = branchcode and realisedate = '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(status, 0) = 8 " _
                    & "            and obcdate <> realisedate and (ispurchased <> 0 Or isdiscounted <> 0) And (realisedate <> purchasedate Or realisedate <> discountdate)), 0) "
                End If
                sql = sql & " from obc o  group by o.branchcode  order by o.branchcode "

            End If

            ObcContra = OpenDataTable(sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ObcContra", gModuleName, True)
        End Try
    End Function

End Class
