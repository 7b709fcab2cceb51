' Builds a loan-term and account-type statement over a date range and returns it as a Crystal
' Reports document bound to the query result. The single function composes one SQL string in a
' StringBuilder and branches three ways. It branches on the database type, with Oracle using a
' WITH clause and ROWNUM while the other dialect uses TOP. It branches on mGroupby, giving one row
' per account type or one row per account. It branches on whether the range ends on the working
' date, in which case monthly figures are unioned with daily transactions and re-aggregated. After
' the query runs, an empty result clears blnData and returns Nothing; otherwise a report template
' is loaded through clsCallReport, its header and section visibility are set, and the table
' becomes its data source.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Text

Partial Public Class clsReport5
    Inherits clsCommon

#Region "GL Stmt of Accts"

    ''' <summary>
    ''' blnData is an output flag: it is set False when the query returns no rows and True when a
    ''' report is returned. When the report template fails to load, Nothing is returned and blnData
    ''' keeps the value the caller passed in. mGroupby = 1 produces per-type totals and any other
    ''' value produces per-account rows. mDetSumm is echoed into every row and also decides whether
    ''' the detail sections are shown.
    ''' </summary>
    Public Function GetEVBEFENBorrAdvStatement(ByRef blnData As Boolean, ByVal mFromAcType As Integer, ByVal mToAcType As Integer, _
ByVal mFromTerm As Integer, ByVal mToTerm As Integer, ByVal mFromDate As Date, _
           ByVal mToDate As Date, ByVal mWorkingDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mProgId As Integer, ByVal mDetSumm As Short, ByVal mGroupby As Short) As ReportDocument
        Dim dt As DataTable = Nothing
        Dim rptMain As ReportDocument = Nothing
        ' The same builder is reused; setting Length to 0 empties it before each query is
        ' composed.
        Dim sqlStr As New StringBuilder
        ' Holds the finished first query so it can be wrapped as a derived table when the range
        ' ends on the working date.
        Dim curTrnStr As String
        Dim objReport As New clsCallReport

        Try
            ' The summary branch returns one row per account type, so balances and transaction
            ' sums are aggregated over all accounts of that type.
            If mGroupby = 1 Then
                sqlStr.Length = 0
                ' On Oracle, inline1 lists Balances rows dated on or after mFromDate in date
                ' order; the opening-balance lookups below take its first row per account with
                ' ROWNUM < 2.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    sqlStr.Append("with inline1 as (SELECT acno,openingbalance " & _
                            "FROM balances WHERE trndate >= '" & GetDateStringForSQL(mFromDate, False) & "' " & _
                            "ORDER BY trndate)")
                End If
                ' GroupBy and DetSumm are literal values repeated in every row so the report
                ' template can read the caller's choices from the data.
                sqlStr.Append("select " & mGroupby & " as GroupBy ,")
                sqlStr.Append(mDetSumm & " as DetSumm ,")
                sqlStr.Append("at.code,at.alphacode,at.accountname,")
                ' A missing renewal count is reported as 999 rather than null.
                sqlStr.Append(GetIsNullForSQL() & "(NoofAutomaticRenewal,999) as NoofAutomaticRenewal ,")
                sqlStr.Append("at.loanterm,")
                sqlStr.Append(GetIsNullForSQL() & "(at.isborrowertype,0) as isborrowertype, ")
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Picks a single LoanTerm description per type; ROWNUM < 2 on Oracle plays the
                    ' part of TOP 1 in the other branch.
                    sqlStr.Append(" (Select Descr From LoanTerm where Code = at.LoanTerm and rownum<2) as LoanTermDescr, ")
                Else
                    sqlStr.Append(" (Select top 1 Descr From LoanTerm where Code = at.LoanTerm) as LoanTermDescr, ")
                End If
                ' Credit sums MonthlyTrnView amounts in the inclusive date range with crdr below
                ' 4, status 0 and type below 26, matched on the account type. The null wrapper
                ' turns a type with no postings into 0.
                sqlStr.Append(" " & GetIsNullForSQL() & "((select Sum(amount) from MonthlyTrnView " & _
                            "where " & "trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & _
                            GetDateStringForSQL(mToDate, False) & "' " & _
                            "and crdr < 4 and status = 0 and type < 26 And actype = at.Code),0) as Credit  ,")
                ' Debit uses the same filters as Credit except that crdr must be above 3.
                sqlStr.Append(" " & GetIsNullForSQL() & "((select Sum(amount) from MonthlyTrnView " & _
                            "where " & "trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & _
                            GetDateStringForSQL(mToDate, False) & "' " & _
                            " and crdr >3 and status = 0 and type < 26 And actype = at.Code ),0) as Debit,  ")

                ' Adds up the per-account opening balances from derived table g for every account
                ' of the type.
                sqlStr.Append(" " & GetIsNullForSQL() & "(sum(G.Bal),0) as Openingbalance ")

                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Derived table g gives each account its opening balance from the earliest
                    ' Balances row dated on or after mFromDate, falling back to the account's own
                    ' OpeningBalance. For example, with rows dated the 5th and 20th and mFromDate
                    ' on the 10th, the 20th's row is used. If mFromDate falls after every row,
                    ' accounts.OpeningBalance is used.
                    sqlStr.Append(" from (SELECT NVL ((SELECT inline1.openingbalance FROM inline1 " & _
 " WHERE inline1.acno = a.acno  AND ROWNUM < 2),a.openingbalance) as  bal, ")
                Else
                    ' The TOP 1 with ORDER BY TrnDate picks the earliest qualifying Balances row,
                    ' matching the Oracle lookup through inline1.
                    sqlStr.Append(" from (select isnull((Select Top 1 bl.OpeningBalance From Balances bl where " & _
                        " bl.Acno= a.acno  and bl.trndate >='" & GetDateStringForSQL(mFromDate, False) & "' " & _
                        "Order By TrnDate),a.OpeningBalance) as bal , " & _
                                    " ")
                End If

                ' The outer filter requires a matching currency, base type 5, and loan term and
                ' type code within the inclusive caller ranges. isborrowertype must be 0 when
                ' mProgId is 79279 and 1 otherwise.
                sqlStr.Append(" a.acno " & _
                        " from accounts a ,accounttype at " & _
                        "where " & _
                        " a.actype = at.code  " & " ) g ,accounttype at, accounts a " & _
                        " where a.actype =  at.code and a.currencycode=at.currencycode and a.acno = g.acno and at.loanterm between " & mFromTerm & " And " & mToTerm & " and at.basetype = 5 And at.code Between " & _
                        mFromAcType & " and " & mToAcType & " and " & GetIsNullForSQL() & "(isborrowertype,0) = " & IIf(mProgId = 79279, 0, 1))

                ' This pairs with the isborrowertype test: for 79279, borroweractype must be
                ' non-zero; for any other program it must be 0 or null.
                If mProgId = 79279 Then
                    sqlStr.Append(" and " & GetIsNullForSQL() & "(borroweractype,0) <> 0 ")
                Else
                    sqlStr.Append(" and " & GetIsNullForSQL() & "(borroweractype,0) = 0 ")
                End If

                ' Every non-aggregated column of the select is listed here. LoanTermDescr depends
                ' only on the grouped at.LoanTerm, so it does not need listing.
                sqlStr.Append(" group by at.code,at.alphacode,at.accountname,at.loanterm,at.isborrowertype,at.NoofAutomaticRenewal ")

                ' When the range ends on the working date, the query becomes the first half of a
                ' UNION ALL whose second half reads dailytransactions. The two halves are then
                ' summed per type.
                If mToDate = mWorkingDate Then
                    curTrnStr = sqlStr.ToString
                    sqlStr.Length = 0
                    sqlStr.Append("Select " & mGroupby & " as GroupBy ,")
                    ' Credit and Debit are added across both halves. Openingbalance takes max
                    ' because both halves compute the same opening balance: a type with 1000 in
                    ' each half reports 1000, where a sum would give 2000.
                    sqlStr.Append(mDetSumm & " as DetSumm,code,Alphacode, Accountname," & GetIsNullForSQL() & "(NoofAutomaticRenewal,999) as NoofAutomaticRenewal , LoanTerm, " & GetIsNullForSQL() & "(isborrowertype,0) as isborrowertype, LoanTermDescr, " & _
                       "Sum(Credit) as Credit, Sum(Debit) as Debit, max(Openingbalance) as Openingbalance From ( " & curTrnStr)
                    sqlStr.Append(" union all " & _
                       "select " & mGroupby & " as GroupBy ,")
                    ' NoofAutomaticRenewal and isborrowertype are left raw here; the outer select
                    ' applies the same null defaults to both halves.
                    sqlStr.Append(mDetSumm & " as DetSumm,at.code,at.alphacode,at.accountname,at.NoofAutomaticRenewal,at.loanterm,at.isborrowertype, ")

                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        sqlStr.Append(" (Select Descr From LoanTerm where Code = at.LoanTerm and rownum<2) as LoanTermDescr, ")
                    Else
                        sqlStr.Append(" (Select top 1 Descr From LoanTerm where Code = at.LoanTerm) as LoanTermDescr, ")
                    End If

                    ' Same Credit rule as the monthly half, but summed from dailytransactions for
                    ' the same date range.
                    sqlStr.Append(" " & GetIsNullForSQL() & "((select Sum(amount) from dailytransactions " & _
                                "where " & "trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & _
                                GetDateStringForSQL(mToDate, False) & "' " & _
                                "and crdr < 4 and status = 0 and type < 26 And actype = at.Code),0) as Credit  ,")
                    sqlStr.Append(" " & GetIsNullForSQL() & "((select Sum(amount) from dailytransactions " & _
                               "where " & "trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & _
                               GetDateStringForSQL(mToDate, False) & "' " & _
                               " and crdr >3 and status = 0 and type < 26 And actype = at.Code ),0) as Debit, ")

                    ' No null wrapper is applied here; the outer max ignores nulls and the outer
                    ' filter treats a null as 0.
                    sqlStr.Append(" sum(G.Bal) as Openingbalance ")

                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        sqlStr.Append(" from (SELECT NVL ((SELECT inline1.openingbalance FROM inline1 " & _
 " WHERE inline1.acno = a.acno  AND ROWNUM < 2),a.openingbalance) as  bal, ")
                    Else
                        sqlStr.Append(" from (select isnull((Select Top 1 bl.OpeningBalance From Balances bl where " & _
                            " bl.Acno= a.acno  and bl.trndate >='" & GetDateStringForSQL(mFromDate, False) & "' " & _
                            "Order By TrnDate),a.OpeningBalance) as bal , " & _
                                        " ")
                    End If

                    sqlStr.Append(" a.acno " & _
                            " from accounts a ,accounttype at " & _
                            "where " & _
                          " a.actype = at.code  " & " ) g ,accounttype at, accounts a " & _
                          " where a.actype =  at.code and a.currencycode=at.currencycode and a.acno = g.acno and at.loanterm between " & mFromTerm & " And " & mToTerm & " and at.basetype = 5 And at.code Between " & _
                          mFromAcType & " and " & mToAcType & " and " & GetIsNullForSQL() & "(isborrowertype,0) = " & IIf(mProgId = 79279, 0, 1))

                    If mProgId = 79279 Then
                        sqlStr.Append(" and " & GetIsNullForSQL() & "(borroweractype,0) <> 0 ")
                    Else
                        sqlStr.Append(" and " & GetIsNullForSQL() & "(borroweractype,0) = 0 ")
                    End If

                    sqlStr.Append(" group by at.code,at.alphacode,at.accountname,at.loanterm,at.isborrowertype,at.NoofAutomaticRenewal")
                    ' Closes the union as derived table at. The filter drops any half-row whose
                    ' credit, debit and opening balance are all zero or null, before the per-type
                    ' regrouping.
                    sqlStr.Append(") at where (" & GetIsNullForSQL() & "(Credit,0)<>0 or " & GetIsNullForSQL() & "(Debit,0)<>0 or " & _
                                  GetIsNullForSQL() & "(Openingbalance ,0)<>0) ")
                    ' Regroups the union rows so each account type appears once with the combined
                    ' totals.
                    sqlStr.Append(" group by at.accountname,at.Alphacode, at.code, at.loanterm, at.isborrowertype , at.LoanTermDescr,at.NoofAutomaticRenewal")
                End If

                ' The alias at names the derived table in the working-date case and the
                ' accounttype table otherwise, so this ordering fits both query shapes.
                sqlStr.Append(" Order By at.LoanTerm, at.Code")

                ' Runs the composed query; the result feeds the empty check and later the report
                ' data source.
                dt = OpenDataTable(sqlStr.ToString, dt, "", True)

                ' An empty result yields no report, and the caller learns this through blnData =
                ' False.
                If dt.Rows.Count <= 0 Then
                    blnData = False
                    Return Nothing
                End If

                ' Template 10154 is the per-type layout. Any other outcome from GetReport returns
                ' Nothing without touching blnData.
                If objReport.GetReport(10154, Enums.EnumClass.RptFileTypeEnum.File, True) = True Then
                    ' Header texts are set inside their own Try, so a missing or renamed text
                    ' object is ignored and the report is still returned.
                    Try
                        CType(objReport.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                        CType(objReport.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId

                        ' The printed system date comes from the machine clock, not from
                        ' mWorkingDate.
                        CType(objReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Date.Today.ToString("dd/MM/yyyy")
                        ' The title changes with mProgId: 79279 prints an Advance Statement and
                        ' anything else a Borrowing Statement, both showing the date range as
                        ' dd/MM/yyyy.
                        If mProgId = 79279 Then
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Term Wise / Type Wise Advance Statement From Date : " & mFromDate.ToString("dd/MM/yyyy") & _
                             " To : " & mToDate.ToString("dd/MM/yyyy")
                        Else
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Term Wise / Type Wise Borrowing Statement From Date : " & mFromDate.ToString("dd/MM/yyyy") & _
                             " To : " & mToDate.ToString("dd/MM/yyyy")
                        End If
                    Catch ex As Exception

                    End Try

                    Try
                        ' mDetSumm = 1 shows the detail and group header sections. Any other value
                        ' suppresses them, leaving only the remaining summary sections visible.
                        If mDetSumm = 1 Then
                            objReport.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                            objReport.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                        Else
                            objReport.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                            objReport.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                        End If

                    Catch ex As Exception

                    End Try
                Else
                    Return Nothing
                End If
            Else
                ' The per-account branch returns one row per account with its name and interest
                ' rate, using the same balance and transaction rules applied at account level.
                sqlStr.Length = 0
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Besides inline1, Oracle also gets inline2, which holds type-2 rates from
                    ' IntRateMaster ordered by auto descending.
                    sqlStr.Append("with inline1 as (SELECT acno,openingbalance " & _
                 "FROM balances WHERE trndate >= '" & GetDateStringForSQL(mFromDate, False) & "' " & _
                 "ORDER BY trndate),  inline2 as (SELECT acno,rate1 FROM IntRateMaster WHERE RateType=2 order by auto desc) ")
                End If

                sqlStr.Append("select " & mGroupby & " as GroupBy ,")
                ' acno and name are added so each account becomes its own row.
                sqlStr.Append(mDetSumm & " as DetSumm,a.acno,a.name,at.code,at.alphacode,at.accountname,")
                sqlStr.Append(GetIsNullForSQL() & "(NoofAutomaticRenewal,999) as NoofAutomaticRenewal ,")
                sqlStr.Append("at.loanterm,")
                sqlStr.Append(GetIsNullForSQL() & "(at.isborrowertype,0) as isborrowertype, ")
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' On Oracle, Rate is the first inline2 row for the account, with no date
                    ' condition.
                    sqlStr.Append(" (Select Descr From LoanTerm where Code = at.LoanTerm and rownum<2) as LoanTermDescr,  (select Rate1 from inline2 where inline2.AcNo=A.AcNo and rownum<2) as Rate, ")
                Else
                    ' In the other dialect, Rate is the type-2 entry with the highest auto whose
                    ' starting and ending dates enclose mFromDate; it is null when no entry covers
                    ' that date.
                    sqlStr.Append(" (Select top 1 Descr From LoanTerm where Code = at.LoanTerm) as LoanTermDescr,  (select top 1 Rate1 from IntRateMaster where AcNo=A.AcNo and RateType=2 and '" & GetDateStringForSQL(mFromDate, False) & "' between startingdate and endingdate order by auto desc) as Rate, ")
                End If
                ' Credit and Debit are matched on the account number here, where the summary
                ' branch matches on the account type.
                sqlStr.Append(" " & GetIsNullForSQL() & "((select Sum(amount) from MonthlyTrnView " & _
                "where " & "trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & _
                GetDateStringForSQL(mToDate, False) & "' " & _
                "and crdr < 4 and status = 0 and type < 26 And acno = a.acno),0) as Credit ,")
                sqlStr.Append(" " & GetIsNullForSQL() & "((select Sum(amount) from MonthlyTrnView " & _
           "where " & "trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & _
           GetDateStringForSQL(mToDate, False) & "' " & _
           " and crdr >3 and status = 0 and type < 26 and acno = a.acno),0) as Debit, " _
   )

                ' Each account uses its own opening balance from g; a null becomes 0.
                sqlStr.Append(" " & GetIsNullForSQL() & "(g.bal,0) as Openingbalance ")

                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    sqlStr.Append(" from (SELECT NVL ((SELECT inline1.openingbalance FROM inline1 " & _
                   " WHERE inline1.acno = a.acno  AND ROWNUM < 2),a.openingbalance) as  bal, ")
                Else
                    sqlStr.Append(" from (select isnull((Select Top 1 bl.OpeningBalance From Balances bl where " & _
                   " bl.Acno= a.acno  and bl.trndate >='" & GetDateStringForSQL(mFromDate, False) & "' " & _
                   "Order By TrnDate),a.OpeningBalance) as bal , " & _
        " ")
                End If

                ' Same filters as the summary branch, written in a different order.
                sqlStr.Append(" a.acno " & _
                " from accounts a ,accounttype at " & _
                "where " & _
                " a.actype = at.code  " & " ) g ,accounttype at, accounts a " & _
                " where a.actype =  at.code and a.currencycode=at.currencycode and a.acno = g.acno " & _
                " and at.basetype = 5 And at.code Between " & _
                mFromAcType & " and " & mToAcType & " and at.loanterm between " & mFromTerm & " And " & mToTerm & " and " & GetIsNullForSQL() & "(isborrowertype,0) = " & IIf(mProgId = 79279, 0, 1))

                ' Repeats the program-dependent borroweractype rule used in the summary branch.
                If mProgId = 79279 Then
                    sqlStr.Append(" and " & GetIsNullForSQL() & "(borroweractype,0) <> 0 ")
                Else
                    sqlStr.Append(" and " & GetIsNullForSQL() & "(borroweractype,0) = 0 ")
                End If

                ' Grouping on a.acno, a.name and g.bal keeps one row per account, with its opening
                ' balance carried through unchanged.
                sqlStr.Append(" group by at.code,at.alphacode,at.accountname,at.loanterm,at.isborrowertype,a.acno,a.name,g.bal,at.NoofAutomaticRenewal")

                ' Same working-date union as the summary branch, but with per-account rows.
                If mToDate = mWorkingDate Then
                    curTrnStr = sqlStr.ToString
                    sqlStr.Length = 0
                    sqlStr.Append("Select " & mGroupby & " as GroupBy ,")
                    ' Rate and Openingbalance use max because both halves yield the same value per
                    ' account; Credit and Debit are summed across the monthly and daily halves.
                    sqlStr.Append(mDetSumm & " as DetSumm,acno,name,code,Alphacode, Accountname," & GetIsNullForSQL() & "(NoofAutomaticRenewal,999) as NoofAutomaticRenewal , LoanTerm, " & GetIsNullForSQL() & "(isborrowertype,0) as isborrowertype, LoanTermDescr, " & _
                       "max(Rate) as Rate,Sum(Credit) as Credit, Sum(Debit) as Debit, max(Openingbalance) as Openingbalance From ( " & curTrnStr)
                    sqlStr.Append(" union all  " & _
                       "select " & mGroupby & " as GroupBy ,")
                    sqlStr.Append(mDetSumm & " as DetSumm,a.acno,a.name,at.code,at.alphacode,at.accountname,at.NoofAutomaticRenewal,at.loanterm,at.isborrowertype,  ")

                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        ' This half reads IntRateMaster directly through a nested ordered subquery
                        ' with ROWNUM < 2 instead of inline2, still with no date condition.
                        sqlStr.Append(" (Select Descr From LoanTerm where Code = at.LoanTerm and rownum<2) as LoanTermDescr,  (select Rate1 from (select Rate1 from IntRateMaster where AcNo=A.AcNo and RateType=2 order by auto desc) where rownum<2) as Rate, ")
                    Else
                        ' Same date-bounded rate rule as the first half, so both halves agree and
                        ' max returns that rate.
                        sqlStr.Append(" (Select top 1 Descr From LoanTerm where Code = at.LoanTerm) as LoanTermDescr,  (select top 1 Rate1 from IntRateMaster where AcNo=A.AcNo and RateType=2 and '" & GetDateStringForSQL(mFromDate, False) & "' between startingdate and endingdate order by auto desc) as Rate, ")
                    End If

                    ' Daily Credit for the account over the same inclusive range.
                    sqlStr.Append(" " & GetIsNullForSQL() & "((select Sum(amount) from dailytransactions " & _
           "where " & "trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & _
           GetDateStringForSQL(mToDate, False) & "' " & _
           "and crdr < 4 and status = 0 and type < 26 And acno = a.acno),0) as Credit ,")
                    sqlStr.Append(" " & GetIsNullForSQL() & "((select Sum(amount) from dailytransactions " & _
                       "where " & "trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & _
                       GetDateStringForSQL(mToDate, False) & "' " & _
                       " and crdr >3 and status = 0 and type < 26 And acno = a.acno ),0) as Debit, " _
           )

                    ' The null wrapper means the outer max sees 0 rather than null when no balance
                    ' exists.
                    sqlStr.Append(" " & GetIsNullForSQL() & "(G.Bal,0) as Openingbalance ")

                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        sqlStr.Append(" from (SELECT NVL ((SELECT inline1.openingbalance FROM inline1 " & _
                       " WHERE inline1.acno = a.acno  AND ROWNUM < 2),a.openingbalance) as  bal, ")
                    Else
                        sqlStr.Append(" from (select isnull((Select Top 1 bl.OpeningBalance From Balances bl where " & _
                       " bl.Acno= a.acno  and bl.trndate >='" & GetDateStringForSQL(mFromDate, False) & "' " & _
                       "Order By TrnDate),a.OpeningBalance) as bal , " & _
            " ")
                    End If

                    sqlStr.Append(" a.acno " & _
                   " from accounts a ,accounttype at " & _
                   "where " & _
                   " a.actype = at.code  " & " ) g ,accounttype at,accounts a " & _
                   " where a.acno = g.acno and a.actype =  at.code and a.currencycode=at.currencycode " & _
                   " and at.basetype = 5 And at.code Between " & _
                   mFromAcType & " and " & mToAcType & " and at.loanterm between " & mFromTerm & " And " & mToTerm & " and " & GetIsNullForSQL() & "(isborrowertype,0) = " & IIf(mProgId = 79279, 0, 1))

                    If mProgId = 79279 Then
                        sqlStr.Append(" and " & GetIsNullForSQL() & "(borroweractype,0) <> 0 ")
                    Else
                        sqlStr.Append(" and " & GetIsNullForSQL() & "(borroweractype,0) = 0 ")
                    End If

                    sqlStr.Append(" group by at.code,at.alphacode,at.accountname,at.loanterm,at.isborrowertype,a.acno,a.name,g.bal,at.NoofAutomaticRenewal ")
                    ' Drops half-rows where the account has no credit, debit or opening balance
                    ' before the per-account regrouping.
                    sqlStr.Append(") at where (" & GetIsNullForSQL() & "(Credit,0)<>0 or " & GetIsNullForSQL() & "(Debit,0)<>0 or " & _
                                  GetIsNullForSQL() & "(Openingbalance ,0)<>0) ")
                    ' acno and name are in the grouping, so each account stays its own row after
                    ' the halves are merged.
                    sqlStr.Append(" group by at.accountname,at.Alphacode, at.code, at.loanterm, at.isborrowertype , at.LoanTermDescr,at.acno,at.name,at.NoofAutomaticRenewal")
                End If

                ' Ordering by loan term, then type code, keeps the rows grouped as the report's
                ' term-wise layout expects.
                sqlStr.Append(" Order By at.LoanTerm, at.Code")

                dt = OpenDataTable(sqlStr.ToString, dt, "", True)

                ' As in the summary branch, an empty result sets blnData False and returns no
                ' report.
                If dt.Rows.Count <= 0 Then
                    blnData = False
                    Return Nothing
                End If

                ' Template 10249 is the per-account layout; the header and section handling that
                ' follows mirrors the summary branch.
                If objReport.GetReport(10249, Enums.EnumClass.RptFileTypeEnum.File, True) = True Then
                    Try
                        CType(objReport.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                        CType(objReport.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId

                        CType(objReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Date.Today.ToString("dd/MM/yyyy")
                        If mProgId = 79279 Then
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Term Wise / Type Wise Advance Statement From Date : " & mFromDate.ToString("dd/MM/yyyy") & _
                             " To : " & mToDate.ToString("dd/MM/yyyy")
                        Else
                            CType(objReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Term Wise / Type Wise Borrowing Statement From Date : " & mFromDate.ToString("dd/MM/yyyy") & _
                             " To : " & mToDate.ToString("dd/MM/yyyy")
                        End If
                    Catch ex As Exception

                    End Try

                    ' Section visibility follows mDetSumm exactly as in the summary branch, and
                    ' any error is likewise ignored.
                    Try
                        If mDetSumm = 1 Then
                            objReport.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                            objReport.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                        Else
                            objReport.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                            objReport.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                        End If

                    Catch ex As Exception

                    End Try
                Else
                    Return Nothing
                End If
            End If

            ' This step is shared by both branches: the result table is bound to the template's
            ' first table, and only then is blnData set True.
            objReport.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True
            rptMain = objReport.m_Report
            ' The local references are released; the report document itself is handed back to the
            ' caller.
            dt = Nothing
            objReport = Nothing

            Return rptMain
        Catch Exc As Exception
            ' Any failure while building, querying or preparing the report is rethrown through
            ' LANVOVEXError together with the function name and g_modName.
            Throw LANVOVEXError(Exc, "GetEVBEFENBorrAdvStatement", g_modName, True)
        End Try
    End Function

#End Region

End Class
