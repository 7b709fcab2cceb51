' Reads and saves LoanRebate rows, and builds the list of accounts that qualify for a rebate over
' a period. The two list builders work the same way. Each creates a uniquely named scratch table
' of accounts that pass SQL eligibility filters, drops accounts with zero interest, and then fills
' a second scratch table with per-account detail rows. It flags those detail rows in memory,
' writes the flags back, deletes every account that has an unflagged row, and returns what
' remains. On Oracle the scratch tables are plain tables made with CREATE TABLE AS SELECT; on
' other databases they are #-prefixed tables made with SELECT INTO, and the Finally block drops
' both tables either way.
Option Strict Off
Option Explicit On
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dLoanRebate
    Inherits DataCommon

    ''' <summary>
    ''' Passed to LANVOVEXError so that wrapped exceptions name this class as their source.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLoanRebate"
    ''' <summary>
    ''' Used as the table name in SQL, as the key for dbHelper.GetFieldNames, and as the name of the
    ''' returned DataTable.
    ''' </summary>
    Protected Const TableName As String = "LoanRebate"
    ''' <summary>
    ''' Returns the LoanRebate rows for one account, branch and calculation date. When sQuery is
    ''' supplied, it is run as given and the three key arguments are ignored. If mCalcdate cannot be
    ''' converted by CDate, the error is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetRecord(ByVal mBranchCode As Integer, ByVal mAcno As Double,
                      ByVal mCalcdate As Object, Optional ByVal sQuery As Object = Nothing) As DataTable

        Dim SqlStr As String
        Try
            If IsNothing(sQuery) Then

                ' Oracle formats the date through GetDateStringForSQL, while other databases use
                ' the SQLDATEFORMAT pattern. Both results are embedded as a quoted literal.
                If DBType = DataBaseTypeEnum.Oracle Then

                    SqlStr = "Select " & dbHelper.GetFieldNames(TableName) & " from LoanRebate where AcNo =" _
                    & mAcno & " and BranchCode = " & mBranchCode & " and CalcDate ='" & GetDateStringForSQL(CDate(mCalcdate), False) & "'"
                Else

                    SqlStr = "Select " & dbHelper.GetFieldNames(TableName) & " from LoanRebate where AcNo =" _
                    & mAcno & " and BranchCode = " & mBranchCode & " and CalcDate ='" & CDate(mCalcdate).ToString(SQLDATEFORMAT(False)) & "'"
                End If
            Else
                ' Option Strict Off lets the Object argument be assigned to the String without a
                ' cast.
                SqlStr = sQuery
            End If

            GetRecord = OpenDataTable(SqlStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Hands the caller's table to UpdateDataTable and returns that call's Boolean result. Any
    ''' failure is wrapped with this method's name.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns loan accounts in the inclusive AcNo range mstAcno to mEndAcNo that qualify for a
    ''' rebate, with their interest for each account's own period. Each period runs from StartPeriod
    ''' to mEndDate. StartPeriod is the account's highest PeriodTo already in LoanRebate, or mStDate
    ''' when the account has no rebate yet. For example, with mStDate 01-Jan and an earlier rebate
    ''' ending 31-Mar, the window starts at 31-Mar.
    ''' </summary>
    Public Function GetDataForLoanRebate(ByVal mstAcno As Double, ByVal mEndAcNo As Double, ByVal mStDate As Object,
                                         ByVal mEndDate As Object, ByVal mInstPaidDay As Short, mMinInst As Short) As DataTable

        Dim StrSQL As String
        Dim Retrs As DataTable
        Dim mDueDate As Date

        '----tables
        Dim tblRebate As String = ""
        Dim tblRebate2 As String = ""
        Dim r2 As DataRow

        Try
            ' Seeds Rnd so that the 0–999 suffix varies between runs started in the same second.
            ' For example, a run at 02:15:07 with Rnd 0.4213 builds tmpRebate021507421. The "hh"
            ' format is the 12-hour clock.
            Randomize()
            If DBType = DataBaseTypeEnum.Oracle Then
                tblRebate = "tmpRebate" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
                ' Oracle scratch tables are ordinary tables, so a leftover with the same name is
                ' dropped before it is created.
                DropTableExist(tblRebate, True)
                tblRebate2 = tblRebate & "2"
                DropTableExist(tblRebate2, True)

            Else
                ' The # prefix makes a temporary table on the server, so no prior drop is made
                ' here.
                tblRebate = "#tmpRebate" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
                tblRebate2 = tblRebate & "2"
            End If


            ' An account is kept only if all of these hold: its account type has parameters with
            ' RebatePer > 0 and RebatePLAcNo > 0; due minus paid instalments is zero or less;
            ' overdue5 is zero; schedule payments dated in the window outnumber mininst; no
            ' instalment due by mEndDate is unpaid; and no instalment in the window was paid
            ' before its instalment date. Status 9 accounts are included only when
            ' calculateoncloseac is 1. Interest is the sum of intnature 1 interestmaster amounts
            ' applied in the window.
            If DBType = DataBaseTypeEnum.Oracle Then
                StrSQL = "Create table " & tblRebate & " as Select a.branchCode,a.AcNo, " & _
                        " b.name, l.dueinstalment - l.paidinstalment OdInst, " & _
                        " nvl((Select sum(Amount) from interestmaster where acno = a.acno and intapplydate between " & _
                        "case when r.Periodto is null then '" & CDate(mStDate).ToString(SQLDATEFORMAT(False)) & "' else r.PeriodTo end and '" & _
                        CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & "'" & _
                        " and intnature = 1),0) as interest " & _
                        " ,b.status,p.RebatePer,p.RebatePLAcNo," & _
                        "case when r.Periodto is null then '" & CDate(mStDate).ToString(SQLDATEFORMAT(False)) & _
                        "' else r.PeriodTo end as StartPeriod from loandetails l, AccountMaster a, accounts b" & _
                        " left outer join (select acno,max(periodto) periodto from loanrebate group by acno) r on r.Acno = b.acno," & _
                        "loanrebatepara p   Where p.RebatePer > 0 and p.RebatePLAcNo > 0 " & _
                        "and (l.Dueinstalment - l.PaidInstalment) <= 0 And l.acno = a.acno  " & _
                        " and a.acno = b.acno  " & _
                        " and a.acno  between " & mstAcno & " and  " & mEndAcNo & _
                        " and (select count(*) as Paid from loanrepaymentsschedule  where acno=a.acno " & _
                        "       and paymentdate between case when r.Periodto is null then '" & CDate(mStDate).ToString(SQLDATEFORMAT(False)) & "' else r.PeriodTo end and '" & CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & _
                        "') > " & GetIsNullForSQL() & "(p.mininst,0)  and " & _
                        "(select count(*) as UnPaid from loanrepaymentsschedule where acno= a.acno " & _
                        "       and instalmentdate <= '" & CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & "' and paymentdate is null) = 0  and " & _
                        "(select count(*) as AdvancePaid from loanrepaymentsschedule where acno= a.acno " & _
                        "       and instalmentdate between case when r.Periodto is null then '" & CDate(mStDate).ToString(SQLDATEFORMAT(False)) & "' else r.PeriodTo end and '" & _
                        CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & _
                        "' and paymentdate < Instalmentdate) = 0  " & _
                        "and nvl(l.overdue5,0) = 0   " & _
                        "and b.actype = p.code and ((" & GetIsNullForSQL() & "(p.calculateoncloseac,0) = 0 and b.status <> 9) or (" & _
                        GetIsNullForSQL() & "(p.calculateoncloseac,0) = 1))  " & _
                        "order by a.acno "
            Else
                ' Same selection as the Oracle branch, written with SELECT INTO and the
                ' alias-first column syntax.
                StrSQL = "Select a.branchCode,a.AcNo, " & _
                        " b.name, OdInst= l.dueinstalment - l.paidinstalment, " & _
                        " isnull((Select sum(Amount) from interestmaster where acno = a.acno and intapplydate between " & _
                        "case when r.Periodto is null then '" & CDate(mStDate).ToString(SQLDATEFORMAT(False)) & "' else r.PeriodTo end and '" & _
                        CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & "'" & _
                        " and intnature = 1),0) as interest " & _
                        " ,b.status,p.RebatePer,p.RebatePLAcNo," & _
                        "case when r.Periodto is null then '" & CDate(mStDate).ToString(SQLDATEFORMAT(False)) & _
                        "' else r.PeriodTo end as StartPeriod into " & tblRebate & " from loandetails l, AccountMaster a, accounts b" & _
                        " left outer join (select acno,max(periodto) periodto from loanrebate group by acno) r on r.Acno = b.acno," & _
                        "loanrebatepara p   Where p.RebatePer > 0 and p.RebatePLAcNo > 0 " & _
                        "and (l.Dueinstalment - l.PaidInstalment) <= 0 And l.acno = a.acno  " & _
                        " and a.acno = b.acno  " & _
                        " and a.acno  between " & mstAcno & " and  " & mEndAcNo & _
                        " and (select count(*) as Paid from loanrepaymentsschedule  where acno=a.acno " & _
                        "       and paymentdate between case when r.Periodto is null then '" & CDate(mStDate).ToString(SQLDATEFORMAT(False)) & "' else r.PeriodTo end and '" & CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & _
                        "') > " & GetIsNullForSQL() & "(p.mininst,0)  and " & _
                        "(select count(*) as UnPaid from loanrepaymentsschedule where acno= a.acno " & _
                        "       and instalmentdate <= '" & CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & "' and paymentdate is null) = 0  and " & _
                        "(select count(*) as AdvancePaid from loanrepaymentsschedule where acno= a.acno " & _
                        "       and instalmentdate between case when r.Periodto is null then '" & CDate(mStDate).ToString(SQLDATEFORMAT(False)) & "' else r.PeriodTo end and '" & _
                        CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & _
                        "' and paymentdate < Instalmentdate) = 0  " & _
                        "and isnull(l.overdue5,0) = 0   " & _
                        "and b.actype = p.code and ((" & GetIsNullForSQL() & "(p.calculateoncloseac,0) = 0 and b.status <> 9) or (" & _
                        GetIsNullForSQL() & "(p.calculateoncloseac,0) = 1))  " & _
                        "order by a.acno "
            End If
            ExecuteQuery(StrSQL, False, 180)
            ' Accounts with no interest in their window have nothing to rebate, so they are
            ' removed before the slower per-instalment check.
            StrSQL = "delete from " & tblRebate & " where interest is null or interest=0 "
            ExecuteQuery(StrSQL, False, 180)

            '-----table 2
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Copies every schedule row up to mEndDate for the surviving accounts, not only
                ' rows inside the window, so the regularity test covers the whole history.
                ' InstRegular starts at 0.
                StrSQL = "Create Table " & tblRebate2 & " as select b.serialno,b.acno,b.paymentdate,b.Instalmentdate,0 as InstRegular " & _
                        " from loanrepaymentsschedule  b," & tblRebate & " t where b.acno = t.acno  and b.Instalmentdate <= '" & _
                        CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & "' "

            Else
                StrSQL = "select b.serialno,b.acno,b.paymentdate,b.Instalmentdate,0 as InstRegular into  " & tblRebate2 & _
                      " from loanrepaymentsschedule  b," & tblRebate & " t where b.acno = t.acno  and b.Instalmentdate <= '" & _
                      CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & "' "
            End If

            ExecuteQuery(StrSQL, False, 180)

            ' The key on (acno, serialno) lets each row edited in the loop be matched when it is
            ' written back.
            ExecuteQuery("Alter table " & tblRebate2 & " add constraint pk_" & tblRebate2.Replace("#", "") & " primary key (acno,serialno)", False, 180)


            ' Temporary tables live only in the session that created them, so these steps have to
            ' share one connection, which is closed only by cnClose in Finally.
            Retrs = OpenDataTable("select * from " & tblRebate2, tblRebate2, False)
            For Each r2 In Retrs.Rows
                Dim pDate As Date

                ' Every row starts as irregular, and only the payment test below can mark it
                ' regular.
                r2.Item("InstRegular") = 0

                ' An instalment with no payment date stays at 0, which later removes its whole
                ' account.
                If IsDateNull(r2.Item("paymentdate")) = True Then Continue For
                mDueDate = r2.Item("Instalmentdate")
                ' Grace deadline: an instalment due on day 1–10 may be paid until the 10th of the
                ' next month. For example, due 05-Mar gives 31-Mar + 10 = 10-Apr. An instalment
                ' due later in the month gets the first of that month + 10, so due 20-Mar gives
                ' 11-Mar.
                If mDueDate.Day <= 10 Then
                    pDate = New Date(mDueDate.Year, mDueDate.Month, Date.DaysInMonth(mDueDate.Year, mDueDate.Month))
                    mDueDate = pDate.AddDays(10)
                Else
                    pDate = New Date(mDueDate.Year, mDueDate.Month, 1)
                    mDueDate = pDate.AddDays(10)
                End If


                ' A payment counts as regular if it is on or before the deadline, or at most 10
                ' days after the instalment date. For example, due 20-Mar and paid 28-Mar is 8
                ' days late and regular; paid 02-Apr is 13 days late and irregular.
                If CDate(r2.Item("paymentdate")) <= mDueDate OrElse DateDiff(DateInterval.Day, CDate(r2.Item("Instalmentdate")), CDate(r2.Item("paymentdate"))) <= 10 Then
                    r2.Item("InstRegular") = 1
                End If



            Next
            ' Writes the flags back so that the following SQL delete can read them.
            UpdateDataTableOpenConn(Retrs)


            ' A single irregular instalment disqualifies the whole account.
            StrSQL = "delete from " & tblRebate & " where acno in (select acno from " & tblRebate2 & " where InstRegular=0)"
            ExecuteQuery(StrSQL, False, 180)

            StrSQL = "select * from " & tblRebate
            ' The returned table is read before Finally drops the scratch tables.
            Return OpenDataTable(StrSQL, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForLoanRebate", gModuleName, True)
        Finally
            ' Runs on both success and failure. It closes the connection and then removes both
            ' scratch tables.
            cnClose()
            DropTableExist(tblRebate, True)
            DropTableExist(tblRebate2, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns basetype 4 accounts in the AcNo range that qualify for a rebate, using stock
    ''' transactions, daily balances against drawing power, and interest recovery instead of a
    ''' repayment schedule. OdInst is returned as null so the columns match GetDataForLoanRebate.
    ''' The period window is chosen the same way as there.
    ''' </summary>
    Public Function GetDataForForAdvancesRebate(ByVal mstAcno As Double, ByVal mEndAcNo As Double, ByVal mStDate As Object,
                                         ByVal mEndDate As Object, ByVal mInstPaidDay As Short, mMinInst As Short) As DataTable

        Dim StrSQL As String
        Dim Retrs As DataTable
        Dim mDueDate As Date

        '----tables
        Dim tblRebate As String = ""
        Dim tblRebate2 As String = ""
        Dim r2 As DataRow

        Try

            ' Rnd is not reseeded here, so the suffix continues the generator's current sequence.
            If DBType = DataBaseTypeEnum.Oracle Then
                tblRebate = "tmpRebate" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
                DropTableExist(tblRebate, True)
                tblRebate2 = tblRebate & "2"
                DropTableExist(tblRebate2, True)

            Else
                tblRebate = "#tmpRebate" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
                tblRebate2 = tblRebate & "2"
            End If


            ' An account is kept if its type has rebate parameters, its stocktransaction rows with
            ' Trndate in the window outnumber mininst, and no stock row due by mEndDate lacks a
            ' Trndate. The same closed-account rule and the same interest sum apply.
            If DBType = DataBaseTypeEnum.Oracle Then
                StrSQL = "Create table " & tblRebate & " as Select a.branchCode,a.AcNo, " & _
                        " b.name, null as OdInst, " & _
                       " nvl((Select sum(Amount) from interestmaster where acno = a.acno and intapplydate between " & _
                       "case when r.Periodto is null then '" & CDate(mStDate).ToString(SQLDATEFORMAT(False)) & "' else r.PeriodTo end and '" & _
                       CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & "'" & _
                       " and intnature = 1),0) as interest " & _
                       " ,b.status,p.RebatePer,p.RebatePLAcNo," & _
                       "case when r.Periodto is null then '" & CDate(mStDate).ToString(SQLDATEFORMAT(False)) & _
                       "' else r.PeriodTo end as StartPeriod " & _
                       " from AccountMaster a, accounts b" & _
                       " left outer join (select acno,max(periodto) periodto from loanrebate group by acno) r on r.Acno = b.acno," & _
                       "loanrebatepara p   Where p.RebatePer > 0 and p.RebatePLAcNo > 0 " & _
                       "and b.basetype=4   " & _
                       "and a.acno = b.acno  " & _
                       " and a.acno  between " & mstAcno & " and  " & mEndAcNo & _
                       " and (select count(*)  as PaidStock from stocktransaction  where acno=a.acno " & _
                       "       and Trndate between case when r.Periodto is null then '" & GetDateStringForSQL(CDate(mStDate), False) & "' else r.PeriodTo end and '" & GetDateStringForSQL(CDate(mEndDate), False) & _
                       "') > " & GetIsNullForSQL() & "(p.mininst,0)  and " & _
                       "(select count(*) as UnPaidStock from stocktransaction where acno= a.acno " & _
                       "       and duedate <= '" & CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & "' and Trndate is null) = 0  " & _
                       "and b.actype = p.code and ((" & GetIsNullForSQL() & "(p.calculateoncloseac,0) = 0 and b.status <> 9) or (" & _
                       GetIsNullForSQL() & "(p.calculateoncloseac,0) = 1))  " & _
                       "order by a.acno"
            Else
                StrSQL = "Select a.branchCode,a.AcNo, " & _
                       " b.name, null as OdInst, " & _
                       " isnull((Select sum(Amount) from interestmaster where acno = a.acno and intapplydate between " & _
                       "case when r.Periodto is null then '" & CDate(mStDate).ToString(SQLDATEFORMAT(False)) & "' else r.PeriodTo end and '" & _
                       CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & "'" & _
                       " and intnature = 1),0) as interest " & _
                       " ,b.status,p.RebatePer,p.RebatePLAcNo," & _
                       "case when r.Periodto is null then '" & CDate(mStDate).ToString(SQLDATEFORMAT(False)) & _
                       "' else r.PeriodTo end as StartPeriod into " & tblRebate & " from AccountMaster a, accounts b" & _
                       " left outer join (select acno,max(periodto) periodto from loanrebate group by acno) r on r.Acno = b.acno," & _
                       "loanrebatepara p   Where p.RebatePer > 0 and p.RebatePLAcNo > 0 " & _
                       "and b.basetype=4   " & _
                       "and a.acno = b.acno  " & _
                       " and a.acno  between " & mstAcno & " and  " & mEndAcNo & _
                       " and (select count(*)  as PaidStock from stocktransaction  where acno=a.acno " & _
                       "       and Trndate between case when r.Periodto is null then '" & GetDateStringForSQL(CDate(mStDate), False) & "' else r.PeriodTo end and '" & GetDateStringForSQL(CDate(mEndDate), False) & _
                       "') > " & GetIsNullForSQL() & "(p.mininst,0)  and " & _
                       "(select count(*) as UnPaidStock from stocktransaction where acno= a.acno " & _
                       "       and duedate <= '" & CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & "' and Trndate is null) = 0  " & _
                       "and b.actype = p.code and ((" & GetIsNullForSQL() & "(p.calculateoncloseac,0) = 0 and b.status <> 9) or (" & _
                       GetIsNullForSQL() & "(p.calculateoncloseac,0) = 1))  " & _
                       "order by a.acno"
            End If
            ExecuteQuery(StrSQL, False, 180)
            ' Accounts without interest in their window are removed first, as in the loan version.
            StrSQL = "delete from " & tblRebate & " where interest is null or interest=0 "
            ExecuteQuery(StrSQL, False, 180)

            '-----table 2


            If DBType = DataBaseTypeEnum.Oracle Then
                ' Builds one row per balance date up to mEndDate. Each row carries the summed
                ' DrawingPower of limits that are not status 9 and whose sanction-to-renewal range
                ' covers that date; a date with no such limit gets 0.
                StrSQL = "create table " & tblRebate2 & " as select b.trndate,b.acno,b.closingbalance,(Select " & _
                         GetIsNullForSQL() & "(sum(l.DrawingPower),0) as DrawingPower " & _
                        "from LimitAccount l where l.acno=b.acno and b.trndate between l.sanctiondate and l.renewaldate  " & _
                        "and " & GetIsNullForSQL() & "(l.status,0) <> 9 and l.acno=b.acno) as DrawingPower " & _
                        " from balances b," & tblRebate & " t where b.acno = t.acno and b.trndate <= '" & _
                        CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & "' "
            Else
                StrSQL = "select b.trndate,b.acno,b.closingbalance,(Select " & _
                         GetIsNullForSQL() & "(sum(l.DrawingPower),0) as DrawingPower " & _
                        "from LimitAccount l where l.acno=b.acno and b.trndate between l.sanctiondate and l.renewaldate  " & _
                        "and " & GetIsNullForSQL() & "(l.status,0) <> 9 and l.acno=b.acno) as DrawingPower " & _
                        " into " & tblRebate2 & "  from balances b," & tblRebate & " t where b.acno = t.acno and b.trndate <= '" & _
                        CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & "' "
            End If
            ExecuteQuery(StrSQL, False, 180)

            ' The negated closing balance is compared with drawing power. For example, a closing
            ' balance of -120000 against a drawing power of 100000 gives 120000 > 100000, so the
            ' account is removed. Any debit balance on a date with no limit also removes it.
            StrSQL = "delete from " & tblRebate & " where acno in (select acno from " & tblRebate2 & " where closingbalance*-1 > DrawingPower)"
            ExecuteQuery(StrSQL, False, 180)

            ' Dropped so the same name can be reused for the interest recovery table.
            StrSQL = "Drop table " & tblRebate2
            ExecuteQuery(StrSQL, False, 180)

            If DBType = DataBaseTypeEnum.Oracle Then
                ' Copies every interest entry applied up to mEndDate for the remaining accounts,
                ' with InterestPaidRegular starting at 0.
                StrSQL = "Create Table " & tblRebate2 & " as select b.auto,b.acno,b.LastDtRec,b.IntApplyDate, 0 as InterestPaidRegular,b.Amount,b.AmountRec" & _
                         "   from interestmaster b," & tblRebate & " t where b.acno = t.acno  and b.IntApplyDate <= '" & _
                         CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & "' "
            Else
                StrSQL = "select b.auto,b.acno,b.LastDtRec,b.IntApplyDate, 0 as InterestPaidRegular,b.Amount,b.AmountRec" & _
                         " into " & tblRebate2 & " from interestmaster b," & tblRebate & " t where b.acno = t.acno  and b.IntApplyDate <= '" & _
                         CDate(mEndDate).ToString(SQLDATEFORMAT(False)) & "' "
            End If

            ExecuteQuery(StrSQL, False, 180)

            ' The key on auto gives each interest row a unique identity for the write-back below.
            ExecuteQuery("Alter table " & tblRebate2 & " add constraint pk_" & tblRebate2.Replace("#", "") & " primary key (auto)", False, 180)


            Retrs = OpenDataTable("select * from " & tblRebate2 & "", tblRebate2, False)
            For Each r2 In Retrs.Rows
                Dim pDate As Date

                r2.Item("InterestPaidRegular") = 0

                ' A partial recovery (AmountRec below Amount) stays irregular. Val of an empty
                ' string is 0, so a null amount counts as zero.
                If Val(r2.Item("AmountRec").ToString) < Val(r2.Item("Amount").ToString) Then Continue For
                ' Interest with no recovery date stays irregular.
                If IsDateNull(r2.Item("LastDtRec")) = True Then Continue For
                mDueDate = r2.Item("IntApplyDate")
                ' Same deadline rule as the loan version, based on IntApplyDate. For example,
                ' interest applied on 08-Jun may be recovered until 10-Jul.
                If mDueDate.Day <= 10 Then
                    pDate = New Date(mDueDate.Year, mDueDate.Month, Date.DaysInMonth(mDueDate.Year, mDueDate.Month))
                    mDueDate = pDate.AddDays(10)
                Else
                    pDate = New Date(mDueDate.Year, mDueDate.Month, 1)
                    mDueDate = pDate.AddDays(10)
                End If


                ' A recovery counts as regular if it is on or before the deadline, or within 10
                ' days of IntApplyDate. For example, applied 25-Jun with deadline 11-Jun:
                ' recovered 03-Jul (8 days) is regular, and 10-Jul (15 days) is not.
                If CDate(r2.Item("LastDtRec")) <= mDueDate OrElse DateDiff(DateInterval.Day, CDate(r2.Item("IntApplyDate")), CDate(r2.Item("LastDtRec"))) <= 10 Then
                    r2.Item("InterestPaidRegular") = 1
                End If



            Next
            ' Saves the flags so the next delete can use them in SQL.
            UpdateDataTableOpenConn(Retrs)


            ' An account with any irregular interest entry loses its rebate.
            StrSQL = "delete from " & tblRebate & " where acno in (select acno from " & tblRebate2 & " where InterestPaidRegular=0)"
            ExecuteQuery(StrSQL, False, 180)

            StrSQL = "select * from " & tblRebate
            Return OpenDataTable(StrSQL, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForForAdvancesRebate", gModuleName, True)
        Finally
            ' Closes the connection and drops both scratch tables, whether or not an error
            ' occurred.
            cnClose()
            DropTableExist(tblRebate, True)
            DropTableExist(tblRebate2, True)
        End Try

    End Function


End Class
