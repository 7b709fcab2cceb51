' Builds Crystal Reports documents for four bank reports: daily account opening and closing counts
' with cash movement, credit grade and rate revisions, commitment charges, and employee
' retirements. Each function builds a SQL string from its parameters and loads it with
' OpenDataTable. When the main query returns no rows it sets the ByRef flag False and returns
' Nothing. Otherwise it asks clsCallReport.GetReport for a numbered layout, binds the table to the
' report's first database table, fills page header text objects and returns m_Report. Exceptions
' are rethrown through LANVOVEXError with the function name and g_modName.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OracleClient
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports Functions
Imports System.Transactions
Imports Solroza.Banking.CBS.Common

Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Runs two queries. The first gives per account type and currency the accounts opened, closed
    ''' and still open on the date, and feeds the main report. The second gives per currency, or per
    ''' branch and currency, the opening cash balance and the credit and debit cash totals, and
    ''' feeds the DailyCashReport subreport. bankingMethod 1 limits branches to codes below 5001, 2
    ''' to codes above 5000, and 0 adds no range.
    ''' </summary>
    Public Function GetDailyAcOpenAndCashData(ByRef blndata As Boolean, ByVal mBranchCode As Integer, ByVal trnDate As Date, ByVal workingdate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal mBrWiseSummary As Boolean, ByVal bankingMethod As Short) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Synopsis:          This function releases transaction data to the
        '                   Crystal Report DailyCashReport.rpt
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Dim dt, dtCurr As DataTable
        Dim rptDoc As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sbQuery As New StringBuilder
        Dim mBranchSQL As String = ""
        Dim objCall As New clsCallReport
        Dim trntable As String = ""
        Dim datStr As String
        Try
            ' The working date reads from dailytransactions; any other date reads from the month
            ' table named by GetTrnMonthTableName. datStr is the SQL date literal used by every
            ' date comparison in both queries.
            If trnDate = workingdate Then
                trntable = "dailytransactions"
                datStr = GetDateStringForSQL(workingdate, False)
            Else
                trntable = GetTrnMonthTableName(trnDate, True)
                datStr = GetDateStringForSQL(trnDate, False)
            End If
            ' Only methods 1 and 2 set mBranchSQL, which filters the account counts of the first
            ' query. A nonzero mBranchCode overrides the range with an exact branch match.
            Select Case bankingMethod
                Case 0 'International
                Case 1 'Islamic
                    If mBranchCode = 0 Then
                        mBranchSQL = " and a.branchcode < 5001 "
                    ElseIf mBranchCode <> 0 Then
                        mBranchSQL = " and a.branchcode=" & CStr(mBranchCode)
                    End If
                Case 2 'Conventional
                    If mBranchCode = 0 Then
                        mBranchSQL = " and a.branchcode > 5000 "
                    ElseIf mBranchCode <> 0 Then
                        mBranchSQL = " and a.branchcode=" & CStr(mBranchCode)
                    End If
            End Select
            ' Every Accounttype row is kept through left outer joins, and missing counts become 0
            ' through GetIsNullForSQL. OpenedAc counts accounts opened on the date, ClosedAc
            ' counts accounts closed on the date, and OpenigAcTotal counts accounts open at the
            ' end of the date.
            sbQuery.Append(" select code," & GetIsNullForSQL() & "(OA.OpenedAc,0) OpenedAc," & GetIsNullForSQL() & _
                           "(CA.ClosedAc,0) ClosedAc,AC.Accountname ,AC.CurrencyCode," & GetIsNullForSQL() & _
                           "(OAT.OpenigAcTotal,0) OpenigAcTotal ")
            sbQuery.Append(" from Accounttype Ac ")
            ' Each count subquery is grouped by actype and currencycode and joined on both, so a
            ' type with accounts in several currencies matches its own currency row in
            ' Accounttype.
            sbQuery.Append(" left outer join (Select actype," & GetIsNullForSQL() & "(count(acno),0) as OpenedAc,currencycode from Accounts a where openingdate ='" & datStr & "'" & mBranchSQL)
            sbQuery.Append(" and isnull(authorised,0)=0 Group by actype,currencycode) OA on OA.ACtype = AC.Code and ac.Currencycode = OA.Currencycode ")
            sbQuery.Append(" left outer join (Select actype," & GetIsNullForSQL() & "(count(acno),0) as ClosedAc,currencycode from Accounts a where closingdate ='" & datStr & "' " & mBranchSQL)
            sbQuery.Append(" and isnull(authorised,0)=0 Group by actype,currencycode) CA on CA.ACtype = AC.Code and ac.Currencycode = CA.Currencycode ")
            sbQuery.Append(" left outer join (Select actype," & GetIsNullForSQL() & "(count(acno),0) as OpenigAcTotal,currencycode from Accounts a where openingdate <= '" & datStr & "' " & mBranchSQL)
            ' An account with status 9 still counts as open if its closingdate is after the date.
            ' For example, an account opened earlier and closed the next day is counted. An
            ' account closed on datStr itself is left out here but counted in ClosedAc.
            sbQuery.Append(" and isnull(authorised,0)=0 and (status<>9 or (a.status=9 and a.closingdate>'" & datStr & "')) Group by actype,currencycode) OAT on AC.Code = OAT.ACtype  and ac.Currencycode = OAT.Currencycode ")
            ' Types with SubTypeInd 2 or basetype 1 are left out. Rows are sorted by basetype,
            ' then currency, for the report grouping.
            sbQuery.Append(" where isnull(ac.SubTypeInd,0)<>2 and ac.basetype<>1 order by ac.basetype,AC.CurrencyCode ")

            dtCurr = OpenDataTable(sbQuery.ToString, "", True)
            ' With no account type rows the cash query never runs and the caller gets Nothing with
            ' blndata False.
            If dtCurr.Rows.Count = 0 Then
                blndata = False
                Return Nothing
            End If
            ' Clears the builder so it can be reused for the cash query.
            sbQuery.Length = 0
            Select Case mBranchCode
                Case 0
                    If mBrWiseSummary Then
                        ' Branch-wise summary: Name is the branch name joined to the currency
                        ' name, using || on Oracle and + elsewhere. opcash is the balances opening
                        ' balance on the date for the currency's cash GL account, which is the
                        ' glaccountnumber of account type code 1 in that currency. When that is
                        ' null, opcash falls back to the summed branchglpl opening balance in the
                        ' method's branch range.
                        sbQuery.Append(" select c.Code, " & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, " b.Name || '-' || c.Name ", " b.Name + '-' + c.Name ") & " as Name," & GetIsNullForSQL() &
                                       "((select a1.openingbalance from balances a1 where " & _
                                       IIf(bankingMethod = 0, " 1=1 ", IIf(bankingMethod = 1, " a1.BranchCode < 5001 ", " a1.BranchCode > 5000 ")) &
                                       " and a1.trndate='" & datStr & "' and a1.acno=(select glaccountnumber from accounttype a2 where a2.code=1 and a2.currencycode=c.code)),(select " & GetIsNullForSQL() &
                                       "(sum(Openingbalance),0) from branchglpl a1 where a1.acno=(select glaccountnumber from accounttype a2 where a2.code=1 and a2.currencycode=c.code) " & _
                                       IIf(bankingMethod = 0, "", IIf(bankingMethod = 1, " and BranchCode < 5001 ", " and BranchCode > 5000 ")) & " )) opcash,a.*")
                    Else
                        ' Consolidated view: opcash sums balances over every branch in the
                        ' method's range except branch 9999. If that sum is null it falls back to
                        ' the branchglpl sum under the same filter.
                        sbQuery.Append(" select Code,Name," & GetIsNullForSQL() & "((select sum(a1.openingbalance) from balances a1 where a1.trndate='" & datStr & "'" & _
                                       IIf(bankingMethod = 0, "", IIf(bankingMethod = 1, " and (a1.BranchCode < 5001 and a1.BranchCode <> 9999) ", " and (a1.BranchCode > 5000 and a1.BranchCode <> 9999 ) ")) &
                                       " and a1.acno=(select glaccountnumber from accounttype a2 where a2.code=1 and a2.currencycode=c.code)),(select " & GetIsNullForSQL() &
                                       "(sum(Openingbalance),0) from branchglpl a1 where a1.acno=(select glaccountnumber from accounttype a2 where a2.code=1 and a2.currencycode=c.code) " & _
                                       IIf(bankingMethod = 0, "", IIf(bankingMethod = 1, " and (BranchCode < 5001 and branchcode <> 9999) ", " and (BranchCode > 5000 and branchcode <> 9999) ")) & " )) opcash,a.*")
                    End If

                Case Else
                    ' Single branch: opcash is that branch's balances row for the cash GL account
                    ' on the date, or else that branch's branchglpl opening balance.
                    sbQuery.Append(" select Code,Name," & GetIsNullForSQL() & _
                                        "((select a1.openingbalance from balances a1 where a1.branchcode=" & mBranchCode & _
                                        " and a1.trndate='" & datStr & "' and a1.acno=(select glaccountnumber from accounttype a2 where a2.code=1 and a2.currencycode=c.code)),(select " & GetIsNullForSQL() & _
                                        "(sum(Openingbalance),0) from branchglpl a1 where a1.acno=(select glaccountnumber from accounttype a2 where a2.code=1 and a2.currencycode=c.code) and branchcode = " & mBranchCode & " )) opcash,a.*")
            End Select
            ' CurrencyOrder ranks AFN, USD, EUR, GBP and PKR as 1 to 5 and every other currency as
            ' 99, and the final Order by uses it. Currency is the driving table, so a currency
            ' with no qualifying transactions still appears with null cash columns.
            sbQuery.Append(",case c.code when 'AFN' then 1 when 'USD' then 2 when 'EUR' then 3 when 'GBP' then 4 when 'PKR' then 5 " & _
                           "else 99 end CurrencyOrder " & _
                           "from currency c left outer join " & _
                           " (select " & IIf(mBrWiseSummary And mBranchCode = 0, "dt.BranchCode , ", "") & " a.currencycode, " & _
                           "(select " & GetIsNullForSQL() & "(sum(d.currencyamount),0) from " & trntable & " d,accounts am where d.vouchertype<>1038 and a.currencycode = am.currencycode and " & _
                           "d.acno=am.acno and d.crdr=1 and " & GetIsNullForSQL() & "(d.status,0)=0 ")
            ' For a specific branch the entries are matched by d.transactioncode. In the
            ' branch-wise summary they are tied to the outer dt.BranchCode through the account's
            ' branch. In the consolidated view no branch condition is added.
            sbQuery.Append(" and d.Type > 0 And d.Type < 26 and d.currencyamount<>0 and d.authorised=1 and d.trndate ='" & datStr & "'" & _
                           IIf(mBranchCode = 0, IIf(mBrWiseSummary, " and am.BranchCode = dt.BranchCode " & IIf(bankingMethod = 0, "", IIf(bankingMethod = 1, " and dt.BranchCode < 5001 ", " and dt.BranchCode > 5000 ")) & " group by am.BranchCode ", ""), " and d.transactioncode=" & mBranchCode) & ") as CreditCash, ")
            ' Debitcash applies the same conditions as CreditCash but to crdr 4 entries.
            sbQuery.Append(" (select " & GetIsNullForSQL() & "(sum(d.currencyamount),0) from " & trntable & " d,accounts am where d.vouchertype<>1038  ")
            sbQuery.Append(" and a.currencycode = am.currencycode and d.acno=am.acno and d.crdr=4 and " & GetIsNullForSQL() & "(d.status,0)=0 and d.Type > 0 And d.Type < 26  ")
            sbQuery.Append(" and d.currencyamount<>0 and d.trndate ='" & datStr & "' and d.authorised=1 " & _
                           IIf(mBranchCode = 0, IIf(mBrWiseSummary, " and am.BranchCode = dt.BranchCode " & IIf(bankingMethod = 0, "", IIf(bankingMethod = 1, " and dt.BranchCode < 5001 ", " and dt.BranchCode > 5000 ")) & " group by am.BranchCode ", ""), " and d.transactioncode=" & mBranchCode) & ") as Debitcash ")
            ' The derived table a holds one row per currency, plus per branch in the summary view.
            ' A row exists only if at least one authorised status 0 transaction of type 1 to 25,
            ' with crdr 1 or 4 and fritransindicator 0 or null, falls on the date.
            sbQuery.Append(" from " & trntable & " dt,accounts a ")
            sbQuery.Append(" where dt.acno = a.acno and dt.status = 0 and (fritransindicator = 0 or fritransindicator is null)  and dt.type > 0  ")
            sbQuery.Append(" and dt.type < 26 And (crdr =1 or crdr =4) And dt.authorised = 1 and dt.trndate ='" & datStr & "'" & _
                           IIf(mBranchCode = 0, IIf(bankingMethod = 0, "", IIf(bankingMethod = 1, " and dt.BranchCode < 5001 ", " and dt.BranchCode > 5000 ")), " and dt.transactioncode=" & mBranchCode))
            ' In the branch-wise summary the comma join to BranchMaster with a.BranchCode = b.Code
            ' keeps only rows that have a branch, so currencies without transactions are dropped
            ' there.
            sbQuery.Append(" group by a.currencycode " & IIf(mBrWiseSummary And mBranchCode = 0, " ,dt.BranchCode", "") & ") a on c.code = a.Currencycode " & _
                            IIf(mBrWiseSummary And mBranchCode = 0, "  , BranchMaster b where a.BranchCode = b.Code ", "") & " Order by CurrencyOrder ")

            ' The cash table is not checked for rows; an empty result still goes to the subreport.
            dt = OpenDataTable(sbQuery.ToString, "", True)

            ' Layout 10325 is portrait. The title shows HOBRANCHCODE when mBranchCode is 0,
            ' otherwise the branch code requested.
            If objCall.GetReport(10325, EnumClass.RptFileTypeEnum.Portrait, True) Then
                With objCall.m_Report.ReportDefinition
                    objCall.m_Report.Database.Tables(0).SetDataSource(dtCurr)
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankTitle"), TextObject).Text = gStrRepHeader
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRptTitle"), TextObject).Text = "DAILY ACCOUNT OPEN AND CASH REPORT For TrnDate : " & trnDate.ToString("dd-MMM-yyyy") & _
                                                                " and BranchCode : " & IIf(mBranchCode = 0, HOBRANCHCODE, mBranchCode)
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtWorkingDate"), TextObject).Text = workingdate
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserID"), TextObject).Text = userid & "/" & terminalid
                End With
            End If
            ' The subreport data source is set outside the GetReport check, so it relies on
            ' m_Report holding a report that contains DailyCashReport.rpt.
            objCall.m_Report.OpenSubreport("DailyCashReport.rpt").Database.Tables(0).SetDataSource(dt)
            blndata = True
            rptDoc = objCall.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDailyAcOpenAndCashData", g_modName, True)
        End Try

        Return rptDoc

    End Function
    ''' <summary>
    ''' Lists approved rating revisions (status 3) whose applydate falls in the date range. Each row
    ''' shows the account, old and new grade descriptions, old and new rate, the old limit as Limit,
    ''' and a balance. The rows are limited to an account number range and, unless the head office
    ''' code is given, to one branch.
    ''' </summary>
    Public Function GetCreditRatingRateChange(ByRef blndata As Boolean, ByVal mBranchCode As Integer, ByVal mFromDate As Date, ByVal mToDate As Date, _
                                           ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal workingdate As Date, _
                                           ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Synopsis:              This function releases credit rating revision
        '                       data to the Crystal Report
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Dim dt As DataTable
        Dim rptDoc As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objCall As New clsCallReport()
        dt = Nothing
        Dim Sql As String
        Try
            ' A zero bound means no limit. 0 and 0 become 1 to 9999999999999, which covers every
            ' account number.
            If mFromAcno = 0 Then mFromAcno = 1
            If mToAcno = 0 Then mToAcno = 9999999999999

            ' Grade descriptions come from GetSubQueryForLangDesc over GradeMaster, joined once
            ' for the old grade and once for the new. Balance is the opening balance from the
            ' earliest balances row dated after the revision's applydate. It falls back to the
            ' account's opening balance when no such row exists.
            Sql = "Select a.acno, a.name, oldrate, newrate, approvaldate, applydate , oldlimit as Limit, g1.descr as OldGrade, " & _
                  "g2.descr as Newgrade, " & GetIsNullForSQL() & "(b.balance , a.openingbalance) as Balance" & _
                  " from Accounts a, RATINGREVISION r left outer join (" & GetSubQueryForLangDesc("GradeMaster", "Descr", "Descr1", "Code") & _
                  ") g1 on g1.code = OldGrade " & _
                  " left outer join (" & GetSubQueryForLangDesc("GradeMaster", "Descr", "Descr1", "Code") & ") g2 on g2.code = NewGrade " & _
                  " left outer join (Select a.Acno, " & GetIsNullForSQL() & "(a.OpeningBalance, am.openingbalance) as Balance " & _
                  " From balances a, Accounts am, ratingRevision c where TrnDate = (Select min(TrnDate) From Balances b where a.acno = b.acno" & _
                  " and b.trndate > applydate) " & _
                  " and a.acno = am.acno and am.acno = c.cbsacno and " & GetIsNullForSQL() & "(c.Status,0) = 3) b on cbsacno = b.acno" & _
                  " where r.cbsacno = a.acno And " & GetIsNullForSQL() & "(r.Status,0) = 3 " & _
                  " and r.applydate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' And a.Acno Between " & mFromAcno & " and " & mToAcno & IIf(mBranchCode = HOBRANCHCODE, "", " And A.BranchCode = " & mBranchCode) & " order by a.acno"

            dt = New DataTable
            ' Uses the OpenDataTable overload that takes the target table; its result replaces dt.
            dt = OpenDataTable(Sql, dt, "", True)
            If dt.Rows.Count = 0 Then
                blndata = False
                Return Nothing
            End If
            ' Layout 10336 is landscape; the header objects are txtBankName, txtRptTitle,
            ' txtWorkingDate and txtUserID.
            If objCall.GetReport(10336, EnumClass.RptFileTypeEnum.Landscape, True) Then
                With objCall.m_Report.ReportDefinition

                    objCall.m_Report.Database.Tables(0).SetDataSource(dt)
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRptTitle"), TextObject).Text = "Credit Grade And Rate Change Report From Date " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtWorkingDate"), TextObject).Text = "Date : " & workingdate.ToString("dd/MM/yyyy")
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserID"), TextObject).Text = "User : " & userid & "/" & terminalid
                End With
            End If
            blndata = True
            rptDoc = objCall.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCreditRatingRateChange", g_modName, True)

        End Try
        Return rptDoc

    End Function

    ''' <summary>
    ''' Lists CommitmentChg rows with the given status and a trndate in range. Each row is joined to
    ''' its account for the name and to its account type, matched on both code and currency, for the
    ''' alpha code. Rows are ordered by date, then account number.
    ''' </summary>
    Public Function GetCommitmentChargeReport(ByRef blndata As Boolean, ByVal mBranchCode As Integer, ByVal mFromDate As Date, ByVal mToDate As Date, _
                                           ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mStatus As Short, ByVal workingdate As Date, _
                                           ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Synopsis:              This function releases commitment charge
        '                       data to the Crystal Report
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Dim dt As DataTable
        Dim objCall As New clsCallReport()
        dt = Nothing
        Dim Sql As String
        Try
            ' A zero account bound means no limit, as in the rating report: 1 to 9999999999999.
            If mFromAcno = 0 Then mFromAcno = 1
            If mToAcno = 0 Then mToAcno = 9999999999999
            ' The column aliases (dpower, Rate1, TotalInt, MinAmtInt, accounttype) are the field
            ' names the layout binds to. mStatus is embedded as an integer.
            Sql = "Select c.BranchCode, c.Acno, c.Limit, c.dp dpower, c.MinAmtofInt, c.intRate as Rate1, c.Actualint as TotalInt, C.ReceivedInt as MinAmtInt, a.name, at.alphacode as accounttype , c.TrnDate " & _
                    " from CommitmentChg c, Accounts a, Accounttype at " & _
                    " where c.acno = a.acno And a.actype = at.code And a.currencycode = at.currencycode " & _
                    " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and c.status = " & CInt(mStatus) & _
                    " and c.acno between " & mFromAcno & " And " & mToAcno & IIf(mBranchCode = HOBRANCHCODE, "", " And a.BranchCode = " & mBranchCode) & " Order By c.TrnDate, c.Acno"

            dt = New DataTable
            dt = OpenDataTable(Sql, dt, "", True)
            If dt.Rows.Count = 0 Then
                blndata = False
                Return Nothing
            End If
            ' Layout 10337 is portrait; its header objects are named tBoxBankTitle and
            ' tBoxReportTitle rather than the txt names used elsewhere.
            If objCall.GetReport(10337, EnumClass.RptFileTypeEnum.Portrait, True) Then
                With objCall.m_Report.ReportDefinition

                    objCall.m_Report.Database.Tables(0).SetDataSource(dt)
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("tBoxBankTitle"), TextObject).Text = gStrRepHeader
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("tBoxReportTitle"), TextObject).Text = "Credit Grade And Rate Change Report From Date " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtWorkingDate"), TextObject).Text = "Date : " & workingdate.ToString("dd/MM/yyyy")
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserID"), TextObject).Text = "User : " & userid & "/" & terminalid
                End With
            End If
            blndata = True
            Return objCall.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCommitmentChargeReport", g_modName, True)

        End Try
    End Function

    ''' <summary>
    ''' Lists employee retirements recorded between two dates, with the customer name, employee id,
    ''' node and the operator's alpha code. The dates arrive as Object and go through CDate, so they
    ''' must be convertible to Date or the outer Catch rethrows.
    ''' </summary>
    Public Function GetEmployeeRetireRegister(ByRef blnData As Boolean, ByVal mFromDate As Object, ByVal mToDate As Object, _
                                              ByVal varWorkingDate As Date, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Synopsis:          This function releases employee retirement
        '                   history data to the Crystal Report
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim objCall As clsCallReport
        Dim rsTemp As DataTable
        Dim sqlstr As String
        Try
            ' The history is joined to Customer on custno and to users on opr, with no branch
            ' filter. Rows are ordered by WorkingDate, then EmpId.
            sqlstr = "Select a.Custno, b.Name, a.EmpId, WorkingDate, a.Node, u.alphacode from employeeretirehistory a, Customer b, users u where a.custno = b.Code and a.opr = u.Code" & _
                        " and Workingdate between '" & GetDateStringForSQL(CDate(mFromDate), False) & _
                        "' and '" & GetDateStringForSQL(CDate(mToDate), False) & "' order by WorkingDate, a.EmpId"
            rsTemp = OpenDataTable(sqlstr, "", True)

            ' Here blnData is False and Nothing is returned both when there are no rows and when
            ' GetReport fails.
            If rsTemp.Rows.Count > 0 Then
                objCall = New clsCallReport()
                If objCall.GetReport(10335, EnumClass.RptFileTypeEnum.Portrait, True) Then
                    objCall.m_Report.Database.Tables(0).SetDataSource(rsTemp)
                    ' The text objects are looked up on the whole report definition, not a named
                    ' header section. Failures are swallowed, so the report is still returned with
                    ' its default header text.
                    Try
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Employee Retire Register : From " & CDate(mFromDate).ToString("dd/MM/yyyy") & " To " & CDate(mToDate).ToString("dd/MM/yyyy") _
                                                                                     & " As On " & varWorkingDate.ToString("dd/MM/yyyy")

                        ' The printed date and time come from the local clock, while the title's
                        ' As On date comes from varWorkingDate.
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtDate"), TextObject).Text = "System Date : " + Today.ToString("dd/MM/yyyy") + " Time : " + TimeOfDay.ToString("HH:mm")
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("txtuser"), TextObject).Text = "User Id : " + Userid + "\" & TerminalId
                    Catch ex As Exception

                    End Try
                    blnData = True
                    GetEmployeeRetireRegister = objCall.m_Report
                Else
                    blnData = False
                    GetEmployeeRetireRegister = Nothing
                End If
            Else
                blnData = False
                GetEmployeeRetireRegister = Nothing
            End If
        Catch ex As Exception
            ' Errors from the query or from CDate reach the caller as LANVOVEXError exceptions
            ' naming this function.
            Throw LANVOVEXError(ex, "GetEmployeeRetireRegister", g_modName, True)
        End Try
    End Function
End Class
