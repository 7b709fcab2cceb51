' Reconciles bank ledger balances. For each account it rebuilds a balance from an opening snapshot
' plus authorised credit and debit transactions, compares that with the stored master balance, and
' keeps only the accounts where the two differ. The three CreateBalCheckRecords methods do this
' for one working date and write the mismatches into balcheck: one covers base type 1 (the glpl
' tables), one covers base types 2 to 5 (accountmaster) and one covers base type 6 (deposits). The
' GLPL method deletes every balcheck row for the date before inserting, so it must run first or
' the other methods' rows are lost. GetBalCheckRecords does the same over a start-to-working-date
' range: it builds a transaction view and a result table, calls CreateBalanceForBrAcType once per
' branch and account type, and raises ShowProgress as it goes. Every statement is picked by DBType
' between Oracle and SQL Server text, and day snapshots are read from tables named with the
' working date as a yyyyMMdd suffix.
Option Strict Off
Option Explicit On

Imports System.Configuration
Imports Enums = Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Balance-check data access for the balcheck table and the day snapshot tables; all SQL goes
''' through ExecuteQuery, OpenDataTable or ExecuteScalar, and DBType picks the dialect.
''' </summary>
Public Class dBalCheck
    Inherits DataCommon

    ''' <summary>
    ''' Name given to the DataTables returned by OpenDataTable; it is passed even when the query
    ''' reads accounts or deposit tables.
    ''' </summary>
    Const TableName As String = "BalCheck"
    ''' <summary>
    ''' Module name handed to LANVOVEXError in every Catch, so wrapped exceptions identify this
    ''' class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBalCheck"

    Private dtMain As New DataTable

    ''' <summary>
    ''' Raised by GetBalCheckRecords before each branch and account-type pair with mRows 0.
    ''' CreateBalanceForBrAcType raises it again with the number of candidate keys once that count
    ''' is known.
    ''' </summary>
    Public Event ShowProgress(ByVal mMsg As String, ByVal mBranch As Integer, ByVal mBaseType As Short, ByVal mAcTypeAlpha As String, ByVal mRows As Integer)
    ''' <summary>
    ''' Only CreateBalCheckRecordsForDeposit writes this field. The other methods that build SQL
    ''' either declare their own local strQuery, which hides the field, or use sQuery.
    ''' </summary>
    Private strQuery As String

    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Delegates the day seal to a new dBalances instance and returns whatever
    ''' BalTransferFromAccounts returns. An exception is wrapped by LANVOVEXError and rethrown, as
    ''' in every method of this class.
    ''' </summary>
    Public Function DaySeal(ByRef WorkingDate As Date) As Boolean
        Try
            Dim dBalances As New dBalances
            Return dBalances.BalTransferFromAccounts(WorkingDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DaySeal", gModuleName, True)
        End Try
    End Function

    Public Function DeleteBalCheckRecords(ByVal WorkingDate As Date) As Boolean
        Try
            ' Removes every balcheck row for the date, whichever Create method wrote it; the date
            ' text from GetDateStringForSQL is quoted in the same form the Create methods insert
            ' into trndate. Returns True whenever the statement does not throw, even if no row was
            ' deleted.
            ExecuteQuery("delete from balcheck where trndate = '" & GetDateStringForSQL(WorkingDate, False) & "'", True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteBalCheckRecords", gModuleName, True)
        End Try
    End Function
    Public Function GetBalanceCheckRecords(ByVal WorkingDate As Date) As DataTable
        Try
            ' Reads balcheck rows for one date through the dbHelper column list. Ordering by acno
            ' and then depositnumber keeps all lines of one account together, with depositnumber 0
            ' first for each account.
            Dim strQuery As String = dbHelper.GetSelectQuery("balcheck") & " where trndate = '" & GetDateStringForSQL(WorkingDate, False) & "' order by acno, depositnumber "
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBalanceCheckRecords", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Looks up an account in the accounts snapshot of the working date. When its BaseType is 6 it
    ''' returns the matching deposit snapshot row instead; DepositNumber is ignored for other base
    ''' types. Returns Nothing, not an empty table, when the account number is absent from the
    ''' snapshot, so callers must test for Nothing before reading Rows.
    ''' </summary>
    Public Function GetBalCheckOpenRecordAct(ByVal AcnoID As Double, ByVal DepositNumber As Short, ByVal WorkingDate As Date) As DataTable
        Dim dtAct As New DataTable
        ' The table name is accounts followed by the working date as yyyyMMdd, so each working
        ' date reads its own table. AcnoID is a Double concatenated as text, so a whole number
        ' such as 1001 appears in the SQL as 1001.
        Dim strQuery As String = " select * from accounts" & WorkingDate.ToString("yyyyMMdd") & " where acno = " & AcnoID
        Try
            dtAct = OpenDataTable(strQuery, TableName, True)
            If dtAct.Rows.Count = 0 Then Return Nothing
            ' BaseType is compared as text, so only a value whose string form is exactly 6
            ' switches to the deposit lookup.
            If dtAct.Rows(0)("BaseType").ToString <> "6" Then
                Return dtAct
            Else
                ' The null-substitute function from GetIsNullForSQL turns a null depositnumber
                ' into 0, so passing DepositNumber 0 matches deposit rows that have no number.
                ' When no deposit matches, an empty table comes back here rather than Nothing.
                strQuery = "select * from deposit" & WorkingDate.ToString("yyyyMMdd") & " where acno = " & AcnoID & " and " & GetIsNullForSQL() & "(depositnumber, 0) = " & DepositNumber
                Return OpenDataTable(strQuery, TableName, True)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBalCheckOpenRecordAct", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Reads the deposit snapshot of the working date for one account and deposit number without
    ''' checking the account's base type; null deposit numbers compare as 0.
    ''' </summary>
    Public Function GetBalCheckOpenRecordDep(ByVal AcnoID As Double, ByVal DepositNumber As Short, ByVal WorkingDate As Date) As DataTable
        Dim dtDep As DataTable
        Dim strQuery As String = " select * from deposit" & WorkingDate.ToString("yyyyMMdd") & " where acno = " & AcnoID & " and " & GetIsNullForSQL() & "(depositnumber, 0) = " & DepositNumber
        Try
            dtDep = OpenDataTable(strQuery, TableName, True)
            Return dtDep
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBalCheckOpenRecordDep", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists glpl accounts whose clear balance lies outside their day-end minimum or maximum, with
    ''' the name from accounts. Example: clearbalance 500 with dayendminbal 1000 is listed, and
    ''' clearbalance 1500 with dayendmaxbal 1200 is listed. A balance of 800 with limits 500 and
    ''' 1200 is not listed.
    ''' </summary>
    Public Function GLPLMinMaxBalChecking() As DataTable
        Try
            Dim strQuery As String

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' The Oracle text treats a null or zero limit as unset through nvl(...,0)<>0, so a
                ' limit of 0 is never checked on Oracle. The join on a.acno = g.acno drops glpl
                ' rows that have no accounts row.
                strQuery = "select g.acno, a.name, g.clearbalance, g.dayendminbal, g.dayendmaxbal from glpl g , accounts a where  a.acno = g.acno and ((g.clearbalance < g.dayendminbal and nvl(g.dayendminbal,0)<>0) or (g.clearbalance > g.dayendmaxbal and nvl(g.dayendmaxbal,0)<>0)) order by g.acno"
            Else
                ' The SQL Server text skips only null limits, so a dayendminbal of 0 still lists
                ' any negative clear balance here. The inner join drops glpl rows without an
                ' accounts row, as on Oracle.
                strQuery = "select g.acno, a.name, g.clearbalance, g.dayendminbal, g.dayendmaxbal from glpl g inner join accounts a on a.acno = g.acno where (g.clearbalance < g.dayendminbal and g.dayendminbal is not null) or (g.clearbalance > g.dayendmaxbal and g.dayendmaxbal is not null) order by g.acno"
            End If
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GLPLMinMaxBalChecking", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Writes a balcheck row for each account of base type 2 to 5 whose rebuilt balance differs
    ''' from its accountmaster balance on the working date. It first gathers candidate account
    ''' numbers into a scratch table, then inserts one row per candidate with the opening, credits,
    ''' debits, rebuilt balance, master balance and difference, keeping only nonzero differences. It
    ''' does not delete existing balcheck rows for the date; DeleteBalCheckRecords and
    ''' CreateBalCheckRecordsForGLPL do that.
    ''' </summary>
    Public Function CreateBalCheckRecordsForAccountMaster(ByVal WorkingDate As Date) As Boolean
        Try

            Dim strQuery As String = ""
            Dim StCrCondition As String
            Dim StDrCondition As String
            Dim StBrkup As String

            Dim dtBalCheck As New DataTable
            Dim strAcTableName, strAcMasterTableName As String
            ' Day snapshot tables take the working date as a yyyyMMdd suffix, giving an
            ' eight-digit ending. Openings are read from the accounts snapshot, and the master
            ' snapshot only contributes account numbers.
            strAcTableName = "accounts" & WorkingDate.ToString("yyyyMMdd")
            strAcMasterTableName = "master" & WorkingDate.ToString("yyyyMMdd")

            ' The two dialect branches build identical filters apart from nvl versus isnull.
            ' Credit rows have crdr 1 to 3 and debit rows crdr 4 to 6, and both need authorised 1,
            ' type 1 to 25 and a null or zero status. StBrkup is appended after a table name so
            ' that "from <table> o where o.acno = a.acno" ties a snapshot or master row to the
            ' scratch row a.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                StCrCondition = " where nvl(d.status,0) = 0 and d.crdr > 0 and d.crdr < 4 and d.type > 0 and d.type < 26 and d.authorised = 1 and d.acno = a.acno "
                StDrCondition = " where nvl(d.status,0) = 0 and d.crdr > 3 and d.crdr < 7 and d.type > 0 and d.type < 26 and d.authorised = 1 and d.acno = a.acno "
                StBrkup = " o where o.acno = a.acno "
            Else
                StCrCondition = " where isnull(d.status,0) = 0 and d.crdr > 0 and d.crdr < 4 and d.type > 0 and d.type < 26 and d.authorised = 1 and d.acno = a.acno "
                StDrCondition = " where isnull(d.status,0) = 0 and d.crdr > 3 and d.crdr < 7 and d.type > 0 and d.type < 26 and d.authorised = 1 and d.acno = a.acno "
                StBrkup = " o where o.acno = a.acno "
            End If

            ' drop table #dumytable should drop
            If DBType <> Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' On Oracle, dumytable is created as an ordinary table, so a leftover copy is
                ' found through the Tab catalog view and dropped before it is recreated. SQL
                ' Server uses the session temporary #dumytable and skips this check.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    strQuery = " select * from Tab where TName = Upper('dumytable')"
                    dtBalCheck = OpenDataTable(strQuery, TableName, True)
                    If dtBalCheck.Rows.Count <> 0 Then
                        strQuery = "Drop Table DumyTable"
                        ExecuteQuery(strQuery, True, 180)
                    End If
                End If
            End If

            ' Seeds the scratch table with each base type 2 to 5 account from the live accounts
            ' table, keeping its status with null read as 0. SQL Server creates #dumytable with
            ' select into; Oracle uses create table as.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                strQuery = " select acno, branchcode, isnull(status, 0) status into #dumytable from accounts where basetype > 1 and basetype < 6 "
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery = " create table dumytable as select acno, branchcode, nvl(status, 0) status  from accounts where basetype > 1 and basetype < 6 "
            End If

            ExecuteQuery(strQuery, False, 360)

            ' The primary key on acno makes a duplicate account number fail the statement, which
            ' is why each later insert excludes account numbers already present.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                strQuery = "alter table #dumytable add constraint pk_dumytable primary key clustered (acno)"
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery = "alter table dumytable add constraint pk_dumytable primary key (acno)"
            End If
            ExecuteQuery(strQuery, False, 360)

            ' Adds accounts still missing, in this order: live accountmaster, the accounts
            ' snapshot (base types 2 to 5, status kept), the master snapshot, then accounts with
            ' qualifying daily transactions. The first source to supply an acno fixes its
            ' branchcode and status, and rows from the other sources get status 0. Example: an
            ' account present only in the master snapshot enters at the third step with status 0.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                strQuery = "insert into #dumytable select acno, branchcode, 0 status from accountmaster where acno not in (select acno from #dumytable) "
                ExecuteQuery(strQuery, False, 360)
                strQuery = "insert into #dumytable select acno, branchcode, isnull(status, 0) status from " & strAcTableName & " where basetype > 1 and basetype < 6 and acno not in (select acno from #dumytable) "
                ExecuteQuery(strQuery, False, 360)
                strQuery = "insert into #dumytable select acno, branchcode, 0 status from " & strAcMasterTableName & " where acno not in (select acno from #dumytable) "
                ExecuteQuery(strQuery, False, 360)
                ' Daily transactions count only when the account's type and currency match an
                ' accounttype row of base type 2 to 5. The SQL Server text compares currencycode
                ' as stored, while the Oracle text compares it upper-cased. Distinct collapses
                ' repeated transactions of one account into one row.
                strQuery = "insert into #dumytable select distinct d.acno, d.branchcode, 0 status from dailytransactions d, accounttype t,accounts a  where d.acno=a.acno and d.actype=a.actype and a.actype=t.code and a.currencycode=t.currencycode and d.actype = t.code and t.basetype > 1 and t.basetype < 6 and d.acno not in (select acno from #dumytable) "
                ExecuteQuery(strQuery, False, 360)
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery = " insert into dumytable select acno, branchcode, 0 status from accountmaster where acno not in (select acno from dumytable) "
                ExecuteQuery(strQuery, False, 360)
                strQuery = " insert into dumytable select acno, branchcode, nvl(status, 0) status from " & strAcTableName & " where basetype > 1 and basetype < 6 and acno not in (select acno from dumytable) "
                ExecuteQuery(strQuery, False, 360)
                strQuery = " insert into dumytable select acno, branchcode, 0 status from " & strAcMasterTableName & " where acno not in (select acno from dumytable) "
                ExecuteQuery(strQuery, False, 360)
                strQuery = " insert into dumytable select distinct d.acno, d.branchcode, 0 status from dailytransactions d, accounttype t,accounts a where a.acno=d.acno and a.actype=d.actype and a.actype=t.code and UPPER(a.currencycode)=UPPER(t.currencycode) and d.actype = t.code and t.basetype > 1 and t.basetype < 6 and d.acno not in (select acno from dumytable) "
                ExecuteQuery(strQuery, False, 360)
            End If

            ' Accumulated interest is left out of the master balance when getBankNature() returns
            ' 15 or the ACCUMSTAFFIINT app setting is 1. Appending an empty string makes a missing
            ' setting compare as empty instead of failing on ToUpper.
            If getBankNature() = 15 OrElse (ConfigurationManager.AppSettings("ACCUMSTAFFIINT") & "").ToUpper = "1" Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' Each subquery is repeated inline rather than reusing the op, cr, dr and ms
                    ' aliases, because an alias cannot be read in the same select list or its
                    ' where clause. Columns are inserted by position in this order: acno, trndate,
                    ' depositnumber 0, status, 100 blank particulars, branchcode, op, cr, dr, bl,
                    ' ms, df. Example: op 1000, cr 300 and dr 200 give bl 1100. With clear 1060,
                    ' pending 0 and penal 0, ms is 1060 and df is 40, so the row is kept; with ms
                    ' 1100, df is 0 and the row is dropped.
                    strQuery = " insert into balcheck select distinct a.acno, '" & GetDateStringForSQL(WorkingDate, False) & "' trndate, 0 as depositnumber, isnull(a.status, 0) status, space(100) particulars, isnull(a.branchcode, 0) branchcode, " & _
                               " op = isnull((select o.openingbalance from " & strAcTableName & StBrkup & "), 0), " & _
                               " cr = isnull((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0), " & _
                               " dr = isnull((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0), " & _
                               " bl = isnull(isnull((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + isnull((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) - isnull((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0), 0), " & _
                               " ms = isnull((select isnull(o.clearbalance, 0) + isnull(o.pendingclg, 0)  + isnull(o.penalaccumulatedint, 0) from accountmaster " & StBrkup & "), 0), " & _
                               " df = isnull(isnull((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + isnull((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) - isnull((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0)  " & _
                               " - isnull((select isnull(o.clearbalance, 0) + isnull(o.pendingclg, 0)  + isnull(o.penalaccumulatedint, 0) from accountmaster " & StBrkup & "), 0), 0) " & _
                               " from #dumytable a " & _
                               " where (isnull(isnull((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + isnull((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) " & _
                               "      - isnull((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0) - isnull((select isnull(o.clearbalance, 0) + isnull(o.pendingclg, 0)  + isnull(o.penalaccumulatedint, 0) from accountmaster " & StBrkup & "), 0), 0)) <> 0 " & _
                               " order by a.acno "
                ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Oracle form of the same insert, using As aliases and lpad for the 100-space
                    ' particulars. The computed values and the nonzero-difference filter match the
                    ' SQL Server text.
                    strQuery = " insert into balcheck select distinct a.acno, '" & GetDateStringForSQL(WorkingDate, False) & "' trndate, 0 as depositnumber, nvl(a.status, 0) status, lpad(' ',100,' ') as particulars, nvl(a.branchcode, 0) branchcode, " & _
                               " nvl((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) As op , " & _
                               " nvl((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) As cr , " & _
                               " nvl((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0) As dr , " & _
                               " nvl(nvl((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + nvl((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) - nvl((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0), 0) As bl , " & _
                               " nvl((select nvl(o.clearbalance, 0) + nvl(o.pendingclg, 0)  + nvl(o.penalaccumulatedint, 0) from accountmaster " & StBrkup & "), 0) As ms , " & _
                               " nvl(nvl((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + nvl((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) - nvl((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0) " & _
                               "      - nvl((select nvl(o.clearbalance, 0) + nvl(o.pendingclg, 0)  + nvl(o.penalaccumulatedint, 0) from accountmaster " & StBrkup & "), 0), 0) As df  " & _
                               " from dumytable a " & _
                               " where (nvl(nvl((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + nvl((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) " & _
                               "      - nvl((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0) - nvl((select nvl(o.clearbalance, 0) + nvl(o.pendingclg, 0)  + nvl(o.penalaccumulatedint, 0) from accountmaster " & StBrkup & "), 0), 0)) <> 0 " & _
                               " order by a.acno "
                End If
            Else
                ' In the default case the master balance also adds accumulatedint. Example: clear
                ' 1000, pending 50, accumulatedint 20 and penal 5 give ms 1075. With op 900, cr
                ' 200 and dr 20 the rebuilt balance is 1080, so df is 5.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    strQuery = " insert into balcheck select distinct a.acno, '" & GetDateStringForSQL(WorkingDate, False) & "' trndate, 0 as depositnumber, isnull(a.status, 0) status, space(100) particulars, isnull(a.branchcode, 0) branchcode, " & _
                               " op = isnull((select o.openingbalance from " & strAcTableName & StBrkup & "), 0), " & _
                               " cr = isnull((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0), " & _
                               " dr = isnull((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0), " & _
                               " bl = isnull(isnull((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + isnull((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) - isnull((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0), 0), " & _
                               " ms = isnull((select isnull(o.clearbalance, 0) + isnull(o.pendingclg, 0) + isnull(o.accumulatedint, 0) + isnull(o.penalaccumulatedint, 0) from accountmaster " & StBrkup & "), 0), " & _
                               " df = isnull(isnull((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + isnull((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) - isnull((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0) " & _
                               "      - isnull((select isnull(o.clearbalance, 0) + isnull(o.pendingclg, 0) + isnull(o.accumulatedint, 0) + isnull(o.penalaccumulatedint, 0) from accountmaster " & StBrkup & "), 0), 0) " & _
                               " from #dumytable a " & _
                               " where (isnull(isnull((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + isnull((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) " & _
                               "      - isnull((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0) - isnull((select isnull(o.clearbalance, 0) + isnull(o.pendingclg, 0) + isnull(o.accumulatedint, 0) + isnull(o.penalaccumulatedint, 0) from accountmaster " & StBrkup & "), 0), 0)) <> 0 " & _
                               " order by a.acno "
                ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    strQuery = " insert into balcheck select distinct a.acno, '" & GetDateStringForSQL(WorkingDate, False) & "' trndate, 0 as depositnumber, nvl(a.status, 0) status, lpad(' ',100,' ') as particulars, nvl(a.branchcode, 0) branchcode, " & _
                               " nvl((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) As op , " & _
                               " nvl((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) As cr , " & _
                               " nvl((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0) As dr , " & _
                               " nvl(nvl((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + nvl((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) - nvl((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0), 0) As bl , " & _
                               " nvl((select nvl(o.clearbalance, 0) + nvl(o.pendingclg, 0) + nvl(o.accumulatedint, 0) + nvl(o.penalaccumulatedint, 0) from accountmaster " & StBrkup & "), 0) As ms , " & _
                               " nvl(nvl((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + nvl((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) - nvl((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0) " & _
                               "      - nvl((select nvl(o.clearbalance, 0) + nvl(o.pendingclg, 0) + nvl(o.accumulatedint, 0) + nvl(o.penalaccumulatedint, 0) from accountmaster " & StBrkup & "), 0), 0) As df  " & _
                               " from dumytable a " & _
                               " where (nvl(nvl((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + nvl((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) " & _
                               "      - nvl((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0) - nvl((select nvl(o.clearbalance, 0) + nvl(o.pendingclg, 0) + nvl(o.accumulatedint, 0) + nvl(o.penalaccumulatedint, 0) from accountmaster " & StBrkup & "), 0), 0)) <> 0 " & _
                               " order by a.acno "
                End If
            End If
            ' The staging statements above pass False as the second ExecuteQuery argument, and
            ' this final insert passes True. The method returns True whenever nothing throws, even
            ' if no row was inserted.
            ExecuteQuery(strQuery, True, 360)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateBalCheckRecordsForAccountMaster", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' The same reconciliation for base type 1 accounts: the rebuilt balance is the
    ''' accounts-snapshot opening plus credits minus debits, and the comparison balance is
    ''' clearbalance plus pendingclg from live glpl. Unlike the account-master and deposit methods,
    ''' it deletes all balcheck rows for the working date before inserting. Calling it after them
    ''' for the same date therefore removes their rows.
    ''' </summary>
    Public Function CreateBalCheckRecordsForGLPL(ByVal WorkingDate As Date) As Boolean
        Try
            Dim strQuery As String = ""
            Dim StCrCondition As String
            Dim StDrCondition As String
            Dim StBrkup As String

            Dim dtBalCheck As New DataTable
            Dim strAcTableName, strGLTableName As String

            ' The glpl snapshot named with the yyyyMMdd suffix contributes account numbers only;
            ' openings still come from the accounts snapshot.
            strGLTableName = "glpl" & WorkingDate.ToString("yyyyMMdd")
            strAcTableName = "accounts" & WorkingDate.ToString("yyyyMMdd")

            ' These filters differ from the account-master ones. Status must equal 0, so rows with
            ' a null status are excluded, and a null type is accepted alongside types 1 to 25.
            StCrCondition = " where d.status = 0 and d.crdr > 0 and d.crdr < 4 and (d.type is null or (d.type > 0 and d.type < 26)) and d.authorised = 1 and d.acno = a.acno "
            StDrCondition = " where d.status = 0 and d.crdr > 3 and d.crdr < 7 and (d.type is null or (d.type > 0 and d.type < 26)) and d.authorised = 1 and d.acno = a.acno "
            StBrkup = " o where o.acno = a.acno "

            'dropping  table should drop
            If DBType <> Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' Oracle drops a leftover dumytable found in Tab before recreating it; on SQL
                ' Server the #dumytable from this session is used.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    strQuery = " select * from tab where TName = Upper('dumytable')"
                    dtBalCheck = OpenDataTable(strQuery, TableName, True)
                    If dtBalCheck.Rows.Count <> 0 Then
                        strQuery = "Drop Table DumyTable"
                        ExecuteQuery(strQuery, True, 180)
                    End If
                End If
            End If

            ' Seeds the scratch table with each base type 1 account from live accounts, keeping
            ' status with null read as 0.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                strQuery = " select acno, branchcode, isnull(status, 0) status into #dumytable from accounts where basetype = 1 "
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery = " create table dumytable as  select acno, branchcode, nvl(status, 0)as status  from accounts where basetype = 1 "
            End If

            ExecuteQuery(strQuery, False, 360)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The key on acno makes each later insert skip account numbers already present.
                strQuery = "alter table #dumytable add constraint pk_dumytable primary key clustered (acno)"
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery = "alter table dumytable add constraint pk_dumytable primary key (acno)"
            End If
            ExecuteQuery(strQuery, False, 360)

            ' Fills in missing accounts from live glpl, the accounts snapshot (base type 1), the
            ' glpl snapshot, and finally daily transactions on base type 1 account types. Each
            ' step skips account numbers already present so the acno key holds, and only the
            ' accounts-snapshot step keeps a real status.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                strQuery = "insert into #dumytable select acno, branchcode, 0 status from glpl where acno not in (select acno from #dumytable) "
                ExecuteQuery(strQuery, False, 360)
                strQuery = "insert into #dumytable select acno, branchcode, isnull(status, 0) status from " & strAcTableName & " where basetype = 1 and acno not in (select acno from #dumytable) "
                ExecuteQuery(strQuery, False, 360)
                strQuery = "insert into #dumytable select acno, branchcode, 0 status from " & strGLTableName & " where acno not in (select acno from #dumytable) "
                ExecuteQuery(strQuery, False, 360)
                strQuery = "insert into #dumytable select distinct d.acno, d.branchcode, 0 status from dailytransactions d, accounttype t, accounts a where a.acno=d.acno and a.actype=d.actype and a.actype=t.code and a.currencycode=t.currencycode and d.actype = t.code and t.basetype = 1 and d.acno not in (select acno from #dumytable) "
                ExecuteQuery(strQuery, False, 360)
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery = " insert into dumytable select acno, branchcode, 0 as status from glpl where acno not in (select acno from dumytable) "
                ExecuteQuery(strQuery, False, 360)
                strQuery = " insert into dumytable select acno, branchcode, nvl(status, 0) as  status from " & strAcTableName & " where basetype = 1 and acno not in (select acno from dumytable) "
                ExecuteQuery(strQuery, False, 360)
                strQuery = " insert into dumytable select acno, branchcode, 0 as status from " & strGLTableName & " where acno not in (select acno from dumytable) "
                ExecuteQuery(strQuery, False, 360)
                strQuery = " insert into dumytable select distinct d.acno, d.branchcode, 0 as status from dailytransactions d, accounttype t,accounts a where a.acno=d.acno and a.actype=d.actype and a.actype=t.code and UPPER(a.currencycode)=UPPER(t.currencycode) and d.actype = t.code and t.basetype = 1 and d.acno not in (select acno from dumytable) "
                ExecuteQuery(strQuery, False, 360)
            End If

            ' The delete runs before the insert and covers every deposit number and base type for
            ' the date. The delete form without from is accepted by both SQL Server and Oracle.
            strQuery = " delete balcheck where trndate = '" & GetDateStringForSQL(WorkingDate, False) & "'"
            ExecuteQuery(strQuery, False, 360)
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' Positional insert in the balcheck column order used by the other methods, with
                ' depositnumber 0. Example: op 2000, cr 500 and dr 300 give bl 2200. A glpl clear
                ' balance of 2150 with pending 0 gives ms 2150, so df is 50 and the row is kept.
                strQuery = " insert into balcheck select distinct a.acno, '" & GetDateStringForSQL(WorkingDate, False) & "' trndate, 0 as depositnumber, isnull(a.status, 0) status, space(100) particulars, isnull(a.branchcode, 0) branchcode, " & _
                           " op = isnull((select o.openingbalance from " & strAcTableName & StBrkup & "), 0), " & _
                           " cr = isnull((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0), " & _
                           " dr = isnull((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0), " & _
                           " bl = isnull(isnull((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + isnull((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) - isnull((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0), 0), " & _
                           " ms = isnull((select isnull(o.clearbalance, 0) + isnull(o.pendingclg, 0) from glpl " & StBrkup & "), 0), " & _
                           " df = isnull(isnull((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + isnull((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) - isnull((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0) " & _
                           "      - isnull((select isnull(o.clearbalance, 0) + isnull(o.pendingclg, 0) from glpl " & StBrkup & "), 0), 0) " & _
                           " from #dumytable a " & _
                           " where (isnull(isnull((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + isnull((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) " & _
                           "      - isnull((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0) - isnull((select isnull(o.clearbalance, 0) + isnull(o.pendingclg, 0) from glpl " & StBrkup & "), 0), 0)) <> 0 " & _
                           " order by a.acno "
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle form of the same insert, with As aliases and lpad for the blank
                ' particulars; the values and the filter match the SQL Server text.
                strQuery = " insert into balcheck select distinct a.acno, '" & GetDateStringForSQL(WorkingDate, False) & "' trndate, 0 as depositnumber, nvl(a.status, 0) status, lpad(' ',100,' ') as particulars, nvl(a.branchcode, 0) branchcode, " & _
                           "  nvl((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) AS op , " & _
                           "  nvl((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) As cr , " & _
                           "  nvl((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0) As dr , " & _
                           "  nvl(nvl((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + nvl((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) - nvl((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0), 0) As bl , " & _
                           "  nvl((select nvl(o.clearbalance, 0) + nvl(o.pendingclg, 0) from glpl " & StBrkup & "), 0) As ms , " & _
                           "  nvl(nvl((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + nvl((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) - nvl((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0) " & _
                           "      - nvl((select nvl(o.clearbalance, 0) + nvl(o.pendingclg, 0) from glpl " & StBrkup & "), 0), 0) As df  " & _
                           " from dumytable a " & _
                           " where (nvl(nvl((select o.openingbalance from " & strAcTableName & StBrkup & "), 0) + nvl((select sum(d.amount) from dailytransactions d " & StCrCondition & "), 0) " & _
                           "      - nvl((select sum(d.amount) from dailytransactions d " & StDrCondition & "), 0) - nvl((select nvl(o.clearbalance, 0) + nvl(o.pendingclg, 0) from glpl " & StBrkup & "), 0), 0)) <> 0 " & _
                           " order by a.acno "

            End If
            ExecuteQuery(strQuery, True, 360)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateBalCheckRecordsForGLPL", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reconciles deposits per account and deposit number. The opening comes from the deposit
    ''' snapshot of the working date, credits and debits from daily transactions, and the comparison
    ''' balance from live depositmaster; pairs with a nonzero difference go to balcheck. Each amount
    ''' column of a scratch table is filled by its own update, so the order matters:
    ''' calculatebalance needs the opening, credits and debits, and differance needs
    ''' calculatebalance and closingbalance.
    ''' </summary>
    Public Function CreateBalCheckRecordsForDeposit(ByVal WorkingDate As Date) As Boolean
        Try
            ' Oracle keeps the ordinary table name dumybalcheck; SQL Server switches to the
            ' session temporary #dumybalcheck below.
            Dim strCRDeposit As String = "dumybalcheck"

            Dim strAcTableName, strDepTableName As String

            strAcTableName = "accounts" & WorkingDate.ToString("yyyyMMdd")
            strDepTableName = "Deposit" & WorkingDate.ToString("yyyyMMdd")

            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                strCRDeposit = "#dumybalcheck"
                ' Seeds the scratch table from each depositmaster row, with null deposit numbers
                ' and statuses read as 0. The six amount columns are created as numeric zeros so
                ' later arithmetic has a numeric type.
                strQuery = "select acno, isnull(depositnumber, 0) depositnumber, branchcode, isnull(status, 0) status, cast(0 as numeric(15,2)) as openingbalance, cast(0 as numeric(15,2)) as TotalCredit, cast(0 as numeric(15,2)) as TotalDebit, cast(0 as numeric(15,2)) as CalculateBalance, cast(0 as numeric(15,2)) as ClosingBalance, cast(0 as numeric(15,2)) as Differance into " & strCRDeposit & " from depositmaster"
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle drops any leftover dumybalcheck before create table as, because the table
                ' outlives the run.
                DropTableExist(strCRDeposit, True)
                strQuery = "create table " & strCRDeposit & " as select acno, nvl(depositnumber, 0) depositnumber, branchcode, nvl(status, 0) status, to_number('0') as openingbalance, to_number('0') as TotalCredit, to_number('0') as TotalDebit, to_number('0') as CalculateBalance, to_number('0') as ClosingBalance, to_number('0') as Differance  from depositmaster"
            End If
            ExecuteQuery(strQuery, False, 360)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' Keyed on (acno, depositnumber), so each later insert must skip pairs that are
                ' already present.
                strQuery = "alter table " & strCRDeposit & " add constraint pk_" & strCRDeposit & " primary key clustered (acno,depositnumber)"
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery = "alter table " & strCRDeposit & " add constraint pk_" & strCRDeposit & " primary key (acno,depositnumber)"
            End If
            ExecuteQuery(strQuery, False, 360)

            ' Adds base type 6 accounts from live accounts that have no row yet, as depositnumber
            ' 0. Only the four key columns are given, so the amount columns of these rows start
            ' null.
            strQuery = "insert into " & strCRDeposit & " (acno, depositnumber, branchcode, status) select d.acno, 0 depositnumber, d.branchcode, " & GetIsNullForSQL() & "(d.status, 0) status from accounts d where d.basetype = 6 and (d.acno not in (select a.acno from " & strCRDeposit & " a)) "
            ExecuteQuery(strQuery, False, 360)

            ' Adds deposit-snapshot rows whose account is missing or whose deposit number is not
            ' yet listed for that account. Example: an account with depositmaster deposits 1 and 2
            ' and snapshot deposits 1, 2 and 3 gains only deposit 3 here.
            strQuery = "insert into " & strCRDeposit & " (acno, depositnumber, branchcode, status) select d.acno, " & GetIsNullForSQL() & "(d.depositnumber, 0) depositnumber, d.branchcode, " & GetIsNullForSQL() & "(d.status, 0) status from " & strDepTableName & " d where (d.acno not in (select a.acno from " & strCRDeposit & " a)) or (d.depositnumber not in (select a.depositnumber from " & strCRDeposit & " a where d.acno = a.acno)) "
            ExecuteQuery(strQuery, False, 360)

            ' Same as the live-accounts step, but reading base type 6 accounts from the accounts
            ' snapshot of the working date.
            strQuery = "insert into " & strCRDeposit & " (acno, depositnumber, branchcode, status) select d.acno, 0 depositnumber, d.branchcode, " & GetIsNullForSQL() & "(d.status, 0) status from " & strAcTableName & " d where d.basetype = 6 and (d.acno not in (select a.acno from " & strCRDeposit & " a)) "
            ExecuteQuery(strQuery, False, 360)

            ' Adds deposits that have daily transactions on a base type 6 account type, with
            ' status 0. Currency codes are compared upper-cased on both databases.
            strQuery = "insert into " & strCRDeposit & " (acno, depositnumber, branchcode, status) select distinct d.acno, " & GetIsNullForSQL() & "(d.depositnumber, 0) depositnumber, d.branchcode, 0 status from dailytransactions d, accounttype t,accounts a where a.acno=d.acno and a.actype=d.actype and a.actype=t.code and UPPER(a.currencycode)=UPPER(t.currencycode) and d.actype = t.code and t.basetype = 6 and ((d.acno not in (select a.acno from " & strCRDeposit & " a)) or (d.depositnumber not in (select a.depositnumber from " & strCRDeposit & " a where d.acno = a.acno))) "
            ExecuteQuery(strQuery, False, 360)

            ' Resets every amount column to 0, which also replaces the nulls left by the key-only
            ' inserts. Without it, calculatebalance and differance would be null for those rows,
            ' and those rows would then never pass the final nonzero filter.
            strQuery = "Update " & strCRDeposit & " set openingbalance = 0, totalcredit = 0, totaldebit = 0, calculatebalance = 0, closingbalance = 0, differance = 0"
            ExecuteQuery(strQuery, False, 360)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The opening balance from the deposit snapshot is 0 when the status is 9.
                ' Otherwise it is DepositAmount - PartWithdrawal + InterestAmount -
                ' PartwithdrawalDue - InterestPaid + PartwithdrawalPaid - CummulativeTax +
                ' PartwithdrawalTax + ExcessInterest, with nulls as 0. Example: 10000 - 2000 + 500
                ' - 0 - 300 + 0 - 50 + 0 + 0 = 8150. The update-from join touches only rows with a
                ' snapshot match, so the rest keep 0.
                strQuery = "update " & strCRDeposit & " set openingbalance = case when o.status = 9 then 0 else isnull(o.DepositAmount, 0) - isnull(o.PartWithdrawal, 0) + isnull(o.InterestAmount, 0) - isnull(o.PartwithdrawalDue, 0) - isnull(o.InterestPaid, 0) + isnull(o.PartwithdrawalPaid, 0) - isnull(o.CummulativeTax, 0) + isnull(o.PartwithdrawalTax, 0) + isnull(o.ExcessInterest, 0) end from " & strCRDeposit & " d, " & strDepTableName & " o where d.acno = o.acno and d.depositnumber = o.depositnumber "
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle computes the value with a correlated subquery, and the where clause
                ' limits the update to pairs present in the snapshot. Without that limit,
                ' unmatched rows would get null from the subquery instead of keeping 0.
                strQuery = "update " & strCRDeposit & " d set openingbalance = (select case when o.status = 9 then 0 else nvl(o.DepositAmount, 0) - nvl(o.PartWithdrawal, 0) + nvl(o.InterestAmount, 0) - nvl(o.PartwithdrawalDue, 0) - nvl(o.InterestPaid, 0) + nvl(o.PartwithdrawalPaid, 0) - nvl(o.CummulativeTax, 0) + nvl(o.PartwithdrawalTax, 0) + nvl(o.ExcessInterest, 0) end from " & strDepTableName & " o where d.acno = o.acno and d.depositnumber = o.depositnumber) " & _
                           "where (d.acno,d.depositnumber) in (select o.acno,o.depositnumber from " & strCRDeposit & " d,"
                strQuery += strDepTableName & " o where d.acno = o.acno and d.depositnumber = o.depositnumber) "
            End If
            ExecuteQuery(strQuery, False, 360)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' Credits are crdr 1 to 3 with status 0, authorised 1 and type 1 to 26, a wider
                ' type range than the other methods' 1 to 25. The isnull around the sum always
                ' yields a number, so pairs without transactions get 0.
                strQuery = "update " & strCRDeposit & " set totalcredit = (select isnull(sum(d.amount),0) from dailytransactions d Where b.AcNo = d.AcNo And b.DepositNumber = d.DepositNumber and d.status = 0 and d.crdr > 0 and d.crdr < 4 and d.type > 0 and d.type < 27 and d.authorised = 1) from " & strCRDeposit & " b"
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle limits the update to pairs that have qualifying transactions; the other
                ' pairs keep the 0 set by the reset.
                strQuery = "update " & strCRDeposit & " b set totalcredit = (select nvl(sum(d.amount),0) from dailytransactions d Where b.AcNo = d.AcNo And b.DepositNumber = d.DepositNumber and d.status = 0 and d.crdr > 0 and d.crdr < 4 and d.type > 0 and d.type < 27 and d.authorised = 1) "
                strQuery += " WHERE (b.acno, b.depositnumber) IN (select distinct b.acno, b.depositnumber from dailytransactions d," & strCRDeposit & " b Where b.AcNo = d.AcNo And b.DepositNumber = d.DepositNumber and d.status = 0 and d.crdr > 0 and d.crdr < 4 and d.type > 0 and d.type < 27 and d.authorised = 1)"
            End If
            ExecuteQuery(strQuery, False, 360)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' Debits use crdr 4 to 6 with the same status, authorisation and type filters as
                ' the credits.
                strQuery = "update " & strCRDeposit & " set totaldebit = (select isnull(sum(d.amount),0) from dailytransactions d Where b.AcNo = d.AcNo And b.DepositNumber = d.DepositNumber and d.status = 0 and d.crdr > 3 and d.crdr < 7 and d.type > 0 and d.type < 27 and d.authorised = 1) from " & strCRDeposit & " b"
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery = "update " & strCRDeposit & " b set totaldebit = (select nvl(sum(d.amount),0) from dailytransactions d Where b.AcNo = d.AcNo And b.DepositNumber = d.DepositNumber and d.status = 0 and d.crdr > 3 and d.crdr < 7 and d.type > 0 and d.type < 27 and d.authorised = 1) "
                strQuery += " WHERE (b.acno, b.depositnumber) IN ( select distinct b.acno, b.depositnumber from dailytransactions d," & strCRDeposit & " b Where b.AcNo = d.AcNo And b.DepositNumber = d.DepositNumber and d.status = 0 and d.crdr > 3 and d.crdr < 7 and d.type > 0 and d.type < 27 and d.authorised = 1 )"
            End If
            ExecuteQuery(strQuery, False, 360)

            ' Example: an opening of 8150, credits of 1000 and debits of 150 give a
            ' calculatebalance of 9000.
            strQuery = "update " & strCRDeposit & " set calculatebalance = openingbalance + totalcredit - totaldebit"
            ExecuteQuery(strQuery, False, 360)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The closing balance uses the same formula and status 9 rule on live
                ' depositmaster; pairs with no depositmaster row keep a closingbalance of 0.
                strQuery = "update " & strCRDeposit & " set closingbalance = case when o.status = 9 then 0 else isnull(o.DepositAmount, 0) - isnull(o.PartWithdrawal, 0) + isnull(o.InterestAmount, 0) - isnull(o.PartwithdrawalDue, 0) - isnull(o.InterestPaid, 0) + isnull(o.PartwithdrawalPaid, 0) - isnull(o.CummulativeTax, 0) + IsNull(o.PartwithdrawalTax, 0) + IsNull(o.ExcessInterest, 0) end from " & strCRDeposit & " d, Depositmaster o where d.acno = o.acno and d.depositnumber = o.depositnumber"
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery = "update " & strCRDeposit & " d set closingbalance = (select case when o.status = 9 then 0 else nvl(o.DepositAmount, 0) - nvl(o.PartWithdrawal, 0) + nvl(o.InterestAmount, 0) - nvl(o.PartwithdrawalDue, 0) - nvl(o.InterestPaid, 0) + nvl(o.PartwithdrawalPaid, 0) - nvl(o.CummulativeTax, 0) + nvl(o.PartwithdrawalTax, 0) + nvl(o.ExcessInterest, 0) end from Depositmaster o where d.acno = o.acno and d.depositnumber = o.depositnumber) where (d.acno,d.depositnumber) in (select o.acno,o.depositnumber from " & strCRDeposit & " d,Depositmaster o where d.acno = o.acno and d.depositnumber = o.depositnumber)"
            End If
            ExecuteQuery(strQuery, False, 360)

            ' The result is positive when the rebuilt balance is above the master balance.
            ' Example: calculatebalance 9000 and closingbalance 8950 give a differance of 50, so
            ' the pair is written to balcheck.
            strQuery = "update " & strCRDeposit & " set differance = calculatebalance - closingbalance"
            ExecuteQuery(strQuery, False, 360)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' Only nonzero differences are copied, by position in the balcheck column order
                ' shared with the other Create methods, and each row carries its real deposit
                ' number.
                strQuery = " insert into balcheck select distinct acno, '" & GetDateStringForSQL(WorkingDate, False) & "' trndate, " & _
                        " depositnumber, status, space(100) particulars, branchcode, " & _
                        " OpeningBalance , totalcredit, totaldebit, calculatebalance, closingbalance, differance  from " & strCRDeposit & _
                        " where differance <> 0"
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery = " insert into balcheck select distinct acno, '" & GetDateStringForSQL(WorkingDate, False) & "' trndate, " & _
                        " depositnumber, status, lpad(' ',100,' ') as particulars, branchcode, " & _
                        " OpeningBalance , totalcredit, totaldebit, calculatebalance, closingbalance, differance  from " & strCRDeposit & _
                        " where differance <> 0"
            End If
            ' The scratch table is left in place here; on Oracle the next run drops it at the
            ' start.
            ExecuteQuery(strQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateBalCheckRecordsForDeposit", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sums credit-side daily transactions for one account (crdr 1 to 3, type 1 to 25, authorised,
    ''' null or zero status). The isnull wrapper makes an account with no transactions return 0. The
    ''' query text uses isnull whatever DBType is.
    ''' </summary>
    Public Function getaccumulatedint(ByVal dblAcno As Double) As Decimal
        Try
            Dim objscr As Object
            Dim strquery As String = " select isnull(SUM(amount),0) from dailytransactions where isnull(status,0) = 0 and crdr > 0 and crdr < 4 and type > 0 and type < 26 and authorised = 1 and acno = " & dblAcno
            objscr = ExecuteScalar(strquery, True)
            ' ExecuteScalar's Object result is converted to Decimal implicitly, which Option
            ' Strict Off allows; a Nothing result returns 0.
            If Not objscr Is Nothing Then
                Return objscr
            Else
                Return 0
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getaccumulatedint", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Range version of the balance check. For branches pFromBranch to pToBranch and account types
    ''' pFromAcType to pToAcType, it rebuilds balances from pStartDate to pWorkingDate and returns
    ''' the rows whose master balance differs, with account, account-type and branch names. When
    ''' pBaseType is 0 it covers base types 1 to 6. Snapshot tables are the glpl, master and deposit
    ''' tables with pBaseSuffix appended. The view, the result table and the per-pair work tables
    ''' are all created and removed within the call.
    ''' </summary>
    Public Function GetBalCheckRecords(ByVal pBaseSuffix As String, ByVal pFromBranch As Integer, ByVal pToBranch As Integer, ByVal pFromAcType As Integer, ByVal pToAcType As Integer, ByVal pBaseType As Short, ByVal pWorkingDate As Date, ByVal pStartDate As Date) As DataTable
        Dim tmpBalCheck As String
        Dim dtBranch As DataTable
        Dim dtAcType As DataTable
        Dim dtBalCheck As DataTable
        Dim sQuery As String
        Dim dBranchMaster As New dBranchMaster
        Dim dAccountType As New dAccountType
        Dim sView As String

        Try
            ' Branches come back in code order, and the loop below relies on that order to stop
            ' early.
            dtBranch = dBranchMaster.GetList(Enums.EnumClass.myListOptions.CodeOrder, "", 0)
            ' A pBaseType of 0 selects account types of base types 1 to 6; any other value selects
            ' only that base type.
            If pBaseType = 0 Then
                dtAcType = dAccountType.GetListByBaseType(Enums.EnumClass.myListOptions.CodeOrder, "1,2,3,4,5,6")
            Else
                dtAcType = dAccountType.GetListByBaseType(Enums.EnumClass.myListOptions.CodeOrder, pBaseType.ToString)
            End If

            ' Reseeds Rnd from the system timer so the generated names vary between runs.
            Randomize()
            ' The view name joins a random number from 0 to 999 with a ddMMyyHHmmssff timestamp,
            ' such as tmpView followed by 437 and fourteen digits, so separate runs get separate
            ' views.
            sView = "tmpView" & CStr(Int(Rnd() * 1000)) & Now().ToString("ddMMyyHHmmssff")
            ' The view unions monthly and daily transactions with status 0, authorised 1 and
            ' trndate between the start and working dates. Union all keeps every row from both
            ' tables without removing duplicates.
            sQuery = "Create View " & sView & " as select TrnDate,BranchCode,acno,depositnumber,CrDr,Amount,Status,authorised,type,AcType from MonthlyTransactions " & _
                            " where Status=0 and Authorised=1 and TrnDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "' " & _
                            " union all " & _
                            " select TrnDate,BranchCode,acno,depositnumber,CrDr,Amount,Status,authorised,type,AcType from DailyTransactions " & _
                            " where Status=0 and Authorised=1 and TrnDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "' "
            ExecuteQuery(sQuery, True, 180)

            ' Oracle gets an ordinary result table with a random timestamped name, while SQL
            ' Server uses the session temporary #tmpBalChk. The columns match those
            ' CreateBalanceForBrAcType copies in.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                tmpBalCheck = "tmpBalChk" & CStr(Int(Rnd() * 1000)) & Now().ToString("ddMMyyHHmmssff")
                sQuery = " create table " & tmpBalCheck & " (BranchCode int not null,AcNo Number(15) not null,depositnumber Number(6) not null, " & _
                         " CurrencyCode varchar2(10),OpBalance Number(19,4), " & _
                         " Credits Number(19,4),Debits Number(19,4), " & _
                         " CloseBalance Number(19,4), " & _
                         " MasterBalance Number(19,4), " & _
                         " BalanceDiff Number(19,4)) "
            Else
                tmpBalCheck = "#tmpBalChk"
                sQuery = " create table " & tmpBalCheck & " (BranchCode int not null,AcNo Numeric(15,0) not null,depositnumber smallint not null, " & _
                         " CurrencyCode varchar(10),OpBalance money, " & _
                         " Credits money,Debits money, " & _
                         " CloseBalance money, " & _
                         " MasterBalance money, " & _
                         " BalanceDiff money) "
            End If
            ExecuteQuery(sQuery, False, 180)
            For Each drBr As DataRow In dtBranch.Rows
                ' Code 9999 and codes below pFromBranch are skipped, and the first code above
                ' pToBranch ends the loop, which relies on the code order. Example: codes 1, 2, 5,
                ' 7 and 9999 with the range 2 to 5 process 2 and 5, then stop at 7.
                If drBr("Code") = 9999 Or drBr("Code") < pFromBranch Then
                    Continue For
                ElseIf drBr("Code") > pToBranch Then
                    Exit For
                End If

                For Each drAc As DataRow In dtAcType.Rows
                    ' Account types are also in code order, so the first code above pToAcType ends
                    ' the inner loop. Each row carries its currency, so a code that appears with
                    ' several currencies is processed once per currency.
                    If drAc("Code") < pFromAcType Then
                        Continue For
                    ElseIf drAc("Code") > pToAcType Then
                        Exit For
                    End If

                    ' Reports the pair with 0 rows before its work starts;
                    ' CreateBalanceForBrAcType reports again with the candidate count.
                    RaiseEvent ShowProgress("Checking Accounts...", drBr("Code"), drAc("BaseType"), drAc("AlphaCode"), 0)

                    ' Each call appends its nonzero differences to tmpBalCheck and reads the
                    ' shared transaction view.
                    Call CreateBalanceForBrAcType(tmpBalCheck, pBaseSuffix, drBr("Code"), drAc("BaseType"), drAc("AlphaCode"), drAc("Code"), drAc("CurrencyCode"), pWorkingDate, pStartDate, sView)
                Next
            Next
            ' The key (BranchCode, AcNo, depositnumber) is added only after all inserts, so a key
            ' produced by two pairs makes this statement fail and the method throw.
            sQuery = "Alter table " & tmpBalCheck & " add constraint pk_" & tmpBalCheck & " primary key(BranchCode,AcNo,depositnumber)"
            ExecuteQuery(sQuery, False, 180)

            ' Left joins keep result rows even when the account, account-type or branch lookup
            ' finds nothing, leaving those name columns null. The account type is matched on both
            ' code and currency.
            dtBalCheck = OpenDataTable("Select m.BranchCode,m.AcNo,m.depositnumber,m.CurrencyCode, " & _
                            " m.OpBalance,m.Credits,m.Debits,m.CloseBalance,m.MasterBalance,m.BalanceDiff, " & _
                            " a.Name as AcName, b.Name as BrName, a.actype, at.alphacode " & _
                            " from " & tmpBalCheck & " m left outer join Accounts a on m.acno=a.acno " & _
                            " left outer join Accounttype at on a.actype=at.code and a.currencycode=at.currencycode " & _
                            " left outer join BranchMaster b on m.branchcode=b.code " & _
                            " order by m.AcNo,m.depositnumber", "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBalCheckRecords", gModuleName, True)
        Finally
            ' Finally closes the connection and removes the result table and the view whether the
            ' method succeeded or threw. The rows are already in dtBalCheck, which is returned
            ' afterwards.
            Call cnClose()
            Call DropTableExist(tmpBalCheck, True)
            Call DropView(sView, True)
        End Try

        Return dtBalCheck
    End Function

    ''' <summary>
    ''' Handles one branch, account type and currency. It gathers candidate keys into tmp1, copies
    ''' the distinct keys outside branch 9999 into tmp2, fills the opening, master, credit and debit
    ''' amounts by base type, derives CloseBalance and BalanceDiff, and appends nonzero differences
    ''' to sFinalTable. Both work tables are dropped before returning and again in Finally, so the
    ''' fixed SQL Server names #tmp1BalChk and #tmp2BalChk can be created again by the next call.
    ''' </summary>
    Private Sub CreateBalanceForBrAcType(ByVal sFinalTable As String, ByVal pBaseSuffix As String, ByVal pBranchCode As Integer, ByVal pBaseType As Short, ByVal pAcTypeAlpha As String, ByVal pActype As Integer, ByVal pCurrencyCode As String, ByVal pWorkingDate As Date, ByVal pStartDate As Date, ByVal sViewName As String)
        Dim tmp1BalChk As String
        Dim tmp2BalChk As String
        Dim sQuery As String
        Dim lRowCount As Integer
        Try
            ' Oracle work tables get random timestamped names, while SQL Server uses fixed
            ' temporary names.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                tmp1BalChk = "tmp1BalChk" & CStr(Int(Rnd() * 1000)) & Now().ToString("ddMMyyHHmmssff")
                sQuery = " create table " & tmp1BalChk & " (BranchCode int not null,AcNo Number(15) not null,depositnumber Number(6) not null) "
            Else
                tmp1BalChk = "#tmp1BalChk"
                sQuery = " create table " & tmp1BalChk & " (BranchCode int not null,AcNo Numeric(15,0) not null,depositnumber smallint not null) "
            End If
            ExecuteQuery(sQuery, False, 180)

            '------Insert Acnos In Daily/MonthlyTransactions For all Basetypes
            sQuery = "insert into " & tmp1BalChk & " select distinct m.BranchCode,m.acno," & GetIsNullForSQL() & "(m.depositnumber,0) depositnumber" & _
                            " from " & sViewName & " m, accounts a " & _
                            " where m.acno=a.acno and m.TrnDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "'" & _
                            " and m.Status=0 and m.authorised=1 and m.type < 26 and m.BranchCode=" & pBranchCode & _
                            " and m.AcType=" & pActype & _
                            " and a.currencycode='" & (pCurrencyCode & "").Trim.ToUpper & "' "
            ' First candidates: each account with transactions in the view for this branch,
            ' account type and currency (type below 26), with a null deposit number read as 0. The
            ' currency is trimmed and upper-cased before the comparison.
            ExecuteQuery(sQuery, False, 180)

            ' For base type 1, adds every account of this type and currency from the glpl snapshot
            ' and from branchglpl. Neither insert filters by branch or skips keys already present,
            ' so repeats are removed later by the distinct copy into tmp2.
            If pBaseType = 1 Then
                '---------insert GLPL Accounts
                sQuery = "Insert into " & tmp1BalChk & " (BranchCode,AcNo,depositnumber) " & _
                        " select m.branchcode,m.acno,0 from glpl" & pBaseSuffix & " m,accounts a where m.acno=a.acno and a.AcType=" & pActype & " and a.currencycode='" & (pCurrencyCode & "").Trim.ToUpper & "' "
                ExecuteQuery(sQuery, False, 180)

                '-------Insert Branchglpl Accounts
                sQuery = "Insert into " & tmp1BalChk & " (BranchCode,AcNo,depositnumber) " & _
                        " select m.branchcode,m.acno,0 from branchglpl m,accounts a where m.acno=a.acno and a.AcType=" & pActype & " and a.currencycode='" & (pCurrencyCode & "").Trim.ToUpper & "' "
                ExecuteQuery(sQuery, False, 180)


            End If

            '-------Insert Master Accounts which are not closed after start date
            If pBaseType <> 1 And pBaseType <> 6 Then
                ' For base types other than 1 and 6, adds master-snapshot accounts of this branch,
                ' type and currency that are not yet in tmp1. Accounts with status 9 and a
                ' closingdate before the start date are left out. Example: a status 9 account with
                ' a closingdate equal to the start date is still included.
                sQuery = "Insert into " & tmp1BalChk & " (BranchCode,AcNo,depositnumber) " & _
                        " select m.branchcode,m.acno,0 from master" & pBaseSuffix & " m,accounts a where m.acno=a.acno and m.BranchCode=" & pBranchCode & " and a.AcType=" & pActype & " and a.currencycode='" & (pCurrencyCode & "").Trim.ToUpper & "' " & _
                        " and (" & GetIsNullForSQL() & "(a.status,0) <> 9 or (a.status=9 and a.closingdate>='" & GetDateStringForSQL(pStartDate, False) & "')) " & _
                        " and m.Acno not in (select Acno from " & tmp1BalChk & ") "
                ExecuteQuery(sQuery, False, 180)


                '-------Insert AccountMaster Accounts which are not closed after start date
                sQuery = "Insert into " & tmp1BalChk & " (BranchCode,AcNo,depositnumber) " & _
                        " select m.branchcode,m.acno,0 from AccountMaster m,accounts a where m.acno=a.acno and m.BranchCode=" & pBranchCode & " and a.AcType=" & pActype & " and a.currencycode='" & (pCurrencyCode & "").Trim.ToUpper & "' " & _
                        " and (" & GetIsNullForSQL() & "(a.status,0) <> 9 or (a.status=9 and a.closingdate>='" & GetDateStringForSQL(pStartDate, False) & "')) " & _
                        " and m.Acno not in (select Acno from " & tmp1BalChk & ")"
                ' Then adds live AccountMaster accounts under the same branch, type, currency and
                ' status rules, again skipping accounts already present.
                ExecuteQuery(sQuery, False, 180)

            End If

            '-------Insert Deposit Accounts which are not closed after start date
            If pBaseType = 6 Then
                ' Base type 6: adds each deposit from the deposit snapshot with its deposit
                ' number, under the account status rule. Existing keys are not excluded, so
                ' duplicates are left to the distinct copy.
                sQuery = "Insert into " & tmp1BalChk & " (BranchCode,AcNo,depositnumber) " & _
                        " select m.branchcode,m.acno,m.depositnumber from deposit" & pBaseSuffix & " m,accounts a where m.acno=a.acno  and m.BranchCode=" & pBranchCode & " and a.AcType=" & pActype & " and a.currencycode='" & (pCurrencyCode & "").Trim.ToUpper & "' " & _
                        " and (" & GetIsNullForSQL() & "(a.status,0) <> 9 or (a.status=9 and a.closingdate>='" & GetDateStringForSQL(pStartDate, False) & "')) "
                ExecuteQuery(sQuery, False, 180)


                '-------Insert DepositMaster Accounts which are not closed after start date
                sQuery = "Insert into " & tmp1BalChk & " (BranchCode,AcNo,depositnumber) " & _
                        " select m.branchcode,m.acno,m.depositnumber from depositMaster m,accounts a " & _
                        " where m.acno=a.acno  and m.BranchCode=" & pBranchCode & " and a.AcType=" & pActype & " and a.currencycode='" & (pCurrencyCode & "").Trim.ToUpper & "' " & _
                        " and (" & GetIsNullForSQL() & "(a.status,0) <> 9 or (a.status=9 and a.closingdate>='" & GetDateStringForSQL(pStartDate, False) & "')) " & _
                        " and (" & GetIsNullForSQL() & "(m.status,0) <> 9 or (m.status=9 and m.closingdate>='" & GetDateStringForSQL(pStartDate, False) & "')) "
                ' Adds live depositMaster deposits, applying the status 9 closing-date rule to
                ' both the account and the deposit.
                ExecuteQuery(sQuery, False, 180)

            End If

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' tmp2 holds the per-key amounts and has the same columns as the final result
                ' table.
                tmp2BalChk = "tmp2BalChk" & CStr(Int(Rnd() * 1000)) & Now().ToString("ddMMyyHHmmssff")
                sQuery = " create table " & tmp2BalChk & " (BranchCode int not null,AcNo Number(15) not null,depositnumber Number(6) not null, " & _
                         " CurrencyCode varchar2(10),OpBalance Number(19,4), " & _
                         " Credits Number(19,4), Debits Number(19,4), " & _
                         " CloseBalance Number(19,4), " & _
                         " MasterBalance Number(19,4), " & _
                         " BalanceDiff Number(19,4)) "
            Else
                tmp2BalChk = "#tmp2BalChk"
                sQuery = " create table " & tmp2BalChk & " (BranchCode int not null,AcNo Numeric(15,0) not null,depositnumber smallint not null, " & _
                         " CurrencyCode varchar(10),OpBalance money, " & _
                         " Credits money,Debits money, " & _
                         " CloseBalance money, " & _
                         " MasterBalance money, " & _
                         " BalanceDiff money) "
            End If
            ExecuteQuery(sQuery, False, 180)

            sQuery = "insert into " & tmp2BalChk & "(BranchCode,acno,depositnumber) select distinct BranchCode,acno,depositnumber from " & tmp1BalChk & " where BranchCode<>9999"
            ' Branch 9999 is excluded here as it is in the caller's branch loop. The ExecuteQuery
            ' result is kept as the number of candidate keys.
            lRowCount = ExecuteQuery(sQuery, False, 180)

            Call ExecuteQuery("Drop Table " & tmp1BalChk, False, 180)
            ' With no candidates, both tables are dropped and nothing is added for this pair.
            If lRowCount <= 0 Then
                Call ExecuteQuery("Drop Table " & tmp2BalChk, False, 180)
                Exit Sub
            End If

            RaiseEvent ShowProgress("Checking Balance.... ", pBranchCode, pBaseType, pAcTypeAlpha, lRowCount)

            ' Every row takes the pair's currency, trimmed and upper-cased.
            sQuery = "Update " & tmp2BalChk & " set currencycode='" & (pCurrencyCode & "").Trim.ToUpper & "'"
            Call ExecuteQuery(sQuery, False, 180)

            ' Non-deposit keys are (BranchCode, AcNo); deposit keys add depositnumber, because one
            ' account can hold several deposits.
            If pBaseType <> 6 Then
                sQuery = "Alter table " & tmp2BalChk & " add constraint pk_" & tmp2BalChk & " primary key(BranchCode,AcNo)"
                Call ExecuteQuery(sQuery, False, 180)
            Else
                sQuery = "Alter table " & tmp2BalChk & " add constraint pk_" & tmp2BalChk & " primary key(BranchCode,AcNo,depositnumber)"
                Call ExecuteQuery(sQuery, False, 180)
            End If

            ' Oracle updates use a correlated subquery plus an in-list so that only rows with a
            ' source row change. Rows without a source row keep null, which CloseBalance and
            ' BalanceDiff later treat as 0.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                If pBaseType = 1 Then
                    ' Base type 1: the opening is clearbalance from the glpl snapshot and the
                    ' master balance is closingbalance from branchglpl, both matched on account
                    ' and branch.
                    sQuery = "Update " & tmp2BalChk & " t set OpBalance = " & _
                            " (Select m.clearbalance " & _
                            " from glpl" & pBaseSuffix & " m " & _
                            " where m.acno=t.acno And m.BranchCode = t.branchcode) " & _
                            " where  t.acno in (select t.acno " & _
                            " from glpl" & pBaseSuffix & " m, " & tmp2BalChk & " t " & _
                            " where t.acno = m.acno And m.BranchCode = t.branchcode) "
                    Call ExecuteQuery(sQuery, False, 180)

                    sQuery = "Update " & tmp2BalChk & " t set MasterBalance = " & _
                            " (Select m.closingbalance " & _
                            " from branchglpl m " & _
                            " where m.acno=t.acno And m.BranchCode = t.branchcode) " & _
                            " where  t.acno in (select t.acno " & _
                            " from branchglpl m, " & tmp2BalChk & " t " & _
                            " where t.acno = m.acno And m.BranchCode = t.branchcode) "
                    Call ExecuteQuery(sQuery, False, 180)

                ElseIf pBaseType <> 6 Then
                    ' Other non-deposit types: the opening is clearbalance plus pendingclg from
                    ' the master snapshot, with nulls as 0.
                    sQuery = "Update " & tmp2BalChk & " t set OpBalance = " & _
                            " (select nvl(m.clearbalance,0)+nvl(m.pendingclg,0) " & _
                            " from master" & pBaseSuffix & " m " & _
                            " where m.acno=t.acno And m.BranchCode = t.branchcode) " & _
                            " where  t.acno in (select t.acno " & _
                            " from master" & pBaseSuffix & " m, " & tmp2BalChk & " t " & _
                            " where m.acno=t.acno And m.BranchCode = t.branchcode) "
                    Call ExecuteQuery(sQuery, False, 180)

                    ' The master balance is the same sum taken from live AccountMaster.
                    sQuery = "Update " & tmp2BalChk & " t set MasterBalance = " & _
                            " (Select nvl(m.clearbalance,0)+nvl(m.pendingclg,0) " & _
                            " from AccountMaster m " & _
                            " where m.acno=t.acno And m.BranchCode = t.branchcode) " & _
                            " where  t.acno in (select t.acno " & _
                            " from AccountMaster m, " & tmp2BalChk & " t " & _
                            " where m.acno=t.acno And m.BranchCode = t.branchcode) "
                    Call ExecuteQuery(sQuery, False, 180)

                ElseIf pBaseType = 6 Then
                    ' Deposits: depositamount - PartWithdrawal + InterestAmount - (InterestPaid -
                    ' PartWithdrawalPaid) - (CummulativeTax - PartWithdrawalTax) - PenalAmount -
                    ' TDSRecoverable, with nulls as 0, from the deposit snapshot. Example: 10000 -
                    ' 0 + 600 - (200 - 0) - (60 - 0) - 0 - 0 = 10340.
                    sQuery = "Update " & tmp2BalChk & " t set OpBalance = " & _
                            " (Select nvl(m.depositamount,0)-nvl(m.PartWithdrawal,0)+nvl(m.InterestAmount,0)-(nvl(m.InterestPaid,0)-nvl(m.PartWithdrawalPaid,0))- (nvl(m.CummulativeTax,0) - nvl(m.PartWithdrawalTax,0)) - nvl(m.PenalAmount,0) - nvl(m.TDSRecoverable,0) " & _
                            " from deposit" & pBaseSuffix & " m " & _
                            " where m.acno=t.acno And m.BranchCode = t.branchcode and m.depositnumber=t.depositnumber) " & _
                            " where  t.acno in (select t.acno " & _
                            " from deposit" & pBaseSuffix & " m, " & tmp2BalChk & " t " & _
                            " where m.acno=t.acno And m.BranchCode = t.branchcode and m.depositnumber=t.depositnumber) "
                    Call ExecuteQuery(sQuery, False, 180)


                    ' The same deposit formula applied to live depositmaster gives the master
                    ' balance.
                    sQuery = "Update " & tmp2BalChk & " t set MasterBalance = " & _
                            " (Select nvl(m.depositamount,0)-nvl(m.PartWithdrawal,0)+nvl(m.InterestAmount,0)-(nvl(m.InterestPaid,0)-nvl(m.PartWithdrawalPaid,0))- (nvl(m.CummulativeTax,0) - nvl(m.PartWithdrawalTax,0)) - nvl(m.PenalAmount,0) - nvl(m.TDSRecoverable,0) " & _
                            " from depositmaster m " & _
                            " where m.acno=t.acno And m.BranchCode = t.branchcode and m.depositnumber=t.depositnumber) " & _
                            " where  t.acno in (select t.acno " & _
                            " from depositmaster m, " & tmp2BalChk & " t " & _
                            " where m.acno=t.acno And m.BranchCode = t.branchcode and m.depositnumber=t.depositnumber) "
                    Call ExecuteQuery(sQuery, False, 180)
                End If

                If pBaseType <> 6 Then
                    '-------Fetch Credits Based on Non-Deposit Data
                    sQuery = "Update " & tmp2BalChk & " t set Credits= " & _
                            " (Select ab.amount " & _
                            " from (select m.acno,SUM(m.Amount) Amount from " & sViewName & " m " & _
                            " where m.TrnDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "' and m.Status=0 and m.authorised=1 " & _
                            " and m.type < 26 and m.BranchCode=" & pBranchCode & " and m.AcType=" & pActype & " and m.CrDr<4 group by m.Acno) ab " & _
                            " where ab.Acno = t.Acno) " & _
                            " where  t.acno in (select t.acno " & _
                            " from " & sViewName & " m, " & tmp2BalChk & " t " & _
                            " where m.TrnDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "' and m.Status=0 and m.authorised=1 " & _
                            " and m.type < 26 and m.BranchCode=" & pBranchCode & " and m.AcType=" & pActype & " and m.CrDr<4  and m.acno=t.acno) "
                    ' Credits are CrDr below 4, summed per account for this branch and type over
                    ' the date range with type below 26. The in-list leaves accounts without
                    ' credits null.
                    Call ExecuteQuery(sQuery, False, 180)

                    '-------Fetch Debits Based On Non-Deposit 
                    sQuery = "Update " & tmp2BalChk & " t set Debits= " & _
                            " (Select ab.amount " & _
                            " from (select m.acno,SUM(m.Amount) Amount from " & sViewName & " m " & _
                            " where m.TrnDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "' and m.Status=0 and m.authorised=1 " & _
                            " and m.type < 26 and m.BranchCode=" & pBranchCode & " and m.AcType=" & pActype & " and m.CrDr>3 group by m.Acno) ab " & _
                            " where ab.Acno = t.Acno) " & _
                            " where  t.acno in (select t.acno " & _
                            " from " & sViewName & " m, " & tmp2BalChk & " t " & _
                            " where m.TrnDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "' and m.Status=0 and m.authorised=1 " & _
                            " and m.type < 26 and m.BranchCode=" & pBranchCode & " and m.AcType=" & pActype & " and m.CrDr>3  and m.acno=t.acno) "
                    ' Debits are CrDr above 3, summed under the same filters.
                    Call ExecuteQuery(sQuery, False, 180)
                Else
                    '-------Fetch Credits Based on Deposit Data
                    sQuery = "Update " & tmp2BalChk & " t set Credits= " & _
                            " (Select ab.amount " & _
                            " from (select m.acno,m.depositnumber,SUM(m.Amount) Amount from " & sViewName & " m " & _
                            " where m.TrnDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "' and m.Status=0 and m.authorised=1 " & _
                            " and m.type < 26 and m.BranchCode=" & pBranchCode & " and m.AcType=" & pActype & " and m.CrDr<4 group by m.Acno,m.DepositNumber) ab " & _
                            " where ab.Acno = t.Acno And ab.DepositNumber = t.depositnumber) " & _
                            " where  t.acno in (select t.acno " & _
                            " from " & sViewName & " m, " & tmp2BalChk & " t " & _
                            " where m.TrnDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "' and m.Status=0 and m.authorised=1 " & _
                            " and m.type < 26 and m.BranchCode=" & pBranchCode & " and m.AcType=" & pActype & " and m.CrDr<4  and m.acno=t.acno And m.DepositNumber = t.depositnumber) "
                    ' Deposit credits are summed per account and deposit number and matched on
                    ' both.
                    Call ExecuteQuery(sQuery, False, 180)

                    '-------Fetch Debits Based on Deposit Data
                    sQuery = "Update " & tmp2BalChk & " t set Debits= " & _
                            " (Select ab.amount " & _
                            " from (select m.acno,m.depositnumber,SUM(m.Amount) Amount from " & sViewName & " m " & _
                            " where m.TrnDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "' and m.Status=0 and m.authorised=1 " & _
                            " and m.type < 26 and m.BranchCode=" & pBranchCode & " and m.AcType=" & pActype & " and m.CrDr>3 group by m.Acno,m.DepositNumber) ab " & _
                            " where ab.Acno = t.Acno And ab.DepositNumber = t.depositnumber) " & _
                            " where  t.acno in (select t.acno " & _
                            " from " & sViewName & " m, " & tmp2BalChk & " t " & _
                            " where m.TrnDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "' and m.Status=0 and m.authorised=1 " & _
                            " and m.type < 26 and m.BranchCode=" & pBranchCode & " and m.AcType=" & pActype & " and m.CrDr>3  and m.acno=t.acno And m.DepositNumber = t.depositnumber) "
                    ' Deposit debits are summed per account and deposit number in the same way.
                    Call ExecuteQuery(sQuery, False, 180)
                End If
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' SQL Server computes the same values as the Oracle branch through update-from
                ' joins, which change only rows that find a source row; the others stay null.
                If pBaseType = 1 Then
                    sQuery = "Update t set OpBalance = m.clearbalance" & _
                            " from glpl" & pBaseSuffix & " m, " & tmp2BalChk & " t" & _
                            " where m.acno=t.acno And m.BranchCode = t.branchcode"
                    Call ExecuteQuery(sQuery, False, 180)

                    sQuery = "Update t set MasterBalance = m.closingbalance" & _
                            " from branchglpl m, " & tmp2BalChk & " t" & _
                            " where m.acno=t.acno And m.BranchCode = t.branchcode"
                    Call ExecuteQuery(sQuery, False, 180)

                ElseIf pBaseType <> 6 Then
                    sQuery = "Update t set OpBalance = isnull(m.clearbalance,0)+isnull(m.pendingclg,0)" & _
                            " from master" & pBaseSuffix & " m, " & tmp2BalChk & " t" & _
                            " where m.acno=t.acno And m.BranchCode = t.branchcode"
                    Call ExecuteQuery(sQuery, False, 180)


                    sQuery = "Update t set MasterBalance = isnull(m.clearbalance,0)+isnull(m.pendingclg,0)" & _
                            " from AccountMaster m, " & tmp2BalChk & " t" & _
                            " where m.acno=t.acno And m.BranchCode = t.branchcode"
                    Call ExecuteQuery(sQuery, False, 180)
                ElseIf pBaseType = 6 Then
                    sQuery = "Update t set OpBalance = isnull(m.depositamount,0)-isnull(m.PartWithdrawal,0)+isnull(m.InterestAmount,0)-(isnull(m.InterestPaid,0)-isnull(m.PartWithdrawalPaid,0))- (isnull(m.CummulativeTax,0) - isnull(m.PartWithdrawalTax,0)) - isnull(m.PenalAmount,0) - isnull(m.TDSRecoverable,0)" & _
                            " from deposit" & pBaseSuffix & " m, " & tmp2BalChk & " t" & _
                            " where m.acno=t.acno And m.BranchCode = t.branchcode and m.depositnumber=t.depositnumber"
                    Call ExecuteQuery(sQuery, False, 180)

                    sQuery = "Update t set MasterBalance = isnull(m.depositamount,0)-isnull(m.PartWithdrawal,0)+isnull(m.InterestAmount,0)-(isnull(m.InterestPaid,0)-isnull(m.PartWithdrawalPaid,0))- (isnull(m.CummulativeTax,0) - isnull(m.PartWithdrawalTax,0)) - isnull(m.PenalAmount,0) - isnull(m.TDSRecoverable,0)" & _
                            " from depositmaster m, " & tmp2BalChk & " t" & _
                            " where m.acno=t.acno And m.BranchCode = t.branchcode and m.depositnumber=t.depositnumber"
                    Call ExecuteQuery(sQuery, False, 180)
                End If
                If pBaseType <> 6 Then
                    '-------Fetch Credits Based on Non-Deposit Data
                    sQuery = "Update t set Credits= ab.amount " & _
                            " from (select m.acno,SUM(m.Amount) Amount from " & sViewName & " m " & _
                            " where m.TrnDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "' and m.Status=0 and m.authorised=1 " & _
                            " and m.type < 26 and m.BranchCode=" & pBranchCode & " and m.AcType=" & pActype & " and m.CrDr<4 group by m.Acno) ab, " & tmp2BalChk & " t " & _
                            " where ab.Acno = t.Acno "
                    ' Credits per account. The join is on Acno alone, because the inner select
                    ' already limits the branch, account type and date range.
                    Call ExecuteQuery(sQuery, False, 180)

                    '-------Fetch Debits Based on Non-Deposit 
                    sQuery = "Update t set Debits= ab.amount " & _
                            " from (select m.acno,SUM(m.Amount) Amount from " & sViewName & " m " & _
                            " where m.TrnDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "' and m.Status=0 and m.authorised=1 " & _
                            " and m.type < 26 and m.BranchCode=" & pBranchCode & " and m.AcType=" & pActype & " and m.CrDr>3 group by m.Acno) ab, " & tmp2BalChk & " t " & _
                            " where ab.Acno = t.Acno "
                    ' Debits per account, joined the same way as the credits.
                    Call ExecuteQuery(sQuery, False, 180)
                Else
                    '-------Fetch Credits Based on Deposit Data
                    sQuery = "Update t set Credits= ab.amount " & _
                            " from (select m.acno,m.depositnumber,SUM(m.Amount) Amount from " & sViewName & " m " & _
                            " where m.TrnDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "' and m.Status=0 and m.authorised=1 " & _
                            " and m.type < 26 and m.BranchCode=" & pBranchCode & " and m.AcType=" & pActype & " and m.CrDr<4 group by m.Acno,m.DepositNumber) ab, " & tmp2BalChk & " t " & _
                            " where ab.Acno = t.Acno And ab.DepositNumber = t.depositnumber"
                    ' Deposit credits are joined on both account and deposit number.
                    Call ExecuteQuery(sQuery, False, 180)
                    '-------Fetch Debits Based on Deposit Data
                    sQuery = "Update t set Debits= ab.amount " & _
                            " from (select m.acno,m.depositnumber,SUM(m.Amount) Amount from " & sViewName & " m " & _
                            " where m.TrnDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pWorkingDate, False) & "' and m.Status=0 and m.authorised=1 " & _
                            " and m.type < 26 and m.BranchCode=" & pBranchCode & " and m.AcType=" & pActype & " and m.CrDr>3 group by m.Acno,m.DepositNumber) ab, " & tmp2BalChk & " t " & _
                            " where ab.Acno = t.Acno And ab.DepositNumber = t.depositnumber"
                    ' Deposit debits are joined on both account and deposit number.
                    Call ExecuteQuery(sQuery, False, 180)
                End If
            End If


            '========== Fetch Close Balance
            sQuery = "Update " & tmp2BalChk & " set CloseBalance = " & GetIsNullForSQL() & "(OpBalance,0)+" & GetIsNullForSQL() & "(Credits,0)-" & GetIsNullForSQL() & "(Debits,0)"
            ' Nulls count as 0. Example: an opening of 5000, credits of 1000 and debits of 400
            ' give 5600; with credits null the result is 4600.
            Call ExecuteQuery(sQuery, False, 180)

            ' The sign is master minus rebuilt, the reverse of balcheck's df column. Example:
            ' MasterBalance 5650 and CloseBalance 5600 give 50. A key with no master row has
            ' MasterBalance null, so its difference is minus its CloseBalance.
            sQuery = "Update " & tmp2BalChk & " set BalanceDiff = " & GetIsNullForSQL() & "(MasterBalance,0)-" & GetIsNullForSQL() & "(CloseBalance,0)"
            Call ExecuteQuery(sQuery, False, 180)

            '---Insert In Final Table
            sQuery = "Insert into " & sFinalTable & " (BranchCode,AcNo,depositnumber,CurrencyCode,OpBalance,Credits,Debits,CloseBalance,MasterBalance,BalanceDiff) " & _
                     " select BranchCode,AcNo,depositnumber,CurrencyCode,OpBalance,Credits,Debits,CloseBalance,MasterBalance,BalanceDiff" & _
                     " from " & tmp2BalChk & _
                     " where BalanceDiff is not null and BalanceDiff <> 0"
            ' Only keys with a nonzero, non-null difference reach the caller's result table.
            Call ExecuteQuery(sQuery, False, 180)

            ' Dropping tmp2 here lets the next pair recreate the fixed SQL Server name.
            Call ExecuteQuery("Drop Table " & tmp2BalChk, False, 180)
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateBalanceForBrAcType", gModuleName, True)
        Finally
            ' Finally repeats both drops through DropTableExist, so a failure partway through
            ' still clears the work tables.
            Call DropTableExist(tmp1BalChk, False)
            Call DropTableExist(tmp2BalChk, False)
        End Try

    End Sub
End Class
