' Produces a seven-row return of long-unoperated current, savings and term-deposit accounts for
' pTrnDate, and binds it as the data source of a Crystal report. Account sets are staged with
' SELECT INTO under #-prefixed names through ExecuteQuery, read back with OpenDataTable, and
' counted and summed per base type with DataTable.Compute. The staged tables build on one another:
' the four dormancy sets are merged into one account list, which then limits the balance and
' monthly-transaction tables that rows 4 to 6 read. Rows 3 and 7 are derived from earlier rows by
' position, so the rows must be added in SrNo order.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.OracleClient
Imports System.Math
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class dBranchDayEnd
    Inherits DataCommon

    ''' <summary>
    ''' Builds the seven-row dormant deposit return and binds it to the Crystal report. blndata is
    ''' set True once the rows are built. Any exception is wrapped by LANVOVEXError and rethrown.
    ''' </summary>
    Public Function GetUnClaimedDeposit(ByRef blndata As Boolean, ByVal pTrnDate As Date, ByVal workingdate As Date, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        ' One builder is reused for every statement, and each new statement starts by setting
        ' Length to 0 so that no earlier SQL is left in front of it.
        Dim sSql As New StringBuilder
        Dim objReport As New clsCallReport
        Dim strFromDate, strLastDate, strCurrentMonth As String
        Dim ToDate As Date
        Dim DtFinal, dt As DataTable
        Dim Dr As DataRow
        Dim dtLastDate As Date

        ' These hold generated temp-table names. The later union and join statements splice them
        ' into their SQL text, so each must be created before any statement that names it.
        Dim strAllTbl, strTblPrevYear, strTblCurMonth, strPrevYearFD, strTblCurMonthFD As String
        Try
            DtFinal = New DataTable()
            ' The CA columns are filled from basetype 3 and the SA columns from basetype 2. The FD
            ' columns take every depositMaster row in rows 1 and 2, but only basetype 6 in rows 4
            ' to 6.
            DtFinal.Columns.Add(New DataColumn("SrNo", GetType(System.Int16)))
            DtFinal.Columns.Add(New DataColumn("Particulars", GetType(System.String)))
            DtFinal.Columns.Add(New DataColumn("CATOTALACNO", GetType(Integer)))
            DtFinal.Columns.Add(New DataColumn("CAOUTBAL", GetType(Decimal)))
            DtFinal.Columns.Add(New DataColumn("SATOTALACNO", GetType(Integer)))
            DtFinal.Columns.Add(New DataColumn("SAOUTBAL", GetType(Decimal)))
            DtFinal.Columns.Add(New DataColumn("FDTOTALACNO", GetType(Integer)))
            DtFinal.Columns.Add(New DataColumn("FDOUTBAL", GetType(Decimal)))
            strFromDate = "" : strLastDate = ""
            ' Sets the dormancy window. For a pTrnDate of day D, ToDate is D minus 10 years and
            ' dtLastDate is D minus 11 years. AddYears turns 29 February into 28 February when the
            ' target year has no leap day.
            ToDate = pTrnDate.AddYears(-10)
            dtLastDate = ToDate.AddYears(-1)
            strFromDate = GetDateStringForSQL(dtLastDate, False)
            strLastDate = GetDateStringForSQL(ToDate, False)
            ' The name joins the hhmmss clock, the integer part of Rnd()*1000 (0 to 999) and the
            ' terminal id. For example, "#PrevYear" with 103015, 427 and terminal 5 gives
            ' "#PrevYear1030154275". This keeps concurrent runs on different terminals from
            ' colliding.
            strTblPrevYear = "#PrevYear" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
            ' Row 1 set: savings (2) and current (3) accounts with status not 9 that were opened
            ' by the 11-year mark. Each must have no operation recorded after that mark, or no
            ' operation at all.
            sSql.Append(" select a.AcNo,a.basetype,am.clearbalance into " & strTblPrevYear)
            sSql.Append(" from Accounts a,AccountMaster am ")
            sSql.Append(" Where am.Acno=a.Acno and a.basetype in (2,3) and isnull(a.status,0)<>9 ")
            sSql.Append(" and a.openingDate <= '" & strFromDate & "'  ")
            sSql.Append(" and (am.LastOperationDate is null or am.LastOperationDate<='" & strFromDate & "') ")
            Me.ExecuteQuery(sSql.ToString, False, 180)

            strPrevYearFD = "#PrevYearFD" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
            sSql.Length = 0
            ' Deposit counterpart of row 1. It has no basetype filter, so any depositMaster
            ' account that is not closed and whose maturity is null or on or before the 11-year
            ' mark qualifies.
            sSql.Append(" select a.AcNo,a.basetype,am.depositamount into " & strPrevYearFD)
            sSql.Append(" from Accounts a,depositMaster am ")
            sSql.Append(" Where am.Acno=a.Acno and isnull(a.status,0)<>9 ")
            sSql.Append(" and a.openingDate <= '" & strFromDate & "'  ")
            sSql.Append(" and (am.maturityDate is null or am.maturityDate<='" & strFromDate & "') ")
            Me.ExecuteQuery(sSql.ToString, False, 180)

            Dr = DtFinal.NewRow
            Dr.Item("SrNo") = 1
            Dr.Item("Particulars") = "1. Balance B.F. from the Previous Year"
            dt = New DataTable()
            dt = Me.OpenDataTable("select * from " & strTblPrevYear, "", False)
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                ' Compute returns DBNull when no row matches the filter. Appending "" turns that
                ' into an empty string, and Val("") gives 0, so a base type with no accounts
                ' yields 0 rather than an error.
                Dr.Item("CATOTALACNO") = Val(dt.Compute("count(acno)", "basetype=3") & "")
                Dr.Item("CAOUTBAL") = Val(dt.Compute("sum(clearbalance)", "basetype=3") & "")
                Dr.Item("SATOTALACNO") = Val(dt.Compute("count(acno)", "basetype=2") & "")
                Dr.Item("SAOUTBAL") = Val(dt.Compute("sum(clearbalance)", "basetype=2") & "")
            Else
                Dr.Item("CATOTALACNO") = 0
                Dr.Item("CAOUTBAL") = 0
                Dr.Item("SATOTALACNO") = 0
                Dr.Item("SAOUTBAL") = 0
            End If
            dt = Me.OpenDataTable("select * from " & strPrevYearFD, "", False)
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                Dr.Item("FDTOTALACNO") = Val(dt.Compute("count(acno)", "") & "")
                Dr.Item("FDOUTBAL") = Val(dt.Compute("sum(depositamount)", "") & "")
            Else
                Dr.Item("FDTOTALACNO") = 0
                Dr.Item("FDOUTBAL") = 0
            End If
            DtFinal.Rows.Add(Dr)

            ' Row 2 set: accounts whose last operation falls after the 11-year mark and on or
            ' before the 10-year mark. These accounts reached ten years without operation during
            ' the year. A null LastOperationDate fails the > comparison in SQL, so this set never
            ' overlaps row 1's set.
            strTblCurMonth = "#CurrYear" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
            sSql.Length = 0
            sSql.Append(" select a.AcNo,a.basetype,am.clearbalance into " & strTblCurMonth)
            sSql.Append(" from Accounts a,AccountMaster am ")
            sSql.Append(" Where am.Acno=a.Acno and a.basetype in (2,3) and isnull(a.status,0)<>9 ")
            sSql.Append(" and a.openingDate <= '" & strLastDate & "'  ")
            sSql.Append(" and am.LastOperationDate > '" & strFromDate & "' and am.LastOperationDate <= '" & strLastDate & "' ")
            Me.ExecuteQuery(sSql.ToString, False, 180)

            strTblCurMonthFD = "#CurrYearFD" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
            sSql.Length = 0
            ' Deposit counterpart of row 2. It takes deposits whose maturity date falls inside the
            ' same one-year window ending ten years before pTrnDate.
            sSql.Append(" select a.AcNo,a.basetype,am.depositamount into " & strTblCurMonthFD)
            sSql.Append(" from Accounts a,depositMaster am ")
            sSql.Append(" Where am.Acno=a.Acno and isnull(a.status,0)<>9 ")
            sSql.Append(" and a.openingDate <= '" & strLastDate & "'  ")
            sSql.Append(" and am.maturityDate > '" & strFromDate & "' and am.maturityDate<='" & strLastDate & "' ")
            Me.ExecuteQuery(sSql.ToString, False, 180)

            Dr = DtFinal.NewRow
            Dr.Item("SrNo") = 2
            Dr.Item("Particulars") = "2. Additions during the Year"
            dt = Me.OpenDataTable("select * from " & strTblCurMonth, "", False)
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                Dr.Item("CATOTALACNO") = Val(dt.Compute("count(acno)", "basetype=3") & "")
                Dr.Item("CAOUTBAL") = Val(dt.Compute("sum(clearbalance)", "basetype=3") & "")
                Dr.Item("SATOTALACNO") = Val(dt.Compute("count(acno)", "basetype=2") & "")
                Dr.Item("SAOUTBAL") = Val(dt.Compute("sum(clearbalance)", "basetype=2") & "")
            Else
                Dr.Item("CATOTALACNO") = 0
                Dr.Item("CAOUTBAL") = 0
                Dr.Item("SATOTALACNO") = 0
                Dr.Item("SAOUTBAL") = 0
            End If
            dt = Me.OpenDataTable("select * from " & strTblCurMonthFD, "", False)
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                Dr.Item("FDTOTALACNO") = Val(dt.Compute("count(acno)", "") & "")
                Dr.Item("FDOUTBAL") = Val(dt.Compute("sum(depositamount)", "") & "")
            Else
                Dr.Item("FDTOTALACNO") = 0
                Dr.Item("FDOUTBAL") = 0
            End If
            DtFinal.Rows.Add(Dr)

            Dr = DtFinal.NewRow
            Dr.Item("SrNo") = 3
            Dr.Item("Particulars") = "3. TOTAL"
            ' Row 3 is row 1 plus row 2 in each column. Rows are read by index, so rows 1 and 2
            ' must be added first and in this order.
            Dr.Item("CATOTALACNO") = Val(DtFinal.Rows(0).Item("CATOTALACNO") & "") + Val(DtFinal.Rows(1).Item("CATOTALACNO") & "")
            Dr.Item("CAOUTBAL") = Val(DtFinal.Rows(0).Item("CAOUTBAL") & "") + Val(DtFinal.Rows(1).Item("CAOUTBAL") & "")
            Dr.Item("SATOTALACNO") = Val(DtFinal.Rows(0).Item("SATOTALACNO") & "") + Val(DtFinal.Rows(1).Item("SATOTALACNO") & "")
            Dr.Item("SAOUTBAL") = Val(DtFinal.Rows(0).Item("SAOUTBAL") & "") + Val(DtFinal.Rows(1).Item("SAOUTBAL") & "")
            Dr.Item("FDTOTALACNO") = Val(DtFinal.Rows(0).Item("FDTOTALACNO") & "") + Val(DtFinal.Rows(1).Item("FDTOTALACNO") & "")
            Dr.Item("FDOUTBAL") = Val(DtFinal.Rows(0).Item("FDOUTBAL") & "") + Val(DtFinal.Rows(1).Item("FDOUTBAL") & "")
            DtFinal.Rows.Add(Dr)
            ' The window now moves to the reporting year itself. dtLastDate becomes pTrnDate minus
            ' one year, and every later query covers dtLastDate plus one day through pTrnDate
            ' inclusive.
            ToDate = pTrnDate
            dtLastDate = ToDate.AddYears(-1)
            strFromDate = GetDateStringForSQL(dtLastDate, False)
            strLastDate = GetDateStringForSQL(ToDate, False)
            strAllTbl = "#ALLTbl" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
            sSql.Length = 0
            ' UNION drops duplicate rows across the four sets. Column names come from the first
            ' select, so in this table the deposit amount of FD rows sits under clearbalance, and
            ' rows 4 to 6 read it under that name.
            sSql.Append(" select * into " & strAllTbl & " from (select * from " & strTblPrevYear & " union select * from " & strPrevYearFD & " union select * from " & strTblCurMonth & " union select * from " & strTblCurMonthFD & ") a ")
            Me.ExecuteQuery(sSql.ToString, False, 180)

            ' Indexes the merged account list on acno, because every later query joins or filters
            ' on it by account number.
            Me.ExecuteQuery("Create index ix_" & strAllTbl & " on " & strAllTbl & " (acno) ", False, 180)

            Dim strBalTable = "#BalanceTbl" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
            sSql.Length = 0
            ' Copies only the reporting-year balance rows of accounts in the merged list. The
            ' queries for row 4 then look up balances in this smaller table.
            sSql.Append(" select * into " & strBalTable & " from balances where trndate between '" & GetDateStringForSQL(dtLastDate.AddDays(1), False) & "' and '" & strLastDate & "' and acno in (select acno from " & strAllTbl & ")")
            Me.ExecuteQuery(sSql.ToString, False, 180)

            Me.ExecuteQuery("Create index ix_" & strBalTable & " on " & strBalTable & " (acno,trndate) ", False, 180)


            ' This table collects twelve monthly transaction tables, restricted to accounts in the
            ' merged list.
            Dim strMainTable As String
            strMainTable = "#MonthlyTbl" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid

            Dim MonthCnt As Int16
            strCurrentMonth = ""
            sSql.Length = 0
            ' When the working date equals pTrnDate, the first month table is named from the
            ' previous day; otherwise it is named from pTrnDate itself.
            If workingdate = pTrnDate Then
                strCurrentMonth = GetTrnMonthTableName(pTrnDate.AddDays(-1), False)
            Else
                strCurrentMonth = GetTrnMonthTableName(pTrnDate, False)
            End If
            sSql.Append("select * into " & strMainTable & " from (select a.* from " & strCurrentMonth & " a inner join " & strAllTbl & " b on a.acno = b.acno ")
            MonthCnt = 1
            ' Do...Loop While runs the body before testing, so MonthCnt takes the values 1 to 11
            ' and adds eleven earlier month tables; with the first table that makes twelve. When
            ' the first table was named from the previous day, it can be the same table as
            ' AddMonths(-1), and UNION then removes the repeated rows.
            Do
                strCurrentMonth = GetTrnMonthTableName(pTrnDate.AddMonths(-MonthCnt), False)
                sSql.Append(" union select a.* from " & strCurrentMonth & " a inner join " & strAllTbl & " b on a.acno = b.acno ")
                MonthCnt = MonthCnt + 1
            Loop While MonthCnt <= 11
            sSql.Append(" ) a ")
            Me.ExecuteQuery(sSql.ToString, False, 180)

            ' The index matches the acno, trndate and type filters used by the queries for rows 4,
            ' 5 and 6.
            Me.ExecuteQuery("Create index ix_" & strMainTable & " on " & strMainTable & " (acno,trndate,type) ", False, 180)

            sSql.Length = 0
            ' Row 4, first part: merged-list accounts with any reporting-year transaction other
            ' than types 15 and 21, which rows 6 and 5 count instead. Each account's balance is
            ' its closing balance on pTrnDate from the balance table, else the opening balance of
            ' the first later row there, else its staged clearbalance, else 0. DISTINCT collapses
            ' the many transaction rows of one account to one row.
            sSql.Append(" select basetype,acno,sum(openingbalance) clearbalance from ( select distinct c.basetype,m.acno,  ")
            sSql.Append(" isnull((select top 1 closingbalance from " & strBalTable & " b where b.acno=c.acno and b.trndate='" & strLastDate & "' ), ")
            sSql.Append(" isnull((select top 1 openingbalance from " & strBalTable & " b where b.trndate>'" & strLastDate & "' ")
            sSql.Append(" and b.acno = c.acno order by b.trndate),isnull(c.clearbalance,0))) as openingbalance  ")
            sSql.Append(" from " & strMainTable & " m inner join " & strAllTbl & " c on m.acno = c.acno ")
            sSql.Append(" and trndate between '" & GetDateStringForSQL(dtLastDate.AddDays(1), False) & "' and '" & strLastDate & "' ")
            sSql.Append(" and m.type not in (15,21)) a group by basetype,acno ")
            dt = Me.OpenDataTable(sSql.ToString, "", False)
            Dr = DtFinal.NewRow
            Dr.Item("SrNo") = 4
            Dr.Item("Particulars") = "4. A/cs operated or closed during the Year"
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                Dr.Item("CATOTALACNO") = Val(dt.Compute("count(acno)", "basetype=3") & "")
                Dr.Item("CAOUTBAL") = Val(dt.Compute("sum(clearbalance)", "basetype=3") & "")
                Dr.Item("SATOTALACNO") = Val(dt.Compute("count(acno)", "basetype=2") & "")
                Dr.Item("SAOUTBAL") = Val(dt.Compute("sum(clearbalance)", "basetype=2") & "")
                Dr.Item("FDTOTALACNO") = Val(dt.Compute("count(acno)", "basetype=6") & "")
                Dr.Item("FDOUTBAL") = Val(dt.Compute("sum(clearbalance)", "basetype=6") & "")
            Else
                Dr.Item("CATOTALACNO") = 0
                Dr.Item("CAOUTBAL") = 0
                Dr.Item("SATOTALACNO") = 0
                Dr.Item("SAOUTBAL") = 0
                Dr.Item("FDTOTALACNO") = 0
                Dr.Item("FDOUTBAL") = 0
            End If
            ' Row 4, second part: merged-list accounts whose status in accounts is 0. Their counts
            ' and balances are computed with the same fallback chain and added onto the values
            ' from the first part.
            sSql.Length = 0
            sSql.Append(" select basetype,acno,sum(openingbalance) clearbalance from ( select c.basetype,m.acno,  ")
            sSql.Append(" isnull((select top 1 closingbalance from " & strBalTable & " b where b.acno=c.acno and b.trndate='" & strLastDate & "' ), ")
            sSql.Append(" isnull((select top 1 openingbalance from " & strBalTable & " b where b.trndate>'" & strLastDate & "' ")
            sSql.Append(" and b.acno = c.acno order by b.trndate),isnull(c.clearbalance,0))) as openingbalance  ")
            sSql.Append(" from accounts m inner join " & strAllTbl & " c on m.acno = c.acno ")
            sSql.Append(" and m.status = 0 ")
            sSql.Append(" ) a group by basetype,acno ")
            dt = Me.OpenDataTable(sSql.ToString, "", False)
            If dt.Rows.Count > 0 Then
                ' The first part sets every column in both of its branches, so these additions
                ' never start from DBNull. With Option Strict Off, the addition of an Object item
                ' and a Double is resolved at run time.
                Dr.Item("CATOTALACNO") = Dr.Item("CATOTALACNO") + Val(dt.Compute("count(acno)", "basetype=3") & "")
                Dr.Item("CAOUTBAL") = Dr.Item("CAOUTBAL") + Val(dt.Compute("sum(clearbalance)", "basetype=3") & "")
                Dr.Item("SATOTALACNO") = Dr.Item("SATOTALACNO") + Val(dt.Compute("count(acno)", "basetype=2") & "")
                Dr.Item("SAOUTBAL") = Dr.Item("SAOUTBAL") + Val(dt.Compute("sum(clearbalance)", "basetype=2") & "")
                Dr.Item("FDTOTALACNO") = Dr.Item("FDTOTALACNO") + Val(dt.Compute("count(acno)", "basetype=6") & "")
                Dr.Item("FDOUTBAL") = Dr.Item("FDOUTBAL") + Val(dt.Compute("sum(clearbalance)", "basetype=6") & "")
            End If
            DtFinal.Rows.Add(Dr)
            sSql.Length = 0
            ' Row 5: type 21 entries with crdr below 4 in the reporting year. Grouping by basetype
            ' and acno gives one row per account, so count(acno) in Compute counts accounts and
            ' sum(intamt) totals their interest.
            sSql.Append(" select c.basetype,m.acno,count(m.acno) totalAc,sum(amount) intamt  from  ")
            sSql.Append(" " & strMainTable & " m inner join " & strAllTbl & " c on m.acno = c.acno ")
            sSql.Append(" and trndate between '" & GetDateStringForSQL(dtLastDate.AddDays(1), False) & "' and '" & strLastDate & "' ")
            sSql.Append(" and m.type =21 and m.crdr < 4 ")
            sSql.Append(" group by c.basetype,m.acno ")
            dt = Me.OpenDataTable(sSql.ToString, "", False)
            Dr = DtFinal.NewRow
            Dr.Item("SrNo") = 5
            Dr.Item("Particulars") = "5. Interest credited to A/cs during the Year"
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                Dr.Item("CATOTALACNO") = Val(dt.Compute("count(acno)", "basetype=3") & "")
                Dr.Item("CAOUTBAL") = Val(dt.Compute("sum(intamt)", "basetype=3") & "")
                Dr.Item("SATOTALACNO") = Val(dt.Compute("count(acno)", "basetype=2") & "")
                Dr.Item("SAOUTBAL") = Val(dt.Compute("sum(intamt)", "basetype=2") & "")
                Dr.Item("FDTOTALACNO") = Val(dt.Compute("count(acno)", "basetype=6") & "")
                Dr.Item("FDOUTBAL") = Val(dt.Compute("sum(intamt)", "basetype=6") & "")
            Else
                Dr.Item("CATOTALACNO") = 0
                Dr.Item("CAOUTBAL") = 0
                Dr.Item("SATOTALACNO") = 0
                Dr.Item("SAOUTBAL") = 0
                Dr.Item("FDTOTALACNO") = 0
                Dr.Item("FDOUTBAL") = 0
            End If
            DtFinal.Rows.Add(Dr)

            sSql.Length = 0
            ' Row 6: type 15 entries in the reporting year, grouped the same way, so each account
            ' is counted once and chargesamt holds its total charges.
            sSql.Append(" select c.basetype,m.acno,count(m.acno) totalAc,sum(amount) chargesamt from  ")
            sSql.Append(" " & strMainTable & " m inner join " & strAllTbl & " c on m.acno = c.acno ")
            sSql.Append(" and trndate between '" & GetDateStringForSQL(dtLastDate.AddDays(1), False) & "' and '" & strLastDate & "' ")
            sSql.Append(" and m.type =15 ")
            sSql.Append(" group by c.basetype,m.acno ")
            dt = Me.OpenDataTable(sSql.ToString, "", True)
            Dr = DtFinal.NewRow
            Dr.Item("SrNo") = 6
            Dr.Item("Particulars") = "6. Incendential Charges levied during the Year"
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                Dr.Item("CATOTALACNO") = Val(dt.Compute("count(acno)", "basetype=3") & "")
                Dr.Item("CAOUTBAL") = Val(dt.Compute("sum(chargesamt)", "basetype=3") & "")
                Dr.Item("SATOTALACNO") = Val(dt.Compute("count(acno)", "basetype=2") & "")
                Dr.Item("SAOUTBAL") = Val(dt.Compute("sum(chargesamt)", "basetype=2") & "")
                Dr.Item("FDTOTALACNO") = Val(dt.Compute("count(acno)", "basetype=6") & "")
                Dr.Item("FDOUTBAL") = Val(dt.Compute("sum(chargesamt)", "basetype=6") & "")
            Else
                Dr.Item("CATOTALACNO") = 0
                Dr.Item("CAOUTBAL") = 0
                Dr.Item("SATOTALACNO") = 0
                Dr.Item("SAOUTBAL") = 0
                Dr.Item("FDTOTALACNO") = 0
                Dr.Item("FDOUTBAL") = 0
            End If
            DtFinal.Rows.Add(Dr)

            ' Rows are indexed from zero, so Rows(2) is row 3, Rows(3) row 4, Rows(4) row 5 and
            ' Rows(5) row 6. For example, CA counts of 50 (row 3), 10 (row 5), 8 (row 4) and 4
            ' (row 6) give 50+10-(8+4)=48.
            Dr = DtFinal.NewRow
            Dr.Item("SrNo") = 7
            Dr.Item("Particulars") = "7. TOTAL ((3+5)-(4+6))"
            Dr.Item("CATOTALACNO") = Val(DtFinal.Rows(2).Item("CATOTALACNO") & "") + Val(DtFinal.Rows(4).Item("CATOTALACNO") & "") - (Val(DtFinal.Rows(3).Item("CATOTALACNO") & "") + Val(DtFinal.Rows(5).Item("CATOTALACNO") & ""))
            Dr.Item("CAOUTBAL") = Val(DtFinal.Rows(2).Item("CAOUTBAL") & "") + Val(DtFinal.Rows(4).Item("CAOUTBAL") & "") - (Val(DtFinal.Rows(3).Item("CAOUTBAL") & "") + Val(DtFinal.Rows(5).Item("CAOUTBAL") & ""))
            Dr.Item("SATOTALACNO") = Val(DtFinal.Rows(2).Item("SATOTALACNO") & "") + Val(DtFinal.Rows(4).Item("SATOTALACNO") & "") - (Val(DtFinal.Rows(3).Item("SATOTALACNO") & "") + Val(DtFinal.Rows(5).Item("SATOTALACNO") & ""))
            Dr.Item("SAOUTBAL") = Val(DtFinal.Rows(2).Item("SAOUTBAL") & "") + Val(DtFinal.Rows(4).Item("SAOUTBAL") & "") - (Val(DtFinal.Rows(3).Item("SAOUTBAL") & "") + Val(DtFinal.Rows(5).Item("SAOUTBAL") & ""))
            Dr.Item("FDTOTALACNO") = Val(DtFinal.Rows(2).Item("FDTOTALACNO") & "") + Val(DtFinal.Rows(4).Item("FDTOTALACNO") & "") - (Val(DtFinal.Rows(3).Item("FDTOTALACNO") & "") + Val(DtFinal.Rows(5).Item("FDTOTALACNO") & ""))
            Dr.Item("FDOUTBAL") = Val(DtFinal.Rows(2).Item("FDOUTBAL") & "") + Val(DtFinal.Rows(4).Item("FDOUTBAL") & "") - (Val(DtFinal.Rows(3).Item("FDOUTBAL") & "") + Val(DtFinal.Rows(5).Item("FDOUTBAL") & ""))
            DtFinal.Rows.Add(Dr)
            ' If GetReport returns False, no data source or header text is set. blndata is still
            ' set True, and m_Report is returned as it is.
            If objReport.GetReport(ReportId.UnClaimedDepositForRBI, EnumClass.RptFileTypeEnum.CrystalReport, True) = True Then
                With objReport.m_Report.ReportDefinition
                    ' The first table of the report takes DtFinal, so the report's field names
                    ' have to match the column names defined at the top.
                    objReport.m_Report.Database.Tables(0).SetDataSource(DtFinal)
                    Dim BankTitle As String = ""
                    Dim objHeader As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.CBS, AppDomain.CurrentDomain.BaseDirectory)
                    ' The four header values are joined with no separator between them.
                    BankTitle = objHeader.ClientName1 + objHeader.State + objHeader.City + objHeader.ClientName2
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = BankTitle
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRptTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Return of Unclaimed Deposits in Branch Have Been Not Operated for 10 Years As On " & pTrnDate.ToString("dd MMMM yyyy")
                    ' With Option Strict Off, the Date is converted to text implicitly, using the
                    ' current culture's format.
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtWorkingDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = workingdate
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                End With
            End If
            blndata = True
            Return objReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnClaimedDeposit", gModuleName, True)
        End Try
    End Function
End Class
