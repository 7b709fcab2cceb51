' Runs the SQL behind day-begin and day-end processing of a banking ledger. Write methods move
' flagged transactions into the new working date, turn closing balances into opening ones with
' dated snapshot tables, and roll cashier and vault figures. They also advance loan and deposit
' instalments, stamp interest application dates and fill recovery worklists. Read methods return
' DataTables of deposits, loans and accounts due for renewal, transfer, provision, interest or
' charges, and UpdateRecord can write them back. Dates and account numbers are concatenated into
' the SQL text. The class holds no state beyond two constants, so jobs pass results to each other
' only through the tables.
#Region " Imports "

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports Functions
Imports System.Transactions
#End Region
''' <summary>
''' Queries for the day-begin and day-end steps. Most methods build one statement per DBType because
''' SQL Server and Oracle differ in null handling, date arithmetic and UPDATE...FROM, so a change to
''' one branch needs the same change in its twin. Every method passes failures to LANVOVEXError and
''' rethrows, except the inner block of GenerateCollectionRecoveryData.
''' </summary>
Public Class dNewDate
    Inherits DataCommon
#Region " Function Level Constants "
    'Function Level Constants
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dNewDate"
    ''' <summary>
    ''' Name given to most DataTables this class returns. Some methods pass their own name instead,
    ''' such as loandetails, forwardintchq, TODIntCalDaily or CapitalNotesFDs, and
    ''' GetRecordsForTODIntCalcDayBegin passes an empty string. Code that looks up a returned table
    ''' by name has to use the name its method chose.
    ''' </summary>
    Protected Const TableName As String = "NewDate"
#End Region

    Public Function NewDateProcess() As Boolean
        Try
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "NewDateProcess", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Moves the FriTransTrn rows flagged tokenid 'Y' for LastDate into the new day. They are
    ''' copied into dailytransactions, their CrDr 3 and 6 are swapped, they are redated to
    ''' WorkingDate under a new scroll and batch number, their Auto values are renumbered per
    ''' branch, and glpl clear balances are recomputed from the new scroll. The steps must run in
    ''' this order: the swap and redate statements find the copied rows by their old trndate and
    ''' Auto, and the renumbering then replaces those values.
    ''' </summary>
    Public Function FriTransReversal(ByVal LastDate As Date, ByVal WorkingDate As Date) As Boolean
        Try
            Dim lDataTable As DataTable
            Dim sqlStr As String
            Dim objRunningNumbers As dRunningNumbers
            Dim batchnumber, mctr, selectScroll As Integer
            Dim lDataRow As DataRow
            Dim lastbrno As Integer = 0
            objRunningNumbers = New dRunningNumbers()
            ' Both running numbers are taken before any SQL runs, so every row moved by this call
            ' shares one ScrollID and one TDBatchNumber. selectScroll is then the key for the
            ' renumbering query and for both clearbalance updates. This keeps rows moved by
            ' earlier calls out of those steps, even though they also carry vouchertakenfrom 195.
            selectScroll = objRunningNumbers.NextNumber(RunningNumbersEnum.ScrollID)
            batchnumber = objRunningNumbers.NextNumber(RunningNumbersEnum.TDBatchNumber)
            ' select * fills the listed dailytransactions columns by position from FriTransTrn, so
            ' both tables must keep the same columns in the same order. A column added to only one
            ' of them makes the insert fail or shifts values into the wrong columns. Every
            ' FriTransTrn row of LastDate with tokenid 'Y' is copied, whatever its CrDr. Each copy
            ' keeps LastDate and its old Auto until the redate step below.
            sqlStr = " insert into dailytransactions " & _
                     "(Auto, TrnDate, BranchCode, Acno, DepositNumber, Status, Type, CrDr, Amount, WorkingBalance, Particulars, " & _
                     "AcType, LedgerNumber, ChequeNumber, ChequeAlpha, ChequeDate, PassingIndicator, " & _
                     " LoanAdjIndicator, FriTransIndicator, VoucherNumber, VoucherTakenFrom, VoucherType, ScrollID, TokenID, " & _
                     "TDBatchNumber, CashierAuto, CashierOption, AdviceFlag, DenominationFlag, SystemGenerated, CorrectionInd, " & _
                     "CorrectionTime, CorrectionOperator, CorrectionAuthoriser, CorrectionNode, ValueDate, PrintedInPassBook, " & _
                     "EntryTime, EntryNode, AuthorisationTime, AuthorisationNode, Operator, Supervisor, Authorised, ChannelID, " & _
                     "ChannelSubID, PrintAdvice, PrintVoucher, PrintReceipt, PrintImmediate, TransactionCode, RejectCode, " & _
                     "ActualCharge, OffLineInd, FundsTrf, DeleteFlag, CurrencyCode, CurrencyRate, CurrencyAmount) " & _
                     " select * FROM FriTransTrn where tokenid = 'Y' and trndate = '" & _
                     GetDateStringForSQL(LastDate, False) & "'"
            ExecuteQuery(sqlStr, True, TransactionTimeOut)

            ' First half of a CrDr swap on the copied rows: a row whose source FriTransTrn row has
            ' CrDr 3 becomes 6. The second half matches on f.CrDr = 6 as well as d.crdr = 6, so a
            ' row turned from 3 into 6 here is not turned back. Traced through: source 3 ends as
            ' 6, source 6 ends as 3, and any other CrDr is left alone. On Oracle the match is a
            ' correlated IN on Auto; on SQL Server it is an UPDATE...FROM joined on branch, Auto
            ' and date.
            If DBType = DataBaseTypeEnum.Oracle Then
                sqlStr = " update dailytransactions d set d.crdr = 6 " & _
                  " Where d.auto in (select auto from fritranstrn f where d.branchcode = f.branchcode and d.trndate = f.trndate" & _
                  " And f.CrDr = 3 " & _
                  " and UPPER(f.tokenid) = 'Y')" & _
                  " and d.crdr = 3"
            Else
                sqlStr = " update dailytransactions set crdr = 6" & _
                          " from dailytransactions d, fritranstrn f" & _
                          " Where d.branchcode = f.branchcode and d.Auto = f.Auto and d.trndate = f.trndate And f.CrDr = 3" & _
                          " and d.crdr = 3 and f.tokenid = 'Y'"
            End If
            ExecuteQuery(sqlStr, True, TransactionTimeOut)

            ' Second half of the swap, with the database branches tested in the opposite order to
            ' the first half. Both halves must run before the redate below. They join FriTransTrn
            ' on trndate, which equals LastDate only until that statement moves the rows.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                sqlStr = " update dailytransactions set crdr = 3 " & _
                        " from dailytransactions d, fritranstrn f " & _
                        "  Where d.branchcode = f.branchcode and d.Auto = f.Auto and d.trndate = f.trndate" & _
                        " And f.CrDr = 6" & _
                        " and d.crdr = 6 " & _
                        " and f.tokenid = 'Y'"
                ExecuteQuery(sqlStr, True, TransactionTimeOut)

            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                sqlStr = " update dailytransactions d set d.crdr = 3 " & _
                        " Where d.auto in" & _
                        " (select auto from  fritranstrn f where d.branchcode = f.branchcode and d.trndate = f.trndate" & _
                        " And f.CrDr = 6 " & _
                        " and UPPER(f.tokenid) = 'Y') " & _
                        " and d.crdr = 6"
                ExecuteQuery(sqlStr, True, TransactionTimeOut)
            End If

            ' Redates the copied rows to WorkingDate and stamps them with value date WorkingDate,
            ' fritransindicator 0, vouchertakenfrom 195, Authorised 1, and the scroll and batch
            ' numbers drawn above. The exists test joins on branch and Auto while both still hold
            ' their FriTransTrn values. It also limits the update to LastDate rows, so other rows
            ' of LastDate in dailytransactions stay as they are.
            sqlStr = " update dailytransactions set trndate = '" & _
                      GetDateStringForSQL(WorkingDate, False) & "', fritransindicator = 0, vouchertakenfrom = 195, valuedate = '" & _
                      GetDateStringForSQL(WorkingDate, False) & "',Authorised = 1, " & _
            "scrollid = " & selectScroll & ", tdbatchnumber = " & batchnumber & _
            " where trndate = '" & GetDateStringForSQL(LastDate, False) & "' and exists (select 1 from fritranstrn f" & _
            " where f.branchcode = dailytransactions.branchcode and f.auto = dailytransactions.auto" & _
            " and f.tokenid = 'Y' and f.trndate = '" & GetDateStringForSQL(LastDate, False) & "')"

            ExecuteQuery(sqlStr, True, TransactionTimeOut)

            ' Reads back the rows moved by this call, found by marker 195 and the new scroll. Only
            ' rows with CrDr 3 or 6 come back, so moved rows with any other CrDr keep their old
            ' Auto. Sorting by branch and then Auto lets the loop below number each branch as one
            ' unbroken run.
            sqlStr = "select * from dailytransactions where vouchertakenfrom = 195 and crdr in(3,6)" & _
                    " and scrollid = " & selectScroll & " order by branchcode, auto "

            lDataTable = OpenDataTable(sqlStr, "dailytransactions", True)

            ' Gives each branch its own block of Auto values. Branch 12 starts at 12 * 100000, so
            ' its rows get 1200001, 1200002 and so on, and branch 13 restarts at 1300001. A branch
            ' can take 100000 rows before its numbers reach the next branch's first value. The
            ' counter resets only when the branch code changes, which is why the query must sort
            ' by branch first.
            If Not lDataTable Is Nothing AndAlso lDataTable.Rows.Count > 0 Then
                mctr = 0
                lastbrno = 0
                For Each lDataRow In lDataTable.Rows
                    If lDataRow("branchcode") <> lastbrno Then
                        mctr = 0
                        mctr = Val(lDataRow("branchcode")) * 100000
                    End If
                    lastbrno = lDataRow("branchcode")
                    mctr = mctr + 1
                    lDataRow("auto") = mctr
                Next
                UpdateDataTable(lDataTable)
            End If
            lDataTable = Nothing

            ' On SQL Server, clearbalance becomes the account's openingbalance plus this scroll's
            ' amounts with CrDr below 4, less its amounts with CrDr above 3. Example: opening 1000
            ' with moved rows of 300 at CrDr 3 and 50 at CrDr 6 gives 1000 + 300 - 50 = 1250. The
            ' where clause takes every glpl account that appears anywhere in dailytransactions. An
            ' account with no row in this scroll gets its openingbalance back, because both sums
            ' fall back to 0.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                Dim tmpsql As String
                tmpsql = "update glpl set glpl.clearbalance = " & _
                   "(select isnull(openingbalance, 0) from accounts " & _
                   "where glpl.acno = accounts.acno) + " & _
                   "(select distinct (select isnull(sum(d.amount), 0) " & _
                   "from dailytransactions d where glpl.acno = d.acno " & _
                   "and d.crdr < 4 and scrollid = " & selectScroll & ") - " & _
                   "(select isnull(sum(d.amount), 0) " & _
                   "from dailytransactions d where glpl.acno = d.acno " & _
                   "and d.crdr > 3 and scrollid = " & selectScroll & ")) " & _
                   "where glpl.acno in (select distinct t.acno from dailytransactions t) "

                ExecuteQuery(tmpsql, True, TransactionTimeOut)
                ' Deletes every FriTransTrn row once the balances are rebuilt, not only the
                ' flagged rows of LastDate. A row that was not flagged here is gone afterwards and
                ' cannot be moved by a later call.
                ExecuteQuery("delete fritranstrn", True, TransactionTimeOut)
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                ' On Oracle the same figure comes from one grouped subquery.
                ' decode(sign(4-CrDr),1,...) picks CrDr 1 to 3, so the first sum adds those
                ' amounts and the second subtracts all the others. MAX picks the single
                ' openingbalance that the join repeats on every row. Example: 300 at CrDr 3 and 50
                ' at CrDr 6 over an opening of 1000 give 300 + (-50) + 1000 = 1250.
                Dim StrSql As String
                StrSql = " update GlPl A set (A.clearbalance) = " & _
                        " (select sum(decode(sign(4-CrDr),1,amount,0))" & _
                        " + sum(decode(Sign(4 - CrDr), 1, 0, 0 - Amount)) + NVL(MAX(Ac.OpeningBalance),0 ) As NetAmt" & _
                        " from dailytransactions d, Accounts Ac Where a.AcNo = d.AcNo And d.ScrollID = " & selectScroll & _
                        " and a.acno = Ac.ACno )" & _
                        " where a.acno in (select distinct t.acno from dailytransactions t)"

                ExecuteQuery(StrSql, True, TransactionTimeOut)
                ExecuteQuery("delete fritranstrn", True, TransactionTimeOut)
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FriTransReversal", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Rolls balances forward at day end and keeps a copy of the day's masters.
    ''' accounts.openingbalance is set first from glpl, as clearbalance plus pendingclg with nulls
    ''' read as 0, and then from accountmaster. After that, glpl, accounts, accountmaster and
    ''' depositmaster are copied into tables named with the CurDate suffix, each with an added
    ''' currenttrndate column and a primary key. The balance updates come first so that the accounts
    ''' copy already holds the new opening balances.
    ''' </summary>
    Public Function Clos2OpenBalance(ByVal WorkingDate As DateTime, ByVal PreviousDate As DateTime) As Boolean
        Try
            Dim mSql As String = ""
            Dim CurDate, PrevDate, TrnDate As String
            ' CurDate and PrevDate serve only as suffixes in table names. The same date formatted
            ' the same way always reaches the same set of tables, and the drops below rely on
            ' that. TrnDate is the value written into the currenttrndate column of every copied
            ' row.
            CurDate = WorkingDate.ToString("yyyymmdd")
            PrevDate = PreviousDate.ToString("yyyymmdd")
            TrnDate = GetDateStringForSQL(WorkingDate, True)
            ' The first pass takes every account that has a glpl row. Example: clearbalance 5000
            ' with pendingclg null gives openingbalance 5000. On Oracle the exists test is needed
            ' because a correlated UPDATE with no matching glpl row would set openingbalance to
            ' null. The SQL Server join skips such accounts on its own.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                mSql = " update accounts set openingbalance = isnull(g.clearbalance, 0) + " & _
                       "isnull(g.pendingclg, 0) from glpl g where accounts.acno = g.acno "
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                mSql = " update accounts a set a.openingbalance = (select " & _
                        "nvl(g.clearbalance,0) + nvl(g.pendingclg,0) from glpl g where a.acno = g.acno )" & _
                        " where exists (select 1 from glpl g where a.acno = g.acno)"
            End If
            ExecuteQuery(mSql, True, TransactionTimeOut)

            If DBType = DataBaseTypeEnum.SQLSERVER Then
                mSql = " update accounts set openingbalance = isnull(g.clearbalance, 0) + isnull(g.pendingclg, 0) " & _
                        " + isnull(g.penalaccumulatedint, 0) + isnull(g.accumulatedint, 0) " & _
                        " from accountmaster g where accounts.acno = g.acno "
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                mSql = " update accounts a set a.openingbalance = (select NVL(g.clearbalance, 0) + NVL(g.pendingclg, 0) + " & _
                       "NVL(g.penalaccumulatedint, 0) + NVL(g.accumulatedint, 0) from accountmaster g where a.acno = g.acno )" & _
                       " where exists (select 1 from accountmaster g where a.acno = g.acno)"
            End If
            ' Second pass, for accounts with an accountmaster row, also adds penal and ordinary
            ' accumulated interest. Example: 5000 + 200 + 10 + 40 = 5250. The join, or on Oracle
            ' the exists test, limits this pass to those accounts, so all other accounts keep the
            ' figure from the first pass.
            ExecuteQuery(mSql, True, TransactionTimeOut)
            ' Drops the PreviousDate set of snapshot tables, and any WorkingDate set left by an
            ' earlier run of this method on the same day. Dropping the WorkingDate set first lets
            ' the day end be rerun, since SELECT INTO and CREATE TABLE AS both fail when the
            ' target table already exists.
            DropTableExist("glpl" & PrevDate, True)
            DropTableExist("accounts" & PrevDate, True)
            DropTableExist("master" & PrevDate, True)
            DropTableExist("deposit" & PrevDate, True)
            DropTableExist("glpl" & CurDate, True)
            DropTableExist("accounts" & CurDate, True)
            DropTableExist("master" & CurDate, True)
            DropTableExist("deposit" & CurDate, True)
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                ' On SQL Server, one batch makes all four copies with SELECT INTO, each adding
                ' currenttrndate as an extra last column, and then empties deposittrn except for
                ' rows whose acno is 0. The [dbo]. prefix puts the copies in the dbo schema.
                ' SELECT INTO copies data and column types but not keys, which is why primary keys
                ' are added after both branches.
                mSql = " select *, " & TrnDate & " currenttrndate" & _
                       " into [dbo].[glpl" & CurDate & "] from glpl " & _
                       " select *, " & TrnDate & " currenttrndate into [dbo].[accounts" & CurDate & "]" & _
                       " from accounts " & _
                       " select *, " & TrnDate & " currenttrndate" & _
                       " into [dbo].[master" & CurDate & "] from accountmaster " & _
                       " select *, " & TrnDate & " currenttrndate" & _
                       " into [dbo].[deposit" & CurDate & "] from depositmaster " & _
                       " delete from deposittrn where acno <> 0 "
                ExecuteQuery(mSql, True, TransactionTimeOut)
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                ' On Oracle each copy is a separate CREATE TABLE AS call, since one Oracle command
                ' runs one statement, and the deposittrn cleanup follows as its own call. The
                ' order matches the SQL Server batch: glpl, accounts, accountmaster,
                ' depositmaster, then deposittrn.
                mSql = " create table glpl" & CurDate & " As " & _
                       " select t.*, " & TrnDate & " As currenttrndate " & _
                       " from glpl t "
                ExecuteQuery(mSql, True, TransactionTimeOut)
                mSql = " create table accounts" & CurDate & " As" & _
                       " select t.*, " & TrnDate & " As currenttrndate " & _
                       " from accounts t "
                ExecuteQuery(mSql, True, TransactionTimeOut)
                mSql = " create table master" & CurDate & " As" & _
                       " select t.*, " & TrnDate & " As currenttrndate " & _
                       " from accountmaster t "
                ExecuteQuery(mSql, True, TransactionTimeOut)
                mSql = " create table deposit" & CurDate & " As" & _
                       " select t.*, " & TrnDate & " currenttrndate" & _
                       " from depositmaster t "
                ExecuteQuery(mSql, True, TransactionTimeOut)
                mSql = " delete from deposittrn where acno <> 0 "
                ExecuteQuery(mSql, True, TransactionTimeOut)
            End If
            ' Adds a primary key to each copy: glpl on branch and account, accounts and master on
            ' account, and deposit on account and deposit number. These statements run whatever
            ' the database type. Each one fails if its copy holds duplicate keys, for example two
            ' glpl rows for the same branch and account. That failure reaches the catch after the
            ' copies already exist.
            mSql = "ALTER TABLE GLPL" & CurDate & " ADD CONSTRAINT PK_GLPL" & CurDate & " PRIMARY KEY (BRANCHCODE, ACNO)"
            ExecuteQuery(mSql, True, TransactionTimeOut)
            mSql = "ALTER TABLE Accounts" & CurDate & " ADD CONSTRAINT PK_Accounts" & CurDate & " PRIMARY KEY (ACNO)"
            ExecuteQuery(mSql, True, TransactionTimeOut)
            mSql = "ALTER TABLE Master" & CurDate & " ADD CONSTRAINT PK_Master" & CurDate & " PRIMARY KEY (ACNO)"
            ExecuteQuery(mSql, True, TransactionTimeOut)
            mSql = "ALTER TABLE Deposit" & CurDate & " ADD CONSTRAINT PK_Deposit" & CurDate & " PRIMARY KEY (ACNO,DEPOSITNUMBER)"
            ExecuteQuery(mSql, True, TransactionTimeOut)

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Clos2OpenBalance", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns tdlink rows whose TDLinkAccount is set and whose IsFlexiAuthorised is 1. The linked
    ''' account must have a status below 5 and a clear balance strictly above BalanceOver, with
    ''' nulls read as 0. Example: clearbalance 12000 over a BalanceOver of 10000 qualifies and 10000
    ''' does not; a null BalanceOver lets any positive balance through. rbal repeats the clear
    ''' balance, and minimumamount and multipleofamount come from the account's type.
    ''' </summary>
    Public Function GetRecordsForTDLinkDeposit() As DataTable
        Try
            Dim sqlstr As String
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                sqlstr = "select isnull(a.clearbalance, 0) rbal, t.*, aty.minimumamount, aty.multipleofamount from tdlink t, accountmaster a, accounts aa, accounttype aty " & _
                         "Where aty.Code = aa.AcType And t.Acno = a.Acno And t.Acno = aa.Acno And IsNull(TDLinkAccount, 0) <> 0 " & _
                         "And IsNull(a.ClearBalance, 0) > IsNull(BalanceOver, 0) And IsNull(aa.Status, 0) < 5 and isnull(t.IsFlexiAuthorised,0) = 1 order by t.acno "
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                sqlstr = "select nvl(a.clearbalance, 0) rbal, t.*, aty.minimumamount, aty.multipleofamount from tdlink t, accountmaster a, accounts aa, accounttype aty " & _
                         "Where aty.Code = aa.AcType And t.Acno = a.Acno And t.Acno = aa.Acno And nvl(TDLinkAccount, 0) <> 0 " & _
                         "And nvl(a.ClearBalance, 0) > nvl(BalanceOver, 0) And nvl(aa.Status, 0) < 5 and nvl(t.IsFlexiAuthorised,0) = 1 order by t.acno "
            End If
            Return OpenDataTable(sqlstr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForTDLinkDeposit", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Selects deposits under a lien whose canceldate is null, in schemes of base type 6 with
    ''' autopaymentoflien 1, when all of these hold: the deposit matured strictly before
    ''' WorkingDate, provisiondate equals maturitydate, status is not 9, and the account named in
    ''' lienforaccount has clearbalance plus accumulatedint below 0. Example: -500 and 200 give -300
    ''' and qualify; -500 and 600 give 100 and do not. There is no DISTINCT, so a deposit with two
    ''' uncancelled lien rows comes back twice.
    ''' </summary>
    Public Function GetRecordsForLienDeposit(ByVal WorkingDate As Date) As DataTable
        Try
            Dim sqlstr As String
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                sqlstr = " select dp.* from depositmaster dp, accounttype at, lien l," & _
                         " accountmaster am, accounts aa where dp.scheme = at.code and aa.currencycode=at.currencycode and dp.acno = l.acno" & _
                         " and dp.depositnumber = l.depositnumber and l.lienforaccount = am.acno And dp.Acno = aa.Acno" & _
                         " and isnull(dp.status, 0) <> 9 and dp.maturitydate < '" & WorkingDate.ToString(SQLDATEFORMAT(False)) & _
                         "' and dp.provisiondate = dp.maturitydate and isnull(dp.lien, 0) = 1" & _
                         " and at.basetype = 6 and isnull(at.autopaymentoflien, 0) = 1  and l.canceldate is null" & _
                         " and isnull(aa.status, 0) <> 9 and" & _
                         " (isnull(am.clearbalance, 0) + isnull(am.accumulatedint, 0)) < 0" & _
                         " order by dp.scheme, dp.acno, dp.depositnumber "
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                sqlstr = " select dp.* from depositmaster dp, accounttype at, lien l," & _
                         " accountmaster am, accounts aa where dp.scheme = at.code and aa.currencycode=at.currencycode and dp.acno = l.acno" & _
                         " and dp.depositnumber = l.depositnumber and l.lienforaccount = am.acno And dp.Acno = aa.Acno" & _
                         " and nvl(dp.status, 0) <> 9 and dp.maturitydate < '" & GetDateStringForSQL(WorkingDate, False) & _
                         "' and dp.provisiondate = dp.maturitydate and nvl(dp.lien, 0) = 1 " & _
                         " and at.basetype = 6 and nvl(at.autopaymentoflien, 0) = 1 and l.canceldate is null" & _
                         " and nvl(aa.status, 0) <> 9" & _
                         " and (nvl(am.clearbalance, 0) + nvl(am.accumulatedint, 0)) < 0" & _
                         " order by dp.scheme, dp.acno, dp.depositnumber "
            End If

            Return OpenDataTable(sqlstr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForLienDeposit", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Deposits due for automatic renewal. A nonzero RenewDepositAfterMaturity delays renewal by
    ''' that many days after maturity; otherwise renewal is due on maturity itself. Example:
    ''' maturity on day 10 with 5 days gives day 15, so a WorkingDate of day 14 skips the deposit
    ''' and day 15 selects it. The deposit also needs provisiondate equal to maturitydate, status
    ''' other than 9, and NoOfRenewal above 0 with TotalRenewal still below it. It must also have
    ''' renewinstruction 0, where a null counts as 0.
    ''' </summary>
    Public Function GetRecordsForFDAutoRenewal(ByVal WorkingDate As Date) As DataTable
        Try
            Dim sqlstr As String
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                sqlstr = "Select dp.* from depositmaster dp, accounttype at,Accounts a  " & _
                        "where dp.acno = a.acno And dp.scheme = at.code And a.actype = at.code  and a.currencycode=at.currencycode and " & _
                        " ((isnull(RenewDepositAfterMaturity,0)<>0 and dateadd(d,RenewDepositAfterMaturity,maturitydate) <= '" & _
                        WorkingDate.ToString(SQLDATEFORMAT(False)) & "' ) " & _
                        " or (isnull(RenewDepositAfterMaturity,0)= 0 and maturitydate <= '" & _
                        WorkingDate.ToString(SQLDATEFORMAT(False)) & "')) " & _
                        " and maturitydate = provisiondate  " & _
                        " and isnull(dp.status, 0) <> 9  " & _
                        " and isnull(noofrenewal,0) <> 0 and isnull(totalrenewal,0) < isnull(noofrenewal,0) and isnull(dp.renewinstruction ,0)= 0  " & _
                        " order by dp.acno, dp.depositnumber  "
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                sqlstr = "Select dp.* from depositmaster dp, accounttype at,Accounts a  " & _
                        "where dp.acno = a.acno And dp.scheme = at.code And a.actype = at.code  and a.currencycode=at.currencycode and " & _
                        " ((nvl(RenewDepositAfterMaturity,0)<>0 and (nvl(RenewDepositAfterMaturity,0) + maturitydate) <= '" & _
                        GetDateStringForSQL(WorkingDate, False) & "' ) " & _
                        " or (nvl(RenewDepositAfterMaturity,0)= 0 and maturitydate <= '" & _
                        GetDateStringForSQL(WorkingDate, False) & "')) " & _
                        " and maturitydate = provisiondate  " & _
                        " and nvl(dp.status, 0) <> 9  " & _
                        " and nvl(noofrenewal,0) <> 0 and nvl(totalrenewal,0) < nvl(noofrenewal,0) and nvl(dp.renewinstruction ,0)= 0    " & _
                        " order by dp.acno, dp.depositnumber  "
            End If
            Return OpenDataTable(sqlstr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForFDAutoRenewal", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Deposits with a renew instruction that have matured by WorkingDate, have provisiondate equal
    ''' to maturitydate, and have a status other than 9. Unlike the automatic query, there is no
    ''' renewal limit and no delay after maturity. renewinstruction is compared without a null
    ''' replacement, so a null instruction is not taken here and only GetRecordsForFDAutoRenewal
    ''' picks it up. This query has no DBType branch; the function in front of (dp.status, 0) is
    ''' whatever GetIsNullForSQL returns.
    ''' </summary>
    Public Function GetRecordsForFDRequestRenewal(ByVal WorkingDate As Date) As DataTable
        Try
            Dim sqlstr As String
            sqlstr = " select dp.*  from depositmaster dp, accounttype at,accounts a" & _
                     " Where dp.acno=a.acno and dp.scheme = at.Code and a.actype=at.code and a.currencycode=at.currencycode" & _
                     " and maturitydate <= '" & GetDateStringForSQL(WorkingDate, False) & "'" & _
                     " and maturitydate = provisiondate and " & GetIsNullForSQL() & "(dp.status, 0) <> 9 " & _
                     " and dp.renewinstruction <> 0 "
            sqlstr = sqlstr & " order by dp.acno, dp.depositnumber "
            Return OpenDataTable(sqlstr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForFDRequestRenewal", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Matured deposits with provisiondate equal to maturitydate, status other than 9 and a null
    ''' overduedate, whose proceeds go to another account. Either MaturityCrAcNo is set, or the
    ''' interestpaymentdetail rows with intmat 1, a pay-to account and status other than 9 add up to
    ''' exactly 100 percent. Example: splits of 60 and 40 qualify through the second test, while a
    ''' single 60 does not. The last test leaves out deposits whose MaturityCrAcNo is the deposit's
    ''' own account.
    ''' </summary>
    Public Function GetRecordsForTrfrIntoAccount(ByVal WorkingDate As Date) As DataTable
        Try
            Dim sqlstr As String
            If DBType = DataBaseTypeEnum.Oracle Then
                sqlstr = " select dp.*  from depositmaster dp, accounttype at ,accounts a" & _
                        " where dp.acno=a.acno and dp.scheme = at.code and a.actype=at.code and a.currencycode=at.currencycode and dp.overduedate is null and maturitydate <= '" & _
                        GetDateStringForSQL(WorkingDate, False) & "' and maturitydate = provisiondate" & _
                        " and nvl(dp.status, 0) <> 9 " & _
                        " and (nvl(dp.MaturityCrAcNo, 0) <> 0 or (dp.acno in (select acno from interestpaymentdetail" & _
                        " where (select sum(percentage) from interestpaymentdetail" & _
                        " where acno = dp.acno and depositnumber = dp.depositnumber" & _
                        " and nvl(paytoacno, 0) <> 0 and nvl(status, 0) <> 9 and nvl(intmat, 0) = 1" & _
                        " group by acno, depositnumber) = 100 and acno = dp.acno and depositnumber = dp.depositnumber" & _
                        " and nvl(paytoacno, 0) <> 0 and nvl(status, 0) <> 9 and nvl(intmat, 0) = 1)))" & _
                        " and dp.maturityCrAcNo <> dp.acno order by dp.acno, dp.depositnumber "
            Else
                sqlstr = " select dp.* from depositmaster dp, accounttype at,accounts a" & _
                         " where dp.acno=a.acno and dp.scheme = at.code and a.actype=at.code and a.currencycode=at.currencycode and dp.overduedate is null and maturitydate <= '" & _
                        WorkingDate.ToString(SQLDATEFORMAT(False)) & "' and maturitydate = provisiondate" & _
                        " and isnull(dp.status, 0) <> 9" & _
                        " and (isnull(dp.MaturityCrAcNo, 0) <> 0 or (dp.acno in (select top 1 acno from interestpaymentdetail" & _
                        " where (select sum(percentage) from interestpaymentdetail" & _
                        " where acno = dp.acno and depositnumber = dp.depositnumber" & _
                        " and isnull(paytoacno, 0) <> 0 and isnull(status, 0) <> 9 and isnull(intmat, 0) = 1" & _
                        " group by acno, depositnumber) = 100 and acno = dp.acno and depositnumber = dp.depositnumber" & _
                        " and isnull(paytoacno, 0) <> 0 and isnull(status, 0) <> 9 and isnull(intmat, 0) = 1)))" & _
                        " and dp.maturityCrAcNo <> dp.acno order by dp.acno, dp.depositnumber "
            End If
            Return OpenDataTable(sqlstr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForTrfrIntoAccount", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one deposit's pay-to rows with intmat 1 and status other than 9, which are the rows
    ''' whose percentages GetRecordsForTrfrIntoAccount totals. They are sorted by pay-to account,
    ''' and rows that pay back into the deposit's own account are left out. AcnoID and DepNo are
    ''' spliced into the text as bare numbers.
    ''' </summary>
    Public Function GetRecordsForMultipleCredit(ByVal AcnoID As Double, ByVal DepNo As Short) As DataTable
        Try
            Dim sqlstr As String
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                sqlstr = " select * from interestpaymentdetail where isnull(paytoacno, 0) <> 0 and" & _
                         " isnull(status, 0) <> 9 and isnull(intmat, 0) = 1 and acno = " & _
                         AcnoID & " and depositnumber = " & DepNo & _
                         " and paytoacno <> acno order by paytoacno "
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                sqlstr = " select * from interestpaymentdetail where nvl(paytoacno, 0) <> 0 and" & _
                         " nvl(status, 0) <> 9 and nvl(intmat, 0) = 1 and acno = " & _
                         AcnoID & " and depositnumber = " & DepNo & _
                         " and paytoacno <> acno order by paytoacno "
            End If
            Return OpenDataTable(sqlstr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForMultipleCredit", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Matured deposits with provisiondate equal to maturitydate, status other than 9 and a null
    ''' overduedate. Their scheme must have a nonzero OverdueDays and overdueglaccount, and at least
    ''' OverdueDays must have passed since maturity. Example: maturity on day 1 with OverdueDays 15
    ''' gives a difference of 15 on day 16, which qualifies. The scheme's GL accounts and Ledger are
    ''' added with nulls replaced by 0. Currency codes are compared through UPPER, so case does not
    ''' matter.
    ''' </summary>
    Public Function GetRecordsForTrfrIntoOverDue(ByVal WorkingDate As Date) As DataTable
        Try
            Dim sqlstr As String
            If DBType = DataBaseTypeEnum.Oracle Then
                sqlstr = " select " & dbHelper.GetFieldNames("depositmaster", "dp") & _
                         ",nvl(at.OverdueGLAccount,0) as OverdueGLAccount,nvl(at.OverdueIntGLAccount,0) as OverdueIntGLAccount,nvl(at.InterestPayableAccount,0) as InterestPayableAccount" & _
                         ",nvl(at.GLAccountNumber,0) as GLAccountNumber,nvl(at.SchemeNature,'') as SchemeNature,nvl(Ledger,0) as Ledger from depositmaster" & _
                        " dp, accounttype at ,accounts a where dp.acno=a.acno and dp.scheme = at.code and a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode)" & _
                        " and at.overduedays <> 0 and at.overdueglaccount <> 0" & _
                        " and dp.maturitydate <= '" & GetDateStringForSQL(WorkingDate, False) & _
                        "' and dp.maturitydate = dp.provisiondate and dp.overduedate is null" & _
                        " and NVL(dp.status,0) <> 9" & _
                        " and at.OverdueDays <= (to_date('" & GetDateStringForSQL(WorkingDate, False) & "')-dp.MaturityDate)" & _
                        " order by dp.acno, dp.depositnumber "
            Else
                sqlstr = " select " & dbHelper.GetFieldNames("depositmaster", "dp") & _
                         ",isnull(at.OverdueGLAccount,0) as OverdueGLAccount,isnull(at.OverdueIntGLAccount,0) as OverdueIntGLAccount,isnull(at.InterestPayableAccount,0) as InterestPayableAccount" & _
                         ",isnull(at.GLAccountNumber,0) as GLAccountNumber,isnull(at.SchemeNature,'') as SchemeNature,isnull(Ledger,0) as Ledger from depositmaster" & _
                        " dp, accounttype at ,accounts a where dp.acno=a.acno and dp.scheme = at.code and a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode)" & _
                        " and at.overduedays <> 0 and at.overdueglaccount <> 0" & _
                        " and dp.maturitydate <= '" & GetDateStringForSQL(WorkingDate, False) & _
                        "' and dp.maturitydate = dp.provisiondate and dp.overduedate is null" & _
                        " and ISNULL(dp.status,0) <> 9" & _
                        " and at.OverdueDays <= DateDiff(day, dp.MaturityDate, '" & GetDateStringForSQL(WorkingDate, False) & "')" & _
                        " order by dp.acno, dp.depositnumber "
            End If
            Return OpenDataTable(sqlstr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForTrfrIntoOverDue", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Loans on accounts with a status other than 9 whose next instalment date is on or before
    ''' WorkingDate and that still have instalments left to fall due, a null dueinstalment counting
    ''' as 0. Example: 12 instalments with 11 due qualifies; 12 of 12 does not.
    ''' UpdateLoanInstallmenDueDate builds its temp copy with the same test.
    ''' </summary>
    Public Function GetRecordsForLoanInstalmentDueDate(ByVal WorkingDate As Date) As DataTable
        Try
            Dim sqlstr As String
            sqlstr = " select l.* from loandetails l,accounts a where l.nextinstdate <= '" & GetDateStringForSQL(WorkingDate, False) & _
                     "' and " & GetIsNullForSQL() & "(l.dueinstalment, 0) < l.numberofinst and l.acno=a.acno and  " & GetIsNullForSQL() & "(a.status,0)<>9 order by l.acno"
            Return OpenDataTable(sqlstr, "loandetails", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForLoanInstalmentDueDate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Schedule rows of one loan from NextInstDate onward in date order, so the first row is the
    ''' instalment that falls on or after that date.
    ''' </summary>
    Public Function GetRecordsForLoanRepayInstalment(ByVal AcNo As Double, ByVal NextInstDate As Date) As DataTable
        Try
            Dim sqlstr As String
            sqlstr = dbHelper.GetSelectQuery("loanrepaymentsschedule") & " where acno = " & _
                           AcNo & " and Instalmentdate >= '" & GetDateStringForSQL(NextInstDate, False) & "' order by Instalmentdate "
            Return OpenDataTable(sqlstr, "loanrepaymentsschedule", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForLoanRepayInstalment", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Deposits of base type 6 whose scheme nature is not F and whose deposit number is not 0, with
    ''' an instalment due on or before WorkingDate, maturity on or after it, and status other than
    ''' 9. These are the filters UpdateRDInstallmentDuedate uses before it splits by frequency, so
    ''' the two agree on which deposits are due.
    ''' </summary>
    Public Function GetRecordsForRDInstalmentDueDate(ByVal WorkingDate As Date) As DataTable
        Try
            Dim sqlstr As String
            sqlstr = " select " & dbHelper.GetFieldNames("depositmaster", "dp") & " " & _
                     " from depositmaster dp, accounttype at,accounts a where dp.acno=a.acno" & _
                     " and a.branchcode = dp.branchcode and dp.depositnumber <> 0" & _
                     " and dp.scheme = at.code and a.actype=at.code and a.currencycode=at.currencycode" & _
                     " and at.basetype = 6 and at.schemenature <> 'F' And dp.installmentduedate <= '" & _
                             GetDateStringForSQL(WorkingDate, False) & _
                        "' and dp.maturitydate >= '" & GetDateStringForSQL(WorkingDate, False) & "' and " & GetIsNullForSQL() & _
                        "(dp.status,0) <> 9" & _
                        " order by at.code, dp.acno"
            Return OpenDataTable(sqlstr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForRDInstalmentDueDate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Rolls every cashier row not yet dated WorkingDate into the new day. The old date, balances
    ''' and denomination counts go into the P columns, the closing balance becomes the opening one,
    ''' and Credit, Receipt, Debit and Payment reset to 0. The current denomination counts are not
    ''' reset and carry into the new day. The balancedate test means a second call for the same
    ''' WorkingDate changes nothing, so the P columns are not overwritten with the new day's
    ''' figures.
    ''' </summary>
    Public Function CashierClos2Open(ByVal WorkingDate As Date) As Boolean
        Try
            Dim strSql As String
            strSql = " update cashier set " & _
                    "pdate = balancedate, " & _
                    "POpeningBalance = OpeningBalance, " & _
                    "PClosingBalance = ClosingBalance, " & _
                    "P1000 = C1000, " & _
                    "P500 = C500, " & _
                    "P100 = C100, " & _
                    "P50 = C50, " & _
                    "P20 = C20, " & _
                    "P10 = C10, " & _
                     " P5 = C5, " & _
                     "P2 = C2, " & _
                     "P1 = C1, " & _
                     "Pcoins = Coins, " & _
                      " P250 = C250, " & _
                            "PCoin1 = Coin1, " & _
                            "PCoin2 = Coin2, " & _
                            "PCoin5 = Coin5, " & _
                            "PCoin10 = Coin10, " & _
                     " OpeningBalance = ClosingBalance, " & _
                     " Credit = 0, Receipt = 0, Debit = 0, Payment = 0, " & _
                     "balanceDate = '" & GetDateStringForSQL(WorkingDate, False) & "' " & _
                     "where balancedate <> '" & GetDateStringForSQL(WorkingDate, False) & "'"
            ExecuteQuery(strSql, True, TransactionTimeOut)

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CashierClos2Open", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same roll-over as CashierClos2Open, applied to vault rows not yet dated WorkingDate, with a
    ''' copy saved to history first.
    ''' </summary>
    Public Function VaultClos2Open(ByVal WorkingDate As Date) As Boolean
        Try
            ' Copies every vault row into VaultBalancesHistory before the roll-over, so the
            ' history row holds the closed day with its movements still in place. Unlike the
            ' update below, this copy has no date filter, so a second call for the same
            ' WorkingDate adds another history row for each vault.
            Dim strSql As String = "INSERT INTO VaultBalancesHistory(VaultCode,BalanceDate,OpeningBalance,Receipt,Credit,Payment,Debit,ClosingBalance,C10000,C5000,C2000,C1000,C500,C200,C100,C50,C25,C20,C10,C5,C2,C1,Coins,POpeningBalance,PClosingBalance,PDate,P10000,P5000,P2000,P1000,P500,P200,P100,P50,P25,P20,P10,P5,P2,P1,PCoins,C250,Coin1,Coin2,Coin5,Coin10,P250,PCoin1,PCoin2,PCoin5,PCoin10) " & _
                "SELECT VaultCode,BalanceDate,OpeningBalance,Receipt,Credit,Payment,Debit,ClosingBalance,C10000,C5000,C2000,C1000,C500,C200,C100,C50,C25,C20,C10,C5,C2,C1,Coins,POpeningBalance,PClosingBalance,PDate,P10000,P5000,P2000,P1000,P500,P200,P100,P50,P25,P20,P10,P5,P2,P1,PCoins,C250,Coin1,Coin2,Coin5,Coin10,P250,PCoin1,PCoin2,PCoin5,PCoin10 " & _
                "FROM VaultBalances"
            ExecuteQuery(strSql, True, TransactionTimeOut)

            ' The P columns take the previous day's date, balances and counts, the closing balance
            ' becomes the opening one, and the four movement totals reset to 0, while the current
            ' counts carry over.
            strSql = "UPDATE VaultBalances SET " & _
                    "PDate = BalanceDate, " & _
                    "POpeningBalance = OpeningBalance, " & _
                    "PClosingBalance = ClosingBalance, " & _
                    "P1000 = C1000, " & _
                    "P500 = C500, " & _
                    "P200 = C200, " & _
                    "P100 = C100, " & _
                    "P50 = C50, " & _
                    "P25 = C25, " & _
                    "P20 = C20, " & _
                    "P10 = C10, " & _
                    "P5 = C5, " & _
                    "P2 = C2, " & _
                    "P1 = C1, " & _
                    "PCoins = Coins, " & _
                    "P250 = C250, " & _
                    "PCoin1 = Coin1, " & _
                    "PCoin2 = Coin2, " & _
                    "PCoin5 = Coin5, " & _
                    "PCoin10 = Coin10, " & _
                    " OpeningBalance = ClosingBalance, " & _
                    "Credit = 0, " & _
                    "Receipt = 0, " & _
                    "Debit = 0, " & _
                    "Payment = 0, " & _
                    "BalanceDate = '" & GetDateStringForSQL(WorkingDate, False) & "' " & _
                "WHERE BalanceDate <> '" & GetDateStringForSQL(WorkingDate, False) & "'"
            ExecuteQuery(strSql, True, TransactionTimeOut)

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "VaultClos2Open", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordsForTODInterestAtCredit(ByVal LastDate As DateTime) As DataTable
        Try
            Dim sqlstr As String
            If DBType = DataBaseTypeEnum.Oracle Then
                sqlstr = " select distinct am.acno  from accountmaster am ,accounts aa,accounttype at,accounttypebranchparameters ab" & _
                         " where am.acno = aa.acno(+) and nvl(aa.status, 0) <> 9 " & _
                         " and  aa.actype = at.code(+) " & _
                         " and at.code = ab.code and aa.currencycode = ab.currencycode and aa.branchcode = ab.branchcode and ab.todoption = 1 " & _
                         " and nvl(aa.openingbalance, 0) < 0 and nvl(am.clearbalance, 0) > 1 " & _
                         " order by am.acno "

            Else
                sqlstr = "select distinct am.acno from accountmaster am, accounts aa," & _
                         " accounttypebranchparameters ab Where am.acno = aa.acno And aa.AcType = ab.Code and aa.currencycode=ab.currencycode And aa.BranchCode = ab.BranchCode" & _
                         " and isnull(aa.status, 0) <> 9 and isnull(ab.todoption,0) = 1 and" & _
                         " isnull(aa.openingbalance, 0) < 0 and isnull(am.clearbalance, 0) > 1 " & _
                         " order by am.acno"
            End If
            Return OpenDataTable(sqlstr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForTODInterestAtCredit", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordsForTODInterestCalculateDaily(ByVal pWorkingDate As DateTime) As DataTable
        Try
            Dim strSql As String
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                strSql = " select distinct am.acno  from accountmaster am," & _
                         "  accounts aa,accounttypebranchparameters at" & _
                         " where am.acno = aa.acno and aa.actype = at.code and aa.currencycode=at.currencycode  and nvl(aa.Status, 0) <> 9" & _
                         " And nvl(at.TODoption, 0) = 4 " & _
                         " and aa.branchcode=at.branchcode and aa.basetype in (3,4) and nvl(am.clearbalance,0) < 0 " & _
                         " and (am.DrInterestApplDate is null or " & _
                         " (am.DrInterestApplDate is not null and am.DrInterestApplDate < '" & GetDateStringForSQL(pWorkingDate, False) & _
                         "')) "
                strSql = strSql & " UNION ALL select am.acno " & _
                        " from accountmaster am, " & _
                         " accounts aa,accounttypebranchparameters at" & _
                         " where am.acno = aa.acno and aa.actype = at.code and aa.currencycode=at.currencycode " & _
                         " and nvl(aa.Status, 0) <> 9" & _
                         " And nvl(at.TODoption, 0) = 5 " & _
                         " and aa.branchcode=at.branchcode" & _
                         " and aa.basetype in (2) and nvl(am.clearbalance,0) > 0 " & _
                         " and (am.CrInterestApplDate is null or " & _
                         " (am.CrInterestApplDate is not null and am.CrInterestApplDate < '" & GetDateStringForSQL(pWorkingDate, False) & _
                         "')) "
                ' Oracle sorts a union by its result columns, so the order key here is the bare
                ' name acno rather than am.acno as in the SQL Server branch.
                strSql &= " order by acno"
            Else
                strSql = " select distinct am.acno  from accountmaster am," & _
                         "  accounts aa,accounttypebranchparameters at" & _
                         " where am.acno = aa.acno and aa.actype = at.code and aa.currencycode=at.currencycode  and IsNull(aa.Status, 0) <> 9" & _
                         " And IsNull(at.TODoption, 0) = 4 " & _
                         " and aa.branchcode=at.branchcode and aa.basetype in (3,4) and isnull(am.clearbalance,0) < 0 " & _
                         " and (am.DrInterestApplDate is null or " & _
                         " (am.DrInterestApplDate is not null and am.DrInterestApplDate < '" & pWorkingDate.ToString(SQLDATEFORMAT(False)) & _
                         "')) "

                strSql = strSql & " UNION ALL select am.acno " & _
                       " from accountmaster am, " & _
                        " accounts aa,accounttypebranchparameters at" & _
                        " where am.acno = aa.acno and aa.actype = at.code and aa.currencycode=at.currencycode " & _
                        " and IsNull(aa.Status, 0) <> 9" & _
                        " And IsNull(at.TODoption, 0) = 5 " & _
                        " and aa.branchcode=at.branchcode" & _
                        " and aa.basetype in (2) and isnull(am.clearbalance,0) > 0 " & _
                        " and (am.CrInterestApplDate is null or " & _
                        " (am.CrInterestApplDate is not null and am.CrInterestApplDate < '" & pWorkingDate.ToString(SQLDATEFORMAT(False)) & _
                        "')) "
                strSql &= " order by am.acno"
            End If
            Return OpenDataTable(strSql, "TODIntCalDaily", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForTODInterestCalculateDaily", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Day-begin form of the TOD interest list: the same two groups, but tested on openingbalance
    ''' instead of clear balance. On SQL Server the last-applied test asks for a gap of more than
    ''' one day. Interest applied two days before pWorkingDate gives a DateDiff of 2 and qualifies;
    ''' one day before gives 1 and does not. The Oracle branch only asks that the last date be
    ''' earlier than pWorkingDate.
    ''' </summary>
    Public Function GetRecordsForTODIntCalcDayBegin(ByVal pWorkingDate As DateTime) As DataTable
        Dim strSql As String = ""
        Try
            Dim tmpTable As DataTable
            If DBType = DataBaseTypeEnum.Oracle Then
                strSql = " select distinct am.acno  from accountmaster am," & _
                         "  accounts aa,accounttypebranchparameters at" & _
                         " where am.acno = aa.acno and aa.actype = at.code and aa.currencycode=at.currencycode  and nvl(aa.Status, 0) <> 9" & _
                         " And nvl(at.TODoption, 0) = 4 " & _
                         " and aa.branchcode=at.branchcode and aa.basetype in (3,4) and aa.openingbalance < 0 "
                strSql = strSql & " and (am.DrInterestApplDate is null or" & _
                         " (am.DrInterestApplDate is not null and am.DrInterestApplDate < '" & GetDateStringForSQL(pWorkingDate, False) & "'))"
                strSql = strSql & " UNION ALL select am.acno " & _
                                    " from accountmaster am, " & _
                                     " accounts aa,accounttypebranchparameters at" & _
                                     " where am.acno = aa.acno and aa.actype = at.code and aa.currencycode=at.currencycode " & _
                                     " and nvl(aa.Status, 0) <> 9" & _
                                     " And  nvl(at.TODoption, 0) = 5  " & _
                                     " and aa.branchcode=at.branchcode" & _
                                     " and aa.basetype in (2) and aa.openingbalance > 0 "

                strSql = strSql & " and (am.CrInterestApplDate is null or" & _
                        " (am.CrInterestApplDate is not null and am.CrInterestApplDate < '" & GetDateStringForSQL(pWorkingDate, False) & "'))"
                strSql &= " order by acno "
            Else
                strSql = " select distinct am.acno  from accountmaster am," & _
                       "  accounts aa,accounttypebranchparameters at" & _
                       " where am.acno = aa.acno and aa.actype = at.code and aa.currencycode=at.currencycode  and IsNull(aa.Status, 0) <> 9" & _
                       " And IsNull(at.TODoption, 0) = 4 " & _
                       " and aa.branchcode=at.branchcode and aa.basetype in (3,4) and aa.openingbalance < 0 "
                strSql = strSql & " and (am.DrInterestApplDate is null or" & _
                         " (am.DrInterestApplDate is not null and DateDiff(d,am.DrInterestApplDate,'" & pWorkingDate.ToString(SQLDATEFORMAT(False)) & "')>1))"

                strSql = strSql & " UNION ALL select am.acno " & _
                       " from accountmaster am, " & _
                        " accounts aa,accounttypebranchparameters at" & _
                        " where am.acno = aa.acno and aa.actype = at.code and aa.currencycode=at.currencycode " & _
                        " and IsNull(aa.Status, 0) <> 9" & _
                        " And IsNull(at.TODoption, 0) = 5  " & _
                        " and aa.branchcode=at.branchcode" & _
                        " and aa.basetype in (2) and aa.openingbalance > 0 "

                strSql = strSql & " and (am.CrInterestApplDate is null or" & _
                        " (am.CrInterestApplDate is not null and DateDiff(d,am.CrInterestApplDate,'" & pWorkingDate.ToString(SQLDATEFORMAT(False)) & "')>1))"
                strSql &= " order by am.acno "
            End If
            tmpTable = OpenDataTable(strSql, "", True)
            Return tmpTable

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForTODIntCalcDayBegin", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Writes a caller's edited DataTable back through UpdateDataTable and returns its result, so
    ''' tables fetched by the selection methods here can be changed and saved through this class.
    ''' The overload below passes UseFieldNames on unchanged.
    ''' </summary>
    Public Function UpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function UpdateRecord(ByRef rs As DataTable, ByVal UseFieldNames As Boolean) As Boolean
        Try
            Return UpdateDataTable(rs, UseFieldNames)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Forward interest cheques dated on or before WorkingDate with isissueauthorised 1, a print
    ''' date and a nonzero chqglacno. They must have no paid date and a paidstatus of 0, where a
    ''' null counts as 0. Results are ordered by account and deposit number.
    ''' </summary>
    Public Function GetFDInterestFutureAdvChequesPaid(ByVal WorkingDate As Date) As DataTable
        Try
            Dim sqlstr As String
            sqlstr = dbHelper.GetSelectQuery("forwardintchq") & " where chequedate <= '" & _
                   GetDateStringForSQL(WorkingDate, False) & "' and chqglacno <> 0 and isissueauthorised = 1 and printdate is not null and paiddate is null and " & _
                   GetIsNullForSQL() & "(paidstatus, 0) = 0 order by acno, depositno "
            Return OpenDataTable(sqlstr, "forwardintchq", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDInterestFutureAdvChequesPaid", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Pending charges whose account can now cover them, limited to charges with auto above 0 and a
    ''' placno that appears as an account in glpl. On SQL Server the available amount includes
    ''' drawing power from LimitAccount, less frozen limits that cover the bank's working date. With
    ''' pCheckBalance, the test also adds draft clearing and accumulated interest and subtracts the
    ''' charge. Example: clear -1000, drawing power 5000 and frozen 1000 leave 500 after a 2500
    ''' charge, which passes, and -500 after a 3500 charge, which fails.
    ''' </summary>
    Public Function GetRecordPendingChargesAtCredit(Optional ByVal pCheckBalance As Boolean = False) As DataTable
        Dim objParam As New dBankParameters
        Dim tmpSql As String
        Dim CheckDPCharges As Boolean
        Dim CheckStockCharges As Boolean
        Dim ChkLastDays As Integer
        Dim ChkRenwalLastDays As String
        Try
            Dim bankWorkDate As Date
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                ' The DP and stock switches and the day count come from dBankParameters, and the
                ' frozen-limit window uses its working date rather than a parameter. If neither
                ' switch is set, ChkRenwalLastDays is still Nothing, which VB concatenates as an
                ' empty string. The limit subquery then carries no renewal condition.
                objParam.GetDPChekingDetails(CheckDPCharges, CheckStockCharges, ChkLastDays)
                bankWorkDate = objParam.getBankWorkingDate()
                ' With the DP switch on, a limit counts only while its renewal date plus
                ' ChkLastDays days has not passed the working date. Its docrenewaldate must also
                ' be on or after the working date. Example: with ChkLastDays 30, a limit counts
                ' through the day 30 days after its renewal, provided the document date has not
                ' passed.
                If CheckDPCharges Then
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ChkRenwalLastDays = " and renewaldate is not null and (to_date(renewaldate) + " & ChkLastDays & ") >= '" & bankWorkDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                            " and docrenewaldate is not null and docrenewaldate>='" & bankWorkDate.ToString(SQLDATEFORMAT(False)) & "' "
                    Else
                        ChkRenwalLastDays = " and renewaldate is not null and DATEADD(day," & ChkLastDays & ",renewaldate) >='" & _
                        bankWorkDate.ToString(SQLDATEFORMAT(False)) & "' and docrenewaldate is not null and docrenewaldate>='" & bankWorkDate.ToString(SQLDATEFORMAT(False)) & "' "
                    End If
                End If
                ' The stock condition is appended after the DP one. A limit with no stock renewal
                ' date passes. Otherwise its stock renewal date plus ChkLastDays must not have
                ' passed, and todatint must be 0 or null.
                If CheckStockCharges Then
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ChkRenwalLastDays = ChkRenwalLastDays & " AND (stockrenewaldate IS NULL or ((stockrenewaldate + " & ChkLastDays & ") >='" & GetDateStringForSQL(bankWorkDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
                    Else
                        ChkRenwalLastDays = ChkRenwalLastDays & " AND (stockrenewaldate IS NULL or (DATEADD(DAY," & ChkLastDays & ",stockrenewaldate)>='" & GetDateStringForSQL(bankWorkDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
                    End If
                End If
                ' The pCheckBalance form returns CLEARBALANCE ahead of the charge columns. It
                ' tests whether clear balance, limit room, pending and draft clearing and
                ' accumulated interest together exceed the charge. The other form only asks that
                ' clear balance, limit room and pending clearing together exceed 0.
                If pCheckBalance = True Then
                    tmpSql = " select AM.CLEARBALANCE,pc.* from pendingcharges pc,accountmaster am" & _
                                        " Where pc.PendingAmount <> 0 " & _
                                        " and pc.acno = am.acno and pc.branchcode =am.branchcode " & _
                                        " and (" & GetIsNullForSQL() & "(am.ClearBalance,0) + " & _
                                        " (select isnull(sum(drawingpower),0)-isnull((select isnull(sum(frozenamount),0)" & _
                                        " from frozenlimit f where f.acno=am.acno and '" & bankWorkDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                                        " between f.frozenfrom and f.frozenupto and f.authorised=1 and IsNull(f.status,0)<>9),0)" & _
                                        " from LimitAccount l where acno=am.acno " & ChkRenwalLastDays & " and IsNull(status,0)<>9 and l.authorised=0)" & _
                                        " +   " & GetIsNullForSQL() & "(am.PendingClg,0)" & _
                                        " + " & GetIsNullForSQL() & "(am.DraftClg,0)" & _
                                        " + " & GetIsNullForSQL() & "(am.AccumulatedInt,0))-" & GetIsNullForSQL() & "(pc.PendingAmount, 0) " & _
                                        " > 0  and pc.placno in (select gl.acno from glpl gl)   " & _
                                        " and pc.auto > 0 order by pc.acno  "

                Else
                    tmpSql = " select pc.* from pendingcharges pc,accountmaster am" & _
                                       " Where pc.PendingAmount <> 0 " & _
                                       " and pc.acno = am.acno and pc.branchcode =am.branchcode" & _
                                       " and (" & GetIsNullForSQL() & "(am.ClearBalance, 0) + " & _
                                       " (select isnull(sum(drawingpower),0)-isnull((select isnull(sum(frozenamount),0)" & _
                                       " from frozenlimit f where f.acno=am.acno and '" & bankWorkDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                                       " between f.frozenfrom and f.frozenupto and f.authorised=1 and IsNull(f.status,0)<>9),0)" & _
                                       " from LimitAccount l where acno=am.acno " & ChkRenwalLastDays & " and IsNull(status,0)<>9 and l.authorised=0) " & _
                                       " + " & GetIsNullForSQL() & "(am.PendingClg, 0)) > 0 " & _
                                       " and pc.placno in (select gl.acno from glpl gl) " & _
                                       " and pc.auto > 0 order by pc.acno "
                End If
            Else
                ' Other databases test only the account's own figures. Example: clear 800, pending
                ' clearing 100 and a charge of 1000. The pCheckBalance form gets 900 - 1000 = -100
                ' and drops the charge, while the plain form gets 900, which is above 0, and keeps
                ' it.
                If pCheckBalance = True Then
                    tmpSql = " select AM.CLEARBALANCE,pc.* from pendingcharges pc,accountmaster am" & _
                                     " Where pc.PendingAmount <> 0 " & _
                                     " and pc.acno = am.acno and pc.branchcode =am.branchcode " & _
                                     " and (" & GetIsNullForSQL() & "(am.ClearBalance,0) + " & _
                                     GetIsNullForSQL() & "(am.PendingClg,0) + " & _
                                     GetIsNullForSQL() & "(am.DraftClg,0) + " & _
                                     GetIsNullForSQL() & "(am.AccumulatedInt,0))-" & GetIsNullForSQL() & "(pc.PendingAmount, 0) " & _
                                     " > 0  and pc.placno in (select gl.acno from glpl gl)   " & _
                                     " and pc.auto > 0 order by pc.acno  "
                Else
                    tmpSql = " select pc.* from pendingcharges pc,accountmaster am" & _
                                       " Where pc.PendingAmount <> 0 " & _
                                       " and pc.acno = am.acno and pc.branchcode =am.branchcode" & _
                                       " and (" & GetIsNullForSQL() & "(am.ClearBalance, 0) + " & _
                                       GetIsNullForSQL() & "(am.PendingClg, 0)) > 0 " & _
                                       " and pc.placno in (select gl.acno from glpl gl) " & _
                                       " and pc.auto > 0 order by pc.acno "
                End If
            End If
            Return OpenDataTable(tmpSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordPendingChargesAtCredit", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Accounts of base type 2 or 3 with a chargereceivedaccount and a status other than 9, that
    ''' had a dailytransactions row with status 0, authorised 1 and a type below 26 other than 21.
    ''' Their clear balance plus pending and draft clearing and accumulated interest must be below
    ''' withballimit, and their branch parameters must set chargeminbalance to B or O. Example: a
    ''' balance of 400 against a limit of 500 qualifies. DISTINCT folds many transactions on one
    ''' account into one row.
    ''' </summary>
    Public Function GetRecordMinBalanceCharges() As DataTable
        Dim mrs As DataTable
        Dim lExcludeChgVchForMinBalChg As Integer
        Dim lMinBalChgOnDebitOnly As Integer
        Dim lWhere As String = ""
        Try
            If DBType = DataBaseTypeEnum.Oracle Then
                mrs = OpenDataTable("Select nvl(ExcludeChgVchForMinBalChg,0) as ExcludeChgVchForMinBalChg," & _
                              "nvl(MinBalChgOnDebitOnly,0) as MinBalChgOnDebitOnly From BankParameters", mrs, "", True)
            Else
                mrs = OpenDataTable("Select isnull(ExcludeChgVchForMinBalChg,0) as ExcludeChgVchForMinBalChg," & _
                              "isnull(MinBalChgOnDebitOnly,0) as MinBalChgOnDebitOnly From BankParameters", mrs, "", True)
            End If
            ' Both switches come from the first BankParameters row, with nulls already replaced by
            ' 0 in the query; with no row, neither filter is added. ExcludeChgVchForMinBalChg 1
            ' adds d.type <> 15, and MinBalChgOnDebitOnly 1 adds d.CRDR > 3. With both set, lWhere
            ' reads " and d.type <> 15   and d.CRDR >3 " and is spliced in after the type <> 21
            ' test.
            If mrs.Rows.Count <> 0 Then
                lExcludeChgVchForMinBalChg = CInt(mrs.Rows(0).Item("ExcludeChgVchForMinBalChg"))
                lMinBalChgOnDebitOnly = CInt(mrs.Rows(0).Item("MinBalChgOnDebitOnly"))
                If Not IsDBNull(lExcludeChgVchForMinBalChg) AndAlso lExcludeChgVchForMinBalChg = 1 Then
                    lWhere = " and d.type <> 15 "
                End If
                If Not IsDBNull(lMinBalChgOnDebitOnly) Then
                    If lMinBalChgOnDebitOnly = 1 Then
                        If lWhere <> "" Then
                            lWhere = lWhere & "  and d.CRDR >3 "
                        Else
                            lWhere = " and d.CRDR >3 "
                        End If
                    End If
                End If
            End If
            mrs = Nothing
            Dim tmpSql As String
            ' The joins are written as left outer joins, but the where tests on t and ab reject
            ' rows where those joins found nothing. Only accounts matched to both a type and
            ' branch parameters come back.
            If DBType = DataBaseTypeEnum.Oracle Then
                tmpSql = " select distinct m.branchcode, m.acno," & _
                         " (nvl(m.clearbalance, 0) + nvl(m.pendingclg, 0) + nvl(m.draftclg, 0) + nvl(m.accumulatedint, 0)) Balance," & _
                         " nvl(m.withballimit, 0) as WithBalLimit, nvl(t.chargereceivedaccount, 0) as ChgPLAc" & _
                         " from dailytransactions d" & _
                         " left outer join accountmaster m on d.acno = m.acno" & _
                         " left outer join accounts a on m.acno = a.acno" & _
                         " left outer join accounttype t on a.actype = t.code and a.currencycode=t.currencycode" & _
                         " left outer join accounttypebranchparameters ab on a.actype = ab.code and a.branchcode = ab.branchcode and a.currencycode = ab.currencycode" & _
                         " where t.basetype > 1 and t.basetype < 4" & _
                         " and d.status = 0 and d.authorised = 1" & _
                         " and d.type < 26 " & _
                         " and d.type <> 21 " & lWhere & _
                         " and nvl(a.status,0) <> 9" & _
                         " and nvl(t.chargereceivedaccount, 0) <> 0" & _
                         " and (nvl(m.clearbalance, 0) + nvl(m.pendingclg, 0) + nvl(m.draftclg, 0) + nvl(m.accumulatedint, 0)) < nvl(m.withballimit, 0)" & _
                         " and (ab.chargeminbalance = 'B' or" & _
                         " ab.chargeminbalance = 'O') order by m.branchcode, m.acno  "
            Else
                tmpSql = " select distinct m.branchcode, m.acno," & _
                         " (isnull(m.clearbalance, 0) + isnull(m.pendingclg, 0) + isnull(m.draftclg, 0) + isnull(m.accumulatedint, 0)) Balance," & _
                         " isnull(m.withballimit, 0) as WithBalLimit, isnull(t.chargereceivedaccount, 0) as ChgPLAc" & _
                         " from dailytransactions d" & _
                         " left outer join accountmaster m on d.acno = m.acno" & _
                         " left outer join accounts a on m.acno = a.acno" & _
                         " left outer join accounttype t on a.actype = t.code and a.currencycode=t.currencycode" & _
                         " left outer join accounttypebranchparameters ab on a.actype = ab.code and a.branchcode = ab.branchcode and a.currencycode = ab.currencycode" & _
                         " where t.basetype > 1 and t.basetype < 4" & _
                         " and d.status = 0 and d.authorised = 1" & _
                         " and d.type < 26 " & _
                         " and d.type <> 21 " & lWhere & _
                         " and IsNull(a.status,0) <> 9" & _
                         " and isnull(t.chargereceivedaccount, 0) <> 0" & _
                         " and (isnull(m.clearbalance, 0) + isnull(m.pendingclg, 0) + isnull(m.draftclg, 0) + isnull(m.accumulatedint, 0)) < isnull(m.withballimit, 0)" & _
                         " and (ab.chargeminbalance = 'B' or" & _
                         " ab.chargeminbalance = 'O') order by m.branchcode, m.acno  "
            End If
            Return OpenDataTable(tmpSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordMinBalanceCharges", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Today's postings with status 0 and Authorised 1 on accounts of base types 2 to 5 whose value
    ''' date differs from the transaction date. They are limited to types 1 to 25, CrDr 1 to 6 and a
    ''' nonzero amount. DISTINCT covers all six columns, so two identical postings on one account
    ''' collapse into a single row.
    ''' </summary>
    Public Function GetRecordsForBackDatedInterest() As DataTable
        Try
            Dim sqlStr As String
            If DBType = DataBaseTypeEnum.Oracle Then
                sqlStr = " select distinct d.branchcode, d.acno, d.trndate, d.valuedate, d.amount, d.crdr" & _
                         " from dailytransactions d" & _
                         " left outer join accountmaster m on d.acno = m.acno" & _
                         " left outer join accounts a on a.acno = d.acno" & _
                         " left outer join accounttype t on a.actype = t.code and a.currencycode=t.currencycode" & _
                         " Where t.BaseType > 1 And t.BaseType < 6" & _
                         " And d.Amount <> 0" & _
                         " And d.Type > 0 And d.Type < 26 And d.Status = 0 And d.CrDr > 0 And d.CrDr < 7" & _
                         " And nvl(d.Authorised, 0) = 1 and d.trndate <> d.valuedate " & _
                         " order by d.branchcode, d.acno "
            Else
                sqlStr = " select distinct d.branchcode, d.acno, d.trndate, d.valuedate, d.amount, d.crdr" & _
                         " from dailytransactions d" & _
                         " left outer join accountmaster m on d.acno = m.acno" & _
                         " left outer join accounts a on a.acno = d.acno" & _
                         " left outer join accounttype t on a.actype = t.code and a.currencycode=t.currencycode" & _
                         " Where t.BaseType > 1 And t.BaseType < 6" & _
                         " And d.Amount <> 0" & _
                         " And d.Type > 0 And d.Type < 26 And d.Status = 0 And d.CrDr > 0 And d.CrDr < 7" & _
                         " And IsNull(d.Authorised, 0) = 1 and d.trndate <> d.valuedate " & _
                         " order by d.branchcode, d.acno "
            End If
            Return OpenDataTable(sqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForBackDatedInterest", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' AmortiseIntChg rows whose TillDate is on or before pForDate and whose IsAmortised is 0 or
    ''' null.
    ''' </summary>
    Public Function GetListToAmortiseForDate(ByVal pForDate As Date) As DataTable
        Try
            Dim strSql As String
            strSql = dbHelper.GetSelectQuery("AmortiseIntChg") & " where TillDate <= '" & GetDateStringForSQL(pForDate, False) & "' and (IsAmortised is null or IsAmortised= 0) "
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToAmortiseForDate", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Deposits due for interest provision in schemes whose nature is neither D nor C. Each deposit
    ''' must have a status other than 9, a provision date that is null or before maturity, and a
    ''' provision due date that is null or not after maturity. It must also have either matured or
    ''' reached its provision due date by WorkingDate. The bank's nature, read once through
    ''' getBankNature, decides which extra conditions apply.
    ''' </summary>
    Public Function GetRecordsForInterestProvision(ByVal WorkingDate As Date) As DataTable
        Dim mBankNature As BankNatureEnum
        Try
            Dim sqlStr As String
            mBankNature = CType(Me.getBankNature(), BankNatureEnum)
            If mBankNature = BankNatureEnum.UrbanCooperativeBank OrElse mBankNature = BankNatureEnum.NonEliminatingBank OrElse mBankNature = BankNatureEnum.MunicipalBodies Then
                If mBankNature = BankNatureEnum.NonEliminatingBank Then
                    ' For a non-eliminating bank, the first half takes schemes whose BankingMethod
                    ' is 0 or null, on maturity or on the provision due date. The second half
                    ' takes schemes with BankingMethod above 0, only once matured and only for
                    ' NoOfRenewal 99 or 999. The two BankingMethod tests exclude each other, so
                    ' UNION ALL adds no duplicates.
                    sqlStr = "SELECT d.BranchCode, d.Acno, d.DepositNumber, d.MaturityDate, d.ProvisionDueDate,d.DepositAmount,d.DepositDate, " & _
                       "d.InterestIndicator, d.InterestFrequency,d.InterestAmount, d.InterestProvision, d.InterestPaid, d.ProvisionDate," & _
                       "d.MaturityAmount , d.Status,  d.periodmonth, d.perioddays FROM DepositMaster d, Accounttype a,Accounts Ab WHERE d.acno=ab.acno and d.scheme=ab.actype and a.code=ab.actype and UPPER(a.currencycode)=UPPER(ab.currencycode) and (" & GetIsNullForSQL() & "(d.Status,0) <> 9) AND " & _
                       "(d.scheme = a.code) and (UPPER(a.schemenature) <> 'D' and UPPER(a.schemenature) <> 'C') and " & _
                       "(d.ProvisionDate IS NULL OR (d.ProvisionDate IS NOT NULL AND d.ProvisionDate < d.MaturityDate)) AND  (d.ProvisionDueDate IS NULL OR (d.ProvisionDueDate IS NOT NULL AND d.ProvisionDueDate <= d.MaturityDate)) " & _
                       "AND (d.MaturityDate <= '" & GetDateStringForSQL(WorkingDate, False) & "' or (d.provisionduedate <= '" & GetDateStringForSQL(WorkingDate, False) & "'))  and " & _
                       GetIsNullForSQL() & "(a.BankingMethod,0) = 0 " & _
                       " union all " & _
                       " SELECT d.BranchCode, d.Acno, d.DepositNumber, d.MaturityDate, d.ProvisionDueDate,d.DepositAmount,d.DepositDate, " & _
                       "d.InterestIndicator, d.InterestFrequency,d.InterestAmount, d.InterestProvision, d.InterestPaid, d.ProvisionDate," & _
                       "d.MaturityAmount , d.Status,  d.periodmonth, d.perioddays FROM DepositMaster d, Accounttype a,Accounts Ab WHERE d.acno=ab.acno and d.scheme=ab.actype and a.code=ab.actype and UPPER(a.currencycode)=UPPER(ab.currencycode) and (" & GetIsNullForSQL() & "(d.Status,0) <> 9) AND " & _
                       "(d.scheme = a.code) and (UPPER(a.schemenature) <> 'D' and UPPER(a.schemenature) <> 'C') and " & _
                       " (d.MaturityDate <= '" & GetDateStringForSQL(WorkingDate, False) & "') " & _
                       " and (d.ProvisionDate IS NULL OR (d.ProvisionDate IS NOT NULL AND d.ProvisionDate < d.MaturityDate)) " & _
                       " and (d.ProvisionDueDate IS NULL OR (d.ProvisionDueDate IS NOT NULL AND d.ProvisionDueDate <= d.MaturityDate)) " & _
                       " and (d.NoOfRenewal =99 or d.NoOfRenewal = 999) and " & _
                       GetIsNullForSQL() & "(a.BankingMethod,0) > 0 " & _
                       " ORDER BY d.Acno, d.DepositNumber "

                Else
                    ' This plain form has no BankingMethod or interest indicator condition.
                    ' Example: a deposit maturing months from now, with its provision due the day
                    ' before WorkingDate, qualifies through the provision test alone.
                    sqlStr = "SELECT d.BranchCode, d.Acno, d.DepositNumber, d.MaturityDate, d.ProvisionDueDate,d.DepositAmount,d.DepositDate, " & _
                           "d.InterestIndicator, d.InterestFrequency,d.InterestAmount, d.InterestProvision, d.InterestPaid, d.ProvisionDate," & _
                           "d.MaturityAmount , d.Status,  d.periodmonth, d.perioddays FROM DepositMaster d, Accounttype a,Accounts Ab WHERE d.acno=ab.acno and d.scheme=ab.actype and a.code=ab.actype and UPPER(a.currencycode)=UPPER(ab.currencycode) and (" & GetIsNullForSQL() & "(d.Status,0) <> 9) AND " & _
                           "(d.scheme = a.code) and (UPPER(a.schemenature) <> 'D' and UPPER(a.schemenature) <> 'C') and " & _
                           "(d.ProvisionDate IS NULL OR (d.ProvisionDate IS NOT NULL AND d.ProvisionDate < d.MaturityDate)) AND  (d.ProvisionDueDate IS NULL OR (d.ProvisionDueDate IS NOT NULL AND d.ProvisionDueDate <= d.MaturityDate)) " & _
                           "AND (d.MaturityDate <= '" & GetDateStringForSQL(WorkingDate, False) & "' or (d.provisionduedate <= '" & GetDateStringForSQL(WorkingDate, False) & "'))  " & _
                           "ORDER BY d.Acno, d.DepositNumber"
                End If
            Else
                If mBankNature = BankNatureEnum.MunicipalBodies Then
                    ' In this form a provision due date counts only for interestindicator 2, and
                    ' only when it is not the last day of WorkingDate's month as given by
                    ' EndOfMonth. Example: when WorkingDate is the last day of a month, a deposit
                    ' due that same day is left out, while one due the day before passes.
                    sqlStr = "SELECT d.BranchCode, d.Acno, d.DepositNumber, d.MaturityDate, d.ProvisionDueDate,d.DepositAmount,d.DepositDate, " & _
                              "d.InterestIndicator, d.InterestFrequency,d.InterestAmount, d.InterestProvision, d.InterestPaid, d.ProvisionDate," & _
                              "d.MaturityAmount , d.Status,  d.periodmonth, d.perioddays FROM DepositMaster d, Accounttype a,Accounts Ab WHERE d.acno=ab.acno and d.scheme=ab.actype and a.code=ab.actype and UPPER(a.currencycode)=UPPER(ab.currencycode) and (" & GetIsNullForSQL() & "(d.Status,0) <> 9) AND " & _
                              "(d.scheme = a.code) and (UPPER(a.schemenature) <> 'D' and UPPER(a.schemenature) <> 'C') and " & _
                              "(d.ProvisionDate IS NULL OR (d.ProvisionDate IS NOT NULL AND d.ProvisionDate < d.MaturityDate)) AND  (d.ProvisionDueDate IS NULL OR (d.ProvisionDueDate IS NOT NULL AND d.ProvisionDueDate <= d.MaturityDate)) " & _
                              "AND (d.MaturityDate <= '" & GetDateStringForSQL(WorkingDate, False) & "' or (d.provisionduedate <= '" & GetDateStringForSQL(WorkingDate, False) & "' and interestindicator = 2 and provisionduedate <> '" & GetDateStringForSQL(EndOfMonth(WorkingDate), False) & "')) " & _
                              " ORDER BY d.Acno, d.DepositNumber"
                ElseIf mBankNature = BankNatureEnum.NonEliminatingBank Then
                    ' This form counts a provision due date only for interestindicator 2 in
                    ' schemes whose BankingMethod is 0 or null. Matured deposits qualify whatever
                    ' their scheme.
                    sqlStr = "SELECT d.BranchCode, d.Acno, d.DepositNumber, d.MaturityDate, d.ProvisionDueDate,d.DepositAmount,d.DepositDate, " & _
                              "d.InterestIndicator, d.InterestFrequency,d.InterestAmount, d.InterestProvision, d.InterestPaid, d.ProvisionDate," & _
                              "d.MaturityAmount , d.Status,  d.periodmonth, d.perioddays FROM DepositMaster d, Accounttype a,Accounts Ab WHERE d.acno=ab.acno and d.scheme=ab.actype and a.code=ab.actype and UPPER(a.currencycode)=UPPER(ab.currencycode) and (" & GetIsNullForSQL() & "(d.Status,0) <> 9) AND " & _
                              "(d.scheme = a.code) and (UPPER(a.schemenature) <> 'D' and UPPER(a.schemenature) <> 'C') and " & _
                              "(d.ProvisionDate IS NULL OR (d.ProvisionDate IS NOT NULL AND d.ProvisionDate < d.MaturityDate)) AND  (d.ProvisionDueDate IS NULL OR (d.ProvisionDueDate IS NOT NULL AND d.ProvisionDueDate <= d.MaturityDate)) " & _
                              "AND (d.MaturityDate <= '" & GetDateStringForSQL(WorkingDate, False) & "' or (d.provisionduedate <= '" & GetDateStringForSQL(WorkingDate, False) & "' and interestindicator = 2 and " & GetIsNullForSQL() & "(a.bankingmethod ,0)= 0)) " & _
                              " ORDER BY d.Acno, d.DepositNumber "
                Else
                    ' This form counts a provision due date only for interestindicator 2, while
                    ' matured deposits qualify whatever their indicator.
                    sqlStr = "SELECT d.BranchCode, d.Acno, d.DepositNumber, d.MaturityDate, d.ProvisionDueDate,d.DepositAmount,d.DepositDate, " & _
                            "d.InterestIndicator, d.InterestFrequency,d.InterestAmount, d.InterestProvision, d.InterestPaid, d.ProvisionDate," & _
                            "d.MaturityAmount , d.Status,  d.periodmonth, d.perioddays FROM DepositMaster d, Accounttype a,Accounts Ab WHERE d.acno=ab.acno and d.scheme=ab.actype and a.code=ab.actype and UPPER(a.currencycode)=UPPER(ab.currencycode) and (" & GetIsNullForSQL() & "(d.Status,0) <> 9) AND " & _
                            "(d.scheme = a.code) and (UPPER(a.schemenature) <> 'D' and UPPER(a.schemenature) <> 'C') and " & _
                            "(d.ProvisionDate IS NULL OR (d.ProvisionDate IS NOT NULL AND d.ProvisionDate < d.MaturityDate)) AND  (d.ProvisionDueDate IS NULL OR (d.ProvisionDueDate IS NOT NULL AND d.ProvisionDueDate <= d.MaturityDate)) " & _
                            "AND (d.MaturityDate <= '" & GetDateStringForSQL(WorkingDate, False) & "' or (d.provisionduedate <= '" & GetDateStringForSQL(WorkingDate, False) & "' and interestindicator = 2)) " & _
                            " ORDER BY d.Acno, d.DepositNumber"
                End If
            End If
            Return OpenDataTable(sqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForInterestProvision", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same selection as the interestindicator 2 provision form, but only for scheme nature C,
    ''' which GetRecordsForInterestProvision leaves out.
    ''' </summary>
    Public Function GetRecordsForInterestProvisionForCapitalnotes(ByVal WorkingDate As Date) As DataTable
        Try
            Dim sqlStr As String
            sqlStr = "SELECT d.BranchCode, d.Acno, d.DepositNumber, d.MaturityDate, d.ProvisionDueDate,d.DepositAmount,d.DepositDate, " & _
                          "d.InterestIndicator, d.InterestFrequency,d.InterestAmount, d.InterestProvision, d.InterestPaid, d.ProvisionDate," & _
                          "d.MaturityAmount , d.Status,  d.periodmonth, d.perioddays FROM DepositMaster d, Accounttype a,Accounts Ab WHERE d.acno=ab.acno and d.scheme=ab.actype and a.code=ab.actype and UPPER(a.currencycode)=UPPER(ab.currencycode) and (" & GetIsNullForSQL() & "(d.Status,0) <> 9) AND " & _
                          "(d.scheme = a.code) and ( UPPER(a.schemenature) = 'C') and " & _
                          "(d.ProvisionDate IS NULL OR (d.ProvisionDate IS NOT NULL AND d.ProvisionDate < d.MaturityDate)) AND  (d.ProvisionDueDate IS NULL OR (d.ProvisionDueDate IS NOT NULL AND d.ProvisionDueDate <= d.MaturityDate)) " & _
                          "AND (d.MaturityDate <= '" & GetDateStringForSQL(WorkingDate, False) & "' or (d.provisionduedate <= '" & GetDateStringForSQL(WorkingDate, False) & "' and interestindicator = 2)) " & _
                          " ORDER BY d.Acno, d.DepositNumber"
            Return OpenDataTable(sqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForInterestProvisionForCapitalnotes", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The where 1=2 test matches no row, so this returns an empty table with the columns of
    ''' intapplieddetails. A caller can add rows to it and save them through UpdateRecord.
    ''' </summary>
    Public Function GetIntAppDetailsRs() As DataTable
        Try
            Dim sqlStr As String
            sqlStr = "select * from intapplieddetails where 1=2"
            Return OpenDataTable(sqlStr, "IntAppliedDetails", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntAppDetailsRs", gModuleName, True)
        End Try
    End Function

    Public Function UpdateDrIntDateForTODAppl(ByVal pBranchID As Long, ByVal pDrIntApplDate As Object) As Boolean
        Try
            Dim strSql As String
            Dim drIntApplDate As Date = CDate(pDrIntApplDate)
            If DBType = DataBaseTypeEnum.Oracle Then
                strSql = "update accountmaster am set am.drinterest=0,am.drinterestappldate='" & GetDateStringForSQL(drIntApplDate, False) & _
                         "' where am.acno in (select a.acno from accounts a,accountmaster am,accounttypebranchparameters ab" & _
                         " where a.Acno = am.Acno And a.BranchCode = ab.BranchCode And a.AcType = ab.Code and UPPER(a.currencycode)=UPPER(ab.currencycode)" & _
                         " and nvl(ab.todoption,0)=4 and a.basetype in (3,4) and nvl(a.status,0)<>9 " & _
                         " and nvl(am.interestinddr,0)=0)"
            Else
                strSql = "update am set am.drinterest=0,am.drinterestappldate='" & GetDateStringForSQL(drIntApplDate, False) & _
                         "' from accounts a,accountmaster am,accounttypebranchparameters ab" & _
                         " where a.Acno = am.Acno And a.BranchCode = ab.BranchCode And a.AcType = ab.Code and a.currencycode=ab.currencycode and isnull(ab.todoption,0)=4 and a.basetype in (3,4) and isnull(a.status,0)<>9 "
                strSql = strSql & " and isnull(am.interestinddr,0)=0"
            End If
            ExecuteQuery(strSql, True, TransactionTimeOut)

            ' The interestinddr values 0, 3 and 2 do not overlap, so no account is changed by two
            ' passes and the order of the passes does not change the result. Example for 3:
            ' npainterest 150 and drinterest 50 become 200 and 0.
            If DBType = DataBaseTypeEnum.Oracle Then
                strSql = "update accountmaster am set am.npainterest = nvl(am.npainterest,0) + nvl(am.drinterest,0), am.drinterest=0,am.drinterestappldate='" & GetDateStringForSQL(drIntApplDate, False) & _
                         "' where am.acno in(select a.acno from accounts a,accountmaster am,accounttypebranchparameters ab" & _
                         " where a.Acno = am.Acno And a.BranchCode = ab.BranchCode And a.AcType = ab.Code and UPPER(a.currencycode)=UPPER(ab.currencycode)" & _
                         " and nvl(ab.todoption,0)=4 and a.basetype in (3,4) and nvl(a.status,0)<>9 " & _
                         " and nvl(am.interestinddr,0)=3)"
            Else
                strSql = "update am set am.npainterest = isnull(am.npainterest,0) + isnull(am.drinterest,0), am.drinterest=0,am.drinterestappldate='" & GetDateStringForSQL(drIntApplDate, False) & _
                         "' from accounts a,accountmaster am,accounttypebranchparameters ab" & _
                         " where a.Acno = am.Acno And a.BranchCode = ab.BranchCode And a.AcType = ab.Code and a.currencycode=ab.currencycode and isnull(ab.todoption,0)=4 and a.basetype in (3,4) and isnull(a.status,0)<>9 "
                strSql = strSql & " and isnull(am.interestinddr,0)=3"
            End If
            ExecuteQuery(strSql, True, TransactionTimeOut)

            ' Example: interestind7 100 with drinterest 30 and penalinterest 20 becomes 150, and
            ' both sources reset to 0.
            If DBType = DataBaseTypeEnum.Oracle Then
                strSql = "update accountmaster am set am.interestind7=nvl(am.interestind7,0)+nvl(am.drinterest,0)+nvl(am.penalinterest,0)," &
                         "am.drinterest=0,am.penalinterest=0,am.drinterestappldate='" & GetDateStringForSQL(drIntApplDate, False) &
                         "' where am.acno IN(select a.acno from accounts a,accountmaster am,accounttypebranchparameters ab" &
                         " where a.Acno = am.Acno And a.BranchCode = ab.BranchCode And a.AcType = ab.Code" &
                         " and UPPER(a.currencycode)=UPPER(ab.currencycode)" &
                         " and nvl(ab.todoption,0)=4 and a.basetype = 4 and nvl(a.status,0)<>9" &
                         " and am.InterestIndDr=2 and nvl(am.npa,0)=1 )"

            Else
                strSql = "update am set am.interestind7=isnull(am.interestind7,0)+isnull(am.drinterest,0)+isnull(am.penalinterest,0)," &
                         "am.drinterest=0,am.penalinterest=0,am.drinterestappldate='" & GetDateStringForSQL(drIntApplDate, False) &
                         "' from accounts a,accountmaster am,accounttypebranchparameters ab" &
                         " where a.Acno = am.Acno And a.BranchCode = ab.BranchCode And a.AcType = ab.Code" &
                         " and a.currencycode=ab.currencycode" &
                         " and isnull(ab.todoption,0)=4 and a.basetype = 4 and isnull(a.status,0)<>9" &
                         " and am.InterestIndDr=2 and isnull(am.npa,0)=1 "
            End If

            ExecuteQuery(strSql, True, TransactionTimeOut)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDrIntDateForTODAppl", gModuleName, True)
        End Try
    End Function

    Public Function UpdateCrIntDateForTODAppl(ByVal pBranchID As Long, ByVal pCrIntApplDate As Object) As Boolean
        Dim strSql As String
        Try
            Dim crIntApplDate As Date = CDate(pCrIntApplDate)
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                strSql = "update am set am.crinterest=0,taxoncrint=0,am.crinterestappldate='" & crIntApplDate.ToString(SQLDATEFORMAT(False)) & _
                         "' from accounts a,accountmaster am,accounttypebranchparameters ab" & _
                         " where a.Acno = am.Acno And a.BranchCode = ab.BranchCode And a.AcType = ab.Code and a.currencycode=ab.currencycode and isnull(ab.todoption,0)=5 and a.basetype in (2) and isnull(a.status,0)<>9 "
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                strSql = "update accountmaster am set (am.crinterest,taxoncrint, am.crinterestappldate)=" &
                         " (select 0,0,'" & crIntApplDate.ToString(SQLDATEFORMAT(False)) & "'  from dual)" &
                         " where am.acno in(select a.acno" &
                         " from accounts a,accountmaster am, accounttypebranchparameters ab" &
                         " where(a.Acno = am.Acno And  a.BranchCode = ab.BranchCode And a.AcType = ab.Code) and " &
                         " a.currencycode=ab.currencycode" &
                         " and nvl(ab.todoption,0)=5 and a.basetype in " &
                         " (2) and nvl(a.status,0)<>9" &
                         " )"
            End If
            ExecuteQuery(strSql, True, TransactionTimeOut)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCrIntDateForTODAppl", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Matured deposits of scheme nature C with a status other than 9, joined to their intmat 1
    ''' payment rows. The result adds the pay-to account, the scheme's interestpaidaccount and the
    ''' deposit rate. A deposit with two such rows comes back twice, once per pay-to account. Unlike
    ''' most queries here, it compares schemenature and currencycode without UPPER.
    ''' </summary>
    Public Function GetListForCapitalNotesFDIntAppl(ByVal pWorkingDate As Date) As DataTable
        Try
            Dim strSql As String
            strSql = "SELECT d.BranchCode, d.Acno, d.DepositNumber, d.MaturityDate, d.DepositAmount," & _
                          "d.DepositDate, d.MaturityAmount,d.periodmonth, d.perioddays,ip.paytoacno,a.interestpaidaccount,d.interestrate " & _
                          " FROM DepositMaster d, Accounttype a,Accounts Ab,InterestPaymentDetail ip " & _
                          " WHERE d.acno = ab.acno And d.scheme = ab.actype And a.code = ab.actype " & _
                          " And a.currencycode = ab.currencycode " & _
                          " And d.acno = ip.acno And d.depositnumber = ip.depositnumber And ip.intmat = 1 " & _
                          " and (" & GetIsNullForSQL() & "(d.Status,0) <> 9) AND (d.scheme = a.code) and (a.schemenature ='C') " & _
                          " AND (d.MaturityDate <= '" & GetDateStringForSQL(pWorkingDate, False) & "') ORDER BY d.Acno, d.DepositNumber"
            Return OpenDataTable(strSql, "CapitalNotesFDs", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCapitalNotesFDIntAppl", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets status 9 and pClosingDate on one deposit. Status 9 drops it from
    ''' GetListForCapitalNotesFDIntAppl and from the provision queries, which all require a status
    ''' other than 9.
    ''' </summary>
    Public Function CloseCapitalNotesFD(ByVal pAcno As Double, ByVal pDepNo As Short, ByVal pClosingDate As Date, ByVal pCloseAmt As Double) As Boolean
        Try
            Dim tmpSql As String
            tmpSql = "update depositmaster set status=9,closingdate='" & GetDateStringForSQL(pClosingDate, False) & _
                    "' where acno=" & pAcno & " and depositnumber=" & pDepNo
            ExecuteQuery(tmpSql, True, TransactionTimeOut)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CloseCapitalNotesFD", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Day-begin form of GetRecordMinBalanceCharges. It reads the table named for mTrnDate instead
    ''' of dailytransactions, keeps only rows of that date, and ties the transaction's actype to the
    ''' scheme. It compares Openingbalance, not the live balance, with withballimit. Example: an
    ''' Openingbalance of 300 against a limit of 500 qualifies whatever the balance is now.
    ''' </summary>
    Public Function GetRecordMinBalanceChargesForDayBegin(ByVal mTrnDate As Object) As DataTable
        Dim mrs As DataTable
        Dim lExcludeChgVchForMinBalChg As Integer
        Dim lMinBalChgOnDebitOnly As Integer
        Dim lWhere As String = ""
        Dim mMonthlyTrnTableName As String
        Try
            If DBType = DataBaseTypeEnum.Oracle Then
                mrs = OpenDataTable("Select nvl(ExcludeChgVchForMinBalChg,0)  as ExcludeChgVchForMinBalChg," & _
                             "nvl(MinBalChgOnDebitOnly,0) as MinBalChgOnDebitOnly From BankParameters", mrs, "", True)
            Else
                mrs = OpenDataTable("Select isnull(ExcludeChgVchForMinBalChg,0) as ExcludeChgVchForMinBalChg," & _
                             "isnull(MinBalChgOnDebitOnly,0) as MinBalChgOnDebitOnly From BankParameters", mrs, "", True)
            End If
            ' The BankParameters switches build lWhere the same way as in
            ' GetRecordMinBalanceCharges. The fragment refers to alias d, which here is the table
            ' from GetTrnMonthTableName.
            If mrs.Rows.Count <> 0 Then
                lExcludeChgVchForMinBalChg = CInt(mrs.Rows(0).Item("ExcludeChgVchForMinBalChg"))
                lMinBalChgOnDebitOnly = CInt(mrs.Rows(0).Item("MinBalChgOnDebitOnly"))
                If Not IsDBNull(lExcludeChgVchForMinBalChg) AndAlso lExcludeChgVchForMinBalChg = 1 Then
                    lWhere = " and d.type <> 15 "
                End If
                If Not IsDBNull(lMinBalChgOnDebitOnly) Then
                    If lMinBalChgOnDebitOnly = 1 Then
                        If lWhere <> "" Then
                            lWhere = lWhere & "  and d.CRDR >3 "
                        Else
                            lWhere = " and d.CRDR >3 "
                        End If
                    End If
                End If
            End If
            ' The name from GetTrnMonthTableName is spliced into FROM as text, and the trndate
            ' test still narrows that table to mTrnDate itself.
            mMonthlyTrnTableName = GetTrnMonthTableName(CDate(mTrnDate), True)
            mrs = Nothing
            Dim tmpSql As String
            If DBType = DataBaseTypeEnum.Oracle Then
                tmpSql = "select distinct " & _
                            " m.branchcode, m.acno, nvl(Openingbalance,0)  as Balance, " & _
                            " nvl(m.withballimit, 0) as WithBalLimit, " & _
                            "  nvl(t.chargereceivedaccount, 0) as ChgPLAc  " & _
                            " from " & mMonthlyTrnTableName & " d , accountmaster m  " & _
                            " left outer join accounts a on m.acno = a.acno  " & _
                            " left outer join accounttype t on a.actype = t.code and a.currencycode=t.currencycode  " & _
                            " left outer join accounttypebranchparameters ab on a.actype = ab.code  " & _
                            " and a.branchcode = ab.branchcode and a.currencycode = ab.currencycode " & _
                           " where(t.basetype > 1 And t.basetype < 4) " & _
                           " and nvl(t.chargereceivedaccount, 0) <> 0  " & _
                           " and nvl(Openingbalance,0) < nvl(m.withballimit, 0)  " & _
                           " and (ab.chargeminbalance = 'B' or " & _
                           "ab.chargeminbalance = 'O')  " & _
                           " and m.acno = d.acno and d.status = 0 and d.authorised = 1" & _
                           " and d.type < 26 and d.trndate = '" & GetDateStringForSQL(CDate(mTrnDate), False) & "' and d.actype =t.code " & lWhere & _
                           " order by m.branchcode, m.acno   "
            Else
                ' This branch writes the date as dd-MMM-yyyy, whose month abbreviation follows the
                ' current culture, while the Oracle branch formats it through GetDateStringForSQL.
                tmpSql = "select distinct " & _
                           " m.branchcode, m.acno, isnull(Openingbalance,0)  as Balance, " & _
                           " isnull(m.withballimit, 0) as WithBalLimit, " & _
                           "  isnull(t.chargereceivedaccount, 0) as ChgPLAc  " & _
                           " from " & mMonthlyTrnTableName & " d , accountmaster m  " & _
                           " left outer join accounts a on m.acno = a.acno  " & _
                           " left outer join accounttype t on a.actype = t.code and a.currencycode=t.currencycode  " & _
                           " left outer join accounttypebranchparameters ab on a.actype = ab.code  " & _
                           " and a.branchcode = ab.branchcode and a.currencycode = ab.currencycode " & _
                          " where(t.basetype > 1 And t.basetype < 4) " & _
                          " and isnull(t.chargereceivedaccount, 0) <> 0  " & _
                          " and isnull(Openingbalance,0) < isnull(m.withballimit, 0)  " & _
                          " and (ab.chargeminbalance = 'B' or " & _
                          "ab.chargeminbalance = 'O')  " & _
                          " and m.acno = d.acno and d.status = 0 and d.authorised = 1" & _
                          " and d.type < 26 and d.trndate = '" & CDate(mTrnDate).ToString("dd-MMM-yyyy") & "' and d.actype =t.code " & lWhere & _
                          " order by m.branchcode, m.acno   "
            End If
            Return OpenDataTable(tmpSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordMinBalanceCharges", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets status 9 on every LimitAccount row with TodAtInt 1 or 2 whose RenewalDate is on or
    ''' before pWorkingDate, including rows already at 9. A row with a null RenewalDate does not
    ''' match.
    ''' </summary>
    Public Function InterestTODExpired(ByVal pWorkingDate As Date) As Boolean
        Try
            Dim strSql As String
            strSql = "UPDATE LimitAccount SET Status=9 WHERE RenewalDate <='" & GetDateStringForSQL(pWorkingDate, False) & "' AND TodAtInt in (1,2) "
            ExecuteQuery(strSql, True, TransactionTimeOut)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InterestTODExpired", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns pAcno's glpl row when its AllowCharges is 1, and an empty table otherwise. The
    ''' Finally clears only the local variable after the return value has been taken, so the caller
    ''' still receives the table.
    ''' </summary>
    Public Function IsServiceTaxApplicableInAc(ByVal pAcno As Double) As DataTable
        Dim tmprs As DataTable
        Dim strSel As String
        Try
            strSel = " Select * from glpl where Acno =" & pAcno & " and " & GetIsNullForSQL() & "(AllowCharges,0) =1 "
            tmprs = OpenDataTable(strSel, tmprs, "", True)
            Return tmprs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsServiceTaxApplicableInAc", gModuleName, True)
        Finally
            tmprs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Cumulative due principal through serial pInstNo. Instalment type 0 sums PrincipleBreakUp,
    ''' and other types sum Amount. Example: breakups 100, 100, 120 with pInstNo 2 give 200. In
    ''' both forms ISNULL wraps the sum, so an account with no schedule rows gives 0.
    ''' </summary>
    Public Function GetDuePrinciple(ByVal pAcno As Double, ByVal pInstNo As Short, ByVal bytInstalmentType As Byte) As Decimal
        Dim tmpTable As DataTable
        Dim tmpSql As String
        Try
            If bytInstalmentType = 0 Then
                tmpSql = "select " & GetIsNullForSQL() & "(sum(" & GetIsNullForSQL() & "(PrincipleBreakUp,0)),0) as DuePrinciple" & _
                         " from loanrepaymentsschedule where acno = " & pAcno & _
                         " and serialNo <= " & pInstNo
                tmpTable = OpenDataTable(tmpSql, tmpTable, "", True)
            Else
                tmpSql = "select " & GetIsNullForSQL() & "(sum(Amount),0) as DuePrinciple" & _
                         " from loanrepaymentsschedule where acno = " & pAcno & _
                         " and serialNo <= " & pInstNo
                tmpTable = OpenDataTable(tmpSql, tmpTable, "", True)
            End If
            ' A SUM with no GROUP BY always yields exactly one row, so this test holds and that
            ' row's value is returned.
            If tmpTable.Rows.Count > 0 Then
                Return CDec(tmpTable.Rows(0).Item(0))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDuePrinciple", gModuleName, True)
        Finally
            tmpTable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Advances NextMaturityDate by Period days for standing instructions whose indicator is not 9,
    ''' whose sidate to expirydate range covers pWorkingDate, and whose grace period after the
    ''' current maturity has passed. Instructions that credit a locker account are skipped. Example:
    ''' maturity on day 1, grace 3, period 30: on day 5, day 1 plus 3 is day 4, which is earlier, so
    ''' maturity moves to day 31. Each call moves it by one period, however far behind it is.
    ''' </summary>
    Public Function SINextMaturityDateUpdate(ByVal pWorkingDate As Date) As Boolean
        Try
            Dim strSQL As String
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Oracle adds whole days by plain date arithmetic, reads a null Period or
                ' graceperiod as 0, and also requires a non-null NextMaturityDate.
                strSQL = "update standinginstruction" & _
                        " set NextMaturityDate = nvl(Period,0) + NextMaturityDate " & _
                        " where indicator <> 9 and '" & GetDateStringForSQL(pWorkingDate, False) & "' between sidate and expirydate" & _
                        " and nvl(graceperiod,0) + NextMaturityDate < '" & GetDateStringForSQL(pWorkingDate, False) & "' and creditacno not in(select acno from lockeraccount) and NextMaturityDate  is not null"
            Else
                strSQL = "update standinginstruction" & _
                       " set NextMaturityDate = dateadd(day,Period,NextMaturityDate) " & _
                       " where indicator <> 9 and '" & pWorkingDate.ToString(SQLDATEFORMAT(False)) & "' between sidate and expirydate" & _
                       " and dateadd(day,graceperiod,NextMaturityDate) < '" & pWorkingDate.ToString(SQLDATEFORMAT(False)) & "' and creditacno not in(select acno from lockeraccount) "
            End If
            ExecuteQuery(strSQL, True, TransactionTimeOut)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SINextMaturityDateUpdate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' DateSerial reads day 0 of the following month as the last day of this one, so any February
    ''' day of a leap year gives the 29th. In December, month 13 is carried into January of the next
    ''' year, so day 0 lands on the 31st of December. The time of day in d is dropped.
    ''' </summary>
    Public Function EndOfMonth(ByVal d As DateTime) As DateTime
        Return DateSerial(Year(d), Month(d) + 1, 0)
    End Function

    ''' <summary>
    ''' Schedule rows of base type 5 loans with a status other than 9, a nonzero graceperiod,
    ''' loantype 2, installmenttype 2 and interestinddr 2, in types with InterestAfterPeriodMonth 1.
    ''' Only instalments dated after mLastdate and up to and including mWorkDate are taken. Rows of
    ''' one loan come together in serial order, and each carries its type code.
    ''' </summary>
    Public Function GetDataForInterestForMoratoriumAC(ByVal mLastdate As Date, ByVal mWorkDate As Date) As DataTable
        Dim mrs As DataTable
        Try
            mrs = OpenDataTable(" select ls.*,t.code from loanrepaymentsschedule ls,accountmaster am,accounts a, loandetails l,accounttype t" & _
                                 " where instalmentdate > '" & mLastdate.ToString(SQLDATEFORMAT(False)) & "'" & _
                                 " and instalmentdate <='" & mWorkDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                                 " and ls.acno= a.acno and a.acno =am.acno and a.acno = l.acno and t.code =a.actype and t.currencycode = a.currencycode " & _
                                " and a.status <> 9 and a.basetype = 5 and l.graceperiod  <> 0 and l.loantype = 2 and l.installmenttype = 2 and am.interestinddr = 2 and  " & _
                                 GetIsNullForSQL() & " (t.InterestAfterPeriodMonth,0) = 1  order by ls.acno,ls.branchcode,ls.serialno ", mrs, "", True)
            Return mrs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForInterestForMoratoriumAC", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Schedule rows of loans with installmenttype 0 in types with IntOnEMIBasis 1, for instalments
    ''' after mLastdate up to and including mWorkDate and after the stored drinterestappldate. The
    ''' computed drinterestappldate is the start date for interest. It is the opening date when none
    ''' is stored, the stored date when that equals the opening date, and otherwise the day after.
    ''' Example: interest last applied on day 10 gives day 11.
    ''' </summary>
    Public Function GetDataForInterestOfEMIAc(ByVal mLastdate As Date, ByVal mWorkDate As Date, Optional mTmpTable As String = "") As DataTable
        Dim mrs As DataTable
        Dim tmpSql As String
        Try
            ' When mTmpTable is given, the rows are first saved into that table by SELECT INTO,
            ' indexed on acno and read back; this form also returns currencycode. The name is
            ' reused inside the index name. SELECT INTO fails if a table of that name already
            ' exists, so each call needs a fresh name.
            If mTmpTable.Trim <> "" Then
                tmpSql = "select ls.*,t.code,ab.DebitInterestRoundOff,t.currencycode," & _
                         "case when isnull(am.drinterestappldate,'')='' then a.openingdate when a.openingdate = am.drinterestappldate then am.drinterestappldate else dateadd(d,1,am.drinterestappldate) end as drinterestappldate " & _
                         " into " & mTmpTable & " from loanrepaymentsschedule ls,accountmaster am,accounts a, loandetails l,accounttype t ,accounttypebranchparameters ab" & _
                         " where instalmentdate > '" & mLastdate.ToString(SQLDATEFORMAT(False)) & "'" & _
                         " and instalmentdate <='" & mWorkDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                         " and ls.acno= a.acno and a.acno =am.acno and a.acno = l.acno and t.code =a.actype and t.currencycode = a.currencycode " & _
                         " and a.actype =ab.code and a.branchcode = ab.branchcode" & _
                         " and a.status <> 9 and a.basetype = 5 and l.installmenttype = 0 and instalmentdate > am.drinterestappldate and " & _
                         GetIsNullForSQL() & " (t.IntOnEMIBasis,0) = 1  order by ls.acno,ls.branchcode,ls.serialno "
                ExecuteQuery(tmpSql, True, TransactionTimeOut)
                tmpSql = " create index ix_" & mTmpTable & "_Acno on " & mTmpTable & "(acno) "
                ExecuteQuery(tmpSql, True, TransactionTimeOut)
                mrs = OpenDataTable(" select * from  " & mTmpTable & "  order by acno,branchcode,serialno ", mrs, "", True)
            Else
                mrs = OpenDataTable(" select ls.*,t.code,ab.DebitInterestRoundOff,case when isnull(am.drinterestappldate,'')='' then a.openingdate" & _
                                     " when a.openingdate = am.drinterestappldate then am.drinterestappldate else dateadd(d,1,am.drinterestappldate) end as drinterestappldate" & _
                                     " from loanrepaymentsschedule ls,accountmaster am,accounts a, loandetails l,accounttype t ,accounttypebranchparameters ab" & _
                                     " where instalmentdate > '" & mLastdate.ToString(SQLDATEFORMAT(False)) & "'" & _
                                     " and instalmentdate <='" & mWorkDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                                     " and ls.acno= a.acno and a.acno =am.acno and a.acno = l.acno and t.code =a.actype and t.currencycode = a.currencycode " & _
                                     " and a.actype =ab.code and a.branchcode = ab.branchcode" & _
                                     " and a.status <> 9 and a.basetype = 5 and l.installmenttype = 0 and instalmentdate > am.drinterestappldate and " & _
                                     GetIsNullForSQL() & " (t.IntOnEMIBasis,0) = 1  order by ls.acno,ls.branchcode,ls.serialno ", mrs, "", True)
            End If
            Return mrs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForInterestOfEMIAc", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Matured deposits with a status other than 9, in schemes of nature R, whose PaidInstallment
    ''' has reached DueInstallament, for types with AutoOpeningFromFDToOD set. Example: 24 due with
    ''' 24 paid qualifies; 23 paid does not.
    ''' </summary>
    Public Function GetRecordsForTransferMaturedRDToFD(ByVal WorkingDate As Date) As DataTable
        Try
            Dim sqlstr As String
            sqlstr = " select " & dbHelper.GetFieldNames("DepositMaster", "dp") & " from depositmaster dp, accounttype at, accounts a " & _
                     " where UPPER(at.schemenature)='R' and dp.acno=a.acno and a.actype=at.code and a.currencycode=at.currencycode and maturitydate <= '" & _
                         GetDateStringForSQL(WorkingDate, False) & "' " & _
                         " and " & GetIsNullForSQL() & "(dp.status,0)<>9 " & _
                         " and dp.PaidInstallment >= dp.DueInstallament " & _
                         " and " & GetIsNullForSQL() & _
                         "(at.AutoOpeningFromFDToOD,0) <> 0 " & _
                         " order by dp.acno, dp.depositnumber "
            Return OpenDataTable(sqlstr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForTransferMaturedRDToFD", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Zeroes accountmaster.PendingCharges for accounts that have at least one positive pending
    ''' charge, ahead of UpdatePendingCharges writing new totals for the same accounts. Accounts
    ''' with no positive pending row are left as they are.
    ''' </summary>
    Public Function InitialisePendingCharges() As Boolean
        Try
            Dim tmpSql As String
            tmpSql = " Update Accountmaster set PendingCharges = 0 " & _
                     " where acno in (Select AcNo from PendingCharges where " & _
                     "PendingAmount > 0 and AcNo is not null) "
            ExecuteQuery(tmpSql, True, TransactionTimeOut)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InitialisePendingCharges", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets PendingCharges to the sum of each account's positive pending amounts; rows at 0 or
    ''' below are filtered out before summing. Example: rows of 200, 50 and -30 give 250. On Oracle,
    ''' the in-list keeps accounts without such rows from being set to null by the correlated
    ''' subquery.
    ''' </summary>
    Public Function UpdatePendingCharges() As Boolean
        Try
            Dim tmpSql As String
            If DBType = DataBaseTypeEnum.Oracle Then
                tmpSql = " Update Accountmaster am set PendingCharges = " & _
                        " (Select p.PendingAmount " & _
                        " from (Select AcNo,SUM(PendingAmount) as PendingAmount from PendingCharges where PendingAmount > 0 and AcNo is not null " & _
                        " group by acno) p " & _
                        " where am.acno=p.acno ) " & _
                        " where am.acno in (Select AcNo from PendingCharges where " & _
                        "PendingAmount > 0 and AcNo is not null group by acno) "
            Else
                tmpSql = " Update am set PendingCharges = p.PendingAmount " & _
                         " from Accountmaster am, (Select AcNo,SUM(PendingAmount) as PendingAmount from PendingCharges where " & _
                         "PendingAmount > 0 and AcNo is not null group by acno) " & _
                         " p  where am.Acno  = p.AcNo "
            End If
            ExecuteQuery(tmpSql, True, TransactionTimeOut)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePendingCharges", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Brings instalment fields up to mWorkingDate for loans whose next instalment has arrived.
    ''' Those loandetails rows and their schedule from NextInstDate onward are copied into two #
    ''' temp tables. DuePrinciple, DueInstalment and NextInstDate are set in the copy and written
    ''' back to loandetails, and the net overdue is stored on the due schedule row. # tables live
    ''' only in their database session, so all steps must share one connection. The Finally drops
    ''' both tables and closes it, even after a failure.
    ''' </summary>
    Public Function UpdateLoanInstallmenDueDate(ByVal mWorkingDate As Date, ByVal blnTotalPrinfromSch As Boolean) As Boolean
        Dim mTemplon As String
        Dim mTemploanrepaymentsschedule As String
        Dim tmpSql As String
        Try
            Dim gIdentifier As System.Guid
            Dim guidNo As String
            gIdentifier = Guid.NewGuid
            ' The first 8 hex digits of a new GUID give each call its own temp table names.
            guidNo = gIdentifier.ToString.Replace("-", "").Substring(0, 8)
            mTemplon = "#tmpLoanDetForInstUpdate" & guidNo
            mTemploanrepaymentsschedule = "#tmpLoanRepaySch" & guidNo
            ' Takes loans on accounts with a status other than 9 whose NextInstDate is on or
            ' before mWorkingDate and whose DueInstalment, with null read as 0, is below
            ' numberofinst. Only these loans are changed by the steps below.
            tmpSql = "select l.* into " & mTemplon & "  from accounts a, loandetails l" & _
                     " where l.nextinstdate <= '" & GetDateStringForSQL(mWorkingDate, False) & "' and isnull(l.dueinstalment, 0) < l.numberofinst " & _
                     " and l.acno=a.acno and  isnull(a.status,0)<>9  order by l.acno"
            ExecuteQuery(tmpSql, False, TransactionTimeOut * 2)
            ' Copies their schedule rows from each loan's NextInstDate onward. The later steps
            ' look in this copy for the row dated exactly NextInstDate and for the row after it.
            tmpSql = " select l.* into " & mTemploanrepaymentsschedule & " from loanrepaymentsschedule l, " & mTemplon & " t" & _
                     " where l.acno  = t.acno and Instalmentdate >= t.NextInstDate " & _
                     " order by l.acno,Instalmentdate  "
            ExecuteQuery(tmpSql, False, TransactionTimeOut * 2)

            ' For installment type 0, blnTotalPrinfromSch chooses how DuePrinciple is set. It is
            ' either the running total of PrincipleBreakUp through the serial due on NextInstDate,
            ' or BalancePrincipal less DueInterest. Example: breakups of 100, 100 and 120 with
            ' serial 2 due give 200. The running total reads loanrepaymentsschedule itself rather
            ' than the temp copy, so it includes serials dated before NextInstDate.
            If blnTotalPrinfromSch Then
                tmpSql = "update " & mTemplon & "  " & _
                               " set DuePrinciple = (select SUM(isnull(principlebreakup,0))" & _
                               " from loanrepaymentsschedule where Acno=l.Acno and SerialNo<=ls.SerialNo)" & _
                               " from " & mTemplon & "  l," & mTemploanrepaymentsschedule & " ls" & _
                               " where l.Acno=ls.Acno and l.NextInstDate=ls.InstalmentDate" & _
                               " and l.InstallmentType = 0"
            Else
                tmpSql = " update " & mTemplon & "  " & _
                               " set DuePrinciple = ISNULL(BalancePrincipal,0)-ISNULL(l.DueInterest,0)" & _
                               " from " & mTemplon & "  l," & mTemploanrepaymentsschedule & " ls" & _
                               " where l.Acno=ls.Acno and l.NextInstDate=ls.InstalmentDate" & _
                               " and l.InstallmentType = 0 "
            End If
            ExecuteQuery(tmpSql, False, TransactionTimeOut * 2)

            ' Installment type 1 takes the running total of Amount through the highest serial
            ' dated NextInstDate. The grouped derived table is aliased l, so the correlated
            ' Acno=l.Acno and SerialNo<=l.SerialNo refer to it. The temp table is matched by its
            ' full name in the outer where.
            tmpSql = " update " & mTemplon & _
                          "  set DuePrinciple = (select SUM(isnull(amount,0))" & _
                          " from loanrepaymentsschedule where Acno=l.Acno and SerialNo<=l.SerialNo)" & _
                          " from" & _
                          " (select l.acno,max(ls.serialno) as SerialNo from " & mTemplon & " l," & mTemploanrepaymentsschedule & " ls" & _
                          " where l.Acno=ls.Acno and l.NextInstDate=ls.InstalmentDate" & _
                          " and l.InstallmentType = 1 " & _
                          " group by l.acno) l" & _
                          " where l.Acno =" & mTemplon & ".acno "

            ExecuteQuery(tmpSql, False, TransactionTimeOut * 2)
            ' Floors DuePrinciple at 0. The BalancePrincipal form goes below 0 when DueInterest is
            ' larger, so 500 less 600 gives -100, which is stored as 0.
            tmpSql = "update " & mTemplon & "  set DuePrinciple = 0 where DuePrinciple < 0"
            ExecuteQuery(tmpSql, False, TransactionTimeOut)

            tmpSql = " CREATE NONCLUSTERED INDEX ix_" & mTemploanrepaymentsschedule & "_1 ON " & mTemploanrepaymentsschedule & " (Acno,InstalmentDate) "
            ExecuteQuery(tmpSql, False, TransactionTimeOut)

            ' DueInstalment becomes the highest schedule serial dated exactly on NextInstDate. A
            ' loan whose NextInstDate matches no schedule row keeps its DueInstalment. The next
            ' step joins on the same date, so it keeps its NextInstDate too.
            tmpSql = " update " & mTemplon & "  " & _
                          " set DueInstalment = l.SerialNo" & _
                          " from" & _
                          " (select l.acno,max(ls.serialno) as SerialNo from " & mTemplon & "  l," & mTemploanrepaymentsschedule & " ls" & _
                          " where l.Acno=ls.Acno and l.NextInstDate=ls.InstalmentDate group by l.acno) l" & _
                          " where l.Acno =" & mTemplon & ".acno "

            ExecuteQuery(tmpSql, False, TransactionTimeOut * 2)


            ' NextInstDate moves to the first later schedule date, or stays put when there is
            ' none, so a loan on its last instalment keeps that date. This runs after the
            ' DuePrinciple and DueInstalment steps because they find their row through the old
            ' NextInstDate.
            tmpSql = " update " & mTemplon & "  " & _
                          " set NextInstDate = isnull((select top 1 InstalmentDate from " & mTemploanrepaymentsschedule & " where Acno=l.Acno and InstalmentDate>l.NextInstDate order by InstalmentDate),l.NextInstDate)" & _
                          " from " & mTemplon & "  l," & mTemploanrepaymentsschedule & " ls" & _
                          " where l.Acno=ls.Acno and l.NextInstDate=ls.InstalmentDate  "

            ExecuteQuery(tmpSql, False, TransactionTimeOut * 2)

            ' Copies the three fields back for every loan in the temp copy. A loan that no step
            ' changed receives its own values again.
            tmpSql = " update loandetails set DueInstalment=t.DueInstalment , NextInstDate=t.NextInstDate,DuePrinciple= t.DuePrinciple from " & mTemplon & " t,loandetails l" & _
                        " where t.Acno=l.Acno  "
            ExecuteQuery(tmpSql, False, TransactionTimeOut * 2)

            ' Writes the net amount still due on the schedule row of the new DueInstalment:
            ' principle, interest and charges due, less what was received of each. A row whose net
            ' is below 0 is left unchanged. Example: due principle 1000 with 600 received, plus
            ' due interest 50 with nothing received, gives 450.
            tmpSql = " update loanrepaymentsschedule set OverdueOnDueDate = isnull(l.DuePrinciple,0) - isnull(l.RecPrinciple,0) + isnull(l.DueInterest,0) - isnull(l.RecInterest,0) + isnull(l.DueCharges,0) - isnull(l.RecCharges,0)" & _
                        " from loanrepaymentsschedule t," & mTemplon & "  l" & _
                        " where l.acno =t.acno and t.serialno = isnull(DueInstalment,0) and isnull(DuePrinciple,0) - isnull(RecPrinciple,0) + isnull(DueInterest,0) - isnull(RecInterest,0) + isnull(DueCharges,0) - isnull(RecCharges,0) >=0 "
            ExecuteQuery(tmpSql, False, TransactionTimeOut * 2)

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLoanInstallmenDueDate", gModuleName, True)
        Finally
            DropTempTableExist(mTemplon, False)
            DropTempTableExist(mTemploanrepaymentsschedule, False)
            cnClose()
        End Try
    End Function


    ''' <summary>
    ''' Adds rows to LoanPaymentFromSalaryDue, with ReceivedInd 0 and WorkingDate set, for accounts
    ''' that have a LoanPaymentFromSalary instruction with IsActive 1 and status other than 9. The
    ''' first insert takes base type 5 loans with principle above 0 whose next instalment date has
    ''' arrived and whose PaidInstalment does not exceed DueInstalment. The loan's last scheduled
    ''' instalment must also be on or after mWorkingDate.
    ''' </summary>
    Public Function CreateLoanPaymentFromSalaryDue(ByVal mWorkingDate As Date) As Boolean
        Try
            ExecuteQuery("insert into LoanPaymentFromSalaryDue (BranchCode,LoanAcNo,InstructionAmount,InstDate,DueInst,PaidInst,InstAmount,WorkingDate,ReceivedInd,EmployerCode,RefInstructionAmount,RefAcNo,InstructionAuto) " & _
                         "select l.branchcode,s.LoanAcNo,s.InstructionAmount,l.NextInstDate,l.DueInstalment,l.PaidInstalment,l.InstalmentAmount,'" & GetDateStringForSQL(mWorkingDate, False) & "',0,s.EmployerCode,s.RefInstructionAmount,s.RefAcNo,s.AutoNo  from loandetails l, LoanPaymentFromSalary s,accounts a " & _
                         " where l.nextinstdate<='" & GetDateStringForSQL(mWorkingDate, False) & "' " & _
                         " and isnull(l.PaidInstalment, 0) <= l.DueInstalment and l.acno=a.acno and isnull(a.status,0)<>9 " & _
                         " and (select MAX(s1.InstalmentDate) from loanrepaymentsschedule s1 where s1.Acno=l.Acno) >= '" & GetDateStringForSQL(mWorkingDate, False) & "' " & _
                         " and l.Acno=s.loanacno and s.IsActive=1 and s.status<>9 and a.basetype=5 and l.principle>0", True, TransactionTimeOut)
            ' The second insert takes deposit number 1 of the instruction's account when its
            ' instalment date has arrived and maturity has not passed. It maps InstallmentDueDate,
            ' DueInstallament and PaidInstallment onto the columns the loan insert fills from
            ' NextInstDate, DueInstalment and PaidInstalment.
            ExecuteQuery("insert into LoanPaymentFromSalaryDue (BranchCode,LoanAcNo,InstructionAmount,InstDate,DueInst,PaidInst,InstAmount,WorkingDate,ReceivedInd,EmployerCode,RefInstructionAmount,RefAcNo,InstructionAuto) " & _
                        "select dm.branchcode,s.LoanAcNo,s.InstructionAmount,dm.InstallmentDueDate NextInstDate,dm.DueInstallament DueInstalment,dm.PaidInstallment PaidInstalment,dm.InstallmentAmount InstalmentAmount,'" & GetDateStringForSQL(mWorkingDate, False) & "',0,s.EmployerCode,s.RefInstructionAmount,s.RefAcNo,s.AutoNo  from Depositmaster dm, LoanPaymentFromSalary s,accounts a  where dm.InstallmentDueDate<='" & GetDateStringForSQL(mWorkingDate, False) & "' " & _
                        " and isnull(dm.PaidInstallment, 0) <= dm.DueInstallament and dm.acno=a.acno and isnull(dm.status,0)<>9 and isnull(a.status,0)<>9 " & _
                        " and dm.MaturityDate >= '" & GetDateStringForSQL(mWorkingDate, False) & "' " & _
                        " and dm.Acno=s.loanacno and dm.depositnumber=1 and s.IsActive=1 and s.status<>9 ", True, TransactionTimeOut)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateLoanPaymentFromSalaryDue", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Same rows for accounts without an active instruction. The instruction amount is the
    ''' instalment amount itself, and the employer and reference columns are not filled. The loan
    ''' half uses the same tests as the company form. The deposit half takes any deposit number but
    ''' requires scheme nature R on the account's type.
    ''' </summary>
    Public Function CreateLoanPaymentFromSalaryDueOtherThanCompany(ByVal mWorkingDate As Date) As Boolean
        Try
            ExecuteQuery("insert into LoanPaymentFromSalaryDue (BranchCode,LoanAcNo,InstructionAmount,InstDate,DueInst,PaidInst,InstAmount,WorkingDate,ReceivedInd) " & _
                         "select l.branchcode,a.AcNo,l.InstalmentAmount,l.NextInstDate,l.DueInstalment,l.PaidInstalment,l.InstalmentAmount,'" & GetDateStringForSQL(mWorkingDate, False) & "',0  from loandetails l,accounts a " & _
                         " where l.nextinstdate<='" & GetDateStringForSQL(mWorkingDate, False) & "' " & _
                         " and isnull(l.PaidInstalment, 0) <= l.DueInstalment and l.acno=a.acno and isnull(a.status,0)<>9  and (select MAX(s1.InstalmentDate) from loanrepaymentsschedule s1 where s1.Acno=l.Acno) >= '" & _
                         GetDateStringForSQL(mWorkingDate, False) & "' " & _
                         " and a.acno not in(select loanacno from LoanPaymentFromSalary where IsActive=1 and status<>9) and a.basetype=5 and l.principle>0", True, TransactionTimeOut)
            ExecuteQuery("insert into LoanPaymentFromSalaryDue (BranchCode,LoanAcNo,InstructionAmount,InstDate,DueInst,PaidInst,InstAmount,WorkingDate,ReceivedInd) " & _
                         "select dm.branchcode,a.AcNo,dm.InstallmentAmount,dm.InstallmentDueDate NextInstDate,dm.DueInstallament DueInstalment,dm.PaidInstallment PaidInstalment,dm.InstallmentAmount InstalmentAmount,'" & GetDateStringForSQL(mWorkingDate, False) & "',0  from Depositmaster dm, accounts a, AccountType at " & _
                         " where dm.InstallmentDueDate<='" & GetDateStringForSQL(mWorkingDate, False) & "' " & _
                         " and isnull(dm.PaidInstallment, 0) <= dm.DueInstallament and dm.acno=a.acno and isnull(dm.status,0)<>9 and isnull(a.status,0)<>9  and dm.MaturityDate >= '" & _
                         GetDateStringForSQL(mWorkingDate, False) & "' " & _
                         " and a.acno not in(select loanacno from LoanPaymentFromSalary where IsActive=1 and status<>9) and a.actype=at.code and a.currencycode=at.currencycode and at.schemenature='R' ", True, TransactionTimeOut)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateLoanPaymentFromSalaryDueOtherThanCompany", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Advances due instalments on deposits of base type 6 with scheme nature not F and status
    ''' other than 9, whose instalment is due by mWorkingDate and whose maturity has not passed.
    ''' Each call moves a deposit one step by InstallmentFrequency: 2 moves a day, 1 a month, 5 two
    ''' months and 3 three months. This applies only while the due count stays under the term in
    ''' instalments. A null frequency reads as 0 and matches none of the statements.
    ''' </summary>
    Public Function UpdateRDInstallmentDuedate(ByVal mWorkingDate As Date) As Boolean
        Dim tmpSql As String
        Try
            tmpSql = " update depositmaster " & _
                     " set DueInstallament = isnull(DueInstallament ,0) + 1 , InstallmentDueDate =DateAdd(d, 1, InstallmentDueDate) " & _
                     " from depositmaster dp, accounttype at,accounts a" & _
                     " where dp.acno=a.acno and a.branchcode = dp.branchcode and dp.depositnumber <> 0  " & _
                     " and dp.scheme = at.code and a.actype=at.code and a.currencycode=at.currencycode" & _
                     " and at.basetype = 6 and at.schemenature <> 'F'  " & _
                     " And dp.installmentduedate <= '" & _
                            GetDateStringForSQL(mWorkingDate, False) & _
                       "' and dp.maturitydate >= '" & GetDateStringForSQL(mWorkingDate, False) & "' and isnull(dp.status,0) <> 9  " & _
                       " and isnull(InstallmentFrequency,0) = 2 and isnull(DueInstallament,0) < 255   "
            ' For frequency 2 the count rises by 1 while below 255 and resets to 1 at 255 or more.
            ' The statements run in this order, so a deposit that reaches 255 in the first
            ' statement is reset to 1 and moved another day by the second, if its new due date is
            ' still on or before mWorkingDate.
            ExecuteQuery(tmpSql, True, TransactionTimeOut)
            tmpSql = " update depositmaster " & _
                   " set DueInstallament = 1 , InstallmentDueDate =DateAdd(d, 1, InstallmentDueDate) " & _
                   " from depositmaster dp, accounttype at,accounts a" & _
                   " where dp.acno=a.acno and a.branchcode = dp.branchcode and dp.depositnumber <> 0  " & _
                   " and dp.scheme = at.code and a.actype=at.code and a.currencycode=at.currencycode" & _
                    " and at.basetype = 6 and at.schemenature <> 'F'  " & _
                    " And dp.installmentduedate <= '" & _
                            GetDateStringForSQL(mWorkingDate, False) & _
                       "' and dp.maturitydate >= '" & GetDateStringForSQL(mWorkingDate, False) & "' and isnull(dp.status,0) <> 9  " & _
                       " and isnull(InstallmentFrequency,0) = 2 and isnull(DueInstallament,0) >= 255   "
            ExecuteQuery(tmpSql, True, TransactionTimeOut)
            ' The monthly limit is PeriodMonth plus PeriodDays/30. Example: a 12-month term with 0
            ' days allows counts up to 12, with each call adding one month. The three-month and
            ' two-month statements divide the same total by 3 and 2, which gives 4 and 6 for a
            ' 12-month term.
            tmpSql = " update depositmaster " & _
                   " set DueInstallament = DueInstallament + 1 , InstallmentDueDate =DateAdd(m, 1, InstallmentDueDate) " & _
                   " from depositmaster dp, accounttype at,accounts a" & _
                   " where dp.acno=a.acno and a.branchcode = dp.branchcode and dp.depositnumber <> 0  " & _
                   " and dp.scheme = at.code and a.actype=at.code and a.currencycode=at.currencycode" & _
                    " and at.basetype = 6 and at.schemenature <> 'F'  " & _
                    " And dp.installmentduedate <= '" & _
                            GetDateStringForSQL(mWorkingDate, False) & _
                       "' and dp.maturitydate >= '" & GetDateStringForSQL(mWorkingDate, False) & "' and isnull(dp.status,0) <> 9  " & _
                       " and isnull(InstallmentFrequency,0)= 1" & _
                       " and isnull(DueInstallament,0) < isnull(PeriodMonth,0) + (isnull(PeriodDays,0)/30) "
            ExecuteQuery(tmpSql, True, TransactionTimeOut)
            tmpSql = " update depositmaster " & _
                   " set DueInstallament = DueInstallament + 1 , InstallmentDueDate =DateAdd(m, 3, InstallmentDueDate) " & _
                   " from depositmaster dp, accounttype at,accounts a" & _
                   " where dp.acno=a.acno and a.branchcode = dp.branchcode and dp.depositnumber <> 0  " & _
                   " and dp.scheme = at.code and a.actype=at.code and a.currencycode=at.currencycode" & _
                    " and at.basetype = 6 and at.schemenature <> 'F'  " & _
                    " And dp.installmentduedate <= '" & _
                            GetDateStringForSQL(mWorkingDate, False) & _
                       "' and dp.maturitydate >= '" & GetDateStringForSQL(mWorkingDate, False) & "' and isnull(dp.status,0) <> 9  " & _
                       " and isnull(InstallmentFrequency,0) = 3" & _
                       " and isnull(DueInstallament,0) < (isnull(PeriodMonth,0)  + (isnull(PeriodDays,0)/30))/3 "
            ExecuteQuery(tmpSql, True, TransactionTimeOut)
            tmpSql = " update depositmaster " & _
                   " set DueInstallament = DueInstallament + 1 , InstallmentDueDate =DateAdd(m, 2, InstallmentDueDate) " & _
                   " from depositmaster dp, accounttype at,accounts a" & _
                   " where dp.acno=a.acno and a.branchcode = dp.branchcode and dp.depositnumber <> 0  " & _
                   " and dp.scheme = at.code and a.actype=at.code and a.currencycode=at.currencycode" & _
                    " and at.basetype = 6 and at.schemenature <> 'F'  " & _
                    " And dp.installmentduedate <= '" & _
                            GetDateStringForSQL(mWorkingDate, False) & _
                       "' and dp.maturitydate >= '" & GetDateStringForSQL(mWorkingDate, False) & "' and isnull(dp.status,0) <> 9  " & _
                       " and isnull(InstallmentFrequency,0) = 5" & _
                       " and isnull(DueInstallament,0) < (isnull(PeriodMonth,0)  + (isnull(PeriodDays,0)/30))/2 "
            ExecuteQuery(tmpSql, True, TransactionTimeOut)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateRDInstallmentDuedate", gModuleName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Runs only on SQL Server; on other databases it returns True at once. Adds loans to recovery
    ''' lists by the age in days of their oldest unpaid instalment dated before mWorkingDate. Each
    ''' list takes a band from the account type's AcTypeRecoveryPara, and each band starts at the
    ''' value that ends the one before. Notice1 runs from notice1prd to callerprd - 1, Caller to
    ''' notice2prd - 1, Notice2 to FieldOfficerPrd - 1, FieldOfficer to CollectorPrd - 1, Collector
    ''' to notice3prd - 1, and Notice3 from notice3prd up.
    ''' </summary>
    Public Function GenerateCollectionRecoveryData(ByVal mWorkingDate As Date) As Boolean
        Dim tmpSql As String
        Try
            If DBType <> DataBaseTypeEnum.SQLSERVER Then
                Return True
            End If
            ' Overdue is the due principle, interest, charges and penal less the amounts received,
            ' rounded to 2 places. Only accounts with a positive overdue and a nonzero clear
            ' balance enter. Example: due 1000, 80, 10 and 5 against received 600 and 80 gives
            ' 415. Subquery r gives each account's oldest unpaid instalment before mWorkingDate
            ' and its age in days. An account that already has a row with a status other than 9 on
            ' a list is not added to that list again.
            tmpSql = " insert into AssignmentListCaller (Acno,trndate,balance,overdueamt,Duedate,dueInst,AssignFor,Status) " & _
                    " select a.acno,'" & GetDateStringForSQL(mWorkingDate, False) & "',am.clearbalance,round((isnull(l.dueprinciple,0) + isnull(l.dueinterest,0) + isnull(l.Duecharges,0) + isnull(l.duepenal,0))-(isnull(l.Recprinciple,0)" & _
                    " + isnull(l.Recinterest,0) + isnull(l.Reccharges,0) + isnull(l.Recpenal,0)),2) ,r.duedate,isnull(l.dueinstalment,0)-isnull(l.paidinstalment,0),2,1" & _
                    " from accounts a,accountmaster am,AcTypeRecoveryPara p,loandetails l, " & _
                    " (select acno,min(instalmentdate) as DueDate,datediff(d,min(instalmentdate),'" & GetDateStringForSQL(mWorkingDate, False) & "') as Duedays from loanrepaymentsschedule where paymentdate is null and instalmentdate<'" & GetDateStringForSQL(mWorkingDate, False) & "' group by acno ) r " & _
                    " where a.acno=am.acno and a.acno=l.acno and a.actype = p.actype and a.acno =r.acno and am.clearbalance <> 0 and round((isnull(l.dueprinciple,0) + isnull(l.dueinterest,0) + isnull(l.Duecharges,0) + isnull(l.duepenal,0))-(isnull(l.Recprinciple,0)" & _
                    " + isnull(l.Recinterest,0) + isnull(l.Reccharges,0) + isnull(l.Recpenal,0)),2) > 0 " & _
                    " and  r.duedays between p.callerprd " & _
                    " and notice2prd - 1   and a.acno  not in(select acno from AssignmentListCaller where status <> 9 )  "
            ExecuteQuery(tmpSql, True, TransactionTimeOut)

            ' Example of a band: with FieldOfficerPrd 60 and CollectorPrd 90, loans whose oldest
            ' unpaid instalment is 60 to 89 days old enter this list.
            tmpSql = " insert into AssignmentListFieldOfficer (Acno,trndate,balance,overdueamt,Duedate,dueInst,AssignFor,Status) " & _
                   " select a.acno,'" & GetDateStringForSQL(mWorkingDate, False) & "',am.clearbalance,round((isnull(l.dueprinciple,0) + isnull(l.dueinterest,0) + isnull(l.Duecharges,0) + isnull(l.duepenal,0))-(isnull(l.Recprinciple,0)" & _
                   " + isnull(l.Recinterest,0) + isnull(l.Reccharges,0) + isnull(l.Recpenal,0)),2) ,r.duedate,isnull(l.dueinstalment,0)-isnull(l.paidinstalment,0),4,1" & _
                   " from accounts a,accountmaster am,AcTypeRecoveryPara p,loandetails l, " & _
                   " (select acno,min(instalmentdate) as DueDate,datediff(d,min(instalmentdate),'" & GetDateStringForSQL(mWorkingDate, False) & "') as Duedays from loanrepaymentsschedule where paymentdate is null and instalmentdate<'" & GetDateStringForSQL(mWorkingDate, False) & "' group by acno ) r " & _
                   " where a.acno=am.acno and a.acno=l.acno and a.actype = p.actype and a.acno =r.acno " & _
                   " and am.clearbalance <> 0 and round((isnull(l.dueprinciple,0) + isnull(l.dueinterest,0) + isnull(l.Duecharges,0) + isnull(l.duepenal,0))-(isnull(l.Recprinciple,0)" & _
                   " + isnull(l.Recinterest,0) + isnull(l.Reccharges,0) + isnull(l.Recpenal,0)),2) > 0 " & _
                   " and " & _
                   " r.duedays between FieldOfficerPrd  and CollectorPrd - 1 " & _
                   " and a.acno  not in(select acno from AssignmentListFieldOfficer where status <> 9 )  "
            ExecuteQuery(tmpSql, True, TransactionTimeOut)

            tmpSql = " insert into AssignmentListCollector (Acno,trndate,balance,overdueamt,Duedate,dueInst,AssignFor,Status) " & _
                   " select a.acno,'" & GetDateStringForSQL(mWorkingDate, False) & "',am.clearbalance,round((isnull(l.dueprinciple,0) + isnull(l.dueinterest,0) + isnull(l.Duecharges,0) + isnull(l.duepenal,0))-(isnull(l.Recprinciple,0)" & _
                   " + isnull(l.Recinterest,0) + isnull(l.Reccharges,0) + isnull(l.Recpenal,0)),2) ,r.duedate,isnull(l.dueinstalment,0)-isnull(l.paidinstalment,0),6,1" & _
                   " from accounts a,accountmaster am,AcTypeRecoveryPara p,loandetails l, " & _
                   " (select acno,min(instalmentdate) as DueDate,datediff(d,min(instalmentdate),'" & GetDateStringForSQL(mWorkingDate, False) & "') as Duedays from loanrepaymentsschedule where paymentdate is null and instalmentdate<'" & GetDateStringForSQL(mWorkingDate, False) & "' group by acno ) r " & _
                   " where a.acno=am.acno and a.acno=l.acno and a.actype = p.actype and a.acno =r.acno and am.clearbalance <> 0 and round((isnull(l.dueprinciple,0) + isnull(l.dueinterest,0) + isnull(l.Duecharges,0) + isnull(l.duepenal,0))-(isnull(l.Recprinciple,0)" & _
                   " + isnull(l.Recinterest,0) + isnull(l.Reccharges,0) + isnull(l.Recpenal,0)),2) > 0 " & _
                   " and  r.duedays between CollectorPrd and notice3prd - 1 " & _
                   " and a.acno  not in(select acno from AssignmentListCollector where status <> 9 )  "
            ExecuteQuery(tmpSql, True, TransactionTimeOut)

            tmpSql = " insert into AssignmentListNotice1 (Acno,trndate,balance,overdueamt,Duedate,dueInst,AssignFor,Status) " & _
                   " select a.acno,'" & GetDateStringForSQL(mWorkingDate, False) & "',am.clearbalance,round((isnull(l.dueprinciple,0) + isnull(l.dueinterest,0) + isnull(l.Duecharges,0) + isnull(l.duepenal,0))-(isnull(l.Recprinciple,0)" & _
                   " + isnull(l.Recinterest,0) + isnull(l.Reccharges,0) + isnull(l.Recpenal,0)),2) ,r.duedate,isnull(l.dueinstalment,0)-isnull(l.paidinstalment,0),2,1" & _
                   " from accounts a,accountmaster am,AcTypeRecoveryPara p,loandetails l, " & _
                   " (select acno,min(instalmentdate) as DueDate,datediff(d,min(instalmentdate),'" & GetDateStringForSQL(mWorkingDate, False) & "') as Duedays from loanrepaymentsschedule where paymentdate is null and instalmentdate<'" & GetDateStringForSQL(mWorkingDate, False) & "' group by acno ) r " & _
                   " where a.acno=am.acno and a.acno=l.acno and a.actype = p.actype and a.acno =r.acno and am.clearbalance <> 0 and round((isnull(l.dueprinciple,0) + isnull(l.dueinterest,0) + isnull(l.Duecharges,0) + isnull(l.duepenal,0))-(isnull(l.Recprinciple,0)" & _
                   " + isnull(l.Recinterest,0) + isnull(l.Reccharges,0) + isnull(l.Recpenal,0)),2) > 0 " & _
                   " and  r.duedays between p.notice1prd  and callerprd - 1 " & _
                   " and a.acno  not in(select acno from AssignmentListNotice1 where status <> 9 ) "
            ExecuteQuery(tmpSql, True, TransactionTimeOut)

            tmpSql = " insert into AssignmentListNotice2 (Acno,trndate,balance,overdueamt,Duedate,dueInst,AssignFor,Status) " & _
                   " select a.acno,'" & GetDateStringForSQL(mWorkingDate, False) & "',am.clearbalance,round((isnull(l.dueprinciple,0) + isnull(l.dueinterest,0) + isnull(l.Duecharges,0) + isnull(l.duepenal,0))-(isnull(l.Recprinciple,0)" & _
                   " + isnull(l.Recinterest,0) + isnull(l.Reccharges,0) + isnull(l.Recpenal,0)),2) ,r.duedate,isnull(l.dueinstalment,0)-isnull(l.paidinstalment,0),4,1" & _
                   " from accounts a,accountmaster am,AcTypeRecoveryPara p,loandetails l, " & _
                   " (select acno,min(instalmentdate) as DueDate,datediff(d,min(instalmentdate),'" & GetDateStringForSQL(mWorkingDate, False) & "') as Duedays from loanrepaymentsschedule where paymentdate is null and instalmentdate<'" & GetDateStringForSQL(mWorkingDate, False) & "' group by acno ) r " & _
                   " where a.acno=am.acno and a.acno=l.acno and a.actype = p.actype and a.acno =r.acno " & _
                   " and am.clearbalance <> 0 and round((isnull(l.dueprinciple,0) + isnull(l.dueinterest,0) + isnull(l.Duecharges,0) + isnull(l.duepenal,0))-(isnull(l.Recprinciple,0)" & _
                   " + isnull(l.Recinterest,0) + isnull(l.Reccharges,0) + isnull(l.Recpenal,0)),2) > 0 " & _
                   " and  r.duedays between Notice2Prd and FieldOfficerPrd - 1" & _
                   " and a.acno  not in(select acno from AssignmentListNotice2 where status <> 9 ) "
            ExecuteQuery(tmpSql, True, TransactionTimeOut)

            ' The last notice band has no upper end, so a loan stays eligible here for as long as
            ' it remains overdue and has no row with a status other than 9 on this list.
            tmpSql = " insert into AssignmentListNotice3 (Acno,trndate,balance,overdueamt,Duedate,dueInst,AssignFor,Status) " & _
                   " select a.acno,'" & GetDateStringForSQL(mWorkingDate, False) & "',am.clearbalance,round((isnull(l.dueprinciple,0) + isnull(l.dueinterest,0) + isnull(l.Duecharges,0) + isnull(l.duepenal,0))-(isnull(l.Recprinciple,0)" & _
                   " + isnull(l.Recinterest,0) + isnull(l.Reccharges,0) + isnull(l.Recpenal,0)),2) ,r.duedate,isnull(l.dueinstalment,0)-isnull(l.paidinstalment,0),6,1" & _
                   " from accounts a,accountmaster am,AcTypeRecoveryPara p,loandetails l, " & _
                   " (select acno,min(instalmentdate) as DueDate,datediff(d,min(instalmentdate),'" & GetDateStringForSQL(mWorkingDate, False) & "') as Duedays from loanrepaymentsschedule where paymentdate is null and instalmentdate<'" & GetDateStringForSQL(mWorkingDate, False) & "' group by acno ) r " & _
                   " where a.acno=am.acno and a.acno=l.acno and a.actype = p.actype and a.acno =r.acno and am.clearbalance <> 0 and round((isnull(l.dueprinciple,0) + isnull(l.dueinterest,0) + isnull(l.Duecharges,0) + isnull(l.duepenal,0))-(isnull(l.Recprinciple,0)" & _
                   " + isnull(l.Recinterest,0) + isnull(l.Reccharges,0) + isnull(l.Recpenal,0)),2) > 0 " & _
                   " and  r.duedays >= notice3prd " & _
                   " and a.acno  not in(select acno from AssignmentListNotice3 where status <> 9 )  "
            ExecuteQuery(tmpSql, True, TransactionTimeOut)
            ' Failures from here to the insurance list go to LANVOVEXError without being thrown,
            ' and the method still returns True. Failures in the list inserts above are thrown.
            Try
                ' Adds LoanCollectionWithdrawalStop rows for loans entered on Notice1 on
                ' mWorkingDate, unless the loan's status is 7, 8 or 9 or it already has a stop
                ' with no Unmarkdate. Each row saves the loan's status and the status of its
                ' DrServiceChgAcno account, so both can be restored when the stop is unmarked.
                tmpSql = " insert into LoanCollectionWithdrawalStop (LoanAcNo,DrServiceChgAcno,MarkDate,Notice1RerNo,LoanAcStatus,dracstatus)  " & _
                         " select am.acno,am.DrServiceChgAcno,i.trndate,i.auto ,a.Status,drac.Status  from accounts a,  AssignmentListNotice1 i,accountmaster am " & _
                         " left outer join accounts drac on am.DrServiceChgAcno=drac.acno " & _
                         " where am.Acno=i.AcNo and a.acno=am.acno and i.Trndate='" & GetDateStringForSQL(mWorkingDate, False) & "' and isnull(a.status,0) not in (7,8,9) " & _
                         " and am.Acno not in (select LoanAcNo from LoanCollectionWithdrawalStop where Unmarkdate is null)  "
                ExecuteQuery(tmpSql, True, TransactionTimeOut)

                ' Sets status 7 on loans marked on mWorkingDate and then on their DrServiceChgAcno
                ' accounts. The statuses saved above are what the unmark steps restore.
                tmpSql = " Update Accounts set  status=7" & _
                         " where Acno in (select loanacno from LoanCollectionWithdrawalStop where MarkDate='" & GetDateStringForSQL(mWorkingDate, False) & "') "
                ExecuteQuery(tmpSql, True, TransactionTimeOut)

                tmpSql = " Update Accounts set  status=7" & _
                         " where Acno in (select DrServiceChgAcno from LoanCollectionWithdrawalStop where DrServiceChgAcno is not null and MarkDate='" & GetDateStringForSQL(mWorkingDate, False) & "') "
                ExecuteQuery(tmpSql, True, TransactionTimeOut)

                tmpSql = " insert into LoanCollectionWithdrawalStop (LoanAcNo,DrServiceChgAcno,MarkDate,Notice1RerNo,LoanAcStatus,DrAcStatus)  " & _
                         " select am.acno,am.DrServiceChgAcno,i.trndate,i.auto ,a.Status,drac.Status  from accounts a,  AssignmentListNotice1 i,accountmaster am " & _
                         " left outer join accounts drac on am.DrServiceChgAcno=drac.acno " & _
                         " where am.Acno=i.AcNo and a.acno=am.acno and i.Trndate='" & GetDateStringForSQL(mWorkingDate, False) & "' and isnull(a.status,0) not in (7,8,9) " & _
                         " and am.Acno not in (select LoanAcNo from LoanCollectionWithdrawalStop where Unmarkdate is null)  "
                ExecuteQuery(tmpSql, True, TransactionTimeOut)

                ' Unmarks stops with no UnMarkDate whose loan has Overdue5 at 0 or null, dating
                ' them mWorkingDate. A stop added earlier in this call is unmarked at once if its
                ' loan's Overdue5 is already 0. The two updates after this one then return its
                ' accounts to the saved status.
                tmpSql = " Update LoanCollectionWithdrawalStop set UnMarkDate='" & GetDateStringForSQL(mWorkingDate, False) & "' where UnMarkDate is null and LoanAcNo in " & _
                         " (select acno from loandetails where isnull(Overdue5,0)=0) "
                ExecuteQuery(tmpSql, True, TransactionTimeOut)

                ' Restores saved statuses only for accounts still at 7 and unmarked on
                ' mWorkingDate, so an account whose status was changed to something else in the
                ' meantime keeps that status.
                tmpSql = " Update a set  a.status=l.LoanAcStatus from  LoanCollectionWithdrawalStop l, Accounts a" & _
                         " where a.Acno=l.LoanAcNo and a.status=7" & _
                         " and l.UnMarkDate='" & GetDateStringForSQL(mWorkingDate, False) & "'"
                ExecuteQuery(tmpSql, True, TransactionTimeOut)

                tmpSql = " Update a set  a.status=l.DrAcStatus from  LoanCollectionWithdrawalStop l, Accounts a" & _
                         " where a.Acno=l.DrServiceChgAcno and a.status=7" & _
                         " and l.UnMarkDate='" & GetDateStringForSQL(mWorkingDate, False) & "'"
                ExecuteQuery(tmpSql, True, TransactionTimeOut)

                ' Insurance cancellation list: the same overdue rule with an open-ended band
                ' starting at InsuranceCancelPrd, and the same skip for accounts that already have
                ' a row with a status other than 9 on it.
                tmpSql = " insert into InsuranceCancelList (Acno,trndate,balance,overdueamt,Duedate,dueInst,AssignFor,Status) " & _
                   " select a.acno,'" & GetDateStringForSQL(mWorkingDate, False) & "',am.clearbalance,round((isnull(l.dueprinciple,0) + isnull(l.dueinterest,0) + isnull(l.Duecharges,0) + isnull(l.duepenal,0))-(isnull(l.Recprinciple,0)" & _
                   " + isnull(l.Recinterest,0) + isnull(l.Reccharges,0) + isnull(l.Recpenal,0)),2) ,r.duedate,isnull(l.dueinstalment,0)-isnull(l.paidinstalment,0),6,1" & _
                   " from accounts a,accountmaster am,AcTypeRecoveryPara p,loandetails l, " & _
                   " (select acno,min(instalmentdate) as DueDate,datediff(d,min(instalmentdate),'" & GetDateStringForSQL(mWorkingDate, False) & "') as Duedays from loanrepaymentsschedule where paymentdate is null and instalmentdate<'" & GetDateStringForSQL(mWorkingDate, False) & "' group by acno ) r " & _
                   " where a.acno=am.acno and a.acno=l.acno and a.actype = p.actype and a.acno =r.acno and am.clearbalance <> 0 and round((isnull(l.dueprinciple,0) + isnull(l.dueinterest,0) + isnull(l.Duecharges,0) + isnull(l.duepenal,0))-(isnull(l.Recprinciple,0)" & _
                   " + isnull(l.Recinterest,0) + isnull(l.Reccharges,0) + isnull(l.Recpenal,0)),2) > 0 " & _
                   " and  r.duedays >= InsuranceCancelPrd " & _
                   " and a.acno  not in(select acno from InsuranceCancelList where status <> 9 )  "
                ExecuteQuery(tmpSql, True, TransactionTimeOut)
            Catch ex As Exception
                LANVOVEXError(ex, "GenerateCollectionRecoveryData", gModuleName, True)
            End Try
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateCollectionRecoveryData", gModuleName, True)
        Finally
        End Try
    End Function

End Class
