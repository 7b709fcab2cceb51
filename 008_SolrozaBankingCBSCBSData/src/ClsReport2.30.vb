' Produces the recovery-in-NPA report: matching posted transactions are first copied into a
' per-run work table, then one aggregate query is built over that table and bound to Crystal
' report 9070. SelType and BaseType choose the query's columns and filters, and the optional
' interest details add a subreport. Helpers such as GetIsNullForSQL, GetDateStringForSQL and the
' DBType check let one code path emit SQL for both Oracle and SQL Server. The work table must
' exist before the report query runs, and the Finally block drops it on every exit path.
Imports System.Drawing.Printing.PrinterSettings
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.InfraData
Imports Solroza.Banking.CBS.Enums

Partial Public Class ClsReport2
    Inherits clsCommon


    ''' <summary>
    ''' Builds report 9070 from the transactions of a date and account range. Rows are copied into a
    ''' per-run work table first, and SelType picks one of four queries over it. blnData comes back
    ''' False with Nothing when report 9070 does not load or the query finds no rows, and True
    ''' otherwise.
    ''' </summary>
    Public Function GetRecoveryNPABal(ByRef blnData As Boolean, ByVal stAcno As Double, _
   ByVal EnAcno As Double, ByVal stAmt As Decimal, ByVal EnAmt As Decimal, ByVal stDate As Object, _
   ByVal EnDate As Object, ByVal pStatus As Integer, ByVal stNPADate As Object, _
   ByVal EnNPADate As Object, ByVal mworkingdate As Date, _
   ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal PAcStatus As String, ByVal BaseType As Integer, ByVal ConRenewDate As Date, _
   Optional ByVal SelType As Short = Enums.EnumClass.GLRPSELECTTYPE.SELALL, _
   Optional ByVal FNPA As Short = 0, Optional ByVal TNPA As Short = 0, Optional ByVal pShowInterestDetails As Boolean = False, _
   Optional ByVal pFromIntAppDate As Object = Nothing, Optional ByVal pToIntAppDate As Object = Nothing, Optional ByVal recoveryWithInDay As Short = 0) As ReportDocument

        ' Left as Nothing when the caller is the head-office branch; VB string concatenation turns
        ' Nothing into an empty string, so the branch filters then drop out of every query.
        Dim stBrCode As String
        Dim enBrCode As String
        ' Stays Nothing when pStatus is 0, so a zero status means no account-status filter at all.
        Dim stStatus As String
        ' Reused for three statements in turn: the work-table load, the report query, and the
        ' optional interest query. Setting Length to 0 resets it between them.
        Dim strSql As New System.Text.StringBuilder
        Dim RecoverACTable As New DataTable
        ' Starts empty so that, if an exception occurs before a name is assigned, the Finally
        ' block skips the drop.
        Dim TableName As String = ""
        Dim NpaDateCriteria As String = ""
        Dim strTitle As String = ""
        Dim CallReport As clsCallReport
        ' Filled only when pShowInterestDetails is True. The Finally block checks it for Nothing
        ' before disposing it.
        Dim dtblETIA7 As DataTable = Nothing
        Try

            ' For example, pStatus 2 yields "And <null-function>(a.Status,0) = 2". A null account
            ' status is compared as 0.
            If pStatus <> 0 Then stStatus = "And " & GetIsNullForSQL() & "(a.Status,0) = " & pStatus & ""
            ' Any branch other than HOBRANCHCODE is confined to its own data. stBrCode filters the
            ' report query's b.Code join; enBrCode filters the BranchCode column on the
            ' transaction and limit tables.
            If mbranchcode <> HOBRANCHCODE Then
                stBrCode = " and b.Code =  " & mbranchcode & ""
                enBrCode = " and BranchCode =  " & mbranchcode & ""
            End If
            ' On Oracle the work table is a real table, named NpaRec + hhmmssff + Int(Rnd*1000) +
            ' terminalid. At 10:15:30.45 with Rnd 0.1234 and terminal 7 that gives
            ' NpaRec101530451237. "hh" is a 12-hour clock, so the random part and terminal id are
            ' what keep runs apart, and any leftover table with the same name is dropped first.
            If DBType = DataBaseTypeEnum.Oracle Then
                TableName = "NpaRec" & Now.ToString("hhmmssff") & Int(Rnd() * 1000) & terminalid
                Call DropTableExist(TableName, True)
            Else
                ' On SQL Server the '#' prefix makes a connection-local temporary table. It is
                ' filled by SELECT ... INTO, which creates the table and loads it in one
                ' statement.
                TableName = "#NpaRecoveryTempTable" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
            End If

            CallReport = New clsCallReport
            ' The work table is created only after report 9070 loads. If the load fails, no table
            ' exists, but TableName is already set, so the Finally block still calls
            ' DropTableExist.
            If CallReport.GetReport(9070, RptFileTypeEnum.Report, True) Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' CREATE TABLE AS SELECT copies only rows with status 0, Authorised 1, type
                    ' below 26 and crdr below 4, inside the date and account range. The Oracle
                    ' path reads only MonthlyTransactions.
                    strSql.Append(" Create Table " & TableName & " AS select  Auto,Acno,TrnDate,Status,Authorised,Type,Crdr ,BranchCode,ChequeNumber,Amount ")
                    strSql.Append(" from MonthlyTransactions where trnDate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                    strSql.Append(" and  acno between " & stAcno & " and " & EnAcno & " ")
                    strSql.Append(" and status = 0 and Authorised = 1 and type < 26 and crdr < 4 " & enBrCode & " ")
                Else
                    ' Same column list and filters as the Oracle path, so every report query below
                    ' can treat the work table the same way.
                    strSql.Append(" select  Auto,Acno,TrnDate,Status,Authorised,Type,Crdr ,BranchCode,ChequeNumber,Amount  into  " & TableName & " ")
                    strSql.Append(" from MonthlyTransactions where trnDate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                    strSql.Append(" and  acno between " & stAcno & " and " & EnAcno & " ")

                    strSql.Append(" and status = 0 and Authorised = 1 and type < 26 and crdr < 4 " & enBrCode & " ")

                    ' When the range ends on the current working date, that day's rows in
                    ' dailytransactions are appended with UNION ALL. For example, EnDate equal to
                    ' mworkingdate of 31-Mar adds 31-Mar's daily rows. EnDate must convert with
                    ' CDate.
                    If CDate(EnDate) = mworkingdate Then
                        strSql.Append(" union all select  Auto,Acno,TrnDate,Status,Authorised,Type,Crdr ,BranchCode,ChequeNumber,Amount  ")
                        strSql.Append(" from dailytransactions where trnDate = '" & GetDateStringForSQL(mworkingdate, False) & "' ")
                        strSql.Append(" and  acno between " & stAcno & " and " & EnAcno & " ")

                        strSql.Append(" and status = 0 and Authorised = 1 and type < 26 and crdr < 4 " & enBrCode & " ")
                    End If
                End If

                ' Logs the exact SQL before it runs, so a failed load can be traced from the log.
                AddToLog("GetRecoveryNPABal", strSql.ToString)
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' The two engines differ only in the Boolean passed to ExecuteQuery.
                    ExecuteQuery(strSql.ToString, True, 180)
                Else
                    ExecuteQuery(strSql.ToString, False, 180)
                End If
                strSql.Length = 0
                ' SELOVERDUE builds its balance column from overdue figures instead of the account
                ' master's clear balance.
                If SelType = Enums.EnumClass.GLRPSELECTTYPE.SELOVERDUE Then
                    ' For every BaseType except 4, the overdue amount comes from one
                    ' OverDueHistory snapshot, and limit renewal dates are joined to that
                    ' snapshot.
                    If BaseType <> 4 Then

                        'Includes all kinds of advance loan type accounts.
                        NpaDateCriteria = " and am.npaCode  between " & FNPA & " and " & TNPA & " and (p.RenewalDate between '" & GetDateStringForSQL(stNPADate, False) & "' and '" & GetDateStringForSQL(EnNPADate, False) & "'  or " & GetIsNullForSQL() & "(odh.overdue,0) <> 0)"
                        strTitle = " Over Due "

                        Dim dtblMaxDate As New DataTable
                        Dim MinODDODDate As Date
                        ' Picks the latest snapshot on or before stDate. With snapshots on 28-Feb
                        ' and 31-Mar and stDate 15-Mar, the result is 28-Feb. MAX always returns
                        ' one row, so Rows(0) exists.
                        dtblMaxDate = OpenDataTable("Select Max(TrnDate) From OverDueHistory where TrnDate <= '" & GetDateStringForSQL(stDate, False) & "'", "", False)
                        ' MAX yields DBNull when no snapshot precedes stDate, so Date.MinValue
                        ' marks that case.
                        MinODDODDate = CDate(IIf(IsDBNull(dtblMaxDate.Rows(0).Item(0)), Date.MinValue, dtblMaxDate.Rows(0).Item(0)))
                        ' With no earlier snapshot, it falls back to a single snapshot after
                        ' stDate (TOP 1 or rownum < 2). If none exists either, the query below
                        ' runs against Date.MinValue.
                        If MinODDODDate = Date.MinValue Then
                            dtblMaxDate = New DataTable
                            If DBType = DataBaseTypeEnum.Oracle Then
                                dtblMaxDate = OpenDataTable("Select TrnDate From OverDueHistory where TrnDate > '" & GetDateStringForSQL(stDate, False) & "' and rownum < 2", "", False)
                            Else
                                dtblMaxDate = OpenDataTable("Select top 1 TrnDate From OverDueHistory where TrnDate > '" & GetDateStringForSQL(stDate, False) & "'", "", False)
                            End If
                            ' This non-aggregate query can return zero rows, so Rows.Count is
                            ' tested before Rows(0) is read.
                            MinODDODDate = CDate(If(dtblMaxDate.Rows.Count = 0 OrElse IsDBNull(dtblMaxDate.Rows(0).Item(0)), Date.MinValue, dtblMaxDate.Rows(0).Item(0)))
                        End If

                        ' ClearBalance here carries the snapshot's overdue amount. Amount is the
                        ' account's summed work-table amounts minus its outward returns. Because
                        ' owreturnamount sits outside SUM and in the GROUP BY, it is subtracted
                        ' once: 5000 + 3000 in transactions less 1000 in returns gives 7000. The
                        ' avg(0) and 0 columns keep the column set the report expects.
                        strSql.Append(" select ac.descr , m.Acno,a.Name, " & GetIsNullForSQL() & "(ODH.OverDue,0) as ClearBalance ,sum(m.amount) - " & GetIsNullForSQL() & "((ow.owreturnamount),0) as Amount,b.Code,at.alphacode,am.NpaDate," & GetIsNullForSQL() & "(am.InterestInd7,0) as NPAInterest,avg(0) DrInterest,avg(0) PenalInterest ,0 instalmentamount ")
                        ' Outward returns are pre-summed per account in the date and account
                        ' range. Each transaction row then joins at most one return row, and
                        ' transaction amounts are not multiplied.
                        strSql.Append(" from " & TableName & " m left outer join (select ow.acno, " & GetIsNullForSQL() & "(sum(amount),0) as owreturnamount from outwardreturn ow where ow.acno between " & stAcno & " and " & EnAcno & " and ow.TrnDate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  group by ow.acno) ow on m.acno = ow.acno , ")
                        strSql.Append(" AccountMaster am,Accounts a,BranchMaster b,AccountType at ,Accountstatus ac , OverDueHistory ODH ")
                        ' p holds each account's earliest renewal date among limit rows with
                        ' status not 9 and authorised = 0, sanctioned on or before stDate or with
                        ' no sanction date. Here it is joined to the OverDueHistory rows.
                        strSql.Append(" left outer join (Select acno,min(renewaldate) as RenewalDate from limitaccount where " & GetIsNullForSQL() & "(status,0)<>9 and authorised=0 and (SanctionDate is null or SanctionDate<= '" & GetDateStringForSQL(stDate, False) & "' ) " & enBrCode & "  group by acno) p on ODH.Acno = p.Acno   ")
                        ' Pins OverDueHistory to the single snapshot date chosen above, giving at
                        ' most one overdue row per account.
                        strSql.Append(" where m.acno = am.acno and m.acno = a.acno and am.acno = a.acno and a.actype = at.code  and ODH.Acno = m.Acno and ODH.TrnDate = '" & GetDateStringForSQL(MinODDODDate, False) & "'")
                        strSql.Append(" and m.crdr < 4 and " & GetIsNullForSQL() & "(m.Status,0) = 0 and m.Authorised = 1  ")
                        ' The amount range applies only when both bounds are above zero; a 0 in
                        ' either bound disables it. In this branch the range tests the absolute
                        ' overdue amount.
                        If EnAmt > 0 AndAlso stAmt > 0 Then
                            strSql.Append(" and " & GetIsNullForSQL() & "(abs(ODH.OverDue),0) between " & stAmt & " and  " & EnAmt & " ")
                        End If

                        strSql.Append(" and m.acno between " & stAcno & " and " & EnAcno & " ")
                        ' Accounts with status 9 stay only if their closingdate is on or after
                        ' stDate. A null status counts as not 9.
                        strSql.Append(" and m.type < 26 and (" & GetIsNullForSQL() & "(a.status,0)<>9 or (a.status = 9 and a.closingdate>='" & GetDateStringForSQL(stDate, False) & "'))   ")
                        strSql.Append(" and m.TrnDate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                        ' Keeps NPA codes FNPA..TNPA where the renewal date falls in the NPA date
                        ' range or the overdue is nonzero. With the defaults FNPA = TNPA = 0, only
                        ' NPA code 0 qualifies.
                        strSql.Append("  " & NpaDateCriteria & "  ")
                        ' Transaction, master and account rows must all belong to the same branch.
                        ' Status descriptions are limited to LangId EN-US, and only accounts of
                        ' the requested BaseType are kept.
                        strSql.Append(" and m.BranchCode = b.code and am.BranchCode = b.code and a.BranchCode = b.code " & _
                        " and ac.code = a.status and UPPER(ac.LangId) = 'EN-US' " & stBrCode & "  " & stStatus & "  and a.BaseType = " & BaseType & "  ")

                        strSql.Append(" group by ac.descr,m.Acno,a.Name,ODH.OverDue,b.Code,at.alphacode,am.NpaDate,am.InterestInd7,ow.owreturnamount Order By m.acno ")
                    Else
                        ' For BaseType 4 the renewal-date range is required, with no overdue
                        ' alternative. A missing limit row leaves p.RenewalDate null, and BETWEEN
                        ' rejects it, so such accounts drop out.
                        NpaDateCriteria = " and am.npaCode  between " & FNPA & " and " & TNPA & " and p.RenewalDate between '" & GetDateStringForSQL(stNPADate, False) & "' and '" & GetDateStringForSQL(EnNPADate, False) & "'"
                        strTitle = " Over Due "
                        ' Correlated subquery for the last closing balance on or before stDate;
                        ' ABS is applied in the select. With balances of -4000 on 10-Mar and -3500
                        ' on 14-Mar and stDate 15-Mar, ClearBalance is 3500.
                        Dim strLastBal As String = "(select top 1 closingbalance from balances where m.Acno= acno " & enBrCode & " and trndate <= '" & GetDateStringForSQL(stDate, False) & "' order by trndate desc)"
                        ' Oracle has no TOP, so KEEP (DENSE_RANK LAST ORDER BY trndate) takes the
                        ' closing balance of the latest date instead.
                        If DBType = DataBaseTypeEnum.Oracle Then strLastBal = "(select max(closingbalance) keep (dense_rank last order by trndate) from balances where m.Acno= acno " & enBrCode & " and trndate <= '" & GetDateStringForSQL(stDate, False) & "')"
                        strSql.Append(" select ac.descr , m.Acno,a.Name, abs(" & strLastBal & ")  as ClearBalance ,sum(m.amount) - " & GetIsNullForSQL() & "((ow.owreturnamount),0) as Amount,b.Code,at.alphacode,am.NpaDate," & GetIsNullForSQL() & "(am.InterestInd7,0) as NPAInterest,avg(0) DrInterest,avg(0) PenalInterest ,0 instalmentamount ")
                        strSql.Append(" from " & TableName & " m left outer join (select ow.acno, " & GetIsNullForSQL() & "(sum(amount),0) as owreturnamount from outwardreturn ow where ow.acno between " & stAcno & " and " & EnAcno & " and ow.TrnDate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'   group by ow.acno) ow on m.acno = ow.acno  ")

                        ' Here the limit renewal dates join directly to the work-table rows, since
                        ' this branch uses no OverDueHistory.
                        strSql.Append(" left outer join (Select acno,min(renewaldate) as RenewalDate from limitaccount where " & GetIsNullForSQL() & "(status,0)<>9 and authorised=0 and (SanctionDate is null or SanctionDate<= '" & GetDateStringForSQL(stDate, False) & "' ) " & enBrCode & "  group by acno) p on m.Acno = p.Acno , ")

                        strSql.Append(" AccountMaster am,Accounts a,BranchMaster b,AccountType at ,Accountstatus ac ")
                        strSql.Append(" where m.acno = am.acno and m.acno = a.acno and am.acno = a.acno and a.actype = at.code ")
                        strSql.Append(" and m.crdr < 4 and " & GetIsNullForSQL() & "(m.Status,0) = 0 and m.Authorised = 1  ")
                        'if account is closed,suspense account is not display.
                        strSql.Append(" and m.acno between " & stAcno & " and " & EnAcno & " ")
                        strSql.Append(" and m.type < 26 and (" & GetIsNullForSQL() & "(a.status,0)<>9 or (a.status = 9 and a.closingdate>='" & GetDateStringForSQL(stDate, False) & "'))   ")
                        strSql.Append(" and m.TrnDate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                        strSql.Append("  " & NpaDateCriteria & "  ")
                        strSql.Append(" and m.BranchCode = b.code and am.BranchCode = b.code and a.BranchCode = b.code " & _
                        " and ac.code = a.status and UPPER(ac.LangId) = 'EN-US' " & stBrCode & "  " & stStatus & "  and a.BaseType = " & BaseType & "  ")

                        ' ClearBalance is a per-row subquery, so it needs no GROUP BY entry.
                        strSql.Append(" group by ac.descr,m.Acno,a.Name,b.Code,at.alphacode,am.NpaDate,am.InterestInd7,ow.owreturnamount Order By m.acno ")
                    End If
                ElseIf SelType = Enums.EnumClass.GLRPSELECTTYPE.SELVALUEDATE Then
                    ' Value-date mode filters only on NPA code. The date window instead comes from
                    ' client query dates joined below.
                    NpaDateCriteria = " and am.npaCode  between " & FNPA & " and " & TNPA
                    strTitle = " Value Date "
                    ' The account master's clear balance is reported as is, and the amount range
                    ' below tests its absolute value.
                    strSql.Append(" select ac.descr , m.Acno,a.Name,am.ClearBalance as ClearBalance ,sum(m.amount) - " & GetIsNullForSQL() & "((ow.owreturnamount),0) as Amount,b.Code,at.alphacode,am.NpaDate," & GetIsNullForSQL() & "(am.InterestInd7,0) as NPAInterest,avg(0) DrInterest,avg(0) PenalInterest  ")
                    strSql.Append(" from " & TableName & " m left outer join (select ow.acno, " & GetIsNullForSQL() & "(sum(amount),0) as owreturnamount from outwardreturn ow where ow.acno between " & stAcno & " and " & EnAcno & " and ow.Trndate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  group by ow.acno) ow on m.acno = ow.acno , ")
                    ' ClientQueryMst joins in the query dates that bound which recoveries count.
                    strSql.Append(" AccountMaster am,Accounts a,BranchMaster b,AccountType at ,Accountstatus ac,ClientQueryMst CQ  ")
                    strSql.Append(" where m.acno = am.acno and m.acno = a.acno and am.acno = a.acno and a.actype = at.code  ")
                    strSql.Append(" and m.crdr < 4 and " & GetIsNullForSQL() & "(m.Status,0) = 0 and m.Authorised = 1  ")

                    If EnAmt > 0 AndAlso stAmt > 0 Then
                        strSql.Append(" and abs(am.clearBalance) >= " & stAmt & " and abs(am.clearbalance) <=" & EnAmt & " ")
                    End If
                    strSql.Append(" and m.acno between " & stAcno & " and " & EnAcno & " ")
                    strSql.Append(" and m.type < 26 and (" & GetIsNullForSQL() & "(a.status,0)<>9 or (a.status = 9 and a.closingdate>='" & GetDateStringForSQL(stDate, False) & "'))   ")
                    strSql.Append(" and m.TrnDate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                    strSql.Append("  " & NpaDateCriteria & "  ")
                    strSql.Append(" and m.BranchCode = b.code and am.BranchCode = b.code and a.BranchCode = b.code " & _
                    " and ac.code = a.status and UPPER(ac.LangId) = 'EN-US' " & stBrCode & "  " & stStatus & " ")
                    ' The recovery window ends recoveryWithInDay days after QueryDate. With
                    ' QueryDate 1-Mar and 7 days, transactions from 1-Mar to 8-Mar inclusive
                    ' count. The default of 0 allows only the query date itself.
                    Dim strQueryEnd As String = "dateadd(day," & recoveryWithInDay & ",QueryDate)"
                    ' Oracle adds days to a date with plain arithmetic instead of dateadd.
                    If DBType = DataBaseTypeEnum.Oracle Then strQueryEnd = "(QueryDate + " & recoveryWithInDay & ")"
                    ' Only client-query rows whose optionid, read as 0 when null, equals 3 open a
                    ' window. An account with several such rows can match once per row.
                    strSql.Append(" and m.acno =CQ.acno and " & GetIsNullForSQL() & "(optionid,0)=3 and m.TrnDate between QueryDate and " & strQueryEnd & "  and a.BaseType = " & BaseType & " ")

                    strSql.Append(" group by ac.descr,m.Acno,a.Name,am.ClearBalance,b.Code,at.alphacode,am.NpaDate,am.InterestInd7,ow.owreturnamount ")

                ElseIf SelType = Enums.EnumClass.GLRPSELECTTYPE.SELWITHOUT Then
                    '----------------------------------- Without Criteria ----------------------------------------

                    If BaseType = 4 Then
                        ' Without-criteria mode drops the NPA date range and keeps only the NPA
                        ' code range.
                        NpaDateCriteria = " and am.npaCode  between " & FNPA & " and " & TNPA & "  "
                        strTitle = " WithOut "

                        strSql.Append(" select ac.descr , m.Acno,a.Name,am.ClearBalance as ClearBalance ,sum(m.amount) - " & GetIsNullForSQL() & "((ow.owreturnamount),0) as Amount,b.Code,at.alphacode,am.NpaDate," & GetIsNullForSQL() & "(am.InterestInd7,0) as NPAInterest,0 instalmentamount ")
                        ' IntDet has one row per account, so AVG over that account's repeated
                        ' transaction rows returns the account's total. A DrInterest of 1200
                        ' joined to three rows averages to 1200, where SUM would give 3600.
                        If pShowInterestDetails = True Then strSql.Append(" ,avg(IntDet.DrInterest) DrInterest,avg(IntDet.PenalInterest) PenalInterest ") Else strSql.Append(" ,avg(0) DrInterest,avg(0) PenalInterest ")
                        strSql.Append(" from " & TableName & " m left outer join (select ow.acno,  " & GetIsNullForSQL() & "(sum(amount),0) as owreturnamount from outwardreturn ow where ow.acno between " & stAcno & " and " & EnAcno & " and ow.trndate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'   group by ow.acno) ow on m.acno = ow.acno  ")
                        ' Interest totals come from IntAppliedDetails between the two interest
                        ' application dates. The join is added only when interest details are
                        ' shown; otherwise the columns above are avg(0).
                        If pShowInterestDetails = True Then strSql.Append(" left outer join (SELECT AcNo,sum(DrInterest) DrInterest,sum(PenalInterest) PenalInterest FROM IntAppliedDetails  WHERE IntApplyDate BETWEEN '" & GetDateStringForSQL(pFromIntAppDate, False) & "' AND '" & GetDateStringForSQL(pToIntAppDate, False) & "' group by acno) IntDet on m.acno = IntDet.acno ")
                        ' The leading comma continues the comma-style FROM list after the outer
                        ' joins.
                        strSql.Append(" ,AccountMaster am,Accounts a,BranchMaster b,AccountType at ,Accountstatus ac ")
                        strSql.Append(" where m.acno = am.acno and m.acno = a.acno and am.acno = a.acno and a.actype = at.code  ")
                        strSql.Append(" and m.crdr < 4 and " & GetIsNullForSQL() & "(m.Status,0) = 0 and m.Authorised = 1  ")
                        If stAmt > 0 AndAlso EnAmt > 0 Then
                            strSql.Append(" and abs(am.clearBalance) >= " & stAmt & " and abs(am.clearbalance) <=" & EnAmt & " ")
                        End If
                        strSql.Append(" and m.acno between " & stAcno & " and " & EnAcno & " ")
                        strSql.Append(" and m.type < 26 and (" & GetIsNullForSQL() & "(a.status,0)<>9 or (a.status = 9 and a.closingdate>='" & GetDateStringForSQL(stDate, False) & "'))   ")
                        strSql.Append(" and m.TrnDate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                        strSql.Append("  " & NpaDateCriteria & "  ")
                        strSql.Append(" and m.BranchCode = b.code and am.BranchCode = b.code and a.BranchCode = b.code " & _
                            " and ac.code = a.status and UPPER(ac.LangId) = 'EN-US' " & stBrCode & "  " & stStatus & " and a.BaseType = " & BaseType & " ")

                        strSql.Append(" group by ac.descr,m.Acno,a.Name,am.ClearBalance,b.Code,at.alphacode,am.NpaDate,am.InterestInd7,ow.owreturnamount Order By m.acno ")

                    ElseIf BaseType = 5 Then

                        ' BaseType 5 adds LoanDetails for the instalment amount.
                        NpaDateCriteria = " and am.npaCode  between " & FNPA & " and " & TNPA & "  "
                        strTitle = " WithOut "
                        strSql.Append(" select ac.descr , m.Acno,a.Name,am.ClearBalance as ClearBalance ,sum(m.amount) - " & GetIsNullForSQL() & "((ow.owreturnamount),0) as Amount,b.Code,at.alphacode,am.NpaDate," & GetIsNullForSQL() & "(am.InterestInd7,0) as NPAInterest,p.instalmentamount ")
                        If pShowInterestDetails = True Then strSql.Append(" ,avg(IntDet.DrInterest) DrInterest,avg(IntDet.PenalInterest) PenalInterest ") Else strSql.Append(" ,avg(0) DrInterest,avg(0) PenalInterest ")
                        strSql.Append(" from " & TableName & " m left outer join (select ow.acno, " & GetIsNullForSQL() & "(sum(amount),0) as owreturnamount from outwardreturn ow where ow.acno between " & stAcno & " and " & EnAcno & " and ow.trndate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  group by ow.acno) ow on m.acno = ow.acno  ")
                        If pShowInterestDetails = True Then strSql.Append(" left outer join (SELECT AcNo,sum(DrInterest) DrInterest,sum(PenalInterest) PenalInterest FROM IntAppliedDetails  WHERE IntApplyDate BETWEEN '" & GetDateStringForSQL(pFromIntAppDate, False) & "' AND '" & GetDateStringForSQL(pToIntAppDate, False) & "' group by acno) IntDet on m.acno = IntDet.acno ")
                        ' LoanDetails is an inner join, so accounts with no LoanDetails row drop
                        ' out.
                        strSql.Append(" ,AccountMaster am,Accounts a,BranchMaster b,AccountType at ,Accountstatus ac , LoanDetails p ")
                        strSql.Append("  where m.acno =  p.acno and  m.acno = am.acno and m.acno = a.acno and am.acno = a.acno and a.actype = at.code  ")
                        strSql.Append(" and m.crdr < 4 and " & GetIsNullForSQL() & "(m.Status,0) = 0 and m.Authorised = 1  ")
                        If EnAmt > 0 AndAlso stAmt > 0 Then
                            strSql.Append(" and abs(am.clearBalance) >= " & stAmt & " and abs(am.clearbalance) <=" & EnAmt & " ")
                        End If

                        strSql.Append(" and m.acno between " & stAcno & " and " & EnAcno & " ")
                        strSql.Append(" and m.type < 26 and (" & GetIsNullForSQL() & "(a.status,0)<>9 or (a.status = 9 and a.closingdate>='" & GetDateStringForSQL(stDate, False) & "'))   ")
                        strSql.Append(" and m.TrnDate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                        strSql.Append("  " & NpaDateCriteria & "  ")
                        ' Keeps only loans whose Overdue5 is 0 or null.
                        strSql.Append(" and m.BranchCode = b.code and am.BranchCode = b.code and a.BranchCode = b.code " & _
                            " and ac.code = a.status and UPPER(ac.LangId) = 'EN-US' " & stBrCode & "  " & stStatus & " and a.BaseType = " & BaseType & " and " & GetIsNullForSQL() & "(p.Overdue5,0) = 0 ")

                        ' instalmentamount is selected unaggregated, so it must also appear in the
                        ' GROUP BY.
                        strSql.Append(" group by ac.descr,m.Acno,a.Name,am.ClearBalance,b.Code,at.alphacode,am.NpaDate,am.InterestInd7,ow.owreturnamount,p.instalmentamount Order By m.acno ")

                    End If

                Else

                    '----------------------------------- With Criteria ----------------------------------------
                    NpaDateCriteria = " and am.npaCode  between " & FNPA & " and " & TNPA & " and am.NpaDate between '" & GetDateStringForSQL(stNPADate, False) & "' and '" & GetDateStringForSQL(EnNPADate, False) & "'"
                    ' strTitle later fills the header text for every mode except SELOVERDUE.
                    strTitle = " With "

                    ' With-criteria mode keeps NPA codes in range whose NpaDate falls between
                    ' stNPADate and EnNPADate.
                    strSql.Append(" select ac.descr , m.Acno,a.Name,am.ClearBalance as ClearBalance ,sum(m.amount) - " & GetIsNullForSQL() & "((ow.owreturnamount),0) as Amount,b.Code,at.alphacode,am.NpaDate," & GetIsNullForSQL() & "(am.InterestInd7,0) as NPAInterest ")
                    If BaseType = 5 Then
                        ' Per-transaction principal, interest, penal and charge recoveries are
                        ' summed from trnloandetails. As-on loan figures and the account status
                        ' are wrapped in AVG because they are not in the GROUP BY.
                        strSql.Append(" , p.instalmentamount,sum(tld.recprinciple) recprinciple,sum(tld.recinterest) recinterest,sum(tld.recpenal) recpenal,sum(tld.reccharges) reccharges ")
                        strSql.Append(" ,avg(p.DuePrinciple) AsOnDuePrinciple,avg(p.RecPrinciple) as AsOnRecPrinciple,avg(p.DueInterest) as AsOnDueInterest, avg(p.RecInterest) as AsOnRecInterest,avg(a.status) status ")
                    Else
                        ' Other base types emit the same column names as the BaseType 5 case.
                        ' Average clear balance goes under AsOnRecPrinciple, and interestind7 +
                        ' penalinterestind7 under AsOnDueInterest.
                        strSql.Append(" ,0 instalmentamount,0 recprinciple,0 recinterest,0 recpenal,0 reccharges,0 AsOnDuePrinciple,avg(am.clearbalance) AsOnRecPrinciple,avg(am.interestind7 + am.penalinterestind7) AsOnDueInterest, 0 AsOnRecInterest,avg(a.status) status ")
                    End If

                    If pShowInterestDetails = True Then strSql.Append(" ,avg(IntDet.DrInterest) DrInterest,avg(IntDet.PenalInterest) PenalInterest ") Else strSql.Append(" ,avg(0) DrInterest,avg(0) PenalInterest ")
                    strSql.Append(" from " & TableName & " m left outer join (select ow.acno,  " & GetIsNullForSQL() & "(sum(amount),0) as owreturnamount from outwardreturn ow where ow.acno between " & stAcno & " and " & EnAcno & " and ow.trndate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'   group by ow.acno) ow on m.acno = ow.acno ")
                    If BaseType = 5 Then
                        ' Each work-table row matches its loan breakdown by account, auto =
                        ' dailyauto and trndate. Rows without a breakdown leave the recovery sums
                        ' null.
                        strSql.Append(" left outer join trnloandetails tld on m.acno = tld.acno and m.auto = tld.dailyauto and m.trndate = tld.trndate ")
                    End If
                    If pShowInterestDetails = True Then strSql.Append(" left outer join (SELECT AcNo,sum(DrInterest) DrInterest,sum(PenalInterest) PenalInterest FROM IntAppliedDetails  WHERE IntApplyDate BETWEEN '" & GetDateStringForSQL(pFromIntAppDate, False) & "' AND '" & GetDateStringForSQL(pToIntAppDate, False) & "' group by acno) IntDet on m.acno = IntDet.acno ")
                    strSql.Append(" ,AccountMaster am,Accounts a,BranchMaster b,AccountType at ,Accountstatus ac ")
                    ' The LoanDetails table and its join condition are added separately, each only
                    ' for BaseType 5.
                    If BaseType = 5 Then
                        strSql.Append(" , LoanDetails p ")
                    End If
                    strSql.Append(" where m.acno = am.acno and m.acno = a.acno and am.acno = a.acno and a.actype = at.code  ")
                    If BaseType = 5 Then
                        strSql.Append(" and m.acno = p.acno ")
                    End If
                    strSql.Append(" and m.crdr < 4 and " & GetIsNullForSQL() & "(m.Status,0) = 0 and m.Authorised = 1  ")
                    If stAmt > 0 AndAlso EnAmt > 0 Then
                        strSql.Append(" and abs(am.clearBalance) >= " & stAmt & " and abs(am.clearbalance) <=" & EnAmt & " ")
                    End If
                    strSql.Append(" and m.acno between " & stAcno & " and " & EnAcno & " ")
                    'if account is closed,suspense account is not display.
                    strSql.Append(" and m.type < 26 and (" & GetIsNullForSQL() & "(a.status,0)<>9 or (a.status = 9 and a.closingdate>='" & GetDateStringForSQL(stDate, False) & "'))   ")
                    strSql.Append(" and m.TrnDate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                    strSql.Append("  " & NpaDateCriteria & "  ")
                    strSql.Append(" and m.BranchCode = b.code and am.BranchCode = b.code and a.BranchCode = b.code " & _
                    " and ac.code = a.status and UPPER(ac.LangId) = 'EN-US' " & stBrCode & "  " & stStatus & " and a.BaseType = " & BaseType & " ")

                    strSql.Append(" group by ac.descr,m.Acno,a.Name,am.ClearBalance,b.Code,at.alphacode,am.NpaDate,am.InterestInd7,ow.owreturnamount ")
                    ' The GROUP BY gains instalmentamount only when the select includes it
                    ' unaggregated, for BaseType 5.
                    If BaseType = 5 Then
                        strSql.Append(" , p.instalmentamount")
                    End If
                    strSql.Append(" Order By m.acno  ")

                End If
                ' The chosen report query is logged before it runs, like the load statement.
                AddToLog("GetRecoveryNPABal", strSql.ToString)
                RecoverACTable = OpenDataTable(strSql.ToString, "", True)

                ' Returning here still runs the Finally block, so the work table is dropped even
                ' when no rows match.
                If RecoverACTable.Rows.Count = 0 Then blnData = False : Return Nothing
                strSql.Length = 0
                ' The subreport gets its own per-account IntAppliedDetails totals for the same
                ' interest dates. They are not limited to the account range, and are ordered by
                ' AcNo.
                If pShowInterestDetails = True Then
                    strSql.Append("SELECT AcNo,SUM(DrInterest) DrInterest,SUM(PenalInterest) PenalInterest FROM IntAppliedDetails ")
                    strSql.Append(" WHERE IntApplyDate BETWEEN '" & GetDateStringForSQL(pFromIntAppDate, False) & "' AND '" & GetDateStringForSQL(pToIntAppDate, False) & "'")
                    strSql.Append(" GROUP BY AcNo ORDER BY AcNo")
                    dtblETIA7 = OpenDataTable(strSql.ToString, "InterestDetails", True)
                    ' The subreport is located by its name, RecoveryNPABal_SubIntDetails, and its
                    ' first table is bound.
                    CallReport.m_Report.Subreports.Item("RecoveryNPABal_SubIntDetails").Database.Tables(0).SetDataSource(dtblETIA7)
                Else
                    ' Without interest details, the second section of DetailArea1 is suppressed.
                    CallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(1).SectionFormat.EnableSuppress = True
                End If
                ' The main table is bound after the subreport step, whichever way that step went.
                CallReport.m_Report.Database.Tables(0).SetDataSource(RecoverACTable)

                ' Failures while setting header texts are swallowed, so a report whose text
                ' objects differ is still returned with its data.
                Try
                    With CallReport.m_Report
                        If SelType = Enums.EnumClass.GLRPSELECTTYPE.SELOVERDUE Then
                            ' Header objects are found by name (Text14, text13, text16) in the
                            ' first section of PageHeaderArea1. SELOVERDUE uses its own fixed
                            ' title; the other modes insert strTitle, for example " With ".
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Recovery In NPA A/c With OverDue Starting Amount " & stAmt & " To Ending Amount " & EnAmt & "  Starting Date " & stDate & " to Ending Date " & EnDate & " As On Date " & mworkingdate & " And Account Status  As  " & PAcStatus & " "
                        Else
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Recovery In   " & strTitle & "  NPA A/c With Balance  OutStanding  Starting Amount " & stAmt & " To Ending Amount " & EnAmt & "  Starting Date " & stDate & " to Ending Date " & EnDate & " As On Date " & mworkingdate & " And Account Status  As  " & PAcStatus & " "
                        End If
                        ' The common report header is taken from gStrRepHeader.
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                        'Displaying user name on the report
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid


                    End With
                Catch ex As Exception
                End Try
            Else
                ' Reached only when report 9070 did not load.
                blnData = False
                Return Nothing
            End If
            blnData = True
            ' The caller receives the ReportDocument itself. Setting CallReport to Nothing in the
            ' Finally block clears only the local reference.
            GetRecoveryNPABal = CallReport.m_Report
        Catch ex As Exception
            ' Any failure is rethrown as the exception built by LANVOVEXError, tagged with the
            ' method name and g_modName, after the Finally block has run.
            Throw LANVOVEXError(ex, "GetRecoveryNPABal", g_modName, True)
        Finally
            ' Runs on success, empty result, report-load failure and exception alike, so no work
            ' table outlives the call.
            If TableName.Trim <> "" Then Call DropTableExist(TableName, True)
            CallReport = Nothing
            strSql = Nothing
            ' Clears and disposes the interest table once it has been handed to the subreport with
            ' SetDataSource.
            If dtblETIA7 IsNot Nothing Then dtblETIA7.Clear() : dtblETIA7.Dispose() : dtblETIA7 = Nothing
        End Try
    End Function
 
End Class
