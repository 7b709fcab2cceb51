' Builds and runs the SQL behind a set of posting calculations over daily transactions, account
' balances and pay orders. Each read method returns a DataTable named by TableName. Each query is
' written twice, with Oracle syntax (nvl, "expr alias", to_date) and with SQL Server syntax
' (isnull, "alias = expr", datediff), and DBType from DataCommon chooses between them. Most reads
' keep dailytransactions rows that are authorised, have type 1 to 25 and carry no positive
' FriTransIndicator, and they net credit codes 1 to 3 against debit codes 4 to 6.
' DeleteFriTransVouchers removes the rows whose indicator is positive, and every method rethrows
' failures through LANVOVEXError with gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient
Imports System.Data.SqlClient

Partial Public Class dFriTrans
    Inherits DataCommon

#Region "Class Constants"
    '~~> Module Name: Defines the name of this module to be used in error handling
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFriTrans"

    '~~> TableName: Defines the TableName as used in data sources
    Protected Const TableName As String = "FriTrans"

#End Region

#Region "Class Procedures"

    ''' <summary>
    ''' Removes every dailytransactions row with a positive FriTransIndicator, then the fritranstrn
    ''' rows dated WorkingDate. WorkingDate is only read here, even though it is passed ByRef.
    ''' </summary>
    Public Function DeleteFriTransVouchers(ByRef WorkingDate As Date) As Boolean
        Try

            Dim sSQL As String

            Try

            Catch ex As Exception

            End Try

            ' GetIsNullForSQL is written directly before "(FriTransIndicator, 0)", so it must
            ' yield the null-substitution function for the current database. A null indicator
            ' counts as 0, so those rows are kept.
            sSQL = "delete from dailytransactions where " & _
                   GetIsNullForSQL() & _
                   "(FriTransIndicator, 0) > 0"
            ' The two deletes run in this order as separate calls. If this one throws, the
            ' fritranstrn delete never runs.
            ExecuteQuery(sSQL, True, 180)

            ' Matches TrnDate exactly against the date string from GetDateStringForSQL, so only
            ' rows stored with that exact value are removed.
            sSQL = "delete from fritranstrn where TrnDate = '" & GetDateStringForSQL(WorkingDate, False) & "'"
            ExecuteQuery(sSQL, True, 180)

            ' The method returns True only after both deletes have run. Any failure goes to the
            ' Catch and is thrown, so the method never returns False.
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns one row per branch that has qualifying dailytransactions rows for account lngDDAcno,
    ''' with totcramt (sum of crdr 1 to 3) and totdramt (sum of crdr 4 to 6). Neither subquery
    ''' refers to the outer row, so every branch row carries the same account-wide totals.
    ''' </summary>
    Public Function DdIBTA(ByVal lngDDAcno As Integer) As DataTable
        Try

            Dim sSQL As String
            Dim sCrBalField As String
            Dim sDrBalField As String


            If DBType = DataBaseTypeEnum.Oracle Then

                Dim sCrBalWhere As String
                Dim sDrBalWhere As String
                Dim sCrWhere As String
                Dim sDrWhere As String

                ' Unlike the other reads, fritransindicator is compared here without null
                ' substitution, so rows with a null indicator are left out. Status, however,
                ' treats null as 0.
                sCrBalWhere = "where nvl(a.status,0) = 0 and a.type > 0 and a.type < 26 and a.authorised = 1 and a.fritransindicator < 1 and a.acno = " & lngDDAcno
                sDrBalWhere = "where nvl(b.status,0) = 0 and b.type > 0 and b.type < 26 and b.authorised = 1 and b.fritransindicator < 1 and b.acno = " & lngDDAcno

                ' The crdr codes split into two ranges: 1 to 3 feed totcramt and 4 to 6 feed
                ' totdramt. A code outside 1 to 6 is counted in neither total.
                sCrWhere = " and b.crdr > 0 and b.crdr < 4 "
                sDrWhere = " and b.crdr > 3 and b.crdr < 7 "

                ' Each subquery gives a single value, and max() lets that value appear in the
                ' grouped select. If no rows match a range, sum yields null, and that null is
                ' returned as it is.
                sSQL = " select " & _
                       "a.branchcode, " & _
                       "max((select sum(b.Amount) from dailytransactions b " & sDrBalWhere & sCrWhere & " ))as totcramt,  " & _
                       "max((select sum(b.Amount) from dailytransactions b " & sDrBalWhere & sDrWhere & " ))as totdramt " & _
                       "from dailytransactions a " & sCrBalWhere & _
                       " group by a.branchcode order by a.branchcode "

            Else

                Dim sCrBalWhere As String
                Dim sDrBalWhere As String
                Dim sCrWhere As String
                Dim sDrWhere As String

                ' Same filters as the Oracle branch, with IsNull in place of nvl.
                sCrBalWhere = "where IsNull(a.status,0) = 0 and a.type > 0 and a.type < 26 and a.authorised = 1 and a.fritransindicator < 1 and a.acno = " & lngDDAcno
                sDrBalWhere = "where IsNull(b.status,0) = 0 and b.type > 0 and b.type < 26 and b.authorised = 1 and b.fritransindicator < 1 and b.acno = " & lngDDAcno

                sCrWhere = " and b.crdr > 0 and b.crdr < 4 "
                sDrWhere = " and b.crdr > 3 and b.crdr < 7 "

                ' SQL Server names the column with "alias = subquery", where Oracle uses "subquery
                ' as alias". No max() wrapper is used on this side.
                sSQL = " select " & _
                       "a.branchcode, " & _
                       " totcramt = (select sum(b.Amount) from dailytransactions b " & sDrBalWhere & sCrWhere & "),"

                sSQL += "totdramt = (select sum(b.Amount) from dailytransactions b " & sDrBalWhere & sDrWhere & " ) "

                sSQL += "from dailytransactions a " & sCrBalWhere & _
                        " group by a.branchcode  order by a.branchcode "


            End If

            ' The DataTable is named TableName, as in every read method here.
            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DdIBTA", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sums the account balances for each branch and account type, counting only accounts whose
    ''' balance sign matches their base type: negative for base types 2 and 3, positive for base
    ''' types 4 and 5. Accounts with status 9 are skipped, and a null status counts as 0.
    ''' </summary>
    Public Function SbCaCcContra() As DataTable
        Try

            Dim sSQL As String

            If DBType = DataBaseTypeEnum.Oracle Then

                ' The balance is clearbalance + pendingclg + AccumulatedInt + Penalaccumulatedint,
                ' with each null read as 0. For example, -500, 100, 0 and null give -400, so a
                ' base-type-2 account is included and a base-type-4 account is not. Because the
                ' filter works per account, each bal adds up balances of one sign only.
                sSQL = " select b.branchcode, t.code, t.basetype, " & _
                       "t.glaccountnumber, " & _
                       "sum(nvl(b.clearbalance, 0) + nvl(b.pendingclg, 0) + nvl(b.AccumulatedInt, 0) + nvl(b.Penalaccumulatedint, 0)) as bal, " & _
                       "t.contraglaccount from accountmaster b, accounttype t, accounts a " & _
                       "Where a.acno = b.acno and a.actype = t.Code and UPPER(a.currencycode)=UPPER(t.currencycode) " & _
                       "And nvl(a.status,0) <> 9 and " & _
                       "((nvl(b.clearbalance, 0) + nvl(b.pendingclg, 0) + nvl(b.AccumulatedInt, 0) + nvl(b.Penalaccumulatedint, 0) < 0 " & _
                       "And (t.basetype = 2 Or t.basetype = 3)) Or " & _
                       "(nvl(b.clearbalance, 0) + nvl(b.pendingclg, 0) + nvl(b.AccumulatedInt, 0) + nvl(b.Penalaccumulatedint, 0) > 0 " & _
                       "And (t.basetype = 4 Or t.basetype = 5))) group by " & _
                       "b.branchcode, t.code, t.basetype, t.glaccountnumber, " & _
                       "t.contraglaccount order by t.code, b.branchcode "

            Else

                ' Here currencycode is compared directly, while Oracle compares UPPER of both
                ' sides. Whether case matters on this side depends on the column collation.
                sSQL = " select b.branchcode, t.code, t.basetype, " & _
                     "t.glaccountnumber, " & _
                     "sum(isnull(b.clearbalance, 0) + isnull(b.pendingclg, 0) + isnull(b.AccumulatedInt, 0) + isnull(b.Penalaccumulatedint, 0)) as bal, " & _
                     "t.contraglaccount from accountmaster b, accounttype t, accounts a " & _
                     "Where a.acno = b.acno and a.actype = t.Code and a.currencycode=t.currencycode " & _
                     "And IsNull(a.status,0) <> 9 and " & _
                     "((isnull(b.clearbalance, 0) + isnull(b.pendingclg, 0) + isnull(b.AccumulatedInt, 0) + isnull(b.Penalaccumulatedint, 0) < 0 " & _
                     "And (t.basetype = 2 Or t.basetype = 3)) Or " & _
                     "(isnull(b.clearbalance, 0) + isnull(b.pendingclg, 0) + isnull(b.AccumulatedInt, 0) + isnull(b.Penalaccumulatedint, 0) > 0 " & _
                     "And (t.basetype = 4 Or t.basetype = 5))) group by " & _
                     "b.branchcode, t.code, t.basetype, t.glaccountnumber, " & _
                     "t.contraglaccount order by t.code, b.branchcode "

            End If

            ' Rows are ordered by account-type code first and branch second.
            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SbCaCcContra", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Totals, per branch, the pay orders with status 0 or null and a non-null amount that are more
    ''' than PoLapsPeriod days older than WorkingDate.
    ''' </summary>
    Public Function LapsPayOrder(ByVal WorkingDate As Date, ByVal PoLapsPeriod As Short) As DataTable
        Try

            Dim sSQL As String

            If DBType = DataBaseTypeEnum.Oracle Then

                ' In Oracle, subtracting trndate from the converted WorkingDate gives a number of
                ' days. With PoLapsPeriod 30, an order 35 days old is counted and one exactly 30
                ' days old is not.
                sSQL = " select branchcode, sum(nvl(amount,0)) as total from payordertransactions where to_date('" & _
                       GetDateStringForSQL(WorkingDate, False) & "')-trndate > " & PoLapsPeriod & " and nvl(status, 0) = 0 and amount is not null group by branchcode "


            Else
                ' datediff(day, trndate, WorkingDate) counts day boundaries crossed, so the time
                ' of day in trndate does not matter. The same 30-day period keeps orders 31 or
                ' more days back.
                sSQL = " select branchcode, sum(isnull(amount,0)) as total from payordertransactions where datediff(day, trndate, '" & _
                       WorkingDate.ToString(SQLDATEFORMAT(False)) & "') > " & PoLapsPeriod & " and isnull(status, 0) = 0 and amount is not null group by branchcode "

            End If

            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "LapsPayOrder", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' For each branch and account pair with qualifying actype-1 rows, returns the net of credits
    ''' (crdr 1 to 3) minus debits (crdr 4 to 6), and only when that net is nonzero. status must
    ''' equal 0, so a null status is excluded here.
    ''' </summary>
    Public Function DDMTTT2HO() As DataTable
        Try

            Dim sSQL As String

            If DBType = DataBaseTypeEnum.Oracle Then

                ' The net expression is repeated in the WHERE clause because the select alias
                ' cannot be used there. The subqueries match on acno only, so the total is
                ' account-wide. Credits of 500 in branch 1 and debits of 200 in branch 2 for one
                ' account give two rows, (1, acno, 300) and (2, acno, 300).
                sSQL = " select a.branchcode, a.acno, " & _
                        "(nvl((select sum(nvl(b.amount, 0)) from dailytransactions b where " & _
                        "a.acno = b.acno and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and " & _
                        "b.crdr > 0 and b.crdr < 4 and nvl(b.fritransindicator, 0) < 1 and b.authorised = 1), 0) - " & _
                        "nvl((select sum(nvl(b.amount, 0)) from dailytransactions b " & _
                        "where a.acno = b.acno and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and b.crdr > 3 and " & _
                        "b.crdr < 7 and nvl(b.fritransindicator, 0) < 1 and b.authorised = 1), 0)) total from dailytransactions a " & _
                        "Where a.AcType = 1 And a.Type > 0 And a.Type < 26 And a.Status = 0 And nvl(a.fritransindicator, 0) < 1 And a.authorised = 1 and (nvl((select sum(nvl(b.amount, 0)) from dailytransactions b where " & _
                        "a.acno = b.acno and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and " & _
                        "b.crdr > 0 and b.crdr < 4 and nvl(b.fritransindicator, 0) < 1 and b.authorised = 1), 0) - " & _
                        "nvl((select sum(nvl(b.amount, 0)) from dailytransactions b " & _
                        "where a.acno = b.acno and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and b.crdr > 3 and " & _
                        "b.crdr < 7 and nvl(b.fritransindicator, 0) < 1 and b.authorised = 1), 0)) <> 0 group by " & _
                        "a.branchcode, a.acno order by a.acno, a.branchcode "

            Else

                ' Same logic as the Oracle text, using isnull and the "total = expression" naming.
                sSQL = " select a.branchcode, a.acno, " & _
                       "total = (isnull((select sum(isnull(b.amount, 0)) from dailytransactions b where " & _
                       "a.acno = b.acno and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and " & _
                       "b.crdr > 0 and b.crdr < 4 and isnull(b.fritransindicator, 0) < 1 and b.authorised = 1), 0) - " & _
                       "isnull((select sum(isnull(b.amount, 0)) from dailytransactions b " & _
                       "where a.acno = b.acno and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and b.crdr > 3 and " & _
                       "b.crdr < 7 and isnull(b.fritransindicator, 0) < 1 and b.authorised = 1), 0)) from dailytransactions a " & _
                       "Where a.AcType = 1 And a.Type > 0 And a.Type < 26 And a.Status = 0 And IsNull(a.fritransindicator, 0) < 1 And a.authorised = 1 and (isnull((select sum(isnull(b.amount, 0)) from dailytransactions b where " & _
                       "a.acno = b.acno and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and " & _
                       "b.crdr > 0 and b.crdr < 4 and isnull(b.fritransindicator, 0) < 1 and b.authorised = 1), 0) - " & _
                       "isnull((select sum(isnull(b.amount, 0)) from dailytransactions b " & _
                       "where a.acno = b.acno and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and b.crdr > 3 and " & _
                       "b.crdr < 7 and isnull(b.fritransindicator, 0) < 1 and b.authorised = 1), 0)) <> 0 group by " & _
                       "a.branchcode, a.acno order by a.acno, a.branchcode "

            End If

            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DDMTTT2HO", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Same as DDMTTT2HO, except that the subqueries also match BranchCode, so the net is computed
    ''' per branch and account.
    ''' </summary>
    Public Function AnyAccountTransfer() As DataTable
        Try

            Dim sSQL As String

            If DBType = DataBaseTypeEnum.Oracle Then

                ' With the branch match, credits of 500 in branch 1 and debits of 200 in branch 2
                ' for one account now give (1, acno, 500) and (2, acno, -200). A branch whose
                ' credits and debits cancel to zero is dropped.
                sSQL = " select a.branchcode, a.acno, " & _
                        "(nvl((select sum(nvl(b.amount, 0)) from dailytransactions b where " & _
                        "a.acno = b.acno and a.BranchCode=b.BranchCode and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and " & _
                        "b.crdr > 0 and b.crdr < 4 and nvl(b.fritransindicator, 0) < 1 and b.authorised = 1), 0) - " & _
                        "nvl((select sum(nvl(b.amount, 0)) from dailytransactions b " & _
                        "where a.acno = b.acno and a.BranchCode=b.BranchCode and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and b.crdr > 3 and " & _
                        "b.crdr < 7 and nvl(b.fritransindicator, 0) < 1 and b.authorised = 1), 0)) total from dailytransactions a " & _
                        "Where a.AcType = 1 And a.Type > 0 And a.Type < 26 And a.Status = 0 And nvl(a.fritransindicator, 0) < 1 And a.authorised = 1 and (nvl((select sum(nvl(b.amount, 0)) from dailytransactions b where " & _
                        "a.acno = b.acno and a.BranchCode=b.BranchCode and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and " & _
                        "b.crdr > 0 and b.crdr < 4 and nvl(b.fritransindicator, 0) < 1 and b.authorised = 1), 0) - " & _
                        "nvl((select sum(nvl(b.amount, 0)) from dailytransactions b " & _
                        "where a.acno = b.acno and a.BranchCode=b.BranchCode and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and b.crdr > 3 and " & _
                        "b.crdr < 7 and nvl(b.fritransindicator, 0) < 1 and b.authorised = 1), 0)) <> 0 group by " & _
                        "a.branchcode, a.acno order by a.acno, a.branchcode "

            Else

                sSQL = " select a.branchcode, a.acno, " & _
                       "total = (isnull((select sum(isnull(b.amount, 0)) from dailytransactions b where " & _
                       "a.acno = b.acno and a.BranchCode=b.BranchCode and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and " & _
                       "b.crdr > 0 and b.crdr < 4 and isnull(b.fritransindicator, 0) < 1 and b.authorised = 1), 0) - " & _
                       "isnull((select sum(isnull(b.amount, 0)) from dailytransactions b " & _
                       "where a.acno = b.acno and a.BranchCode=b.BranchCode and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and b.crdr > 3 and " & _
                       "b.crdr < 7 and isnull(b.fritransindicator, 0) < 1 and b.authorised = 1), 0)) from dailytransactions a " & _
                       "Where a.AcType = 1 And a.Type > 0 And a.Type < 26 And a.Status = 0 And IsNull(a.fritransindicator, 0) < 1 And a.authorised = 1 and (isnull((select sum(isnull(b.amount, 0)) from dailytransactions b where " & _
                       "a.acno = b.acno and a.BranchCode=b.BranchCode and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and " & _
                       "b.crdr > 0 and b.crdr < 4 and isnull(b.fritransindicator, 0) < 1 and b.authorised = 1), 0) - " & _
                       "isnull((select sum(isnull(b.amount, 0)) from dailytransactions b " & _
                       "where a.acno = b.acno and a.BranchCode=b.BranchCode and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and b.crdr > 3 and " & _
                       "b.crdr < 7 and isnull(b.fritransindicator, 0) < 1 and b.authorised = 1), 0)) <> 0 group by " & _
                       "a.branchcode, a.acno order by a.acno, a.branchcode "

            End If

            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AnyAccountTransfer", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns, for each branch and account, the total of debit rows (crdr 4 to 6) on actype 1. An
    ''' outer row must itself be a debit row, so branches with only credits for the account do not
    ''' appear.
    ''' </summary>
    Public Function FDAccountDr() As DataTable
        Try

            Dim sSQL As String

            If DBType = DataBaseTypeEnum.Oracle Then

                ' The subquery matches on acno only, so each listed branch shows the account-wide
                ' debit sum. The "<> 0" test drops accounts whose debit amounts add up to zero.
                sSQL = " select a.branchcode, a.acno," & _
                        "nvl((select sum(nvl(b.amount, 0)) from dailytransactions b where " & _
                        "a.acno = b.acno and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and " & _
                        "b.crdr > 3 and b.crdr < 7 and nvl(b.fritransindicator, 0) < 1 and b.authorised = 1), 0) total " & _
                        "from dailytransactions a Where a.AcType = 1 And a.Type > 0 And a.Type < 26 and a.crdr > 3 and a.crdr < 7 And a.Status = 0 And nvl(a.fritransindicator, 0) < 1 And a.authorised = 1 and " & _
                        "nvl((select sum(nvl(b.amount, 0)) from dailytransactions b where a.acno = b.acno and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and b.crdr > 3 and b.crdr < 7 and nvl(b.fritransindicator, 0) < 1 and b.authorised = 1), 0) <> 0 group by " & _
                        "a.branchcode, a.acno order by a.acno, a.branchcode "
                'TO FIND FIXED DEPOSIT ACCOUNT HAS DEBIT TRANSACTION

            Else

                sSQL = " select a.branchcode, a.acno," & _
                        "total = isnull((select sum(isnull(b.amount, 0)) from dailytransactions b where " & _
                        "a.acno = b.acno and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and " & _
                        "b.crdr > 3 and b.crdr < 7 and isnull(b.fritransindicator, 0) < 1 and b.authorised = 1), 0) " & _
                        "from dailytransactions a Where a.AcType = 1 And a.Type > 0 And a.Type < 26 and a.crdr > 3 and a.crdr < 7 And a.Status = 0 And IsNull(a.fritransindicator, 0) < 1 And a.authorised = 1 and " & _
                        "isnull((select sum(isnull(b.amount, 0)) from dailytransactions b where a.acno = b.acno and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and b.crdr > 3 and b.crdr < 7 and isnull(b.fritransindicator, 0) < 1 and b.authorised = 1), 0) <> 0 group by " & _
                        "a.branchcode, a.acno order by a.acno, a.branchcode "
                'TO FIND FIXED DEPOSIT ACCOUNT HAS DEBIT TRANSACTION
            End If

            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FDAccountDr", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same filters and returns the same columns as FDAccountDr: the account-wide debit
    ''' total on actype 1 for each branch and account that has a debit row, with zero totals
    ''' dropped.
    ''' </summary>
    Public Function MtTtPayable() As DataTable
        Try

            Dim sSQL As String

            If DBType = DataBaseTypeEnum.Oracle Then

                ' Both subqueries are the same debit sum. One supplies the total column, and the
                ' other is repeated in WHERE for the nonzero check, since the alias cannot be used
                ' there.
                sSQL = " select a.branchcode, a.acno, " & _
                        "nvl((select sum(nvl(b.amount, 0)) from dailytransactions b " & _
                        "where a.acno = b.acno and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and " & _
                        "b.crdr > 3 and b.crdr < 7 and nvl(b.fritransindicator, 0) < 1 and b.authorised = 1), 0) total from dailytransactions a " & _
                        "Where a.AcType = 1 And a.Type > 0 And a.Type < 26 and a.crdr > 3 and a.crdr < 7 And a.Status = 0 And nvl(a.fritransindicator, 0) < 1 And a.authorised = 1 and " & _
                        "nvl((select sum(nvl(b.amount, 0)) from dailytransactions b where " & _
                        "a.acno = b.acno and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and " & _
                        "b.crdr > 3 and b.crdr < 7 and nvl(b.fritransindicator, 0) < 1 and b.authorised = 1), 0) <> 0 group by " & _
                        "a.branchcode,a.acno order by a.acno,a.branchcode "


            Else

                sSQL = " select a.branchcode, a.acno, " & _
                        "total = isnull((select sum(isnull(b.amount, 0)) from dailytransactions b " & _
                        "where a.acno = b.acno and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and " & _
                        "b.crdr > 3 and b.crdr < 7 and isnull(b.fritransindicator, 0) < 1 and b.authorised = 1), 0) from dailytransactions a " & _
                        "Where a.AcType = 1 And a.Type > 0 And a.Type < 26 and a.crdr > 3 and a.crdr < 7 And a.Status = 0 And IsNull(a.fritransindicator, 0) < 1 And a.authorised = 1 and " & _
                        "isnull((select sum(isnull(b.amount, 0)) from dailytransactions b where " & _
                        "a.acno = b.acno and b.actype = 1 and b.type > 0 and b.type < 26 and b.status = 0 and " & _
                        "b.crdr > 3 and b.crdr < 7 and isnull(b.fritransindicator, 0) < 1 and b.authorised = 1), 0) <> 0 group by " & _
                        "a.branchcode,a.acno order by a.acno,a.branchcode "


            End If

            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MtTtPayable", gModuleName, True)
        End Try
    End Function

#End Region

End Class
'~~> End of Class dFriTrans
'~~> End of Namespace
