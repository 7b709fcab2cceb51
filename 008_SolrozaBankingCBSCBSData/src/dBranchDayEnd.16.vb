' Builds a manager's day-end call-over report for one transaction date. It returns a main
' DataTable of accounts with a negative live balance, fills eight more tables through ByRef
' parameters and puts a summed total in curRtnTotAdv. It first copies each currency's notrate into
' a scratch table, taking rates from currencyhistory when pTrnDate is earlier than the bank's
' working date, and converted columns express amounts in the reporting currency through the ratio
' of the two rates. For past dates, balance columns are looked up in the balances history through
' the SQL fragment in curData, rebuilt before each stage. Intermediate rows are staged in scratch
' tables named from svar, and the Finally block drops those tables under the names the variables
' hold at exit.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions

Partial Public Class dBranchDayEnd
    Inherits DataCommon

#Region "Manager's Day-End Call Over"
    ''' <summary>
    ''' Returns the table built by the last query and fills rsChild2, rsChild34 and rsChild5 to
    ''' rsChild10 plus curRtnTotAdv through ByRef. Every query runs whether or not the caller passes
    ''' a given ByRef argument. pCurrencyCode names the reporting currency for all converted
    ''' columns; it is ByVal, so the quote doubling done below stays local. A pTrnDate earlier than
    ''' bankparameters.workingdate switches balance columns to history lookups, and any other date
    ''' reads live balances.
    ''' </summary>
    Public Function GetManagerDayEndData(ByVal pTrnDate As DateTime, Optional ByRef rsChild2 As DataTable = Nothing, Optional ByRef rsChild34 As DataTable = Nothing, Optional ByRef rsChild5 As DataTable = Nothing, Optional ByRef rsChild6 As DataTable = Nothing, Optional ByRef rsChild7 As DataTable = Nothing, Optional ByRef rsChild8 As DataTable = Nothing, Optional ByRef rsChild9 As DataTable = Nothing, Optional ByRef rsChild10 As DataTable = Nothing, Optional ByRef curRtnTotAdv As Decimal = 0, Optional ByVal pCurrencyCode As String = "USD") As DataTable
        '*****************************************************************************************************************
        'Purpose    : Returns Head-Office manager's day-end call-over details.
        'Parameters : Transaction Date.
        '*****************************************************************************************************************
        Dim svar, svar34, svar7B, svar7C As String
        ' Holds the bankparameters row only long enough to read WorkingDate.
        Dim rsCurMgrData As DataTable
        ' The bank's working date; every stage compares pTrnDate against it to choose live or
        ' historical balances.
        Dim dtCurr As DateTime
        ' The reporting currency's rate, held as text so it can be spliced straight into the SQL
        ' strings as a divisor.
        Dim curEurToUSD As String
        ' Typed Object, so each later use casts it back with CType before formatting it into SQL.
        Dim dtPrev As Object = DateAdd("d", -1, pTrnDate)
        Dim sSql As String
        Dim tbl As DataTable
        ' SQL fragment for the balance column or columns of the next stage; it is reassigned
        ' before each stage because each stage reads a different live source and joins history on
        ' a different branch alias.
        Dim curData As String
        Dim prevDayData As String
        ' Holds the statements for the overdrawn-account total and for the main query.
        Dim SqlCurr As String
        ' Starts empty so the Finally block can tell whether a rate-copy table name was ever
        ' assigned.
        Dim sCurDayCurrTblName As String = ""
        ' All four staging names start empty, and the Finally block drops only the non-empty ones,
        ' so a failure before a stage is reached skips that drop.
        svar = ""
        svar34 = ""
        svar7B = ""
        svar7C = ""
        Try

            ' svar is the base name for every staged table; later stages append One, 34, 34B, 7A,
            ' 7B, 7C or Pty. On SQL Server the # prefix carries into each derived name, so all of
            ' them are session temporary tables. On Oracle the first eight hex digits of a new
            ' Guid keep concurrent calls apart, giving names such as tmpMGRData, then eight hex
            ' characters, then 34B.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                svar = "#tmpMGRData"
            Else
                svar = "tmpMGRData" & Guid.NewGuid().ToString("N").Substring(0, 8)
            End If

            ''** Check for Current WorkingDate
            rsCurMgrData = OpenDataTable("select workingdate from bankparameters", "", True)
            ' A result with no rows fails at Rows(0) and is rethrown through the Catch. A Nothing
            ' result leaves dtCurr at DateTime.MinValue, so no pTrnDate counts as past and every
            ' stage reads live balances.
            If Not IsNothing(rsCurMgrData) Then dtCurr = rsCurMgrData.Rows(0)("WorkingDate")
            rsCurMgrData = Nothing


            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                ' Per-call copy of code and notrate, so a past date's rates can be patched without
                ' touching the currency table. The hhmmss suffix uses the 12-hour clock. On SQL
                ' Server the # prefix limits the table to this session. On Oracle it is an
                ' ordinary table, visible to other sessions until the Finally block drops it, so
                ' its name carries a suffix unique to this call.
                sCurDayCurrTblName = "#tmpMGRCurrTbl" & Now.ToString("hhmmss")
            Else
                sCurDayCurrTblName = "tmpMGRCurrTbl" & Guid.NewGuid().ToString("N").Substring(0, 8)
            End If
            ' Removes any table already holding the name, because both create table ... as select
            ' and select ... into fail when the target exists.
            DropTableExist(sCurDayCurrTblName, False)

            ' Copies code and notrate for every currency row; all later conversions read rates
            ' from this copy rather than from currency itself.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = "create table " & sCurDayCurrTblName & " AS select code,notrate from currency"
            Else
                sSql = "select code,notrate into " & sCurDayCurrTblName & " from currency"
            End If
            ExecuteQuery(sSql, False, 180)

            ' Only past dates replace rates. A currency with no currencyhistory row whose
            ' applcableratedate equals pTrnDate keeps its current notrate in the copy.
            If pTrnDate < dtCurr Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The outer where limits the update to codes that have a history row on that
                    ' date; without it the correlated subquery would set notrate to null for every
                    ' other code.
                    sSql = "update " & sCurDayCurrTblName & " a set a.notrate=(select c.notrate from currencyhistory c where c.code=a.code and c.applcableratedate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "') where a.code in(select code from currencyhistory where applcableratedate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "')"
                Else
                    ' The update-from join touches only copy rows that match a history row on
                    ' pTrnDate, so unmatched codes keep their current rate.
                    sSql = "update " & sCurDayCurrTblName & " set notrate=c.notrate from currencyhistory c," & sCurDayCurrTblName & " a where c.code=a.code and c.applcableratedate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "'"
                End If
                If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                    ExecuteQuery(sSql, False, 180)
                Else
                    ExecuteQuery(sSql, True, 180)
                End If

            End If

            sSql = ""

            ' Doubling single quotes lets the code sit inside the quoted SQL literals below, where
            ' it is compared either as given or upper-cased.
            pCurrencyCode = pCurrencyCode.Replace("'", "''")

            ''' get the today's exchange rate for the currency
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                ' Reads the reporting currency's rate from the patched copy, so for a past date it
                ' is that date's historical rate whenever history has one.
                tbl = Me.OpenDataTable("select notrate from " & sCurDayCurrTblName & " where UPPER(code)='" & pCurrencyCode.ToUpper & "'", "", False)
            Else
                tbl = Me.OpenDataTable("select notrate from " & sCurDayCurrTblName & " where UPPER(code)='" & pCurrencyCode.ToUpper & "'", "", True)
            End If
            If Not IsNothing(tbl) Then
                If tbl.Rows.Count > 0 Then
                    ' A null rate becomes 1. The value goes through Double and is formatted with
                    ' usCulture so it lands in SQL with a dot decimal separator; for example, 1.1
                    ' stays 1.1 whatever the thread culture is.
                    curEurToUSD = CDbl(IIf(IsDBNull(tbl.Rows(0)(0)), 1, tbl.Rows(0)(0))).ToString(usCulture)
                Else
                    ' With no matching currency row, or no table at all, the rate falls back to
                    ' the text 1. Conversions then reduce to amount divided by (1 / own rate),
                    ' which is amount times the account currency's rate.
                    curEurToUSD = 1
                End If
            Else
                curEurToUSD = 1
            End If

            tbl = Nothing

            ' Live form of the two balance columns for the deposit stage: the previous balance is
            ' the account's openingbalance, and the current one is accountMaster clearbalance,
            ' defaulting to 0 when null.
            curData = "ac.openingbalance prevbal," & Me.GetIsNullForSQL() & "(a.clearbalance,0) clearbalance"
            ' For a past date both columns come from balances. prevbal takes the closing balance
            ' of the latest row before pTrnDate, else the opening balance of the earliest row
            ' after it, else ac.openingbalance. clearbalance takes the closing balance of the row
            ' on pTrnDate, with the same two fallbacks. Example: rows on the 3rd (closing 500) and
            ' the 6th (opening 520), with pTrnDate the 5th, give prevbal 500 and clearbalance 520.
            If pTrnDate < dtCurr Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Oracle has no top, so each ordered subquery is wrapped and cut to its first
                    ' row with rownum < 2, and the aliases follow the expressions instead of using
                    ' the name= form of the SQL Server text.
                    curData = "nvl((select * from(select b1.closingbalance from balances b1 where b1.trndate<'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=a.acno order by b1.trndate desc) where rownum < 2), nvl((select * from (select b1.openingbalance from balances b1 where b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=a.acno order by b1.trndate) where rownum < 2),nvl(ac.openingbalance,0))) prevbal"
                    curData = curData & ",nvl((select b1.closingbalance from balances b1 where b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=a.acno), nvl((select * from (select b1.openingbalance from balances b1 where b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=a.acno order by b1.trndate)where rownum < 2),nvl(ac.openingbalance,0))) clearbalance"
                Else
                    ' The Replace calls in the SQL Server union below match the text =a.acno in
                    ' this past-date form and a.clearbalance in the live form.
                    curData = "prevbal=isnull((select top 1 b1.closingbalance from balances b1 where b1.trndate<'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=a.acno order by b1.trndate desc), isnull((select top 1 b1.openingbalance from balances b1 where b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=a.acno order by b1.trndate),isnull(ac.openingbalance,0)))"
                    curData = curData & ",clearbalance=isnull((select b1.closingbalance from balances b1 where b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=a.acno), isnull((select top 1 b1.openingbalance from balances b1 where b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=a.acno order by b1.trndate),isnull(ac.openingbalance,0)))"
                End If
            End If

            ' First staging table: accounts of basetype 2, 3 or 4 with a positive accountMaster
            ' clearbalance, one row per account with branch, currency and the two balance columns.
            ' Types flagged ExcludeFromMgrDayEndRpt, and any type used as another type's
            ' npaactype, are left out. Status 9 rows stay only when closed before pTrnDate.
            svar34 = svar & "One"

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                DropTableExist(svar34, True)
                ' The positive-balance filter reads accountMaster's current clearbalance even when
                ' curData pulls historical figures, so a past-date run covers accounts that are
                ' positive now. Oracle matches account and type currency codes case-insensitively;
                ' the SQL Server text compares them as stored.
                sSql = "create table " & svar34 & " as select ac.branchCode, B.Name as BranchName, ac.currencyCode," & curData & " from accounts ac,accountMaster a,accounttype at, BranchMaster B Where ac.acno=a.acno and ac.actype=at.code and UPPER(ac.currencycode)=UPPER(at.currencycode) and ac.branchcode = b.code and a.clearbalance > 0 And (ac.Status <> 9 or (ac.status = 9 and ac.closingdate < '" & GetDateStringForSQL(pTrnDate, False) & "'))  and ac.basetype in (2,3,4) and nvl(at.ExcludeFromMgrDayEndRpt,0)=0 and ac.actype not in (select npaactype from accounttype where npaactype <> 0 and npaactype is not null)"
                ExecuteQuery(sSql, True, 180)
            Else
                DropTableExist(svar34, False)
                ' SQL Server also unions in branch GL rows for account type code 1 that are mapped
                ' under ManagerReportMapping code 1 and have a non-zero closing balance. The
                ' Replace calls swap a.clearbalance for g.closingbalance and a.acno for ac.acno
                ' because this half has no accountMaster alias a.
                sSql = "select ab.* into " & svar34 & " From  ( " & "select ac.branchCode, B.Name as BranchName, ac.currencyCode," & curData & " from accounts ac,accountMaster a,accounttype at, BranchMaster B Where ac.acno=a.acno and ac.actype=at.code and ac.currencycode=at.currencycode and ac.branchcode = b.code and a.clearbalance > 0 And (ac.Status <> 9 or (ac.status = 9 and ac.closingdate < '" & GetDateStringForSQL(pTrnDate, False) & "'))  and ac.basetype in (2,3,4) and isnull(at.ExcludeFromMgrDayEndRpt,0)=0 and ac.actype not in (select npaactype from accounttype where npaactype <> 0 and npaactype is not null)" & _
                " Union " & _
                " select g.branchCode, B.Name as BranchName, ac.currencyCode," & curData.Replace("a.clearbalance", "g.closingbalance").Replace("=a.acno", "=ac.acno") & " from accounts ac,branchglpl g,accounttype at, BranchMaster B, ManagerReportMapping MRM  Where ac.acno=g.acno and ac.actype=at.code and ac.currencycode=at.currencycode and ac.branchcode = b.code and g.closingbalance <> 0 And (ac.Status <> 9 or (ac.status = 9 and ac.closingdate < '" & GetDateStringForSQL(pTrnDate, False) & "'))  and at.basetype = 1 and at.code = 1 and MRM.AcNo = ac.acno and MRM.code = 1  " & _
                ") ab"
                ExecuteQuery(sSql, False, 180)
            End If

            ' First half of rsChild2: per branch and currency, the totals of the staged clear and
            ' previous balances, each also converted. A group in pCurrencyCode keeps its total;
            ' any other group is divided by curEurToUSD over its own rate from the copy. Example:
            ' reporting rate 1.1, group rate 0.9 and a total of 100 give 100 / (1.1 / 0.9) =
            ' 81.8182 after Oracle's rounding to 4 places.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = " select ac.branchCode, B.Name as BranchName, ac.currencyCode, sum(ac.clearbalance) as totDeposit,  case ac.currencyCode when '" & pCurrencyCode & _
                "' then Sum(ac.ClearBalance)         else  round(Sum(ac.ClearBalance)/(" & curEurToUSD & "/(select nvl(notrate,1) from " & sCurDayCurrTblName & " where UPPER(code)=UPPER(ac.currencycode))),4) end totDepositDoll "

                sSql = sSql & ",sum(ac.prevbal) as totPrevDep, "
                sSql = sSql & " case UPPER(ac.currencyCode) when '" & pCurrencyCode.ToUpper & _
                "' then Sum(ac.prevbal)         else  round(Sum(ac.prevbal)/(" & curEurToUSD & "/(select nvl(notrate,1) from " & sCurDayCurrTblName & " where UPPER(code)=UPPER(ac.currencycode))),4) end totPrevDepositDoll "

            Else
                ' The SQL Server text does the same division without rounding. If a group's
                ' currency has no row in the rate copy, the scalar subquery yields null and so
                ' does the converted total.
                sSql = " select ac.branchCode, B.Name as BranchName, ac.currencyCode, sum(ac.clearbalance) as totDeposit,  totDepositDoll = case ac.currencyCode when '" & pCurrencyCode & _
                "' then Sum(ac.ClearBalance)         else  Sum(ac.ClearBalance)/(" & curEurToUSD & "/(select isnull(notrate,1) from " & sCurDayCurrTblName & " where code=ac.currencycode)) end "

                sSql = sSql & ",sum(ac.prevbal) as totPrevDep, "
                sSql = sSql & " totPrevDepositDoll = case ac.currencyCode when '" & pCurrencyCode & _
                "' then Sum(ac.prevbal)         else  Sum(ac.prevbal)/(" & curEurToUSD & "/(select isnull(notrate,1) from " & sCurDayCurrTblName & " where code=ac.currencycode)) end "

            End If

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Staged rows are kept only where the staged clearbalance is positive, which for a
                ' past date is the historical figure. The union adds per branch and currency the
                ' deposit totals from depositmaster (depositamount less PartWithdrawal, nulls as
                ' 0), with the summed ac.openingbalance as the previous figure. Union discards
                ' rows repeated exactly across the two halves.
                sSql = sSql & " from " & svar34 & " ac,BranchMaster B Where ac.branchcode = b.code and ac.CLearBalance > 0  group by ac.branchCode, B.Name, ac.currencyCode  Union  select ac.branchcode, B.Name as BranchName, ac.currencyCode,  sum(nvl(d.depositamount,0) - nvl(d.PartWithdrawal,0) ) totDeposit ,  case UPPER(ac.currencycode) when  '" & pCurrencyCode.ToUpper & _
                "' then Sum(nvl(d.depositamount,0) - nvl(d.PartWithdrawal,0) )         Else round(Sum(nvl(d.depositamount,0) - nvl(d.PartWithdrawal,0))/(" & curEurToUSD & "/(select nvl(notrate,1) from " & sCurDayCurrTblName & " where UPPER(code)=UPPER(ac.currencycode))),4) End totDepositDoll "

                sSql = sSql & ",sum(ac.openingbalance) as totPrevDep,"
                sSql = sSql & " case UPPER(ac.currencycode) when  '" & pCurrencyCode.ToUpper & _
                "'  then Sum(ac.openingbalance)         Else round(Sum(ac.openingbalance)/(" & curEurToUSD & "/(select nvl(notrate,1) from " & sCurDayCurrTblName & " where UPPER(code)=UPPER(ac.currencycode))),4) End totPrevDepositDoll "

                ' Deposits with status 9 count only when closed before pTrnDate; the result is
                ' ordered by branch code, branch name, then currency.
                sSql = sSql & " from depositmaster d, accounts ac, BranchMaster B  Where d.Acno = ac.Acno And (d.Status <> 9 or (d.status = 9 and d.closingdate < '" & GetDateStringForSQL(pTrnDate, False) & "')) and ac.branchcode = b.code  group by ac.branchCode, B.Name, ac.currencyCode  order by branchCode, BranchName, currencyCode "

                rsChild2 = OpenDataTable(sSql, "", True)
            Else
                sSql = sSql & " from " & svar34 & " ac,BranchMaster B Where ac.branchcode = b.code and ac.CLearBalance > 0  group by ac.branchCode, B.Name, ac.currencyCode  Union  select ac.branchcode, B.Name as BranchName, ac.currencyCode,  totDeposit = sum(isnull(d.depositamount,0) - isnull(d.PartWithdrawal,0) ) ,  totDepositDoll = case ac.currencycode when  '" & pCurrencyCode & _
                "'  then Sum(isnull(d.depositamount,0) - isnull(d.PartWithdrawal,0) )         Else Sum(isnull(d.depositamount,0) - isnull(d.PartWithdrawal,0))/(" & curEurToUSD & "/(select isnull(notrate,1) from " & sCurDayCurrTblName & " where code=ac.currencycode)) End "

                sSql = sSql & ",sum(ac.openingbalance) as totPrevDep,"
                sSql = sSql & " totPrevDepositDoll = case ac.currencycode when  '" & pCurrencyCode & _
                "'  then Sum(ac.openingbalance)         Else Sum(ac.openingbalance)/(" & curEurToUSD & "/(select isnull(notrate,1) from " & sCurDayCurrTblName & " where code=ac.currencycode)) End "

                sSql = sSql & " from depositmaster d, accounts ac, BranchMaster B  Where d.Acno = ac.Acno And (d.Status <> 9 or (d.status = 9 and d.closingdate < '" & GetDateStringForSQL(pTrnDate, False) & "')) and ac.branchcode = b.code  group by ac.branchCode, B.Name, ac.currencyCode  order by ac.branchCode, B.Name, ac.currencyCode "

                rsChild2 = OpenDataTable(sSql, "", False)
            End If

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = " select ac.currencycode,glpl.acno, ac.name as alphacode, glpl.clearbalance,'ACType' flag,  case UPPER(ac.currencycode) when  '" & pCurrencyCode.ToUpper & _
                "'  then glpl.clearbalance  Else round((glpl.clearbalance / (" & curEurToUSD & "/(select nvl(notrate,1) from " & sCurDayCurrTblName & " where UPPER(code)=UPPER(ac.currencycode)))),4) End clearBalanceDollar from  accounttype at, glpl, accounts ac where ac.acno=glpl.acno  and at.basetype = 1 and at.code = 1  and at.glaccountnumber = glpl.acno " & _
                " Union  select ac.currencycode,glpl.acno, ac.name as alphaCode, glpl.clearbalance,'OtherBranch' flag,  case UPPER(ac.currencycode) when  '" & pCurrencyCode.ToUpper & _
                "'  then glpl.clearbalance  Else  round((glpl.clearbalance / (" & curEurToUSD & "/(select nvl(notrate,1) from " & sCurDayCurrTblName & " where UPPER(code)=UPPER(ac.currencycode)))),4) End clearBalanceDollar from  accounts ac, glpl , ManagerReportMapping MRM where  ac.acno = glpl.acno and MRM.AcNo = ac.acno and MRM.code in (3,4)  order by acno, currencycode "
            Else
                sSql = " select ac.currencycode,glpl.acno, ac.name as alphacode, glpl.clearbalance, flag = 'ACType',   clearBalanceDollar = case ac.currencycode when  '" & pCurrencyCode & _
                "'  then glpl.clearbalance         Else  (glpl.clearbalance / (" & curEurToUSD & "/(select isnull(notrate,1) from " & sCurDayCurrTblName & " where code=ac.currencycode))) End from  accounttype at, glpl, accounts ac where ac.acno =glpl.acno  and at.basetype = 1 and at.code = 1  and at.glaccountnumber = glpl.acno " & _
                " Union  select ac.currencycode,glpl.acno, ac.name as alphaCode, glpl.clearbalance, flag = 'OtherBranch',  clearBalanceDollar = case ac.currencycode when  '" & pCurrencyCode & _
                "'  then glpl.clearbalance         Else  round((glpl.clearbalance / (" & curEurToUSD & "/(select isnull(notrate,1) from " & sCurDayCurrTblName & " where code=ac.currencycode))),4) End from  accounts ac, glpl , ManagerReportMapping MRM where  ac.acno = glpl.acno  and MRM.AcNo = ac.acno and MRM.code in (3,4)  order by glpl.acno, ac.currencycode "
            End If

            ' Balance source for the branch GL stage: the live closingbalance from BranchGLPL, or
            ' for a past date the balances row for the same branch (bm.code) and account, falling
            ' back to the next opening balance and then to ac.openingbalance.
            curData = " " & Me.GetIsNullForSQL() & "(b.closingbalance,0)"
            If pTrnDate < dtCurr Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    curData = "nvl((select b1.closingbalance from balances b1 where b1.branchcode=bm.code and b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), nvl((select * from (select b1.openingbalance from balances b1 where b1.branchcode=bm.code and b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate)where rownum < 2),nvl(ac.openingbalance,0)))"
                Else
                    curData = "isnull((select b1.closingbalance from balances b1 where b1.branchcode=bm.code and b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), isnull((select top 1 b1.openingbalance from balances b1 where b1.branchcode=bm.code and b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate),isnull(ac.openingbalance,0)))"
                End If
            End If

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' svar34 now names a second table, so the first one is dropped before the name
                ' moves on. The Finally block drops only the name it holds at exit.
                DropTableExist(svar34, True)
                svar34 = svar & "34"
                DropTableExist(svar34, True)

                ' Stages per branch the GL account set on account type code 1 (basetype 1) through
                ' glaccountnumber, tagged ACType with BankInd 0, so its columns line up with the
                ' mapped-account table unioned below.
                sSql = "Create Table " & svar34 & " AS select ac.currencycode,b.acno, ac.name as alphacode," & curData & "  as clearbalance, 'ACType' flag, " & _
                " B.BranchCode as BrCode,BM.Name as BrName,0 as BankInd " & _
                "from  accounttype at, accounts ac , BranchGLPL b,BranchMaster BM " & _
                "where ac.acno = b.acno  " & _
                " and UPPER(at.currencycode)=UPPER(ac.currencycode) and at.code=ac.actype and b.branchcode=BM.Code and at.basetype = 1 and at.code = 1  and at.glaccountnumber = b.acno "
                ExecuteQuery(sSql, True, 180)
            Else
                svar34 = svar & "34"
                DropTableExist(svar34, False)
                ' Same staging in SQL Server's select-into form, with exact currency-code
                ' matching.
                sSql = " select ac.currencycode,b.acno, ac.name as alphacode," & curData & "  as clearbalance, flag = 'ACType', " & _
                " B.BranchCode as BrCode,BM.Name as BrName,0 as BankInd into " & svar34 & " from  accounttype at, accounts ac , BranchGLPL b,BranchMaster BM " & _
                "where ac.acno = b.acno  " & _
                " and at.currencycode=ac.currencycode and at.code=ac.actype and b.branchcode=BM.Code and at.basetype = 1 and at.code = 1  and at.glaccountnumber = b.acno "
                ExecuteQuery(sSql, False, 180)
            End If

            ' The mapped-account stage reads glpl.clearbalance live, or for a past date the
            ' balances rows for the account's own branch (br.code).
            curData = " " & Me.GetIsNullForSQL() & "(b.clearbalance,0)"
            If pTrnDate < dtCurr Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    curData = "nvl((select b1.closingbalance from balances b1 where b1.branchcode=br.code and b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), nvl((select * from (select b1.openingbalance from balances b1 where b1.branchcode=br.code and b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate) where rownum < 2),nvl(ac.openingbalance,0)))"
                Else
                    curData = "isnull((select b1.closingbalance from balances b1 where b1.branchcode=br.code and b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), isnull((select top 1 b1.openingbalance from balances b1 where b1.branchcode=br.code and b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate),isnull(ac.openingbalance,0)))"
                End If
            End If

            ' svar7B first names this mapped-account table and is later reassigned for the 7B
            ' stage; on Oracle that later step drops this table before the name changes.
            svar7B = svar & "34B"
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                DropTableExist(svar7B, True)

                ' Accounts mapped in ManagerReportMapping under code 3 or 4, joined to glpl at
                ' their own branch, tagged OtherBranch and carrying the mapping's BankInd.
                sSql = "Create Table " & svar7B & " AS select ac.currencycode,b.acno, ac.name as alphaCode," & curData & " as clearbalance,'OtherBranch' flag, " & _
                " Br.Code as BrCode,Br.Name as BrName,MRM.BankInd " & _
                "from  accounts ac, glpl b,BranchMaster Br, ManagerReportMapping MRM " & _
                "where  ac.branchcode=Br.Code and b.BranchCode=Br.Code and ac.acno = b.acno  and MRM.AcNo = ac.acno and MRM.code in (3,4) "
                ExecuteQuery(sSql, True, 180)
            Else
                DropTableExist(svar7B, False)
                sSql = "select ac.currencycode,b.acno, ac.name as alphaCode," & curData & " as clearbalance, flag = 'OtherBranch', " & _
                " Br.Code as BrCode,Br.Name as BrName,MRM.BankInd into " & svar7B & " from  accounts ac, glpl b,BranchMaster Br, ManagerReportMapping MRM " & _
                "where  ac.branchcode=Br.Code and b.BranchCode=Br.Code and ac.acno = b.acno  and MRM.AcNo = ac.acno and MRM.code in (3,4) "
                ExecuteQuery(sSql, False, 180)
            End If

            ' rsChild34 unions both staged tables, keeps only non-zero balances and adds a balance
            ' converted the same way as in rsChild2, rounded to 4 places on Oracle. The result is
            ' ordered by account number, then currency.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = " select ac.currencycode,ac.acno, ac.alphacode,ac.clearbalance, ac.flag, case UPPER(ac.currencycode) when  '" & pCurrencyCode.ToUpper & _
                "'  then  ac.CLearBalance  Else round((ac.clearbalance / (" & curEurToUSD & "/(select nvl(notrate,1) from " & sCurDayCurrTblName & " where UPPER(code)=UPPER(ac.currencycode)))),4) End clearBalanceDollar,ac.BrCode,ac.BrName,ac.BankInd from " & svar34 & " ac where ac.clearbalance<>0"
                sSql = sSql & " UNION "
                sSql = sSql & " select ac.currencycode,ac.acno, ac.alphacode,ac.clearbalance, ac.flag,   case UPPER(ac.currencycode) when  '" & pCurrencyCode.ToUpper & _
                "' then ac.CLearBalance  Else  round((ac.clearbalance / (" & curEurToUSD & "/(select nvl(notrate,1) from " & sCurDayCurrTblName & " where UPPER(code)=UPPER(ac.currencycode)))),4) End clearBalanceDollar,ac.BrCode,ac.BrName,ac.BankInd from " & svar7B & " ac where ac.clearbalance<>0"
                sSql = sSql & " order by acno, currencycode "

                rsChild34 = OpenDataTable(sSql, "", True)
            Else
                sSql = " select ac.currencycode,ac.acno, ac.alphacode,ac.clearbalance, ac.flag,   clearBalanceDollar = case ac.currencycode when  '" & pCurrencyCode & _
                "'  then  ac.CLearBalance  Else  (ac.clearbalance / (" & curEurToUSD & "/(select isnull(notrate,1) from " & sCurDayCurrTblName & " where code=ac.currencycode))) End,ac.BrCode,ac.BrName,ac.BankInd from " & svar34 & " ac where ac.clearbalance<>0"
                sSql = sSql & " UNION "
                sSql = sSql & " select ac.currencycode,ac.acno, ac.alphacode,ac.clearbalance, ac.flag,   clearBalanceDollar = case ac.currencycode when  '" & pCurrencyCode & _
                "'  then ac.CLearBalance  Else  (ac.clearbalance / (" & curEurToUSD & "/(select isnull(notrate,1) from " & sCurDayCurrTblName & " where code=ac.currencycode))) End,ac.BrCode,ac.BrName,ac.BankInd from " & svar7B & " ac where ac.clearbalance<>0"
                sSql = sSql & " order by ac.acno, ac.currencycode "

                rsChild34 = OpenDataTable(sSql, "", False)
            End If


            ' rsChild5 gives per customer group and currency the sum of accountMaster clear
            ' balances on basetype 2 to 5 accounts, followed by deposit-amount sums on basetype 6
            ' accounts tagged Deposit. Both halves read current values whatever pTrnDate is and
            ' require Authorised=0 on the account. Union All keeps both halves even when their
            ' rows coincide.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = " select C.GroupNo, CM.Description ,A.CurrencyCode, " & _
                " sum(AM.ClearBalance) as Balance,'' flag " & _
                " from Customer C, CustomerGroupMaster CM, Accounts A, AccountMaster AM " & _
                " Where c.GroupNo = CM.Code And c.Code = a.CustomerNumber " & _
                " and AM.AcNo = A.AcNo And (a.Status <> 9 or (a.status = 9 and a.closingdate < '" & GetDateStringForSQL(pTrnDate, False) & "')) And A.Authorised=0 And C.Status<>9 And C.Authorised=0 " & _
                " and A.BaseType in (2,3,4,5) " & _
                " group by c.groupno, CM.Description , A.CurrencyCode " & _
                " Union All " & _
                " select C.GroupNo, CM.Description ,A.CurrencyCode, sum(DM.DepositAmount) as Balance, 'Deposit' flag " & _
                " from Customer C, CustomerGroupMaster CM, Accounts A, Depositmaster DM " & _
                " Where c.GroupNo = CM.Code And c.Code = a.CustomerNumber " & _
                " and DM.AcNo = A.AcNo And (a.Status <> 9 or (a.status = 9 and a.closingdate < '" & GetDateStringForSQL(pTrnDate, False) & "')) And A.Authorised=0 And DM.Status<>9 " & _
                " and A.BaseType in (6) " & _
                " group by c.groupno, CM.Description , A.CurrencyCode " & _
                " order by groupno,currencycode "

                rsChild5 = OpenDataTable(sSql, "", True)
            Else
                sSql = " select C.GroupNo, CM.Description ,A.CurrencyCode, " & _
                " sum(AM.ClearBalance) as Balance, flag = ''  " & _
                " from Customer C, CustomerGroupMaster CM, Accounts A, AccountMaster AM " & _
                " Where c.GroupNo = CM.Code And c.Code = a.CustomerNumber " & _
                " and AM.AcNo = A.AcNo And (a.Status <> 9 or (a.status = 9 and a.closingdate < '" & GetDateStringForSQL(pTrnDate, False) & "')) And A.Authorised=0 And C.Status<>9 And C.Authorised=0 " & _
                " and A.BaseType in (2,3,4,5) " & _
                " group by c.groupno, CM.Description , A.CurrencyCode " & _
                " Union All " & _
                " select C.GroupNo, CM.Description ,A.CurrencyCode, " & _
                " sum(DM.DepositAmount) as Balance, flag = 'Deposit'  " & _
                " from Customer C, CustomerGroupMaster CM, Accounts A, Depositmaster DM " & _
                " Where c.GroupNo = CM.Code And c.Code = a.CustomerNumber " & _
                " and DM.AcNo = A.AcNo And (a.Status <> 9 or (a.status = 9 and a.closingdate < '" & GetDateStringForSQL(pTrnDate, False) & "')) And A.Authorised=0 And DM.Status<>9 " & _
                " and A.BaseType in (6) " & _
                " group by c.groupno, CM.Description , A.CurrencyCode " & _
                " order by c.groupno, a.currencycode "

                rsChild5 = OpenDataTable(sSql, "", False)
            End If

            ' rsChild6 gives per customer group and currency the total CurrencyAmount of
            ' pTrnDate's DailyTransactions rows with crdr 1, 2 or 3, Status 0 and Authorised 1, on
            ' accounts with Authorised 0. Groups without such transactions do not appear, and no
            ' conversion is applied.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = " select C.GroupNo, CM.Description ,A.CurrencyCode, " & _
                " sum(d.CurrencyAmount) as Balance " & _
                " from Customer C, CustomerGroupMaster CM, Accounts A, AccountMaster AM, DailyTransactions D " & _
                " Where c.GroupNo = CM.Code and d.crdr in (1,2,3 ) And c.Code = a.CustomerNumber " & _
                " and AM.AcNo = A.AcNo And d.Status=0 and d.Authorised = 1 and  (a.Status <> 9 or (a.status = 9 and a.closingdate < '" & GetDateStringForSQL(pTrnDate, False) & "')) And A.Authorised=0 " & _
                " and D.AcNo = A.AcNo and D.TrnDate = '" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                " group by c.groupno, CM.Description , A.CurrencyCode "

                rsChild6 = OpenDataTable(sSql, "", True)
            Else
                sSql = " select C.GroupNo, CM.Description ,A.CurrencyCode, " & _
                " sum(d.CurrencyAmount) as Balance " & _
                " from Customer C, CustomerGroupMaster CM, Accounts A, AccountMaster AM, DailyTransactions D " & _
                " Where c.GroupNo = CM.Code and d.crdr in (1,2,3 ) And c.Code = a.CustomerNumber " & _
                " and AM.AcNo = A.AcNo And d.Status=0 and d.Authorised = 1 and  (a.Status <> 9 or (a.status = 9 and a.closingdate < '" & GetDateStringForSQL(pTrnDate, False) & "')) And A.Authorised=0 " & _
                " and D.AcNo = A.AcNo and D.TrnDate = '" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                " group by c.groupno, CM.Description , A.CurrencyCode "

                rsChild6 = OpenDataTable(sSql, "", False)
            End If

            ' The 7A and 7B stages read the live closingbalance from Branchglpl, or the per-branch
            ' history for a past date.
            curData = " " & Me.GetIsNullForSQL() & "(b.closingbalance,0)"
            If pTrnDate < dtCurr Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    curData = "nvl((select b1.closingbalance from balances b1 where b1.branchcode=br.code and b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), nvl((select * from (select b1.openingbalance from balances b1 where b1.branchcode=br.code and b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate) where rownum < 2),nvl(ac.openingbalance,0)))"
                Else
                    curData = "isnull((select b1.closingbalance from balances b1 where b1.branchcode=br.code and b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), isnull((select top 1 b1.openingbalance from balances b1 where b1.branchcode=br.code and b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate),isnull(ac.openingbalance,0)))"
                End If
            End If

            ' svar34 moves on to the 7A stage: per branch, the GL account set on account type code
            ' 2, tagged Part 7A. Oracle drops the previous 34 table before the name changes.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                DropTableExist(svar34, True)
                svar34 = svar & "7A"
                DropTableExist(svar34, True)
                sSql = "Create Table " & svar34 & " AS " & _
                "select Br.Code as BranchCode,ac.currencycode,br.name as BranchName,ac.name as AcName, ac.acno, at.AccountName as alphacode, " & _
                curData & _
                " as closingbalance   , '7A' Part " & _
                "from accounttype at, Branchglpl b, accounts ac, branchmaster br " & _
                "where ac.acno =b.acno  " & _
                "and br.code = b.branchcode  and at.basetype = 1 and at.code = 2  and at.glaccountnumber = b.acno "
                ExecuteQuery(sSql, True, 180)
            Else
                svar34 = svar & "7A"
                DropTableExist(svar34, False)
                sSql = " select Br.Code as BranchCode,ac.currencycode,br.name as BranchName,ac.name as AcName, ac.acno, at.AccountName as alphacode, " & _
                curData & _
                " as closingbalance   , Part= '7A' into " & svar34 & " from accounttype at, Branchglpl b, accounts ac, branchmaster br " & _
                "where ac.acno =b.acno  " & _
                "and br.code = b.branchcode  and at.basetype = 1 and at.code = 2  and at.glaccountnumber = b.acno "
                ExecuteQuery(sSql, False, 180)
            End If

            ' 7B stage: accounts mapped under code '7' for a specific branch (any mapping
            ' branchcode other than 9999) whose account type currency is USD, balanced from that
            ' branch's Branchglpl row.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                DropTableExist(svar7B, True)
                svar7B = svar & "7B"
                DropTableExist(svar7B, True)
                sSql = "Create Table " & svar7B & " AS " & _
                "select br.code as BranchCode, ac.currencycode, br.name as BranchName, ac.Name, ac.acno, at.AccountName as alphacode," & _
                curData & _
                " as closingbalance, '7B' part " & _
                "from accounts ac,managerreportmapping mr,accounttype at,branchglpl b,  branchmaster br " & _
                "where ac.acno=mr.acno and ac.actype=at.code and mr.branchcode <> 9999  and UPPER(ac.currencycode)=UPPER(at.currencycode)" & _
                " and b.acno=ac.acno and mr.branchcode = b.branchcode  and br.code=b.branchcode" & _
                " and mr.code = '7' and UPPER(at.currencycode)='USD' "
                ExecuteQuery(sSql, True, 180)
            Else
                svar7B = svar & "7B"
                DropTableExist(svar7B, False)
                sSql = "select br.code as BranchCode, ac.currencycode, br.name as BranchName, ac.Name, ac.acno, at.AccountName as alphacode," & _
                curData & _
                " as closingbalance, part = '7B' into " & svar7B & " from accounts ac,managerreportmapping mr,accounttype at,branchglpl b,  branchmaster br " & _
                "where ac.acno=mr.acno and ac.actype=at.code and mr.branchcode <> 9999 " & _
                " and ac.currencycode=at.currencycode and b.acno=ac.acno and mr.branchcode = b.branchcode  and br.code=b.branchcode" & _
                " and mr.code = '7' and at.currencycode='USD' "
                ExecuteQuery(sSql, False, 180)
            End If

            ' The 7C stage reads glpl.clearbalance live, or the per-branch history for a past
            ' date.
            curData = " " & Me.GetIsNullForSQL() & "(b.clearbalance,0)"
            If pTrnDate < dtCurr Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    curData = "nvl((select b1.closingbalance from balances b1 where b1.branchcode=br.code and b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), nvl((select * from (select b1.openingbalance from balances b1 where b1.branchcode=br.code and b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate) where rownum < 2),nvl(ac.openingbalance,0)))"
                Else
                    curData = "isnull((select b1.closingbalance from balances b1 where b1.branchcode=br.code and b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), isnull((select top 1 b1.openingbalance from balances b1 where b1.branchcode=br.code and b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate),isnull(ac.openingbalance,0)))"
                End If
            End If

            ' 7C stage: accounts mapped under code '7' with mapping branchcode 9999, USD only,
            ' balanced from glpl and attributed to the account's own branch. Its rows carry Part
            ' 7B like the previous stage, with a blank alphacode.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                svar7C = svar & "7C"
                DropTableExist(svar7C, True)
                sSql = "Create Table " & svar7C & " AS " & _
                "select br.code as BranchCode, ac.currencycode, br.name as BranchName, ac.Name, ac.acno, ' ' as alphacode, " & _
                curData & _
                " as closingbalance,'7B' part  from " & _
                "accounts ac,managerreportmapping mr,glpl b, branchmaster br " & _
                " Where ac.Acno = mr.Acno And br.Code = ac.BranchCode " & _
                " and b.acno=ac.acno and mr.branchcode = 9999  and mr.code = '7' and UPPER(ac.currencycode)='USD' "
                ExecuteQuery(sSql, True, 180)
            Else
                svar7C = svar & "7C"
                DropTableExist(svar7C, False)
                sSql = " select br.code as BranchCode, ac.currencycode, br.name as BranchName, ac.Name, ac.acno, ' ' as alphacode, " & _
                curData & _
                " as closingbalance, part = '7B'  into " & svar7C & _
                " from accounts ac,managerreportmapping mr,glpl b, branchmaster br " & _
                " Where ac.Acno = mr.Acno And br.Code = ac.BranchCode " & _
                " and b.acno=ac.acno and mr.branchcode = 9999  and mr.code = '7' and ac.currencycode='USD' "
                ExecuteQuery(sSql, False, 180)
            End If

            ' rsChild7 returns the 7A table with equitoUSD equal to closingbalance times its
            ' currency's rate divided by curEurToUSD; for example, 100 × 0.9 / 1.1 = 81.8182. The
            ' inner join to the rate copy drops rows whose currency has no rate row. Oracle rounds
            ' the result and matches codes case-insensitively.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = "select a1.*,round(nvl((nvl(a1.closingbalance,0)*cm.notrate)/" & curEurToUSD & ",0),4) equitoUSD from " & svar34 & " a1," & sCurDayCurrTblName & " cm"
                sSql = sSql & " where UPPER(a1.currencycode)=UPPER(cm.code) order by acno,currencycode,branchcode"
                rsChild7 = OpenDataTable(sSql, "", True)
            Else
                sSql = "select a1.*,equitoUSD=isnull((isnull(a1.closingbalance,0)*cm.notrate)/" & curEurToUSD & ",0)  from " & svar34 & " a1," & sCurDayCurrTblName & " cm"
                sSql = sSql & " where a1.currencycode=cm.code order by acno,currencycode,branchcode"
                rsChild7 = OpenDataTable(sSql, "", False)
            End If

            ' rsChild8, rsChild9 and rsChild10 share one shape: the glpl balances of accounts
            ' mapped under code 8, 9 and 10 respectively. For a past date they come from balances
            ' rows with branchcode 9999. None of the three is converted.
            curData = " " & Me.GetIsNullForSQL() & "(glpl.clearbalance,0)"
            If pTrnDate < dtCurr Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    curData = "nvl((select b1.closingbalance from balances b1 where b1.branchcode=9999 and b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), nvl((select * from (select b1.openingbalance from balances b1 where b1.branchcode=9999 and b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate) where rownum < 2),nvl(ac.openingbalance,0)))"
                Else
                    curData = "isnull((select b1.closingbalance from balances b1 where b1.branchcode=9999 and b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), isnull((select top 1 b1.openingbalance from balances b1 where b1.branchcode=9999 and b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate),isnull(ac.openingbalance,0)))"
                End If
            End If

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = " select glpl.acno, ac.name , ac.currencycode," & curData & " as clearbalance " & _
                       "from  accounts ac, glpl , ManagerReportMapping MRM " & _
                       "where  ac.acno = glpl.acno  and MRM.AcNo = ac.acno and MRM.code in (8) " & _
                       " order by glpl.acno, ac.currencycode "

                rsChild8 = OpenDataTable(sSql, "", True)
            Else
                sSql = " select glpl.acno, ac.name , ac.currencycode," & curData & " as clearbalance " & _
                       "from  accounts ac, glpl , ManagerReportMapping MRM " & _
                       "where  ac.acno = glpl.acno  and MRM.AcNo = ac.acno and MRM.code in (8) " & _
                       " order by glpl.acno, ac.currencycode "

                rsChild8 = OpenDataTable(sSql, "", False)
            End If

            ' Rebuilt identically for the code 9 query.
            curData = " " & Me.GetIsNullForSQL() & "(glpl.clearbalance,0)"
            If pTrnDate < dtCurr Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    curData = "nvl((select b1.closingbalance from balances b1 where b1.branchcode=9999 and b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), nvl((select * from (select b1.openingbalance from balances b1 where b1.branchcode=9999 and b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate) where rownum < 2),nvl(ac.openingbalance,0)))"
                Else
                    curData = "isnull((select b1.closingbalance from balances b1 where b1.branchcode=9999 and b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), isnull((select top 1 b1.openingbalance from balances b1 where b1.branchcode=9999 and b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate),isnull(ac.openingbalance,0)))"
                End If
            End If

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = " select glpl.acno, ac.name , ac.currencycode," & curData & " as clearbalance  from  accounts ac, glpl , ManagerReportMapping MRM" & _
                    " where  ac.acno = glpl.acno  and MRM.AcNo = ac.acno and MRM.code in (9) " & _
                    " order by glpl.acno, ac.currencycode "

                rsChild9 = OpenDataTable(sSql, "", True)
            Else
                sSql = " select glpl.acno, ac.name , ac.currencycode," & curData & " as clearbalance  from  accounts ac, glpl , ManagerReportMapping MRM" & _
                    " where  ac.acno = glpl.acno  and MRM.AcNo = ac.acno and MRM.code in (9) " & _
                    " order by glpl.acno, ac.currencycode "

                rsChild9 = OpenDataTable(sSql, "", False)
            End If

            ' Rebuilt identically for the code 10 query.
            curData = " " & Me.GetIsNullForSQL() & "(glpl.clearbalance,0)"
            If pTrnDate < dtCurr Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    curData = "nvl((select b1.closingbalance from balances b1 where b1.branchcode=9999 and b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), nvl((select * from (select b1.openingbalance from balances b1 where b1.branchcode=9999 and b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate) where rownum < 2),nvl(ac.openingbalance,0)))"
                Else
                    curData = "isnull((select b1.closingbalance from balances b1 where b1.branchcode=9999 and b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), isnull((select top 1 b1.openingbalance from balances b1 where b1.branchcode=9999 and b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate),isnull(ac.openingbalance,0)))"
                End If
            End If

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = " select glpl.acno, ac.name , ac.currencycode," & curData & " as clearbalance " & _
                  "from  accounts ac, glpl , ManagerReportMapping MRM " & _
                  "where  ac.acno = glpl.acno  and MRM.AcNo = ac.acno and MRM.code in (10) " & _
                  " order by glpl.acno, ac.currencycode "

                rsChild10 = OpenDataTable(sSql, "", True)
            Else
                sSql = " select glpl.acno, ac.name , ac.currencycode," & curData & " as clearbalance " & _
                  "from  accounts ac, glpl , ManagerReportMapping MRM " & _
                  "where  ac.acno = glpl.acno  and MRM.AcNo = ac.acno and MRM.code in (10) " & _
                  " order by glpl.acno, ac.currencycode "

                rsChild10 = OpenDataTable(sSql, "", False)
            End If

            ' Balance source for the overdrawn-account total: accountMaster clearbalance live, or
            ' for a past date the history across all branches with the usual two fallbacks.
            curData = " " & Me.GetIsNullForSQL() & "(a.clearbalance,0)"
            If pTrnDate < dtCurr Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    curData = "nvl((select b1.closingbalance from balances b1 where b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), nvl((select * from (select b1.openingbalance from balances b1 where b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate) where rownum < 2),nvl(ac.openingbalance,0)))"
                Else
                    curData = "isnull((select b1.closingbalance from balances b1 where b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), isnull((select top 1 b1.openingbalance from balances b1 where b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate),isnull(ac.openingbalance,0)))"
                End If
            End If

            ' Pty stage: one row per USD account of basetype 2 to 5 whose current accountMaster
            ' clearbalance is negative, leaving out status 9 accounts closed on or after pTrnDate.
            ' Only the balance column is staged because the next query just sums it.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                DropTableExist(svar34, True)
                svar34 = svar & "Pty"
                DropTableExist(svar34, True)

                SqlCurr = " create table " & svar34 & " as select " & curData & " as clearbalance " & _
                " from accountmaster a, accounts ac, accounttype at " & _
                " where at.code =ac.acType and UPPER(at.currencycode) = UPPER(ac.currencycode) and ac.basetype in (2,3,4,5) and ac.acno = a.acno and UPPER(ac.currencycode) = 'USD'  " & _
                " and (ac.Status <> 9 or (ac.status = 9 and ac.closingdate < '" & GetDateStringForSQL(pTrnDate, False) & "')) and a.clearbalance < 0 "
                ExecuteQuery(SqlCurr, True, 180)
            Else
                svar34 = svar & "Pty"
                DropTableExist(svar34, False)

                SqlCurr = " select " & curData & " as clearbalance " & _
                " into " & svar34 & " from accountmaster a, accounts ac, accounttype at " & _
                " where at.code =ac.acType and at.currencycode =  ac.currencycode and ac.basetype in (2,3,4,5) and ac.acno = a.acno and ac.currencycode = 'USD'  " & _
                " and (ac.Status <> 9 or (ac.status = 9 and ac.closingdate < '" & GetDateStringForSQL(pTrnDate, False) & "')) and a.clearbalance < 0 "
                ExecuteQuery(SqlCurr, False, 180)
            End If

            ' Shared by both dialects. The null-replacing function turns an empty table's null sum
            ' into 0. Example: staged balances of -200 and -50 give -250.
            SqlCurr = "select " & Me.GetIsNullForSQL() & "(sum(clearbalance),0) from " & svar34
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                tbl = Me.OpenDataTable(SqlCurr, "", False)
            Else
                tbl = Me.OpenDataTable(SqlCurr, "", True)
            End If

            ' If OpenDataTable returns Nothing, curRtnTotAdv keeps the value the caller passed in;
            ' otherwise the database value is converted implicitly to Decimal.
            If Not IsNothing(tbl) Then
                If Not IsDBNull(tbl.Rows(0)(0)) Then
                    curRtnTotAdv = tbl.Rows(0)(0)
                End If
            End If

            ' Live forms for the main query: the current clearbalance and the opening balance,
            ' each multiplied by the account currency's rate and divided by curEurToUSD. A null
            ' rate counts as 0, so the converted value becomes 0.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                curData = "round(nvl((a.clearbalance * nvl(cm.notrate,0))/" & curEurToUSD & ",0),4)"
                prevDayData = "round(nvl((ac.openingbalance * nvl(cm.notrate,0))/" & curEurToUSD & ",0),4)"
            Else
                curData = "isnull((a.clearbalance * isnull(cm.notrate,0))/" & curEurToUSD & ",0)"
                prevDayData = "isnull((ac.openingbalance * isnull(cm.notrate,0))/" & curEurToUSD & ",0)"
            End If

            If pTrnDate < dtCurr Then
                ' dtPrev, set at its declaration, is the calendar day before pTrnDate, not the
                ' previous working day.

                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The past-date forms convert inside the lookup. The current column takes the
                    ' closing balance on pTrnDate, else the next opening balance, else
                    ' ac.openingbalance, and the previous column runs the same chain anchored on
                    ' dtPrev.
                    curData = " round(nvl((select (nvl(b1.closingbalance,0)*nvl(cm.notrate,0))/" & curEurToUSD & " from balances b1 where b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), nvl((select * from (select (nvl(b1.openingbalance,0)*nvl(cm.notrate,0))/" & curEurToUSD & " from balances b1 where b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate) where rownum < 2),((nvl(ac.openingbalance,0)*nvl(cm.notrate,0))/" & curEurToUSD & "))),4)"
                    prevDayData = "round(nvl((select (nvl(b1.closingbalance,0)*nvl(cm.notrate,0))/" & curEurToUSD & " from balances b1 where b1.trndate='" & CType(dtPrev, DateTime).ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), nvl((select * from (select (nvl(b1.openingbalance,0)*nvl(cm.notrate,0))/" & curEurToUSD & " from balances b1 where b1.trndate>'" & CType(dtPrev, DateTime).ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate)where rownum < 2),((nvl(ac.openingbalance,0)*nvl(cm.notrate,0))/" & curEurToUSD & "))),4)"
                Else
                    curData = "isnull((select (isnull(b1.closingbalance,0)*isnull(cm.notrate,0))/" & curEurToUSD & " from balances b1 where b1.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), isnull((select top 1 (isnull(b1.openingbalance,0)*isnull(cm.notrate,0))/" & curEurToUSD & " from balances b1 where b1.trndate>'" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate),((isnull(ac.openingbalance,0)*isnull(cm.notrate,0))/" & curEurToUSD & ")))"
                    prevDayData = "isnull((select (isnull(b1.closingbalance,0)*isnull(cm.notrate,0))/" & curEurToUSD & " from balances b1 where b1.trndate='" & CType(dtPrev, DateTime).ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno), isnull((select top 1 (isnull(b1.openingbalance,0)*isnull(cm.notrate,0))/" & curEurToUSD & " from balances b1 where b1.trndate>'" & CType(dtPrev, DateTime).ToString(SQLDATEFORMAT(False), usCulture) & "' and b1.acno=ac.acno order by b1.trndate),((isnull(ac.openingbalance,0)*isnull(cm.notrate,0))/" & curEurToUSD & ")))"
                End If
            End If


            ' Main result: accounts of basetype 2 to 5 with a negative current accountMaster
            ' clearbalance, excluding account type 614, labelled Other Accounts for basetypes 2
            ' and 3 and Advances otherwise. Each row carries converted balances, the converted
            ' total of its limitaccount rows whose status is not 9, and the rate1 of its latest
            ' ratetype 2 intratemaster row by Auto, or 0. lasttrndate and WorkingDate come from
            ' the branch when its workingdate equals pTrnDate, and from dtPrev and pTrnDate
            ' otherwise.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                SqlCurr = " select case when ac.basetype in (2,3) then 'Other Accounts' else 'Advances' end alphacode, ac.currencycode, ac.acno, ac.name," & curData & " as clearbalance ," & _
                " round(nvl((select (nvl(sum(amount),0) * nvl(cm.notrate,0))/" & curEurToUSD & " from limitaccount l where l.acno=a.acno and nvl(l.status,0)<>9),0),4) lmtamt, " & _
                " nvl((select rate1 from intratemaster ir where ir.acno=a.acno and ir.ratetype=2 and ir.auto in (select Max(ir2.Auto) from intratemaster ir2 where ir2.acno=ir.acno and ir2.ratetype=2)),0) intrate," & _
                prevDayData & " as prevbalance,at.AccountName as orgacalpha,case when br.workingdate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' then br.lasttrndate else to_date('" & CType(dtPrev, DateTime).ToString(SQLDATEFORMAT(False), usCulture) & "') end lasttrndate,case when br.workingdate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' then br.workingdate else to_date('" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "') end WorkingDate,ac.basetype, a.toddate " & _
                " from accountmaster a, accounts ac, accounttype at , branchmaster br, " & sCurDayCurrTblName & " cm where at.code = ac.acType and UPPER(ac.currencycode)=UPPER(cm.code) and UPPER(at.currencycode) = UPPER(ac.currencycode) and ac.basetype in (2,3,4,5)" & _
                " and ac.acno = a.acno  and a.branchcode=br.code and ac.branchcode=br.code and (ac.Status <> 9 or (ac.status = 9 and ac.closingdate < '" & GetDateStringForSQL(pTrnDate, False) & "')) and a.clearbalance < 0 and ac.actype<>614  order by a.acno"
            Else
                ' SQL Server picks the interest rate with top 1 ordered by Auto descending, while
                ' Oracle matches the maximum Auto; both select the same row when Auto is unique
                ' per account and rate type. Rows also need a rate-copy entry for their currency
                ' and the same branch on accounts and accountMaster.
                SqlCurr = " select alphacode=case when ac.basetype in (2,3) then 'Other Accounts' else 'Advances' end, ac.currencycode, ac.acno, ac.name," & curData & " as clearbalance ," & _
                    " lmtamt=isnull((select (isnull(sum(amount),0) * isnull(cm.notrate,0))/" & curEurToUSD & " from limitaccount l where l.acno=a.acno and isnull(l.status,0)<>9),0), " & _
                    " intrate=isnull((select top 1 rate1 from intratemaster ir where ir.acno=a.acno and ir.ratetype=2 order by ir.auto desc),0)," & _
                    prevDayData & " as prevbalance,at.AccountName as orgacalpha,lasttrndate=case when br.workingdate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' then br.lasttrndate else '" & CType(dtPrev, DateTime).ToString(SQLDATEFORMAT(False), usCulture) & "' end,WorkingDate=case when br.workingdate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' then br.workingdate else '" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' end,ac.basetype, a.toddate " & _
                    " from accountmaster a, accounts ac, accounttype at , branchmaster br, " & sCurDayCurrTblName & " cm where at.code = ac.acType and ac.currencycode=cm.code and at.currencycode = ac.currencycode and ac.basetype in (2,3,4,5)" & _
                    " and ac.acno = a.acno  and a.branchcode=br.code and ac.branchcode=br.code and (ac.Status <> 9 or (ac.status = 9 and ac.closingdate < '" & GetDateStringForSQL(pTrnDate, False) & "')) and a.clearbalance < 0 and ac.actype<>614  order by a.acno"
            End If

            ' Unlike the earlier reads, this call does not branch on DBType.
            tbl = OpenDataTable(SqlCurr, "", True)

            Return tbl
        Catch ex As Exception
            ' Failures are rethrown wrapped by LANVOVEXError. The Finally block still runs, so scratch
            ' tables are dropped on both outcomes.
            Throw LANVOVEXError(ex, "GetManagerDayEndData", gModuleName, True)
        Finally
            ' Cleanup runs after both the Return and the Catch's rethrow. Each variable holds only
            ' the last name assigned to it, so the Oracle tables under earlier names depend on the
            ' drops done where the variable was reassigned.
            If svar <> "" Then
                DropTableExist(svar, True)
            End If

            If svar34 <> "" Then
                DropTableExist(svar34, True)
            End If


            If svar7B <> "" Then
                DropTableExist(svar7B, True)
            End If

            If svar7C <> "" Then
                DropTableExist(svar7C, True)
            End If

            ' The rate copy is read by nearly every conversion above, so it is dropped only here,
            ' after all stages have finished.
            If sCurDayCurrTblName <> "" Then
                DropTableExist(sCurDayCurrTblName, True)
            End If
        End Try
    End Function
#End Region

End Class
