' Builds and fills a Crystal report listing one customer's balances per account type for accounts
' with BaseType 5. It shows either plain balances with limit amounts or, for the second selection
' type, balances with a rate and a computed interest. GetLoanBalanceCertificate picks a report id
' from RepSelType and bankWiseClosingRep and loads it through clsCallReport. It then assembles one
' of six SQL texts, chosen by database type, selection type and whether the requested date equals
' the working date. BuildAcTypeList turns the caller's comma-separated account types into the SQL
' IN list used when bankWiseClosingRep is 0. The result is bound to the report after its header
' text is set, and an empty result returns Nothing with blnData set to False.
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text
Imports Solroza.Banking.CBS.Functions
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class clsReport4
    Inherits clsCommon


    ''' <summary>
    ''' Returns the loaded report, or Nothing when no rows come back, and blnData tells the caller
    ''' which. mFromDate only matters when bankWiseClosingRep is 1, and mworkingdate is only
    ''' compared in the non-Oracle branches.
    ''' </summary>
    Public Function GetLoanBalanceCertificate(ByRef blnData As Boolean, ByVal mCustID As Integer, ByVal mAcType As String, ByVal mSkipZerobal As Short, ByVal mDtpFor As Date, ByVal RepSelType As Short, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal RepSubTitle As String = "", Optional ByVal PrintLimite As Integer = 0, Optional ByVal bankWiseClosingRep As Integer = 0, Optional ByVal mFromDate As Date = #12:00:00 AM#) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        '===============================================================
        '*** Function Name   : GetLoanBalanceCertificate
        '*** Purpose         : Loan Balance Certificate For Bullet Payment
        '*** Modified for Closing Balance Feature for bank wise closing balance certificate report.
        '===============================================================
        Dim StrQuery As StringBuilder = New StringBuilder
        ' ds starts as an empty table, so if GetReport fails and no query runs, the row-count
        ' check below still sees zero rows and returns Nothing.
        Dim ds As DataTable = New DataTable
        Dim cReport As New clsCallReport
        Dim moth As Integer
        ' mtotdays stays 0 unless bankWiseClosingRep is 1, so outside bank-wise mode the
        ' TotNetInterest column of the rate query comes out as 0.
        Dim mtotdays As Short = 0

        'No Of Days
        Try
            If RepSelType = 1 Then PrintLimite = 0
            ' Any nonzero RepSelType, not only 1, takes the second report id here and the
            ' rate-and-interest query branch below.
            If RepSelType = 0 Then
                moth = 10222
            Else
                moth = 10223
            End If
            ' Bank-wise mode swaps in its own report ids, overrides the caller's subtitle and,
            ' further down, drops the account-type filter and the zero-balance rows.
            If bankWiseClosingRep = 1 Then
                If RepSelType = 0 Then
                    moth = 13382
                    RepSubTitle = " BALANCE CERTIFICATE"
                Else
                    moth = 13383
                    RepSubTitle = " ADVICE "
                End If
                ' Inclusive day count: mFromDate of 1 Jan and mDtpFor of 31 Jan gives 30 + 1 = 31.
                ' A span too large for Short throws, and the outer Catch rethrows it.
                mtotdays = CShort(DateDiff(DateInterval.Day, mFromDate, mDtpFor) + 1)
            End If
            ' If the report cannot be loaded, no query runs and the method ends up returning
            ' Nothing.
            If cReport.GetReport(moth, RptFileTypeEnum.CrystalReport, True) Then
                If RepSelType = 0 Then
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' Oracle version for RepSelType 0, using comma joins with (+) outer joins.
                        ' A null NoofAutomaticRenewal becomes 999, so such rows sort after the
                        ' numbered ones within an account type.
                        StrQuery.Append("select " & PrintLimite & " as PrintLimite, " & GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal,c.code as CustID ,c.name, at.code,at.accountname,sum(g.balance) as balance," & mSkipZerobal.ToString & " as ZeroBal ,sum(LimiteAmount) as LimiteAmount from  ")
                        StrQuery.Append(" (select a.actype ")

                        ' Each account's balance as of mDtpFor is found in this order: the
                        ' OpeningBalance of its earliest balances row after mDtpFor, then the
                        ' ClosingBalance dated exactly mDtpFor, and finally the summed
                        ' ClearBalance from accountmaster.
                        StrQuery.Append(" ,NVL(NVL((select b.OpeningBalance from balances b where b.acno = a.Acno and b.branchcode = " & mbranchcode)
                        StrQuery.Append(" and b.trndate in (Select Min(b1.TrnDate) from balances b1 where b1.branchcode=b.branchcode and b1.acno=b.acno and b1.trndate > '" & GetDateStringForSQL(mDtpFor, False) & "' )), (select b.ClosingBalance from balances b where b.acno = a.Acno and b.branchcode = " & mbranchcode)
                        StrQuery.Append(" and b.trndate = '" & GetDateStringForSQL(mDtpFor, False) & "')),sum(am.ClearBalance)) as balance ,sum(lm.Amount) as LimiteAmount ")
                        StrQuery.Append(" from accounts a ")
                        ' Limits with status 9 are left out, and the rest are summed per account
                        ' before the join, so each account meets at most one limit row.
                        StrQuery.Append(" , accountmaster am  , (select Acno,sum(Amount) as Amount from LimitAccount where status <> 9 group by Acno  )  lm  ")
                        StrQuery.Append(" where  am.acno = a.acno  and a.acno = lm.acno(+) and a.customernumber = " & mCustID & " and a.branchcode = " & mbranchcode & " and a.BaseType = 5 and " & GetIsNullForSQL() & "(a.status,0) <> 9 ")
                        If bankWiseClosingRep = 0 Then StrQuery.Append(" and a.actype in ( " & BuildAcTypeList(mAcType) & ") ")
                        ' The outer query sums the per-account balances and limits into one row
                        ' per customer and account type. The customer is matched by code only.
                        StrQuery.Append(" Group By  a.actype ,a.Acno ) g , accounttype at   ,customer c where at.Code(+) = g.actype and c.Code = " & mCustID & " ")
                        StrQuery.Append(" and NVL(at.isborrowertype,0) = 0 and NVL(at.borroweractype,0) <> 0 ")
                        ' In bank-wise mode, accounts with a null or zero balance are dropped.
                        ' Otherwise they stay, and mSkipZerobal only travels to the report as the
                        ' ZeroBal column.
                        If bankWiseClosingRep = 1 Then StrQuery.Append(" and NVL(balance,0) <> 0 ")
                        StrQuery.Append(" group by c.code,c.Name,at.code,at.AccountName,at.NoofAutomaticRenewal order by at.code,at.NoofAutomaticRenewal ")
                    Else
                        ' Non-Oracle branches split on the date. On the working date, the last
                        ' fallback is the current ClearBalance; for any other date it is
                        ' accounts.Openingbalance instead.
                        If mDtpFor = mworkingdate Then
                            StrQuery.Append("select " & PrintLimite & " as PrintLimite, " & GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal,c.code as CustID ,c.name, at.code,at.accountname,sum(g.balance) as balance," & mSkipZerobal.ToString & " as ZeroBal ,sum(LimiteAmount) as LimiteAmount from  ")
                            StrQuery.Append(" (select a.actype ")
                            ' TOP 1 with ORDER BY trndate picks the earliest balances row after
                            ' mDtpFor, matching the Min subquery of the Oracle text.
                            StrQuery.Append(" , IsNull(IsNull( (select top 1 OpeningBalance from balances where acno = a.Acno and branchcode = " & mbranchcode & " and trndate > '" & GetDateStringForSQL(mDtpFor, False) & "' order by trndate),(select ClosingBalance from balances where acno = a.Acno and branchcode = " & mbranchcode & " and trndate = '" & GetDateStringForSQL(mDtpFor, False) & "')),sum(am.ClearBalance)) as balance , sum(lm.Amount) as LimiteAmount ")
                            StrQuery.Append(" from accounts a ")
                            StrQuery.Append(" inner join accountmaster am on am.acno = a.acno Left Outer Join (select Acno,sum(Amount) as Amount from LimitAccount where status <> 9 group by Acno  )  lm on (a.acno = lm.acno ) ")
                            StrQuery.Append(" where a.customernumber = " & mCustID & " and a.branchcode = " & mbranchcode & " and a.BaseType = 5 and " & GetIsNullForSQL() & "(a.status,0) <> 9 ")
                            If bankWiseClosingRep = 0 Then StrQuery.Append(" and a.actype in ( " & BuildAcTypeList(mAcType) & ") ")
                            StrQuery.Append(" Group By  a.actype ,a.Acno ) g  left outer join accounttype at on at.Code = g.actype ,customer c where c.Code = " & mCustID & " ")
                            StrQuery.Append(" and isnull(at.isborrowertype,0) = 0 and isnull(at.borroweractype,0) <> 0 ")
                            If bankWiseClosingRep = 1 Then StrQuery.Append(" and isnull(balance,0) <> 0 ")
                            StrQuery.Append(" group by c.code,c.Name,at.code,at.AccountName,at.NoofAutomaticRenewal order by at.code,at.NoofAutomaticRenewal ")
                        Else
                            StrQuery.Append("select " & PrintLimite & " as PrintLimite, " & GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal,c.code as CustID ,c.name, at.code,at.accountname,sum(g.balance) as balance," & mSkipZerobal.ToString & " as ZeroBal ,sum(LimiteAmount) as LimiteAmount from  ")
                            StrQuery.Append(" (select a.actype ")
                            ' Same query as the working-date one, except that an account with no
                            ' balances row on or after mDtpFor falls back to its Openingbalance
                            ' rather than ClearBalance.
                            StrQuery.Append(" , IsNull(IsNull( (select top 1 OpeningBalance from balances where acno = a.Acno and branchcode = " & mbranchcode & " and trndate > '" & GetDateStringForSQL(mDtpFor, False) & "' order by trndate),(select ClosingBalance from balances where acno = a.Acno and branchcode = " & mbranchcode & " and trndate = '" & GetDateStringForSQL(mDtpFor, False) & "')),sum(a.Openingbalance)) as balance , sum(lm.Amount) as LimiteAmount ")
                            StrQuery.Append(" from accounts a ")
                            StrQuery.Append(" inner join accountmaster am on am.acno = a.acno Left Outer Join (select Acno,sum(Amount) as Amount from LimitAccount where status <> 9 group by Acno  )  lm on (a.acno = lm.acno ) ")
                            StrQuery.Append(" where a.customernumber = " & mCustID & " and a.branchcode = " & mbranchcode & " and a.BaseType = 5 and " & GetIsNullForSQL() & "(a.status,0) <> 9   ")
                            If bankWiseClosingRep = 0 Then StrQuery.Append(" and a.actype in ( " & BuildAcTypeList(mAcType) & ") ")
                            StrQuery.Append(" Group By  a.actype ,a.Acno ) g  left outer join accounttype at on at.Code = g.actype ,customer c where c.Code = " & mCustID & " ")
                            StrQuery.Append(" and isnull(at.isborrowertype,0) = 0 and isnull(at.borroweractype,0) <> 0 ")
                            If bankWiseClosingRep = 1 Then StrQuery.Append(" and isnull(balance,0) <> 0 ")
                            StrQuery.Append(" group by c.code,c.Name,at.code,at.AccountName,at.NoofAutomaticRenewal order by at.code,at.NoofAutomaticRenewal ")
                        End If
                    End If
                Else
                    If DBType = DataBaseTypeEnum.Oracle Then
                        StrQuery.Append("select  " & GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal,c.code as CustID ,c.name, at.code,at.accountname, sum(g.balance) as balance," & mSkipZerobal.ToString & " as ZeroBal ")
                        ' Interest is balance × rate × days / 36500, with the rate read as a
                        ' yearly percentage. For example, 100000 × 7.3 × 31 / 36500 = 620.
                        StrQuery.Append(" ,im.Rate1,((sum(g.balance)*eefcaper*" & mtotdays & ")/36500) TotNetInterest ")
                        StrQuery.Append(" from ")
                        StrQuery.Append(" (select a.actype,a.acno,a.eefcaper")
                        StrQuery.Append(" ,NVL(NVL((select b.OpeningBalance from balances b where b.acno = a.Acno and b.branchcode = " & mbranchcode)
                        StrQuery.Append(" and b.trndate in (Select Min(b1.TrnDate) from balances b1 where b1.branchcode=b.branchcode and b1.acno=b.acno and b1.trndate > '" & GetDateStringForSQL(mDtpFor, False) & "' )), (select b.ClosingBalance from balances b where b.acno = a.Acno and b.branchcode = " & mbranchcode)
                        StrQuery.Append(" and b.trndate = '" & GetDateStringForSQL(mDtpFor, False) & "')),sum(am.ClearBalance)) as balance ")
                        StrQuery.Append(" from accounts a ")
                        StrQuery.Append(" inner join accountmaster am on am.acno = a.acno ")
                        StrQuery.Append(" where a.customernumber = " & mCustID & " and a.branchcode = " & mbranchcode & " and a.BaseType = 5 and " & GetIsNullForSQL() & "(a.status,0) <> 9  ")
                        If bankWiseClosingRep = 0 Then StrQuery.Append("and a.actype in ( " & BuildAcTypeList(mAcType) & " ) ")
                        StrQuery.Append(" Group By  a.actype ,a.Acno ,a.eefcaper ) g  , accounttype at ,  ")
                        ' In this Oracle text, only accounts with a ratetype 2 row in
                        ' IntRateMaster for the branch are kept, and Rate1 comes from that row.
                        ' TotNetInterest still uses eefcaper.
                        StrQuery.Append(" IntRateMaster im  ,customer c where at.Code = g.actype(+) and c.Code = " & mCustID & " and im.Acno = g.acno and im.ratetype = 2 and im.BranchCode = " & mbranchcode & " ")
                        StrQuery.Append(" and NVL(at.isborrowertype,0) = 0 and NVL(at.borroweractype,0) <> 0 ")
                        If bankWiseClosingRep = 1 Then StrQuery.Append(" and NVL(balance,0) <> 0 ")
                        ' Grouping also by rate, so accounts of one type with different rates give
                        ' separate rows.
                        StrQuery.Append(" group by c.code,c.Name,at.code,at.AccountName,im.Rate1,eefcaper,at.NoofAutomaticRenewal ")
                        StrQuery.Append(" order by at.code,at.NoofAutomaticRenewal ")
                    Else
                        If mDtpFor = mworkingdate Then
                            StrQuery.Append("select  " & GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal,c.code as CustID ,c.name, at.code,at.accountname, sum(g.balance) as balance," & mSkipZerobal.ToString & " as ZeroBal ")
                            ' Non-Oracle rate texts report eefcaper itself as Rate1 and do not
                            ' join IntRateMaster.
                            StrQuery.Append(" ,eefcaper as Rate1,((sum(g.balance)*eefcaper*" & mtotdays & ")/36500) TotNetInterest ")
                            StrQuery.Append(" from ")
                            StrQuery.Append(" (select a.actype,a.acno,a.eefcaper")
                            ' The inner query here has no GROUP BY, so each account gives one row
                            ' with its own ClearBalance fallback before the outer sum.
                            StrQuery.Append(" ,IsNull(IsNull( (select top 1 OpeningBalance from balances where acno = a.Acno and branchcode = " & mbranchcode & " and trndate > '" & GetDateStringForSQL(mDtpFor, False) & "' order by trndate),(select ClosingBalance from balances where acno = a.Acno and branchcode = " & mbranchcode & " and trndate = '" & GetDateStringForSQL(mDtpFor, False) & "')),am.ClearBalance) as balance ")
                            StrQuery.Append(" from accounts a ")
                            StrQuery.Append(" inner join accountmaster am on am.acno = a.acno ")
                            StrQuery.Append(" where a.customernumber = " & mCustID & " and a.branchcode = " & mbranchcode & " and a.BaseType = 5 and " & GetIsNullForSQL() & "(a.status,0) <> 9  ")
                            If bankWiseClosingRep = 0 Then StrQuery.Append("and a.actype in ( " & BuildAcTypeList(mAcType) & " ) ")
                            StrQuery.Append(") g left outer join accounttype at on at.Code = g.actype ")
                            StrQuery.Append(" ,customer c where c.Code = " & mCustID & " ")
                            StrQuery.Append(" and isnull(at.isborrowertype,0) = 0 and isnull(at.borroweractype,0) <> 0 ")
                            If bankWiseClosingRep = 1 Then StrQuery.Append(" and isnull(balance,0) <> 0 ")
                            StrQuery.Append(" group by c.code,c.Name,at.code,at.AccountName,eefcaper,at.NoofAutomaticRenewal ")
                            StrQuery.Append(" order by at.code,at.NoofAutomaticRenewal ")
                        Else
                            StrQuery.Append("select  " & GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal,c.code as CustID ,c.name, at.code,at.accountname, sum(g.balance) as balance," & mSkipZerobal.ToString & " as ZeroBal ")
                            StrQuery.Append(" ,eefcaper as Rate1,((sum(g.balance)*eefcaper*" & mtotdays & ")/36500) TotNetInterest ")
                            StrQuery.Append(" from ")
                            StrQuery.Append(" (select a.actype,a.acno,a.eefcaper")
                            ' For a date other than the working date, an account with no matching
                            ' balances row falls back to its Openingbalance.
                            StrQuery.Append(" ,IsNull(IsNull( (select top 1 OpeningBalance from balances where acno = a.Acno and branchcode = " & mbranchcode & " and trndate > '" & GetDateStringForSQL(mDtpFor, False) & "' order by trndate),(select ClosingBalance from balances where acno = a.Acno and branchcode = " & mbranchcode & " and trndate = '" & GetDateStringForSQL(mDtpFor, False) & "')),a.Openingbalance) as balance ")
                            StrQuery.Append(" from accounts a ")
                            StrQuery.Append(" inner join accountmaster am on am.acno = a.acno ")
                            StrQuery.Append(" where a.customernumber = " & mCustID & " and a.branchcode = " & mbranchcode & " and a.BaseType = 5 and " & GetIsNullForSQL() & "(a.status,0) <> 9  ")
                            If bankWiseClosingRep = 0 Then StrQuery.Append("and a.actype in ( " & BuildAcTypeList(mAcType) & " ) ")
                            StrQuery.Append(") g left outer join accounttype at on at.Code = g.actype ")
                            StrQuery.Append(" ,customer c where c.Code = " & mCustID & " ")
                            StrQuery.Append(" and isnull(at.isborrowertype,0) = 0 and isnull(at.borroweractype,0) <> 0 ")
                            If bankWiseClosingRep = 1 Then StrQuery.Append(" and isnull(balance,0) <> 0 ")
                            StrQuery.Append(" group by c.code,c.Name,at.code,at.AccountName,eefcaper,at.NoofAutomaticRenewal ")
                            StrQuery.Append(" order by at.code,at.NoofAutomaticRenewal ")
                        End If
                    End If
                End If
                ' The query is logged only after OpenDataTable returns, so a query that throws is
                ' not written by this AddToLog.
                ds = OpenDataTable(StrQuery.ToString, "", True)
                AddToLog("GetLoanBalanceCertificate", StrQuery.ToString)
            End If

            If ds.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' The bank name and the user/terminal text sit outside the inner Try, so a failure
            ' setting them goes to the outer Catch.
            CType(cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBnkName"), TextObject).Text = gStrRepHeader
            CType(cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUseID"), TextObject).Text = userid & " / " & terminalid
            ' Errors while setting the title and the date formula are swallowed, so a layout
            ' without RepTitle or mRepDate still gets its data.
            Try

                CType(cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("RepTitle"), TextObject).Text = RepSubTitle
                ' The date is turned to text by the current culture and wrapped in single quotes,
                ' so the formula shows it as a string literal.
                cReport.m_Report.DataDefinition.FormulaFields.Item("mRepDate").Text = " '" & mDtpFor & "'"
            Catch ex As Exception

            End Try
            ' The rows are bound to the report's first table only.
            cReport.m_Report.Database.Tables(0).SetDataSource(ds)
            blnData = True
            Return cReport.m_Report
        Catch ex As Exception
            ' Every failure, including an error in the query, is rethrown wrapped by LANVOVEXError
            ' with this method's name.
            Throw LANVOVEXError(ex, "GetLoanBalanceCertificate", g_modName, True)
        Finally
            ' Runs on every path, including the early Return Nothing.
            StrQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Turns a comma-separated list into SQL literals. Numbers are rewritten in invariant form, and
    ''' everything else is quoted with any inner quotes doubled. For example, " 12, 'SB',x'y" gives
    ''' 12,'SB','x''y'. An empty string returns empty, which leaves "in ( )" in the query.
    ''' </summary>
    Private Shared Function BuildAcTypeList(ByVal acTypes As String) As String
        If String.IsNullOrEmpty(acTypes) Then Return String.Empty
        Dim items As New System.Collections.Generic.List(Of String)
        For Each item As String In acTypes.Split(","c)
            Dim value As String = item.Trim()
            Dim number As Long
            ' Only a leading sign is allowed, so "-3" and "+5" become -3 and 5, while "1.0" or
            ' "1,000" pieces go down the quoted-text path.
            If Long.TryParse(value, System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, number) Then
                items.Add(number.ToString(System.Globalization.CultureInfo.InvariantCulture))
            Else
                ' Quotes the caller already put around an item are removed first, so 'SB' is not
                ' quoted twice. An empty piece, as in "1,,2", becomes ''.
                If value.Length >= 2 AndAlso value.StartsWith("'") AndAlso value.EndsWith("'") Then value = value.Substring(1, value.Length - 2)
                items.Add("'" & value.Replace("'", "''") & "'")
            End If
        Next
        Return String.Join(",", items.ToArray())
    End Function

End Class
